' Computes geometry limits for a Project3D_Deep and tidies and copies its node-based model.
' ReturnProjectBottom and AdjustFEMBoundariesForNodes scan nodes, wall perimeters, borings and
' excavation surfaces to derive a bottom elevation and the plan extents of the FEM box.
' MergeMatchingNodes uses message boxes to ask whether to snap nodes with near-equal plan
' coordinates and whether to merge nodes that coincide in 3D. A 3D merge first points
' wall-perimeter segments and 3D perimeters at the kept node through the rematch routines, and
' only then deletes nodes by TAG. CopyItemToProject and the Copy*ToProject3D helpers push one
' category of items from this project into another, and ReturnProjectItem looks up an item by
' category and tag.
Option Explicit On
Partial Module MOD_3D_Project

    Partial Public Class Project3D_Deep


        ''' <summary>
        ''' Returns the lowest elevation the model reaches. It starts from the elevation of layer 1
        ''' of Borings(1) and lowers it with every node Z and every Z of each variable node. It also
        ''' uses each wall segment's start and end vertex Z minus its base wall length, the layer at
        ''' index Count-1 of borings 1 to Count-1, and the lowest user Z of perimeter-based
        ''' excavation surfaces. With OptExtendBottom the result drops a further 30, or 10 when
        ''' GeneralInfo.UnitSystem &gt; 1, and is then rounded to a whole number.
        ''' </summary>
        Public Function ReturnProjectBottom(ByVal OptExtendBottom As Boolean) As Double

            ReturnProjectBottom = Borings(1).MyLayers(1).EL

            'MOD 200802
            For Each N In NODES
                ReturnProjectBottom = Math.Min(ReturnProjectBottom, N.Z)
            Next
            For Each N In NODES_VAR
                ReturnProjectBottom = Math.Min(ReturnProjectBottom, Array_FindMin(N.Z))
            Next
            For Each WP In WallPerimeters
                For Each WS In WP.SEGS
                    ' A wall reaches below its vertex by its base wall length, so the toe is
                    ' vertex Z minus that length, taken separately for the start and end vertices
                    ' with their own length variants.
                    ReturnProjectBottom = Math.Min(ReturnProjectBottom, WS.GetStartVertexDX(NODES, NODES_VAR, False, Me).Z - WS.ReturnBaseWallLength(WP, DesignSections))
                    ReturnProjectBottom = Math.Min(ReturnProjectBottom, WS.GetEndVertexDX(NODES, NODES_VAR, False).Z - WS.ReturnBaseWallLengthEND(WP, DesignSections))
                Next
            Next

            'Modify 200802
            For i = 1 To Borings.Count - 1
                ' Borings with a single layer are skipped; otherwise the layer at index Count-1
                ' stands for that boring's bottom.
                If Borings(i).MyLayers.Count > 1 Then
                    ReturnProjectBottom = Math.Min(ReturnProjectBottom, Borings(i).MyLayers(Borings(i).MyLayers.Count - 1).EL)
                End If
            Next


            Dim MaxSurfaceDisp As Double = 0
            For Each myS3D In Surfaces3D
                ' Only excavation surfaces that use a perimeter and carry user-entered Z values
                ' can lower the bottom; their lowest Zuser entry is taken.
                If myS3D.UsePerimeter And myS3D.Type = Surface3D.SurfaceType.Excavation Then
                    If myS3D.UserZ Then
                        MaxSurfaceDisp = Math.Max(MaxSurfaceDisp, myS3D.Zuser(0) - Array_FindMin(myS3D.Zuser))
                        ReturnProjectBottom = Math.Min(ReturnProjectBottom, Array_FindMin(myS3D.Zuser))
                    End If

                End If
            Next


            Dim ExtendTheEND As Double = 30
            If GeneralInfo.UnitSystem > 1 Then ExtendTheEND = 10

            If OptExtendBottom = True Then
                ReturnProjectBottom = ReturnProjectBottom - ExtendTheEND
            End If
            ' Example: lowest value -42.6 with OptExtendBottom True and UnitSystem 1 gives -42.6 -
            ' 30 = -72.6, rounded to -73. Math.Round with no mode rounds halves to even, so -72.5
            ' would give -72.
            ReturnProjectBottom = Math.Round(ReturnProjectBottom, 0)

        End Function


        ''' <summary>
        ''' Sets the FEM model's X and Y limits to the nodes' plan bounding box, widened by the same
        ''' offset on every side; with no nodes the existing limits are left as they are.
        ''' </summary>
        Public Sub AdjustFEMBoundariesForNodes()
            If NODES.Count = 0 Then Exit Sub
            ' The accumulators start from clones of node 0, so the loop begins at index 1 and the
            ' min and max already include node 0.
            Dim MyAvg As NODE = NODES(0).Clone(False)
            Dim Mymin As NODE = NODES(0).Clone(False)
            Dim MyMax As NODE = NODES(0).Clone(False)

            For i = 1 To NODES.Count - 1
                MyAvg.X += NODES(i).X
                MyAvg.Y += NODES(i).Y
                Mymin.X = Math.Min(Mymin.X, NODES(i).X)
                Mymin.Y = Math.Min(Mymin.Y, NODES(i).Y)

                MyMax.X = Math.Max(MyMax.X, NODES(i).X)
                MyMax.Y = Math.Max(MyMax.Y, NODES(i).Y)

            Next
            MyAvg.X /= NODES.Count
            MyAvg.Y /= NODES.Count
            Dim MaxDimeter As Double = 0

            For Each myS3D In Surfaces3D
                If myS3D.UsePerimeter And myS3D.Type = Surface3D.SurfaceType.Excavation Then
                    If myS3D.UserZ Then
                        ' MaxDimeter is the largest drop from the first user Z to the lowest user
                        ' Z, over perimeter-based excavation surfaces with user Z.
                        MaxDimeter = Math.Max(MaxDimeter, myS3D.Zuser(0) - Array_FindMin(myS3D.Zuser))
                    End If
                End If
            Next

            Dim Std_Offset As Double = 100
            If GeneralInfo.UnitSystem > 1 Then Std_Offset = 40
            ' The offset is the larger of the standard margin (100, or 40 when UnitSystem > 1) and
            ' 2.5 times that drop, rounded. Example: UnitSystem 1, drop 50, nodes spanning X 0 to
            ' 200: offset = max(100, 125) = 125, so Xmin = -125 and Xmax = 325.
            Std_Offset = Math.Round(Math.Max(Std_Offset, 2.5 * MaxDimeter), 0)
            FEM3D_modelproperties.Xmax = Math.Round(MyMax.X + Std_Offset, 0)
            FEM3D_modelproperties.Xmin = Math.Round(Mymin.X - Std_Offset, 0)
            FEM3D_modelproperties.Ymax = Math.Round(MyMax.Y + Std_Offset, 0)
            FEM3D_modelproperties.Ymin = Math.Round(Mymin.Y - Std_Offset, 0)

        End Sub

        'DX_FIX201115 - new subroutine
        Public Sub MergeMatchingNodes()

            ' Local flags switch on both passes. The plan pass gives near-coincident nodes the
            ' same X and Y; the 3D pass redirects references from duplicate nodes to a kept node.
            ' Every node's X and Y is rounded to four decimals at the end, whatever the user
            ' answered.
            Dim YesMergePlan As Boolean = True
            Dim YesMerge3D As Boolean = True

            'MERGE MATCHING PLAN
            If YesMergePlan Then

                ' Each entry holds a node index in Index1 and the indices
                ' FindMatchingPlanNodeIndexList returned for it. If node 3 lists 7 and node 7
                ' lists 3, two mirrored entries are created.
                Dim MyMatches As New List(Of PairItemSelection)
                For i = 0 To NODES.Count - 1
                    Dim I3 = NODES(i).FindMatchingPlanNodeIndexList(NODES, i, False, True)
                    If I3 IsNot Nothing Then
                        If I3.Count > 0 Then
                            If I3.Contains(CountryCode_FRO) Or I3.Contains(CountryCode_FJI) Then
                                i = i
                            End If

                            Dim myPair = New PairItemSelection
                            myPair.Index1 = i
                            myPair.Index1Items = New List(Of Integer)
                            myPair.Index1Items.AddRange(I3)
                            MyMatches.Add(myPair)
                        End If
                    End If
                Next


                If MyMatches.Count > 0 Then
                    ' The count shown is the number of entries that have matches, not the number
                    ' of nodes that will move.
                    Dim MyMatMsg As String = MyMatches.Count & " nodes have very close plan coordinates." &
                        " Would you like us to make their plan coordinates the same?"
                    Dim YesFix As Boolean = False
                    If MsgBox(MyMatMsg, MsgBoxStyle.YesNo, MyProgName & ": " & "Matching points at x-y") = MsgBoxResult.Yes Then YesFix = True


                    If YesFix Then

                        For k = 0 To MyMatches.Count - 1
                            If MyMatches(k).Index1 >= 0 Then
                                For j = 0 To MyMatches(k).Index1Items.Count - 1
                                    Dim myItem = MyMatches(k).Index1Items(j)
                                    ' Each matched node takes the X and Y of the entry's source
                                    ' node; its Z is left unchanged.
                                    NODES(myItem).X = NODES(MyMatches(k).Index1).X
                                    NODES(myItem).Y = NODES(MyMatches(k).Index1).Y

                                    'Invalidate nodes that will be removed
                                    For j1 = 0 To MyMatches.Count - 1
                                        ' A node that has just moved must not later act as a
                                        ' source, or a mirrored entry would copy coordinates back.
                                        ' Example: with entries (3,[7]) and (7,[3]), handling
                                        ' entry 3 moves node 7 onto node 3 and sets entry 7's
                                        ' Index1 to -1, so that entry is skipped. Only the first
                                        ' other entry with that Index1 is invalidated.
                                        If j1 <> k Then
                                            If MyMatches(j1).Index1 = myItem Then
                                                MyMatches(j1).Index1 = -1
                                                Exit For
                                            End If
                                        End If
                                    Next
                                Next
                                ' Marking the handled entry -1 keeps it from acting again if a
                                ' later step checks it.
                                MyMatches(k).Index1 = -1
                            End If
                        Next

                    End If
                End If

            End If
            If YesMerge3D Then

                Dim My3DMatches As New List(Of PairItemSelection)
                For i = 0 To NODES.Count - 1
                    ' The 3D pass calls the matcher with its two flags reversed relative to the
                    ' plan pass, and builds entries the same way.
                    Dim I3 = NODES(i).FindMatchingPlanNodeIndexList(NODES, i, True, False)
                    If I3 IsNot Nothing Then
                        If I3.Count > 0 Then
                            Dim myPair = New PairItemSelection
                            myPair.Index1 = i
                            myPair.Index1Items = New List(Of Integer)
                            myPair.Index1Items.AddRange(I3)
                            My3DMatches.Add(myPair)
                        End If
                    End If
                Next


                If My3DMatches.Count > 0 Then
                    Dim MyMatMsg As String = My3DMatches.Count & " nodes very close elevations." &
                        " Would you like us to merge these nodes?"
                    Dim YesFix As Boolean = False
                    If MsgBox(MyMatMsg, MsgBoxStyle.YesNo, MyProgName & ": " & "Matching 3d points") = MsgBoxResult.Yes Then YesFix = True


                    If YesFix Then

                        For k = 0 To My3DMatches.Count - 1
                            If My3DMatches(k).Index1 >= 0 Then
                                For Each myItem In My3DMatches(k).Index1Items
                                    'Invalidate nodes that will be removed
                                    For j1 = 0 To My3DMatches.Count - 1
                                        If j1 <> k Then
                                            ' This uses the same invalidation as the plan pass, so
                                            ' a node being merged away is not later used as a kept
                                            ' node.
                                            If My3DMatches(j1).Index1 = myItem Then
                                                My3DMatches(j1).Index1 = -1
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    ' Wall-perimeter segments, then 3D perimeters, are pointed
                                    ' from the duplicate index to the kept index while both
                                    ' indices still address valid entries in NODES.
                                    WallPerimeterRematchNodes(myItem, My3DMatches(k).Index1)
                                    Perimeter3DrematchNodes(myItem, My3DMatches(k).Index1)
                                Next
                                My3DMatches(k).Index1 = -1
                            End If
                        Next


                        ' Tags are gathered from entries whose Index1 is non-negative, each TAG
                        ' only once because of the Contains check. Deleting by TAG does not rely
                        ' on list positions, which shift as nodes are removed.
                        Dim DeleteTheseNodes As New List(Of String)
                        For k = 0 To My3DMatches.Count - 1
                            If My3DMatches(k).Index1 >= 0 Then
                                For Each myItem In My3DMatches(k).Index1Items
                                    If Not DeleteTheseNodes.Contains(NODES(myItem).TAG) Then DeleteTheseNodes.Add(NODES(myItem).TAG)
                                Next
                            End If

                        Next
                        If DeleteTheseNodes.Count > 0 Then
                            NODE.DeleteNodesByTags(NODES, DeleteTheseNodes)
                        End If

                    End If
                End If
            End If

            'Round off all node locations
            Dim MyDecimals As Integer = 4
            ' Rounding covers every node after both passes, trimming small floating differences to
            ' 4 decimals; snapped nodes with identical X and Y stay identical.
            For Each myn In NODES
                myn.X = Math.Round(myn.X, MyDecimals)
                myn.Y = Math.Round(myn.Y, MyDecimals)
            Next

            'Modify 200802------------------------
            ResetStrutAnchorWalerDrawNodes()


        End Sub


        Public Sub SetAnchor3Dcoordinates()

            ' Each 3D anchor recomputes its start and end nodes from this project's design
            ' sections, nodes, wale segments and wall perimeters.
            For Each A In Anchors3D
                A.GetStartEndNodes(DesignSections, NODES, 0, WaleSegments, WallPerimeters, True, Me)

            Next

        End Sub

        'the rematching occurs before the node "existence" is decided
        'hence nodes after deletion can be THE DELETED NODE
        Public Sub WallPerimeterRematchNodes(ByRef iNODE As Integer, ByRef iNODENEW As Integer)
            ' Applies the redirect to every wall perimeter, passing each one's position so segment
            ' removal can refer to it.
            For i1 = 0 To WallPerimeters.Count - 1
                WallPerimeterRematchNodes(iNODE, iNODENEW, WallPerimeters(i1), i1)
            Next
        End Sub
        ''' <summary>
        ''' Points each non-IsVAR segment endpoint whose N1 equals iNODE at iNODENEW, and copies
        ''' that node's TAG so index and tag agree. NODES(iNODENEW) must exist when this runs.
        ''' </summary>
        Public Sub WallPerimeterRematchNodes(ByRef iNODE As Integer, ByRef iNODENEW As Integer, ByRef WP As WallPerimeter, ByRef iWP As Integer)
            Dim SegmentsWithModifiedNodes As New List(Of Integer)
            Dim iSeg As Integer = -1
            For Each WS In WP.SEGS
                iSeg += 1
                If Not WS.StartPT.IsVAR And WS.StartPT.N1 = iNODE Then
                    WS.StartPT.N1 = iNODENEW
                    WS.StartPT.NodeTAG = NODES(iNODENEW).TAG
                    If Not SegmentsWithModifiedNodes.Contains(iSeg) Then SegmentsWithModifiedNodes.Add(iSeg)
                End If
                If Not WS.EndPT.IsVAR And WS.EndPT.N1 = iNODE Then
                    WS.EndPT.N1 = iNODENEW
                    WS.EndPT.NodeTAG = NODES(iNODENEW).TAG
                    If Not SegmentsWithModifiedNodes.Contains(iSeg) Then SegmentsWithModifiedNodes.Add(iSeg)
                End If
            Next


            'remove segments whose end and start nodes are equal
            iSeg = WP.SEGS.Count - 1
            ' Walking from the last segment down lets RemoveSegment3D delete without shifting the
            ' indices still to be checked. A segment whose start and end now share N1 has
            ' collapsed. Example: a segment from node 4 to node 9 becomes 4 to 4 after merging 9
            ' into 4, and is removed.
            Do Until iSeg < 0

                If WP.SEGS(iSeg).StartPT.N1 = WP.SEGS(iSeg).EndPT.N1 Then
                    WP.RemoveSegment3D(iSeg, iWP, Me)
                End If
                iSeg -= 1
            Loop

        End Sub

        ''' <summary>
        ''' Passes the redirect and NODES to each 3D perimeter's own rematchNodes.
        ''' </summary>
        Public Sub Perimeter3DrematchNodes(ByRef iNODE As Integer, ByRef iNODENEW As Integer)
            For Each PER3D In Perimeters3D
                PER3D.rematchNodes(iNODE, iNODENEW, NODES)
            Next
        End Sub


        ''' <summary>
        ''' Handles each 3D perimeter that has points and for which ReadjustForMatchingNodesEND
        ''' returns True. Wall perimeters tied to it, meaning UsePerimeterOnly with PER_Index equal
        ''' to its position, lose one segment that runs from its first point to its last point.
        ''' </summary>
        Public Sub Perimeter3DclearMatchingStartEndNodes()
            If Perimeters3D.Count = 0 Then Exit Sub
            Dim ip = -1
            For Each PER3D In Perimeters3D
                ip += 1
                If PER3D.PTS.Count > 0 Then
                    ' The first and last points are cloned before ReadjustForMatchingNodesEND is
                    ' called, so the comparison uses the endpoints as they stood before that call.
                    Dim tmp0 = PER3D.PTS(0).clone()
                    Dim tmpN = PER3D.PTS(PER3D.PTS.Count - 1).clone()
                    If PER3D.ReadjustForMatchingNodesEND Then

                        'CLEAR ASSOCIATED WITH WALL PERIMETERS
                        Dim iWP = -1
                        For Each WP In WallPerimeters
                            iWP += 1
                            If WP.UsePerimeterOnly And WP.PER_Index = ip Then
                                ' The scan starts at the last segment and stops after the first
                                ' removal, so at most one segment is removed per wall perimeter.
                                For iSeg = WP.SEGS.Count - 1 To 0 Step -1
                                    If WP.SEGS(iSeg).EndPT.Matches(tmpN) And WP.SEGS(iSeg).StartPT.Matches(tmp0) Then
                                        WP.RemoveSegment3D(iSeg, iWP, Me)
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If

            Next
        End Sub


        ''' <summary>
        ''' Copies the category chosen by ItemTypeToCopy from this project into P3, mostly by
        ''' replacing P3's list with a cloned list. ItemList is read only for design sections; every
        ''' other category is copied whole. A value matching no case leaves P3 unchanged.
        ''' </summary>
        Public Sub CopyItemToProject(ByRef P3 As Project3D_Deep, ByRef ItemTypeToCopy As Integer, Optional ByVal ItemList As List(Of Integer) = Nothing)

            Select Case ItemTypeToCopy
                Case pj.DesignSection
                    If ItemList Is Nothing Then CopyDesignSectionsToProject3d(P3) Else CopyDesignSectionsToProject3d_IfNumbersMatch(P3, ItemList)

                Case pj.WallSection, pj.Diaphragm
                    CopyWallSectionsToProject3D(P3)

                Case pj.StrutComponent, pj.Strut
                    CopyStrutSectionsToProject3D(P3)

                Case pj.TiebackSection, pj.Tieback
                    TiebackCopyArray(Tiebacks, P3.Tiebacks)

                Case pj.Boring
                    Boring.CopyList(Borings, P3.Borings, True)


                Case pj.CROSSECTIONPLAN
                    P3.GeoSections = CrossSectionPlan.CloneList(GeoSections, True)


                Case pj.Soil
                    Soil.CopyArray(Soils, P3.Soils, True, True)

                Case pj.TimberWalerStrut
                    P3.TimberStrutSections = TimberSection.CloneList(TimberStrutSections)
                    P3.TimberWalerSections = TimberSection.CloneList(TimberWalerSections)

                Case pj.HydraulicStrut
                    P3.HydraulicStruts = HydraulicStrut.CloneList(HydraulicStruts)

                Case pj.HydraulicWaler
                    P3.HydraulicWalers = HydraulicWale.CloneList(HydraulicWalers)

                Case pj.Node
                    P3.NODES = NODE.CloneList(NODES)

                Case pj.Node_Var
                    P3.NODES_VAR = NODE_VAR.CloneList(NODES_VAR)

                Case pj.Perimeter_3D
                    P3.Perimeters3D = Perimeter3D.CloneList(Perimeters3D)

                Case pj.Surface_3D
                    P3.Surfaces3D = Surface3D.CloneList(Surfaces3D)

                Case pj.WallPerimeter
                    P3.WallPerimeters = WallPerimeter.CloneList(WallPerimeters, Me)

                ' Bracing copies anchors, struts and wale segments together, the same lists that
                ' the Anchor_3D, Strut_3D and Wale_3D cases copy one at a time.
                Case pj.Bracing_3D
                    P3.Anchors3D = Anchor3D.CloneList(Anchors3D)
                    P3.Struts3D = Strut3DD.CloneList(Struts3D)
                    P3.WaleSegments = WaleSegment.CloneList(WaleSegments, Me)


                Case pj.Object_Water
                    P3.Water3D = Surface3D.CloneList(Water3D)

                Case pj.Anchor_3D, pj.Tieback_3D
                    P3.Anchors3D = Anchor3D.CloneList(Anchors3D)

                Case pj.Building
                    P3.Buildings = Building.CloneList(Buildings)

                Case pj.UtilityNetwork
                    ' Utility networks are cleared and refilled in place with Clone(True) of each
                    ' network, so P3 keeps its existing list object.
                    P3.UtilityNetworks.Clear()
                    For Each UN In UtilityNetworks
                        P3.UtilityNetworks.Add(UN.Clone(True))
                    Next

                Case pj.Footing
                    P3.Footings = Footing.CloneList(Footings)

                Case pj.Strut_3D
                    P3.Struts3D = Strut3DD.CloneList(Struts3D)

                Case pj.Wale_3D
                    P3.WaleSegments = WaleSegment.CloneList(WaleSegments, Me)


                Case pj.WallConnection
                    P3.SteelConnections = SteelConnectionInstance.CloneList(SteelConnections)
                ' DeepBeam copies the node-based model in one step: nodes, variable nodes,
                ' surfaces, wall perimeters, wales, anchors, struts and steel connections.
                Case pj.DeepBeam
                    P3.NODES = NODE.CloneList(NODES)
                    P3.NODES_VAR = NODE_VAR.CloneList(NODES_VAR)
                    P3.Surfaces3D = Surface3D.CloneList(Surfaces3D)
                    P3.WallPerimeters = WallPerimeter.CloneList(WallPerimeters, Me)
                    P3.WaleSegments = WaleSegment.CloneList(WaleSegments, Me)
                    P3.Anchors3D = Anchor3D.CloneList(Anchors3D)
                    P3.Struts3D = Strut3DD.CloneList(Struts3D)
                    P3.SteelConnections = SteelConnectionInstance.CloneList(SteelConnections)

                Case pj.SupportElementGroup
                    ' P3's old list is emptied before the reference is replaced with the cloned
                    ' list.
                    P3.SupportElementGroups.Clear()
                    P3.SupportElementGroups = SupportElementGroup.CloneList(SupportElementGroups)

                Case pj.SoilZones3D
                    P3.SoilZones3D.Clear()

                    P3.SoilZones3D = SoilZone3D.CloneList(SoilZones3D)

                Case pj.BASEMENTWALL
                    P3.BasementWalls.Clear()
                    P3.BasementWalls = BasementWall.CloneList(BasementWalls)


            End Select
        End Sub

        ''' <summary>
        ''' Looks up one item in this project by category and tag and returns it as an untyped
        ''' object; categories matching no case give Nothing.
        ''' </summary>
        Public Function ReturnProjectItem(ByRef ItemTypeToLookFor As Integer, ByRef TAG_TO_MATCH As String)
            Select Case ItemTypeToLookFor
                Case pj.WallSection, pj.Diaphragm
                    Return Wall.ReturnFromTag(WallSections, TAG_TO_MATCH)

                Case pj.StrutComponent, pj.Strut
                    ' Struts and tiebacks are found by position: CInt converts the tag to an
                    ' index. A tag that does not convert, or an index out of range, throws and the
                    ' Catch returns Nothing. Example: "2" returns Struts(2), and "abc" returns
                    ' Nothing.
                    Try
                        Dim myIndex As Integer = CInt(TAG_TO_MATCH)
                        Return Struts(myIndex)
                    Catch ex As Exception
                        Return Nothing
                    End Try

                Case pj.TiebackSection, pj.Tieback
                    Try
                        Dim myIndex As Integer = CInt(TAG_TO_MATCH)
                        Return Tiebacks(myIndex)
                    Catch ex As Exception
                        Return Nothing
                    End Try

                Case pj.Boring
                    Return Boring.ReturnFromTag(Borings, TAG_TO_MATCH)

                Case pj.Soil
                    Return Soil.ReturnFromTag(Soils, TAG_TO_MATCH)

                Case pj.HydraulicStrut
                    Return HydraulicStrut.ReturnFromTag(HydraulicStruts, TAG_TO_MATCH)

                Case pj.HydraulicWaler
                    Return HydraulicWale.ReturnFromTag(HydraulicWalers, TAG_TO_MATCH)

                Case pj.Node
                    Return NODE.ReturnFromTag(NODES, TAG_TO_MATCH)

                Case pj.Node_Var
                    Return NODE_VAR.ReturnFromTag(NODES_VAR, TAG_TO_MATCH)

                Case pj.WallPerimeter
                    Return WallPerimeter.ReturnFromTag(WallPerimeters, TAG_TO_MATCH)

                Case pj.Anchor_3D, pj.Tieback_3D
                    Return Anchor3D.ReturnFromTag(Anchors3D, TAG_TO_MATCH)

                Case pj.Strut_3D
                    Return Strut3DD.ReturnFromTag(Struts3D, TAG_TO_MATCH)

                Case pj.Wale_3D
                    Return WaleSegment.ReturnFromTag(WaleSegments, TAG_TO_MATCH)

                Case pj.WallConnection
                    SteelConnectionInstance.ReturnFromTag(SteelConnections, TAG_TO_MATCH)

                Case pj.SupportElementGroup
                    Return SupportElementGroup.ReturnFromTag(SupportElementGroups, TAG_TO_MATCH)

                Case pj.SoilZones3D
                    Return SoilZone3D.ReturnFromTag(SoilZones3D, TAG_TO_MATCH)
                Case pj.BASEMENTWALL
                    Return BasementWall.ReturnFromTag(BasementWalls, TAG_TO_MATCH)
                Case pj.Slab_3D
                    Return Slab3D.ReturnFromTag(Slabs3D, TAG_TO_MATCH)
                Case Else
                    Return Nothing
            End Select
        End Function


        ''' <summary>
        ''' Rebuilds P3.WallSections with the same upper bound as this project's array. Each slot
        ''' gets a new Wall whose Diaphragm array is first sized to one element, then
        ''' CopyWallSection fills it from the matching source wall.
        ''' </summary>
        Public Sub CopyWallSectionsToProject3D(ByRef P3 As Project3D_Deep)
            Dim upp1 As Integer = WallSections.GetUpperBound(0)
            ReDim P3.WallSections(upp1)
            For i1 = 0 To upp1
                P3.WallSections(i1) = New Wall
                ReDim P3.WallSections(i1).Diaphragm(0)
                CopyWallSection(WallSections(i1), P3.WallSections(i1), True, True, True)
            Next
        End Sub

        ''' <summary>
        ''' Replaces P3.DesignSections with an array of the same upper bound, holding Clone(Me) of
        ''' each source section.
        ''' </summary>
        Public Sub CopyDesignSectionsToProject3d(ByRef P3 As Project3D_Deep)
            Dim upp1 As Integer = DesignSections.GetUpperBound(0)
            P3.DesignSections = Nothing
            ReDim P3.DesignSections(upp1)
            For i1 = 0 To upp1
                P3.DesignSections(i1) = DesignSections(i1).Clone(Me)
            Next
        End Sub
        ''' <summary>
        ''' Re-clones only the design sections at the indices in ItemList, and only when P3 already
        ''' has an array with the same upper bound. Otherwise, or when ItemList is empty, all
        ''' sections are copied. Example: both upper bounds 5 and ItemList {1, 4} replace only slots
        ''' 1 and 4. If P3.DesignSections is Nothing, oppOld stays -1, so a full copy runs whenever
        ''' the source has elements.
        ''' </summary>
        Public Sub CopyDesignSectionsToProject3d_IfNumbersMatch(ByRef P3 As Project3D_Deep, ByRef ItemList As List(Of Integer))
            Dim upp1 As Integer = DesignSections.GetUpperBound(0)
            Dim oppOld As Integer = -1
            Dim ILCount As Integer = ItemList.Count - 1

            If P3.DesignSections IsNot Nothing Then
                oppOld = P3.DesignSections.GetUpperBound(0)
            End If
            If oppOld <> upp1 Or ILCount < 0 Then
                CopyDesignSectionsToProject3d(P3)
            Else

                For Each i1 In ItemList
                    P3.DesignSections(i1) = DesignSections(i1).Clone(Me)
                Next

            End If

        End Sub

        ''' <summary>
        ''' Refills P3.Struts in place, one entry per strut in this project's list.
        ''' </summary>
        Public Sub CopyStrutSectionsToProject3D(ByRef P3 As Project3D_Deep)
            P3.Struts.Clear()

            For i1 = 0 To Struts.Count - 1
                P3.Struts.Add(New Strut())
                ' CopyStrut returns its argument, so each P3.Struts entry is the same Strut object
                ' as in this project's list, and it replaces the New Strut added just before.
                P3.Struts(i1) = CopyStrut(Struts(i1))
            Next
        End Sub

        Function CopyStrut(ByRef s1 As Strut) As Strut
            Return s1
        End Function

    End Class

End Module
