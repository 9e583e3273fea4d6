' Builds candidate subway alignments from station options and trims them between a start node and
' an end node. FindPosibleConnectionsAndGenerateAlignments2 treats each SubwayOptionNodes entry as
' an edge between CandidateAIndex and CandidateBIndex and grows chains of connected candidates
' outward from one candidate. The three Generate routines pick station options by their distance
' to nodeStart and get alignments from each through GenerateAllAlignmentsFromCandidate. Each
' alignment is then cut to the span between its points nearest nodeStart and nodeEnd, and the
' result is appended to p3.SubwayLines, which is the only shared state they change. In each
' routine only the first GenerateAllAlignmentsFromCandidate call is flagged as the first.
' get_parallel_points is a standalone geometric helper that returns offset points on the
' perpendiculars to a segment.
Partial Module MOD_SubwayAlignment
    Partial Public Class SubwayOptionNodes

        ''' <summary>
        ''' Grows chains of distinct candidates from SubwayIndex by following edges, with at most 11
        ''' candidates per chain. Returns a list of two items. Item 0 holds, for each kept chain,
        ''' the input indices of the edges used. Item 1 holds the candidate chains themselves,
        ''' unfiltered and unreversed, so its entries need not line up with item 0. The return type
        ''' is implicit Object, and neither argument is changed.
        ''' </summary>
        Shared Function FindPosibleConnectionsAndGenerateAlignments2(ByRef SubwayOptionNodesInput As List(Of SubwayOptionNodes), ByRef SubwayIndex As Integer)
            Dim AllAlignmentsGrouped As New List(Of List(Of Integer))
            Dim AllAlignmentsGrouped_SubLists As New List(Of List(Of Integer))
            ' These lists run in parallel by position: edge-index paths, candidate chains, keep
            ' flags, and in singlelineIntegers the direction (0 when the chain follows edges from
            ' A to B, 1 when it follows them from B to A).
            Dim AllAlignmentsGrouped_SubListsBoolean_flag As New List(Of Boolean)
            Dim UpdatedNodesAlignmentsGrouped As New List(Of List(Of Integer))
            Dim flagalign As Boolean = True
            Dim NewAlignmentPoints As New List(Of List(Of List(Of Integer)))
            Dim singlelineIntegers As New List(Of Integer)


            'Add First node subway
            For i = 0 To SubwayOptionNodesInput.Count - 1
                ' An edge leaving SubwayIndex by its A side seeds a forward chain. For example,
                ' with SubwayIndex 7, edge 4 with A=7 and B=9 gives path [4] and chain [7, 9].
                If SubwayOptionNodesInput(i).CandidateAIndex = SubwayIndex Then
                    Dim alignmentPoints_i As New List(Of Integer)
                    alignmentPoints_i.Add(i)
                    UpdatedNodesAlignmentsGrouped.Add(alignmentPoints_i)
                    AllAlignmentsGrouped_SubListsBoolean_flag.Add(True)
                    Dim AllAlignmentsGrouped_SubLists_i As New List(Of Integer)
                    AllAlignmentsGrouped_SubLists_i.Add(SubwayOptionNodesInput(i).CandidateAIndex)
                    AllAlignmentsGrouped_SubLists_i.Add(SubwayOptionNodesInput(i).CandidateBIndex)
                    AllAlignmentsGrouped_SubLists.Add(AllAlignmentsGrouped_SubLists_i)
                    singlelineIntegers.Add(0)
                End If
            Next
            For i = 0 To SubwayOptionNodesInput.Count - 1
                ' An edge touching SubwayIndex by its B side seeds a chain [B, A] with direction
                ' 1, walked against the edge orientation. An edge with both ends equal to
                ' SubwayIndex is seeded by both loops.
                If SubwayOptionNodesInput(i).CandidateBIndex = SubwayIndex Then
                    Dim alignmentPoints_i As New List(Of Integer)
                    alignmentPoints_i.Add(i)
                    UpdatedNodesAlignmentsGrouped.Add(alignmentPoints_i)
                    AllAlignmentsGrouped_SubListsBoolean_flag.Add(True)
                    Dim AllAlignmentsGrouped_SubLists_i As New List(Of Integer)
                    AllAlignmentsGrouped_SubLists_i.Add(SubwayOptionNodesInput(i).CandidateBIndex)
                    AllAlignmentsGrouped_SubLists_i.Add(SubwayOptionNodesInput(i).CandidateAIndex)
                    AllAlignmentsGrouped_SubLists.Add(AllAlignmentsGrouped_SubLists_i)
                    singlelineIntegers.Add(1)
                End If
            Next

            Dim UpdatedNodesAlignmentsGrouped_Purge As New List(Of List(Of Integer))
            Dim AllAlignmentsGrouped_SubListsBoolean_flag_Purge As New List(Of Boolean)
            Dim AllAlignmentsGrouped_SubLists_Purge As New List(Of List(Of Integer))
            Dim singlelineIntegers_Purge As New List(Of Integer)
            ' Every flag is still True here, so this pass copies all seeds into the _Purge lists
            ' in their original order.
            For i = 0 To AllAlignmentsGrouped_SubListsBoolean_flag.Count - 1
                If AllAlignmentsGrouped_SubListsBoolean_flag(i) = True Then
                    UpdatedNodesAlignmentsGrouped_Purge.Add(UpdatedNodesAlignmentsGrouped(i))
                    AllAlignmentsGrouped_SubListsBoolean_flag_Purge.Add(AllAlignmentsGrouped_SubListsBoolean_flag(i))
                    AllAlignmentsGrouped_SubLists_Purge.Add(AllAlignmentsGrouped_SubLists(i))
                    singlelineIntegers_Purge.Add(singlelineIntegers(i))
                End If
            Next
            ' Without any seed edge, growth is skipped and the result holds two empty lists.
            If AllAlignmentsGrouped_SubListsBoolean_flag_Purge.Count > 0 Then
                ' The chain length that the current pass extends; it starts at 2, the seed length.
                Dim subwaysinglineindex As Integer = 2
                ' These lists are created once, outside the loop. After the first swap, the _Purge
                ' names point at these same lists, so later passes append longer chains into the
                ' lists being scanned, and earlier chains stay there. The first swap drops the
                ' seeds.
                Dim UpdatedNodesAlignmentsGrouped_2 As New List(Of List(Of Integer))
                Dim AllAlignmentsGrouped_SubListsBoolean_flag_2 As New List(Of Boolean)
                Dim AllAlignmentsGrouped_SubLists_2 As New List(Of List(Of Integer))
                Dim singlelineIntegers_2 As New List(Of Integer)
                Dim singlelineIntegers_i0 As Integer = 0
                ' Each pass clears flagalign and sets it again only when some chain was extended,
                ' so the loop stops after the first pass that adds nothing.
                Do While flagalign = True
                    flagalign = False
                    For subwaynodeindex = 0 To SubwayOptionNodesInput.Count - 1
                        For subwayalignmentindex = 0 To UpdatedNodesAlignmentsGrouped_Purge.Count - 1
                            ' At length 11 the pass jumps to the label before Loop and skips the
                            ' swap. flagalign is still False at that point, so the loop ends. The
                            ' last extensions are made in the length-10 pass, which gives chains
                            ' of 11 candidates and 10 edges.
                            If subwaysinglineindex >= 11 Then
                                GoTo loops
                            End If
                            ' Only chains exactly as long as this pass's length are extended. For
                            ' example, in the length-4 pass, chains of length 3 and freshly
                            ' appended chains of length 5 in the shared lists are skipped.
                            If AllAlignmentsGrouped_SubLists_Purge(subwayalignmentindex).Count = subwaysinglineindex Then
                                If singlelineIntegers_Purge(subwayalignmentindex) = 0 Then
                                    ' A forward extension needs an edge whose A equals the B of
                                    ' the path's last edge. That B is also the chain's last
                                    ' candidate, because forward extensions always append B.
                                    If SubwayOptionNodesInput(subwaynodeindex).CandidateAIndex = SubwayOptionNodesInput(UpdatedNodesAlignmentsGrouped_Purge(subwayalignmentindex)(UpdatedNodesAlignmentsGrouped_Purge(subwayalignmentindex).Count - 1)).CandidateBIndex Then
                                        Dim flagsubway As Boolean = True
                                        ' Rejects the edge if either end matches any chain
                                        ' candidate except the last one, which is the shared
                                        ' joint. For example, chain [7, 9, 3] accepts edge (3, 5)
                                        ' but rejects edge (3, 7).
                                        For subwaysinglineslineindex = 0 To AllAlignmentsGrouped_SubLists_Purge(subwayalignmentindex).Count - 2
                                            If AllAlignmentsGrouped_SubLists_Purge(subwayalignmentindex)(subwaysinglineslineindex) = SubwayOptionNodesInput(subwaynodeindex).CandidateAIndex Or AllAlignmentsGrouped_SubLists_Purge(subwayalignmentindex)(subwaysinglineslineindex) = SubwayOptionNodesInput(subwaynodeindex).CandidateBIndex Then
                                                flagsubway = False
                                            End If
                                        Next
                                        If flagsubway = True Then
                                            flagalign = True
                                            ' The parent's path and chain are copied element by
                                            ' element into new lists, so every grown chain has its
                                            ' own lists and the parent stays intact for its other
                                            ' extensions.
                                            Dim NewAlignmentPoints_Subway As New List(Of Integer)
                                            Dim NewAlignmentPoints_Subway_line As New List(Of Integer)
                                            For alignmentsingleline = 0 To UpdatedNodesAlignmentsGrouped_Purge(subwayalignmentindex).Count - 1
                                                NewAlignmentPoints_Subway.Add(UpdatedNodesAlignmentsGrouped_Purge(subwayalignmentindex)(alignmentsingleline))
                                            Next
                                            NewAlignmentPoints_Subway.Add(subwaynodeindex)
                                            For alignmentsinglelineindex = 0 To AllAlignmentsGrouped_SubLists_Purge(subwayalignmentindex).Count - 1
                                                NewAlignmentPoints_Subway_line.Add(AllAlignmentsGrouped_SubLists_Purge(subwayalignmentindex)(alignmentsinglelineindex))
                                            Next
                                            NewAlignmentPoints_Subway_line.Add(SubwayOptionNodesInput(subwaynodeindex).CandidateBIndex)
                                            UpdatedNodesAlignmentsGrouped_2.Add(NewAlignmentPoints_Subway)
                                            AllAlignmentsGrouped_SubListsBoolean_flag_2.Add(True)
                                            AllAlignmentsGrouped_SubLists_2.Add(NewAlignmentPoints_Subway_line)
                                            singlelineIntegers_2.Add(0)
                                        End If
                                    End If
                                ElseIf singlelineIntegers_Purge(subwayalignmentindex) = 1 Then
                                    ' Mirrors the forward case: the edge's B must equal the last
                                    ' edge's A, and the edge's A becomes the new chain end.
                                    If SubwayOptionNodesInput(subwaynodeindex).CandidateBIndex = SubwayOptionNodesInput(UpdatedNodesAlignmentsGrouped_Purge(subwayalignmentindex)(UpdatedNodesAlignmentsGrouped_Purge(subwayalignmentindex).Count - 1)).CandidateAIndex Then
                                        Dim flagsubway As Boolean = True
                                        For subwaysinglineslineindex = 0 To AllAlignmentsGrouped_SubLists_Purge(subwayalignmentindex).Count - 2
                                            If AllAlignmentsGrouped_SubLists_Purge(subwayalignmentindex)(subwaysinglineslineindex) = SubwayOptionNodesInput(subwaynodeindex).CandidateBIndex Or AllAlignmentsGrouped_SubLists_Purge(subwayalignmentindex)(subwaysinglineslineindex) = SubwayOptionNodesInput(subwaynodeindex).CandidateAIndex Then
                                                flagsubway = False
                                            End If
                                        Next
                                        If flagsubway = True Then
                                            flagalign = True
                                            Dim NewAlignmentPoints_Subway As New List(Of Integer)
                                            Dim NewAlignmentPoints_Subway_line As New List(Of Integer)
                                            For alignmentsingleline = 0 To UpdatedNodesAlignmentsGrouped_Purge(subwayalignmentindex).Count - 1
                                                NewAlignmentPoints_Subway.Add(UpdatedNodesAlignmentsGrouped_Purge(subwayalignmentindex)(alignmentsingleline))
                                            Next
                                            NewAlignmentPoints_Subway.Add(subwaynodeindex)
                                            For alignmentsinglelineindex = 0 To AllAlignmentsGrouped_SubLists_Purge(subwayalignmentindex).Count - 1
                                                NewAlignmentPoints_Subway_line.Add(AllAlignmentsGrouped_SubLists_Purge(subwayalignmentindex)(alignmentsinglelineindex))
                                            Next
                                            NewAlignmentPoints_Subway_line.Add(SubwayOptionNodesInput(subwaynodeindex).CandidateAIndex)
                                            UpdatedNodesAlignmentsGrouped_2.Add(NewAlignmentPoints_Subway)
                                            AllAlignmentsGrouped_SubListsBoolean_flag_2.Add(True)
                                            AllAlignmentsGrouped_SubLists_2.Add(NewAlignmentPoints_Subway_line)
                                            singlelineIntegers_2.Add(1)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                    ' The swap also runs when nothing was added. A first pass without extensions
                    ' therefore leaves the _Purge lists empty, and the result holds no chains, not
                    ' even the seeds.
                    UpdatedNodesAlignmentsGrouped_Purge = UpdatedNodesAlignmentsGrouped_2
                    AllAlignmentsGrouped_SubListsBoolean_flag_Purge = AllAlignmentsGrouped_SubListsBoolean_flag_2
                    AllAlignmentsGrouped_SubLists_Purge = AllAlignmentsGrouped_SubLists_2
                    singlelineIntegers_Purge = singlelineIntegers_2

                    subwaysinglineindex = subwaysinglineindex + 1
loops:
                Loop

            End If

            ' A later entry's flag is set False and then restored to True as soon as two different
            ' candidates turn up inside entry subwayalignmentindex0 itself. Chains that come out
            ' of the growth loop always hold at least two different candidates, so for them every
            ' flag ends True. The last index0 is skipped.
            For subwayalignmentindex0 = 0 To AllAlignmentsGrouped_SubListsBoolean_flag_Purge.Count - 1
                If subwayalignmentindex0 < AllAlignmentsGrouped_SubListsBoolean_flag_Purge.Count - 1 Then
                    For subwayalignmentindex = subwayalignmentindex0 To AllAlignmentsGrouped_SubListsBoolean_flag_Purge.Count - 1
                        If Not subwayalignmentindex = subwayalignmentindex0 And AllAlignmentsGrouped_SubListsBoolean_flag_Purge(subwayalignmentindex0) = True And AllAlignmentsGrouped_SubListsBoolean_flag_Purge(subwayalignmentindex) = True Then
                            AllAlignmentsGrouped_SubListsBoolean_flag_Purge(subwayalignmentindex) = False
                            For Each alignmentsinglineindexfrom In AllAlignmentsGrouped_SubLists_Purge(subwayalignmentindex0)
                                For Each alignmentsinglineindexto In AllAlignmentsGrouped_SubLists_Purge(subwayalignmentindex0)
                                    If Not alignmentsinglineindexfrom = alignmentsinglineindexto Then
                                        AllAlignmentsGrouped_SubListsBoolean_flag_Purge(subwayalignmentindex) = True
                                    End If
                                Next
                            Next
                        End If
                    Next
                End If
            Next


            'reverse items
            For subwayalignmentindex0 = 0 To AllAlignmentsGrouped_SubListsBoolean_flag_Purge.Count - 1
                ' Direction-1 paths were built walking away from SubwayIndex against the edges.
                ' Reversing the edge-index list orders them back toward SubwayIndex, so [2, 6, 8]
                ' becomes [8, 6, 2]. The matching candidate chain is not reversed.
                If AllAlignmentsGrouped_SubListsBoolean_flag_Purge(subwayalignmentindex0) = True And singlelineIntegers_Purge(subwayalignmentindex0) = 1 Then
                    Dim updatedNodesAlignmentsGrouped_Purge_reverse As New List(Of Integer)

                    For i = 0 To (UpdatedNodesAlignmentsGrouped_Purge(subwayalignmentindex0).Count - 1)
                        updatedNodesAlignmentsGrouped_Purge_reverse.Add(UpdatedNodesAlignmentsGrouped_Purge(subwayalignmentindex0)(UpdatedNodesAlignmentsGrouped_Purge(subwayalignmentindex0).Count - 1 - i))
                    Next

                    UpdatedNodesAlignmentsGrouped_Purge(subwayalignmentindex0) = updatedNodesAlignmentsGrouped_Purge_reverse
                End If

            Next

            Dim OnestationoneNodesAlignmentsGrouped_2 As New List(Of List(Of Integer))
            For subwayalignmentindex0 = 0 To AllAlignmentsGrouped_SubListsBoolean_flag_Purge.Count - 1
                ' Only flagged chains with more than one candidate reach item 0. Item 1 receives
                ' the whole _Purge chain list, including unflagged entries.
                If AllAlignmentsGrouped_SubListsBoolean_flag_Purge(subwayalignmentindex0) = True And AllAlignmentsGrouped_SubLists_Purge(subwayalignmentindex0).Count > 1 Then
                    OnestationoneNodesAlignmentsGrouped_2.Add(UpdatedNodesAlignmentsGrouped_Purge(subwayalignmentindex0))
                End If
            Next
            NewAlignmentPoints.Add(OnestationoneNodesAlignmentsGrouped_2)
            NewAlignmentPoints.Add(AllAlignmentsGrouped_SubLists_Purge)

            Return NewAlignmentPoints
        End Function

        ''' <summary>
        ''' For every station option whose reference point lies within minimumdistance of nodeStart,
        ''' gets that option's alignments. Each alignment is cut to the stretch between its points
        ''' nearest nodeStart and nodeEnd. The cut line is added to p3.SubwayLines only when its
        ''' nearest point to nodeEnd is within minimumEnddistance. All distances use X and Y only.
        ''' </summary>
        Public Shared Sub GenerateNodesForSubwayOptimization(ByRef p3 As Project3D_Deep, ByRef nodeStart As Node3D, ByRef nodeEnd As Node3D, Optional radious As Double = 190, Optional minimumdistance As Double = 200, Optional minimumEnddistance As Double = 200)
            Dim newSubwayOptionNodes As New List(Of SubwayAlignment)
            Dim networkRadious As Double = -1
            Dim minimumEnddist As Double = -1
            ' True for the first GenerateAllAlignmentsFromCandidate call only, even when that call
            ' returns no alignments.
            Dim firsttime_ = True
            Dim newLineV As New List(Of Integer)
            Dim SubwayOptionNodesList_station_i_min As New List(Of Integer)
            Dim SubwayOptionNodesList_station_i_used As New List(Of Integer)
            Dim newLine_i As New List(Of Integer)

            'Find nodes at start
            For i = 0 To p3.SubwayOptimizer.StationOptions.Count - 1
                ' Options whose first ST entry has no reference point are skipped. The others
                ' qualify when their distance to nodeStart is at most minimumdistance, inclusive.
                If p3.SubwayOptimizer.StationOptions(i).ST(0).PointOfRef Is Nothing = False Then
                    Dim newnode As Node3D
                    newnode = p3.SubwayOptimizer.StationOptions(i).ST(0).PointOfRef
                    networkRadious = Math.Sqrt((nodeStart.X - newnode.X) ^ 2 + (nodeStart.Y - newnode.Y) ^ 2)
                    If networkRadious <= minimumdistance Then
                        SubwayOptionNodesList_station_i_min.Add(i)
                    End If
                End If
            Next

            For subwaynodeIndex = 0 To SubwayOptionNodesList_station_i_min.Count - 1
                newSubwayOptionNodes = GenerateAllAlignmentsFromCandidate(p3, p3.SubwayOptimizer.StationOptions, SubwayOptionNodesList_station_i_min(subwaynodeIndex), firsttime_)
                firsttime_ = False
                If newSubwayOptionNodes.Count > 0 Then
                    ' Stores the position within the qualifying list, not the station option
                    ' index.
                    SubwayOptionNodesList_station_i_used.Add(subwaynodeIndex)
                    Dim closestEndNodeint As New List(Of Integer)
                    Dim closestStartNodeint As New List(Of Integer)
                    Dim toUse_i As New List(Of Boolean)
                    For i = 0 To newSubwayOptionNodes.Count - 1
                        newLine_i.Add(i)
                        ' Both sentinels are reset for each alignment. -1 can never equal a real
                        ' distance, so the first point always becomes the current best.
                        networkRadious = -1
                        minimumEnddist = -1
                        Dim Alignmentnodes = newSubwayOptionNodes(i).Points
                        closestEndNodeint.Add(-1)
                        closestStartNodeint.Add(-1)
                        For node_ii = 0 To Alignmentnodes.Count - 1
                            Dim Point3D = Alignmentnodes(node_ii).Point
                            Dim distALEnd As Double = Math.Sqrt((nodeEnd.X - Point3D.X) ^ 2 + (nodeEnd.Y - Point3D.Y) ^ 2)
                            Dim distALBegin As Double = Math.Sqrt((nodeStart.X - Point3D.X) ^ 2 + (nodeStart.Y - Point3D.Y) ^ 2)
                            ' Because the test uses <=, the later of two equally near points wins.
                            ' For example, end distances [50, 30, 30, 80] select index 2, and
                            ' start distances [10, 40, 60, 90] select index 0.
                            If minimumEnddist = -1 Or distALEnd <= minimumEnddist Then
                                closestEndNodeint(closestEndNodeint.Count - 1) = node_ii
                                minimumEnddist = distALEnd
                            End If
                            If networkRadious = -1 Or distALBegin <= networkRadious Then
                                closestStartNodeint(closestStartNodeint.Count - 1) = node_ii
                                networkRadious = distALBegin
                            End If
                        Next
                        ' An alignment with no points keeps minimumEnddist at -1 and passes this
                        ' test. Both of its indices stay -1, so it yields a line with no points.
                        If minimumEnddist > minimumEnddistance Then

                            toUse_i.Add(False)
                        Else
                            toUse_i.Add(True)

                        End If
                    Next
                    For i = 0 To closestEndNodeint.Count - 1
                        If toUse_i(i) = True Then
                            Dim newSubwayLine As New SubwayAlignment
                            ' Points are copied in ascending index order whichever end is nearer
                            ' nodeStart, so a line can run from the end side toward the start
                            ' side. With the example above, points 0 through 2 are taken. When the
                            ' two indices are equal no point is copied, yet the empty line is
                            ' still added.
                            If closestStartNodeint(i) < closestEndNodeint(i) Then
                                Dim newPoint2 As New AlignmentNode
                                Dim newPoint As New AlignmentNode
                                For node_ii = closestStartNodeint(i) To closestEndNodeint(i)

                                    newSubwayLine.Points.Add(newSubwayOptionNodes(i).Points(node_ii))

                                Next
                            ElseIf closestStartNodeint(i) > closestEndNodeint(i) Then
                                Dim newPoint2 As New AlignmentNode
                                Dim newPoint As New AlignmentNode
                                For node_ii = closestEndNodeint(i) To closestStartNodeint(i)
                                    newSubwayLine.Points.Add(newSubwayOptionNodes(i).Points(node_ii))
                                Next
                            End If
                            ' Only the Clone(True) result is stored; newSubwayLine itself is not
                            ' added.
                            p3.SubwayLines.Add(newSubwayLine.Clone(True))
                        End If

                    Next
                End If
            Next

        End Sub

        ''' <summary>
        ''' Follows the same steps as GenerateNodesForSubwayOptimization, but reads station options
        ''' from StationOptionsForCalculation and passes that list to
        ''' GenerateAllAlignmentsFromCandidate. The start filter uses Node_Distance, while the
        ''' per-point searches below still use planar X-Y distances.
        ''' </summary>
        Public Shared Sub GenerateNodesForSubwayAligment(ByRef p3 As Project3D_Deep, ByRef StationOptionsForCalculation As List(Of StationPositionCandidate), ByRef nodeStart As Node3D, ByRef nodeEnd As Node3D, Optional radious As Double = 190, Optional minimumdistance As Double = 200, Optional minimumEnddistance As Double = 200)
            Dim newSubwayOptionNodes As New List(Of SubwayAlignment)
            Dim networkRadious As Double = -1
            Dim minimumEnddist As Double = -1
            Dim firsttime_ = True
            Dim newLineV As New List(Of Integer)
            Dim SubwayOptionNodesList_station_i_min As New List(Of Integer)
            Dim SubwayOptionNodesList_station_i_used As New List(Of Integer)
            Dim newLine_i As New List(Of Integer)

            'Find nodes at start
            For i = 0 To StationOptionsForCalculation.Count - 1
                If StationOptionsForCalculation(i).ST(0).PointOfRef Is Nothing = False Then
                    Dim newnode As Node3D
                    newnode = StationOptionsForCalculation(i).ST(0).PointOfRef
                    networkRadious = Node_Distance(nodeStart, newnode)
                    If networkRadious <= minimumdistance Then
                        SubwayOptionNodesList_station_i_min.Add(i)
                    End If
                End If
            Next

            For subwaynodeIndex = 0 To SubwayOptionNodesList_station_i_min.Count - 1
                ' The index handed over refers to StationOptionsForCalculation, not to
                ' p3.SubwayOptimizer.StationOptions.
                newSubwayOptionNodes = GenerateAllAlignmentsFromCandidate(p3, StationOptionsForCalculation, SubwayOptionNodesList_station_i_min(subwaynodeIndex), firsttime_)
                firsttime_ = False
                If newSubwayOptionNodes.Count > 0 Then
                    SubwayOptionNodesList_station_i_used.Add(subwaynodeIndex)
                    Dim closestEndNodeint As New List(Of Integer)
                    Dim closestStartNodeint As New List(Of Integer)
                    Dim toUse_i As New List(Of Boolean)
                    For i = 0 To newSubwayOptionNodes.Count - 1
                        newLine_i.Add(i)
                        networkRadious = -1
                        minimumEnddist = -1
                        Dim Alignmentnodes = newSubwayOptionNodes(i).Points
                        closestEndNodeint.Add(-1)
                        closestStartNodeint.Add(-1)
                        For node_ii = 0 To Alignmentnodes.Count - 1
                            Dim Point3D = Alignmentnodes(node_ii).Point
                            Dim distALEnd As Double = Math.Sqrt((nodeEnd.X - Point3D.X) ^ 2 + (nodeEnd.Y - Point3D.Y) ^ 2)
                            Dim distALBegin As Double = Math.Sqrt((nodeStart.X - Point3D.X) ^ 2 + (nodeStart.Y - Point3D.Y) ^ 2)
                            ' The same tie rule applies: with <=, the last of several equally near
                            ' points is chosen for both ends.
                            If minimumEnddist = -1 Or distALEnd <= minimumEnddist Then
                                closestEndNodeint(closestEndNodeint.Count - 1) = node_ii
                                minimumEnddist = distALEnd
                            End If
                            If networkRadious = -1 Or distALBegin <= networkRadious Then
                                closestStartNodeint(closestStartNodeint.Count - 1) = node_ii
                                networkRadious = distALBegin
                            End If
                        Next
                        ' The threshold is inclusive, so an end distance exactly equal to
                        ' minimumEnddistance is kept.
                        If minimumEnddist > minimumEnddistance Then

                            toUse_i.Add(False)
                        Else
                            toUse_i.Add(True)

                        End If
                    Next
                    For i = 0 To closestEndNodeint.Count - 1
                        If toUse_i(i) = True Then
                            Dim newSubwayLine As New SubwayAlignment
                            ' The points are again taken in ascending index order, and equal
                            ' indices store a line without points.
                            If closestStartNodeint(i) < closestEndNodeint(i) Then
                                Dim newPoint2 As New AlignmentNode
                                Dim newPoint As New AlignmentNode
                                For node_ii = closestStartNodeint(i) To closestEndNodeint(i)

                                    newSubwayLine.Points.Add(newSubwayOptionNodes(i).Points(node_ii))

                                Next
                            ElseIf closestStartNodeint(i) > closestEndNodeint(i) Then
                                Dim newPoint2 As New AlignmentNode
                                Dim newPoint As New AlignmentNode
                                For node_ii = closestEndNodeint(i) To closestStartNodeint(i)
                                    newSubwayLine.Points.Add(newSubwayOptionNodes(i).Points(node_ii))
                                Next
                            End If
                            p3.SubwayLines.Add(newSubwayLine.Clone(True))
                        End If

                    Next
                End If
            Next

        End Sub

        ''' <summary>
        ''' Builds a single line. It takes the alignments of the station option whose reference
        ''' point is nearest nodeStart. From all of those alignments it picks the one point nearest
        ''' nodeEnd, then finds that alignment's point nearest nodeStart. The span between the two
        ''' points, capped with copies of nodeStart and nodeEnd, is added to p3.SubwayLines.
        ''' </summary>
        Public Shared Sub GenerateNodesForSubwayOptimizationOld(ByRef p3 As Project3D_Deep, ByRef nodeStart As Node3D, ByRef nodeEnd As Node3D, Optional radious As Double = 190, Optional minimumdistance As Double = 400)
            'variables station size
            Dim SubNodeAsubwaynodeIndex_start As Integer = -1
            ' _end holds the chosen alignment's index and _node the index of its point nearest
            ' nodeEnd. _start first holds a station option index and later a point index.
            Dim SubNodeAsubwaynodeIndex_end As Integer = -1
            Dim SubNodeAsubwaynodeIndex_node As Integer = -1
            Dim newSubwayOptionNodes As New List(Of SubwayAlignment)
            Dim networkRadious As Double = -1
            Dim networkRadious_end As Double = -1
            Dim newSubwayLine As New SubwayAlignment
            Dim AlignmentPoints As New List(Of Integer)
            Dim newLineV As New List(Of Integer)
            Dim newLine As New List(Of Integer)
            Dim minimumEnddist As Double = -1
            Dim firsttime_ = True

            'put points first line
            For i = 0 To p3.SubwayOptimizer.StationOptions.Count - 1

                Dim newnode As Node3D
                newnode = p3.SubwayOptimizer.StationOptions(i).ST(0).PointOfRef
                If newnode Is Nothing Then Continue For
                Dim newradiousBegin As Double = Math.Sqrt((nodeStart.X - newnode.X) ^ 2 + (nodeStart.Y - newnode.Y) ^ 2)
                ' Strict < keeps the first of equally near options. If no option has a reference
                ' point, the index stays -1 and is passed on as it is.
                If networkRadious = -1 Or newradiousBegin < networkRadious Then
                    SubNodeAsubwaynodeIndex_start = i
                    networkRadious = newradiousBegin
                End If

            Next

            newSubwayOptionNodes = GenerateAllAlignmentsFromCandidate(p3, p3.SubwayOptimizer.StationOptions, SubNodeAsubwaynodeIndex_start, firsttime_)
            firsttime_ = False
            ' networkRadious is reset because it is reused below for the start search on the
            ' chosen alignment. The end search keeps its own networkRadious_end.
            networkRadious = -1
            For i = 0 To newSubwayOptionNodes.Count - 1

                Dim Alignmentnodes = newSubwayOptionNodes(i).Points
                For node_ii = 0 To Alignmentnodes.Count - 1
                    Dim Point3D = Alignmentnodes(node_ii).Point
                    Dim distALEnd As Double = Math.Sqrt((nodeEnd.X - Point3D.X) ^ 2 + (nodeEnd.Y - Point3D.Y) ^ 2)
                    ' A single search runs across all alignments, and the alignment holding the
                    ' point nearest nodeEnd wins. For example, a point 12 away in alignment 3
                    ' beats a point 15 away in alignment 0.
                    If networkRadious_end = -1 Or distALEnd < networkRadious_end Then
                        SubNodeAsubwaynodeIndex_end = i
                        networkRadious_end = distALEnd
                        SubNodeAsubwaynodeIndex_node = node_ii
                    End If
                Next
            Next
            ' Requires at least one alignment with a point; otherwise _end is still -1 and the
            ' List indexer throws ArgumentOutOfRangeException.
            For node_ii = 0 To newSubwayOptionNodes(SubNodeAsubwaynodeIndex_end).Points.Count - 1
                Dim Point3D = newSubwayOptionNodes(SubNodeAsubwaynodeIndex_end).Points(node_ii).Point
                Dim distALBegin As Double = Math.Sqrt((nodeStart.X - Point3D.X) ^ 2 + (nodeStart.Y - Point3D.Y) ^ 2)
                If networkRadious = -1 Or distALBegin < networkRadious Then
                    ' From here on, the start variable holds a point index within the chosen
                    ' alignment.
                    SubNodeAsubwaynodeIndex_start = node_ii
                    networkRadious = distALBegin
                End If
            Next

            ' The line always follows ascending point order, so the cap added first is the
            ' endpoint whose nearest point has the lower index. When both nearest points are the
            ' same point, nothing is added, yet the empty line is still stored.
            If SubNodeAsubwaynodeIndex_start < SubNodeAsubwaynodeIndex_node Then
                Dim newPoint2 As New AlignmentNode
                Dim newPoint As New AlignmentNode
                newPoint.Point = nodeStart.Clone
                newSubwayLine.Points.Add(newPoint.Clone)
                For i = SubNodeAsubwaynodeIndex_start To SubNodeAsubwaynodeIndex_node
                    newSubwayLine.Points.Add(newSubwayOptionNodes(SubNodeAsubwaynodeIndex_end).Points(i))
                Next
                newPoint2.Point = nodeEnd.Clone
                newSubwayLine.Points.Add(newPoint2.Clone)

            ElseIf SubNodeAsubwaynodeIndex_start > SubNodeAsubwaynodeIndex_node Then
                Dim newPoint2 As New AlignmentNode
                Dim newPoint As New AlignmentNode
                newPoint.Point = nodeEnd.Clone
                newSubwayLine.Points.Add(newPoint.Clone)
                For i = SubNodeAsubwaynodeIndex_node To SubNodeAsubwaynodeIndex_start
                    newSubwayLine.Points.Add(newSubwayOptionNodes(SubNodeAsubwaynodeIndex_end).Points(i))
                Next
                newPoint2.Point = nodeStart.Clone
                newSubwayLine.Points.Add(newPoint2.Clone)
            End If

            ' Stored directly, without Clone, unlike in the two routines above.
            p3.SubwayLines.Add(newSubwayLine)

        End Sub

        ''' <summary>
        ''' Returns four points: A1 and B1 on either side of A, then C1 and D1 on either side of B,
        ''' with A1 and C1 on the same side. They lie on the
        ''' perpendiculars to AB through A and B.
        ''' </summary>
        Public Shared Function get_parallel_points(ByRef A As Node3D, ByRef B As Node3D, ByRef Distance As Double)
            Dim d As New List(Of Node3D)
            Dim L As Double = Node_Distance(A, B)

            'get the x and y saps for the A and B

            Dim A1, B1, C1, D1 As Node3D
            ' A1 and B1 start from A.Clone, and C1 and D1 from B.Clone. Only X and Y are changed
            ' below.
            A1 = A.Clone
            B1 = A.Clone
            C1 = B.Clone
            D1 = B.Clone

            ' A horizontal AB, or A equal to B, has vertical perpendiculars, and the slope below
            ' would divide by zero. The points are therefore moved straight up and down. For
            ' example, A(0,0), B(10,0) and Distance 5 give A1(0,5), B1(0,-5), C1(10,5), D1(10,-5).
            If (B.Y - A.Y) = 0 Then
                A1.Y += Distance
                C1.Y += Distance
                B1.Y -= Distance
                D1.Y -= Distance
                d.Add(A1)
                d.Add(B1)
                d.Add(C1)
                d.Add(D1)
                Return d
            End If

            'for every line we have two parallel lines
            Dim slope As Double = (A.X - B.X) / (B.Y - A.Y)
            ' c and C2 are the intercepts of the perpendiculars through A and B. Both lines share
            ' slope, which is the negative reciprocal of AB's slope. For example, A(0,0) and
            ' B(10,10) give slope -1, c 0 and C2 20.
            Dim c As Double = A.Y - A.X * slope
            Dim C2 As Double = B.Y - B.X * slope

            'check if it is up to down or is left to right
            'it is directed up to down
            If Math.Abs(slope) < 1 Then
                'for the A
                A1.X += +Distance
                ' Steps Distance along X, so the true offset is Distance*Sqrt(1+slope^2). Example:
                ' slope 0.5 and Distance 10 put A1 at (10,5) from A, about 11.18 away.
                A1.Y = A1.X * slope + c

                ' B1 steps the opposite way along the same perpendicular through A. A vertical AB
                ' gives slope 0, so A(0,0), B(0,10) and Distance 5 give A1(5,0), B1(-5,0),
                ' C1(5,10), D1(-5,10).
                B1.X -= +Distance
                B1.Y = B1.X * slope + c

                ' C1 takes the same +Distance step as A1, which keeps A1 and C1 on the same side
                ' of AB.
                C1.X += +Distance
                C1.Y = C1.X * slope + C2
                'add the fourth node
                D1.X -= +Distance
                D1.Y = D1.X * slope + C2

                'it is directed left to right
            Else
                'for the A

                A1.Y += Distance
                ' Steps Distance along Y. Slope magnitude is at least 1 here, so the division is never by
                ' zero, and the true offset is Distance*Sqrt(1+1/slope^2).
                A1.X = (A1.Y - c) / slope

                ' A(0,0), B(10,10) and Distance 5 land in this branch because the slope magnitude
                ' is exactly 1. They give A1(-5,5), B1(5,-5), C1(5,15) and D1(15,5), each about
                ' 7.07 from its base point.
                B1.Y -= Distance
                B1.X = (B1.Y - c) / slope

                C1.Y += Distance
                C1.X = (C1.Y - C2) / slope

                D1.Y -= Distance
                D1.X = (D1.Y - C2) / slope

            End If

            ' The result always holds four points, and the return type is implicit Object.
            d.Add(A1)
            d.Add(B1)
            d.Add(C1)
            d.Add(D1)
            Return d
        End Function

    End Class

End Module
