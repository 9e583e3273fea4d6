' Decides which elements of the 3D project show inside a 2D drawing window, given by the Xmin,
' Xmax, Ymin and Ymax of a GraphSetting, and returns the indexes of the visible items for each
' collection. The shared test is IsWithinDrawing: a segment is visible if either end lies in the
' window, is rejected if both ends lie beyond the same side, and otherwise is visible if it
' crosses one of the four window edges. Most list builders first filter by stage index MyN through
' IsActive and by an elevation band running from a lowest level up to ViewingHeight. Steel
' connections are only found through WaleSegmentsVisible, so that index list must already hold the
' visible wale segments. A few lookup helpers follow: waler sections matched by rounded size, the
' wall section for a wall segment, and lists of design section names.
Imports MitaRen

Partial Module MOD_3D_Project




    Partial Public Class Project3D_Deep





        ''' <summary>
        ''' Walks consecutive pairs of items and counts a pair visible when both are active at stage
        ''' MyN and the band between them touches the window. Both indexes of a visible pair are
        ''' added. Returns Nothing when no item is visible; otherwise it returns the list with
        ''' IndexBase set to iBase.
        ''' </summary>
        Public Function GenerateItemSegmentDetectItems(ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef iBase As Integer, ByRef o As ItemLineSegment) As ItemDetectList
            Dim IsWithin As Boolean

            Dim L As New ItemDetectList
            ' Stops at Count - 2 so that i + 1 stays valid; with fewer than two items the loop
            ' does not run and Nothing is returned.
            For i = 0 To o.Items.Count - 2
                If o.Items(i).IsActive(MyN) And o.Items(i + 1).IsActive(MyN) Then

                    If IsWithinDrawing(MyG, o.Items(i).N1, o.Items(i + 1).N1) Then
                        ' An item belongs to the pair before it and the pair after it, so Contains
                        ' keeps it from being listed twice.
                        If Not L.Items.Contains(i) Then L.Items.Add(i)
                        If Not L.Items.Contains(i + 1) Then L.Items.Add(i + 1)
                    Else

                        ' Any exception while reading section data drops only this pair, which
                        ' then counts as not visible. Only item i's section data is checked before
                        ' use; a failure reading item i + 1's perimeter is absorbed by the Catch.
                        Try
                            If o.Items(i).Sections Is Nothing Then Continue For
                            If o.Items(i).Sections(0).outer.PER Is Nothing Then Continue For
                            If o.Items(i).Sections(0).outer.PER.PT.Count = 0 Then Continue For

                            ' The points are added in the order i max, i + 1 max, i + 1 min, i
                            ' min. This makes them trace the quadrilateral in a loop, which
                            ' PointInPolygon needs.
                            Dim DIAF As New List(Of Node3D)
                            DIAF.Add(o.Items(i).Sections(0).outer.PER.PT(o.Items(i).Sections(0).outer.PER.iXMax))
                            DIAF.Add(o.Items(i + 1).Sections(0).outer.PER.PT(o.Items(i + 1).Sections(0).outer.PER.iXMax))
                            IsWithin = IsWithinDrawing(MyG, DIAF(0), DIAF(1))
                            ' Jumping to KK3 skips the remaining tests while IsWithin stays True.
                            If IsWithin Then GoTo KK3

                            DIAF.Add(o.Items(i + 1).Sections(0).outer.PER.PT(o.Items(i + 1).Sections(0).outer.PER.iXMin))
                            DIAF.Add(o.Items(i).Sections(0).outer.PER.PT(o.Items(i).Sections(0).outer.PER.iXMin))
                            IsWithin = IsWithinDrawing(MyG, DIAF(2), DIAF(3))
                            If IsWithin Then GoTo KK3

                            'final case: drawing contained within DIAF
                            Dim X As Double = 0.5 * (MyG.Xmax + MyG.Xmin)
                            ' Neither long edge of the band touches the window at this point, so
                            ' the window lies wholly inside the band or wholly outside it. Testing
                            ' its centre settles which: a window spanning 0..10 by 0..4 is tested
                            ' at (5, 2).
                            Dim Y As Double = 0.5 * (MyG.Ymax + MyG.Ymin)
                            IsWithin = PointInPolygon(DIAF, X, Y)
KK3:


                            If IsWithin Then
                                If Not L.Items.Contains(i) Then L.Items.Add(i)
                                If Not L.Items.Contains(i + 1) Then L.Items.Add(i + 1)
                            End If
                        Catch ex As Exception

                        End Try

                    End If

                End If
            Next
            ' IndexBase records which collection the item indexes refer to.
            If L.Items.Count > 0 Then
                L.IndexBase = iBase
                Return L
            Else
                Return Nothing
            End If

        End Function


        ''' <summary>
        ''' Collects, in order, the index of each wall perimeter that has at least one segment
        ''' touching the window.
        ''' </summary>
        Public Function GenerateListOfWallPerimetersViewLimits(ByVal MyN As Integer, ByRef MyG As GraphSetting) As List(Of Integer)
            Dim L As New List(Of Integer)
            For i = 0 To WallPerimeters.Count - 1
                If WallPerimeter3DIsVisible(MyN, MyG, WallPerimeters(i)) Then
                    L.Add(i)
                End If
            Next
            Return L
        End Function

        ''' <summary>
        ''' Returns True at the first segment whose start and end vertices, looked up in NODES and
        ''' NODES_VAR, form a segment that touches the window. An exception in the window test skips
        ''' only that segment. Vertex lookup sits outside the Try, so errors there reach the caller.
        ''' </summary>
        Public Function WallPerimeter3DIsVisible(ByVal MyN As Integer, ByRef MyG As GraphSetting, ByRef W3 As WallPerimeter) As Boolean
            For Each SG As WallSegment In W3.SEGS

                Dim N1 As NODE = SG.GetStartVertexDX(NODES, NODES_VAR)
                Dim N2 As NODE = SG.GetEndVertexDX(NODES, NODES_VAR)

                Try
                    If IsWithinDrawing(MyG, N1, N2) Then Return True
                Catch ex As Exception

                End Try
            Next
            Return False

        End Function

        ''' <summary>
        ''' Works out the lowest visible level for stage MyN and the current level, then uses the
        ''' three-argument overload.
        ''' </summary>
        Public Function GenerateListOfAnchors3DwithinViewLimits(MyN As Integer, ByRef MyG As GraphSetting) As List(Of Integer)
            Dim ZLowest As Double
            ZLowest = Return_3D_LowestLevel(MyN, WaleSegments, D3_CurrentLevel, Me)

            Return GenerateListOfAnchors3DwithinViewLimits(MyN, MyG, ZLowest)

        End Function
        ''' <summary>
        ''' The elevation band runs from Zlowest to the project's ViewingHeight. An anchor whose
        ''' ConnectedAtStartType is 5 passes even when it lies outside the band.
        ''' </summary>
        Public Function GenerateListOfAnchors3DwithinViewLimits(ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef Zlowest As Double) As List(Of Integer)
            Dim ZHighest As Double = Me.ViewingHeight

            Dim L As New List(Of Integer)
            Dim IsActiveConnections As New List(Of Integer)
            IsActiveConnections.Add(5)
            For i = 0 To Anchors3D.Count - 1

                Dim m As Anchor3D = Anchors3D(i)
                If m.IsWithinElevation(Zlowest, ZHighest) Or IsActiveConnections.Contains(m.ConnectedAtStartType) Then
                    ' Clamps the stage to the last entry of IsActive. For example, with bounds
                    ' 0..3 and MyN = 7, the test uses IsActive(3).
                    Dim K As Integer = Math.Min(m.IsActive.GetUpperBound(0), MyN)
                    If m.IsActive(K) Then

                        ' When there are at least two cached DrawNodes and the first is set, the
                        ' first and last of them are tested. Otherwise the start and end nodes
                        ' come from GetStartEndNodes, and its first and last entries are tested.
                        If m.DrawNodes.GetUpperBound(0) >= 1 Then
                            If Not m.DrawNodes(0) Is Nothing Then
                                Dim iL As Integer = m.DrawNodes.GetUpperBound(0)
                                If IsWithinDrawing(MyG, m.DrawNodes(0), m.DrawNodes(iL)) Then
                                    L.Add(i)
                                End If
                            Else
                                Dim D As List(Of NODE) = m.GetStartEndNodes(DesignSections, NODES, 0, WaleSegments, WallPerimeters, False, Me)
                                If Not D Is Nothing Then
                                    If D.Count > 1 Then
                                        If IsWithinDrawing(MyG, D(0), D(D.Count - 1)) Then
                                            L.Add(i)
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            Dim D As List(Of NODE) = m.GetStartEndNodes(DesignSections, NODES, 0, WaleSegments, WallPerimeters, False, Me)
                            If Not D Is Nothing Then
                                If D.Count > 1 Then
                                    If IsWithinDrawing(MyG, D(0), D(D.Count - 1)) Then
                                        L.Add(i)
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If

            Next
            Return L
        End Function

        Public Function GenerateListOfStruts3DwithinViewLimits(MyN As Integer, ByRef MyG As GraphSetting) As List(Of Integer)
            Dim ZLowest As Double
            ZLowest = Return_3D_LowestLevel(MyN, WaleSegments, D3_CurrentLevel, Me)

            Return GenerateListOfStruts3DwithinViewLimits(MyN, MyG, ZLowest)

        End Function
        ''' <summary>
        ''' Same stage and elevation filtering as for anchors, but the elevation test also receives
        ''' WaleSegments and the strut list. The segment tested is formed by copies of the first two
        ''' PT points, or by nodes filled in by SetStartAndEndNodes when PT has fewer than two
        ''' points.
        ''' </summary>
        Public Function GenerateListOfStruts3DwithinViewLimits(ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef Zlowest As Double) As List(Of Integer)
            Dim ZHighest As Double = Me.ViewingHeight

            Dim L As New List(Of Integer)
            For i = 0 To Struts3D.Count - 1

                Dim m As Strut3DD = Struts3D(i)
                If m.IsWithinElevation(WaleSegments, Zlowest, ZHighest, Struts3D) Then
                    Dim K As Integer = Math.Min(m.IsActive.GetUpperBound(0), MyN)
                    If m.IsActive(K) Then
                        Dim N1 As NODE = New NODE(False)
                        Dim N2 As NODE = New NODE(False)
                        If m.PT.Count >= 2 Then
                            N1 = m.PT(0).Clone(True)
                            N2 = m.PT(1).Clone(True)
                        Else
                            m.SetStartAndEndNodes(N1, N2, NODES, 0, 0, WallPerimeters, WaleSegments, False, Me, False, False)
                        End If


                        If IsWithinDrawing(MyG, N1, N2) Then L.Add(i)
                    End If
                End If

            Next
            Return L
        End Function

        ''' <summary>
        ''' Keeps wale segments whose Z passes the band test and that are active at the clamped
        ''' stage. Visibility is decided by the segment between the first two nodes returned by
        ''' GetStartEndNodes.
        ''' </summary>
        Public Function GenerateListOfWaleSegments3DwithinViewLimits(ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef Zlowest As Double) As List(Of Integer)
            Dim ZHighest As Double = Me.ViewingHeight

            Dim L As New List(Of Integer)
            For i = 0 To WaleSegments.Count - 1

                Dim m As WaleSegment = WaleSegments(i)
                If VAL_IsWithinTolerance(m.Z, Zlowest, ZHighest) Then
                    Dim K As Integer = Math.Min(m.IsActive.GetUpperBound(0), MyN)
                    If m.IsActive(K) Then

                        Dim D As List(Of NODE) = m.GetStartEndNodes(NODES, NODES_VAR, WallPerimeters, WaleSegments, True)
                        If Not D Is Nothing Then
                            If D.Count > 1 Then
                                If IsWithinDrawing(MyG, D(0), D(1)) Then
                                    L.Add(i)

                                End If
                            End If
                        End If

                    End If
                End If

            Next
            Return L
        End Function

        ''' <summary>
        ''' Returns Nothing only when both StationOptions and StartStations are empty; in every
        ''' other case it returns a list that may be empty. A station option is visible when the
        ''' segment from its first PT_IN point to its first PT_OUT point touches the window. Options
        ''' with no PT_IN points are skipped.
        ''' </summary>
        Public Function GenerateListOfVisibleCandidateStations(ByRef MyG As GraphSetting, ByRef o As SubwayPositionOptimization) As List(Of Integer)
            If o.StationOptions.Count = 0 And o.StartStations.Count = 0 Then Return Nothing
            Dim L As New List(Of Integer)
            If o.StationOptions.Count > 0 Then
                For i = 0 To o.StationOptions.Count - 1

                    If o.StationOptions(i).PT_IN.Count > 0 Then
                        If IsWithinDrawing(MyG, o.StationOptions(i).PT_IN(0), o.StationOptions(i).PT_OUT(0)) Then
                            L.Add(i)
                        End If
                    End If

                Next
            End If
            Return L
        End Function

        ''' <summary>
        ''' Returns Nothing for a null or empty input, and also when no group is visible, because LD
        ''' is created only at the first match. Callers must handle Nothing and not expect an empty
        ''' list.
        ''' </summary>
        Public Function GenerateSupportElementGroupsVisible(ByRef MyG As GraphSetting, ByRef L As List(Of SupportElementGroup), ByRef MyN As Integer) As List(Of Integer)
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing

            Dim LD As List(Of Integer)
            For i = 0 To L.Count - 1
                If L(i).IsWithinViewLimits(MyG) Then
                    If LD Is Nothing Then LD = New List(Of Integer)
                    LD.Add(i)
                End If
            Next
            Return LD
        End Function


        ''' <summary>
        ''' Segment-against-window test. Window 0..10 by 0..4 with segment (-2, 2) to (12, 2):
        ''' neither end is inside, the ends lie on opposite sides in X, and both Y values are in
        ''' range, so the left-edge test finds a crossing and returns True. Segment (-2, -1) to (-1,
        ''' 5) returns False early, because both ends have X below 0.
        ''' </summary>
        Public Function IsWithinDrawing(ByRef MyG As GraphSetting, ByRef NN1 As NODE, ByRef NN2 As NODE) As Boolean
            If PointIsWithin(MyG, NN1) Then Return True
            If PointIsWithin(MyG, NN2) Then Return True

            ' These cheap rejections run before the four intersection tests. A segment that only
            ' passes near a corner diagonally still needs the edge tests.
            If NN1.X < MyG.Xmin And NN2.X < MyG.Xmin Then Return False
            If NN1.X > MyG.Xmax And NN2.X > MyG.Xmax Then Return False

            If NN1.Y < MyG.Ymin And NN2.Y < MyG.Ymin Then Return False
            If NN1.Y > MyG.Ymax And NN2.Y > MyG.Ymax Then Return False

            Dim xi As Double
            Dim yi As Double

            ' The edges are tested in the order top, left, bottom, right. The intersection point
            ' written to xi and yi is not used.
            If LineSegmentsIntesect(NN1.X, NN1.Y, NN2.X, NN2.Y, MyG.Xmin, MyG.Ymax, MyG.Xmax, MyG.Ymax, xi, yi) Then Return True
            If LineSegmentsIntesect(NN1.X, NN1.Y, NN2.X, NN2.Y, MyG.Xmin, MyG.Ymin, MyG.Xmin, MyG.Ymax, xi, yi) Then Return True
            If LineSegmentsIntesect(NN1.X, NN1.Y, NN2.X, NN2.Y, MyG.Xmin, MyG.Ymin, MyG.Xmax, MyG.Ymin, xi, yi) Then Return True
            If LineSegmentsIntesect(NN1.X, NN1.Y, NN2.X, NN2.Y, MyG.Xmax, MyG.Ymin, MyG.Xmax, MyG.Ymax, xi, yi) Then Return True

            Return False

        End Function

        ''' <summary>
        ''' The same test for Node3D endpoints.
        ''' </summary>
        Public Function IsWithinDrawing(ByRef MyG As GraphSetting, ByRef NN1 As Node3D, ByRef NN2 As Node3D) As Boolean
            If PointIsWithin(MyG, NN1) Then Return True
            If PointIsWithin(MyG, NN2) Then Return True

            If NN1.X < MyG.Xmin And NN2.X < MyG.Xmin Then Return False
            If NN1.X > MyG.Xmax And NN2.X > MyG.Xmax Then Return False

            If NN1.Y < MyG.Ymin And NN2.Y < MyG.Ymin Then Return False
            If NN1.Y > MyG.Ymax And NN2.Y > MyG.Ymax Then Return False

            Dim xi As Double
            Dim yi As Double

            If LineSegmentsIntesect(NN1.X, NN1.Y, NN2.X, NN2.Y, MyG.Xmin, MyG.Ymax, MyG.Xmax, MyG.Ymax, xi, yi) Then Return True
            If LineSegmentsIntesect(NN1.X, NN1.Y, NN2.X, NN2.Y, MyG.Xmin, MyG.Ymin, MyG.Xmin, MyG.Ymax, xi, yi) Then Return True
            If LineSegmentsIntesect(NN1.X, NN1.Y, NN2.X, NN2.Y, MyG.Xmin, MyG.Ymin, MyG.Xmax, MyG.Ymin, xi, yi) Then Return True
            If LineSegmentsIntesect(NN1.X, NN1.Y, NN2.X, NN2.Y, MyG.Xmax, MyG.Ymin, MyG.Xmax, MyG.Ymax, xi, yi) Then Return True

            Return False

        End Function
        ''' <summary>
        ''' The same test for sNodeCl endpoints, which use lowercase x and y.
        ''' </summary>
        Public Function IsWithinDrawing(ByRef MyG As GraphSetting, ByRef NN1 As sNodeCl, ByRef NN2 As sNodeCl) As Boolean
            If PointIsWithin(MyG, NN1) Then Return True
            If PointIsWithin(MyG, NN2) Then Return True

            If NN1.x < MyG.Xmin And NN2.x < MyG.Xmin Then Return False
            If NN1.x > MyG.Xmax And NN2.x > MyG.Xmax Then Return False

            If NN1.y < MyG.Ymin And NN2.y < MyG.Ymin Then Return False
            If NN1.y > MyG.Ymax And NN2.y > MyG.Ymax Then Return False

            Dim xi As Double
            Dim yi As Double

            If LineSegmentsIntesect(NN1.x, NN1.y, NN2.x, NN2.y, MyG.Xmin, MyG.Ymax, MyG.Xmax, MyG.Ymax, xi, yi) Then Return True
            If LineSegmentsIntesect(NN1.x, NN1.y, NN2.x, NN2.y, MyG.Xmin, MyG.Ymin, MyG.Xmin, MyG.Ymax, xi, yi) Then Return True
            If LineSegmentsIntesect(NN1.x, NN1.y, NN2.x, NN2.y, MyG.Xmin, MyG.Ymin, MyG.Xmax, MyG.Ymin, xi, yi) Then Return True
            If LineSegmentsIntesect(NN1.x, NN1.y, NN2.x, NN2.y, MyG.Xmax, MyG.Ymin, MyG.Xmax, MyG.Ymax, xi, yi) Then Return True

            Return False

        End Function

        ''' <summary>
        ''' The bounds are inclusive: a point with X equal to Xmax, or Y equal to Ymin, counts as
        ''' inside.
        ''' </summary>
        Public Function PointIsWithin(ByRef MyG As GraphSetting, ByRef n As NODE) As Boolean
            If n.X > MyG.Xmax Then Return False
            If n.X < MyG.Xmin Then Return False
            If n.Y > MyG.Ymax Then Return False
            If n.Y < MyG.Ymin Then Return False

            Return True

        End Function
        ''' <summary>
        ''' Unlike the other two overloads, a Nothing node returns False here instead of being
        ''' dereferenced.
        ''' </summary>
        Public Function PointIsWithin(ByRef MyG As GraphSetting, ByRef n As Node3D) As Boolean
            If n Is Nothing Then Return False
            If n.X > MyG.Xmax Then Return False
            If n.X < MyG.Xmin Then Return False
            If n.Y > MyG.Ymax Then Return False
            If n.Y < MyG.Ymin Then Return False

            Return True

        End Function
        Public Function PointIsWithin(ByRef MyG As GraphSetting, ByRef n As sNodeCl) As Boolean
            If n.x > MyG.Xmax Then Return False
            If n.x < MyG.Xmin Then Return False
            If n.y > MyG.Ymax Then Return False
            If n.y < MyG.Ymin Then Return False

            Return True

        End Function


        ''' <summary>
        ''' A connection in the elevation band is kept only when all of these hold. Its waler tag
        ''' must match a wale segment in the visible list, and that segment must be active at stage
        ''' MyN. STRUT_TAG_TYPE must be non-zero, or STRUT_TAG must resolve to a strut. Then a point
        ''' must fall inside the window: the first stiffener's N1, or else the first point of the
        ''' first strut weld's path. Only points are tested here, not segments.
        ''' </summary>
        Public Function GenerateListOfSteelConnection3DwithinViewLimits(ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef Zlowest As Double) As List(Of Integer)
            Dim ZHighest As Double = Me.ViewingHeight

            Dim L As New List(Of Integer)
            For i = 0 To SteelConnections.Count - 1

                Dim m As SteelConnectionInstance = SteelConnections(i)
                If VAL_IsWithinTolerance(m.Z, Zlowest, ZHighest) Then

                    Dim W As WaleSegment = WalerTagVisibleFromVisibleList(m.WALER_TAG)
                    If Not W Is Nothing Then
                        If W.IsActiveGeneral(MyN) Then
                            Dim J As Boolean = (m.STRUT_TAG_TYPE <> 0 OrElse Not Strut3DD.ReturnFromTag(Struts3D, m.STRUT_TAG) Is Nothing)
                            If J Then
                                If Not m.Stiffeners Is Nothing Then
                                    If m.Stiffeners.Count > 0 Then
                                        If PointIsWithin(MyG, m.Stiffeners(0).N1) Then
                                            L.Add(i)
                                            ' GLNX ends the checks for this connection, so a
                                            ' connection already added is not tested or added
                                            ' again.
                                            GoTo GLNX
                                        End If
                                    End If
                                End If
                                If Not m.StrutWelds Is Nothing Then
                                    If m.StrutWelds.Count > 0 Then
                                        If Not m.StrutWelds(0).Path Is Nothing Then
                                            If m.StrutWelds(0).Path.Count > 0 Then
                                                If PointIsWithin(MyG, m.StrutWelds(0).Path(0)) Then
                                                    L.Add(i)
                                                    GoTo GLNX
                                                End If
                                            End If
                                        End If

                                    End If
                                End If
GLNX:
                            End If
                        End If
                    End If
                End If

            Next
            Return L
        End Function
        ''' <summary>
        ''' Searches only the indexes held in WaleSegmentsVisible and returns the first segment
        ''' whose Tag equals the given tag. Returns Nothing when the visible list is null, empty or
        ''' has no match.
        ''' </summary>
        Public Function WalerTagVisibleFromVisibleList(ByRef tagToMatch As String) As WaleSegment
            If WaleSegmentsVisible Is Nothing Then Return Nothing
            If WaleSegmentsVisible.Count = 0 Then Return Nothing
            For Each id As Integer In WaleSegmentsVisible

                If WaleSegments(id).Tag = tagToMatch Then
                    Return WaleSegments(id)
                End If
            Next
            Return Nothing

        End Function

        ''' <summary>
        ''' Returns the index of the first section of the same TYPE whose two dimensions match D and
        ''' H. D and H are first scaled by ConvLD, and both sides are rounded to RoundDX decimals.
        ''' For example, with D = 12, ConvLD = 25.4 and RoundDX = 1, the value 304.8 is compared
        ''' with the section dimension rounded to one decimal. Types other than 0 and 1 never match,
        ''' and -1 means no match.
        ''' </summary>
        Public Function ReturnWalerMatching(ByRef L As List(Of WaleSection), ByRef TYPE As Integer, ByRef H As Double, ByRef D As Double, ByRef MyI As ProjectInformation) As Integer

            If L Is Nothing Then Return -1
            ' This is the same as an empty list.
            If L.Count - 1 < 0 Then Return -1
            For i = 0 To L.Count - 1
                If L(i).TYPE = TYPE Then
                    Select Case L(i).TYPE
                        Case 0
                            ' Type 0 compares D with BM.D and H with BM.bf.
                            If Math.Round(D * MyI.ConvLD, MyI.RoundDX) = Math.Round(L(i).BM.D, MyI.RoundDX) Then
                                If Math.Round(H * MyI.ConvLD, MyI.RoundDX) = Math.Round(L(i).BM.bf, MyI.RoundDX) Then
                                    Return i

                                End If
                            End If
                        Case 1

                            ' Type 1 compares D with SL.H and H with SL.Bf.
                            If Math.Round(D * MyI.ConvLD, MyI.RoundDX) = Math.Round(L(i).SL.H, MyI.RoundDX) Then
                                If Math.Round(H * MyI.ConvLD, MyI.RoundDX) = Math.Round(L(i).SL.Bf, MyI.RoundDX) Then
                                    Return i
                                End If
                            End If
                    End Select
                End If

            Next
            Return -1
        End Function

        ''' <summary>
        ''' Resolves the wall section in priority order. A segment not linked to a design section
        ''' uses its own WallSectionIndex. A segment with a custom design section uses that
        ''' section's wall entry. Otherwise it uses the design section and wall index of the
        ''' perimeter at iWP.
        ''' </summary>
        Public Function ReturnWallSectionFromWallSegment(ByRef w As WallSegment, ByRef iWP As Integer) As Wall


            If w.DoNotLinkToDesignSection Then
                Return WallSections(w.WallSectionIndex)


            ElseIf w.UseCustomDS Then
                Dim id As Integer = Me.DesignSections(w.DSindex).MyWall(w.WallIndex).MyWallIndex
                Return WallSections(id)
            End If

            Dim P As WallPerimeter = WallPerimeters(iWP)
            ' Math.Max maps a negative W_Index, such as -1, to the design section's first wall.
            Dim id2 As Integer = Me.DesignSections(WallPerimeters(iWP).DS_Index).MyWall(Math.Max(WallPerimeters(iWP).W_Index, 0)).MyWallIndex
            Return WallSections(id2)
        End Function

        ''' <summary>
        ''' Each wale segment is given the project and its own index K, so it can reconnect to
        ''' walers with matching nodes.
        ''' </summary>
        Public Sub ReconnecAllMatchingNodeWalers()
            If WaleSegments Is Nothing Then Exit Sub
            For K = 0 To WaleSegments.Count - 1
                WaleSegments(K).ReconnectToMatchingNodeWalers(Me, K)
            Next
        End Sub


        ''' <summary>
        ''' Names are returned in array order; an empty array has upper bound -1 and gives an empty
        ''' list.
        ''' </summary>
        Public Function ListOfDesignSectionNames() As List(Of String)
            Dim L As New List(Of String)
            For i = 0 To Me.DesignSections.GetUpperBound(0)

                L.Add(Me.DesignSections(i).Name)
            Next
            Return L
        End Function
        ''' <summary>
        ''' Returns half the width of the wall found by SectionTag. It uses W for wall types 0, 2, 3
        ''' and 8, and S for type 4. It returns 0 for any other type or when no wall has that tag.
        ''' With no return type declared, the Double comes back as Object.
        ''' </summary>
        Public Function WallItemOffset(ByRef WL As WallItemDx)
            Dim W1 As Wall
            Dim W As Double = 0
            W1 = Wall.ReturnFromTag(Me.WallSections, WL.SectionTag)
            If Not W1 Is Nothing Then
                Select Case W1.WallType
                    Case 0, 2, 3
                        W = W1.W / 2
                    Case 4
                        W = W1.S / 2
                    Case 8
                        W = W1.W / 2
                End Select
            End If

            Return W
        End Function
        ''' <summary>
        ''' Each entry carries its array index as a prefix, so the first design section appears as
        ''' "0: " followed by its name.
        ''' </summary>
        Public Function GenerateListOfDesignSectionsNames() As List(Of String)

            Dim L As New List(Of String)



            Dim K As Integer = -1


            K = Me.DesignSections.GetUpperBound(0)

            For i = 0 To K
                L.Add(i & ": " & Me.DesignSections(i).Name)
            Next
            Return L
        End Function
    End Class


End Module
