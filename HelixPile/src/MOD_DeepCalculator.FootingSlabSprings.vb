' Builds the side-wall inputs for a footing slab model and then maps the slab results back onto
' the walls. Wave and flood pressures on each wall become per-stage line loads and moments. Wave
' uplift becomes line loads between wall points that face each other along the flow direction.
' Each wall result point also gets a soil spring curve and an at-rest point load. After the
' analysis, the mobilized-stress pass reads SideIndex, WresIndex, FKact, FKo and FKpass from the
' springs in F.RunTimeSidewallSprings, which are the fields the spring builder fills in, and sets
' each wall result's pressure state from the spring reaction.
Imports System.Math
Imports DevExpress.Utils.Drawing.Helpers
Imports DevExpress.XtraPrinting.Native.ExportOptionsPropertiesNames

Partial Module MOD_DeepCalculator

    Partial Public Class DeepCalculatorSimple




        'footing side walls
        '####################################################
        Public Shared Function GeneratePerimeterWallLineLoads(ByRef p As PerimeterWall, ByRef nST As Integer, ByRef F As Footing, ByRef iPER As Integer) As List(Of LinearLoad)

            ' Turns each pair of neighbouring wall result points into up to four segment line
            ' loads, for the X and Y force and the X and Y moment. A wall with no result points
            ' gives Nothing, but a wall with a single point gives an empty list.
            If p.RES.Count = 0 Then
                Return Nothing
            End If

            Dim loads As New List(Of LinearLoad)

            ' Each point except the last starts a segment, and point i+1 is its end, so n points
            ' give n-1 segments.
            For i = 0 To p.RES.Count - 2
                ' ForceType 2 is the X force, 1 is the Y force, 3 is the X moment and 4 is the Y
                ' moment. Every load gets exactly one Load entry per stage 0..nST, so the entry
                ' index equals the stage index.
                Dim LoadX As New LinearLoad With {.IsSameAllStages = False}
                LoadX.x1 = p.RES(i).RES.X
                LoadX.y1 = p.RES(i).RES.Y
                LoadX.x2 = p.RES(i + 1).RES.X
                LoadX.y2 = p.RES(i + 1).RES.Y
                LoadX.ForceType = 2
                LoadX.Load.Clear()

                Dim LoadY As New LinearLoad With {.IsSameAllStages = False}
                LoadY.x1 = p.RES(i).RES.X
                LoadY.y1 = p.RES(i).RES.Y
                LoadY.x2 = p.RES(i + 1).RES.X
                LoadY.y2 = p.RES(i + 1).RES.Y
                LoadY.ForceType = 1
                LoadY.Load.Clear()

                ' These flags start False per segment and turn True once any stage adds a nonzero
                ' entry. They then stay True for the later stages of that segment.
                Dim IsActiveX As Boolean = False
                Dim IsActiveY As Boolean = False

                Dim LoadXm As New LinearLoad With {.IsSameAllStages = False}
                LoadXm.x1 = p.RES(i).RES.X
                LoadXm.y1 = p.RES(i).RES.Y
                LoadXm.x2 = p.RES(i + 1).RES.X
                LoadXm.y2 = p.RES(i + 1).RES.Y
                LoadXm.ForceType = 3
                LoadXm.Load.Clear()

                Dim LoadYm As New LinearLoad With {.IsSameAllStages = False}
                LoadYm.x1 = p.RES(i).RES.X
                LoadYm.y1 = p.RES(i).RES.Y
                LoadYm.x2 = p.RES(i + 1).RES.X
                LoadYm.y2 = p.RES(i + 1).RES.Y
                LoadYm.ForceType = 4
                LoadYm.Load.Clear()

                Dim IsActiveXm As Boolean = False
                Dim IsActiveYm As Boolean = False

                '_________________________________


                For iST As Integer = 0 To nST
                    If F.IsActive(iST) Then
                        ' RR flips the resolved force when the flow direction points against the
                        ' wall's x axis. For example, a flow of 0 rad on a wall with xAxisRAD = PI
                        ' gives Cos(-PI) = -1, so RR = -1.
                        Dim r As Double = F.FlowDirectionCalcRAD(iST) - p.RES(i).RES.xAxisRAD
                        Dim RR As Double = 1
                        If Cos(r) < 0 Then RR = -1
                        Dim qY1 As Double
                        Dim qY2 As Double
                        ' Both ends start as the wall's wave and flood line load magnitude. They
                        ' are split into X and Y parts along the flow direction just below.
                        qY1 = p.RES(i).WaveAndFloodForcesLineLoad(iST)
                        qY2 = p.RES(i + 1).WaveAndFloodForcesLineLoad(iST)

                        Dim qX1 As Double
                        Dim qX2 As Double

                        ' With qY1 = 10, a flow direction of PI/2 and RR = 1, this gives qX1 ≈ 0
                        ' and qY1 = 10. A zero magnitude sets both parts to exactly zero.
                        If qY1 <> 0 Then
                            qX1 = qY1 * Cos(F.FlowDirectionCalcRAD(iST)) * RR
                            qY1 = qY1 * Sin(F.FlowDirectionCalcRAD(iST)) * RR
                        Else
                            qX1 = 0
                            qY1 = 0
                        End If

                        If qY2 <> 0 Then
                            qX2 = qY2 * Cos(F.FlowDirectionCalcRAD(iST)) * RR
                            qY2 = qY2 * Sin(F.FlowDirectionCalcRAD(iST)) * RR
                        Else
                            qX2 = 0
                            qY2 = 0
                        End If

                        ' A stage becomes active for this load if either end is nonzero. Otherwise
                        ' an inactive placeholder keeps the stage entries aligned.
                        If qX1 <> 0 Or qX2 <> 0 Then
                            Dim SL As New StageLinearLoadParameters With {
                                .IsActive = True,
                                .q1 = qX1,
                                .q2 = qX2
                            }
                            LoadX.Load.Add(SL)
                            IsActiveX = True
                        Else
                            LoadX.Load.Add(New StageLinearLoadParameters With {.IsActive = False})
                        End If

                        If qY1 <> 0 Or qY2 <> 0 Then
                            Dim SL As New StageLinearLoadParameters With {
                                .IsActive = True,
                                .q1 = qY1,
                                .q2 = qY2
                            }
                            LoadY.Load.Add(SL)
                            IsActiveY = True
                        Else
                            LoadY.Load.Add(New StageLinearLoadParameters With {.IsActive = False})
                        End If


                        'xm


                        If IsActiveX Then
                            ' The moment line load is the force times its lever arm above F.z. For
                            ' example, qX1 = 10 with a moment center at 3 and F.z = 1 gives q1 =
                            ' 20.
                            Dim ym1 As Double
                            Dim ym2 As Double
                            ym1 = p.RES(i).WaveFloodForceMomentCenter(iST)
                            ym2 = p.RES(i + 1).WaveFloodForceMomentCenter(iST)

                            ' It is enough for one end to lie above F.z. An end below F.z then
                            ' gives a negative arm at that end.
                            If ym1 > F.z Or ym2 > F.z Then
                                Dim SL As New StageLinearLoadParameters With {
                                    .IsActive = True,
                                    .q1 = qX1 * (ym1 - F.z),
                                    .q2 = qX2 * (ym2 - F.z)
                                }
                                LoadXm.Load.Add(SL)
                                IsActiveXm = True
                            Else
                                LoadXm.Load.Add(New StageLinearLoadParameters With {.IsActive = False})
                            End If

                        Else
                            LoadXm.Load.Add(New StageLinearLoadParameters With {.IsActive = False})
                        End If

                        'ym
                        If IsActiveY Then
                            ' This is the same lever-arm rule as for X, applied to the Y force
                            ' parts of this stage.
                            Dim ym1 As Double
                            Dim ym2 As Double
                            ym1 = p.RES(i).WaveFloodForceMomentCenter(iST)
                            ym2 = p.RES(i + 1).WaveFloodForceMomentCenter(iST)

                            If ym1 > F.z Or ym2 > F.z Then
                                Dim SL As New StageLinearLoadParameters With {
                                    .IsActive = True,
                                    .q1 = qY1 * (ym1 - F.z),
                                    .q2 = qY2 * (ym2 - F.z)
                                }
                                LoadYm.Load.Add(SL)
                                IsActiveYm = True
                            Else
                                LoadYm.Load.Add(New StageLinearLoadParameters With {.IsActive = False})
                            End If

                        Else
                            LoadYm.Load.Add(New StageLinearLoadParameters With {.IsActive = False})
                        End If
                    Else
                        ' When the footing is inactive, all four loads still receive an inactive
                        ' entry so that each list keeps nST+1 entries.
                        LoadX.Load.Add(New StageLinearLoadParameters With {.IsActive = False})
                        LoadY.Load.Add(New StageLinearLoadParameters With {.IsActive = False})

                        LoadXm.Load.Add(New StageLinearLoadParameters With {.IsActive = False})
                        LoadYm.Load.Add(New StageLinearLoadParameters With {.IsActive = False})

                    End If


                Next

                ' Only loads that are active in at least one stage are returned. Their names
                ' combine a prefix with the segment index, for example "xm3".
                If IsActiveX Then
                    LoadX.Name = "x" & CStr(i)
                    loads.Add(LoadX)
                End If
                If IsActiveY Then
                    LoadY.Name = "y" & CStr(i)
                    loads.Add(LoadY)
                End If

                If IsActiveXm Then
                    LoadXm.Name = "xm" & CStr(i)
                    loads.Add(LoadXm)
                End If

                If IsActiveYm Then
                    LoadYm.Name = "ym" & CStr(i)
                    loads.Add(LoadYm)
                End If



            Next

            Return loads


        End Function
        ''' <summary>
        ''' Casts uplift line loads across the footing along the flow direction. Each load runs from
        ''' a wall result point to the wall result point nearest to where a ray from it meets the
        ''' footing outline.
        ''' </summary>
        Public Shared Function GenerateWaveUpliftWallLineLoadsFooting(ByRef F As Footing, ByRef DS As DesignSection) As List(Of LinearLoad)

            Dim VP As New List(Of LinearLoad)
            ' The first stage whose wave design method is above zero sets the direction. If no
            ' stage has one, stage 0 is used.
            Dim IwaveStage As Integer = 0
            For iSt As Integer = 0 To DS.GetNumberOfStages
                If DS.Stages(iSt).WaveSettings.DesignMethod > 0 Then
                    IwaveStage = iSt
                    Exit For
                End If
            Next

            'calculate footing uplift to nodes
            ''''''''''''''''''''''''''''''''''''''''''''
            If F.FlowDirectionCalcRAD Is Nothing Then ReDim Preserve F.FlowDirectionCalcRAD(DS.GetNumberOfStages())

            ' If FlowDirectionCalcRAD was Nothing, the ReDim above creates a zero-filled array
            ' with one slot per stage, so dir becomes 0.
            Dim dir As Double = F.FlowDirectionCalcRAD(IwaveStage)
            ' The wall midpoints are moved into a frame centered on the footing's x and y and
            ' rotated by the flow direction in degrees.
            Dim A As New List(Of NODE)
            For Each p As PerimeterWall In F.SideWalls
                A.Add(New NODE(False) With {.X = 0.5 * (p.N1.X + p.N2.X), .Y = 0.5 * (p.N1.Y + p.N2.Y)})
            Next
            TransformCoordinatesXrefNodes(A, F.x, F.y, DEG(dir), False)

            Dim minX As Double = A(0).X
            Dim maxX As Double = A(0).X
            Dim x(), y() As Double
            ' The outline is closed by repeating its first vertex when the last one differs, so
            ' that the segment from the last vertex back to the first is also tested for
            ' crossings.
            F.GeneratePathPTS(x, y, True, True)
            Dim UB As Integer = x.GetUpperBound(0)
            If x(UB) <> x(0) Or y(UB) <> y(0) Then
                ReDim Preserve x(UB + 1)
                ReDim Preserve y(UB + 1)
                x(UB + 1) = x(0)
                y(UB + 1) = y(0)
            End If
            ' The ray length is the diagonal of the outline's bounding box. A 6 by 8 box gives 10,
            ' which is long enough to cross the whole footing from any point on it.
            Dim maxDimNodes As Double = Sqrt((Array_FindMax(x) - Array_FindMin(x)) ^ 2 + (Array_FindMax(y) - Array_FindMin(y)) ^ 2)

            ' These loops find the smallest and largest rotated X among the wall midpoints,
            ' starting from the first midpoint.
            For i As Integer = 0 To A.Count - 1
                If A(i).X < minX Then
                    minX = A(i).X
                End If
                If A(i).X > maxX Then
                    maxX = A(i).X
                End If
            Next
            Dim k As Integer = -1
            For Each p As PerimeterWall In F.SideWalls
                k += 1
                Dim beta As Double = p.GetNormalAngle
                ' get normal angle to wall
                If Cos(dir - beta) > 0.05 Then 'only for walls parallel to current direction
                    ' Points are reached only when Cos(dir - beta) > 0.05, which means the wall
                    ' normal lies within about 87 degrees of the flow direction.
                    For Each w As WallResults In p.RES
                        Dim IP As New List(Of Node3D)
                        ' The ray starts 0.01 past the point along the flow so that it does not
                        ' cross the wall at its own start. Crossings that match the start point in
                        ' plan are also removed below.
                        Dim p1X As Double = w.X + 0.01 * Cos(dir)
                        Dim p1Y As Double = w.Y + 0.01 * Sin(dir)
                        Dim p2X As Double = w.X + maxDimNodes * Cos(dir)
                        Dim p2Y As Double = w.Y + maxDimNodes * Sin(dir)
                        If Path_Segment_Intersect_List(x, y, p1X, p1Y, p2X, p2Y, IP) Then
                            Dim n3 As New Node3D With {.X = w.X, .Y = w.Y}
                            NodeListRemoveMatchingPlanNodes(IP, n3)
                            If IP.Count > 0 Then
                                ' The nearest remaining crossing is taken as the wall on the far
                                ' side of the footing.
                                Dim index As Integer = (New Node3D With {.X = w.X, .Y = w.Y}).FindClosestPlanNodeIndex(IP)
                                Dim w2 As WallResults = ReturnClosestWallResultToNode3D(IP(index), F)
                                If w2 IsNot Nothing Then
                                    ' The far end is the crossing point itself, not the matched
                                    ' wall result. The matched result supplies only the pressures
                                    ' at the far end.
                                    Dim newload As LinearLoad = GenerateUpliftLinearWaveLoad(w, w2, New Node3D With {.X = w.X, .Y = w.Y}, IP(index), F.IsActive)
                                    If newload IsNot Nothing Then VP.Add(newload)
                                End If
                            End If
                        End If


                    Next
                End If

            Next

            Return VP
        End Function
        ''' <summary>
        ''' Searches every result point of every side wall by plan distance. It returns Nothing when
        ''' there are no walls or no result points.
        ''' </summary>
        Public Shared Function ReturnClosestWallResultToNode3D(ByRef n As Node3D, ByRef F As Footing) As WallResults

            If F.SideWalls Is Nothing Then Return Nothing
            If F.SideWalls.Count = 0 Then Return Nothing

            Dim Iside As Integer = -1
            Dim iRes As Integer = -1
            Dim isideIndex As Integer = -1
            Dim iresIndex As Integer = -1
            Dim dMin As Double = 1000000000

            For Each p As PerimeterWall In F.SideWalls
                Iside += 1
                iRes = -1
                For Each w As WallResults In p.RES
                    iRes += 1
                    Dim d As Double = Node_DistancePlan(n, New Node3D With {.X = w.X, .Y = w.Y})
                    ' Because the test uses <=, a tie goes to the point visited later.
                    If d <= dMin Then
                        isideIndex = Iside
                        iresIndex = iRes
                        dMin = d
                    End If
                Next
            Next

            If isideIndex >= 0 And iresIndex >= 0 Then
                Return F.SideWalls(isideIndex).RES(iresIndex)
            Else
                Return Nothing
            End If


        End Function
        ''' <summary>
        ''' Builds one uplift-pressure line load from n1 to n2. Each stage takes its end values from
        ''' the two wall results' wave uplift at their GetNd node.
        ''' </summary>
        Public Shared Function GenerateUpliftLinearWaveLoad(ByRef w1 As WallResults, ByRef w2 As WallResults, ByRef n1 As Node3D, ByRef n2 As Node3D, ByRef IsActive() As Boolean) As Object

            Dim L As New LinearLoad
            L.ForceType = 0
            L.x1 = n1.X
            L.y1 = n1.Y
            L.x2 = n2.X
            L.y2 = n2.Y
            L.Type = LoadType.UpliftPressure
            L.IsSameAllStages = False
            L.Load.Clear()
            L.Spacing = w1.S
            Dim foundOne As Boolean
            ' One entry is added per IsActive stage, including inactive and zero stages, so that
            ' the entry index matches the stage.
            For iST As Integer = 0 To IsActive.GetUpperBound(0)
                Dim myLod As New StageLinearLoadParameters
                If IsActive(iST) Then

                    Dim n1i As Integer = w1.GetNd()
                    Dim n2i As Integer = w2.GetNd()
                    If w1.uWaveL(n1i, iST) <> 0 Or w2.uWaveL(n2i, iST) <> 0 Then
                        myLod.IsActive = IsActive(iST)
                        ' The pressure is negated and scaled by w1's spacing at both ends. For
                        ' example, uWaveL = 5 and S = 2 give q1 = -10.
                        myLod.q1 = -w1.uWaveL(n1i, iST) * w1.S
                        myLod.q2 = -w2.uWaveL(n2i, iST) * w1.S
                        foundOne = True
                    End If

                End If
                L.Load.Add(myLod)
            Next
            ' If no stage had a nonzero uplift at either end, Nothing is returned and the caller
            ' skips the load.
            If foundOne Then Return L

            Return Nothing
        End Function


        'FOOTING SIDE WALL SOIL AND SLAB INTERACTION
        '######################################################################


        Public Shared Function GenerateSoilSlabSpringForFootingSideWalls(ByRef MyN As Integer, ByRef F As Footing, ByRef SL As List(Of Soil), ByVal nST As Integer) As List(Of slabSpring)
            ' Creates one TYPE 0 spring per wall result. Each spring is tagged with its wall index
            ' and result index so that a later pass can find
            ' F.SideWalls(SideIndex).RES(WresIndex).
            Dim val As New List(Of slabSpring)
            Dim IsideIndex As Integer = -1
            For Each p As PerimeterWall In F.SideWalls
                Dim iResIndex As Integer = -1
                IsideIndex += 1
                For Each w As WallResults In p.RES
                    ' Both counters advance even when a spring comes back as Nothing, so the
                    ' stored indices always match the positions in F.SideWalls and RES.
                    iResIndex += 1
                    Dim V As slabSpring = GenerateSoilSlabSpringForWallresult(MyN, w, 0, SL, nST)
                    If V IsNot Nothing Then
                        V.SideIndex = IsideIndex
                        V.WresIndex = iResIndex
                        val.Add(V)
                    End If
                Next
            Next
            Return val
        End Function
        Public Shared Function GenerateSoilSlabSpringForWallresult(ByRef MyN As Integer, ByRef w As WallResults, ByRef TYPE As Integer, ByRef SL As List(Of Soil), ByRef nST As Integer) As slabSpring

            ' Builds a force versus displacement curve for one wall result, as a set of (x, u)
            ' points in X and in Y along the wall axis. TYPE selects which branches the curve has.
            ' A TYPE other than -1, 0 or 1 leaves Dr and Dd at zero, so no curve is attached.
            Dim V As New slabSpring

            If w Is Nothing Then
                Return Nothing
            ElseIf w.RES Is Nothing Then
                Return Nothing
            ElseIf w.RES.EL Is Nothing Then
                Return Nothing
            End If


            Dim Qdes As Double  'active linear pressure (User defined Force)
            Dim Efin As Double        'mobilized soil soil  at 1/100 of wall height
            Dim L As Double

            Dim Dr, Dd As Double
            Dim Dy1, Dy2 As Double
            Dim ELbtm As Integer = w.RES.EL.GetUpperBound(0)

            ' R1 is the at-rest thrust times the spacing. AverageEval returns R2 and also sets L
            ' through ByRef. A length of L <= 0 ends the method with Nothing.
            Dim R1 As Double = w.AtRestLinearPressureThrust(MyN, 0, ELbtm, -1) * w.S
            Dim R2 As Double = w.AverageEval(MyN, 0, ELbtm, -1, SL, L)
            If L <= 0 Then Return Nothing

            ' Dy1 = R2*L/24 and Dy2 = R2*L/5 act as stiffness-like divisors. For example, R2*L =
            ' 48 gives Dy1 = 2 and Dy2 = 9.6.
            Dy1 = R2 * L / 24
            Dy2 = R2 * L * 0.6 / 3

            Dim b As Double = w.RES.xAxisRAD
            Dim x, y As New List(Of Double)
            Dim ux, uy As New List(Of Double)
            ' The thrust storage is sized before the Select block, because case 0 writes FKact,
            ' FKo and FKpass at index MyN.
            V.ResizeThrusts(nST)
            Select Case TYPE

                ' This case has one branch from at rest to active. The axis is turned by PI, and
                ' Qdes is the negated gap between at-rest and active thrust. There is no spring
                ' when at rest does not exceed active.
                Case -1
                    x.Add(0)
                    y.Add(0)
                    ux.Add(0)
                    uy.Add(0)
                    b += PI
                    Dr = Cos(b)
                    Dd = Sin(b)

                    Qdes = (R1 - w.ActiveLinearPressureThrust(MyN, 0, ELbtm, -1) * w.S)
                    If Qdes <= 0 Then Return Nothing
                    Qdes *= -1
                    x.Add(L / 3 * Dr)
                    x.Add(x(1) * 100)
                    ux.Add(0.99 * Qdes * Dr)
                    ux.Add(Qdes * Dr)

                    y.Add(L / 3 * Dd)
                    y.Add(y(1) * 100)
                    uy.Add(0.99 * Qdes * Dd)
                    uy.Add(Qdes * Dd)

                ' This case has an active branch at positive x, the at-rest point at x = 0, and a
                ' passive branch at negative x.
                Case 0
                    Dr = Cos(b)
                    Dd = Sin(b)


                    Qdes = w.ActiveLinearPressureThrust(MyN, 0, ELbtm, -1) * w.S
                    ' FKact is stored before the 0.0001 floor is applied. FKpass, further down, is
                    ' stored after its floor.
                    V.FKact(MyN) = Qdes
                    Qdes = Math.Max(Qdes, 0.0001)
                    ' Efin is where the active plateau starts. For example, R1 = 10, active = 4
                    ' and Dy1 = 2 give Efin = 3.
                    Efin = (R1 - Qdes) / Dy1
                    V.FKo(MyN) = R1

                    x.Add(100 * Dr)
                    ux.Add(Qdes * Dr)

                    x.Add(Efin * Dr)
                    ux.Add(0.99 * Qdes * Dr)

                    x.Add(0)
                    ux.Add(R1 * Dr)

                    y.Add(100 * Dd)
                    uy.Add(Qdes * Dd)

                    y.Add(Efin * Dd)
                    uy.Add(0.99 * Qdes * Dd)

                    y.Add(0)
                    uy.Add(R1 * Dd)

                    Qdes = w.PassiveLinearPressureThrust(MyN, 0, ELbtm, -1) * w.S
                    Qdes = Math.Max(Qdes, 0.0001)
                    V.FKpass(MyN) = Qdes
                    ' For example, passive = 30, R1 = 10 and Dy2 = 9.6 give Efin2 ≈ 2.08. The
                    ' passive plateau then starts at x ≈ -2.08.
                    Dim Efin2 As Double = (Qdes - R1) / Dy2


                    x.Add(-Efin2 * Dr)
                    ux.Add(0.99 * Qdes * Dr)

                    x.Add(-100 * Dr)
                    ux.Add(Qdes * Dr)


                    y.Add(-Efin2 * Dd)
                    uy.Add(0.99 * Qdes * Dd)

                    y.Add(-100 * Dd)
                    uy.Add(Qdes * Dd)


                    ' Every force is shifted by -R1, so the at-rest point sits at zero force. With
                    ' the numbers above and Dr = 1, the X curve becomes (100,-6), (3,-6.04),
                    ' (0,0), (-2.08,19.7), (-100,20).
                    For ix As Integer = 0 To ux.Count - 1
                        ux(ix) += -R1 * Dr
                        uy(ix) += -R1 * Dd

                    Next


                Case 1
                    ' This case has one branch from at rest to passive. Its plateau height is
                    ' passive minus at-rest thrust, and there is no spring when that height is not
                    ' positive.
                    x.Add(0)
                    y.Add(0)
                    ux.Add(0)
                    uy.Add(0)

                    Dr = Cos(b)
                    Dd = Sin(b)

                    Qdes = w.PassiveLinearPressureThrust(MyN, 0, ELbtm, -1) * w.S - R1

                    If Qdes <= 0 Then Return Nothing
                    x.Add(L / 3 * Dr)
                    x.Add(x(1) * 100)
                    ux.Add(0.99 * Qdes * Dr)
                    ux.Add(Qdes * Dr)

                    y.Add(L / 3 * Dd)
                    y.Add(y(1) * 100)
                    uy.Add(0.99 * Qdes * Dd)
                    uy.Add(Qdes * Dd)


            End Select

            V.xc = w.RES.X
            V.yc = w.RES.Y

            'ux.Count - 2 and ux.Count - 1 represent user input
            'ux.Count - 3, is another point in use or at rest
            'ux.Count - 4 is mobilized soil support
            If Dr <> 0 Then

                ' A curve is attached only in a direction whose cosine is nonzero. For example,
                ' xAxisRAD = 0 gives Dd = 0, so only the X curve is added.
                V.userdefinedx = True
                V.AdduserdefinedX(x, ux)
                V.ResizeResults(nST)
            End If

            If Dd <> 0 Then
                V.userdefinedy = True
                V.Adduserdefinedy(y, uy)
                V.ResizeResults(nST)
            End If

            Return V

        End Function

        ''' <summary>
        ''' Collects one at-rest point load per wall result point for stage MyN. It returns Nothing
        ''' when the footing is inactive in that stage.
        ''' </summary>
        Public Shared Function GenerateSoilSlabSpringAtRestPointLoadFooting(ByRef MyN As Integer, ByRef F As Footing) As List(Of SlabPointLoad)
            If F.IsActive(MyN) = False Then Return Nothing

            Dim L As New List(Of SlabPointLoad)


            ' Moment arms are measured from F.z + 0.5*F.T.
            Dim ELbase As Double = F.z + 0.5 * F.T
            For Each p As PerimeterWall In F.SideWalls

                For Each w As WallResults In p.RES
                    Dim v As SlabPointLoad = GenerateSoilSlabSpringAtRestPointLoad(MyN, w, ELbase)
                    If v IsNot Nothing Then
                        L.Add(v)
                    End If

                Next

            Next

            Return L
        End Function
        Public Shared Function GenerateSoilSlabSpringAtRestPointLoad(ByRef MyN As Integer, ByRef w As WallResults, ByRef ELbase As Double) As SlabPointLoad

            ' The soil, water, surcharge and earthquake thrusts are each taken over the full
            ' element range and scaled by the spacing.
            Dim ELbtm As Integer = w.RES.EL.GetUpperBound(0)
            Dim SoilAtRestLoad As Double = w.AtRestLinearPressureThrust(MyN, 0, ELbtm, -1) * w.S
            Dim WaterATresTRest As Double = w.WaterLinearPressureThrust(MyN, 0, ELbtm, -1) * w.S
            Dim SurchargeAtRest As Double = w.SurchargeLinearPressureThrust(MyN, 0, ELbtm) * w.S
            Dim EarthquakeATresTRest As Double = w.EarthquakeLinearPressureThrust(MyN, 0, ELbtm) * w.S

            SoilAtRestLoad += WaterATresTRest + SurchargeAtRest + EarthquakeATresTRest


            ' A zero total gives no load, so those points are left out of the list.
            If SoilAtRestLoad = 0 Then Return Nothing
            Dim MomentCenter As Double = w.TotalForceMomentCenter(MyN, False, 0)
            ' For example, a total of 12 with a moment center at 2.5 and ELbase = 1 gives a moment
            ' of 18.
            Dim Moment As Double = SoilAtRestLoad * (MomentCenter - ELbase)
            Dim ang As Double = w.RES.xAxisRAD
            Dim Dr, Dd As Double
            Dr = Cos(ang)
            Dd = Sin(ang)

            ' The force and the moment are both resolved along the wall axis. At 90 degrees, the
            ' example gives Fx ≈ 0, Fy = 12, Mx ≈ 0 and My = 18.
            Dim answ As New SlabPointLoad(SoilAtRestLoad * Dr, SoilAtRestLoad * Dd, Moment * Dr, Moment * Dd, 0, 0, w.RES.X, w.RES.Y, False, 0)

            Return answ


        End Function



        'working events
        ' -1 at rest active
        ' 0 active passive at rest
        ' 1 at rest passive



        Public Shared Sub CalculateMobilizedSoilStressesFromSlabSpringsForFooting(ByRef F As Footing, ByRef DS As DesignSection)
            ' This runs only for footings that use side walls, and only for the stages in which
            ' the footing is active.
            If F.UseSideWalls = False Then Exit Sub
            For iST As Integer = 0 To DS.GetNumberOfStages
                If F.IsActive(iST) Then
                    CalculateMobilizedSoilStressesFromSlabSpringsForFootingBase(F, iST)
                End If
            Next

        End Sub
        Public Shared Sub CalculateMobilizedSoilStressesFromSlabSpringsForFootingBase(ByRef F As Footing, ByRef MyN As Integer)

            ' Each spring is sent back to the wall result given by its stored indices. Springs
            ' with a negative index are skipped.
            For Each sprin As slabSpring In F.RunTimeSidewallSprings

                ' Any exception for one spring, such as an index out of range, is caught and
                ' ignored, so the remaining springs are still processed.
                Try
                    If sprin.SideIndex >= 0 And sprin.WresIndex >= 0 Then
                        PassWallResultPressuresFromSlabSpringReaction(MyN, F.SideWalls(sprin.SideIndex).RES(sprin.WresIndex), sprin)
                    End If
                Catch ex As Exception

                End Try


            Next


        End Sub
        Public Shared Sub PassWallResultPressuresFromSlabSpringReaction(ByRef MyN As Integer, ByRef w As WallResults, ByRef v As slabSpring)


            Dim b As Double = w.RES.xAxisRAD
            ' FKo is added back along the wall axis because the TYPE 0 curve was shifted down by
            ' the at-rest thrust. The sum therefore gives the total wall force, whose magnitude F
            ' is never negative.
            Dim FX As Double = v.Rx(MyN) + v.FKo(MyN) * Cos(b)
            Dim FY As Double = v.Ry(MyN) + v.FKo(MyN) * Sin(b)
            Dim F As Double = Sqrt(FX ^ 2 + FY ^ 2)

            ' The magnitude is compared with the active, at-rest and passive thresholds. Values
            ' below active and exactly at at-rest fall into plain states, and anything at or above
            ' passive falls into the passive state.
            If F <= v.FKact(MyN) Then
                'active
                Drive_Ka(MyN, w, -1, 0, w.Nd())
            ElseIf F < v.FKo(MyN) And F > v.FKact(MyN) Then

                'partially active at rest
                Dim m As Double = (F - v.FKact(MyN)) / (v.FKo(MyN) - v.FKact(MyN))
                ' m is the fraction of the way from active to at rest. For example, FKact = 4, FKo
                ' = 10 and F = 7 give m = 0.5.
                Drive_KaKo(MyN, w, -1, m)
            ElseIf F = v.FKo(MyN) Then
                'at rest

                Drive_Ko(MyN, w, -1)
            ElseIf F > v.FKo(MyN) And F < v.FKpass(MyN) Then
                'partially at rest passive
                Dim m As Double = (F - v.FKo(MyN)) / (v.FKpass(MyN) - v.FKo(MyN))
                ' m is the fraction of the way from at rest to passive. For example, FKo = 10,
                ' FKpass = 30 and F = 20 give m = 0.5.
                Resist_KoKp(MyN, w, -1, m)

            Else

                ' passive
                Resist_Kp(MyN, w, -1, 0, w.Nd())

            End If

        End Sub
        ''' <summary>
        ''' Adds the X and Y total force of every wall result point for stage MyN. It returns a zero
        ''' vector when the footing is inactive or does not use side walls.
        ''' </summary>
        Public Shared Function GetTotalSideWallLoad(ByRef F As Footing, ByRef MyN As Integer) As NODE
            Dim V As New NODE(False)
            If F.IsActive(MyN) = False Then Return V
            If F.UseSideWalls = False Then Return V

            For Each p As PerimeterWall In F.SideWalls

                For Each w As WallResults In p.RES
                    Dim vi As New NODE(False)
                    vi = w.CalculateTotalForceXY(MyN, 0)
                    V.X += vi.X
                    V.Y += vi.Y
                Next

            Next
            Return V
        End Function
        ''' <summary>
        ''' Returns, for each axis, the sign that opposes the loading direction. A cosine or sine of
        ''' zero or above maps to -1, and a negative one maps to +1.
        ''' </summary>
        Public Shared Function GetFootingDrivingDirectionsXY(ByRef F As Footing, ByRef MyN As Integer) As NODE

            Dim V As New NODE(False)


            Dim A As Double = GetFootingLoadingDirection(F, MyN)
            V.X = Cos(A)
            V.Y = Sin(A)

            ' For example, A = 0 gives Cos = 1, so X = -1, and Sin = 0, so Y = -1. A = PI gives X
            ' = 1, and because Sin(PI) is slightly positive in floating point, Y = -1.
            If V.X = 0 Then
                V.X = -1
            ElseIf V.X > 0 Then
                V.X = -1
            Else : V.X = 1
            End If

            If V.Y = 0 Then
                V.Y = -1
            ElseIf V.Y > 0 Then
                V.Y = -1
            Else : V.Y = 1
            End If

            Return V
        End Function

    End Class
End Module
