' Builds candidate subway route segments between pairs of station candidates by routing along road
' data, stores them on the project as SubwayOptionNodes records, and chains those records into
' multi-station alignments. GenerateAllAlignmentsFromCandidate fills p3.SubwayOptionNodes, with
' one record per station pair, road pair and end orientation that yields a route, and removes
' duplicates with SimplyfyData. It then hands off either to GenerateAlignments, which covers every
' station option, or to genereateAligmentsForGivenStation. Records refer to each other only by
' list index, so the node list must be complete before any chaining runs. Every finished alignment
' is passed through FRM_RadiusAnalysis.CalculateAllAnglesCalled, and alignments for which it
' returns Nothing are dropped.
Option Strict Off
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.Xml.Serialization
Imports MathNet.Numerics.LinearAlgebra.Factorization
Imports HelixPile.SubwayOptionNodes
Imports Newtonsoft.Json
Partial Module MOD_SubwayAlignment
    Partial Public Class SubwayOptionNodes
        ''' <summary>
        ''' Returns the analysed alignments from the chaining step. The candidate indices stored in
        ''' the records are positions in StationList, while the chaining step reads
        ''' p3.SubwayOptimizer.StationOptions with those same indices, so both lists must hold the
        ''' stations in the same order.
        ''' </summary>
        Public Shared Function GenerateAllAlignmentsFromCandidate(ByRef p3 As MOD_3D_Project.Project3D_Deep, ByRef StationList As List(Of MOD_SubwayAlignmentOptimization.StationPositionCandidate), Optional StationNumber As Integer = -1, Optional CreateNewNodes As Boolean = True)
            Dim Nodes As New List(Of MOD_NodeClass.NODE)
            Dim alignments2 As New List(Of SubwayAlignment)
            Dim SubwaysOptionList As New List(Of SubwayAlignment)
            Dim Pts As New List(Of List(Of MOD_RC_Slab.Node3D))
            Dim disconnectedRoadsIndex As New List(Of List(Of Integer))
            ' With CreateNewNodes False, the records already on p3 are reused unchanged and only
            ' the chaining step runs.
            If CreateNewNodes Then
                ' Both collections are emptied first, so a rebuild never mixes new records with
                ' ones from an earlier run.
                p3.CadMapperRoads.alignment.Clear()
                p3.SubwayOptionNodes.Clear()
                'under development is finding bi-directional connsions between candidates
                For i = 0 To StationList.Count - 1
                    For j = 0 To StationList.Count - 1
                        ' Ordered pairs are used, so (0,1) and (1,0) are checked separately and
                        ' can each produce records.
                        If Not i = j Then
                            Dim StationCandidateA = StationList(i)
                            Dim StationCandidateB = StationList(j)
                            Dim alignment As New SubwayAlignment
                            Dim Points As New List(Of AlignmentNode)
                            ' In the first pass, A's points are given in the order PT_OUT, PT_IN,
                            ' and every record it creates has ConnectionA = 1.
                            For k = 0 To StationCandidateA.RoadRef.Count - 1
                                For l = 0 To StationCandidateB.RoadRef.Count - 1
                                    ' The same four numeric arguments are passed in both passes.
                                    ' Only results 1 and 2 create anything, and any other value
                                    ' skips this road pair.
                                    Dim check As Integer = StationsConnectionCheck(StationCandidateA.PT_OUT(k), StationCandidateA.PT_IN(k), StationCandidateB.PT_IN(l), StationCandidateB.PT_OUT(l), StationCandidateA.RoadRef(k), StationCandidateB.RoadRef(l), 500, 3000, 1.5707963267948966, 1.0471975511965976)
                                    ' Result 1 gives B's points as PT_IN, PT_OUT and stores
                                    ' ConnectionB = 0. Result 2 gives them as PT_OUT, PT_IN and
                                    ' stores ConnectionB = 1.
                                    Select Case check
                                        Case 1
                                            Dim newSubwayNodes As List(Of MOD_RC_Slab.Node3D) = GetNodesFromRoads(StationCandidateA.PT_OUT(k), StationCandidateA.PT_IN(k), StationCandidateB.PT_IN(l), StationCandidateB.PT_OUT(l), StationCandidateA.RoadRef(k), StationCandidateB.RoadRef(l), p3, StationCandidateA.ST(k).PointOfRef, StationCandidateB.ST(l).PointOfRef)
                                            ' GetNodesFromRoads returns an empty list rather than
                                            ' Nothing when no route is found, so the Count test is
                                            ' what keeps routeless pairs out.
                                            If newSubwayNodes IsNot Nothing AndAlso newSubwayNodes.Count > 0 Then
                                                Dim newSubwayNodeI As New SubwayOptionNodes
                                                newSubwayNodeI.ConnectionA = 1
                                                newSubwayNodeI.ConnectionB = 0
                                                newSubwayNodeI.CandidateAIndex = i
                                                newSubwayNodeI.CandidateBIndex = j
                                                newSubwayNodeI.pointinCanA = k
                                                newSubwayNodeI.pointinCanB = l
                                                newSubwayNodeI.NodeList = newSubwayNodes
                                                p3.SubwayOptionNodes.Add(newSubwayNodeI)
                                            End If

                                        Case 2
                                            Dim newSubwayNodes As List(Of MOD_RC_Slab.Node3D) = GetNodesFromRoads(StationCandidateA.PT_OUT(k), StationCandidateA.PT_IN(k), StationCandidateB.PT_OUT(l), StationCandidateB.PT_IN(l), StationCandidateA.RoadRef(k), StationCandidateB.RoadRef(l), p3, StationCandidateA.ST(k).PointOfRef, StationCandidateB.ST(l).PointOfRef)
                                            If newSubwayNodes IsNot Nothing AndAlso newSubwayNodes.Count > 0 Then
                                                Dim newSubwayNodeI As New SubwayOptionNodes
                                                newSubwayNodeI.ConnectionA = 1
                                                newSubwayNodeI.ConnectionB = 1
                                                newSubwayNodeI.CandidateAIndex = i
                                                newSubwayNodeI.CandidateBIndex = j
                                                newSubwayNodeI.pointinCanA = k
                                                newSubwayNodeI.pointinCanB = l
                                                newSubwayNodeI.NodeList = newSubwayNodes
                                                p3.SubwayOptionNodes.Add(newSubwayNodeI)
                                            End If

                                    End Select

                                Next
                            Next
                            ' The second pass repeats the check with A's points reversed to PT_IN,
                            ' PT_OUT and stores ConnectionA = 0. Over both passes, the pair
                            ' (ConnectionA, ConnectionB) therefore records the argument order: A
                            ' out-in with B in-out gives (1,0), A out-in with B out-in gives
                            ' (1,1), A in-out with B in-out gives (0,0), and A in-out with B
                            ' out-in gives (0,1).
                            For k = 0 To StationCandidateA.RoadRef.Count - 1
                                For l = 0 To StationCandidateB.RoadRef.Count - 1
                                    Dim check As Integer = StationsConnectionCheck(StationCandidateA.PT_IN(k), StationCandidateA.PT_OUT(k), StationCandidateB.PT_IN(l), StationCandidateB.PT_OUT(l), StationCandidateA.RoadRef(k), StationCandidateB.RoadRef(l), 500, 3000, 1.5707963267948966, 1.0471975511965976)
                                    Select Case check
                                        Case 1
                                            Dim checkIsThere As New List(Of Integer)
                                            checkIsThere.Add(i)
                                            checkIsThere.Add(j)
                                            checkIsThere.Add(check)
                                            disconnectedRoadsIndex.Add(checkIsThere)
                                            Dim newSubwayNodes As List(Of MOD_RC_Slab.Node3D) = GetNodesFromRoads(StationCandidateA.PT_IN(k), StationCandidateA.PT_OUT(k), StationCandidateB.PT_IN(l), StationCandidateB.PT_OUT(l), StationCandidateA.RoadRef(k), StationCandidateB.RoadRef(l), p3, StationCandidateA.ST(k).PointOfRef, StationCandidateB.ST(l).PointOfRef)
                                            If newSubwayNodes IsNot Nothing AndAlso newSubwayNodes.Count > 0 Then
                                                Dim newSubwayNodeI As New SubwayOptionNodes
                                                newSubwayNodeI.ConnectionA = 0
                                                newSubwayNodeI.ConnectionB = 0
                                                newSubwayNodeI.CandidateAIndex = i
                                                newSubwayNodeI.CandidateBIndex = j
                                                newSubwayNodeI.pointinCanA = k
                                                newSubwayNodeI.pointinCanB = l
                                                newSubwayNodeI.NodeList = newSubwayNodes
                                                p3.SubwayOptionNodes.Add(newSubwayNodeI)
                                            End If
                                        Case 2
                                            Dim newSubwayNodes As List(Of MOD_RC_Slab.Node3D) = GetNodesFromRoads(StationCandidateA.PT_IN(k), StationCandidateA.PT_OUT(k), StationCandidateB.PT_OUT(l), StationCandidateB.PT_IN(l), StationCandidateA.RoadRef(k), StationCandidateB.RoadRef(l), p3, StationCandidateA.ST(k).PointOfRef, StationCandidateB.ST(l).PointOfRef)
                                            If newSubwayNodes IsNot Nothing AndAlso newSubwayNodes.Count > 0 Then
                                                Dim newSubwayNodeI As New SubwayOptionNodes
                                                newSubwayNodeI.ConnectionA = 0
                                                newSubwayNodeI.ConnectionB = 1
                                                newSubwayNodeI.CandidateAIndex = i
                                                newSubwayNodeI.CandidateBIndex = j
                                                newSubwayNodeI.pointinCanA = k
                                                newSubwayNodeI.pointinCanB = l
                                                newSubwayNodeI.NodeList = newSubwayNodes
                                                p3.SubwayOptionNodes.Add(newSubwayNodeI)
                                            End If


                                    End Select

                                Next
                            Next


                        End If
                    Next
                Next
                ' Duplicates are collapsed before chaining, because the chaining functions refer
                ' to records by their position in this list.
                p3.SubwayOptionNodes = SimplyfyData(p3.SubwayOptionNodes)
            End If

            ' StationNumber -1 means chains are built from every station option. Note that the two
            ' branches pass different radii to the radius analysis, 100 and 500.
            If StationNumber = -1 Then
                SubwaysOptionList = GenerateAlignments(p3, 100, 22)
            Else
                SubwaysOptionList = genereateAligmentsForGivenStation(p3, StationNumber, 500, 22)
            End If
            Return SubwaysOptionList
        End Function

        ''' <summary>
        ''' Converts the four end points to NODE, asks the project's road data for a route between
        ''' the two road sets, and copies each returned node back into a new Node3D. Only X, Y and Z
        ''' are carried over. When the road query returns Nothing or nothing at all, the result is
        ''' an empty list.
        ''' </summary>
        Public Shared Function GetNodesFromRoads(ByRef NodeAStart As MOD_RC_Slab.Node3D, ByRef NodeAEnd As MOD_RC_Slab.Node3D, ByRef NodeBStart As MOD_RC_Slab.Node3D, ByRef NodeBEnd As MOD_RC_Slab.Node3D, ByRef roadAindex As List(Of Integer), ByRef roadBindex As List(Of Integer), ByRef p3 As MOD_3D_Project.Project3D_Deep, ByRef centera As MOD_RC_Slab.Node3D, ByRef centerB As MOD_RC_Slab.Node3D)
            Dim NA As MOD_NodeClass.NODE = NodeAStart.ToNode
            Dim NA2 As MOD_NodeClass.NODE = NodeAEnd.ToNode
            Dim NA3 As MOD_NodeClass.NODE = NodeBStart.ToNode
            Dim NA4 As MOD_NodeClass.NODE = NodeBEnd.ToNode
            Dim newMetroSection As New List(Of MOD_RC_Slab.Node3D)
            ' The road index lists and the two station reference points are passed through
            ' unchanged; all route finding happens inside this call.
            Dim newnodes As List(Of MOD_NodeClass.NODE) = p3.CadMapperRoads.checkAndReturnSubwayRoutesInside(roadAindex, roadBindex, NA, NA2, NA3, NA4, centera, centerB)
            If newnodes IsNot Nothing AndAlso newnodes.Count > 0 Then
                For Each n In newnodes
                    Dim node As New MOD_RC_Slab.Node3D
                    node.X = n.X
                    node.Y = n.Y
                    node.Z = n.Z
                    newMetroSection.Add(node)
                Next
            End If
            Return newMetroSection
        End Function
        ''' <summary>
        ''' Keeps the first entry of each group sharing both candidate indices, both point indices,
        ''' ConnectionA/B and the node count. Node coordinates are not compared, so two routes
        ''' with equal counts and ends collapse to whichever was added first. Order is kept, but list indices
        ''' shift.
        ''' </summary>
        Public Shared Function SimplyfyData(ByRef SubwayOptionNodesInput As List(Of SubwayOptionNodes))
            Dim cleanSubwayOptionList As New List(Of SubwayOptionNodes)
            ' One keep flag per input record, all starting True, so a record is dropped only if an
            ' earlier record matches it.
            Dim checkListquary As New List(Of Boolean)
            For i = 0 To SubwayOptionNodesInput.Count - 1
                checkListquary.Add(True)
            Next
            For i = 0 To SubwayOptionNodesInput.Count - 1
                ' Only later records are compared against each one, so the first of any matching
                ' group always survives. For records 0, 1 and 2 where 0 and 2 match, the output is
                ' [0, 1], and the old record 2 has no counterpart.
                For j = i + 1 To SubwayOptionNodesInput.Count - 1
                    If SubwayOptionNodesInput(j).CandidateAIndex = SubwayOptionNodesInput(i).CandidateAIndex _
                        And SubwayOptionNodesInput(j).CandidateBIndex = SubwayOptionNodesInput(i).CandidateBIndex _
                        And SubwayOptionNodesInput(j).NodeList.Count = SubwayOptionNodesInput(i).NodeList.Count _
                        And SubwayOptionNodesInput(j).pointinCanA = SubwayOptionNodesInput(i).pointinCanA _
                        And SubwayOptionNodesInput(j).pointinCanB = SubwayOptionNodesInput(i).pointinCanB _
                        And SubwayOptionNodesInput(j).ConnectionA = SubwayOptionNodesInput(i).ConnectionA _
                        And SubwayOptionNodesInput(j).ConnectionB = SubwayOptionNodesInput(i).ConnectionB Then
                        checkListquary(j) = False
                    End If

                Next

            Next
            ' Survivors are copied in input order.
            For i = 0 To checkListquary.Count - 1
                If checkListquary(i) Then
                    cleanSubwayOptionList.Add(SubwayOptionNodesInput(i))
                End If
            Next

            Return cleanSubwayOptionList
        End Function
        ''' <summary>
        ''' Chains start from each station option index in turn. Every chain becomes one alignment
        ''' carrying its stations and the nodes of all its links. The points of each alignment are
        ''' then thinned to unique X,Y positions before the radius analysis. Depth is written into
        ''' every station template.
        ''' </summary>
        Public Shared Function GenerateAlignments(ByRef p3 As MOD_3D_Project.Project3D_Deep, Optional ByVal Radius As Double = 100, Optional ByVal depth As Double = 22)
            Dim subwayList As New List(Of SubwayAlignment)
            Dim subwayListPostprocessed As New List(Of SubwayAlignment)
            ' Each station option index is used as the starting station of the chain search.
            For i = 0 To p3.SubwayOptimizer.StationOptions.Count - 1
                'one Station based
                Dim connectionchek As List(Of List(Of Integer)) = FindPosibleConnectionsAndGenerateAlignments(p3.SubwayOptionNodes, i)


                ' A station with no outgoing record gives Nothing or an empty list and adds no
                ' alignment.
                If connectionchek IsNot Nothing AndAlso connectionchek.Count > 0 Then

                    For Each connection In connectionchek
                        Dim SubwayAlignment As New SubwayAlignment
                        ' The chain's stations: the first link's A station, then every link's B
                        ' station.
                        Dim chainStations As New List(Of Integer)
                        ' Example: the chain [0, 2], where record 0 goes from station 0 to 1 and
                        ' record 2 from 1 to 2, gives the stations [0, 1, 2]. There is always one
                        ' more station than there are links.
                        chainStations.Add(p3.SubwayOptionNodes(connection(0)).CandidateAIndex)
                        For Each linkIndex In connection
                            chainStations.Add(p3.SubwayOptionNodes(linkIndex).CandidateBIndex)
                        Next
                        For l = 0 To chainStations.Count - 1
                            Dim spt As New StationTemplate
                            spt.Depth = depth
                            ' Only the first template, ST(0), of each station option is copied.
                            ' Depth comes from the argument rather than from the template.
                            spt.PointOfRef = p3.SubwayOptimizer.StationOptions(chainStations(l)).ST(0).PointOfRef
                            spt.width = p3.SubwayOptimizer.StationOptions(chainStations(l)).ST(0).width
                            spt.Length = p3.SubwayOptimizer.StationOptions(chainStations(l)).ST(0).Length
                            spt.Points = p3.SubwayOptimizer.StationOptions(chainStations(l)).ST(0).Points
                            SubwayAlignment.Stations.Add(spt)
                        Next
                        For k = 0 To connection.Count - 1
                            ' All but the last two nodes of each link are copied here, and those
                            ' two are appended just below. The stations were all added above. For
                            ' a 5-node link, nodes 0 to 2 are copied now and nodes 3 and 4 after.
                            ' Each link needs at least two nodes.
                            For l = 0 To p3.SubwayOptionNodes(connection(k)).NodeList.Count - 3
                                Dim node As New AlignmentNode
                                node.Shape = 0
                                node.Point = p3.SubwayOptionNodes(connection(k)).NodeList(l).Clone
                                SubwayAlignment.Points.Add(node.Clone)

                            Next
                            Dim node1 As New AlignmentNode
                            node1.Shape = 0
                            node1.Point = p3.SubwayOptionNodes(connection(k)).NodeList(p3.SubwayOptionNodes(connection(k)).NodeList.Count - 2).Clone()
                            SubwayAlignment.Points.Add(node1.Clone)
                            node1.Point = p3.SubwayOptionNodes(connection(k)).NodeList(p3.SubwayOptionNodes(connection(k)).NodeList.Count - 1).Clone()
                            SubwayAlignment.Points.Add(node1.Clone)
                        Next
                        If SubwayAlignment IsNot Nothing Then
                            subwayList.Add(SubwayAlignment.Clone(True))
                        End If


                    Next
                End If
            Next

            'post processd subways list

            For Each sub1 In subwayList

                Dim newPT As New List(Of AlignmentNode)
                ' The list is seeded with the first point. The loop below then meets that same
                ' point again, finds it already present and skips it.
                newPT.Add(sub1.Points(0))
                For Each pt In sub1.Points
                    Dim overlapped As Boolean = False
                    For Each ptc In newPT
                        ' Points are compared by exact X and Y equality, with Z ignored, against
                        ' every point kept so far and not only the previous one. For example,
                        ' (0,0), (10,0), (10,0), (20,5), (0,0) becomes (0,0), (10,0), (20,5), so
                        ' shared link ends and any return to an earlier position are removed.
                        If ptc.Point.X = pt.Point.X AndAlso ptc.Point.Y = pt.Point.Y Then
                            overlapped = True
                            Exit For
                        End If
                    Next
                    If Not overlapped Then
                        newPT.Add(pt.Clone)
                    End If
                Next
                sub1.Points.Clear()
                sub1.Points = newPT
                ' The radius analysis decides the final shape. When it returns Nothing, the
                ' alignment is left out of the result.
                Dim newsubway As SubwayAlignment = FRM_RadiusAnalysis.CalculateAllAnglesCalled(Radius, sub1)
                If newsubway IsNot Nothing Then
                    subwayListPostprocessed.Add(newsubway.Clone(True))
                End If
            Next


            Return subwayListPostprocessed
        End Function
        ''' <summary>
        ''' FindPosibleConnectionsAndGenerateAlignments2 must return a list with at least two
        ''' entries. The second entry must have a station list for every group in the first. Each
        ''' record index in a group becomes its own alignment, and all alignments from one group
        ''' share that group's stations.
        ''' </summary>
        Public Shared Function genereateAligmentsForGivenStation(ByRef p3 As MOD_3D_Project.Project3D_Deep, ByRef StationReference As Integer, Optional radius As Double = 100, Optional depth As Double = 22)
            Dim subwayList As New List(Of SubwayAlignment)
            Dim subwayListPostprocessed As New List(Of SubwayAlignment)
            Dim connectedListainnerList As List(Of List(Of List(Of Integer))) = FindPosibleConnectionsAndGenerateAlignments2(p3.SubwayOptionNodes, StationReference)
            Dim connectedListA = connectedListainnerList(0)
            ' In this function, subwayListPostprocessed collects the alignments before analysis,
            ' and subwayList receives the analysed ones that are returned.
            Dim connectedListB = connectedListainnerList(1)

            If connectedListA IsNot Nothing AndAlso connectedListA.Count > 0 Then
                For i = 0 To connectedListA.Count - 1
                    Dim connectionchek = connectedListA(i)
                    Dim StationTemplates = connectedListB(i)


                    For j = 0 To connectionchek.Count - 1
                        Dim SubwayAlignment As New SubwayAlignment
                        'for m = 1 to Last-1 ensures no station options repeated inside one alignment
                        For k = 1 To p3.SubwayOptionNodes(connectionchek(j)).NodeList.Count - 1
                            Dim node As New AlignmentNode
                            node.Shape = 0
                            node.Point = p3.SubwayOptionNodes(connectionchek(j)).NodeList(k).Clone
                            SubwayAlignment.Points.Add(node.Clone)

                        Next
                        ' The stations come from the group's list, connectedListB(i), not from the
                        ' record itself, so every alignment built in this loop gets the same
                        ' station templates.
                        For l = 0 To StationTemplates.Count - 1
                            Dim spt As New StationTemplate
                            spt.Depth = depth
                            spt.PointOfRef = p3.SubwayOptimizer.StationOptions(StationTemplates(l)).ST(0).PointOfRef
                            spt.width = p3.SubwayOptimizer.StationOptions(StationTemplates(l)).ST(0).width
                            spt.Length = p3.SubwayOptimizer.StationOptions(StationTemplates(l)).ST(0).Length
                            spt.Points = p3.SubwayOptimizer.StationOptions(StationTemplates(l)).ST(0).Points
                            SubwayAlignment.Stations.Add(spt)
                        Next

                        If SubwayAlignment IsNot Nothing Then
                            subwayListPostprocessed.Add(SubwayAlignment.Clone(True))
                        End If

                    Next

                Next
            End If

            'post processd subways list
            For Each sub1 In subwayListPostprocessed
                Dim newPT As New List(Of AlignmentNode)
                ' Unlike GenerateAlignments, the points are not thinned by X,Y before this
                ' analysis.
                Dim newsubway As SubwayAlignment = FRM_RadiusAnalysis.CalculateAllAnglesCalled(radius, sub1)
                If newsubway IsNot Nothing Then
                    subwayList.Add(newsubway.Clone(True))
                End If
            Next


            Return subwayList
        End Function
        ''' <summary>
        ''' Returns True only when the check point lies strictly between A and B in both X and Y,
        ''' that is, inside the open axis-aligned box spanned by the two points. It does not test
        ''' whether the point is on the line itself. With A (0,0) and B (10,5), the point (5,2)
        ''' gives True, while (5,0) gives False because its Y equals A's.
        ''' </summary>
        Function CheckIsInsideLine(ByRef Line_Point_A As MOD_RC_Slab.Node3D, ByRef Line_Point_B As MOD_RC_Slab.Node3D, ByRef Line_Point_Check As MOD_RC_Slab.Node3D)
            Dim inLie As Boolean = False
            If ((Line_Point_B.X < Line_Point_Check.X And Line_Point_A.X > Line_Point_Check.X) Or (Line_Point_B.X > Line_Point_Check.X And Line_Point_A.X < Line_Point_Check.X)) AndAlso ((Line_Point_B.Y < Line_Point_Check.Y And Line_Point_A.Y > Line_Point_Check.Y) Or (Line_Point_B.Y > Line_Point_Check.Y And Line_Point_A.Y < Line_Point_Check.Y)) Then
                inLie = True
            End If
            Return inLie
        End Function
        ''' <summary>
        ''' Builds chains of record indices that start at station SubwayIndex. Each chain is first
        ''' seeded with one outgoing record per distinct destination station. It is then grown by
        ''' appending records that leave its current end station without revisiting an earlier
        ''' station. The result is a list of chains, each a list of indices into
        ''' SubwayOptionNodesInput, and it is empty when the station has no outgoing record.
        ''' </summary>
        Public Shared Function FindPosibleConnectionsAndGenerateAlignments(ByRef SubwayOptionNodesInput As List(Of SubwayOptionNodes), ByRef SubwayIndex As Integer)
            Dim cleanSubwayOptionList = New List(Of List(Of Integer))
            Dim tempSubwayOptionList As New List(Of List(Of Integer))
            Dim checkListquary As New List(Of Boolean)
            Dim ConnectionsListAsis As New List(Of List(Of Integer))
            Dim IsOriginalRouter As Boolean = True
            Dim ConnectionsListMiddle As New List(Of List(Of Integer))
            ' Every record leaving SubwayIndex starts a one-link chain. ConnectionsListAsis keeps
            ' that chain's station sequence, starting as [A, B].
            For i = 0 To SubwayOptionNodesInput.Count - 1
                If SubwayOptionNodesInput(i).CandidateAIndex = SubwayIndex Then
                    Dim newelement As New List(Of Integer)
                    newelement.Add(i)
                    tempSubwayOptionList.Add(newelement)
                    checkListquary.Add(True)
                    Dim inneraslist As New List(Of Integer)
                    inneraslist.Add(SubwayOptionNodesInput(i).CandidateAIndex)
                    inneraslist.Add(SubwayOptionNodesInput(i).CandidateBIndex)
                    ConnectionsListAsis.Add(inneraslist)

                End If
            Next

            'check uncessary roads
            For i = 0 To checkListquary.Count - 1
                If checkListquary.Count > i Then
                    For j = i + 1 To checkListquary.Count - 1
                        ' When two seeds reach the same destination station, only the first in
                        ' list order is kept.
                        If SubwayOptionNodesInput(tempSubwayOptionList(i)(0)).CandidateBIndex = SubwayOptionNodesInput(tempSubwayOptionList(j)(0)).CandidateBIndex Then
                            checkListquary(j) = False
                        End If
                    Next
                End If
            Next
            Dim newCleanlist As New List(Of List(Of Integer))
            Dim newcheclist2 As New List(Of Boolean)
            Dim newconnectionlistA As New List(Of List(Of Integer))
            For i = 0 To checkListquary.Count - 1
                If checkListquary(i) Then
                    newCleanlist.Add(tempSubwayOptionList(i))
                    newcheclist2.Add(checkListquary(i))
                    newconnectionlistA.Add(ConnectionsListAsis(i))
                End If
            Next
            If newcheclist2.Count > 0 Then
                ' The loop repeats until a full pass appends nothing. Each append adds a station
                ' not already in the chain, so chain length is bounded by the number of stations
                ' and the loop ends.
                While IsOriginalRouter
                    IsOriginalRouter = False
                    For i = 0 To SubwayOptionNodesInput.Count - 1
                        For j = 0 To newCleanlist.Count - 1
                            ' A record may follow a chain only if it starts at the station where
                            ' the chain's last link ends, and its ConnectionA differs from that
                            ' link's ConnectionB. For example, a last link with ConnectionB = 1
                            ' can only be followed by a record with ConnectionA = 0.
                            If SubwayOptionNodesInput(i).CandidateAIndex = SubwayOptionNodesInput(newCleanlist(j)(newCleanlist(j).Count - 1)).CandidateBIndex And SubwayOptionNodesInput(i).ConnectionA <> SubwayOptionNodesInput(newCleanlist(j)(newCleanlist(j).Count - 1)).ConnectionB Then
                                Dim isFine As Boolean = True
                                ' The last station is excluded from this check because it always
                                ' equals the new record's A station. Rejecting any earlier match
                                ' of either end prevents loops.
                                For k = 0 To newconnectionlistA(j).Count - 2
                                    If newconnectionlistA(j)(k) = SubwayOptionNodesInput(i).CandidateAIndex Or newconnectionlistA(j)(k) = SubwayOptionNodesInput(i).CandidateBIndex Then
                                        isFine = False
                                    End If
                                Next
                                If isFine Then
                                    IsOriginalRouter = True
                                    ' Appending immediately changes the chain's end, so later
                                    ' records in the same pass are tested against the new end.
                                    ' Each chain therefore grows along a single path in record
                                    ' order instead of branching. Example: with seed record 0
                                    ' going 0→1 with ConnectionB 1, record 2 going 1→2 with
                                    ' ConnectionA 0, and record 3 going 2→0 with a differing flag,
                                    ' the chain becomes [0, 2]. Record 3 is then rejected because
                                    ' station 0 is already in the chain.
                                    newCleanlist(j).Add(i)
                                    newcheclist2(j) = True
                                    newconnectionlistA(j).Add(SubwayOptionNodesInput(i).CandidateBIndex)
                                End If

                            End If
                        Next
                    Next
                End While


            End If
            'find same lenght collide with themselves
            For i = 0 To newcheclist2.Count - 1
                For j = i + 1 To newcheclist2.Count - 1
                    ' For each pair of still-flagged chains, the later chain's flag is cleared. It
                    ' is set back to True as soon as the earlier chain's station list holds two
                    ' different values, since n and m are both drawn from list i.
                    If j <> i And newcheclist2(i) And newcheclist2(j) Then
                        newcheclist2(j) = False
                        For Each n In newconnectionlistA(i)
                            For Each m In newconnectionlistA(i)
                                If n <> m Then
                                    newcheclist2(j) = True
                                End If
                            Next
                        Next
                    End If

                Next
            Next
            For i = 0 To newcheclist2.Count - 1
                ' Only flagged chains with more than one station are returned, each as a list of
                ' record indices in travel order.
                If newcheclist2(i) And newconnectionlistA(i).Count > 1 Then
                    cleanSubwayOptionList.Add(newCleanlist(i))
                End If
            Next

            Return cleanSubwayOptionList
        End Function






    End Class

End Module
