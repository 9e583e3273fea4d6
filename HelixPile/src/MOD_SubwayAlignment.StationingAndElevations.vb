' Handles stations (plan distance along the alignment) for a subway alignment: it maps points to
' stations, turns stations into elevations, ground levels and densified 3D paths, and hit-tests
' alignments and their stations. SetStationXatPoints fills StationX on Points from the generated
' path polyline. The station-based lookups (GetElevationWithoutVerticalProfiles,
' SetElevationsFromStations, GetQuickGroundElevation, InsertNodeAtStationX) interpolate between
' those stations, so they depend on it having run with Points in ascending station order. The path
' builders keep two parallel lists, nodes and cumulative stations, and add nodes at profile and
' construction-section boundaries through InsertStationPointIfApplicable. They then recompute Z at
' every station and can offset the result sideways.
Partial Module MOD_SubwayAlignment


    Partial Public Class SubwayAlignment



        ''' <summary>
        ''' Tests only the alignments whose indices are in LV; each tested alignment's IsSelected is
        ''' set to its detection result, and the detected indices are returned. Null or empty L or
        ''' LV returns Nothing rather than an empty list. ChangeHasOccured is only ever set to True
        ''' here, never cleared, so the caller must reset it before the call. Every index in LV must
        ''' be valid for L.
        ''' </summary>
        Public Shared Function ListOfDetectedItemsFromVisible(ByRef MyX As Int32, ByRef MyY As Int32, ByRef L As List(Of SubwayAlignment), ByRef ChangeHasOccured As Boolean, ByRef LV As List(Of Integer)) As List(Of Int32)

            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            If LV Is Nothing Then Return Nothing
            If LV.Count = 0 Then Return Nothing

            Dim Li As New List(Of Integer)
            For Each i As Integer In LV
                If L(i).MyDetect.IsDetected(MyX, MyY) Then
                    If L(i).MyDetect.IsSelected = False Then ChangeHasOccured = True
                    L(i).MyDetect.IsSelected = True
                    Li.Add(i)
                Else
                    If L(i).MyDetect.IsSelected = True Then ChangeHasOccured = True
                    L(i).MyDetect.IsSelected = False
                End If
            Next
            Return Li
        End Function

        ''' <summary>
        ''' Scans every station of every alignment and returns (alignment index, station index)
        ''' pairs for the stations hit at MyX, MyY. When OptLimitTo1stSelected is set, it returns at
        ''' the first hit, so stations after that one keep whatever IsSelected value they already
        ''' had.
        ''' </summary>
        Public Shared Function ReturnDetectedStationIndex(ByRef MyX As Int32, ByRef MyY As Int32, ByRef L As List(Of SubwayAlignment), ByRef ChangeHasOccured As Boolean, ByRef OptLimitTo1stSelected As Boolean) As List(Of MOD_PairItemSelection.PairItemSelection)
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing

            Dim returnList As New List(Of MOD_PairItemSelection.PairItemSelection)
            For i As Integer = 0 To L.Count - 1
                If L(i).Stations.Count > 0 Then
                    For ii = 0 To L(i).Stations.Count - 1
                        If L(i).Stations(ii).MyDetect.IsDetected(MyX, MyY) Then
                            If L(i).Stations(ii).MyDetect.IsSelected = False Then ChangeHasOccured = True
                            L(i).Stations(ii).MyDetect.IsSelected = True


                            Dim pt As New MOD_PairItemSelection.PairItemSelection
                            pt.Index1 = i
                            pt.Index2 = ii
                            returnList.Add(pt)
                            ' Early exit: later stations are neither selected nor deselected.
                            If OptLimitTo1stSelected Then Return returnList
                        Else
                            If L(i).Stations(ii).MyDetect.IsSelected = True Then ChangeHasOccured = True
                            L(i).Stations(ii).MyDetect.IsSelected = False
                        End If
                    Next
                End If
            Next
            Return returnList
        End Function

        ''' <summary>
        ''' Same scan as ReturnDetectedStationIndex but restricted to alignments listed in LV;
        ''' stations of alignments not in LV keep their selection flags untouched.
        ''' </summary>
        Public Shared Function ReturnDetectedStationIndexFromVisible(ByRef MyX As Int32, ByRef MyY As Int32, ByRef L As List(Of SubwayAlignment), ByRef ChangeHasOccured As Boolean, ByRef OptLimitTo1stSelected As Boolean, ByRef LV As List(Of Integer)) As List(Of MOD_PairItemSelection.PairItemSelection)
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            If LV Is Nothing Then Return Nothing
            If LV.Count = 0 Then Return Nothing


            Dim returnList As New List(Of MOD_PairItemSelection.PairItemSelection)
            For Each i As Integer In LV
                If L(i).Stations.Count > 0 Then
                    For ii = 0 To L(i).Stations.Count - 1
                        If L(i).Stations(ii).MyDetect.IsDetected(MyX, MyY) Then
                            If L(i).Stations(ii).MyDetect.IsSelected = False Then ChangeHasOccured = True
                            L(i).Stations(ii).MyDetect.IsSelected = True


                            Dim pt As New MOD_PairItemSelection.PairItemSelection
                            pt.Index1 = i
                            pt.Index2 = ii
                            returnList.Add(pt)
                            If OptLimitTo1stSelected Then Return returnList
                        Else
                            If L(i).Stations(ii).MyDetect.IsSelected = True Then ChangeHasOccured = True
                            L(i).Stations(ii).MyDetect.IsSelected = False
                        End If
                    Next
                End If
            Next

            Return returnList
        End Function

        Public Function Shape(ByRef iPT As Int32) As Int32
            Return Points(iPT).Shape
        End Function
        ''' <summary>
        ''' For each point after the first, searches forward from the last matched path vertex for a
        ''' vertex with the same XY (rounded to 4 decimals). The point's station is the previous
        ''' point's station plus the plan lengths of the path segments between the two vertices.
        ''' Example: point 1 matched at vertex 3 gets |cv0cv1|+|cv1cv2|+|cv2cv3|. A point with no
        ''' match keeps its old StationX, and the next search restarts from the last matched vertex.
        ''' </summary>
        Public Sub SetStationXatPoints()

            If Points.Count = 0 Then Return
            ' The first point is taken as station zero, the start of the path.
            Points(0).StationX = 0
            If Points.Count = 1 Then Return

            Dim cv As List(Of MOD_RC_Slab.Node3D) = GenereratePathPointList()
            Dim currentCV As Int32 = 0
            Dim lastcv As Int32 = cv.Count - 1
            For i As Int32 = 1 To Points.Count - 1
                Dim startCV As Int32 = currentCV
                ' Starting after startCV keeps matches in path order, so a later point cannot
                ' match an earlier vertex.
                For iC = startCV + 1 To lastcv
                    If Math.Round(Points(i).Point.X, 4) = Math.Round(cv(iC).X, 4) AndAlso Math.Round(Points(i).Point.Y, 4) = Math.Round(cv(iC).Y, 4) Then
                        currentCV = iC

                        Points(i).StationX = Points(i - 1).StationX
                        For ci1 = startCV To iC - 1
                            Points(i).StationX += Mod_Math.Node_DistancePlan(cv(ci1), cv(ci1 + 1))
                        Next
                        Exit For
                    End If
                Next

            Next
        End Sub

        ''' <summary>
        ''' Overwrites every point's Z with the elevation at its own station; with vertical profiles
        ''' active this pulls the profile elevation onto the points.
        ''' </summary>
        Public Sub SetElevationsFromStations()
            For Each nd As AlignmentNode In Points
                nd.Point.Z = GetElevationAtStationX(nd.StationX)
            Next
        End Sub


        ''' <summary>
        ''' Projects the node onto the generated path in plan. ends_at is the index of the path
        ''' vertex where the containing segment starts. The result is the path length up to that
        ''' vertex plus the plan distance from that vertex to MyNode. Returns -1 when there is no
        ''' projection.
        ''' </summary>
        Public Function GetNodeStationAtProjection(ByRef MyNode As MOD_RC_Slab.Node3D) As Double

            Dim Path As List(Of MOD_RC_Slab.Node3D) = GenereratePathPointList()
            Dim ends_at As Int32 = -1
            If Mod_Math.ProjectionPointAtPath(Path, MyNode.X, MyNode.Y, ends_at) Is Nothing = False Then
                If ends_at >= 0 Then Return Mod_Math.PathDistanceToNode(Path, ends_at) + Mod_Math.Node_DistancePlan(Path(ends_at), MyNode)
            End If
            Return -1
        End Function

        ''' <summary>
        ''' Same as the overload above but on a caller-supplied path, so repeated calls avoid
        ''' regenerating the path.
        ''' </summary>
        Public Function GetNodeStationAtProjection(ByRef MyNode As MOD_RC_Slab.Node3D, ByRef v As List(Of MOD_RC_Slab.Node3D)) As Double


            Dim ends_at As Int32 = -1
            If Mod_Math.ProjectionPointAtPath(v, MyNode.X, MyNode.Y, ends_at) Is Nothing = False Then
                If ends_at >= 0 Then Return Mod_Math.PathDistanceToNode(v, ends_at) + Mod_Math.Node_DistancePlan(v(ends_at), MyNode)
            End If
            Return -1


        End Function

        ''' <summary>
        ''' Shared version of the projection station on a given path. When the node coincides in
        ''' plan with the last vertex, ends_at is forced to the penultimate index, so the result is
        ''' the full path length. v must not be empty; a single-vertex path gives ends_at -1 and so
        ''' -1.
        ''' </summary>
        Public Shared Function GetNodeStationAtProjectionGeneral(ByRef MyNode As MOD_RC_Slab.Node3D, ByRef v As List(Of MOD_RC_Slab.Node3D)) As Double
            Dim ends_at As Int32 = -1
            Dim MyNodeProjection As MOD_RC_Slab.Node3D = Mod_Math.ProjectionPointAtPath(v, MyNode.X, MyNode.Y, ends_at)
            If Mod_Math.NodesMatchPlan(MyNode, v(v.Count - 1), True) Then
                ends_at = v.Count - 2
                MyNodeProjection = v(v.Count - 1).Clone
            End If
            If MyNodeProjection Is Nothing = False Then
                If ends_at >= 0 Then Return Mod_Math.PathDistanceToNode(v, ends_at) + Mod_Math.Node_DistancePlan(v(ends_at), MyNode)
            End If
            Return -1
        End Function


        ''' <summary>
        ''' Copies X, Y and Z of the NODE into a Node3D and reuses the Node3D overload.
        ''' </summary>
        Public Function GetNodeStationAtProjection(ByRef MyNode As MOD_NodeClass.NODE, ByRef v As List(Of MOD_RC_Slab.Node3D)) As Double
            Dim nd As New MOD_RC_Slab.Node3D

            nd.X = MyNode.X
            nd.Y = MyNode.Y
            nd.Z = MyNode.Z
            Return GetNodeStationAtProjection(nd, v)

        End Function


        Public Function GetElevationAtStationX_ProjectionNode(ByRef MyNode As MOD_RC_Slab.Node3D) As Double
            Return GetElevationAtStationX(GetNodeStationAtProjection(MyNode))
        End Function
        ''' <summary>
        ''' With vertical profiles on, only the first profile is consulted, because the loop returns
        ''' on its first pass. It gives that profile's first point Z, or the point-interpolated
        ''' elevation when the profile returns Nothing for this station. An empty profile list gives
        ''' 0.
        ''' </summary>
        Public Function GetElevationAtStationX(ByRef MyX As Double) As Double
            If UseVerticalProfiles = False Then Return GetElevationWithoutVerticalProfiles(MyX)


            Dim el As Double = GetElevationWithoutVerticalProfiles(MyX)
            For Each p In VerticalProfiles
                Dim pts As List(Of MOD_VerticalProfile.VerticalAlingmentPT) = p.GetElevationPTAtX(MyX)
                If pts Is Nothing Then Return el
                Return pts(0).POS.Z
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Clamps to the end Z values outside the station range and otherwise uses
        ''' Find_VALinBetweenX between the first bracketing pair of points. If no pair brackets MyX
        ''' (for example with unsorted stations), the function ends without a Return and yields 0.
        ''' </summary>
        Public Function GetElevationWithoutVerticalProfiles(ByRef MyX As Double) As Double


            If Points Is Nothing OrElse Points.Count = 0 Then Return 0
            If Points.Count = 1 Then Return Points(0).Point.Z


            If MyX <= Points(0).StationX Then Return Points(0).Point.Z

            Dim ii As Int32 = Points.Count - 1
            If MyX >= Points(ii).StationX Then Return Points(ii).Point.Z
            For i = 0 To ii - 1
                If MyX >= Points(i).StationX And MyX <= Points(i + 1).StationX Then
                    Return Mod_Math.Find_VALinBetweenX(MyX, Points(i).StationX, Points(i).Point.Z, Points(i + 1).StationX, Points(i + 1).Point.Z)
                End If
            Next

        End Function

        ''' <summary>
        ''' Builds the path with STA as a parallel list of cumulative plan distances. Example:
        ''' vertices (0,0), (3,4), (3,10) give STA 0, 5, 11. Nodes are then added at
        ''' vertical-profile segment ends and at construction-section stations, and Z is recomputed
        ''' after each round of insertion.
        ''' </summary>
        Public Function GenerateFullPathPointListWithElevations(ByRef offset As Double) As List(Of MOD_RC_Slab.Node3D)


            Dim PTS As New List(Of MOD_RC_Slab.Node3D)
            Dim STA As New List(Of Double)

            ' Replaces the empty list created above with the generated path.
            PTS = GenereratePathPointList()


            If PTS.Count = 0 Then Return Nothing

            STA.Add(0)
            For i = 1 To PTS.Count - 1
                STA.Add(STA(i - 1) + Mod_Math.Node_DistancePlan(PTS(i - 1), PTS(i)))
            Next

            For i As Int32 = 0 To STA.Count - 1
                ' Builds new nodes rather than editing the ones returned by
                ' GenereratePathPointList.
                PTS(i) = New MOD_RC_Slab.Node3D With {.X = PTS(i).X, .Y = PTS(i).Y, .Z = GetElevationAtStationX(STA(i))}
            Next

            If UseVerticalProfiles Then
                For Each vp As MOD_VerticalProfile.VerticalAlignmentCollection In VerticalProfiles
                    For Each ln As MOD_VerticalProfile.VerticalAlignmentLine In vp.Segment
                        ' Stations outside the path or already present in STA are skipped by
                        ' InsertStationPointIfApplicable.
                        InsertStationPointIfApplicable(STA, PTS, ln.PT1.STATION)
                        InsertStationPointIfApplicable(STA, PTS, ln.PT2.STATION)

                    Next
                Next


                ' Inserted nodes get their Z by interpolating between neighbours, so Z is
                ' re-evaluated from the stations to follow the profile.
                For i As Int32 = 0 To STA.Count - 1
                    PTS(i) = New MOD_RC_Slab.Node3D With {.X = PTS(i).X, .Y = PTS(i).Y, .Z = GetElevationAtStationX(STA(i))}
                Next
            End If

            For Each sy As SubwayConstructionSection In ConstructionSections
                ' Only sections with STATION_DEF equal to 1 contribute boundary stations.
                If sy.STATION_DEF = 1 Then
                    InsertStationPointIfApplicable(STA, PTS, sy.STATION1)
                    InsertStationPointIfApplicable(STA, PTS, sy.STATION2)

                End If
            Next

            For i As Int32 = 0 To STA.Count - 1
                PTS(i) = New MOD_RC_Slab.Node3D With {.X = PTS(i).X, .Y = PTS(i).Y, .Z = GetElevationAtStationX(STA(i))}
            Next

            ' The offset comes last, so the stations and elevations belong to the unshifted path.
            If offset <> 0 Then
                PTS = Mod_Math.Offset_NodePathXYplane(PTS, offset, True)
            End If


            Return PTS
        End Function


        ''' <summary>
        ''' Like the overload above, but curved profile segments (TYPE_GENERAL other than 0) are
        ''' sampled at roughly CurveStep spacing. Straight ones get only their end stations unless
        ''' ApplyToLines is set. CurveStep must be positive: zero makes the quotient infinite and
        ''' CInt throws.
        ''' </summary>
        Public Function GenerateFullPathPointListWithElevations(ByRef offset As Double, CurveStep As Double, Optional ApplyToLines As Boolean = False) As List(Of MOD_RC_Slab.Node3D)


            Dim PTS As New List(Of MOD_RC_Slab.Node3D)
            Dim STA As New List(Of Double)

            PTS = GenereratePathPointList()


            If PTS.Count = 0 Then Return Nothing

            STA.Add(0)
            For i = 1 To PTS.Count - 1
                STA.Add(STA(i - 1) + Mod_Math.Node_DistancePlan(PTS(i - 1), PTS(i)))
            Next

            For i As Int32 = 0 To STA.Count - 1
                PTS(i) = New MOD_RC_Slab.Node3D With {.X = PTS(i).X, .Y = PTS(i).Y, .Z = GetElevationAtStationX(STA(i))}
            Next

            If UseVerticalProfiles Then
                For Each vp As MOD_VerticalProfile.VerticalAlignmentCollection In VerticalProfiles
                    For Each ln As MOD_VerticalProfile.VerticalAlignmentLine In vp.Segment
                        If ln.TYPE_GENERAL = 0 Then
                            If ApplyToLines = False Then

                                InsertStationPointIfApplicable(STA, PTS, ln.PT1.STATION)
                                InsertStationPointIfApplicable(STA, PTS, ln.PT2.STATION)
                            Else
                                ' CInt rounds half to even: a span from 100 to 125 with CurveStep
                                ' 10 gives CInt(2.5) = 2, so samples fall at 100, 112.5 and 125.
                                Dim num_Steps As Int32 = CInt((ln.PT2.STATION - ln.PT1.STATION) / CurveStep)
                                ' At least one step, so short or reversed segments still add both
                                ' ends.
                                num_Steps = Math.Max(num_Steps, 1)
                                For i1 As Int32 = 0 To num_Steps
                                    Dim l1 As Double = ln.PT1.STATION + i1 * (ln.PT2.STATION - ln.PT1.STATION) / (num_Steps)
                                    ' The last sample is set to PT2 exactly, so floating error in
                                    ' the step sum cannot leave it slightly off the boundary
                                    ' station.
                                    If i1 = num_Steps Then l1 = ln.PT2.STATION


                                    InsertStationPointIfApplicable(STA, PTS, l1)
                                Next
                            End If

                        Else
                            ' Curved segments are always subdivided, whatever ApplyToLines is,
                            ' using the same step rule as above.
                            Dim numsegments As Int32 = CInt((ln.PT2.STATION - ln.PT1.STATION) / CurveStep)
                            numsegments = Math.Max(numsegments, 1)
                            For i1 As Int32 = 0 To numsegments
                                Dim l1 As Double = ln.PT1.STATION + i1 * (ln.PT2.STATION - ln.PT1.STATION) / (numsegments)
                                If i1 = numsegments Then l1 = ln.PT2.STATION


                                InsertStationPointIfApplicable(STA, PTS, l1)
                            Next

                        End If

                    Next


                Next


                For i As Int32 = 0 To STA.Count - 1
                    PTS(i) = New MOD_RC_Slab.Node3D With {.X = PTS(i).X, .Y = PTS(i).Y, .Z = GetElevationAtStationX(STA(i))}
                Next
            End If

            For Each sy As SubwayConstructionSection In ConstructionSections
                If sy.STATION_DEF = 1 Then
                    InsertStationPointIfApplicable(STA, PTS, sy.STATION1)
                    InsertStationPointIfApplicable(STA, PTS, sy.STATION2)

                End If
            Next

            For i As Int32 = 0 To STA.Count - 1
                PTS(i) = New MOD_RC_Slab.Node3D With {.X = PTS(i).X, .Y = PTS(i).Y, .Z = GetElevationAtStationX(STA(i))}
            Next

            If offset <> 0 Then
                PTS = Mod_Math.Offset_NodePathXYplane(PTS, offset, True)
            End If


            Return PTS
        End Function

        ''' <summary>
        ''' xPOS (ascending stations) and v (nodes) must stay index-aligned. Returns False for null,
        ''' a single entry, a station at or outside either end, or a station already present.
        ''' Otherwise it builds a node d along the bracketing segment and inserts it into both
        ''' lists. ptID returns the new index.
        ''' </summary>
        Public Function InsertStationPointIfApplicable(ByRef xPOS As List(Of Double), ByRef v As List(Of MOD_RC_Slab.Node3D), ByRef MyXpos As Double, Optional ByRef ptID As Int32 = -1) As Boolean

            If xPOS Is Nothing Then Return False
            If xPOS.Count = 1 Then Return False


            Dim xStartStationPos As Double = xPOS(0)
            Dim xEndStationpos As Double = xPOS(xPOS.Count - 1)

            If MyXpos <= xStartStationPos Then Return False
            If MyXpos >= xEndStationpos Then Return False

            If xPOS.Contains(MyXpos) Then Return False

            Dim currentindex As Int32 = 0
            ' Finds the first station greater than MyXpos; the segment starts one index earlier.
            ' Example: xPOS 0, 5, 11 and MyXpos 7 give currentindex 1 and d 2, and the new entry
            ' lands at index 2: 0, 5, 7, 11.
            For i As Int32 = 1 To xPOS.Count - 1
                If xPOS(i) > MyXpos Then
                    currentindex = i - 1
                    Exit For
                End If

            Next


            Dim nd As New MOD_RC_Slab.Node3D
            Dim d As Double = MyXpos - xPOS(currentindex)
            Mod_Math.Find_NodeBetweenNodes3D(v(currentindex), v(currentindex + 1), d, nd, False)

            currentindex += 1

            v.Insert(currentindex, nd)
            xPOS.Insert(currentindex, MyXpos)
            ptID = currentindex
            Return True
        End Function

        ''' <summary>
        ''' Ground-level counterpart of GetElevationWithoutVerticalProfiles, working on GroundEL. It
        ''' returns 0 when there are fewer than two points, where the elevation lookup would return
        ''' the single point's Z.
        ''' </summary>
        Public Function GetQuickGroundElevation(ByRef MyX As Double) As Double


            If Points.Count > 1 Then


                If MyX <= Points(0).StationX Then Return Points(0).GroundEL


                Dim ii As Int32 = Points.Count - 1
                If MyX >= Points(ii).StationX Then Return Points(ii).GroundEL
                For i = 0 To ii - 1
                    If MyX >= Points(i).StationX And MyX <= Points(i + 1).StationX Then
                        Return Mod_Math.Find_VALinBetweenX(MyX, Points(i).StationX, Points(i).GroundEL, Points(i + 1).StationX, Points(i + 1).GroundEL)
                    End If
                Next

            End If


            Return 0
        End Function

        ''' <summary>
        ''' Projects the template's PointOfRef onto the path, stores the station on the template and
        ''' may move the reference point. Shape type 1 recentres it on the outline's plan centroid
        ''' and projects again. Shape type 2 moves it to the outline-path crossing with the smallest
        ''' station. Other types keep the first projection.
        ''' </summary>
        Public Function GetSetStationXpos(ByRef o As StationTemplate) As Double

            Dim xpos As Double = GetNodeStationAtProjection(o.PointOfRef)
            o.StationLengthPosition = xpos

            Dim path As List(Of MOD_RC_Slab.Node3D) = GenerateFullPathPointListWithElevations(0)
            Dim stationNodes As List(Of MOD_RC_Slab.Node3D) = o.GenerateNodes()

            Select Case o.GENERAL_SHAPE_TYPE
                Case 1
                    ' Averages XY over all outline nodes except the last. Example: (0,0), (2,0),
                    ' (2,2), (0,2), (0,0) sum to 4 and 4 over count 4, giving (1,1).
                    Dim center As MOD_RC_Slab.Node3D = stationNodes(0).Clone
                    Dim count As Int32 = 1
                    For i As Int32 = 1 To stationNodes.Count - 2
                        count += 1
                        center.X += stationNodes(i).X
                        center.Y += stationNodes(i).Y
                    Next
                    center.X *= 1 / count
                    center.Y *= 1 / count
                    ' The old reference elevation is kept; only the plan position moves.
                    center.Z = o.PointOfRef.Z
                    o.PointOfRef = center.Clone
                    xpos = GetNodeStationAtProjection(o.PointOfRef)
                    o.StationLengthPosition = xpos

                Case 2
                    If stationNodes IsNot Nothing Then
                        Dim intersections As New List(Of MOD_RC_Slab.Node3D)
                        ' Tests every outline edge against every path segment, collecting all
                        ' crossings.
                        For i As Int32 = 0 To stationNodes.Count - 2
                            For j As Int32 = 0 To path.Count - 2
                                Dim ip As New MOD_RC_Slab.Node3D
                                If Mod_Math.LineSegmentsIntesect(stationNodes(i), stationNodes(i + 1), path(j), path(j + 1), ip) Then
                                    intersections.Add(ip.Clone)
                                End If
                            Next
                        Next

                        ' When nothing crosses, PointOfRef and the station from the first
                        ' projection are left as they are.
                        If intersections IsNot Nothing AndAlso intersections.Count > 0 Then
                            Dim minX As Double = GetNodeStationAtProjection(intersections(0))
                            Dim minIndex As Int32 = 0
                            If intersections.Count > 1 Then
                                For i As Int32 = 1 To intersections.Count - 1
                                    Dim sx As Double = GetNodeStationAtProjection(intersections(i))
                                    If sx < minX Then
                                        minIndex = i
                                        minX = sx
                                    End If
                                Next
                            End If
                            o.PointOfRef = intersections(minIndex).Clone
                            o.StationLengthPosition = minX
                            xpos = minX
                        End If
                    End If
            End Select

            Return xpos
        End Function

        ''' <summary>
        ''' Adds an alignment point at MyX between the two points that strictly bracket it. It takes
        ''' the next point's Shape and an interpolated GroundEL. Returns False if GetNodeAtStationX
        ''' gives nothing, an existing point matches the node exactly, or MyX equals or lies outside
        ''' existing point stations.
        ''' </summary>
        Public Function InsertNodeAtStationX(ByRef MyX As Double) As Boolean

            Dim nd As MOD_RC_Slab.Node3D = GetNodeAtStationX(MyX)
            If nd Is Nothing Then Return False
            If GetMatchingExactNodePointIndex(nd) >= 0 Then Return False

            For i As Int32 = 1 To Points.Count - 1
                If MyX > Points(i - 1).StationX And MyX < Points(i).StationX Then
                    Dim an As New AlignmentNode
                    an.Point = nd.Clone
                    an.Shape = Points(i).Shape
                    an.StationX = MyX
                    an.GroundEL = Mod_Math.Find_VALinBetweenX(MyX, Points(i - 1).StationX, Points(i - 1).GroundEL, Points(i).StationX, Points(i).GroundEL)
                    Points.Insert(i, an)
                    Return True
                End If
            Next

            Return False
        End Function


    End Class


End Module
