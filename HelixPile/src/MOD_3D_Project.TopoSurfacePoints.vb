' Projects the first 3D surface's topographic triangulation onto walls, design sections and
' alignments by finding the triangle under a plan point and interpolating its elevation. The
' design-section routines build a plan line along the section direction (AngleFromY) and sample
' elevations along it with GenerateTopoSectionPointElevationList. They turn plan distances from
' the wall node into section X coordinates, then write the (X, elevation) profile into stage
' surface arrays through SetSurfaceArrayFromList. The routines that read the project's topo use
' only Surfaces3D(0) and first check that it, its TopoPoints and their Points exist. Without them
' they exit, return Nothing, or fall back to a fixed elevation.
Imports ValriLix.Dtm

Partial Module MOD_3D_Project

    Partial Public Class Project3D_Deep

        ''' <summary>
        ''' Appends a new NODE built from the argument's coordinates and name; the argument itself
        ''' is only read here, so passing it ByRef leaves it unchanged.
        ''' </summary>
        Public Sub AddNode(ByRef MyNode3D As MOD_NodeClass.NODE)
            NODES.Add(New MOD_NodeClass.NODE(True) With {.X = MyNode3D.X, .Y = MyNode3D.Y, .Z = MyNode3D.Z, .Name = MyNode3D.Name})
        End Sub

        ''' <summary>
        ''' Same copy as the NODE overload, but from a slab Node3D; both overloads add to the same
        ''' NODES list.
        ''' </summary>
        Public Sub AddNode(ByRef MyNode3D As MOD_RC_Slab.Node3D)
            NODES.Add(New MOD_NodeClass.NODE(True) With {.X = MyNode3D.X, .Y = MyNode3D.Y, .Z = MyNode3D.Z, .Name = MyNode3D.Name})
        End Sub

        ''' <summary>
        ''' Rewrites each item of the wall segment so its z is the ground height relative to the
        ''' segment origin. Items whose plan position falls outside every triangle keep their
        ''' previous z and elevation flag.
        ''' </summary>
        Public Shared Sub AdjustWallSegmentElevationsForTopo(ByRef WS As MOD_WallPerimeters.WallSegment, ByRef P3 As Project3D_Deep)
            Dim tmpDtm As sDtm
            Dim SegDx As MitaRen.WallSegmentDx
            If P3.Surfaces3D IsNot Nothing AndAlso P3.Surfaces3D(0).TopoPoints IsNot Nothing AndAlso P3.Surfaces3D(0).TopoPoints.Points IsNot Nothing Then
                tmpDtm = New sDtm
                tmpDtm = P3.Surfaces3D(0).GetDtm()
                SegDx = WS.GetSegmentDx(P3)
                If SegDx IsNot Nothing Then
                    For Each item As MitaRen.WallItemDx In SegDx.ItemList
                        ' segZ is the segment origin's elevation; subtracting it below turns the
                        ' absolute ground elevation into a height relative to the segment.
                        Dim segZ As Double = SegDx.Transform.Position.z
                        ' Item positions are segment-local, so they go through the segment
                        ' transform to reach world coordinates; only x and y are set because the
                        ' DTM lookup is plan-only.
                        Dim wv As MitaRen.Vertex = SegDx.TransformLocalCoordsToWorld(New MitaRen.Vertex With {.x = item.Transform.Position.x, .y = item.Transform.Position.y})
                        Dim Pvec As New sDtmVertexL With {.x = wv.x, .y = wv.y}
                        Dim L As List(Of sDtmTriangleL) = tmpDtm.FindTriangleContainingPointInRange(Pvec, True, tmpDtm.VertexSearchRange)
                        If L IsNot Nothing AndAlso Not L.Count = 0 Then
                            ' The stored z becomes relative to the segment, so the
                            ' absolute-elevation flag is cleared to match.
                            item.useAbsoluteElevation = False
                            ' Example: interpolated ground 12.3474 with segZ 10.0 gives 2.3474,
                            ' rounded on the next line to 2.347.
                            item.Transform.Position.z = tmpDtm.InterpolatePointElevationInTriangle(Pvec.x, Pvec.y, L(0).id) - segZ
                            item.Transform.Position.z = Math.Round(item.Transform.Position.z, 3)
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns True and writes the interpolated elevation into val when (x, y) lies in a
        ''' triangle of nDTM; otherwise returns False and leaves val as it was passed.
        ''' </summary>
        Public Shared Function FindElevationAtNTDM(ByRef val As Double, ByRef x As Double, ByRef y As Double, ByRef nDTM As sDtm) As Boolean
            Dim Pvec As New sDtmVertexL With {.x = x, .y = y}
            Dim L As List(Of sDtmTriangleL) = nDTM.FindTriangleContainingPointInRange(Pvec, True, nDTM.VertexSearchRange)
            If L IsNot Nothing AndAlso Not L.Count = 0 Then
                val = nDTM.InterpolatePointElevationInTriangle(Pvec.x, Pvec.y, L(0).id)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Fills the left-side surfaces of the design section with the topo profile running from
        ''' the left excavation limit to the wall. With OverrideElevation the topo only supplies
        ''' sample positions and every point gets ELVALUE; with no topo, only the two end nodes are
        ''' used. A negative SelectStageNumber writes every stage; otherwise one stage, clamped to
        ''' the last.
        ''' </summary>
        Public Shared Sub GenerateSurfacePointsDSfromTopoLeft(ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As Project3D_Deep, Optional SelectStageNumber As Integer = -1, Optional OverrideElevation As Boolean = False, Optional ELVALUE As Double = 0)

            Dim NLEFT As New NODE(False) 'NODE IN THE LEFT EXCAVATION LIMIT
            Dim NWALL As New NODE(False) With {.X = DS.Staging(0).MyWall.X, .Y = DS.Staging(0).MyWall.Y}
            ' dLEFT is the section distance from the left limit to the wall, e.g. wall X 50 and
            ' Left 20 give 30.
            Dim dLEFT As Double = DS.Staging(0).MyWall.X - DS.ProjectInfo.Left
            ' Adding 180 to AngleFromY reverses the section direction, so the offset below places
            ' NLEFT dLEFT away from the wall in plan, on the left side.
            Dim angLEFT As Double = CDbl(180) + DS.AngleFromY

            Call Copy_Node3D(NWALL, NLEFT)
            Call OffSetNode(NLEFT, dLEFT, angLEFT, 0)
            Dim vh As Double = P3.ViewingHeight

            Dim Nlist As List(Of NODE)
            If OverrideElevation = False Then
                Nlist = GenerateTopoSectionPointElevationList(NLEFT, NWALL, P3, vh)
            Else
                Nlist = GenerateTopoSectionPointElevationList(NLEFT, NWALL, P3, vh)
                If Nlist Is Nothing Then
                    Nlist = New List(Of NODE)
                    Nlist.Add(NLEFT.Clone(False))
                    Nlist.Add(NWALL.Clone(False))
                End If
                For Each n In Nlist
                    n.Z = ELVALUE
                Next
            End If
            ' Without override, a missing topo yields Nothing and the surfaces are left untouched.
            If Nlist Is Nothing Then Exit Sub
            If Nlist.Count = 0 Then Exit Sub

            Dim xList As New List(Of Dpoint)
            Dim tmpX As Double
            Dim tmpLeftX As Double

            Dim i As Integer
            For i = 0 To Nlist.Count - 1
                ' Every sample lies on the line from the wall toward the left, so its plan
                ' distance from the wall is subtracted from the wall's section X; e.g. wall X 50
                ' and 12.5 m in plan give X 37.5.
                tmpX = Node_DistancePlan(Nlist(i), NWALL)
                tmpLeftX = Math.Round(NWALL.X - tmpX, 3)
                xList.Add(New Dpoint With {.X = tmpLeftX, .Y = Math.Round(Nlist(i).Z, 3)})
            Next

            ' Pads the start at the left limit with the first elevation so the profile spans the
            ' full width even when sampling began inside it.
            If xList(0).X > DS.ProjectInfo.Left Then
                Dim pnt As New Dpoint
                pnt.X = DS.ProjectInfo.Left
                pnt.Y = Math.Round(xList(0).Y, 3)
                xList.Insert(0, pnt)
            End If

            Dim iLast As Integer = xList.Count - 1
            ' Likewise pads the end at the wall X with the last elevation.
            If xList(iLast).X < NWALL.X Then
                Dim pnt As New Dpoint
                pnt.X = NWALL.X
                pnt.Y = Math.Round(xList(iLast).Y, 3)
                xList.Add(pnt)
            End If

            Dim j, k As Integer
            If xList.Count > 1 Then
                ' Compares and swaps pairs among the first Nlist.Count entries so those run in
                ' ascending X. The backward pass then drops any entry whose X equals its
                ' predecessor, keeping the earlier one; walking backward keeps indices valid after
                ' RemoveAt.
                For j = 0 To Nlist.Count - 2
                    For k = j + 1 To Nlist.Count - 1
                        If xList(k).X < xList(j).X Then
                            SwapDpoints(xList(k), xList(j))
                        End If
                    Next
                Next
                For j = xList.Count - 1 To 1 Step -1
                    If xList(j).X = xList(j - 1).X Then
                        xList.RemoveAt(j)
                    End If
                Next
            End If

            ' Branches on the number of sampled nodes. The stage loop runs from 0 to
            ' GetNumberOfStages inclusive.
            If Nlist.Count > 1 Then
                If SelectStageNumber < 0 Then
                    For i = 0 To DS.GetNumberOfStages()
                        Call SetSurfaceArrayFromList(DS.Staging(0).S(i).SurfaceL, xList)
                    Next
                Else
                    ' Math.Min clamps the request, e.g. stage 7 with 4 stages writes stage 4.
                    Dim imin As Integer = Math.Min(SelectStageNumber, DS.GetNumberOfStages())
                    Call SetSurfaceArrayFromList(DS.Staging(0).S(imin).SurfaceL, xList)
                End If
            Else
                ' A single sample gives no profile shape, so the existing SurfaceL points keep
                ' their X values and all take that one elevation.
                If SelectStageNumber < 0 Then
                    For i = 0 To DS.GetNumberOfStages()
                        For j = 0 To DS.Staging(0).S(i).SurfaceL.GetUpperBound(0)
                            DS.Staging(0).S(i).SurfaceL(j).Y = xList(0).Y
                        Next
                    Next
                Else
                    Dim imin As Integer = Math.Min(SelectStageNumber, DS.GetNumberOfStages())
                    For j = 0 To DS.Staging(0).S(imin).SurfaceL.GetUpperBound(0)
                        DS.Staging(0).S(imin).SurfaceL(j).Y = xList(0).Y
                    Next
                End If

            End If



        End Sub

        ''' <summary>
        ''' Samples topo elevations along the plan line N1 to N2 as NODEs with X, Y and Z. Returns
        ''' Nothing when there is no topo. Otherwise the list may be empty or hold one point, in
        ''' which case no end points are added.
        ''' </summary>
        Public Shared Function GenerateTopoSectionPointElevationList(ByRef N1 As NODE, ByRef N2 As NODE, ByRef P3 As Project3D_Deep, ByRef DX As Double) As List(Of NODE)
            If P3.Surfaces3D Is Nothing Then Return Nothing
            If P3.Surfaces3D(0).TopoPoints Is Nothing Then Return Nothing
            If P3.Surfaces3D(0).TopoPoints.Points Is Nothing Then Return Nothing
            Dim tmpDtm As New sDtm
            tmpDtm = P3.Surfaces3D(0).GetDtm()
            Dim tmpLine1 As New sDtmVertexL With {.x = N1.X, .y = N1.Y, .z = N1.Z}
            Dim tmpLine2 As New sDtmVertexL With {.x = N2.X, .y = N2.Y, .z = N2.Z}
            Dim splitBYlineList As List(Of sDtmVertexL)
            ' The vertices SplitByLine returns for the segment are turned into NODEs in the order
            ' returned.
            splitBYlineList = tmpDtm.SplitByLine(tmpLine1, tmpLine2, True, True, False)
            Dim tmpNodeList As New List(Of NODE)
            If splitBYlineList IsNot Nothing Then
                For Each pnt As sDtmVertexL In splitBYlineList
                    tmpNodeList.Add(New NODE(False) With {.X = pnt.x, .Y = pnt.y, .Z = pnt.z})
                Next
            End If
            If tmpNodeList.Count > 1 Then
                ' If the first sample does not coincide exactly in plan with N1, the elevation at
                ' N1 is interpolated and prepended so the profile starts at N1. Exact comparison
                ' means even a tiny offset triggers this. Nothing is added when N1 lies outside
                ' every triangle.
                If tmpNodeList(0).X <> N1.X Or tmpNodeList(0).Y <> N1.Y Then
                    Dim Pvec As New sDtmVertexL With {.x = N1.X, .y = N1.Y}
                    Dim L As List(Of sDtmTriangleL) = tmpDtm.FindTriangleContainingPointInRange(Pvec, True, tmpDtm.VertexSearchRange)
                    If L IsNot Nothing AndAlso Not L.Count = 0 Then
                        Dim x1z As Double = tmpDtm.InterpolatePointElevationInTriangle(Pvec.x, Pvec.y, L(0).id)
                        Dim P1 As NODE = New NODE(False)
                        P1.X = N1.X : P1.Y = N1.Y : P1.Z = x1z
                        tmpNodeList.Insert(0, P1)
                    End If
                End If
            End If
            If tmpNodeList.Count > 1 Then
                Dim iEnd As Integer = tmpNodeList.Count - 1
                ' Mirror of the start check: appends an interpolated point at N2 when the last
                ' sample is not exactly there and N2 lies inside the triangulation.
                If tmpNodeList(iEnd).X <> N2.X Or tmpNodeList(iEnd).Y <> N2.Y Then
                    Dim Pvec As New sDtmVertexL With {.x = N2.X, .y = N2.Y}
                    Dim L As List(Of sDtmTriangleL) = tmpDtm.FindTriangleContainingPointInRange(Pvec, True, tmpDtm.VertexSearchRange)
                    If L IsNot Nothing AndAlso Not L.Count = 0 Then
                        Dim x1z As Double = tmpDtm.InterpolatePointElevationInTriangle(Pvec.x, Pvec.y, L(0).id)
                        Dim P1 As NODE = New NODE(False)
                        P1.X = N2.X : P1.Y = N2.Y : P1.Z = x1z
                        tmpNodeList.Add(P1)
                    End If
                End If
            End If
            Return tmpNodeList
        End Function


        ''' <summary>
        ''' Returns the ground elevation at plan (x, y) from the topo triangulation. When the point
        ''' is outside it, or there is no topo, it falls back to the left surface elevation of the
        ''' first design section's stage 0.
        ''' </summary>
        Public Shared Function GetInitialSurfaceElevationAtPoint(ByRef x As Double, ByRef y As Double, ByRef P3 As Project3D_Deep) As Double

            If Not P3.Surfaces3D Is Nothing Then
                If Not P3.Surfaces3D(0).TopoPoints Is Nothing Then
                    If Not P3.Surfaces3D(0).TopoPoints.Points Is Nothing Then
                        Dim tmpdtm As New sDtm
                        tmpdtm = P3.Surfaces3D(0).GetDtm()
                        ' If no DTM has been built yet, topo points are refreshed, then surfaces,
                        ' then the initial surface, in that order, before GetDtm is asked again.
                        If tmpdtm Is Nothing Then
                            P3.DxLinkWrap.UpdateTopoPoints(P3)
                            P3.DxLinkWrap.UpdateSurfaces(P3)
                            Call P3.InitialSurface()
                            tmpdtm = P3.Surfaces3D(0).GetDtm()
                        End If

                        Dim pvec As New sDtmVertexL With {.x = x, .y = y}
                        Dim L As List(Of sDtmTriangleL) = tmpdtm.FindTriangleContainingPointInRange(pvec, True, tmpdtm.VertexSearchRange)
                        If L IsNot Nothing AndAlso Not L.Count = 0 Then
                            Return tmpdtm.InterpolatePointElevationInTriangle(pvec.x, pvec.y, L(0).id)
                        End If
                    End If
                End If
            End If

            Return P3.DesignSections(0).Staging(0).S(0).GetSurfaceELleft()


        End Function

        ''' <summary>
        ''' Replaces s with a new array copied from SL. s is cleared first, so a Nothing list or one
        ''' with fewer than two points leaves the caller's array as Nothing. Example: 3 points give
        ''' n = 2, and ReDim s(2) holds indices 0 to 2.
        ''' </summary>
        Public Shared Sub SetSurfaceArrayFromList(ByRef s() As Dpoint, ByRef SL As List(Of Dpoint))
            s = Nothing
            If SL Is Nothing Then Exit Sub
            Dim n As Integer = SL.Count - 1
            If n <= 0 Then Exit Sub

            ReDim s(n)
            For i = 0 To n
                s(i).X = SL(i).X : s(i).Y = SL(i).Y
            Next

        End Sub


        ''' <summary>
        ''' Right-side counterpart of the left routine: samples topo from the start of the right
        ''' surface out to the right X limit. Stage 0 gets the full profile, and later stages get it
        ''' capped at their own first right elevation. The first right point is then tied to the
        ''' left surface elevation.
        ''' </summary>
        Public Shared Sub GenerateSurfacePointsDSfromTopoRight(ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As Project3D_Deep, Optional iWall As Integer = 0, Optional OverrideElevation As Boolean = False, Optional ELVALUE As Double = 0)

            Dim NWALL As New NODE(False) With {.X = DS.Staging(0).MyWall.X, .Y = DS.Staging(0).MyWall.Y}
            Dim angright As Double = DS.AngleFromY
            ' dRIGHT moves the wall node out to the first right-surface point, and dXRIGHT then
            ' reaches the right X limit; both offsets follow AngleFromY directly, opposite to the
            ' left routine. Example: wall X 50, SurfaceR(0).X 51 and limit 90 give dRIGHT 1 and
            ' dXRIGHT 39.
            Dim dRIGHT As Double = DS.Staging(iWall).S(0).SurfaceR(0).X - DS.Staging(iWall).MyWall.X
            Dim XRIGHT As Double = DS.Staging(0).S(iWall).SurfaceR(0).X
            Dim NRIGHT As New NODE(False)

            Dim dXRIGHT As Double = DS.Staging(iWall).S(0).GetRightXLimit() - DS.Staging(0).S(0).SurfaceR(0).X

            ' NWALL is shifted before NRIGHT copies it, so NRIGHT is offset from the surface
            ' start, not from the wall.
            Call OffSetNode(NWALL, dRIGHT, angright, 0)
            Call Copy_Node3D(NWALL, NRIGHT)
            Call OffSetNode(NRIGHT, dXRIGHT, angright, 0)
            Dim vh As Double = P3.ViewingHeight

            Dim Nlist As List(Of NODE)
            If OverrideElevation = False Then
                Nlist = GenerateTopoSectionPointElevationList(NWALL, NRIGHT, P3, vh)
            Else
                Nlist = GenerateTopoSectionPointElevationList(NWALL, NRIGHT, P3, vh)
                If Nlist Is Nothing Then
                    Nlist = New List(Of NODE)
                    Nlist.Add(NWALL.Clone(False))
                    Nlist.Add(NRIGHT.Clone(False))
                End If
                For Each n In Nlist
                    n.Z = ELVALUE
                Next
            End If

            If Nlist Is Nothing Then Exit Sub
            If Nlist.Count = 0 Then Exit Sub

            Dim xList As New List(Of Dpoint)

            Dim tmpX As Double
            Dim tmpRightX As Double
            Dim i As Integer
            For i = 0 To Nlist.Count - 1
                ' Distances are measured from the shifted NWALL, so adding XRIGHT gives section X;
                ' e.g. 10 m in plan with XRIGHT 51 gives 61.
                tmpX = Node_DistancePlan(Nlist(i), NWALL)
                tmpRightX = tmpX + XRIGHT
                xList.Add(New Dpoint With {.X = tmpRightX, .Y = Math.Round(Nlist(i).Z, 3)})

            Next

            ' Pads the start so the profile reaches XRIGHT, carrying the first elevation.
            If xList(0).X > XRIGHT Then
                Dim pnt As New Dpoint
                pnt.X = XRIGHT
                pnt.Y = Math.Round(xList(0).Y, 3)
                xList.Insert(0, pnt)
            End If

            Dim iLast As Integer = xList.Count - 1

            Dim j As Integer
            Dim k As Integer

            ' Same partial swap ordering and backward duplicate removal as the left routine.
            If xList.Count > 1 Then
                For j = 0 To Nlist.Count - 2
                    For k = j + 1 To Nlist.Count - 1
                        If xList(k).X < xList(j).X Then
                            SwapDpoints(xList(k), xList(j))
                        End If
                    Next
                Next
                For j = xList.Count - 1 To 1 Step -1
                    If xList(j).X = xList(j - 1).X Then
                        xList.RemoveAt(j)
                    End If
                Next
            End If

            ' With one point, every existing right-surface point of the iWall staging, in every
            ' stage, keeps its X and takes that elevation.
            If xList.Count = 1 Then
                For i = 0 To DS.Staging(iWall).S(0).SurfaceR.GetUpperBound(0)
                    DS.Staging(iWall).S(0).SurfaceR(i).Y = xList(0).Y
                Next
                For i = 1 To DS.GetNumberOfStages()
                    For j = 0 To DS.Staging(iWall).S(i).SurfaceR.GetUpperBound(0)
                        DS.Staging(iWall).S(i).SurfaceR(j).Y = xList(0).Y
                    Next
                Next
            Else
                ' Stage 0 takes the profile unchanged.
                Call SetSurfaceArrayFromList(DS.Staging(iWall).S(0).SurfaceR, xList)
                For i = 1 To DS.GetNumberOfStages()
                    Dim myList As New List(Of Dpoint)
                    Dim imin As Double
                    ' Each later stage's own first right elevation is read before its array is
                    ' replaced and caps the profile. Example: profile 10.2, 10.5 with stage 1 at
                    ' 8.0 gives 8.0, 8.0.
                    imin = DS.Staging(0).S(i).SurfaceR(0).Y
                    For j = 0 To xList.Count - 1
                        myList.Add(New Dpoint With {.X = xList(j).X, .Y = Math.Min(xList(j).Y, imin)})
                    Next
                    Call SetSurfaceArrayFromList(DS.Staging(0).S(i).SurfaceR, myList)
                Next

            End If
            ' Stage 0's first right point is forced to the stage-0 left surface elevation, and
            ' later stages' first points are lowered to it when higher.
            Dim MaxEL As Double = DS.Staging(0).S(0).GetSurfaceELleft()
            DS.Staging(0).S(0).SurfaceR(0).Y = MaxEL

            For i = 1 To DS.GetNumberOfStages()
                DS.Staging(0).S(i).SurfaceR(0).Y = Math.Min(DS.Staging(0).S(i).SurfaceR(0).Y, MaxEL)
            Next

        End Sub

        ''' <summary>
        ''' Right-side variant that skips the later-stage cap, elevation override and rounding.
        ''' Every written stage gets the same profile, and the result is copied to the next wall's
        ''' left surface. A negative iStage writes all stages; otherwise only iStage is written,
        ''' plus stage 0's first point.
        ''' </summary>
        Public Shared Sub GenerateSurfacePointsDSfromTopoRightNoExcavation(ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As Project3D_Deep, ByRef iStage As Integer, Optional iWall As Integer = 0)

            Dim NWALL As New NODE(False) With {.X = DS.Staging(0).MyWall.X, .Y = DS.Staging(0).MyWall.Y}
            Dim angright As Double = DS.AngleFromY
            Dim dRIGHT As Double = DS.Staging(iWall).S(0).SurfaceR(0).X - DS.Staging(iWall).MyWall.X
            Dim XRIGHT As Double = DS.Staging(0).S(iWall).SurfaceR(0).X
            Dim NRIGHT As New NODE(False)
            Dim dXRIGHT As Double = DS.Staging(iWall).S(0).GetRightXLimit() - DS.Staging(0).S(0).SurfaceR(0).X
            Call OffSetNode(NWALL, dRIGHT, angright, 0)
            Call Copy_Node3D(NWALL, NRIGHT)
            Call OffSetNode(NRIGHT, dXRIGHT, angright, 0)
            Dim vh As Double = P3.ViewingHeight

            ' No override branch here: without topo this returns Nothing and the routine exits.
            Dim Nlist As List(Of NODE) = GenerateTopoSectionPointElevationList(NWALL, NRIGHT, P3, vh)

            If Nlist Is Nothing Then Exit Sub
            If Nlist.Count = 0 Then Exit Sub

            Dim xList As New List(Of Dpoint)

            Dim tmpX As Double
            Dim tmpRightX As Double
            Dim i As Integer
            For i = 0 To Nlist.Count - 1
                tmpX = Node_DistancePlan(Nlist(i), NWALL)
                tmpRightX = tmpX + XRIGHT
                xList.Add(New Dpoint With {.X = tmpRightX, .Y = Nlist(i).Z})
            Next

            If xList(0).X > XRIGHT Then
                Dim pnt As New Dpoint
                pnt.X = XRIGHT
                pnt.Y = xList(0).Y
                xList.Insert(0, pnt)
            End If
            Dim iLast As Integer = xList.Count - 1

            If xList.Count > 1 Then
                ' Only index 1 is compared with index 0, which covers the start pad duplicating
                ' the first sample; the rest keeps the order the sampling returned.
                If xList(0).X = xList(1).X Then
                    xList.RemoveAt(1)
                End If
            End If
            If iStage < 0 Then
                Call SetSurfaceArrayFromList(DS.Staging(iWall).S(0).SurfaceR, xList)
                For i = 1 To DS.GetNumberOfStages()
                    Dim myList As New List(Of Dpoint)
                    ' Each stage receives its own newly built list, so every stage gets a separate
                    ' array.
                    For j = 0 To xList.Count - 1
                        myList.Add(New Dpoint With {.X = xList(j).X, .Y = xList(j).Y})
                    Next
                    Call SetSurfaceArrayFromList(DS.Staging(iWall).S(i).SurfaceR, myList)
                Next
                Dim MaxEL As Double = DS.Staging(0).S(0).GetSurfaceELleft()
                DS.Staging(iWall).S(0).SurfaceR(0).Y = MaxEL

                For i = 1 To DS.GetNumberOfStages()
                    DS.Staging(iWall).S(i).SurfaceR(0).Y = Math.Min(DS.Staging(iWall).S(i).SurfaceR(0).Y, MaxEL)
                Next
                ' When another wall follows, its left surface at each stage receives this wall's
                ' right surface, so both walls share one ground profile.
                If iWall < DS.GetNumberOfWalls() Then
                    For i = 0 To DS.GetNumberOfStages()
                        Copy_Surface(DS.Staging(iWall).S(i).SurfaceR, DS.Staging(iWall + 1).S(i).SurfaceL)
                    Next
                End If

            Else
                Call SetSurfaceArrayFromList(DS.Staging(iWall).S(iStage).SurfaceR, xList)
                Dim i1 As Integer = iStage
                Dim myList As New List(Of Dpoint)
                For j = 0 To xList.Count - 1
                    myList.Add(New Dpoint With {.X = xList(j).X, .Y = xList(j).Y})
                Next
                Call SetSurfaceArrayFromList(DS.Staging(iWall).S(i1).SurfaceR, myList)
                Dim MaxEL As Double = DS.Staging(0).S(0).GetSurfaceELleft()
                ' Stage 0's first right point is set to the left elevation even when a different
                ' stage was requested.
                DS.Staging(iWall).S(0).SurfaceR(0).Y = MaxEL
                DS.Staging(iWall).S(i1).SurfaceR(0).Y = Math.Min(DS.Staging(iWall).S(i1).SurfaceR(0).Y, MaxEL)
                If iWall < DS.GetNumberOfWalls() Then
                    ' Only the requested stage is copied to the next wall's left surface.
                    Copy_Surface(DS.Staging(iWall).S(i1).SurfaceR, DS.Staging(iWall + 1).S(i1).SurfaceL)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Sets GroundEL on each alignment node from topo. Without topo points, every node gets
        ''' Surfaces3D(0).Z. Otherwise a fresh triangulation is built from the points, and each node
        ''' inside it gets the interpolated elevation; nodes outside keep their previous GroundEL.
        ''' </summary>
        Public Shared Sub SetTopoElevationsOnAlignmentNodeList(ByRef L As List(Of MOD_SubwayAlignment.AlignmentNode), ByRef P3 As Project3D_Deep)
            If P3.Surfaces3D Is Nothing Then Exit Sub
            If P3.Surfaces3D(0).TopoPoints Is Nothing Then
                For Each Q In L
                    Q.GroundEL = P3.Surfaces3D(0).Z
                Next
                Exit Sub
            End If
            If P3.Surfaces3D(0).TopoPoints.Points Is Nothing Then
                For Each Q In L
                    Q.GroundEL = P3.Surfaces3D(0).Z
                Next
                Exit Sub
            End If

            Dim tmpDtm As New sDtm
            ' Initialize, import and Triangulate must run in this order before any triangle
            ' search.
            tmpDtm.Initialize()
            tmpDtm.importFromTopoPoints(P3.Surfaces3D(0).TopoPoints.Points)
            tmpDtm.Triangulate()

            ' An empty list exits here, after the triangulation has already been built.
            If L.Count = 0 Then Exit Sub
            For Each n As MOD_SubwayAlignment.AlignmentNode In L
                Dim Pvec As New sDtmVertexL With {.x = n.Point.X, .y = n.Point.Y}
                Dim P1 As sDtmVertexL = Pvec
                Dim LX As List(Of sDtmTriangleL) = tmpDtm.FindTriangleContainingPointInRange(P1, True, tmpDtm.VertexSearchRange)
                If LX IsNot Nothing AndAlso Not LX.Count = 0 Then
                    Dim PT As Double = tmpDtm.InterpolatePointElevationInTriangle(P1.x, P1.y, LX(0).id)
                    n.GroundEL = PT
                End If
            Next

        End Sub

    End Class

End Module
