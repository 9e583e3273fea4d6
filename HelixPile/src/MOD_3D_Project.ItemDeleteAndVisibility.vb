' Removes model items by type while keeping the index references of dependent items consistent. It
' also computes the highest stage index, issues prefixed tags from counters, finds the nearest
' borings and checks material strengths. Finally it builds the index lists of items that fall
' within the current 3D view. In ItemDelete, node bindings are captured by
' Examine3D_PassOriginalIndexes before anything is removed. That snapshot is then handed to
' Examine3D_Items after the deletion so bindings can be re-established.
' GenerateListOf3DviewItemsLimits fills the project's *Visible fields, and the drawing code uses
' those fields as index lists into the full collections.
Imports HelixPile.MOD_3D_Project
Imports HelixPile.ModUserInterface
Imports System.Text.RegularExpressions
Imports Triangle.TriangleNet.Geometry
Imports Elegant.Ui.Common
Imports HelixPile.PlaxisGeotechnicalSurvey
Imports GMap.NET.Internals
Imports DeepEx
Imports HelixPile.MODdeepExImports
Imports HelixPile.ModMpoly_clp
Imports OpenTK.Platform
Imports Newtonsoft.Json
Imports Triangle.TriangleNet.Meshing
Imports DevExpress.XtraReports
Imports System.Drawing
Imports MathNet.Numerics.Interpolation
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double
Imports HelixPile.MOD_3D_Model_Create.MOD3DModelCreate
Imports Clipper2Lib
Imports HelixPile.MOD_WallPerimeters
Imports OpenTK.Graphics.OpenGL
Imports DevExpress.Utils.Drawing
Imports DevExpress.CodeParser
Imports DevExpress.XtraCharts.Native

Partial Module MOD_3D_Project

    Partial Public Class Project3D_Deep

        ''' <summary>
        ''' Returns the largest array upper bound found among the nodes' Z arrays, the IsActive
        ''' arrays of wall perimeters, anchors, struts, slabs and surfaces, and the utility
        ''' networks' own maximum. This is an index, not a count: an IsActive array with 4 entries
        ''' contributes 3.
        ''' </summary>
        Public Function MaxNumberOfStages() As Integer

            Dim i, nMstg As Integer
            ' Starting at 0 means the result is 0 when every collection is empty or every block
            ' fails.
            nMstg = 0
            Try
                For i = 0 To NODES_VAR.Count - 1
                    nMstg = System.Math.Max(nMstg, NODES_VAR(i).Z.GetUpperBound(0))
                Next
            Catch ex As Exception

            End Try

            ' Each collection has its own Try, so an exception in one collection (for example an
            ' element whose array is Nothing) only stops that collection's loop. Values already
            ' gathered are kept.
            Try
                For i = 0 To WallPerimeters.Count - 1
                    nMstg = System.Math.Max(nMstg, WallPerimeters(i).IsActive.GetUpperBound(0))
                Next
            Catch ex As Exception

            End Try

            Try
                For i = 0 To Anchors3D.Count - 1
                    nMstg = System.Math.Max(nMstg, Anchors3D(i).IsActive.GetUpperBound(0))
                Next
            Catch ex As Exception

            End Try

            Try
                For i = 0 To Struts3D.Count - 1
                    nMstg = System.Math.Max(nMstg, Struts3D(i).IsActive.GetUpperBound(0))
                Next
            Catch ex As Exception

            End Try

            Try

                For Each s In Slabs3D
                    nMstg = System.Math.Max(nMstg, s.IsActive.GetUpperBound(0))
                Next
            Catch ex As Exception

            End Try

            Try

                For i = 0 To Surfaces3D.Count - 1
                    nMstg = System.Math.Max(nMstg, Surfaces3D(i).IsActive.GetUpperBound(0))
                Next
            Catch ex As Exception

            End Try

            Try
                ' The utility networks report their own maximum, and comparing it with nMstg keeps
                ' whichever is larger.
                nMstg = System.Math.Max(MOD_UtilityLines.UtilityNetwork.ReturnMaxNumberOfStages(UtilityNetworks), nMstg)

            Catch ex As Exception

            End Try

9490:       Return nMstg
        End Function

        ''' <summary>
        ''' Deletes item n from the collection chosen by nType and then refreshes the model. Type 9
        ''' and unlisted values delete nothing, but they still trigger the re-examination below
        ''' because NDET stays True. Exceptions in the deletion are swallowed.
        ''' </summary>
        Public Sub ItemDelete(ByRef nType As Integer, ByRef n As Integer)
            'NTYPE=0 point
            'NTYPE=1 point_var
            'NTYPE=2 perimeter
            'NTYPE=3 surface
            'NTYPE=4 wallPerimeter
            'NTYPE=5 walesegment
            'Ntype=6 anchor
            'Ntype=7 strut
            'Ntype=8 embankment
            'NTYPE=10 basement
            'NTYPE=11 water points
            'NTYPE=12 support element group
            'NTYPE=13 soil zone
            'NTYPE=14 polyhedra
            'NTYPE=15 linear load
            'NTYPE=16 point load group


            Dim TNIP_BORING As Integer() = Nothing 'NODE IN POLYGONS FOR BORINGS
            Dim TN As Integer() = Nothing 'NODE tag vector
            Dim TSF As Integer() = Nothing 'NODE itemPErimwte tag vector
            Dim I As Integer
            Dim NDET As Boolean
            Dim TAG_In_Which_Node_Is_Bound As Integer() = Nothing
            Dim NoRemoveLastNode As Integer() = Nothing
            Dim TAG_In_Which_Node_Is_Bound_SF As Integer() = Nothing

            ' NDET defaults to True so that every non-node deletion re-examines node bindings
            ' afterwards. The snapshot of original indexes is taken before the Select because the
            ' deletion shifts positions in the collections.
            NDET = True
            'Examine nodes and assign start and end representative entities
            Examine3D_PassOriginalIndexes(TAG_In_Which_Node_Is_Bound, TN, TNIP_BORING, NoRemoveLastNode, _
                                          TAG_In_Which_Node_Is_Bound_SF, TSF)
            Try
                Select Case nType
                    ' Fixed nodes pass their NODES tag with False and variable nodes pass their
                    ' NODES_VAR tag with True. Both clear NDET because they refresh nodes and the
                    ' whole model themselves.
                    Case 0
                        DeletedNodeProject3D(n, NODES(n).TAG, False)
                        NDET = False
                        Me.UpdateNodesInModel()
                        UpdateAllInModel(True)
                    Case 1
                        DeletedNodeProject3D(n, NODES_VAR(n).TAG, True)
                        NDET = False
                        Me.UpdateNodesInModel()
                        UpdateAllInModel(True)
                    Case 2
                        ' After the perimeter is removed, item perimeter indexes are rebuilt from
                        ' tags. Wall perimeters' PER_Index values are shifted separately at the
                        ' end of the method.
                        Perimeter3D.Delete_Perimeter(Perimeters3D, n)
                        NDET = True
                        SetItemPerimeterIndexesFromTags()
                        RESET_3D_LEVELS()
                    Case 3
                        Surfaces3D.RemoveAt(n)
                    Case 4
                        ' Items tied to each segment are removed while WallPerimeters(n) still
                        ' exists, so the segment index and n still refer to the wall being
                        ' deleted. A failure here does not prevent the deletion itself.
                        Try
                            'Removes items that are based on that wall perimeter
                            ' segments might have been changed
                            For I = 0 To WallPerimeters(n).SEGS.Count - 1
                                WallPerimeters(n).RemoveItemsRelatedToSegmentIndex(I, n, Me)
                            Next
                            'for all connections for which conneced wallperimeter was detroyed remove them
                            RemoveNonConnectedSteelConnections()
                        Catch ex As Exception

                        End Try

                        Delete_WallPerimeter3D(WallPerimeters, n)
                        ' Wale segments store a wall perimeter position, so indexes above n shift
                        ' down by one. Example: after deleting wall 2 of 5, a wale with WP_Index 4
                        ' becomes 3.
                        For Each w In Me.WaleSegments
                            If w.WP_Index > n Then w.WP_Index -= 1
                        Next
                        UpdateWallPerimetersInModel()
                        RESET_3D_LEVELS()
                    Case 5
                        ' Anchors and struts attached to wale n are removed while index n is still
                        ' valid, then the wale itself is removed. Any steel connection whose tags
                        ' no longer resolve is dropped after that.
                        WaleSegment.DeleteItemsConnectedToWaleIndex(n, Anchors3D, Struts3D, False, Me)
                        WaleSegment.Delete_WaleSegment3D(WaleSegments, n, False, Me, True)
                        RemoveNonConnectedSteelConnections()
                        NDET = False
                        UpdateWaleSegmentsInModel()
                        RESET_3D_LEVELS()

                    ' Anchors, struts and slabs all refresh the supports and the 3D levels after
                    ' removal.
                    Case 6
                        Delete_Anchor3D(Anchors3D, n, True)
                        UpdateSupportsInModel(False)
                        RESET_3D_LEVELS()
                    Case 7
                        Delete_Strut3D(Struts3D, n, False, Me, True)
                        UpdateSupportsInModel(False)
                        RESET_3D_LEVELS()
                    Case 8
                        Delete_Slab3D(Slabs3D, n)
                        UpdateSupportsInModel(False)
                        RESET_3D_LEVELS()

                    ' These types are removed by position only, with no model refresh in this
                    ' method.
                    Case 10
                        BasementWalls.RemoveAt(n)
                    Case 11
                        Water3D.RemoveAt(n)
                    Case 12
                        SupportElementGroups.RemoveAt(n)
                    Case 13
                        SoilZones3D.RemoveAt(n)
                    Case 14
                        ExtrudedVolumes.RemoveAt(n)
                    Case 15
                        Me.LinearLoads3D.RemoveAt(n)
                    Case 16
                        Me.PointLoadGroups.RemoveAt(n)
                End Select
            Catch ex As Exception

            End Try
            Try
                ' Uses the bindings captured before deletion to reassign start and end entities to
                ' the remaining items.
                If NDET Then
                    Examine3D_Items(NODES, NODES_VAR, TAG_In_Which_Node_Is_Bound, TN, TNIP_BORING, _
                         TAG_In_Which_Node_Is_Bound_SF, NoRemoveLastNode, TSF, _
                         Perimeters3D, Surfaces3D, Struts3D, WallPerimeters, WaleSegments, False, False)
                End If
            Catch ex As Exception

            End Try
            'update end and start in model
            Select Case nType
                ' Wall perimeters referring to a perimeter after the deleted one shift down
                ' (PER_Index 3 becomes 2 when perimeter 1 is deleted). Any wall perimeter left
                ' with a negative PER_Index is removed. The loop runs backwards so RemoveAt does
                ' not skip entries.
                Case 2
                    Try
                        For Each sp In WallPerimeters
                            If sp.PER_Index > n Then sp.PER_Index -= 1
                        Next
                        For kk = WallPerimeters.Count - 1 To 0 Step -1
                            If WallPerimeters(kk).PER_Index < 0 Then WallPerimeters.RemoveAt(kk)
                        Next
                    Catch ex As Exception

                    End Try
            End Select
        End Sub

        ''' <summary>
        ''' Keeps a steel connection only if its strut-side tag resolves and its WALER_TAG resolves
        ''' to a wale segment. The strut side is checked against Struts3D when STRUT_TAG_TYPE is 0
        ''' and against WaleSegments when it is 1; other type values skip that check.
        ''' </summary>
        Public Sub RemoveNonConnectedSteelConnections()
            'when strut or wale is removed or changed 
            'search if wale or strut of connection exists

            Dim steelConnectionsToRemove As New List(Of Integer)

            If SteelConnections.Count = 0 Then Return
            For t = 0 To SteelConnections.Count - 1
                Dim oCnt = SteelConnections(t)
                Select Case oCnt.STRUT_TAG_TYPE
                    Case 0
                        If Strut3DD.ReturnFromTag(Struts3D, oCnt.STRUT_TAG) Is Nothing Then
                            steelConnectionsToRemove.Add(t)
                            ' Continue For prevents the same index from being added a second time
                            ' by the waler check.
                            Continue For
                        End If
                    Case 1
                        If WaleSegment.ReturnFromTag(WaleSegments, oCnt.STRUT_TAG) Is Nothing Then
                            steelConnectionsToRemove.Add(t)
                            Continue For
                        End If
                End Select
                If WaleSegment.ReturnFromTag(WaleSegments, oCnt.WALER_TAG) Is Nothing Then
                    steelConnectionsToRemove.Add(t)
                End If
            Next
            ' Indexes were collected in ascending order, so removing them in reverse keeps the
            ' earlier positions valid. For example, [1, 4] removes 4 first, then 1.
            If steelConnectionsToRemove.Count > 0 Then
                For t = steelConnectionsToRemove.Count - 1 To 0 Step -1
                    SteelConnections.RemoveAt(steelConnectionsToRemove(t))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Walks Struts3D backwards so RemoveAt does not shift unvisited entries. Splays
        ''' (GENERALTYPE 2) go when their end tag matches TAG_REMOVED; type 3 goes when either end
        ''' matches; other types are kept.
        ''' </summary>
        Public Sub RemoveNonConnectedStrutSplaysAndStrutsToStruts(ByRef TAG_REMOVED As String)

            For t = Struts3D.Count - 1 To 0 Step -1
                Dim s = Struts3D(t)

                Select Case s.GENERALTYPE
                    Case 2 'splays
                        If s.EndConnectionItemTag <> TAG_REMOVED Then Continue For
                        Struts3D.RemoveAt(t)

                    Case 3 'ties to strut
                        If s.EndConnectionItemTag = TAG_REMOVED Then
                            Struts3D.RemoveAt(t)
                        ElseIf s.StartConnectionItemTag = TAG_REMOVED Then
                            Struts3D.RemoveAt(t)
                        End If
                End Select

            Next

        End Sub


        ''' <summary>
        ''' Each Next-tag function increments its own counter before formatting, so a counter at 0
        ''' yields "EMBKT_1". A tag stays unique within its prefix as long as the counter is never
        ''' decreased.
        ''' </summary>
        Public Function GetNextEmbankmentTemplateTag() As String
            CounterNextEmbankmentTemplate += 1
            Return "EMBKT_" & CounterNextEmbankmentTemplate
        End Function

        Public Function GetNextSubwayLineTemplateTag() As String
            CounterNextSubwayLine += 1
            Return "SUBW_" & CounterNextSubwayLine
        End Function

        Public Function GetNextUtilityQuickTemplateTag() As String
            CounterNextUtilityQuick += 1
            Return "UTLQ_" & CounterNextUtilityQuick
        End Function

        Public Function GetNextBasementWallTemplateTag() As String
            CounterNextBasementWall += 1
            Return "BWALL_" & CounterNextBasementWall
        End Function

        Public Function GetNextSupportElement3DTag() As String
            CounterNextSupportElement3D += 1
            Return "SPEL3D_" & CounterNextSupportElement3D
        End Function

        Public Function GetNextTunnelBoltTag() As String
            CounterNextTunnelBolt += 1
            Return "TBOLT3_" & CounterNextTunnelBolt
        End Function


        ''' <summary>
        ''' Returns up to LimitSize indexes into Borings, ordered by planar distance to (x, y).
        ''' Index 0 is never considered, so the result is empty when Borings has one entry or fewer.
        ''' </summary>
        Public Function GetBoringListClosest(ByRef x As Double, ByRef y As Double, Optional ByRef LimitSize As Integer = 3) As List(Of Integer)
            Dim ListClosest As New List(Of Integer)

            Dim ListDouble As New List(Of Double)


            For i = 1 To Borings.Count - 1
                ListDouble.Add(Math.Sqrt((x - Borings(i).X) ^ 2 + (y - Borings(i).Y) ^ 2))
                ListClosest.Add(i)
            Next

            ' Exchange sort over both lists together. Example: borings 1, 2, 3 at distances 5, 2,
            ' 8 become order 2, 1, 3.
            For i = 0 To ListClosest.Count - 2
                For j = i + 1 To ListClosest.Count - 1
                    If ListDouble(j) < ListDouble(i) Then
                        SwapValues(ListClosest(i), ListClosest(j))
                        SwapValues(ListDouble(i), ListDouble(j))
                    End If
                Next
            Next
            ' Truncates to LimitSize; with LimitSize 1 the trace above returns [2].
            If ListClosest.Count > LimitSize Then ListClosest.RemoveRange(LimitSize, ListClosest.Count - LimitSize)
            Return ListClosest
        End Function

        ''' <summary>
        ''' Takes the nearest boring (index 0 excluded) and works on the result of Clone rather than
        ''' the stored boring. Returns Nothing when no boring is available.
        ''' </summary>
        Public Function GetBoringAtFEM3D(ByRef x As Double, ByRef y As Double, ByRef MyN As Integer) As Boring
            Dim Bt As Boring
            Dim bt0 As Boring
            Dim ListClosest As New List(Of Integer)
            ListClosest = GetBoringListClosest(x, y, 1)

            If ListClosest IsNot Nothing Then
                If ListClosest.Count > 0 Then
                    bt0 = Borings(ListClosest(0))

                    Bt = bt0.Clone(False, False)
                    ' Only stages above 0 shift the boring to the surface elevation at (x, y);
                    ' stage 0 returns the cloned boring as stored.
                    If MyN > 0 Then
                        Dim Elevation As Double = GetSurfaceElevation(x, y, MyN)
                        Bt.AdjustBoringForSurfaceElevation(Elevation)

                    End If
                    Return Bt
                End If

            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Returns True when any steel, concrete or timber strength lies outside its accepted
        ''' range, and in that case replaces the material defaults.
        ''' </summary>
        Public Function CheckPileSectionsForStrengthConsistencyMetric(ByRef MyU As Integer) As Boolean
            Dim ESTEEL As Double = 200100.0
            Dim FySteel As Double = 235
            Dim b = False
            For Each s In NonHelicalSections
                If s IsNot Nothing AndAlso TypeOf s Is SteelVarSec Then
                    Dim ss = CType(s, SteelVarSec)
                    ' The accepted E range is 100050 to 220110 (0.5 and 1.1 times 200100). For
                    ' example, E = 29000 is reset to 200100 with Fy 235 and the section is
                    ' reparametrized.
                    If ss.steelbeam.E < 0.5 * ESTEEL Or ss.steelbeam.E > 1.1 * ESTEEL Then
                        ss.steelbeam.E = ESTEEL
                        ss.steelbeam.Fy = FySteel
                        ss.ParametrizationConcreteSection()
                        b = True
                    End If
                End If
            Next
            For Each Cm In Concrete
                ' The concrete range is 5 to 100 and the timber Fb range is 0.5 to 100. The first
                ' value out of range is enough to flag.
                If Cm.Fc < 5 Or Cm.Fc > 100 Then
                    b = True
                    Exit For
                End If
            Next
            For Each tm In Timber
                If tm.Fb < 0.5 Or tm.Fb > 100 Then
                    b = True
                    Exit For
                End If
            Next


            ' Once flagged, SetDefaultMaterials(2, Me) runs and steel sections take E and Fb (as
            ' Fy) from Steel(0). This overwrites the fixed values set in the first loop.
            If b Then
                SetDefaultMaterials(2, Me)
                For Each s In NonHelicalSections
                    If s IsNot Nothing AndAlso TypeOf s Is SteelVarSec Then
                        Dim ss = CType(s, SteelVarSec)
                        ss.steelbeam.E = Me.Steel(0).E
                        ss.steelbeam.Fy = Me.Steel(0).Fb
                        ss.ParametrizationConcreteSection()
                    End If
                Next
                ' Reparametrizes every non-null section. Types other than SteelVarSec are handled
                ' through reflection only if they expose a public method of that name.
                For Each s In NonHelicalSections
                    If s IsNot Nothing Then
                        If TypeOf s Is SteelVarSec Then
                            CType(s, SteelVarSec).ParametrizationConcreteSection()

                        ElseIf s.GetType.GetMethod("ParametrizationConcreteSection") IsNot Nothing Then
                            ' Invoking with Nothing as the argument list works only for a method
                            ' that takes no parameters.
                            s.GetType.GetMethod("ParametrizationConcreteSection").Invoke(s, Nothing)
                        End If
                    End If

                Next
            End If
            Return b
        End Function

        ''' <summary>
        ''' Recomputes draw nodes and waler angles for each strut from the current nodes, wall
        ''' perimeters and wale segments.
        ''' </summary>
        Public Sub ResetStrutAnchorWalerDrawNodes()
            For Each a In Struts3D
                a.SetDrawNodesAndWalerAngles(NODES, WallPerimeters, WaleSegments, False, Me, False, False)
            Next
        End Sub


        ''' <summary>
        ''' Refreshes the visible-index fields for stage MyN. The lowest level comes from
        ''' LowestStageLevels clamped to its last entry; for example, MyN 7 with 5 entries uses
        ''' entry 4. When that list is empty, or MyN is negative, the level is computed from wales
        ''' and anchors instead.
        ''' </summary>
        Public Sub GenerateListOf3DviewItemsLimits(ByVal MyN As Integer, ByRef MyG As GraphSetting)
            Dim lowestlev As Double
            Dim nindex = System.Math.Min(MyN, LowestStageLevels.Count - 1)
            If nindex >= 0 Then lowestlev = LowestStageLevels(nindex) Else lowestlev = Return_3D_LowestLevel(MyN, WaleSegments, Anchors3D)
            Struts3Dvisible = GenerateListOfStruts3DwithinViewLimits(MyN, MyG)
            ' The lowest level is passed to the wale, connection and anchor filters only.
            WaleSegmentsVisible = GenerateListOfWaleSegments3DwithinViewLimits(MyN, MyG, lowestlev)
            SteelConnectionsVisible = GenerateListOfSteelConnection3DwithinViewLimits(MyN, MyG, lowestlev)
            Anchors3DVisible = GenerateListOfAnchors3DwithinViewLimits(MyN, MyG, lowestlev)
            WallPerimetersVisible = GenerateListOfWallPerimetersViewLimits(MyN, MyG)
            UtilityNetworksVisible = GenerateUtilityNetworksVisibleItems(MyN, MyG, UtilityNetworks)
            ' Utility lines go through the subway test because that function takes List(Of
            ' SubwayAlignment).
            UtilityLinesVisible = GenerateSubwayLinesNetworkVisibleItems(MyN, MyG, UtilityLines)
            SubwayLinesVisible = GenerateSubwayLinesNetworkVisibleItems(MyN, MyG, SubwayLines)
            BoringsVisible = GenerateBoringsVisible(MyG, Borings)
            ' Settlement points and candidate stations are regenerated only when their display
            ' switches are on; otherwise the previous lists are kept.
            If GlobalSettlements.VisiblePTSshow > 0 Then
                GlobalSettlements3D.VisiblePTS = GenerateSettlementPTSvisible(MyN, MyG, GlobalSettlements3D)
            End If

            If SubwayPositionOptimization.ShowStations Then
                CandidateStationsVisible = GenerateListOfVisibleCandidateStations(MyG, SubwayOptimizer)
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing when there is no settlement data for any stage. MyN1 is clamped to the
        ''' last stored stage, so stage 5 with 3 stored stages reads stage 2. The result holds
        ''' indexes into that stage's pointList whose XY lies within the view.
        ''' </summary>
        Public Function GenerateSettlementPTSvisible(ByRef MyN1 As Integer, ByRef MyG As GraphSetting, ByRef G As GlobalSettlements) As List(Of Integer)
            Dim i As Integer
            If G Is Nothing Then Return Nothing
            If G.StageSettl Is Nothing Then Return Nothing
            If G.StageSettl.Count = 0 Then Return Nothing
            Dim ist = Math.Min(G.StageSettl.Count - 1, MyN1)
            If ist < 0 Then Return Nothing
            Dim ggs = G.StageSettl(ist)
            If ggs Is Nothing Then Return Nothing
            If ggs.pointList Is Nothing Then Return Nothing
            Dim gg As New List(Of Integer)
            For i = 0 To ggs.pointList.Count - 1
                If PointIsWithin(MyG, New Node3D With {.X = ggs.pointList(i).x, .Y = ggs.pointList(i).y}) Then gg.Add(i)
            Next
            Return gg
        End Function

        Public Function GenerateBoringsVisible(ByRef MyG As GraphSetting, ByRef BL As List(Of Boring)) As List(Of Integer)
            Dim i As Integer
            Dim gg As New List(Of Integer)
            ' Starts at 1, matching GetBoringListClosest, so boring 0 is never listed.
            For i = 1 To BL.Count - 1
                If PointIsWithin(MyG, New Node3D With {.X = BL(i).X, .Y = BL(i).Y}) Then gg.Add(i)
            Next
            Return gg
        End Function

        Public Function GenerateSubwayLinesNetworkVisibleItems(ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef L As List(Of SubwayAlignment)) As List(Of Integer)
            Dim i As Integer
            Dim gg As New List(Of Integer)
            ' Returns an empty list, not Nothing, when there is nothing to test, so callers can
            ' iterate the result directly.
            If L Is Nothing Then Return gg
            If L.Count = 0 Then Return gg
            For i = 0 To L.Count - 1
                If SubwayLineNetworkIsVisible(MyN, MyG, L(i)) Then
                    gg.Add(i)
                End If
            Next
            Return gg
        End Function

        ''' <summary>
        ''' An alignment is visible if any consecutive pair of its points, or of any station's
        ''' points, passes IsWithinDrawing. An alignment with a single point can only become visible
        ''' through its stations.
        ''' </summary>
        Public Function SubwayLineNetworkIsVisible(ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef o As SubwayAlignment) As Boolean
            If o.Stations.Count = 0 And o.Points.Count = 0 Then Return False
            Dim i As Integer
            If o.Points.Count > 1 Then
                For i = 0 To o.Points.Count - 2
                    If IsWithinDrawing(MyG, o.Points(i).Point, o.Points(i + 1).Point) Then Return True
                Next
            End If
            If o.Stations.Count > 0 Then
                For Each sta In o.Stations
                    If sta.Points.Count > 1 Then
                        For i = 0 To sta.Points.Count - 2
                            If IsWithinDrawing(MyG, sta.Points(i).Point, sta.Points(i + 1).Point) Then Return True
                        Next
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' Networks with no visible items are omitted, so positions in the result differ from
        ''' network indexes. Each entry's IndexBase carries the network's original index.
        ''' </summary>
        Public Function GenerateUtilityNetworksVisibleItems(ByRef MyN As Integer, ByRef MYG As GraphSetting, ByRef L As List(Of UtilityNetwork)) As List(Of TripleDetectionList)
            Dim gg As New List(Of TripleDetectionList)
            If L Is Nothing Then Return gg
            If L.Count = 0 Then Return gg
            For ii = 0 To L.Count - 1
                Dim uzz = GenerateUtilityNetworkVisibleItems(MyN, MYG, L(ii), ii)
                If uzz IsNot Nothing Then gg.Add(uzz)
            Next
            Return gg
        End Function


        ''' <summary>
        ''' Collects the detections for each item of the network and tags the group with iBase.
        ''' Returns Nothing when the network has no items or none of them produce detections.
        ''' </summary>
        Public Function GenerateUtilityNetworkVisibleItems(ByRef MyN As Integer, ByRef MYG As GraphSetting, ByRef o As UtilityNetwork, ByRef iBase As Integer) As TripleDetectionList
            If o.Items Is Nothing Then Return Nothing
            If o.Items.Count = 0 Then Return Nothing
            Dim GG As New TripleDetectionList
            For i = 0 To o.Items.Count - 1
                Dim uzz = GenerateItemSegmentDetectItems(MyN, MYG, i, o.Items(i))
                If uzz IsNot Nothing Then GG.Items.Add(uzz)
            Next

            If GG.Items.Count > 0 Then
                GG.IndexBase = iBase
                Return GG
            End If
            Return Nothing
        End Function

    End Class
End Module
