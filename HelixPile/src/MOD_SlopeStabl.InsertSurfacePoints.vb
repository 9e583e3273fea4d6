' Refines the vertices of a trial slip surface, held as the parallel ByRef arrays xs (ascending x)
' and ys. Vertices are added where the surface crosses wall edges, ground-line break points, soil
' zone and stone column polygons, layer lines, a custom water line and RT_Wal points. Vertices
' inside walls or crowded too close together are removed. Most insertion routines go through
' InsertPointsForLine, and InsertPointsForSoilZonesCustomLinesEtc runs the boundary passes in a
' fixed order. Because every insertion or removal shifts indices, narm is then resized to the new
' vertex count, and most routines also reset it to zeros; Draw_SlipSurface renders the result.
Option Strict Off
Option Explicit On
Imports DevExpress.XtraPrinting.Native
Imports System.Text.Json.Nodes

Partial Module MOD_SlopeStabl

    ''' <summary>
    ''' Adds vertices at the left edge X and right edge X+W of every wall lying fully within the
    ''' surface's x range and gives them elevations. It then removes one vertex between each wall's
    ''' edges and resets narm to zeros at the new length. It returns True when at least one wall was
    ''' inside, whether or not a vertex was actually added.
    ''' </summary>
    Public Function InsertWall_PointsForWalls(ByRef xs() As Double, ByRef ys() As Double, ByRef narm() As Double, ByRef S As SlopeSearch, ByVal Xc As Double, ByVal Yc As Double, ByVal R As Double, ByVal DR_Side As Integer, ByRef DS As DesignSection, ByVal IsCircularB As Boolean, ByRef LeftWedgeExistsB As Boolean, ByRef RightWedgeExistsB As Boolean, ByRef XwedgeLB As Double, ByRef XwedgeRB As Double) As Boolean

        Dim newPointInsertedB As Boolean
        Dim i As Integer, j As Integer
        ' xs is treated as ascending, so its first and last entries give the surface's x range.
        Dim MinSurfaceX As Double = xs(0)
        j = xs.GetUpperBound(0)
        Dim MaxSurfaceX As Double = xs(j)

        Dim NWalls As Integer = DS.GetNumberOfWalls()
        Dim WallInsideSurface() As Boolean
        ReDim WallInsideSurface(NWalls)
        Dim W As Integer = 0
        ' NWalls is used as an upper index, so walls 0 through NWalls are checked. A wall counts
        ' only when its type is not None and both edges fall in the range, e.g. a surface from 0
        ' to 40 marks a wall with X=12, W=2 as inside.
        For W = 0 To NWalls
            If DS.Staging(W).MyWall.WallType <> eWallType.None Then
                If DS.Staging(W).MyWall.X >= MinSurfaceX And DS.Staging(W).MyWall.X + DS.Staging(W).MyWall.W <= MaxSurfaceX Then
                    WallInsideSurface(W) = True
                End If
            End If
        Next W
        For W = 0 To NWalls
            If WallInsideSurface(W) Then 'insert new points
                newPointInsertedB = True
                ' Edges are rounded to 3 decimals so they compare equal to rounded vertex x
                ' values, and a vertex already at an edge suppresses insertion there.
                Dim xLeft As Double = Math.Round(DS.Staging(W).MyWall.X, 3)
                Dim xRight As Double = Math.Round(DS.Staging(W).MyWall.X + DS.Staging(W).MyWall.W, 3)
                Dim InsertLeftB As Boolean = True
                Dim InsertRightB As Boolean = True

                Dim ileft As Integer = -1 : Dim iRight As Integer = -1

                For i = 1 To j
                    If Math.Round(xs(i), 3) = xLeft Then InsertLeftB = False
                    ' A vertex matching the right edge is snapped to the rounded edge value, so
                    ' later rounded comparisons against it agree exactly.
                    If Math.Round(xs(i), 3) = Math.Round(xRight, 3) Then
                        InsertRightB = False
                        xs(i) = Math.Round(xRight, 3)
                    End If
                Next i

                If InsertLeftB = True Then
                    ' Only a non-negative index from Array_InsertSequenceValue is handled. ys is
                    ' then grown or shifted at that index so both arrays keep the same length and
                    ' stay aligned.
                    ileft = Array_InsertSequenceValue(xs, xLeft)
                    If ileft >= 0 Then
                        If ileft > ys.GetUpperBound(0) Then ReDim Preserve ys(ileft)
                        If ileft = 0 Then Array_InsertPoint(ys, 0, 0)
                        If ileft > 0 And ileft <= ys.GetUpperBound(0) Then Array_InsertPoint(ys, 0, ileft)
                        ' The elevation is taken from the lower half of the circle centred at (Xc,
                        ' Yc) with radius R: Xc=10, Yc=20, R=5, x=13 gives 20-4=16. Outside the
                        ' circle the root is NaN, and R=0 means no circle, so the value is then
                        ' interpolated linearly between the neighbouring vertices.
                        ys(ileft) = -Math.Sqrt(R ^ 2 - (xs(ileft) - Xc) ^ 2) + Yc
                        If Double.IsNaN(ys(ileft)) Or R = 0 Then
                            ys(ileft) = Find_VALinBetweenX(xs(ileft), xs(ileft - 1), ys(ileft - 1), xs(ileft + 1), ys(ileft + 1))
                        End If

                        ' Beyond the wedge limits the surface is not on the arc, so the arc value
                        ' goes to the neighbour-distance check even when IsCircularB is set;
                        ' inside them a circular surface keeps the arc value.
                        If LeftWedgeExistsB Then If xLeft < XwedgeLB Then GoTo NotCircular
                        If RightWedgeExistsB Then If xLeft > XwedgeRB Then GoTo NotCircular
                    End If
                    If IsCircularB Then GoTo InsertRight

' The neighbours' distances are measured from (Xc, Yc). If they differ at 3 decimals, the
' neighbours are not treated as lying on one arc and the new vertex is interpolated between them.
NotCircular:        If ileft >= 1 Then
                        Dim RleftOfNewleft As Double = Math.Sqrt((xs(ileft - 1) - Xc) ^ 2 + (ys(ileft - 1) - Yc) ^ 2)
                        Dim RrightOfNewleft As Double = Math.Sqrt((xs(ileft + 1) - Xc) ^ 2 + (ys(ileft + 1) - Yc) ^ 2)
                        If Math.Round(RleftOfNewleft, 3) <> Math.Round(RrightOfNewleft, 3) Then
                            ys(ileft) = Find_VALinBetweenX(xs(ileft), xs(ileft - 1), ys(ileft - 1), xs(ileft + 1), ys(ileft + 1))
                        End If
                    End If
                End If
InsertRight:
                If InsertRightB = True Then
                    ' The right edge follows the same steps as the left, except that its arc value
                    ' is replaced by interpolation only when R is 0, not when the root is NaN.
                    iRight = Array_InsertSequenceValue(xs, xRight)
                    If iRight >= 0 Then
                        If iRight > ys.GetUpperBound(0) Then ReDim Preserve ys(iRight)
                        If iRight = 0 Then Array_InsertPoint(ys, 0, 0)
                        If iRight > 0 And iRight <= ys.GetUpperBound(0) Then Array_InsertPoint(ys, 0, iRight)
                        ys(iRight) = -Math.Sqrt(R ^ 2 - (xs(iRight) - Xc) ^ 2) + Yc 'Dummy place for now
                        If R = 0 And InsertRightB = True Then
                            ys(iRight) = Find_VALinBetweenX(xs(iRight), xs(iRight - 1), ys(iRight - 1), xs(iRight + 1), ys(iRight + 1))
                        End If

                        If LeftWedgeExistsB Then If xRight < XwedgeLB Then GoTo NotCircular2
                        If RightWedgeExistsB Then If xRight > XwedgeRB Then GoTo NotCircular2
                    End If

                    ' For a circular surface inside the wedge limits, processing moves straight to
                    ' the next wall without the neighbour-distance check.
                    If IsCircularB Then Continue For
NotCircular2:
                    If iRight >= 1 Then
                        Dim RleftOfNewright As Double = Math.Sqrt((xs(iRight - 1) - Xc) ^ 2 + (ys(iRight - 1) - Yc) ^ 2)
                        Dim RrightOfNewright As Double = Math.Sqrt((xs(iRight + 1) - Xc) ^ 2 + (ys(iRight + 1) - Yc) ^ 2)
                        If Math.Round(RleftOfNewright, 3) <> Math.Round(RrightOfNewright, 3) Then
                            ys(iRight) = Find_VALinBetweenX(xs(iRight), xs(iRight - 1), ys(iRight - 1), xs(iRight + 1), ys(iRight + 1))
                        End If
                    End If

                End If
            Else 'if not inside surface skip it
                Continue For
            End If
        Next W

        '--------------------------------------------------------------------
        'step two: remove points coicident with walls
        '--------------------------------------------------------------------
        If NWalls >= 0 Then
            ' This pass removes at most one vertex per wall. Scanning from the end, it removes the
            ' first vertex strictly between the rounded edges and stops.
            ' RemoveWall_PointsWithinWalls is the routine that clears all of them.
            For W = 0 To NWalls
                If WallInsideSurface(W) = True Then 'remove existing points on boundary
                    Dim xLeft As Double = Math.Round(DS.Staging(W).MyWall.X, 3)
                    Dim xRight As Double = Math.Round(DS.Staging(W).MyWall.X + DS.Staging(W).MyWall.W, 3)

                    For i = xs.GetUpperBound(0) To 0 Step -1
                        If Math.Round(xs(i), 3) > xLeft And Math.Round(xs(i), 3) < xRight Then
                            i = i
                            Array_RemoveItem(xs, i)
                            Array_RemoveItem(ys, i)
                            Exit For
                        End If
                    Next i
                End If
            Next W
        End If
        j = xs.GetUpperBound(0)
        ' narm is resized to the new vertex count and every entry set to 0, since earlier values
        ' no longer match vertex positions.
        ReDim Preserve narm(j)
        For i = 0 To j
            narm(i) = 0
        Next i
        Return newPointInsertedB

    End Function

    ''' <summary>
    ''' Deletes every vertex lying strictly between the edges of each wall fully inside the surface
    ''' range, leaving the first and last surface vertices in place. The result flag is never
    ''' assigned, so callers always receive False.
    ''' </summary>
    Public Function RemoveWall_PointsWithinWalls(ByRef xs() As Double, ByRef ys() As Double, ByRef narm() As Double, ByRef S As SlopeSearch, ByVal Xc As Double, ByVal Yc As Double, ByVal R As Double, ByVal DR_Side As Integer, ByRef DS As DesignSection, ByVal IsCircularB As Boolean, ByRef LeftWedgeExistsB As Boolean, ByRef RightWedgeExistsB As Boolean, ByRef XwedgeLB As Double, ByRef XwedgeRB As Double) As Boolean

        Dim newPointInsertedB As Boolean
        Dim i As Integer, j As Integer
        Dim MinSurfaceX As Double = xs(0)
        j = xs.GetUpperBound(0)
        Dim MaxSurfaceX As Double = xs(j)

        Dim NWalls As Integer = DS.GetNumberOfWalls()
        Dim WallInsideSurface() As Boolean
        ReDim WallInsideSurface(NWalls)
        Dim W As Integer = 0

        'identify walls completely inside surface
        For W = 0 To NWalls
            If DS.Staging(W).MyWall.WallType <> eWallType.None Then
                If DS.Staging(W).MyWall.X >= MinSurfaceX And DS.Staging(W).MyWall.X + DS.Staging(W).MyWall.W <= MaxSurfaceX Then
                    WallInsideSurface(W) = True
                End If
            End If
        Next W

        'step three
        For W = 0 To NWalls
RedoI:
            j = xs.GetUpperBound(0)
            If WallInsideSurface(W) Then
                ' The scan runs from the second-to-last index down to 1, so the end vertices are
                ' never removed. After each removal the arrays have shifted, so control jumps back
                ' to RedoI to recompute the bound and rescan the same wall until no vertex lies
                ' inside.
                For i = j - 1 To 1 Step -1
                    If xs(i) > DS.Staging(W).MyWall.X And xs(i) < DS.Staging(W).MyWall.X + DS.Staging(W).MyWall.W Then
                        Array_RemoveItem(xs, i)
                        Array_RemoveItem(ys, i)
                        GoTo RedoI
                    End If
                Next i
            End If
        Next W
        j = xs.GetUpperBound(0)
        ' narm is resized with Preserve and not cleared.
        ReDim Preserve narm(j)


        Return newPointInsertedB

    End Function

    ''' <summary>
    ''' Aligns surface vertices with the break points of the left and right ground lines of stage 0
    ''' at step MyN, and of stage 1's right line when a right wall is used. The first and last point
    ''' of each line are excluded. The returned flag is never set, so the result is False.
    ''' </summary>
    Public Function InsertSurface_Points(ByRef xs() As Double, ByRef ys() As Double, ByRef narm() As Double, ByRef S As SlopeSearch, ByVal Xc As Double, ByVal Yc As Double, ByVal R As Double, ByVal DR_Side As Integer, ByRef DS As DesignSection, ByVal IsCircularB As Boolean, ByRef LeftWedgeExistsB As Boolean, ByRef RightWedgeExistsB As Boolean, ByRef XwedgeLB As Double, ByRef XwedgeRB As Double, ByRef MyN As Double) As Boolean

        Dim MinSurfaceX As Double = xs(0)
        Dim j As Integer = xs.GetUpperBound(0)
        Dim MaxSurfaceX As Double = xs(j)
        Dim SurfaceIsChangedB As Boolean

        InsertSurface_PointsPT(xs, ys, narm, S, Xc, Yc, R, DR_Side, DS, IsCircularB, LeftWedgeExistsB, RightWedgeExistsB, XwedgeLB, XwedgeRB, DS.Staging(0).S(MyN).SurfaceL, False, False)

        InsertSurface_PointsPT(xs, ys, narm, S, Xc, Yc, R, DR_Side, DS, IsCircularB, LeftWedgeExistsB, RightWedgeExistsB, XwedgeLB, XwedgeRB, DS.Staging(0).S(MyN).SurfaceR, False, False)
        If DS.UseRightWall Then
            InsertSurface_PointsPT(xs, ys, narm, S, Xc, Yc, R, DR_Side, DS, IsCircularB, LeftWedgeExistsB, RightWedgeExistsB, XwedgeLB, XwedgeRB, DS.Staging(1).S(MyN).SurfaceR, False, False)
        End If

        j = xs.GetUpperBound(0)
        ' narm is resized to the final vertex count without clearing.
        ReDim Preserve narm(j)
        Return SurfaceIsChangedB

    End Function

    ''' <summary>
    ''' For each chosen point of PT strictly inside the surface's x range, this finds the segment
    ''' containing it and either moves the nearer end vertex onto it or inserts a new vertex. New
    ''' elevations are interpolated along the segment so the surface shape is kept.
    ''' </summary>
    Public Function InsertSurface_PointsPT(ByRef xs() As Double, ByRef ys() As Double, ByRef narm() As Double, ByRef S As SlopeSearch, ByVal Xc As Double,
                                           ByVal Yc As Double, ByVal R As Double, ByVal DR_Side As Integer, ByRef DS As DesignSection, ByVal IsCircularB As Boolean,
                                           ByRef LeftWedgeExistsB As Boolean, ByRef RightWedgeExistsB As Boolean, ByRef XwedgeLB As Double, ByRef XwedgeRB As Double,
                                           ByRef PT() As Dpoint,
                                           ByRef Include1stB As Boolean, ByRef IncludeLastB As Boolean) As Boolean

        ' Any run-time error jumps to EndIt, leaving xs and ys as modified so far. The flag
        ' returned is never set, so the result is False.
        On Error GoTo EndIt
        Dim j As Integer, JT As Integer
        Dim MinSurfaceX As Double = xs(0)
        Dim iSeg As Integer
        Dim jper As Integer
        Dim xw As Double
        Dim iw As Integer
        Dim slpSeg As Double
        j = xs.GetUpperBound(0)
        Dim MaxSurfaceX As Double = xs(j)
        Dim PtsNeedInsertB As Boolean
        Dim findR_Seg As Double
        Dim findR_right As Double
        Dim MinSurfaceX_L, MaxSurfaceX_L As Double
        MinSurfaceX_L = MinSurfaceX
        MaxSurfaceX_L = MaxSurfaceX

        ' With a wedge on either side, the circular elevation is applied only between the wedge
        ' limits rather than over the whole surface.
        If LeftWedgeExistsB Then MinSurfaceX_L = XwedgeLB
        If RightWedgeExistsB Then MaxSurfaceX_L = XwedgeRB
        Dim iStart As Integer = 0
        Dim iEnd As Integer = PT.GetUpperBound(0)
        If Not Include1stB Then iStart = 1
        If Not IncludeLastB Then iEnd = PT.GetUpperBound(0) - 1
        For iPT = iStart To iEnd
            'look for points
            j = xs.GetUpperBound(0)
            ' MinSurfaceX and MaxSurfaceX are captured before any change, while j is refreshed for
            ' each point because insertions lengthen xs.
            If PT(iPT).X > MinSurfaceX Then
                If PT(iPT).X < MaxSurfaceX Then
                    iw = -1
                    For jw = 1 To j
                        ' A point already equal to a vertex is skipped for this segment; the jump
                        ' only continues the jw loop.
                        If PT(iPT).X = xs(jw) Then
                            GoTo NextWALLpoint
                        End If
                        If PT(iPT).X < xs(jw) And PT(iPT).X > xs(jw - 1) Then
                            Dim xSeg As Double = xs(jw) - xs(jw - 1)
                            Dim xEnd As Double = xs(jw)
                            Dim yEnd As Double = ys(jw)
                            slpSeg = (ys(jw) - ys(jw - 1)) / (xs(jw) - xs(jw - 1))
                            ' Segments starting at the first surface vertex (jw=1) are left
                            ' untouched; the rest are split into thirds. With vertices at 10 and
                            ' 16 (xSeg=6), a point at 11 moves the vertex at 10 onto 11 and a
                            ' point at 13 is inserted. A point at 15 moves the vertex at 16,
                            ' unless that is the last vertex, in which case it is inserted.
                            If jw >= 2 Then
                                If PT(iPT).X < xs(jw - 1) + xSeg / 3 Then
                                    iw = jw - 1
                                    xw = xs(jw - 1)
                                    xs(jw - 1) = PT(iPT).X
                                    ' The moved vertex stays on the original segment line, because
                                    ' its y shift equals the slope times its x shift.
                                    ys(iw) = ys(iw) + slpSeg * (PT(iPT).X - xw)
                                ElseIf PT(iPT).X < xs(jw) - xSeg / 3 Then
                                    Array_InsertPoint(xs, PT(iPT).X, jw)
                                    ' The -101.1 entry only keeps ys aligned with xs until the
                                    ' interpolated value overwrites it on the next line.
                                    Array_InsertPoint(ys, -101.1, jw)
                                    iw = jw
                                    ys(iw) = ys(jw - 1) + slpSeg * (PT(iPT).X - xs(jw - 1))
                                ElseIf jw < j Then
                                    iw = jw
                                    xw = xs(jw)
                                    xs(jw) = PT(iPT).X
                                    ys(iw) = ys(iw) + slpSeg * (PT(iPT).X - xw)
                                ElseIf jw = j And PT(iPT).X < xs(jw) Then
                                    Array_InsertPoint(xs, PT(iPT).X, jw)
                                    Array_InsertPoint(ys, -101.1, jw)
                                    iw = jw
                                    ys(iw) = ys(jw - 1) + slpSeg * (PT(iPT).X - xs(jw - 1))
                                End If

                            End If
                            ' On a circular surface, a moved or inserted vertex inside the
                            ' wedge-limited range is put back onto the arc, overriding the linear
                            ' value.
                            If IsCircularB AndAlso iw >= 0 Then
                                If xs(iw) > MinSurfaceX_L And xs(iw) < MaxSurfaceX_L Then
                                    ys(iw) = Yc - Math.Sqrt(R ^ 2 - (Xc - xs(iw)) ^ 2)
                                End If

                            End If
                        End If
NextWALLpoint:
                    Next jw
                End If
            End If
        Next iPT
EndIt:
        Return PtsNeedInsertB
    End Function

    ''' <summary>
    ''' Runs every boundary-insertion pass for step MyN and reports whether any changed the surface.
    ''' Soil zones and stone columns go first, then either the custom layer lines or the boring's
    ''' layer elevations, chosen by useCustomLineMode. The custom water surface follows, and last
    ''' come the RT_Wal points of each active base wall that uses one.
    ''' </summary>
    Public Function InsertPointsForSoilZonesCustomLinesEtc(ByRef xs() As Double,
                                                    ByRef ys() As Double,
                                                    ByRef narm() As Double,
                                                    ByRef DS As DesignSection,
                                                    ByRef MyN As Integer,
                                                    ByVal useCustomLineMode As Boolean,
                                                    ByRef MyB As Boring) As Boolean ' first we need to know if soil zones, stwall, untiloading wall or surcharges exists

        Dim isChanged As Boolean
        're-organized to make sure these get done in the needed order
        If DS.SoilZones.Count > 0 AndAlso InsertPointsForSoilZones(xs, ys, narm, DS.SoilZones, MyN) Then
            isChanged = True
        End If

        If DS.StoneColumns.Count > 0 AndAlso InsertPointsForStoneColumns(xs, ys, narm, DS.StoneColumns, MyN) Then
            isChanged = True
        End If
        If useCustomLineMode Then
            If InsertPointsForCustomSoilLines(xs, ys, narm, DS.LayerLines, MyN) Then
                isChanged = True
            End If
        Else
            If InsertPointsForBoring(xs, ys, narm, MyB, DS.ProjectInfo) Then
                isChanged = True
            End If
        End If

        If DS.Staging(0).S(MyN).Water.UseCustomSurface Then
            If InsertPointsForSurfaceLineWater(xs, ys, narm, DS.Staging(0).S(MyN).Water.CustomSurface) Then isChanged = True

        End If
        Dim nWalls As Integer = DS.GetNumberOfWalls()
        ' Walls 0 through the returned count are visited, the same inclusive bound used by the
        ' wall routines above.
        For iWall As Integer = 0 To nWalls
            If DS.Staging(iWall).S(MyN).BaseWallIsActive Then
                If DS.Staging(iWall).MyWall.UseRT_Wall Then
                    If InsertPointForRTwal(xs, ys, DS.Staging(iWall).RT_Wal, narm) Then
                        isChanged = True
                    End If
                End If
            End If
        Next iWall
        Return isChanged

    End Function
    ''' <summary>
    ''' Only zones active at step MyN contribute; narm is then resized and zeroed because insertions
    ''' shift vertex indices.
    ''' </summary>
    Public Function InsertPointsForSoilZones(ByRef xs() As Double, ByRef ys() As Double, ByRef narm() As Double, ByRef sl As List(Of SoilZone), ByRef MyN As Integer) As Boolean
        Dim isChanged As Boolean

        For Each s In sl
            If s.GetActiveState(MyN) Then
                If InsertPointsForSoilZone(xs, ys, s) Then isChanged = True
            End If
        Next
        Dim j As Integer = xs.GetUpperBound(0)
        ReDim Preserve narm(j)
        For i = 0 To j
            narm(i) = 0
        Next i

        Return isChanged

    End Function

    Public Function InsertPointsForSoilZone(ByRef xs() As Double, ByRef ys() As Double, ByRef s As SoilZone) As Boolean
        ' A zone needs at least two points, and each consecutive pair forms an edge. A closing
        ' edge from the last point back to the first is added unless the polygon already repeats
        ' its first point, so a triangle of three distinct points gives three edges.
        If s.PT.Count <= 1 Then Return False
        Dim isChanged As Boolean
        Dim j2 As Integer = s.PT.Count - 1
        For i As Integer = 0 To j2 - 1
            If InsertPointsForLine(xs, ys, s.PT(i), s.PT(i + 1)) Then isChanged = True
        Next i
        If s.PT(0).X <> s.PT(j2).X Or s.PT(0).Y <> s.PT(j2).Y Then
            If InsertPointsForLine(xs, ys, s.PT(0), s.PT(j2)) Then isChanged = True
        End If

        Return isChanged

    End Function

    ''' <summary>
    ''' Stone columns are handled through their zone polygon, with the same activity test on MyN as
    ''' soil zones.
    ''' </summary>
    Public Function InsertPointsForStoneColumns(ByRef xs() As Double, ByRef ys() As Double, ByRef narm() As Double, ByRef sl As List(Of StoneColumn), ByRef MyN As Integer) As Boolean
        Dim isChanged As Boolean

        For Each sc In sl
            If sc.MyZone.GetActiveState(MyN) Then
                If InsertPointsForSoilZone(xs, ys, sc.MyZone) Then
                    isChanged = True
                End If
            End If
        Next
        Dim j As Integer = xs.GetUpperBound(0)
        ReDim Preserve narm(j)
        For i = 0 To j
            narm(i) = 0
        Next i

        Return isChanged

    End Function

    ''' <summary>
    ''' Inserts each intersection of segment PT1–PT2 with the surface polyline that falls strictly
    ''' between two existing vertices, and returns True if any was inserted. When iINT is supplied,
    ''' it is cleared and refilled with the insert indices from Path_Segment_Intersect_ArrayList, so
    ''' the caller can locate the new vertices.
    ''' </summary>
    Public Function InsertPointsForLine(ByRef xs() As Double, ByRef ys() As Double, ByRef PT1 As Dpoint, ByRef PT2 As Dpoint, Optional ByRef iINT As List(Of Integer) = Nothing) As Boolean
        ' Quick exits cover a zero-length segment, a segment wholly left of the first vertex or
        ' wholly right of the last, and a single-vertex surface.
        If PT1.X = PT2.X And PT1.Y = PT2.Y Then Return False
        If Math.Max(PT1.X, PT2.X) <= xs(0) Then Return False
        Dim xmin As Double = Math.Min(PT1.X, PT2.X)
        Dim j As Integer = xs.GetUpperBound(0)
        If j = 0 Then Return False
        If xs(j) <= xmin Then Return False

        Dim xint As New List(Of Double), yint As New List(Of Double)
        If iINT Is Nothing Then
            iINT = New List(Of Integer)
        Else
            iINT.Clear()
        End If
        If Path_Segment_Intersect_ArrayList(xs, ys, PT1.X, PT1.Y, PT2.X, PT2.Y, xint, yint, iINT) Then
            Dim ChangedB As Boolean
            ' Walking the intersections backwards means each insertion only shifts vertices at or
            ' after its own index. Comparing at 6 decimals drops intersections that coincide with
            ' an existing vertex, so no duplicate x values are created.
            For ii = iINT.Count - 1 To 0 Step -1

                If Math.Round(xint(ii), 6) > Math.Round(xs(iINT(ii) - 1), 6) And Math.Round(xint(ii), 6) < Math.Round(xs(iINT(ii)), 6) Then
                    'insert the intersection into the arrays

                    Array_InsertPoint(xs, xint(ii), iINT(ii))
                    Array_InsertPoint(ys, yint(ii), iINT(ii))
                    ChangedB = True
                End If
            Next
            Return ChangedB
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Every custom layer line is used, with no activity check. narm is then redimensioned without
    ''' Preserve, which gives a fresh array of zeros.
    ''' </summary>
    Public Function InsertPointsForCustomSoilLines(ByRef xs() As Double, ByRef ys() As Double, ByRef narm() As Double, ByRef sl As List(Of SurfaceLine), ByRef MyN As Integer) As Boolean
        Dim isChanged As Boolean

        For Each s In sl
            If InsertPointsForSurfaceLine(xs, ys, s) Then
                isChanged = True
            End If
        Next
        Dim j As Integer = xs.GetUpperBound(0)
        ReDim narm(j)
        Return isChanged
    End Function

    Public Function InsertPointsForSurfaceLine(ByRef xs() As Double, ByRef ys() As Double, ByRef s As SurfaceLine) As Boolean
        If s Is Nothing Then Return False
        If s.PT Is Nothing Then Return False
        ' At least two points are needed, and they form an open polyline with no closing edge.
        If s.PT.GetUpperBound(0) < 1 Then Return False
        Dim isChanged As Boolean

        For i = 0 To s.PT.GetUpperBound(0) - 1
            If InsertPointsForLine(xs, ys, s.PT(i), s.PT(i + 1)) Then
                isChanged = True
            End If
        Next i
        Return isChanged
    End Function

    ''' <summary>
    ''' Same as InsertPointsForSurfaceLine, plus the narm reset.
    ''' </summary>
    Public Function InsertPointsForSurfaceLineWater(ByRef xs() As Double, ByRef ys() As Double, ByRef nARM() As Double, ByRef s As SurfaceLine) As Boolean
        If s Is Nothing Then Return False
        If s.PT Is Nothing Then Return False
        If s.PT.GetUpperBound(0) < 1 Then Return False
        Dim isChanged As Boolean

        For i = 0 To s.PT.GetUpperBound(0) - 1
            If InsertPointsForLine(xs, ys, s.PT(i), s.PT(i + 1)) Then
                isChanged = True
            End If
        Next i
        Dim j As Integer = xs.GetUpperBound(0)
        ReDim nARM(j)
        Return isChanged
    End Function

    Public Function InsertPointsForBoring(ByRef xs() As Double, ByRef ys() As Double, ByRef nARM() As Double, ByRef MyB As Boring, ByRef MyI As ProjectInformation) As Boolean

        ' Layers 0 and 1 are never used, so at least three layers are needed. Each remaining
        ' layer's elevation becomes a horizontal line reaching 100 project widths past each side,
        ' e.g. Left=0, Right=50 gives a line from -5000 to 5050.
        If MyB.MyLayers.Count <= 2 Then Return False

        Dim PTs As Double = MyI.Right - MyI.Left
        Dim PT1 As Dpoint, PT2 As Dpoint
        PT1.X = MyI.Left - PTs * 100
        PT2.X = MyI.Right + PTs * 100

        Dim iLayer As Integer
        Dim isChanged As Boolean
        For iLayer = 2 To MyB.MyLayers.Count - 1
            PT1.Y = MyB.MyLayers(iLayer).EL : PT2.Y = PT1.Y
            If InsertPointsForLine(xs, ys, PT1, PT2) Then
                isChanged = True
            End If
        Next iLayer
        Return isChanged
    End Function

    ''' <summary>
    ''' Inserts a vertex where a vertical line through each wall point crosses the surface, thins
    ''' out vertices crowding those new ones, and zeroes narm at the new length.
    ''' </summary>
    Public Function InsertPointForRTwal(ByRef xs() As Double, ByRef ys() As Double, ByRef R As RT_Wall, ByRef narm() As Double) As Boolean
        Dim isChanged As Boolean

        Dim nYpoints As Integer = R.x.GetUpperBound(0)
        Dim dThreshold As Double = 0.15
        Dim dMinX_sep As Double = dThreshold

        Dim x1 As Double = Array_FindMin(R.x)
        Dim x2 As Double = Array_FindMax(R.x)
        ' With more than one wall point, the threshold becomes the mean vertex spacing of the
        ' surface and the minimum gap a third of it. A surface from 0 to 100 with 20 segments
        ' gives 5 and about 1.67; otherwise 0.15 is used for both.
        If nYpoints > 0 Then
            dThreshold = (xs(xs.GetUpperBound(0)) - xs(0)) / xs.GetUpperBound(0)
            dMinX_sep = dThreshold / 3

        End If
        For iY As Integer = 0 To nYpoints
            ' The line runs 10000 above and below the wall point so that it spans the surface at
            ' that x.
            Dim P1 As Dpoint : P1.X = R.x(iY) : P1.Y = R.y(iY) + 10000
            Dim P2 As Dpoint : P2.X = R.x(iY) : P2.Y = R.y(iY) - 10000
            Dim ii As New List(Of Integer)
            If InsertPointsForLine(xs, ys, P1, P2, ii) Then
                If ii.Count > 0 Then
                    ' ii(0) is where the first crossing was inserted. A left neighbour closer than
                    ' dMinX_sep is removed; otherwise the right neighbour is checked. The j>1 test
                    ' keeps the first vertex and the upper-bound test keeps the last one.
                    Dim j As Integer = ii(0)
                    If j > 1 Then
                        If xs(j) - xs(j - 1) < dMinX_sep Then
                            Array_RemoveItem(xs, j - 1)
                            Array_RemoveItem(ys, j - 1)
                        ElseIf j < xs.GetUpperBound(0) - 1 Then
                            If xs(j + 1) - xs(j) < dMinX_sep Then
                                Array_RemoveItem(xs, j + 1)
                                Array_RemoveItem(ys, j + 1)
                            End If
                        End If
                    End If
                End If
                ' isChanged follows InsertPointsForLine's result even when the thinning removes
                ' nothing.
                isChanged = True
            End If
        Next iY
        nYpoints = xs.GetUpperBound(0)
        ' A second pass within the wall's x span x1..x2 removes any vertex closer than a fifth of
        ' the spacing to its left neighbour, so a spacing of 5 gives a limit of 1. It runs
        ' backwards so removals don't disturb unvisited indices, and it keeps the first and last
        ' vertices.
        dMinX_sep = dThreshold / 5
        For j = nYpoints - 1 To 1 Step -1
            If xs(j) <= x2 And xs(j - 1) >= x1 Then
                If xs(j) - xs(j - 1) < dMinX_sep Then
                    Array_RemoveItem(xs, j)
                    Array_RemoveItem(ys, j)

                End If
            End If
        Next j

        nYpoints = xs.GetUpperBound(0)
        ReDim Preserve narm(nYpoints)
        For j = 0 To nYpoints
            narm(j) = 0
        Next j
        Return isChanged
    End Function

    ''' <summary>
    ''' Draws the slip surface in red only when the graph's y axis is reversed. The drawing is a
    ''' vertical line at the first vertex between its elevation and ytL(0), the polyline through all
    ''' vertices, and a vertical line at the last vertex between ytR there and its elevation.
    ''' </summary>
    Public Sub Draw_SlipSurface(ByRef g As Graphics, ByRef s As SlopeSurface, ByRef MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double)

        Dim i As Integer
        Dim MyP As New Pen(Color.Red)
        MyP.Width = 2
        Dim nXpoints As Integer = s.xs.GetUpperBound(0)
        Dim MyF As New Font("Arial", 8, FontStyle.Regular)
        Dim MyB As New SolidBrush(Color.Black)
        Dim MyS As New SolidBrush(Color.Black)
        Dim XS2 As Double = MyG.ScaleX
        Dim YS2 As Double = MyG.ScaleY
        Dim iLast As Integer
        Dim V As Integer
        Dim H As Integer
        ' World to pixel: H = Xo + (x - Xmin)·ScaleX and V = Yo + (Ymax - y)·ScaleY, so higher
        ' elevations draw nearer the top. For example, Ymax=50, y=40, ScaleY=4, Yo=10 gives V=50.
        ' The values are held in Integer, so they are rounded.
        If MyG.ReverseY Then
            V = Yo + (MyG.Ymax - s.ytL(0)) * YS2
            H = Xo + (s.xs(0) - MyG.Xmin) * XS2
            iLast = Yo + (MyG.Ymax - s.ys(0)) * YS2
            'no check against the graph boundaries, so surface points may extend beyond the ends
            i = Xo + (s.xs(0) - MyG.Xmin) * XS2
            g.DrawLine(MyP, i, iLast, H, V)
            ' i and iLast carry the previous vertex's pixel position, so each pass draws one
            ' segment from it to the current vertex.
            For jX = 1 To nXpoints
                V = Yo + (MyG.Ymax - s.ys(jX)) * YS2 'left point
                H = Xo + (s.xs(jX) - MyG.Xmin) * XS2
                g.DrawLine(MyP, i, iLast, H, V)
                i = H
                iLast = V

            Next jX

            iLast = Yo + (MyG.Ymax - s.ytR(s.xs.GetUpperBound(0))) * YS2
            g.DrawLine(MyP, i, iLast, i, V)
        End If
        MyP.Dispose()
        MyF.Dispose()
        MyB.Dispose()
        MyS.Dispose()


    End Sub


End Module
