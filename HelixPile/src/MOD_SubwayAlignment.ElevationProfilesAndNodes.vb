' Maps a distance along the plan path to 3D nodes or point indices, builds or rewrites vertical
' elevation profiles in VerticalProfiles, and totals alignment lengths and station floor areas.
' GetNodeAtStationX pairs each node from GenereratePathPointList with a cumulative plan distance
' from GenerateXpos, then interpolates between the two nodes around the requested station. The
' profile setters call FindMatchingVerticalProfile first and pick a branch from how many segments
' contain each end station. The HDD builder runs SetStationXatPoints before reading StationX, then
' fits two radius curves between the end slopes and a flat centre elevation. AlignmentNode holds
' one vertex with its shape flag, station and ground elevation, converts its units, and writes and
' reads itself and lists of itself as XML.
Imports DevExpress.Utils.Frames
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_GEN_REINF
Imports HelixPile.MOD_PLAN_SECTION_CALC
Imports OpenTK
Imports System.Xml.Serialization
Partial Module MOD_SubwayAlignment
    Partial Public Class SubwayAlignment

        ''' <summary>
        ''' Returns Nothing below station 0 or beyond the last point's StationX. An exact match,
        ''' rounded to 4 decimals, returns that path node's Clone. Otherwise the loop finds the
        ''' bracketing pair and interpolates: with LX = {0, 10, 25} and MyX = 14, i = 2 and STAX =
        ''' 4, so the node lies 4 units from L(1) toward L(2). If Find_NodeBetweenNodes3D reports
        ''' False, the loop moves on and the call may end with Nothing.
        ''' </summary>
        Public Function GetNodeAtStationX(ByRef MyX As Double) As MOD_RC_Slab.Node3D
            If MyX < 0 Then Return Nothing
            If MyX > Points(Points.Count - 1).StationX Then Return Nothing
            Dim L As List(Of MOD_RC_Slab.Node3D) = GenereratePathPointList()
            Dim LX As List(Of Double) = GenerateXpos(L)
            For i As Integer = 0 To LX.Count - 1
                ' The exact-match pass must come first, because the interval loop below uses
                ' strict comparisons and never accepts a station equal to a node's distance.
                If Math.Round(LX(i), 4) = Math.Round(MyX, 4) Then Return L(i).Clone()
            Next
            For i As Integer = 1 To LX.Count - 1
                If MyX < LX(i) And MyX > LX(i - 1) Then
                    Dim STAX As Double = MyX - LX(i - 1)
                    Dim P As New MOD_RC_Slab.Node3D
                    Dim P1 As MOD_RC_Slab.Node3D = L(i - 1).Clone
                    Dim P2 As MOD_RC_Slab.Node3D = L(i).Clone
                    If Find_NodeBetweenNodes3D(P1, P2, STAX, P, False) = True Then Return P
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the index of the first point that NodesMatchPlan accepts against MyNode, or -1
        ''' when Points is empty or nothing matches.
        ''' </summary>
        Public Function GetMatchingExactNodePointIndex(ByRef MyNode As MOD_RC_Slab.Node3D) As Integer
            If Points.Count = 0 Then Return -1
            For i As Integer = 0 To Points.Count - 1
                If NodesMatchPlan(MyNode, Points(i).Point, False) = True Then Return i
            Next
            Return -1
        End Function
        Public Function GetMatchingExactNodeIndexAtStationpos(ByRef MyX As Double) As Integer
            If Points.Count = 0 Then Return -1
            For i As Integer = 0 To Points.Count - 1
                ' Uses 5 decimals, while GetNodeAtStationX uses 4, so a station can match here and
                ' not there, or the other way round.
                If Math.Round(Points(i).StationX, 5) = Math.Round(MyX, 5) Then Return i
            Next
            Return -1
        End Function
        ''' <summary>
        ''' MySlopeP is a ratio and SLOPE_PERCENT stores it times 100. For example, Xpos1 = 100,
        ''' Xpos2 = 150, EL1 = 20 and MySlopeP = 0.02 give PT2.Z = 21 and SLOPE_PERCENT = 2. When
        ''' neither end lies in any segment, a new one-segment collection is appended. When each end
        ''' lies in exactly one segment and it is the same segment, that segment is rewritten. When
        ''' they lie in different segments, a new collection is appended. Any other match count
        ''' leaves VerticalProfiles unchanged.
        ''' </summary>
        Public Sub SetOrAdjustElevationProfile(ByRef Xpos1 As Double, ByRef Xpos2 As Double, ByRef EL1 As Double, ByRef MySlopeP As Double)
            Dim LP1 As New List(Of MOD_PairItemSelection.PairItemSelection)
            Dim LP2 As New List(Of MOD_PairItemSelection.PairItemSelection)
            LP1 = FindMatchingVerticalProfile(Xpos1)
            LP2 = FindMatchingVerticalProfile(Xpos2)
            If LP1.Count = 0 And LP2.Count = 0 Then
                Dim VA As New MOD_VerticalProfile.VerticalAlignmentCollection
                Dim L1 As New MOD_VerticalProfile.VerticalAlignmentLine
                L1.TYPE_Z = 0
                ' END_PT_DEFINITION 1 is the mode set when an end is given by elevation and slope.
                ' The node-based setter below uses 0.
                L1.END_PT_DEFINITION = 1
                L1.PT1.STATION = Xpos1
                L1.PT1.POS.Z = EL1
                L1.PT2.STATION = Xpos2
                L1.PT2.POS.Z = EL1 + (Xpos2 - Xpos1) * MySlopeP
                L1.SLOPE_PERCENT = MySlopeP * 100
                VA.Segment.Add(L1)
                VerticalProfiles.Add(VA)
            ElseIf LP1.Count = 1 And LP2.Count = 1 Then
                If LP1(0).Index1 = LP2(0).Index1 And LP1(0).Index2 = LP2(0).Index2 Then
                    Dim L1 As MOD_VerticalProfile.VerticalAlignmentLine = VerticalProfiles(LP1(0).Index1).Segment(LP1(0).Index2)
                    L1.TYPE_Z = 0
                    L1.END_PT_DEFINITION = 1
                    L1.PT1.STATION = Xpos1
                    L1.PT1.POS.Z = EL1
                    L1.PT2.STATION = Xpos2
                    L1.PT2.POS.Z = EL1 + (Xpos2 - Xpos1) * MySlopeP
                    L1.SLOPE_PERCENT = MySlopeP * 100
                Else
                    Dim VA As New MOD_VerticalProfile.VerticalAlignmentCollection
                    Dim L1 As New MOD_VerticalProfile.VerticalAlignmentLine
                    L1.TYPE_Z = 0
                    L1.END_PT_DEFINITION = 1
                    L1.PT1.STATION = Xpos1
                    L1.PT1.POS.Z = EL1
                    L1.PT2.STATION = Xpos2
                    L1.PT2.POS.Z = EL1 + (Xpos2 - Xpos1) * MySlopeP
                    L1.SLOPE_PERCENT = MySlopeP * 100
                    VA.Segment.Add(L1)
                    VerticalProfiles.Add(VA)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Builds one line segment for each consecutive pair of PT, with stations taken from Xpos.
        ''' Xpos therefore needs at least PT.Count entries, and an empty Xpos fails at Xpos(N). Only
        ''' the first and last stations are looked up. The branches follow the same match counts as
        ''' SetOrAdjustElevationProfile.
        ''' </summary>
        Public Sub SetOrAdjustElevationProfileMoveDZ(ByRef Xpos As List(Of Double), ByRef PT As List(Of MOD_RC_Slab.Node3D), ByRef DZ As Double)
            Dim LP1 As New List(Of MOD_PairItemSelection.PairItemSelection)
            Dim LP2 As New List(Of MOD_PairItemSelection.PairItemSelection)
            Dim N As Integer = Xpos.Count - 1
            LP1 = FindMatchingVerticalProfile(Xpos(0))
            LP2 = FindMatchingVerticalProfile(Xpos(N))
            If LP1.Count = 0 And LP2.Count = 0 Then
                Dim VA As New MOD_VerticalProfile.VerticalAlignmentCollection
                For i As Integer = 0 To PT.Count - 2
                    Dim L1 As New MOD_VerticalProfile.VerticalAlignmentLine
                    L1.TYPE_Z = 0
                    ' END_PT_DEFINITION 0 stores full node positions on both ends instead of an
                    ' elevation and slope.
                    L1.END_PT_DEFINITION = 0
                    L1.PT1.STATION = Xpos(i)
                    L1.PT1.POS = PT(i).Clone
                    L1.PT2.STATION = Xpos(i + 1)
                    L1.PT2.POS = PT(i + 1).Clone
                    VA.Segment.Add(L1)
                Next
                VerticalProfiles.Add(VA)
            ElseIf LP1.Count = 1 And LP2.Count = 1 Then
                If LP1(0).Index1 = LP2(0).Index1 And LP1(0).Index2 = LP2(0).Index2 Then
                    Dim VA As MOD_VerticalProfile.VerticalAlignmentCollection = VerticalProfiles(LP1(0).Index1)
                    ' Clears every segment of the matched collection, including segments outside
                    ' the Xpos range, before refilling it from PT.
                    VA.Segment.Clear()
                    For i As Integer = 0 To PT.Count - 2
                        Dim L1 As New MOD_VerticalProfile.VerticalAlignmentLine
                        L1.TYPE_Z = 0
                        L1.END_PT_DEFINITION = 0
                        L1.PT1.STATION = Xpos(i)
                        L1.PT1.POS = PT(i).Clone
                        L1.PT2.STATION = Xpos(i + 1)
                        L1.PT2.POS = PT(i + 1).Clone
                        VA.Segment.Add(L1)
                    Next
                Else
                    Dim VA As New MOD_VerticalProfile.VerticalAlignmentCollection
                    For i As Integer = 0 To PT.Count - 2
                        Dim L1 As New MOD_VerticalProfile.VerticalAlignmentLine
                        L1.TYPE_Z = 0
                        L1.END_PT_DEFINITION = 0
                        L1.PT1.STATION = Xpos(i)
                        L1.PT1.POS = PT(i).Clone
                        L1.PT2.STATION = Xpos(i + 1)
                        L1.PT2.POS = PT(i + 1).Clone
                        VA.Segment.Add(L1)
                    Next
                    VerticalProfiles.Add(VA)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Collects a (collection index, segment index) pair for every segment whose closed range
        ''' PT1.STATION..PT2.STATION contains xPos1. At a shared boundary, such as x = 50 with
        ''' segments 0–50 and 50–80, it returns two pairs. The callers' Count = 1 tests then fail,
        ''' and nothing is changed. A segment with PT1.STATION greater than PT2.STATION never
        ''' matches.
        ''' </summary>
        Public Function FindMatchingVerticalProfile(ByRef xPos1 As Double) As List(Of MOD_PairItemSelection.PairItemSelection)
            Dim RE As New List(Of MOD_PairItemSelection.PairItemSelection)
            If VerticalProfiles.Count = 0 Then Return RE
            Dim i As Integer = -1
            Dim j As Integer = -1
            For Each V As MOD_VerticalProfile.VerticalAlignmentCollection In VerticalProfiles
                i = i + 1
                j = -1
                For Each SEG As MOD_VerticalProfile.VerticalAlignmentLine In V.Segment
                    j = j + 1
                    If xPos1 >= SEG.PT1.STATION And xPos1 <= SEG.PT2.STATION Then
                        RE.Add(New MOD_PairItemSelection.PairItemSelection With {.Index1 = i, .Index2 = j})
                    End If
                Next
            Next
            Return RE
        End Function
        ''' <summary>
        ''' Builds cumulative plan distances. The first entry is 0, each interior entry adds
        ''' Node_DistancePlan from the previous node, and the last entry is the last point's
        ''' StationX rather than a computed sum. For plan spacings 3, 4 and 5 with a final StationX
        ''' of 12, the result is {0, 3, 7, 12}.
        ''' </summary>
        Public Function GenerateXpos(ByRef v As List(Of MOD_RC_Slab.Node3D)) As List(Of Double)
            Dim RE As New List(Of Double)
            RE.Add(0)
            For i As Integer = 1 To v.Count - 2
                RE.Add(RE(i - 1) + Node_DistancePlan(v(i - 1), v(i)))
            Next
            RE.Add(Points(Points.Count - 1).StationX)
            Return RE
        End Function
        ''' <summary>
        ''' Copies each selected option group from template o to every station. The three flags are
        ''' independent, so any mix of groups can be applied in one call.
        ''' </summary>
        Public Sub MatchBasicOptToAllStations(ByRef o As StationTemplate, ByVal OptMatchSuppH As Boolean, ByVal OptMatchRockEmbed As Boolean, ByVal OptMatchExcMode As Boolean)
            If OptMatchExcMode = True Then
                For Each S As StationTemplate In Stations
                    S.ExcavateToCloseRock = o.ExcavateToCloseRock
                Next
            End If

            If OptMatchSuppH = True Then
                For Each S As StationTemplate In Stations
                    S.SupportUserH = o.SupportUserH
                    S.SupportElMode = o.SupportElMode
                Next
            End If
            If OptMatchRockEmbed = True Then
                For Each S As StationTemplate In Stations
                    S.WallEmbedUserRock = o.WallEmbedUserRock
                    S.WALL_EMBED_TYPE = o.WALL_EMBED_TYPE
                Next
            End If
        End Sub
        ''' <summary>
        ''' Sums plan distances between consecutive nodes from GenerateNodes. It returns 0 for
        ''' Nothing or for fewer than two nodes.
        ''' </summary>
        Public Function GetLength() As Double
            Dim AN As List(Of MOD_RC_Slab.Node3D) = GenerateNodes()
            If AN Is Nothing Then Return 0
            If AN.Count <= 1 Then Return 0
            Dim RE As Double
            For i As Integer = 1 To AN.Count - 1
                RE = RE + Node_DistancePlan(AN(i - 1), AN(i))
            Next
            Return RE
        End Function
        Public Function GetTotalTunnelLength() As Double
            Dim LT As Double = GetLength()
            Dim RE As Double
            For Each M As SubwayConstructionSection In ConstructionSections
                Dim L As Double
                ' STATION_DEF 0 counts the whole alignment length, otherwise the section's station
                ' span is used, and TYPE 1 doubles it. With LT = 1000, a section using the whole
                ' length adds 1000 and a TYPE 1 span of 200–500 adds 600, for a total of 1600.
                If M.STATION_DEF = 0 Then L = LT Else L = M.STATION2 - M.STATION1
                If M.TYPE = 1 Then L = L * 2
                RE = RE + L
            Next
            ' With no sections, or only zero-length ones, the total falls back to the plain
            ' alignment length.
            If RE = 0 Then RE = LT
            Return RE
        End Function
        Public Function GetTotalStationAreaForAllFloors(ByRef MyI As ProjectInformation) As Double
            Dim FH As Integer = 8
            Dim STEP2 As Double = 23
            ' FH is the floor height and STEP2 is the depth used when a station has no positive
            ' depth. Both are switched together by unit system.
            If MyI.UnitSystem = 1 Then FH = 25 : STEP2 = 65
            Dim RE As Double
            For Each S As StationTemplate In Stations
                Dim TA As Double = S.ReturnArea
                Dim SD As Double = S.Depth
                If SD <= 0 Then SD = STEP2
                ' CInt rounds to the nearest integer with ties going to even. Depth 20 with FH 8
                ' gives 2.5, which becomes 2 floors, and a missing depth gives 23 / 8 = 2.875,
                ' which becomes 3. Depths under half of FH give 0 floors and add no area.
                Dim NF As Integer = CInt(SD / FH)
                TA = TA * NF
                RE = RE + TA
            Next
            Return RE
        End Function
        ''' <summary>
        ''' Replaces all points with the polyline vertices. Any nonzero bulge marks the node as a
        ''' curve, but the bulge value itself is not kept. Stations are then recomputed from the new
        ''' points.
        ''' </summary>
        Public Sub GenerateFromSpolyline(ByRef s As CalnotoCad.sPolylineType)
            Points.Clear()
            For Each V As CalnotoCad.sPolylineVertexType In s.vertex
                Dim N As New AlignmentNode
                N.Point.X = V.x
                N.Point.Y = V.y
                N.Point.Z = V.z
                If V.bulge <> 0 Then
                    N.Shape = AlignmentNode.SHAPE_CURVE
                Else
                    N.Shape = AlignmentNode.SHAPE_LINE
                End If
                Points.Add(N)
            Next
            SetStationXatPoints()
        End Sub
        ''' <summary>
        ''' Replaces the points with x and z pairs, and every Y comes from the first stage's wall. z
        ''' needs at least as many entries as x. StationX is not recomputed here, and a Nothing x
        ''' leaves Points empty.
        ''' </summary>
        Public Sub SetFromLine2D(ByVal x As Double(), ByVal z As Double(), ByRef DS As DesignSection)
            Points.Clear()
            If x Is Nothing Then Exit Sub
            For i = 0 To x.GetUpperBound(0)
                Dim N As New AlignmentNode
                N.Point.X = x(i)
                N.Point.Z = z(i)
                N.Point.Y = DS.Staging(0).MyWall.Y
                Points.Add(N)
            Next
        End Sub
        ''' <summary>
        ''' Builds an HDD profile from station 0, at Points(0)'s elevation, to the last point. It
        ''' runs down a straight at the exit angle, curves with Rexit onto the ELcenter level, and
        ''' runs flat where there is room. It then curves with Rentry and rises along a straight at
        ''' the entry angle to the last point's elevation. Angles are in degrees, and the returned
        ''' Object is a List(Of VerticalAlignmentLine) that is not added to VerticalProfiles.
        ''' </summary>
        Public Function SetVerticalAlignmentSectionsTypicalHDD(ByRef Lentry As Double, _
                                                               ByRef EntryAngle As Double, _
                                                               ByRef Lexit As Double, _
                                                               ByRef ExitAngle As Double, _
                                                               ByRef Rentry As Double, _
                                                               ByRef Rexit As Double, _
                                                               ByRef ELcenter As Double) As Object

            'Lentry=Length of straight segment at Entry
            'EntryAngle = Are in degrees and always (+)angle
            'Lexit=Length of straight segment at Exit
            'ExitAngle = Are in degrees and always (+)angle
            'Rentry & Rexit = Radou of curves entry/exit
            'ELcenter = Elevation of the center line of HDD
            Dim L1 As New MOD_VerticalProfile.VerticalAlignmentLine With {.TYPE_GENERAL = MOD_VerticalProfile.VerticalAlignmentLine.GENERAL_PROFILE_LINE}    'Flat segment at exit
            Dim LC1 As New MOD_VerticalProfile.VerticalAlignmentLine With {.TYPE_GENERAL = MOD_VerticalProfile.VerticalAlignmentLine.GENERAL_PROFILE_CURVE} 'curve at exit
            Dim LSC As New MOD_VerticalProfile.VerticalAlignmentLine With {.TYPE_GENERAL = MOD_VerticalProfile.VerticalAlignmentLine.GENERAL_PROFILE_LINE} 'Flat segment at center
            Dim LC2 As New MOD_VerticalProfile.VerticalAlignmentLine With {.TYPE_GENERAL = MOD_VerticalProfile.VerticalAlignmentLine.GENERAL_PROFILE_CURVE} 'curve at entry
            Dim LS2 As New MOD_VerticalProfile.VerticalAlignmentLine With {.TYPE_GENERAL = MOD_VerticalProfile.VerticalAlignmentLine.GENERAL_PROFILE_LINE} 'Straight line at entry

            Dim IntPT As Integer = Points.Count - 1
            ' Refreshes every StationX so that ExitX, the end station, matches the current points.
            ' Points must not be empty.
            SetStationXatPoints()
            Dim ExitX As Double = Points(IntPT).StationX
            L1.PT1.STATION = 0
            L1.PT1.POS.Z = Points(0).Point.Z
            ' The negative sign makes the exit side descend from Points(0). A 10° exit gives
            ' -tan(10°)·100 ≈ -17.63 %.
            L1.SLOPE_PERCENT = -Math.Tan(RAD(ExitAngle)) * 100
            L1.PT2.STATION = Lexit * Math.Abs(Math.Cos(RAD(ExitAngle)))
            L1.PT2.POS.Z = L1.PT1.POS.Z - Lexit * Math.Abs(Math.Sin(RAD(ExitAngle)))

            LC1.PT1.STATION = L1.PT2.STATION
            LC1.PT1.POS.Z = L1.PT2.POS.Z
            LC1.SLOPE_PERCENT = L1.SLOPE_PERCENT
            LC1.PT1.SLOPE_PERCENT = LC1.SLOPE_PERCENT
            LC1.PT2.POS.Z = ELcenter
            LC1.PT2.STATION = LC1.PT1.STATION + Math.Abs(Rexit * Math.Cos(RAD(ExitAngle)))
            LC1.PT2.SLOPE_PERCENT = 0
            LC1.Radius = Rexit

            LS2.PT2.STATION = ExitX
            LS2.PT2.POS.Z = Points(IntPT).Point.Z
            LS2.SLOPE_PERCENT = Math.Tan(RAD(EntryAngle)) * 100
            LS2.PT1.STATION = ExitX - Lentry * Math.Abs(Math.Cos(RAD(EntryAngle)))
            LS2.PT1.POS.Z = LS2.PT2.POS.Z - Lentry * Math.Abs(Math.Sin(RAD(EntryAngle)))

            LC2.PT2.STATION = LS2.PT1.STATION
            LC2.PT2.POS.Z = LS2.PT1.POS.Z
            LC2.SLOPE_PERCENT = 0
            LC2.PT1.STATION = LC2.PT2.STATION - Math.Abs(Rentry * Math.Cos(RAD(EntryAngle)))
            LC2.PT1.POS.Z = ELcenter
            LC2.Radius = Rentry

            LSC.PT1.STATION = LC1.PT2.STATION
            LSC.PT1.POS.Z = ELcenter
            LSC.PT2.STATION = LC2.PT1.STATION
            LSC.PT2.POS.Z = ELcenter

            'First check exit slope
            Dim Xp As Double = L1.PT1.STATION + (L1.PT1.POS.Z - ELcenter) / Math.Tan(RAD(ExitAngle))
            ' Xp is where the exit straight, extended, reaches ELcenter. A start Z of 50, an
            ' ELcenter of 30 and 10° give 20 / tan 10° ≈ 113.4. The third point, at Xp·10 on the
            ' ELcenter level, lies along the flat leg, and C receives the Rexit circle's centre.
            Dim P1lo As New PointF With {.X = 0, .Y = L1.PT1.POS.Z}
            Dim P2lo As New PointF With {.X = Xp, .Y = ELcenter}
            Dim C As PointF
            FindCircleCenterWithRadiusDK(P1lo, P2lo, New PointF With {.X = Xp * 10, .Y = ELcenter}, Rexit, C)
            ' Treating C as the curve centre, the tangent point on a line inclined by θ lies
            ' R·sinθ before the centre along the station. The flat tangent point lies at C.X,
            ' which becomes LC1.PT2.STATION.
            Dim XSC As Double = C.X - Math.Sin(RAD(ExitAngle)) * Rexit
            L1.PT1.STATION = 0
            ' Recomputes the straight's end elevation along the exit slope at XSC, so that L1 ends
            ' exactly where LC1 starts.
            L1.PT2.POS.Z = L1.PT1.POS.Z - XSC * Math.Abs(Math.Tan(RAD(ExitAngle)))
            L1.PT2.STATION = XSC
            L1.PT1.SLOPE_PERCENT = L1.SLOPE_PERCENT
            L1.PT2.SLOPE_PERCENT = L1.SLOPE_PERCENT

            LC1.SLOPE_PERCENT = L1.SLOPE_PERCENT
            LC1.PT1.STATION = XSC
            LC1.PT1.SLOPE_PERCENT = L1.SLOPE_PERCENT
            LC1.PT1.POS.Z = L1.PT2.POS.Z
            LC1.PT2.POS.Z = ELcenter
            LC1.PT2.STATION = C.X
            LC1.Radius = Rexit

            'Now the entry
            Xp = ExitX - (LS2.PT2.POS.Z - ELcenter) / Math.Tan(RAD(EntryAngle))
            Dim P1loE As New PointF With {.X = 0, .Y = ELcenter}
            Dim P2loE As New PointF With {.X = Xp, .Y = ELcenter}
            Dim CE As PointF
            FindCircleCenterWithRadiusDK(P1loE, P2loE, New PointF With {.X = ExitX, .Y = Points(IntPT).Point.Z}, Rentry, CE)
            ' If the entry centre falls before the exit curve's start, LC2 starts at LC1's start
            ' station instead of at CE.X. Both branches set the end the same way: R·sinθ past the
            ' centre and R·cosθ below it, where the slope becomes the entry slope.
            If CE.X < LC1.PT1.STATION Then
                LC2.PT1.STATION = LC1.PT1.STATION
                LC2.PT1.POS.Z = ELcenter
                LC2.Radius = Rentry
                LC2.SLOPE_PERCENT = 0
                LC2.PT2.STATION = CE.X + Rentry * Math.Sin(RAD(EntryAngle))
                LC2.PT2.POS.Z = CE.Y - Rentry * Math.Cos(RAD(EntryAngle))
                LC2.PT1.SLOPE_PERCENT = 0
                LC2.PT2.SLOPE_PERCENT = LS2.SLOPE_PERCENT

            Else
                LC2.PT1.STATION = CE.X
                LC2.PT1.POS.Z = ELcenter
                LC2.Radius = Rentry
                LC2.SLOPE_PERCENT = 0
                LC2.PT2.STATION = CE.X + Rentry * Math.Sin(RAD(EntryAngle))
                LC2.PT2.POS.Z = CE.Y - Rentry * Math.Cos(RAD(EntryAngle))
                LC2.PT1.SLOPE_PERCENT = 0
                LC2.PT2.SLOPE_PERCENT = LS2.SLOPE_PERCENT

            End If
            ' Snaps the entry straight to the curve end so that the two segments join.
            LS2.PT1.STATION = LC2.PT2.STATION
            LS2.PT1.POS.Z = LC2.PT2.POS.Z

            ' Rebuilds the flat centre segment from the refined curve ends.
            LSC.PT1.STATION = LC1.PT2.STATION
            LSC.PT1.POS.Z = ELcenter
            LSC.PT2.STATION = LC2.PT1.STATION
            LSC.PT2.POS.Z = ELcenter


            Dim REV As New List(Of MOD_VerticalProfile.VerticalAlignmentLine)

            REV.Add(L1)
            REV.Add(LC1)
            ' The flat segment is added only when the curves leave a gap between them, so the list
            ' holds either 4 or 5 segments.
            If LSC.PT2.STATION > LSC.PT1.STATION Then REV.Add(LSC)
            REV.Add(LC2)
            REV.Add(LS2)
            Return REV
        End Function
        ''' <summary>
        ''' Returns the lowest point Z, or 0 when there are no points.
        ''' </summary>
        Public Function ReturnMinPointElevation() As Double
            If Points.Count > 0 Then
                Dim RE As Double = Points(0).Point.Z
                For i As Integer = 0 To Points.Count - 1
                    RE = Math.Min(RE, Points(i).Point.Z)
                Next
                Return RE
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' Checks stages 0 to Nst inclusive and returns the first one StageManager reports active,
        ''' or -1 if none is.
        ''' </summary>
        Public Function ReturnFirstActiveStage(ByRef Nst As Integer) As Integer
            For i = 0 To Nst
                If StageManager.IsActive(i) Then Return i
            Next
            Return -1 'in case that nothing is active
        End Function
    End Class

    Partial Public Class AlignmentNode
        ''' <summary>
        ''' The initializer ensures that the parameterless constructor, used by ReadXMLlist, leaves
        ''' a Point that ReadXML and ModifyUnits can work on.
        ''' </summary>
        Public Point As New MOD_RC_Slab.Node3D
        Public GroundEL As Double

        ''' <summary>
        ''' Holds SHAPE_LINE or SHAPE_CURVE. GenerateFromSpolyline sets it from the vertex bulge.
        ''' </summary>
        Public Shape As Integer
        Public Const SHAPE_LINE As Integer = 0
        Public Const SHAPE_CURVE As Integer = 1
        ''' <summary>
        ''' Read by the station lookups and the HDD builder as this node's distance along the
        ''' alignment.
        ''' </summary>
        Public StationX As Double
        Public Sub New()
        End Sub
        Public Sub New(ByVal MyNode As MOD_RC_Slab.Node3D)
            Point = MyNode.Clone
        End Sub
        Public Sub New(ByVal MyNode As MOD_RC_Slab.Node3D, ByRef MyShape As Integer)
            Point = MyNode.Clone
            Shape = MyShape
        End Sub
        ''' <summary>
        ''' Skips a Nothing list and any Nothing entries, converting the rest in place.
        ''' </summary>
        Public Shared Sub ModifyUnitList(ByRef L As List(Of AlignmentNode), ByRef u As UnitConversion, ByRef DoRound As Boolean)
            If L Is Nothing = False Then
                For Each not1 As AlignmentNode In L
                    If not1 Is Nothing = False Then not1.ModifyUnits(u, DoRound)
                Next
            End If
        End Sub
        Public Sub ModifyUnits(ByRef u As UnitConversion, ByRef DoRound As Boolean)
            '--------------------------------------------------------------------------
            '   Use and modify from units u. Round if DoRound = True
            '--------------------------------------------------------------------------
            Point.ModifyUnits(u, DoRound)
            ' Ground elevation and station are both lengths, so both scale by u.L. They are
            ' rounded to u.rL digits only when DoRound is True.
            GroundEL *= u.L
            StationX *= u.L

            If DoRound = True Then
                GroundEL = Math.Round(GroundEL, u.rL)
                StationX = Math.Round(StationX, u.rL)
            End If

        End Sub
        ''' <summary>
        ''' IDs count only non-Nothing entries, so they stay consecutive from 0 even when the list
        ''' has gaps.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter,
                                       ByRef L As List(Of AlignmentNode),
                                       Optional ByRef GENNAME As String = "AlignmentNodeList")

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim ni As Integer = -1
            For Each P As AlignmentNode In L
                If P Is Nothing = False Then
                    ni = ni + 1
                    P.WriteToXML(w, ni, "AlignmentNode")
                End If
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Always replaces L with a new list and takes only child elements named AlignmentNode, in
        ''' document order. The ID attribute is not read back.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of AlignmentNode))
            L = New List(Of AlignmentNode)
            For Each xmlnod As Xml.XmlNode In wn
                Select Case xmlnod.LocalName
                    Case "AlignmentNode"
                        Dim P As New AlignmentNode
                        P.ReadXML(xmlnod.ChildNodes)
                        L.Add(P)
                End Select
            Next
        End Sub
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "AlignmentNode")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' Numbers are written through VB's implicit conversion to String and read back with
            ' CInt and CDbl in ReadXML, so element names must stay the same in both methods.
            w.WriteElementString("Shape", Shape)
            w.WriteElementString("StationX", StationX)
            w.WriteElementString("GroundEL", GroundEL)
            WriteNode3DToXML(w, Point, "Point", "PT")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Unknown elements are ignored, and a missing element leaves that field at its current
        ''' value.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each xmlnod As Xml.XmlNode In wn
                Select Case xmlnod.LocalName
                    Case "Shape"
                        Shape = CInt(xmlnod.InnerText)
                    Case "StationX"
                        StationX = CDbl(xmlnod.InnerText)
                    Case "GroundEL"
                        GroundEL = CDbl(xmlnod.InnerText)
                    Case "Point"
                        ReadNode3DFromXML(xmlnod, Point)
                End Select
            Next
        End Sub
    End Class

End Module
