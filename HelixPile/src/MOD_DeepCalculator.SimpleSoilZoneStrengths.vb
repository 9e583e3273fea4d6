' Builds per-stage soil spring strengths, activation and submergence flags for a wall, and runs
' wave and flood pressure checks plus line-load generation for footing perimeter walls. The two
' spring setup routines follow the same order. They re-zone a fresh boring copy for each stage and
' side, pass it to SetLeftSideSprings and SetRightSideSprings, then mark each node's I/J springs
' active and submerged by comparing node elevation with the stage ground surfaces and water
' levels. The footing routines close the footing outline into a polygon and cast a segment outward
' from each perimeter-wall result point. A point is loaded only when that segment meets the
' outline at the point itself and nowhere else. GeneratePerimeterWallLineLoadsFootings gathers the
' side-wall and optional wave uplift line loads into one list.
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_StageClass
Imports HelixPile.MODwater
Imports HelixPile.MODsoils
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_SuProfile
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Footings
Imports HelixPile.MOD_SoilZone
Imports HelixPile.ModBorings
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_LineLoading
Imports System.Math

Partial Module MOD_DeepCalculator

    Partial Class DeepCalculatorSimple

        ''' <summary>
        ''' Works in three passes over the stages: left-side strengths, right-side strengths, then
        ''' activation and submergence flags. The flag pass needs MyST(i).SurfaceL, SurfaceR and
        ''' Water filled for every stage, and MyW's spring arrays sized for MyW.Nd nodes and every
        ''' stage index.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStrengths_BASE_WithSoilZones(
                                       ByVal MyB1 As Boring,
                                       ByRef MyW As WallResults,
                                       ByRef MyST As List(Of Stage),
                                       ByRef MyGWT As GroundWater,
                                       ByRef MySoils As List(Of Soil),
                                       ByRef UserSoilCode1 As General_SoilCode,
                                       ByRef DS As DesignSection,
                                       ByRef CheckActivationsB As Boolean,
                                       ByRef Windex As Integer,
                                       ByRef Winst As MOD_WallResults.WallInstance,
                                       ByRef Soils As List(Of Soil),
                                       ByRef SUPROFS As List(Of SuProfile))


            Dim i As Integer
            Dim N_i_MAX As Integer = MyST.Count - 1

            'CALCULATE FOR EVERY STAGE AND NODE LEFTWALLSTRENGTHS()
            'CALCULATE FOR EVERY STAGE AND NODE RIGHWALLSTRNENGTHS()
            'THEN CHECK ACTIVATION OF THE WALL ELEMENTS

            Dim BB As New Boring(False, False)
            ' BB is rebuilt from MyB1 before each zoning call, so each stage's zone edits start
            ' from the unmodified boring and don't pile up across stages.
            MyB1.CopyTo(BB, False, False)
            SoilZone.AdjustBoringForZones(BB, 0, Winst.X, MySoils, DS.SoilZones)
            Dim multiplier As Double = 1.0 / DS.ProjectInfo.ConvC
            Dim areaconversion As Double = Math.Pow(DS.ProjectInfo.ConvLD, 2)

            ' Left-side borings are zoned at the wall's own X, so every stage sees the soil zones
            ' as they lie at the wall line.
            For i = 0 To N_i_MAX
                MyB1.CopyTo(BB, False, False)
                SoilZone.AdjustBoringForZones(BB, i, Winst.X, MySoils, DS.SoilZones)
                BB.Nlayers()
                SetLeftSideSprings(BB, i, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, SUPROFS)
            Next i


            For i = 0 To N_i_MAX
                MyB1.CopyTo(BB, False, False)

                ' Right-side borings are zoned at the X of the first right-surface point of each
                ' stage, so a moving excavation face picks up the zones at that stage's face.
                SoilZone.AdjustBoringForZones(BB, i, MyST(i).SurfaceR(0).X, MySoils, DS.SoilZones)
                SetRightSideSprings(BB, i, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, SUPROFS)
            Next i

            For i = 0 To N_i_MAX
                ' L_Max takes the last left-surface point and R_Max the first right-surface point,
                ' which are the surface points these comparisons treat as nearest the wall.
                Dim L_Max As Integer = MyST(i).SurfaceL.GetUpperBound(0)
                Dim R_Max As Integer = 0

                ' Left submergence uses Water.Z and right submergence uses Water.Zexc. With a
                ' custom water surface, both are read off that surface, at the wall X and at the
                ' right-surface X.
                Dim WZw As Double = MyST(i).Water.Z
                Dim WZwExc As Double = MyST(i).Water.Zexc
                If MyST(i).Water.UseCustomSurface Then
                    WZw = MyST(i).Water.CustomSurface.Y_Surface(MyW.RES.X)
                    WZwExc = MyST(i).Water.CustomSurface.Y_Surface(MyST(i).SurfaceR(0).X)
                End If

                For ii = 0 To MyW.Nd
                    If CheckActivationsB = True Then
                        ' These three tests cover all cases: below the surface turns both springs
                        ' on, above turns both off, and a node exactly at surface level turns only
                        ' the J spring on. For example, with EL = 10 and a left surface Y of 10,
                        ' SpLI is off and SpLJ is on for that stage.
                        If MyW.RES.EL(ii) < MyST(i).SurfaceL(L_Max).Y Then
                            MyW.SpLI(ii).IsActive(i) = True
                            MyW.SpLJ(ii).IsActive(i) = True
                        End If
                        If MyW.RES.EL(ii) > MyST(i).SurfaceL(L_Max).Y Then
                            MyW.SpLI(ii).IsActive(i) = False
                            MyW.SpLJ(ii).IsActive(i) = False
                        End If
                        If MyW.RES.EL(ii) = MyST(i).SurfaceL(L_Max).Y Then
                            MyW.SpLI(ii).IsActive(i) = False
                            MyW.SpLJ(ii).IsActive(i) = True
                        End If
                        ' The right side follows the same below/above/equal rule against the first
                        ' right-surface point's Y.
                        If MyW.RES.EL(ii) < MyST(i).SurfaceR(R_Max).Y Then
                            MyW.SpRI(ii).IsActive(i) = True
                            MyW.SpRJ(ii).IsActive(i) = True
                        End If
                        If MyW.RES.EL(ii) > MyST(i).SurfaceR(R_Max).Y Then
                            MyW.SpRI(ii).IsActive(i) = False
                            MyW.SpRJ(ii).IsActive(i) = False
                        End If
                        If MyW.RES.EL(ii) = MyST(i).SurfaceR(R_Max).Y Then
                            MyW.SpRI(ii).IsActive(i) = False
                            MyW.SpRJ(ii).IsActive(i) = True
                        End If
                    End If

                    ' The flags are reset before each test, so a node that was submerged in an
                    ' earlier run is cleared when the water drops. The test is strict, so a node
                    ' exactly at water level counts as dry.
                    MyW.SpLI(ii).IsSubmerged(i) = False
                    MyW.SpLJ(ii).IsSubmerged(i) = False
                    If MyW.RES.EL(ii) < WZw Then
                        MyW.SpLI(ii).IsSubmerged(i) = True
                        MyW.SpLJ(ii).IsSubmerged(i) = True
                    End If

                    MyW.SpRI(ii).IsSubmerged(i) = False
                    MyW.SpRJ(ii).IsSubmerged(i) = False
                    If MyW.RES.EL(ii) < WZwExc Then
                        MyW.SpRI(ii).IsSubmerged(i) = True
                        MyW.SpRJ(ii).IsSubmerged(i) = True
                    End If

                Next


                ' Any exception from the wall-top deactivation is swallowed, and the stage keeps
                ' the flags set above.
                Try
                    'DEACTIVATION OF WALL SPRINGS ABOVE THE CURRENT WALL TOP.
                    If DS.WallElements IsNot Nothing AndAlso DS.WallElements.Count > 0 Then
                        DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(i, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                    End If
                Catch ex As Exception

                End Try

            Next

        End Sub

        ''' <summary>
        ''' Same as the base version, but the borings are equivalent borings built from the first
        ''' layer line for each stage. The left one is taken at the wall X and the right one at the
        ''' stage's first right-surface X.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStrengthsCustomLayerLines_WithSoilZones(
                                              ByVal MyB1 As Boring,
                                              ByRef MyW As WallResults,
                                              ByRef MyST As List(Of Stage),
                                              ByRef MyGWT As GroundWater,
                                              ByRef MySoils As List(Of Soil),
                                              ByRef UserSoilCode1 As General_SoilCode,
                                              ByRef DS As DesignSection,
                                              ByRef CheckActivationsB As Boolean,
                                              ByRef Windex As Integer,
                                              ByRef Winst As MOD_WallResults.WallInstance,
                                              ByRef Soils As List(Of Soil),
                                               ByRef P3 As Project3D_Deep)


            Dim i As Integer
            ' BRIGTH holds each generated equivalent boring, and BLEFT is the working copy that
            ' gets zoned and passed to the spring routines for both sides.
            Dim BLEFT, BRIGTH As New Boring(False, False)
            MyB1.CopyTo(BLEFT, False, False)
            BLEFT.Nlayers()
            Dim N_i_MAX As Integer = MyST.Count - 1

            'CALCULATE FOR EVERY STAGE AND NODE LEFTWALLSTRENGTHS()
            'CALCULATE FOR EVERY STAGE AND NODE RIGHWALLSTRNENGTHS()
            'THEN CHECK ACTIVATION OF THE WALL ELEMENTS

            Dim multiplier As Double = 1.0 / DS.ProjectInfo.ConvC
            Dim areaconversion As Double = Math.Pow(DS.ProjectInfo.ConvLD, 2)

            ' BRIGTH is only a template here, generated for each stage. Each stage copies it into
            ' BLEFT before zoning, so the template stays unchanged.
            For i = 0 To N_i_MAX
                DS.LayerLines(0).GenerateEquivalentBoringAtX(i, MyW.RES.X, DS, BRIGTH, MySoils, P3)
                BRIGTH.CopyTo(BLEFT, False, False)
                SoilZone.AdjustBoringForZones(BLEFT, i, Winst.X, MySoils, DS.SoilZones)
                SetLeftSideSprings(BLEFT, i, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, P3.SuProfiles)
            Next i
            ' Regenerated for each stage at that stage's right-side X.
            For i = 0 To N_i_MAX
                ' The equivalent boring is regenerated at the right-surface X. A stage whose face
                ' has moved therefore reads the layer line at its own face position.
                DS.LayerLines(0).GenerateEquivalentBoringAtX(i, MyST(i).SurfaceR(0).X, DS, BRIGTH, MySoils, P3)
                BRIGTH.CopyTo(BLEFT, False, False)
                SoilZone.AdjustBoringForZones(BLEFT, i, MyST(i).SurfaceR(0).X, MySoils, DS.SoilZones)
                SetRightSideSprings(BLEFT, i, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, P3.SuProfiles)
            Next i

            ' This pass works the same way as the base version. Activation compares node
            ' elevations with the last left-surface and first right-surface Y, and submergence
            ' uses a strict below-water test.
            For i = 0 To N_i_MAX
                Dim L_Max As Integer = MyST(i).SurfaceL.GetUpperBound(0)
                Dim R_Max As Integer = 0

                Dim WZw As Double = MyST(i).Water.Z
                Dim WZwExc As Double = MyST(i).Water.Zexc
                If MyST(i).Water.UseCustomSurface Then
                    WZw = MyST(i).Water.CustomSurface.Y_Surface(MyW.RES.X)
                    WZwExc = MyST(i).Water.CustomSurface.Y_Surface(MyST(i).SurfaceR(0).X)
                End If


                For ii = 0 To MyW.Nd
                    If CheckActivationsB = True Then
                        If MyW.RES.EL(ii) < MyST(i).SurfaceL(L_Max).Y Then
                            MyW.SpLI(ii).IsActive(i) = True
                            MyW.SpLJ(ii).IsActive(i) = True
                        End If
                        If MyW.RES.EL(ii) > MyST(i).SurfaceL(L_Max).Y Then
                            MyW.SpLI(ii).IsActive(i) = False
                            MyW.SpLJ(ii).IsActive(i) = False
                        End If
                        If MyW.RES.EL(ii) = MyST(i).SurfaceL(L_Max).Y Then
                            MyW.SpLI(ii).IsActive(i) = False
                            MyW.SpLJ(ii).IsActive(i) = True
                        End If
                        If MyW.RES.EL(ii) < MyST(i).SurfaceR(R_Max).Y Then
                            MyW.SpRI(ii).IsActive(i) = True
                            MyW.SpRJ(ii).IsActive(i) = True
                        End If
                        If MyW.RES.EL(ii) > MyST(i).SurfaceR(R_Max).Y Then
                            MyW.SpRI(ii).IsActive(i) = False
                            MyW.SpRJ(ii).IsActive(i) = False
                        End If
                        If MyW.RES.EL(ii) = MyST(i).SurfaceR(R_Max).Y Then
                            MyW.SpRI(ii).IsActive(i) = False
                            MyW.SpRJ(ii).IsActive(i) = True
                        End If
                    End If

                    MyW.SpLI(ii).IsSubmerged(i) = False
                    MyW.SpLJ(ii).IsSubmerged(i) = False
                    If MyW.RES.EL(ii) < WZw Then
                        MyW.SpLI(ii).IsSubmerged(i) = True
                        MyW.SpLJ(ii).IsSubmerged(i) = True
                    End If

                    MyW.SpRI(ii).IsSubmerged(i) = False
                    MyW.SpRJ(ii).IsSubmerged(i) = False
                    If MyW.RES.EL(ii) < WZwExc Then
                        MyW.SpRI(ii).IsSubmerged(i) = True
                        MyW.SpRJ(ii).IsSubmerged(i) = True
                    End If

                Next

                Try
                    'DEACTIVATION OF WALL SPRINGS ABOVE THE CURRENT WALL TOP.
                    If DS.WallElements IsNot Nothing Then
                        ' Only a Nothing list is skipped here. With an empty list, WallElements(0)
                        ' throws, the Catch ignores it, and the stage keeps the flags set above.
                        DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(i, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                    End If
                Catch ex As Exception

                End Try


            Next

        End Sub

        ''' <summary>
        ''' Applies wave pressures, through the stage's wave settings, to each perimeter-wall result
        ''' point that nothing else on the footing outline shields. Results are written into DS by
        ''' CalculateWavePressuresSideWalls.
        ''' </summary>
        Public Shared Sub WaveCalculationsFootingSideWalls(
                                                          ByRef MyN As Integer,
                                                          ByRef F As Footing,
                                                          ByRef DS As DesignSection,
                                                          ByRef P3 As Project3D_Deep,
                                                          ByRef tempUserCode As General_SoilCode, ByRef UseStandardFactor As Boolean, ByRef StandardFactor As Double)

            'IF SIDE = 0 PERHAPS ONE SIDE NOT AFFECTED SET ONLY WALL AT 0 WAVE LOADING NOT AT 180
            'MAKE DISTANCE SWEEP ONLY FOR STAGES == WAVE TO SAVE TIME ON FOOTINGS.

            If F.SideWalls.Count = 0 Then Exit Sub
            Dim STG0 As Stage = DS.Stages(MyN)
            Dim FX(), FY() As Double
            ' The footing outline comes back as open coordinate arrays. Repeating the first point
            ' at the end closes the polygon, so the segment test also sees the last-to-first edge.
            F.GenerateCoordinatePath(FX, FY)
            Dim Xmax As Integer = FX.GetUpperBound(0)
            ReDim Preserve FX(Xmax + 1), FY(Xmax + 1)
            FX(Xmax + 1) = FX(0)
            FY(Xmax + 1) = FY(0)

            Mod_Math.RAD(STG0.WaveSettings.AngleWaveDEG)
            Dim FSide As Integer = STG0.WaveSettings.Side

            ' The 500-unit reach makes the probe segment long enough to cross any other part of
            ' the footing outline that lies in the wall's outward direction.
            Dim MAXSweep2 As Double = 500
            Dim iw As Integer = -1
            Dim bisthanwave As Boolean = False

            ' The unfavorable wave factor of the first soil code entry decides bisthanwave: it is
            ' True whenever that factor is not exactly 1.
            If tempUserCode.S(0).ReturnWaveFactorUnfavorable(False, True) <> 1 Then bisthanwave = True

            For Each WW As PerimeterWall In F.SideWalls
                iw += 1

                Dim AngleWRAD As Double = WW.GetAngle

                Dim NP As Integer
                NP = -1
                Dim NVW As Integer = WW.RES.Count - 1
                Dim NVW2 As Integer = WW.RES.Count - 1

                For ii = 0 To NVW2

                    Dim MyW As MOD_WallResults.WallResults = WW.RES.Item(ii)
                    ' The probe direction is the result's local x-axis turned by PI. It is kept in
                    ' 0 to 2PI. For example, an xAxisRAD of 3.5 gives 6.6416, and subtracting 2PI
                    ' leaves 0.3584.
                    Dim VW_RADX As Double = MyW.RES.xAxisRAD + PI
                    If Math.Round(VW_RADX, 4) >= PI * 2 Then VW_RADX += -PI * 2

                    Dim NODES As New List(Of MOD_RC_Slab.Node3D)

                    Dim DeltaX As Double = 0
                    Dim DeltaY As Double = 0
                    ' The first and last results sit on wall corners, so they are nudged 0.0001
                    ' inward along the wall angle. This keeps the probe from starting exactly on a
                    ' vertex shared with the neighbouring wall.
                    If ii = 0 Then
                        DeltaX = 0.0001 * Cos(AngleWRAD)
                        DeltaY = 0.0001 * Sin(AngleWRAD)
                    ElseIf ii = NVW Then
                        DeltaX = -0.0001 * Cos(AngleWRAD)
                        DeltaY = -0.0001 * Sin(AngleWRAD)
                    End If

                    ' The segment starts 0.1 behind the point, so it always crosses the wall's own
                    ' edge. That crossing is the common point removed just below.
                    Dim ax As Double = MyW.RES.x - 0.1 * Cos(VW_RADX) + DeltaX
                    Dim ay As Double = MyW.RES.y - 0.1 * Sin(VW_RADX) + DeltaY
                    Dim bx As Double = MyW.RES.x + MAXSweep2 * Cos(VW_RADX)
                    Dim by As Double = MyW.RES.y + MAXSweep2 * Sin(VW_RADX)

                    ' If the segment meets nothing at all, this point gets no wave pressure
                    ' either.
                    If Path_Segment_Intersect_List(FX, FY, ax, ay, bx, by, NODES) = True Then

                        Dim p0 As New MOD_RC_Slab.Node3D With {.X = MyW.RES.x, .Y = MyW.RES.y}
                        'EXCLUDE ONLY COMMON POINTS.
                        NodeListRemoveMatchingPlanNodes(NODES, p0)
                        ' At an end result, a single leftover node that matches the point in plan
                        ' through NodeMatchesToPlan(p0, 3) is the corner the nudge moved off, so
                        ' it is discarded as well.
                        If NODES.Count = 1 Then
                            If ii = 0 Or ii = NVW Then
                                Dim aa As MOD_RC_Slab.Node3D = NODES(0)
                                p0 = New MOD_RC_Slab.Node3D With {.X = MyW.RES.x, .Y = MyW.RES.y}
                                If aa.NodeMatchesToPlan(p0, 3) Then
                                    NODES.Clear()
                                End If
                            End If
                        End If


                        ' Zero remaining nodes means the outward segment leaves the footing
                        ' without meeting another edge, so the point faces open water.
                        If NODES.Count = 0 Then

                            'DO CALCULATIONS
                            'OVERWRITES TO DS.
                            Dim myXMLResult As New MOD_XmlResults.MyXML_Result
                            Try
                                ' Exceptions are caught per point, so one failing result does not
                                ' stop the rest of the walls.
                                STG0.WaveSettings.CalculateWavePressuresSideWalls(MyN, DS, myXMLResult, MyW,
                                                                                      P3, bisthanwave, tempUserCode, UseStandardFactor, StandardFactor)
                            Catch ex As Exception
                                iw = iw
                            End Try

                        End If
                    End If
                Next


            Next

        End Sub

        ''' <summary>
        ''' Does the same outline-shielding test as the wave routine, but applies flood pressures
        ''' from the flood load calculator. The probe reach depends on the footing width across the
        ''' flow.
        ''' </summary>
        Public Shared Sub FlowCalculationsFooringSideWalls(
                                                          ByRef MyN As Integer,
                                                          ByRef F As Footing,
                                                          ByRef DS As DesignSection,
                                                          ByRef tempUserCode As General_SoilCode, ByRef UseStandardFactor As Boolean, ByRef StandardFactor As Double)

            'IF SIDE = 0 PERHAPS ONE SIDE NOT AFFECTED SET ONLY WALL AT 0 WAVE LOADING NOT AT 180
            'MAKE DISTANCE SWEEP ONLY FOR STAGES == WAVE TO SAVE TIME ON FOOTINGS.
            'ONLY CHECK PERIMETER WALLS FOR HORIZON.

            If F.SideWalls.Count = 0 Then Exit Sub
            Dim STG0 As Stage = DS.Stages(MyN)

            Dim FX(), FY() As Double
            F.GenerateCoordinatePath(FX, FY)
            Dim Xmax As Integer = FX.GetUpperBound(0)
            ReDim Preserve FX(Xmax + 1), FY(Xmax + 1)
            FX(Xmax + 1) = FX(0)
            FY(Xmax + 1) = FY(0)

            Dim F_RAD As Double = Mod_Math.RAD(STG0.WaveSettings.AngleWaveDEG)
            Dim FSide As Integer = STG0.WaveSettings.Side
            ' Side 2 overrides the wave angle and fixes the flow direction at PI.
            If FSide = 2 Then F_RAD = PI

            Dim MAXSweep2 As Double = 500

            Dim iw As Integer = -1

            Dim bisrectFlows As Boolean = False
            Dim ShapeCode As Integer = 0
            Dim Bx, By, r As Double
            Dim bladex As Double = F.By
            Dim shape As Integer = F.Shape
            ' ShapeCode, Bx and bisrectFlows describe the footing to the flood calculator: 4 for
            ' circular, 8 for octagonal or hexagonal, 0 otherwise. Bx is the width across the
            ' flow.
            Select Case shape
                Case 1 'Circular
                    ShapeCode = 4
                    Bx = F.r * 2
                Case 3, 4 'Octa, Hexa
                    ShapeCode = 8
                    Bx = F.r * 2

                Case 0, 2 'rectangular, thinwall

                    ShapeCode = 0
                    ' THINK is the footing rotation relative to the flow direction, both in
                    ' radians.
                    Dim THINK As Double = RAD(F.THETA) - F_RAD
                    ' Bx is the footing plan width projected across the flow. For example, with
                    ' F.Bx = 2, F.By = 6 and THINK = 0, Bx = 6 and the other projection is 2, so
                    ' bisrectFlows is False. At THINK = 90° the widths swap and bisrectFlows
                    ' becomes True.
                    Bx = Abs(F.Bx * Sin(THINK)) + Abs(F.By * Cos(THINK))
                    If Abs(F.Bx * Cos(THINK)) + Abs(F.By * Sin(THINK)) > Bx Then
                        bisrectFlows = True
                    Else
                        bisrectFlows = False
                    End If

                Case Else

                    ShapeCode = 0
                    Dim THINK As Double = RAD(F.THETA) - F_RAD
                    Bx = Abs(F.Bx * Sin(THINK)) + Abs(F.By * Cos(THINK))
                    If Abs(F.Bx * Cos(THINK)) + Abs(F.By * Sin(THINK)) > Bx Then
                        bisrectFlows = True
                    Else
                        bisrectFlows = False
                    End If

            End Select

            ' The value passed as By is five times the width across the flow.
            By = 5 * Bx
            ' The probe reaches only half the width across the flow, so only outline edges within
            ' that distance can shield a point.
            MAXSweep2 = Bx / 2

            For Each WW As PerimeterWall In F.SideWalls
                iw += 1

                For Each VWOb In WW.RES

                    Dim VW_RADX As Double = VWOb.RES.xAxisRAD + PI
                    If Math.Round(VW_RADX, 4) >= PI * 2 Then VW_RADX += -PI * 2

                    Dim NODES As New List(Of MOD_RC_Slab.Node3D)

                    ' Unlike the wave routine, corner results are not nudged and a single leftover
                    ' corner node is not cleared, so corner points are loaded only if no other
                    ' node remains.
                    Dim ax As Double = VWOb.RES.x - 0.1 * Cos(VW_RADX)
                    Dim ay As Double = VWOb.RES.y - 0.1 * Sin(VW_RADX)
                    Dim bx2 As Double = VWOb.RES.x + MAXSweep2 * Cos(VW_RADX)
                    Dim by2 As Double = VWOb.RES.y + MAXSweep2 * Sin(VW_RADX)

                    If Path_Segment_Intersect_List(FX, FY, ax, ay, bx2, by2, NODES) = True Then

                        Dim p0 As New MOD_RC_Slab.Node3D With {.X = VWOb.RES.x, .Y = VWOb.RES.y}
                        'EXCLUDE ONLY COMMON POINTS.
                        NodeListRemoveMatchingPlanNodes(NODES, p0)

                        If NODES.Count = 0 Then

                            'DO CALCULATIONS
                            'OVERWRITES TO DS.
                            Dim myXMLResult As New MOD_XmlResults.MyXML_Result
                            Try

                                ' The flood calculator receives the first soil code entry, the
                                ' shape data worked out above and the flow angle. Its failures are
                                ' swallowed for each point.
                                MOD_FloodLoads.FloodLoadCalculatorASCE7.CalculateFloodPressuresOnWallResults(DS, MyN, VWOb, tempUserCode.S(0), UseStandardFactor, StandardFactor,
                                                                                                     False, True, myXMLResult,
                                                                                                     ShapeCode, Bx, By, F_RAD, bisrectFlows)

                            Catch ex As Exception
                                iw = iw
                            End Try

                        End If
                    End If
                Next


            Next

        End Sub

        ''' <summary>
        ''' Returns all perimeter-wall line loads for footing F across the design stages. The list
        ''' is empty when OptAddOnlyIfWaveFloodLoads is set and no stage has wave or flood loading.
        ''' </summary>
        Public Shared Function GeneratePerimeterWallLineLoadsFootings(ByRef F As Footing,
                                                                     ByRef DS As DesignSection, OptAddOnlyIfWaveFloodLoads As Boolean, OptAddWaveUpliftLoads As Boolean) As List(Of LinearLoad)
            Dim Loads As New List(Of LinearLoad)
            Dim NSTG As Integer = DS.GetNumberOfStages()
            If OptAddOnlyIfWaveFloodLoads Then
                Dim HasWaveFloodLoads As Boolean = False
                ' The loop runs up to NSTG inclusive, so DS.Stages must hold an entry at index
                ' NSTG.
                For Ni = 0 To NSTG
                    ' A stage counts as loaded when its wave DesignMethod or flood CalculationMode
                    ' is above zero. A single such stage is enough to go on.
                    If DS.Stages(Ni).WaveSettings.DesignMethod > 0 Or DS.Stages(Ni).FloodSettings.CalculationMode > 0 Then
                        HasWaveFloodLoads = True
                    End If
                Next
                If HasWaveFloodLoads = False Then Return Loads
            End If

            ' Each side wall's loads are generated with its index in F.SideWalls. A Nothing result
            ' adds no loads.
            For i = 0 To F.SideWalls.Count - 1
                Dim tempload As List(Of LinearLoad) = GeneratePerimeterWallLineLoads(F.SideWalls(i), NSTG, F, i)
                If tempload IsNot Nothing Then Loads.AddRange(tempload)
            Next

            If OptAddWaveUpliftLoads Then
                ' WaveUpliftRunTime is cleared first, so after this call it holds only the uplift
                ' loads made now. It stays empty when the generator returns Nothing.
                F.RES.WaveUpliftRunTime.Clear()
                Dim tempload As List(Of LinearLoad) = GenerateWaveUpliftWallLineLoadsFooting(F, DS)
                If tempload IsNot Nothing Then
                    Loads.AddRange(tempload)
                    F.RES.WaveUpliftRunTime.AddRange(tempload)
                End If
            End If


            ' The returned list holds the side-wall loads first, then the uplift loads when those
            ' are requested.
            Return Loads

        End Function

    End Class

End Module
