' Extends the wale segment class with routines that link each wale to neighbouring wales at the
' same level, build ordered lists of support points (WalerFixityHelper entries) along the wale
' beam, transfer loads from parallel wall segments, and scale 3D FEM shear and moment results so
' shear jumps match support reactions. StartWalerIndex/EndWalerIndex and their tags are shared
' state. ReconnectToMatchingNodeWalers sets them from endpoints that match in plan, and
' CheckConnectionsToOtherWalers clears invalid ones. The fixity builders read them to decide
' whether each beam end gets a support. AmplifyResultsForShearDiffFEM3D needs stage results in
' MyWaler.RES and stations in MyWaler.l, runs the free-ends builder, then rescales the results in
' place. The stage helpers keep the per-stage IsActive array in step with the project's stage
' count.
Partial Module MOD_Wales3D

    Partial Public Class WaleSegment


        ''' <summary>
        ''' Records as StartWalerIndex/EndWalerIndex, with their tags, the walers on the same level
        ''' whose start or end node coincides in plan with this wale's start or end node; iWALE is
        ''' this wale's own position in P.WaleSegments, so it is skipped.
        ''' </summary>
        Public Sub ReconnectToMatchingNodeWalers(ByRef P As Project3D_Deep, ByRef iWALE As Integer)
            ' NL(0) and NL(1) are read below as this wale's start and end nodes, so the list must
            ' hold at least two nodes.
            Dim NL As List(Of NODE) = GetStartEndNodes(P.NODES, P.NODES_VAR, P.WallPerimeters, P.WaleSegments, False, False, P) 'myparallel wale nodal extension

            ' A wale linked to the same neighbour at both ends is reset to unconnected before the
            ' search; equal negative markers are left unchanged.
            If StartWalerIndex = EndWalerIndex Then
                If (StartWalerIndex >= 0) Then
                    EndWalerIndex = -1
                    StartWalerIndex = -1
                    StartWalerTag = ""
                    EndWalerTag = ""

                End If

            End If


            ' Links are only set on a match, never cleared when nothing matches, and each later
            ' matching wale overwrites an earlier one, so the last match in list order wins; both
            ' ends may end up naming the same wale, a case CheckConnectionsToOtherWalers resets.
            For iw = 0 To P.WaleSegments.Count - 1
                If iw <> iWALE Then
                    ' Levels are compared after rounding to three decimals, so 12.3454 and 12.3449
                    ' both become 12.345 and count as the same level.
                    If Math.Round(P.WaleSegments(iw).Z, 3) = Math.Round(Me.Z, 3) Then
                        Dim NL2 As List(Of NODE) = P.WaleSegments(iw).GetStartEndNodes(P.NODES, P.NODES_VAR, P.WallPerimeters, P.WaleSegments, False, False, P) 'myparallel wale nodal extension

                        ' Exit For leaves only this inner loop, so the end-node search below still
                        ' runs against the same wale.
                        For Ni = 0 To NL2.Count - 1

                            If (NodesMatchPlan(NL(0), NL2(Ni), False)) Then
                                Me.StartWalerIndex = iw
                                Me.StartWalerTag = P.WaleSegments(iw).Tag
                                Exit For
                            End If

                        Next

                        For Ni = 0 To NL2.Count - 1

                            If (NodesMatchPlan(NL(1), NL2(Ni), False)) Then
                                Me.EndWalerIndex = iw
                                Me.EndWalerTag = P.WaleSegments(iw).Tag
                                Exit For
                            End If

                        Next
                    End If

                End If

            Next

        End Sub

        ''' <summary>
        ''' Cleans the connection indices of every wale in WL, passing each wale its own position so
        ''' links to itself can be detected.
        ''' </summary>
        Public Shared Sub CheckConnectionsToOtherWalers(ByRef WL As List(Of WaleSegment))

            If WL Is Nothing Then
                Return
            End If

            If WL.Count = 0 Then
                Return
            End If

            For iW = 0 To WL.Count - 1
                WL(iW).CheckConnectionsToOtherWalers(WL, iW)
            Next

        End Sub

        ''' <summary>
        ''' Drops links that point back to this wale or to a wale whose rounded level differs;
        ''' MyIndex must be this wale's index in WL, and any non-negative index is assumed valid in
        ''' WL.
        ''' </summary>
        Public Sub CheckConnectionsToOtherWalers(ByRef WL As List(Of WaleSegment), ByRef MyIndex As Integer)

            ' Equal indices, including both -1, go to the Else branch.
            If StartWalerIndex <> EndWalerIndex Then
                If StartWalerIndex = MyIndex Then 'looped back to myself
                    Me.StartWalerIndex = -1
                    Me.StartWalerTag = ""

                ElseIf StartWalerIndex >= 0 Then
                    'waler index exists, check waler level
                    If Math.Round(WL(StartWalerIndex).Z, 3) <> Math.Round(Me.Z, 3) Then
                        Me.StartWalerIndex = -1
                        Me.StartWalerTag = ""
                    End If
                End If

                If EndWalerIndex = MyIndex Then 'looped back to myself
                    Me.EndWalerIndex = -1
                    Me.EndWalerTag = ""

                ElseIf EndWalerIndex >= 0 Then
                    'waler index exists, check waler level
                    If Math.Round(WL(EndWalerIndex).Z, 3) <> Math.Round(Me.Z, 3) Then
                        Me.EndWalerIndex = -1
                        Me.EndWalerTag = ""
                    End If

                End If

            Else
                ' Both ends naming the same wale is treated as no connection; equal negative
                ' values such as -1 or -3 stay as they are.
                If StartWalerIndex >= 0 Then
                    StartWalerIndex = -1
                    StartWalerTag = ""
                    EndWalerIndex = -1
                    EndWalerTag = ""
                End If


            End If

        End Sub
        'special code for freeends 3d fem
        Public Function SetWalerBeamFixitySetsFreeEnds(ByVal MyN As Integer, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result,
                                                        ByRef MyIndex As Integer, ByRef startindex As Integer, ByRef endindex As Integer, ByRef P3 As Project3D_Deep,
                                                        OptConsiderWalerExtensions As Boolean, ByRef WalerExtStartIndex As Integer, ByRef WalerExtEndIndex As Integer,
                                                        ByRef LoffsetNode0 As Double, ByVal Istart1 As Integer, ByVal Iend2 As Integer, Optional AddToExistingLoads As Boolean = False) As List(Of WalerFixityHelper)
            ' Builds the ordered support list for one stage: an optional start support, the
            ' entries PositionAllAStrutAnchorWalerExtendedArraysNew adds, then an optional end
            ' support, sorted by LS3 and mapped to station indices. For startindex and endindex, a
            ' value >= 0 gives a typ3 2 support and -4 gives a typ3 -1 support. Any other value,
            ' such as the -3 set by AmplifyResultsForShearDiffFEM3D, adds no support and leaves
            ' that end free.
            Dim WFH As New List(Of WalerFixityHelper)

            ' Notes are written only when OptRecordXML is set, so MyXML must exist in that case.
            If OptRecordXML Then
                MyXML.Add_SimpleText(" ")

                MyXML.Add_SimpleText("Perform wale beam analysis for stage: " & MyN)
                MyXML.Add_SimpleText("Pin reactions assumed at each horizontal support along waler beam.")

            End If

            'discrete pile locations
            Dim i As Integer
            ' The start support is created without setting LS3, so it keeps that field's default,
            ' while the end supports below are placed at WalerLength.
            If startindex >= 0 Then
                'waler anchors are given large stiffness
                WFH.Add(New WalerFixityHelper With {.typ3 = 2})

            ElseIf startindex = -4 Then
                'vertical support at extension node to remove floatation
                WFH.Add(New WalerFixityHelper With {.typ3 = -1})


            Else

            End If

            ' When stations exist, the last station position overrides ReturnLength, so end
            ' supports coincide with the final station and Find_iAtX maps them to the last index.
            Dim WalerLength As Double = ReturnLength(P3, OptConsiderWalerExtensions)
            If MyWaler.l IsNot Nothing Then
                WalerLength = MyWaler.l(MyWaler.l.GetUpperBound(0))
            End If

            ' WFH is passed in before the end entries are appended, so anything added here is
            ' sorted together with them below.
            PositionAllAStrutAnchorWalerExtendedArraysNew(P3, MyN, WFH, MyIndex, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments,
                                                          OptConsiderWalerExtensions, WalerLength)

            If endindex = -4 Then
                'vertical support at extension node to remove floatation
                WFH.Add(New WalerFixityHelper With {.typ3 = -1, .LS3 = WalerLength})
            End If

            For i = 0 To WFH.Count - 1
                Dim xrnd As Double = Math.Round(WFH(i).LS3, 6)
                xrnd = Math.Round(WalerLength, 6)


            Next

            Dim sa As Integer = startindex
            Dim eb As Integer = endindex
            If endindex >= 0 Then
                'waler anchors are given large stiffness
                WFH.Add(New WalerFixityHelper With {.typ3 = 2, .LS3 = WalerLength})

            End If
            Dim j As Integer, jj As Integer

            ' Exchange sort ascending by LS3: after pass i, WFH(i) holds the smallest remaining
            ' position, e.g. positions 0, 8, 3 become 0, 3, 8; equal positions are swapped too, so
            ' their relative order is not kept.
            For i = 0 To WFH.Count - 2
                For jj = i + 1 To WFH.Count - 1

                    If WFH(jj).LS3 <= WFH(i).LS3 Then WFH(i).SwapValuesWith(WFH(jj))
                Next
            Next


            ' i_SP, the station index of each support, is filled only when stations exist, and the
            ' merge below is skipped in the same case.
            If MyWaler.l IsNot Nothing Then
                For i = 0 To WFH.Count - 1
                    WFH(i).i_SP = Find_iAtX(WFH(i).LS3)
                Next
            End If

            ' Supports on the same station are merged into the earlier entry: the later entry's
            ' N_SP goes into n_SP_common and the later entry is removed. j runs downward so
            ' RemoveAt does not shift entries not yet visited. Merging needs N_SP >= 0 on the
            ' earlier entry and a later N_SP not already listed; otherwise both entries remain.
            If (Not MyWaler.l Is Nothing) Then
                If WFH.Count > 1 Then
                    For i = 0 To WFH.Count - 2
                        For j = WFH.Count - 1 To i + 1 Step -1
                            If WFH(i).i_SP = WFH(j).i_SP Then 'common node
                                If WFH(i).N_SP >= 0 Then ' if  anchor is present
                                    If WFH(i).n_SP_common.Contains(WFH(j).N_SP) = False Then
                                        WFH(i).n_SP_common.Add(WFH(j).N_SP)

                                        WFH.RemoveAt(j)
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If


            End If

            Return WFH

        End Function
        'special code for 3d fem
        Public Function SetWalerBeamFixitySets(ByVal MyN As Integer,
                                                ByRef MyIndex As Integer, ByRef p3 As Project3D_Deep, ByRef OptConsiderWalerExt As Boolean, ByRef WalerExtStartIndex As Integer, ByRef WalerExtEndIndex As Integer,
                                                ByRef LoffsetNode0 As Double, ByVal Istart1 As Integer, ByVal Iend2 As Integer) As List(Of WalerFixityHelper)
            ' Variant of the fixity builder that reads the stored connection indices directly.
            ' Without extensions it matches the free-ends version. With extensions it adds a typ3
            ' 3 entry carrying the extension wale index as N_SP, plus extra typ3 2 supports where
            ' the neighbouring wale has extensions. In that mode it always ends with a typ3 2
            ' support at WalerLength.
            Dim WFH As New List(Of WalerFixityHelper)


            'discrete pile locations

            If OptConsiderWalerExt = False Then
                If StartWalerIndex >= 0 Then
                    'waler anchors are given large stiffness
                    WFH.Add(New WalerFixityHelper With {.typ3 = 2})

                End If
            Else
                ' Applies when the overlap-based extension index names a different wale than the
                ' plan connection; otherwise the Else branch adds a typ3 2 start support whether
                ' or not StartWalerIndex is set.
                If WalerExtStartIndex <> StartWalerIndex And WalerExtStartIndex >= 0 Then
                    'put in a zero moment extension node
                    WFH.Add(New WalerFixityHelper With {.typ3 = 3, .N_SP = WalerExtStartIndex})

                    If StartWalerIndex >= 0 Then
                        If p3.WaleSegments(StartWalerIndex).HasExtensions(p3.WaleSegments) = True Then
                            ' This support is placed at LoffsetNode0 rather than at the default
                            ' start position.
                            WFH.Add(New WalerFixityHelper With {.typ3 = 2, .LS3 = LoffsetNode0})
                        End If
                    Else


                    End If


                Else

                    WFH.Add(New WalerFixityHelper With {.typ3 = 2})

                End If

            End If
            Dim i As Integer, j As Integer
            Dim WalerLength As Double = ReturnLength(p3, OptConsiderWalerExt)
            If MyWaler.l IsNot Nothing Then
                WalerLength = MyWaler.l(MyWaler.l.GetUpperBound(0))
            End If

            PositionAllAStrutAnchorWalerExtendedArraysNew(p3, MyN,
                                                          WFH, MyIndex, p3.NODES, p3.NODES_VAR, p3.WallPerimeters, p3.WaleSegments, OptConsiderWalerExt, WalerLength)
            If OptConsiderWalerExt = False Then
                If EndWalerIndex >= 0 Then
                    'waler anchors are given large stiffness
                    WFH.Add(New WalerFixityHelper With {.typ3 = 2, .LS3 = WalerLength})

                End If

            Else
                ' The test here is on EndWalerIndex being non-negative, not on WalerExtEndIndex.
                If WalerExtEndIndex <> EndWalerIndex And EndWalerIndex >= 0 Then

                    'put in a zero moment extension node
                    If p3.WaleSegments(EndWalerIndex).HasExtensions(p3.WaleSegments) = True Then
                        If MyWaler.l IsNot Nothing Then
                            ' With stations present this support goes at station Iend2; otherwise
                            ' it goes at WalerLength and coincides with the support added on the
                            ' next line.
                            WFH.Add(New WalerFixityHelper With {.typ3 = 2, .LS3 = MyWaler.l(Iend2)})
                        Else
                            WFH.Add(New WalerFixityHelper With {.typ3 = 2, .LS3 = WalerLength})

                        End If

                    End If

                    WFH.Add(New WalerFixityHelper With {.typ3 = 2, .LS3 = WalerLength})


                Else
                    WFH.Add(New WalerFixityHelper With {.typ3 = 2, .LS3 = WalerLength})

                End If

                ' Drops the last entry when it repeats the station index and type of the entry
                ' before it.
                If WFH.Count > 1 Then
                    i = WFH.Count - 1
                    If WFH(i).i_SP = WFH(i - 1).i_SP AndAlso WFH(i).typ3 = WFH(i - 1).typ3 Then
                        WFH.RemoveAt(i)

                    End If

                End If
            End If

            ' Same ascending sort by LS3, station mapping and same-station merge as in
            ' SetWalerBeamFixitySetsFreeEnds.
            For i = 0 To WFH.Count - 2
                For j = i + 1 To WFH.Count - 1
                    If WFH(j).LS3 <= WFH(i).LS3 Then WFH(i).SwapValuesWith(WFH(j))
                Next
            Next

            If MyWaler.l IsNot Nothing Then
                For i = 0 To WFH.Count - 1
                    WFH(i).i_SP = Find_iAtX(WFH(i).LS3)
                Next
            End If

            If (Not MyWaler.l Is Nothing) Then
                If WFH.Count > 1 Then
                    For i = 0 To WFH.Count - 2
                        For j = WFH.Count - 1 To i + 1 Step -1
                            If WFH(i).i_SP = WFH(j).i_SP Then 'common node
                                If WFH(i).N_SP >= 0 Then ' if  anchor is present
                                    If WFH(i).n_SP_common.Contains(WFH(j).N_SP) = False Then
                                        WFH(i).n_SP_common.Add(WFH(j).N_SP)

                                        WFH.RemoveAt(j)
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If


            End If

            Return WFH

        End Function


        ''' <summary>
        ''' Collects the other segments of WP that run parallel to this wale, in the same or
        ''' opposite direction, and have an endpoint on the line through the wale's extended start
        ''' and end nodes; returns Nothing rather than an empty list when the project has no wale
        ''' segments.
        ''' </summary>
        Public Function GenerateParallelWallSegmentsWithinExtensions(ByRef P3 As Project3D_Deep,
                                                                     ByRef MyIndex As Integer, ByRef MyN As Integer,
                                                                     ByRef WP As WallPerimeter) _
            As List(Of WallSegment)
            If P3.WaleSegments.Count = 0 Then Return Nothing

            'ASSUME IS A OMPLETE STRUCTURE
            Dim WSL As New List(Of WallSegment)
            Dim hAn As Double = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
            Dim WN As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)  'nodal extension
            For iSEG = 0 To WP.SEGS.Count - 1
                ' WS_Index is this wale's own segment, which is excluded.
                If iSEG <> WS_Index Then
                    Dim AngleSegRAD As Double = WP.SEGS(iSEG).GetAngleFromXrad(P3.NODES, P3.NODES_VAR)
                    Dim AngleSegOp As Double = AngleSegRAD + Math.PI
                    Dim ParSeg As Boolean = False
                    ' Directions are compared through rounded cosine and sine rather than raw
                    ' angles, so -π and π, the same direction, match; the second test, with π
                    ' added, accepts segments drawn the opposite way.
                    If Math.Round(Math.Cos(hAn), 4) = Math.Round(Math.Cos(AngleSegRAD), 4) And Math.Round(Math.Sin(hAn), 4) = Math.Round(Math.Sin(AngleSegRAD), 4) Then ParSeg = True
                    If ParSeg = False Then
                        If Math.Round(Math.Cos(hAn), 4) = Math.Round(Math.Cos(AngleSegOp), 4) And Math.Round(Math.Sin(hAn), 4) = Math.Round(Math.Sin(AngleSegOp), 4) Then ParSeg = True
                    End If
                    If ParSeg = True Then
                        Dim N1 As NODE = WP.SEGS(iSEG).GetStartVertexDX(P3.NODES, P3.NODES_VAR)
                        Dim N2 As NODE = WP.SEGS(iSEG).GetEndVertexDX(P3.NODES, P3.NODES_VAR)
                        ' The value 3 is passed to PointBelongsToLine as its tolerance setting; a
                        ' segment qualifies if either endpoint passes.
                        If PointBelongsToLine(WN(0), WN(1), N1, 3) = True Then
                            WSL.Add(WP.SEGS(iSEG))
                        ElseIf PointBelongsToLine(WN(0), WN(1), N2, 3) = True Then
                            WSL.Add(WP.SEGS(iSEG))
                        End If


                    End If

                End If

            Next

            Return WSL

        End Function
        ''' <summary>
        ''' Spreads the distributed load myLD from a parallel wall segment over the wale stations
        ''' between the segment's endpoints for stage MyN, then calls
        ''' PlacePilePointLoadsWithinLimits for the same range; MyWaler.l and RES(MyN) must exist.
        ''' </summary>
        Public Sub PassParallelWallSegmentDistributedLoad(ByRef MyN As Integer, ByRef wseg As WallSegment, ByRef P3 As Project3D_Deep, ByRef myLD As Double)
            Dim hAn As Double = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
            Dim WN As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)  'nodal extension
            Dim dist As Double = Node_DistancePlan(WN(0), WN(1)) 'waler line
            Dim N1 As NODE = wseg.GetStartVertexDX(P3.NODES, P3.NODES_VAR)
            Dim N2 As NODE = wseg.GetEndVertexDX(P3.NODES, P3.NODES_VAR)
            ' Endpoint positions are plan distances from the wale's extended start node; distances
            ' at or beyond the wale length clamp to the last station, and Math.Max lifts a
            ' negative Find_iAtL result to 0.
            Dim d1 As Double = Node_DistancePlan(WN(0), N1)
            Dim d2 As Double = Node_DistancePlan(WN(0), N2)
            Dim i1 As Integer
            If d1 < dist Then
                i1 = Find_iAtL(d1, MyWaler.l)
                i1 = Math.Max(i1, 0)
            Else
                i1 = MyWaler.l.GetUpperBound(0)
            End If
            Dim i2 As Integer
            If d2 < dist Then
                i2 = Find_iAtL(d2, MyWaler.l)
                i2 = Math.Max(i2, 0)
            Else
                i2 = MyWaler.l.GetUpperBound(0)
            End If
            ' Station i1 gets myLD only in wj, station i2 only in wi, and stations strictly
            ' between get it in both; e.g. i1 = 2 and i2 = 5 add to wj(2), wi and wj of 3 and 4,
            ' and wi(5). Nothing is added when both endpoints map to the same station.
            If i1 <> i2 Then
                MyWaler.RES(MyN).wj(i1) += myLD
                For i = i1 + 1 To i2 - 1
                    MyWaler.RES(MyN).wi(i) += myLD
                    MyWaler.RES(MyN).wj(i) += myLD

                Next
                MyWaler.RES(MyN).wi(i2) += myLD
                PlacePilePointLoadsWithinLimits(MyN, P3, d1, i1, i2, wseg)

            End If

        End Sub
        ''' <summary>
        ''' Returns a new list of the wales attached to segment iSEG of perimeter iWP, optionally
        ''' only those active in stage MyN; it is empty when nothing matches.
        ''' </summary>
        Public Shared Function ReturnMatchingWallSegment(ByRef iWP As Integer, ByRef iSEG As Integer, ByRef L As List(Of WaleSegment), CheckActive As Boolean, ByRef MyN As Integer) As List(Of WaleSegment)
            Dim newl As New List(Of WaleSegment)
            If CheckActive = True Then
                For Each myWALE In L
                    If myWALE.IsConnectedToWallSegment(iSEG, iWP) = True Then
                        If myWALE.ReturnIsActive(MyN) = True Then
                            newl.Add(myWALE)

                        End If

                    End If


                Next

            Else
                For Each myWALE In L
                    If myWALE.IsConnectedToWallSegment(iSEG, iWP) = True Then
                        newl.Add(myWALE)
                    End If


                Next

            End If

            Return newl

        End Function
        'projects item coord to
        Public Shared Function ReturnMatchingWallSegment(ByRef iWP As Integer, ByRef iSEG As Integer, ByRef L As List(Of WaleSegment),
                                                         CheckActive As Boolean, ByRef MyN As Integer, ByRef WSEG As WallSegment,
                                                        ByRef P3 As Project3D_Deep, ByRef ItemCoord As NODE) As List(Of WaleSegment)
            ' Same filter as the overload above, plus a check that ItemCoord projects onto the
            ' segment between the wale's extended start and end nodes; wales with fewer than two
            ' nodes are left out, and the projected point PN is discarded.
            Dim newl As New List(Of WaleSegment)
            Dim bel As Boolean
            If CheckActive = True Then
                For Each myWALE In L
                    If myWALE.IsConnectedToWallSegment(iSEG, iWP) = True Then
                        If myWALE.ReturnIsActive(MyN) = True Then
                            Dim NS As List(Of NODE) = myWALE.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)
                            If NS.Count > 1 Then
                                Dim PN As New NODE(False)
                                bel = FindProjectionPointToLineSegment(NS(0), NS(1), ItemCoord, PN)
                                If bel = True Then
                                    newl.Add(myWALE)

                                End If

                            End If


                        End If

                    End If


                Next

            Else
                For Each myWALE In L
                    If myWALE.IsConnectedToWallSegment(iSEG, iWP) = True Then

                        Dim NS As List(Of NODE) = myWALE.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)
                        If NS.Count > 1 Then
                            Dim PN As New NODE(False)
                            bel = FindProjectionPointToLineSegment(NS(0), NS(1), ItemCoord, PN)
                            If bel = True Then
                                newl.Add(myWALE)

                            End If

                        End If


                    End If


                Next

            End If

            Return newl

        End Function
        ''' <summary>
        ''' Returns the point at offset xOFF along the wale's extended axis, or Nothing when
        ''' Find_NodeBetweenNodes reports failure; OptConsiderLimits is passed straight through.
        ''' </summary>
        Public Function GetNodeAlongAxis(ByRef xOFF As Double, ByRef P As Project3D_Deep, OptConsiderLimits As Boolean) As NODE

            Dim NS As List(Of NODE) = GetStartEndNodes(P.NODES, P.NODES_VAR, P.WallPerimeters, P.WaleSegments, True)
            Dim N3 As New NODE(False)
            If Find_NodeBetweenNodes(NS(0), NS(1), xOFF, N3, OptConsiderLimits) = True Then
                Return N3
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Runs the shear amplification for every wale, always with wale extensions considered.
        ''' </summary>
        Public Shared Sub AmplifyResultsForShearDiffFEM3D(ByRef P3 As Project3D_Deep)
            For Iw = 0 To P3.WaleSegments.Count - 1
                P3.WaleSegments(Iw).AmplifyResultsForShearDiffFEM3D(P3, Iw, True)
            Next

        End Sub
        ''' <summary>
        ''' Skips wales without results; for stages 0 to MaxNumberOfStages inclusive, only stages
        ''' calculated in systematic3d and active for this wale are amplified.
        ''' </summary>
        Public Sub AmplifyResultsForShearDiffFEM3D(ByRef P3 As Project3D_Deep, ByRef MyIndex As Integer, OptConsiderWalerExtensions As Boolean)
            If MyWaler.RES Is Nothing Then Return
            For MyN = 0 To P3.MaxNumberOfStages()
                If P3.systematic3d.IsCalculated(MyN) Then
                    If IsActive(MyN) Then
                        AmplifyResultsForShearDiffFEM3D(P3, MyN, MyIndex, OptConsiderWalerExtensions)

                    End If

                End If

            Next

        End Sub
        ''' <summary>
        ''' Rescales one stage's FEM shear and moment results so that at each support the shear jump
        ''' is at least the support reaction. Supports come from SetWalerBeamFixitySetsFreeEnds. For
        ''' each pair of consecutive supports, end factors are derived and spread over the stations
        ''' between them.
        ''' </summary>
        Public Sub AmplifyResultsForShearDiffFEM3D(ByRef P3 As Project3D_Deep, ByRef MyN As Integer, ByRef MyIndex As Integer, OptConsiderWalerExtensions As Boolean)
            Dim WHL As New List(Of WalerFixityHelper)
            Dim LoffsetNode0 As Double = 0
            Dim Istart1 As Integer = 0

            Dim Iend2 As Integer = MyWaler.x.GetUpperBound(0)


            ' Working copies, so the stored connection indices are never changed; -3 marks an end
            ' loaded from the previous wale, for which the fixity builder adds no support, leaving
            ' that end free.
            Dim SortStartWalerIndex As Integer = StartWalerIndex
            Dim SortEndWalerIndex As Integer = EndWalerIndex

            Dim WalerExtStartIndex As Integer = SortStartWalerIndex
            Dim WalerExtEndIndex As Integer = SortEndWalerIndex
            If OptConsiderWalerExtensions = False Then
                'SOLVE WALERS WITHOUT EXTENSIONS
                If StartConnectionIsLoadedFromPreviousWaler = True Then
                    SortStartWalerIndex = -3
                End If

                If EndConnectionIsLoadedFromPreviousWaler = True Then
                    SortEndWalerIndex = -3
                End If
                'do not sort the walerextension start or end index
                WalerExtStartIndex = SortStartWalerIndex
                WalerExtEndIndex = SortEndWalerIndex

            Else

                ' With extensions, the overlap-based indices are used, and the -3 override applies
                ' only when they name the same wale as the plan connection.
                WalerExtStartIndex = GetStartWalerIndex(P3.WaleSegments, True) 'IS BASED ON OVERLAP
                WalerExtEndIndex = GetEndWalerIndex(P3.WaleSegments, True)  'IS BASED ON OVERLAP

                If WalerExtStartIndex = StartWalerIndex Then

                    If StartConnectionIsLoadedFromPreviousWaler = True Then
                        'do no sort walerextension start or end index
                        SortStartWalerIndex = -3

                    End If
                End If

                If WalerExtEndIndex = EndWalerIndex Then
                    If EndConnectionIsLoadedFromPreviousWaler = True Then
                        'do not sort walerextention start or end index
                        SortEndWalerIndex = -3

                    End If
                End If

            End If
            Dim i As Integer

            Dim MyXML As New MyXML_Result
            WHL = SetWalerBeamFixitySetsFreeEnds(MyN, False, MyXML, MyIndex, SortStartWalerIndex, SortEndWalerIndex, P3, OptConsiderWalerExtensions, WalerExtStartIndex, WalerExtEndIndex, LoffsetNode0, Istart1, Iend2, False)

            Dim LENGTHCALC As Double = MyWaler.l(MyWaler.l.GetUpperBound(0))
            For i = 0 To WHL.Count - 1
                Dim xrnd As Double = Math.Round(WHL(i).LS3, 6)
                xrnd = Math.Round(LENGTHCALC, 6)


            Next

            Dim sa As Integer = SortStartWalerIndex
            Dim eb As Integer = SortEndWalerIndex
            ' The direction passed to GetReaction is perpendicular to the wale axis in plan.
            Dim BeamAngle As Double = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False) + Math.PI / 2
            Dim AXm(Iend2) As Double
            Dim AXn(Iend2) As Double


            ' All factors start at 1, so stations outside any amplified span keep their results;
            ' AXm later scales VI and AXn scales VJ.
            Mod_Math.ArraySetVal(AXm, 1)
            Mod_Math.ArraySetVal(AXn, 1)
            For i = 0 To WHL.Count - 2
                Dim AM As Double = 1
                Dim An As Double = 1
                Dim iFIX1 As Integer = WHL(i).i_SP
                Dim iFIX2 As Integer = WHL(i + 1).i_SP
                Dim w1 As Double = WHL(i).GetReaction(P3, MyN, True, True, BeamAngle)
                Dim w2 As Double = WHL(i + 1).GetReaction(P3, MyN, True, True, BeamAngle)
                ' t1 and t2 are the shear jumps at the two support stations, compared with the
                ' reactions w1 and w2.
                Dim t1 As Double = CDbl(MyWaler.RES(MyN).VI(iFIX1)) - CDbl(MyWaler.RES(MyN).VJ(iFIX1))
                Dim t2 As Double = CDbl(MyWaler.RES(MyN).VI(iFIX2)) - CDbl(MyWaler.RES(MyN).VJ(iFIX2))
                ' The first station (index 0) and the last (Iend2) get no factor, and a zero
                ' reaction or zero jump leaves the factor at 1; e.g. w1 = 30 and t1 = -20 give AM
                ' = 1.5.
                If w1 <> 0 And iFIX1 > 0 Then
                    If t1 <> 0 Then
                        AM = Math.Abs(w1 / t1) 'how much more/less shear

                    End If


                End If
                If w2 <> 0 And iFIX2 < Iend2 Then
                    If t2 <> 0 Then
                        An = Math.Abs(w2 / t2)

                    End If


                End If
                ' Factors never drop below 1, so results are only increased; w2 = 10 and t2 = 20
                ' give An = 0.5, which is raised to 1.
                An = Math.Max(An, 1)
                AM = Math.Max(AM, 1)

                If An <> 1 Or AM <> 1 Then
                    Dim AGG As Double = 1

                    ' Only the j-side moment and shear are scaled at the left support and only the
                    ' i-side at the right, so each side follows its own span; stations between get
                    ' a factor from Find_VALinBetweenX at l(Li), between value AM at l(iFIX1) and
                    ' value An at l(iFIX2).
                    MyWaler.RES(MyN).MJ(iFIX1) *= AM
                    AXn(iFIX1) = AM
                    For Li = iFIX1 + 1 To iFIX2 - 1 'only between

                        AGG = Mod_Math.Find_VALinBetweenX(MyWaler.l(Li), MyWaler.l(iFIX1), AM, MyWaler.l(iFIX2), An)

                        MyWaler.RES(MyN).MI(Li) *= AGG
                        MyWaler.RES(MyN).MJ(Li) *= AGG
                        AXm(Li) = AGG
                        AXn(Li) = AGG
                    Next
                    MyWaler.RES(MyN).MI(iFIX2) *= An
                    AXm(iFIX2) = An

                End If
            Next

            ' Shears are scaled once, here, from the collected factors, while moments were scaled
            ' inside the loop above.
            For i = 0 To Iend2
                MyWaler.RES(MyN).VI(i) *= AXm(i)
                MyWaler.RES(MyN).VJ(i) *= AXn(i)

            Next

        End Sub

        ''' <summary>
        ''' Stage-list helpers that forward to each wale's own stage method.
        ''' </summary>
        Public Shared Sub AddStage(ByRef nSTMAX As Integer, ByRef L As List(Of WaleSegment))
            For Each Mypile In L
                Mypile.AddStage(nSTMAX)
            Next
        End Sub
        Public Shared Sub Deletetage(ByRef MyN As Integer, ByRef L As List(Of WaleSegment))
            For Each MyWale In L
                MyWale.DeleteStage(MyN)
            Next

        End Sub
        Public Shared Sub InsertStage(ByRef MyN As Integer, ByRef nSTMAX As Integer, ByRef L As List(Of WaleSegment))
            For Each Mysup In L
                Mysup.InsertStage(MyN, nSTMAX)
            Next

        End Sub
        ''' <summary>
        ''' Grows IsActive by one stage copying the last flag, then resizes it to 0..nSTMAX, filling
        ''' new stages with the last flag or truncating; e.g. upper bound 3 with nSTMAX 6 gives 0..6
        ''' with stages 4 to 6 copying stage 3, while nSTMAX 2 truncates to 0..2.
        ''' </summary>
        Public Sub AddStage(ByRef nSTMAX As Integer)

            Dim n As Integer
            n = IsActive.GetUpperBound(0)
            ReDim Preserve IsActive(0 To n + 1)
            IsActive(n + 1) = IsActive(n)
            n = IsActive.GetUpperBound(0)
            'here extend stages
            If nSTMAX > n Then
                Dim i As Integer
                ReDim Preserve IsActive(0 To nSTMAX)
                For i = n + 1 To nSTMAX
                    IsActive(i) = IsActive(n)
                Next i

            ElseIf nSTMAX < n Then

                ReDim Preserve IsActive(0 To nSTMAX)

            End If

        End Sub

    End Class



End Module
