' Builds the plan geometry of steel connections: weld paths where a strut end bears on a waler,
' and stiffener plates and welds where one steel waler meets another. SetWalerToWalerConnections
' walks the wale segments and pairs each steel-beam segment with the waler at its start or end,
' depending on their connection types. For each pair it reuses or creates a
' SteelConnectionInstance in the shared list C and hands it to SetWalerToWalerConnection, which
' finds the corner skew, lays out four stiffeners and sets weld paths. The base-plate routine
' draws each weld in a local frame centred on the plate, then rotates it by the waler angle and
' moves it to a reference node.
Imports HelixPile.MOD_SteelConnectionInstance.SteelConnectionInstance


Partial Module MOD_SteelConnectionInstance
    Partial Class SteelConnectionGenerator


        ''' <summary>
        ''' Gets the waler's plan end nodes and angle and the strut's end nodes. It then passes the
        ''' strut node at the end being connected to SetWeldDrawingPathsPlan: S2(0) when IsStart,
        ''' otherwise S2(1).
        ''' </summary>
        Public Shared Sub SetWeldDrawingPathsPlanFull(ByRef v As SteelConnectionInstance, ByRef S3 As Strut3DD, ByRef W As WaleSegment, IsStart As Boolean, ByRef MyI As ProjectInformation, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), ByRef NODEPL As NODE, ByRef P3 As Project3D_Deep)
            Dim W2 As New List(Of NODE)
            W2 = W.GetStartEndNodes(NN, NV, WP, WLS, True)
            S3.DistanceFromStartWaleNode(W, IsStart, NN, NV, WP, WLS, True)

            Dim THETAw As Double = FindAnglefromX(W2(0), W2(1))
            Dim S2 As New List(Of NODE)
            S2 = S3.GetStartEndNodes(0, NN, Project3D.GeneralInfo, WLS, False, P3, False, False)
            ' AngHOR is held in degrees (SetWalerToWalerConnection writes THETAR * 180 / PI), so
            ' it is converted back to radians here.
            Dim THETA1 As Double = v.AngHOR * PI / 180
            If IsStart = True Then
                SetWeldDrawingPathsPlan(v, S3, THETA1, IsStart, MyI, THETAw, S2(0), W, NODEPL, P3)
            Else
                SetWeldDrawingPathsPlan(v, S3, THETA1, IsStart, MyI, THETAw, S2(1), W, NODEPL, P3)

            End If

        End Sub


        ''' <summary>
        ''' Picks the bearing plate attached at the chosen strut end by its tag and rebuilds
        ''' v.BasePlateWelds for it. Plan paths are first built around the origin, with X across the
        ''' plate and Y normal to the waler face. They are then rotated by THETAw and moved to NREF
        ''' at the waler elevation W.Z.
        ''' </summary>
        Public Shared Sub SetBasePlateWeldsAndPaths(ByRef v As SteelConnectionInstance, ByRef S3 As Strut3DD, ByRef W As WaleSegment, ByRef WLS As List(Of WaleSection), IsAtStart As Boolean, ByRef THETAw As Double, ByRef MyI As ProjectInformation, ByRef NREF As NODE, ByRef BearingPlates As List(Of BearingPlate))

            Dim MyBearingPlate As BearingPlate
            If IsAtStart = True Then
                MyBearingPlate = BearingPlate.ReturnPlateBasedOnTag(BearingPlates, S3.AttachedStartPlateTag)
            Else
                MyBearingPlate = BearingPlate.ReturnPlateBasedOnTag(BearingPlates, S3.AttachedEndPlateTag)
            End If

            ' With no plate found, the welds are cleared and the method exits, so v keeps no
            ' base-plate welds.
            If MyBearingPlate Is Nothing Then
                v.BasePlateWelds.Clear()
                Exit Sub
            End If

            Dim PlateB As Double = MyBearingPlate.B
            Dim WL As WaleSection = WLS(W.WL_Index)
            Dim WaleBF As Double = WL.BM.bf
            Dim Cclear As Double = 0
            ' The test reduces to UseMultipleBeams alone. For nBeams = 2, bf = 10 and Cclear = 4,
            ' the combined width is 2 * 10 + 4 * 1 = 24, and PlateB is clamped to at most 24.
            If WL.UseMultipleBeams = True And WL.UseMultipleBeams = True Then
                Cclear = WL.Cclear
                PlateB = Math.Min(WL.nBeams * WL.BM.bf + Cclear * (WL.nBeams - 1), PlateB)

                WaleBF = WL.nBeams * WL.BM.bf + Cclear * (WL.nBeams - 1)
            End If

            ' The list is cleared first, so it holds only the sides added below.
            v.BasePlateWelds.Clear()

            v.AddOrAdjustMatchingBasePlateWeld(PlateB, 7, False)
            v.AddOrAdjustMatchingBasePlateWeld(PlateB, 1, False)
            v.AddOrAdjustMatchingBasePlateWeld(PlateB, 10, False)
            ' Side 4 is added only when the wale (combined) flange width is at least the plate's
            ' own B, not the clamped PlateB.
            If WaleBF >= MyBearingPlate.B Then
                v.AddOrAdjustMatchingBasePlateWeld(PlateB, 4, True)
            End If

            ' Drawn widths use the plate's top width Btop scaled by ConvDX, not PlateB.
            Dim PlateBforRasterizationTop As Double = MyBearingPlate.Btop * MyI.ConvDX
            ' yDir picks the side the sides 10 and 4 bands extend to. Their Y offset is -t *
            ' ConvDX * yDir, so a plate narrower than the wale (yDir = 1) gives a band at negative
            ' Y, and otherwise at positive Y.
            Dim yDir As Integer = -1
            If MyBearingPlate.B < WaleBF Then
                yDir = 1
            End If

            ' Each weld takes the connection's single base-plate weld size before its path is
            ' drawn.
            For Each MyWeld In v.BasePlateWelds
                MyWeld.t = v.BasePlateWeld
                Select Case MyWeld.SideIndex
                    ' A triangle at the left plate edge. For Btop = 10 and t = 0.5 the points are
                    ' (-5, 0), (-5.5, 0) and (-5, -0.5).
                    Case 7

                        Dim PL As New List(Of Node3D)
                        Dim Width2 As Double = PlateBforRasterizationTop + 2 * MyWeld.t * MyI.ConvDX
                        PL.Add(New Node3D With {.X = -0.5 * PlateBforRasterizationTop, .Y = 0})
                        PL.Add(New Node3D With {.X = -0.5 * Width2, .Y = 0})
                        PL.Add(New Node3D With {.X = -0.5 * PlateBforRasterizationTop, .Y = -MyWeld.t * MyI.ConvDX})
                        MyWeld.Path.AddRange(PL)

                    ' Mirror of side 7 at the right plate edge: (5, 0), (5.5, 0) and (5, -0.5) for
                    ' the same numbers.
                    Case 1

                        Dim PL As New List(Of Node3D)
                        Dim Width2 As Double = PlateBforRasterizationTop + 2 * MyWeld.t * MyI.ConvDX
                        PL.Add(New Node3D With {.X = 0.5 * PlateBforRasterizationTop, .Y = 0})
                        PL.Add(New Node3D With {.X = 0.5 * Width2, .Y = 0})
                        PL.Add(New Node3D With {.X = 0.5 * PlateBforRasterizationTop, .Y = -MyWeld.t * MyI.ConvDX})
                        MyWeld.Path.AddRange(PL)

                    ' A rectangle spanning the full top width, t deep in Y on the side chosen by
                    ' yDir.
                    Case 10

                        Dim PL As New List(Of Node3D)
                        Dim Width2 As Double = -MyWeld.t * MyI.ConvDX * yDir
                        PL.Add(New Node3D With {.X = -0.5 * PlateBforRasterizationTop, .Y = 0})
                        PL.Add(New Node3D With {.X = 0.5 * PlateBforRasterizationTop, .Y = 0})
                        PL.Add(New Node3D With {.X = 0.5 * PlateBforRasterizationTop, .Y = Width2})
                        PL.Add(New Node3D With {.X = -0.5 * PlateBforRasterizationTop, .Y = Width2})

                        MyWeld.Path.AddRange(PL)

                    ' Same outline as side 10, so when side 4 is present both welds share one
                    ' rectangle.
                    Case 4

                        Dim PL As New List(Of Node3D)
                        Dim Width2 As Double = -MyWeld.t * MyI.ConvDX * yDir
                        PL.Add(New Node3D With {.X = -0.5 * PlateBforRasterizationTop, .Y = 0})
                        PL.Add(New Node3D With {.X = 0.5 * PlateBforRasterizationTop, .Y = 0})
                        PL.Add(New Node3D With {.X = 0.5 * PlateBforRasterizationTop, .Y = Width2})
                        PL.Add(New Node3D With {.X = -0.5 * PlateBforRasterizationTop, .Y = Width2})

                        MyWeld.Path.AddRange(PL)
                End Select
            Next
            ' Second pass: only welds with points are turned about the origin by the waler angle,
            ' then shifted by NREF's X and Y and the waler Z.
            Dim THETA_2 As Double = THETAw
            For Each MyWeld In v.BasePlateWelds
                MyWeld.t = v.BasePlateWeld
                If MyWeld.Path.Count > 0 Then
                    Rotate_CoordinatesMult(MyWeld.Path, 0, 0, THETA_2)

                    Node3D.MoveList(MyWeld.Path, NREF.X, NREF.Y, W.Z)
                End If
            Next

        End Sub


        ''' <summary>
        ''' Overload that pulls every list from P3 and the project information from
        ''' Project3D.GeneralInfo.
        ''' </summary>
        Public Shared Sub SetWalerToWalerConnections(ByRef C As List(Of SteelConnectionInstance), ByRef P3 As Project3D_Deep)
            SetWalerToWalerConnections(C, P3.WaleSegments, P3.WallPerimeters, P3.WaleSections, Project3D.GeneralInfo, P3.NODES, P3.NODES_VAR, P3)

        End Sub
        ''' <summary>
        ''' Does nothing unless there are at least two segments. ConnectedIndexes1 marks segments
        ''' whose start side is done and ConnectedIndexes2 those whose end side is done. These lists
        ''' persist across the loop, so a pair handled from one segment is skipped when its partner
        ''' comes up later.
        ''' </summary>
        Public Shared Sub SetWalerToWalerConnections(ByRef C As List(Of SteelConnectionInstance), ByRef WL As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSection), ByRef MyI As ProjectInformation, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef P3 As Project3D_Deep)


            If WL.Count > 1 Then
                Dim ConnectedIndexes1 As New List(Of Integer)
                Dim ConnectedIndexes2 As New List(Of Integer)


                'StiffnerWeld
                Dim tw As Double = 0.75
                ' The default stiffener weld is snapped up to the next grid step. In metric,
                ' Int(0.75 / 0.125) * 0.125 + 0.125 = 6 * 0.125 + 0.125 = 0.875, so an exact
                ' multiple still gains one step.
                If MyI.UnitSystem = UNITtypes.METRIC Then
                    tw = Int(tw / 0.125) * 0.125 + 0.125

                Else
                    ' The other branch uses a grid of 0.0025 scaled by ConvDX.
                    Dim GridD As Double = 0.0025 * MyI.ConvDX
                    tw = Int(tw / GridD) * GridD + GridD

                End If
                For i = 0 To WL.Count - 1
                    Dim W1 As WaleSegment = WL(i)

                    ' Only structural steel beam segments are paired, and DOUBLEH sections are
                    ' skipped.
                    If W1.WalerSectionType = WaleSegment.WalerTypeSection.StructuralSteelBeam Then

                        If WLS(W1.WL_Index).Type = WaleSteelSectionType.DOUBLEH Then
                            Continue For
                        End If

                        ' Start side: the partner must be a valid index other than the segment
                        ' itself.
                        If ConnectedIndexes1.Contains(i) = False Then
                            If W1.StartWalerIndex >= 0 And W1.StartWalerIndex <> i Then
                                Dim W2 As WaleSegment = WL(W1.StartWalerIndex)

                                Dim DoItNow As Boolean = False
                                Dim MyWALE1 As WaleSegment
                                Dim MyWALE2 As WaleSegment
                                ' Only a JointedWeld at W1's start is handled. Every other type
                                ' leaves DoItNow False, and no connection is made.
                                Select Case W1.ConnectionTypeToStartWaler

                                    Case StrutWaleConnection.JointedWeld

                                        ' When this check is True, W2's end-side connection type
                                        ' decides. Otherwise its start-side type decides. Either
                                        ' way the partner W2 becomes MyWALE1 and W1 becomes
                                        ' MyWALE2.
                                        If W1.WalesMatchW2PlanNodesOnEnd(W2) = True Then
                                            'W1 to W2 connection
                                            Select Case W2.ConnectionTypeToEndWaler
                                                Case StrutWaleConnection.matchwalers, StrutWaleConnection.FullWeld
                                                    DoItNow = True
                                                    ' Marks W1's start side and W2's end side as
                                                    ' handled, so W2's own end-side pass skips this
                                                    ' pair.
                                                    ConnectedIndexes1.Add(i)
                                                    ConnectedIndexes2.Add(W1.StartWalerIndex)
                                                    MyWALE1 = W2
                                                    MyWALE2 = W1


                                            End Select
                                        Else
                                            Select Case W2.ConnectionTypeToStartWaler

                                                Case StrutWaleConnection.matchwalers, StrutWaleConnection.FullWeld
                                                    DoItNow = True
                                                    ConnectedIndexes1.Add(i)
                                                    ConnectedIndexes1.Add(W1.StartWalerIndex)
                                                    MyWALE1 = W2
                                                    MyWALE2 = W1


                                            End Select

                                        End If

                                End Select
                                ' An existing connection matched by the two tags keeps its sizes:
                                ' the base weld from BaseWeld and the stiffener thickness from the
                                ' first stiffener. A new one starts with tw and 0.5 and is named
                                ' MyWALE2-to-MyWALE1.
                                If DoItNow = True Then

                                    Dim MyConnection As SteelConnectionInstance = ReturnAnyMatch(C, W1.Tag, W2.Tag)
                                    Dim WeldT As Double = tw
                                    Dim StiffnerW As Double = 0.5
                                    Dim AddConnectionToList As Boolean = False
                                    If MyConnection Is Nothing Then
                                        MyConnection = New SteelConnectionInstance(P3.GeneralInfo, True)
                                        AddConnectionToList = True
                                        MyConnection.NAME = MyWALE2.Name & "-to-" & MyWALE1.Name
                                    Else

                                        StiffnerW = MyConnection.BaseWeld
                                        If MyConnection.Stiffeners.Count > 0 Then
                                            WeldT = MyConnection.Stiffeners(0).T

                                        End If
                                    End If
                                    ' The connection sits at the elevation of MyWALE1, the partner
                                    ' waler.
                                    MyConnection.Z = MyWALE1.Z

                                    SetWalerToWalerConnection(MyWALE1, MyWALE2, MyConnection, NN, NV, WP, WLS, MyI, True, WeldT, StiffnerW, True, P3)
                                    ' The new connection is appended only after its geometry is
                                    ' set, and only when it was not already in C.
                                    If AddConnectionToList = True Then
                                        C.Add(MyConnection)

                                    End If
                                End If

                            End If
                        End If
                        ' End side: mirrors the start side, using W1's end waler index and
                        ' connection type.
                        If ConnectedIndexes2.Contains(i) = False Then
                            If W1.EndWalerIndex >= 0 And W1.EndWalerIndex <> i Then
                                Dim W2 As WaleSegment = WL(W1.EndWalerIndex)
                                Dim DoItNow As Boolean = False
                                Dim MyWALE1 As WaleSegment
                                Dim MyWALE2 As WaleSegment
                                Select Case W1.ConnectionTypeToEndWaler

                                    Case StrutWaleConnection.JointedWeld

                                        If W1.WalesMatchW2PlanNodesOnEnd(W2) = True Then
                                            ' Here W2 matching on its end marks both segments' end
                                            ' sides as handled.
                                            Select Case W2.ConnectionTypeToEndWaler

                                                Case StrutWaleConnection.matchwalers, StrutWaleConnection.FullWeld
                                                    DoItNow = True
                                                    ConnectedIndexes2.Add(i)
                                                    ConnectedIndexes2.Add(W1.EndWalerIndex)
                                                    MyWALE1 = W2
                                                    MyWALE2 = W1


                                            End Select
                                        Else
                                            Select Case W2.ConnectionTypeToStartWaler
                                                Case StrutWaleConnection.matchwalers, StrutWaleConnection.FullWeld
                                                    'make sure myWALE@ is the start one
                                                    DoItNow = True
                                                    ConnectedIndexes2.Add(i)
                                                    ConnectedIndexes1.Add(W1.EndWalerIndex)
                                                    MyWALE1 = W2
                                                    MyWALE2 = W1
                                                ' On the end side a JointedWeld at W2's start also
                                                ' qualifies, which the start-side branch does not
                                                ' accept.
                                                Case StrutWaleConnection.JointedWeld
                                                    DoItNow = True
                                                    MyWALE1 = W2
                                                    MyWALE2 = W1
                                                    ConnectedIndexes2.Add(i)
                                                    ConnectedIndexes1.Add(W1.EndWalerIndex)

                                            End Select
                                        End If

                                End Select
                                ' Same reuse-or-create and sizing rules as the start side.
                                If DoItNow = True Then

                                    Dim MyConnection As SteelConnectionInstance = ReturnAnyMatch(C, W1.Tag, W2.Tag)
                                    Dim WeldT As Double = tw
                                    Dim StiffnerW As Double = 0.5
                                    Dim AddConnectionToList As Boolean = False
                                    If MyConnection Is Nothing Then
                                        MyConnection = New SteelConnectionInstance(P3.GeneralInfo, True)
                                        AddConnectionToList = True
                                        MyConnection.NAME = MyWALE2.Name & "-to-" & MyWALE1.Name

                                    Else
                                        StiffnerW = MyConnection.BaseWeld
                                        If MyConnection.Stiffeners.Count > 0 Then
                                            WeldT = MyConnection.Stiffeners(0).T
                                        End If

                                    End If
                                    MyConnection.Z = MyWALE1.Z
                                    SetWalerToWalerConnection(MyWALE1, MyWALE2, MyConnection, NN, NV, WP, WLS, MyI, True, WeldT, StiffnerW, True, P3)
                                    If AddConnectionToList = True Then
                                        C.Add(MyConnection)

                                    End If
                                End If

                            End If
                        End If
                    End If

                Next
            End If
        End Sub


        ''' <summary>
        ''' W1 is the receiving waler and W2 the one framing into it. The code finds which of W1's
        ''' vertices W2 touches, and from the two axis angles finds THETAR, the skew away from a
        ''' square corner. It then builds one stiffener outline, copies it across W2's depth, places
        ''' both on W1, and writes four stiffeners plus the weld drawing paths.
        ''' </summary>
        Public Shared Sub SetWalerToWalerConnection(ByRef W1 As WaleSegment, ByRef W2 As WaleSegment, ByRef v As SteelConnectionInstance, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSection), ByRef MyI As ProjectInformation, OptSetStiffeners As Boolean, ByRef tStiff As Double, ByRef tBaseWeld As Double, OptSetWelds As Boolean, ByRef P3 As Project3D_Deep)
            Dim WW1 As List(Of NODE) = W1.GetStartEndNodes(NN, NV, WP, P3.WaleSegments, True)
            Dim WW2 As List(Of NODE) = W2.GetStartEndNodes(NN, NV, WP, P3.WaleSegments, True)
            ' A Boolean initialised to Nothing is False, so each flag stays False unless a vertex
            ' match below sets it.
            Dim IsOnStartVertex As Boolean = Nothing
            Dim IsOnEndVertex As Boolean = Nothing
            ' Nodes match when X and Y agree after rounding to three decimals. For example,
            ' 10.0004 and 9.9996 both round to 10.000 and match, while 1.0004 and 1.0006 round to
            ' 1.000 and 1.001 and do not.
            If Math.Round(WW1(0).X, 3) = Math.Round(WW2(0).X, 3) And Math.Round(WW1(0).Y, 3) = Math.Round(WW2(0).Y, 3) Then
                IsOnStartVertex = True
            End If
            If Math.Round(WW1(0).X, 3) = Math.Round(WW2(1).X, 3) And Math.Round(WW1(0).Y, 3) = Math.Round(WW2(1).Y, 3) Then
                IsOnStartVertex = True

            End If
            If Math.Round(WW1(1).X, 3) = Math.Round(WW2(0).X, 3) And Math.Round(WW1(1).Y, 3) = Math.Round(WW2(0).Y, 3) Then
                IsOnEndVertex = True
            End If
            If Math.Round(WW1(1).X, 3) = Math.Round(WW2(1).X, 3) And Math.Round(WW1(1).Y, 3) = Math.Round(WW2(1).Y, 3) Then
                IsOnEndVertex = True

            End If
            Dim THETAw1 As Double = FindAnglefromX(WW1(0), WW1(1))
            Dim THETAw2 As Double = FindAnglefromX(WW2(0), WW2(1))

            Dim PLN As Double = W1.Return_MyPlanWidth(WLS, P3.HydraulicWalers, W1.WL_Index, P3, True)
            Dim PLN2 As Double = W2.Return_MyPlanWidth(WLS, P3.HydraulicWalers, W2.WL_Index, P3, True)

            Dim NWT As New NODE(False) 'start or end node of T
            Dim THETAR As Double
            ' A square corner gives THETAR = 0, so every |cos THETAR| divisor below is 1. In this
            ' branch, W1 at 0° and W2 reversed to -90° give -90 - (0 - 90) = 0. In the end-vertex
            ' branch, W1 at 0° and W2 at -90° give -90 - 270 = -360, which is below -270 and wraps
            ' by 360 to 0.
            If IsOnEndVertex = False Then
                THETAw2 = FindAnglefromX(WW2(1), WW2(0))
                THETAR = THETAw2 - (THETAw1 + -90 * Math.PI / 180)
            Else
                THETAR = THETAw2 - (THETAw1 + 270 * Math.PI / 180)
                If THETAR < -270 * Math.PI / 180 Then THETAR = THETAR + 360 * Math.PI / 180
            End If


            ' W2's tag is stored in the strut tag slot, with tag type 1, and the skew is stored in
            ' degrees.
            v.Z = W1.Z
            v.WALER_TAG = W1.Tag
            v.STRUT_TAG = W2.Tag
            v.STRUT_TAG_TYPE = 1
            v.AngHOR = THETAR * 180 / PI

            Dim PB1 As SteelBeam = WLS(W1.WL_Index).BM
            Dim W1tf As Double = PB1.tf * MyI.ConvDX
            ' Depths are divided by |cos THETAR| to stretch them along the skewed cut. At THETAR =
            ' 30° the factor is 1 / 0.866 ≈ 1.155, so a depth of 20 becomes about 23.1.
            Dim W1HeightEff As Double = (PB1.D - PB1.tf) * MyI.ConvDX / Math.Abs(Math.Cos(THETAR))
            Dim PB2 As SteelBeam = WLS(W2.WL_Index).BM
            Dim W2Tf As Double = PB2.tf / 2 / Math.Abs(Math.Cos(THETAR))
            Dim W2HeightEff As Double = (PB2.D - PB2.tf / 2) / Math.Abs(Math.Cos(THETAR))

            Dim tStiff2 As Double = tStiff * MyI.ConvDX / Math.Abs(Math.Cos(THETAR))
            Dim D2 As Double = PB2.D * MyI.ConvDX / Math.Abs(Math.Cos(THETAR))

            Dim NODES As New List(Of Node3D)
            Dim NODES2 As New List(Of Node3D)
            Dim NODE_Center As New NODE(False)

            ' Half of W2's plan width, stretched by the same skew factor.
            Dim ooW2 As Double = PLN2 * 0.5 / Math.Abs(Math.Cos(THETAR))

            ' On W1's start vertex the stiffener origin NWT is that node. Otherwise it is W1's end
            ' node offset by -D2 along W1's angle. NODE_Center is then moved half of W2's width
            ' along W1.
            If IsOnStartVertex = True Then

                'apply offset
                NWT = WW1(0).Clone(False)
                NODE_Center.X = NWT.X
                NODE_Center.Y = NWT.Y
                NODE_Center.Z = NWT.Z

                NODE_Center.X += ooW2 * Math.Cos(THETAw1)
                NODE_Center.Y += ooW2 * Math.Sin(THETAw1)
            Else
                'apply offset
                NWT = OffSetNodeObj(WW1(1), -D2, THETAw1, 0)
                NODE_Center.X = NWT.X
                NODE_Center.Y = NWT.Y
                NODE_Center.Z = NWT.Z

                NODE_Center.X += ooW2 * Math.Cos(THETAw1)
                NODE_Center.Y += ooW2 * Math.Sin(THETAw1)
            End If

            ' NODE_Center then moves W1's stretched plan width along W2's angle. This gives the
            ' plan centre passed to SetWeldDrawingPathsPlanWaler.
            NODE_Center.X += PLN / Math.Abs(Math.Cos(THETAR)) * Math.Cos(THETAw2)
            NODE_Center.Y += PLN / Math.Abs(Math.Cos(THETAR)) * Math.Sin(THETAw2)

            ' Local outline of one stiffener: points 0 and 1 run along the skewed line from the
            ' flange thickness to the effective height, and points 2 and 3 are those points
            ' shifted by the stretched plate thickness in X.
            NODES.Add(New Node3D With {.X = 0 + W1tf * Math.Sin(THETAR), .Y = 0 - W1tf, .Z = W1.Z})
            NODES.Add(New Node3D With {.X = 0 + W1HeightEff * Math.Sin(THETAR), .Y = 0 - W1HeightEff * Math.Cos(THETAR), .Z = W1.Z})

            NODES.Add(New Node3D With {.X = NODES(1).X + tStiff2, .Y = NODES(1).Y, .Z = W1.Z})
            NODES.Add(New Node3D With {.X = NODES(0).X + tStiff2, .Y = NODES(0).Y, .Z = W1.Z})

            ' D2 loses W2's flange thickness. NODES2 is NODES shifted by that amount in X, placing
            ' the second plate pair across W2's depth.
            D2 += -PB2.tf * MyI.ConvDX
            For i = 0 To 3
                NODES2.Add(New Node3D)
                NODES2(i).X = NODES(i).X + D2
                NODES2(i).Y = NODES(i).Y
                NODES2(i).Z = NODES(i).Z
            Next


            ' Both outlines are turned about the local origin by W1's angle, then moved to NWT in
            ' plan. Z is left at W1.Z until SetZ below.
            Rotate_CoordinatesMult(NODES, 0, 0, THETAw1)
            Rotate_CoordinatesMult(NODES2, 0, 0, THETAw1)

            Node3D.MoveList(NODES, NWT.X, NWT.Y, 0)
            Node3D.MoveList(NODES2, NWT.X, NWT.Y, 0)

            ' Top plates go half the beam depth above W1.Z, and bottom plates half the web
            ' thickness below it.
            Dim walerTopZ As Double = W1.Z + PB1.D / 2 * MyI.ConvDX
            Dim WALE2webBotZ As Double = W1.Z - PB1.tw / 2 * MyI.ConvDX
            ' The stiffener outstand is half of the flange minus the web, so bf = 10 and tw = 0.5
            ' give 4.75. The height is the clear depth between flanges, stretched by the skew.
            Dim StiffenerWidth As Double = (PB1.bf - PB1.tw) * 0.5
            Dim StiffenerHeight As Double = (PB1.D - 2 * PB1.tf) / Math.Abs(Math.Cos(THETAR))


            ' Ensures exactly four stiffeners. Missing ones are created as PL0 to PL3 with tStiff
            ' and tBaseWeld, existing ones keep their T and Weld and get a new size and path, and
            ' any beyond four are removed below.
            If OptSetStiffeners = True Then
                v.ResetPlateSizes(P3)
                For i2 = 0 To 3
                    Dim MyS As New SteelStiffener
                    If i2 > v.Stiffeners.Count - 1 Then

                        v.Stiffeners.Add(New SteelStiffener With {.Name = "PL" & i2, .T = tStiff, .Height = StiffenerWidth, .Width = StiffenerHeight, .Weld = tBaseWeld})

                    End If
                    ' The list entry replaces the SteelStiffener created above.
                    MyS = v.Stiffeners(i2)
                    MyS.Path.Clear()


                    ' All four stiffeners take N1 and N2 as midpoints of the NODES outline ends,
                    ' including the two drawn from NODES2.
                    MyS.N1 = Node3D.NodeMiddle(NODES(0), NODES(3))

                    MyS.N2 = Node3D.NodeMiddle(NODES(1), NODES(2))
                    MyS.Width = StiffenerHeight
                    MyS.Height = StiffenerWidth
                    ' Stiffeners 0 and 2 share the NODES outline and 1 and 3 share NODES2.
                    ' LocationType 1 marks 0 and 1, set at the web bottom, and LocationType 0 marks
                    ' 2 and 3, set at the waler top.
                    Select Case i2

                        Case 0
                            MyS.Path.AddRange(Node3D.CloneList(NODES))
                            MyS.LocationType = 1
                            Node3D.SetZ(MyS.Path, WALE2webBotZ)
                        Case 1
                            MyS.Path.AddRange(Node3D.CloneList(NODES2))
                            MyS.LocationType = 1
                            Node3D.SetZ(MyS.Path, WALE2webBotZ)
                        Case 2
                            MyS.Path.AddRange(Node3D.CloneList(NODES))
                            MyS.LocationType = 0
                            Node3D.SetZ(MyS.Path, walerTopZ)
                        Case 3
                            MyS.Path.AddRange(Node3D.CloneList(NODES2))
                            MyS.LocationType = 0

                            Node3D.SetZ(MyS.Path, walerTopZ)

                    End Select
                Next
                If v.Stiffeners.Count > 4 Then
                    v.Stiffeners.RemoveRange(4, v.Stiffeners.Count - 4)

                End If
            End If

            ' Welds are recomputed only when asked. The drawing paths are always rebuilt, using
            ' W2's angle (reversed when W2 is not on W1's end vertex) and NODE_Center.
            If OptSetWelds = True Then
                SetRecommendedWeldsOnCornerWaler(v, W2, THETAR, IsOnStartVertex, P3)
            End If
            SetWeldDrawingPathsPlanWaler(v, W2, THETAR, MyI, THETAw2, NODE_Center, P3)

        End Sub


    End Class

End Module
