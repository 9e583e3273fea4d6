' Computes flood-flow drag pressures and debris-damming pressures along walls, wall result lines
' and piles, and writes each calculation step to a report object as it goes. The three entry
' routines follow the same path. Each takes water and ground levels at the element, gets a maximum
' velocity from GetFloodVelocityMax, shapes a velocity profile over depth, and turns velocity into
' pressure with WaterDragPressure using a chosen drag coefficient. It then adds a debris-damming
' share scaled by Ccx_DebrisDamningClosureRatio and stores factored values into the result arrays
' for the stage index. FloodAnalysisSettings holds the choices that steer every branch, and can
' clone itself, persist to XML and rescale its units; the remaining functions are formula and
' table look-ups.
Imports System.Xml

Module MOD_FloodLoads
    ''' <summary>
    ''' Holds only shared routines and no fields, so every input comes through parameters, the
    ''' design section and the stage's FloodSettings, and every output goes to the passed result
    ''' object and report.
    ''' </summary>
    Public Class FloodLoadCalculatorASCE7 'Hurricane Surge Guide VAriables Used
        ''' <summary>
        ''' Fills flow and debris pressures for wall Windex at stage MyN into Wres, using the wall's
        ''' x position and the stage's water and ground levels on the loaded side. Wave mode adds
        ''' into uWaveL or uWaveR; stand-alone mode assigns uFlowL or uFlowR. Only elevations
        ''' between ground and water are written, and nothing is written when the water is at or
        ''' below ground.
        ''' </summary>
        Public Shared Sub CalculateFloodPressuresOnWallSide(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef Windex As Integer _
                                                        , ByRef Wres As MOD_WallResults.WallResults, ByRef tempCASE As MOD_SoilCodes.SoilCodeCase _
                                                          , ByRef WSEC() As MOD_Walls.Wall _
                                                          , ByVal Standardize As Boolean, ByVal StandardFactor As Double _
                                                          , ByVal AddToWavePressures As Boolean _
                                                          , ByVal DoNotAmplifyFlowLoads As Boolean _
                                                          , ByRef MyXML As MOD_XmlResults.MyXML_Result _
                                                          )
            'DETERMINE SURGE TO APPLY

            '   below is a hack only to get a sense for loading
            Dim myStage As MOD_StageClass.Stage = DS.Staging(Windex).S(MyN)
            ' The wall's X is the station where water and ground are sampled; when the wall uses
            ' RT_Wal, the smallest of its X values replaces it before the levels are read.
            Dim xWall As Double = DS.Staging(Windex).MyWall.X
            ' Keeps -1 (left) only when WallSideMode is none of the three recognised values;
            ' otherwise the Select below sets it.
            Dim myFloodLoadSide As Integer = -1  'calculated below 1 = right side, -1 = left side, 0 is center not considered
            Dim IsCoastal As Boolean = myStage.FloodSettings.IsCoastal
            ' Base load factor for flow pressures from the soil code case, chosen by coastal or
            ' non-coastal flooding; the debris term later reuses the same value.
            Dim FactorLoadFlood As Double = tempCASE.ReturnFloodWallFactor(IsCoastal, True)

            ' Standardize divides the factor back out, e.g. a factor of 1.6 with StandardFactor
            ' 1.6 gives 1.0. The DoNotAmplifyFlowLoads test runs second, so it forces 1 whatever
            ' Standardize did; swapping the two lines would let Standardize rescale the forced
            ' value.
            If Standardize Then FactorLoadFlood = FactorLoadFlood * (1 / StandardFactor)
            If DoNotAmplifyFlowLoads Then FactorLoadFlood = 1

            ' Auto follows the stage's DR_Side and treats a DR_Side of 0 as the left side.
            Select Case myStage.FloodSettings.WallSideMode
                Case MOD_FloodLoads.FloodAnalysisSettings.WallSide_Auto
                    myFloodLoadSide = myStage.DR_Side
                    If myStage.DR_Side = 0 Then myFloodLoadSide = -1
                Case MOD_FloodLoads.FloodAnalysisSettings.WallSide_Left
                    myFloodLoadSide = -1
                Case MOD_FloodLoads.FloodAnalysisSettings.WallSide_Right
                    myFloodLoadSide = 1
            End Select

            ' Must run before the water-level read below, because GetLeftRightWaterElev samples at
            ' xWall.
            If DS.Staging(Windex).MyWall.UseRT_Wall = True Then
                xWall = Mod_Math.Array_FindMin(DS.Staging(Windex).RT_Wal.X)
            End If
            Dim WLleft As Double, WLright As Double, WLwork As Double, ELsurface As Double
            ' Both levels come back by reference; only the one on the chosen side is used
            ' afterwards.
            myStage.GetLeftRightWaterElev(WLleft, WLright, xWall)
            ' Picks water and ground on the loaded side. A side value other than -1 or 1 leaves
            ' WLwork and ELsurface at 0, so the depth test below fails and no pressure is written.
            If myFloodLoadSide = -1 Then
                WLwork = WLleft
                ELsurface = myStage.GetSurfaceELleft
            ElseIf myFloodLoadSide = 1 Then
                WLwork = WLright
                ELsurface = myStage.GetSurfaceELright
            End If
            ' Flow loads exist only while water stands above ground; dWater is then the positive
            ' flood depth used for velocity, drag coefficient and debris steps. Example: water
            ' 12.0 and ground 5.0 give dWater 7.0.
            If WLwork > ELsurface Then
                Dim dWater As Double = WLwork - ELsurface


                MyXML.Add_SimpleText("Calculate water flow flood pressures on wall " & Windex & " at stage " & DS.Staging(0).S(MyN).Name)

                MyXML.Add_SimpleEqual("EL", "water", Math.Round(WLwork, 3), DS.ProjectInfo.UnitL)
                MyXML.Add_SimpleEqual("EL", "ground", Math.Round(ELsurface, 3), DS.ProjectInfo.UnitL)
                MyXML.Add_TwoParameterSubtract("d", "f", "EL", "water", "EL", "ground", Math.Round(dWater, 3), DS.ProjectInfo.UnitL)

                ' Returns 0 when the calculation mode is neither ASCE 7-22 nor user velocity,
                ' which makes every drag and debris pressure below zero while the report still
                ' records the steps.
                Dim VelocityMAX As Double = GetFloodVelocityMax(myStage.FloodSettings, dWater, DS.ProjectInfo, MyXML)

                '### Now calculate at wall results level
                'calculate velocity profile with depth
                Dim ELmax As Double = Wres.RES.EL.GetUpperBound(0)
                ' One slot per result elevation in Wres.RES.EL; entries outside the submerged band
                ' keep their default 0, which the debris and storage loops rely on.
                Dim velocity(ELmax) As Double
                Dim PressureStatic(ELmax) As Double
                ' VelocityBase is the velocity at ground and VelocityMAX the velocity at the water
                ' surface; points between are interpolated by Find_VALinBetweenX. Equal keeps both
                ' the same, triangular sets the base to 0, and trapezoidal sets it to VbasePercent
                ' of the maximum. For example, 75 percent of 8 gives 6 at ground and 7 at
                ' mid-depth. An unrecognised distribution value keeps the equal profile and writes
                ' no report line.
                Dim VelocityBase As Double = VelocityMAX
                Dim VelocityUnit As String = DS.ProjectInfo.UnitL & "/sec"
                Select Case myStage.FloodSettings.WaterVelocityDistribution
                    Case MOD_FloodLoads.FloodAnalysisSettings.WATERV_EQUAL
                        Call MyXML.Add_SimpleEqual("v", "base", Math.Round(VelocityBase, 3), VelocityUnit & " water flow velocity assumed equal for all water column")
                    Case MOD_FloodLoads.FloodAnalysisSettings.WATER_TRIANG
                        VelocityBase = 0
                        Call MyXML.Add_SimpleEqual("v", "base", "0", " water flow velocity assumed zero at base per user selection")
                    Case MOD_FloodLoads.FloodAnalysisSettings.WATER_TRAP
                        VelocityBase = myStage.FloodSettings.VbasePercent * VelocityMAX / 100
                        Call MyXML.Add_TwoParameterMultiply("v", "base", Math.Round(myStage.FloodSettings.VbasePercent, 3) & "%", "", "v", "max", Math.Round(VelocityBase, 3), " base velocity set as percent from max")
                End Select

                ' Both start at 2.0. The first is kept when DragCoefficientMode matches none of
                ' the cases; the second fills the AUTO array for points that do not take the
                ' wall-type value.
                Dim WaterDragCoefficient As Double = 2.0 'typical used
                Dim LinearStructureDragCoefficient As Double = 2.0 'typical used
                Dim WaterGamma As Double = DS.Water(0).g
                Select Case myStage.FloodSettings.DragCoefficientMode
                    Case FloodAnalysisSettings.DragCoefficient_LinearStructure
                        ' Plan dimension chosen from the design section's ShapeType. Any other
                        ' ShapeType keeps 1000, which, divided by a flood depth up to about 8.3,
                        ' gives a ratio of at least 120 and so the upper coefficient 2.0.
                        Dim Criteria_Structure_Dimension As Double = 1000  'large
                        Select Case DS.ShapeType
                            Case 1
                                Criteria_Structure_Dimension = DS.ExcavationLength
                            Case 2
                                Criteria_Structure_Dimension = 2 * DS.MyWall(0).X
                            Case 3
                                Criteria_Structure_Dimension = 2 * DS.ExcavationLength
                        End Select
                        ' The ratio of plan dimension to flood depth sets the coefficient between
                        ' 1.25 and 2.0, e.g. ExcavationLength 60 with dWater 2 gives a ratio of 30
                        ' and a coefficient of 1.375.
                        WaterDragCoefficient = DragCoefficientRectlinearStructures(Criteria_Structure_Dimension, dWater)
                        Call MyXML.Add_SimpleEqual("c", "d", Math.Round(WaterDragCoefficient, 3), " drag coefficient for linear structure")
                    Case FloodAnalysisSettings.DragCoefficient_User
                        WaterDragCoefficient = myStage.FloodSettings.Cd
                        Call MyXML.Add_SimpleEqual("c", "d", Math.Round(WaterDragCoefficient, 3), " user defined drag coefficient")
                    Case FloodAnalysisSettings.DragCoefficient_AUTO
                        'pile type - gets computed in pile depth loop
                End Select

                ' AUTO builds a coefficient per elevation. Every point starts at the linear value,
                ' submerged points then take the wall-type value, and with UseElPass set some
                ' submerged points go back to the linear value. The pressure loop reads this
                ' per-point array instead of the single coefficient used in the other modes.
                If myStage.FloodSettings.DragCoefficientMode = FloodAnalysisSettings.DragCoefficient_AUTO Then
                    Dim DraoForLinear(ELmax) As Double
                    Call MyXML.Add_SimpleEqual("c", "d.linear", Math.Round(LinearStructureDragCoefficient, 3), " for a linear structure")
                    Call Mod_Math.ArraySetVal(DraoForLinear, LinearStructureDragCoefficient)
                    'for first pass, assume steel piles with WT
                    For i As Integer = 0 To ELmax
                        If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then
                            ' Evaluated once per submerged point with identical arguments, so
                            ' every submerged point gets the same value; passing False means a
                            ' WallType 0 wall keeps the default 2.0.
                            DraoForLinear(i) = GetDragCoefficientWallType(WSEC(DS.Staging(Windex).MyWall.MyWallIndex), DS.ProjectInfo, False)
                        End If
                    Next
                    'adjust for any non typical elements
                    If DS.Staging(Windex).MyWall.UseElPass Then 'planar geometry with EL pass set up
                        ' This pass must come after the wall-type pass, since it overwrites some
                        ' of those values with the linear coefficient.
                        For i As Integer = 0 To ELmax
                            If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then 'IN PILE PRESSURES
                                If Wres.RES.EL(i) > CDbl(DS.Staging(Windex).MyWall.UseElPass) Then 'then pile must be inserted between, otherwise, flow is around wall same as wall type
                                    DraoForLinear(i) = LinearStructureDragCoefficient
                                End If
                            End If
                        Next
                    End If
                    ' compute pressures
                    For i As Integer = 0 To ELmax
                        If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then 'IN PILE PRESSURES
                            ' Interpolates between (ground, VelocityBase) and (water,
                            ' VelocityMAX); e.g. ground 5, water 12, base 6 and max 8 give 7 at
                            ' elevation 8.5.
                            velocity(i) = Mod_Math.Find_VALinBetweenX(Wres.RES.EL(i), ELsurface, VelocityBase, WLwork, VelocityMAX)
                            ' Each call also adds this point's velocity and pressure to the report
                            ' when the velocity is not zero.
                            PressureStatic(i) = WaterDragPressure(DS.ProjectInfo, velocity(i), DraoForLinear(i), WaterGamma, MyXML, Wres.RES.EL(i))
                        End If
                    Next
                Else
                    For i As Integer = 0 To ELmax
                        If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then 'IN PILE PRESSURES
                            velocity(i) = Mod_Math.Find_VALinBetweenX(Wres.RES.EL(i), ELsurface, VelocityBase, WLwork, VelocityMAX)
                            PressureStatic(i) = WaterDragPressure(DS.ProjectInfo, velocity(i), WaterDragCoefficient, WaterGamma, MyXML, Wres.RES.EL(i))
                        End If
                    Next
                End If

                ' Gap between wall elements, spacing S less Swater, never negative; a zero gap
                ' skips debris damming entirely and leaves PressureDebrisDam all zero.
                Dim ClearDistance As Double = ReturnClearDistance(WSEC(DS.Staging(Windex).MyWall.MyWallIndex))
                Dim CdebrisDamCoeff As Double
                Dim PressureDebrisDam(ELmax) As Double
                ' Debris takes the same load factor as flow, so both terms scale together in the
                ' stored totals.
                Dim FactorLoadDebris As Double = FactorLoadFlood

                If ClearDistance > 0 Then
                    '## NOTE that all other factors have been accounted for under the coastal flood hazard analyses
                    '## because are are including a dam at the base of the water with the pressures of the wall, includign all coastal hazard
                    '## debris factors are now applied as additional pressures, but other impacts like waves and damming loads are applied on the resistance side
                    '## Currently loads are g+p or in LRFD, 1.2 g + 1.6 P.  In the approach above this additional load will simply apply in the same ratio
                    Call MyXML.Add_SimpleEqual("clear", "distance", Math.Round(ClearDistance, 3), DS.ProjectInfo.UnitL & " between wall elements")

                    ' Closure ratio 0.7 for gaps up to the first limit, 0 from the second limit,
                    ' interpolated in between.
                    CdebrisDamCoeff = Ccx_DebrisDamningClosureRatio(ClearDistance, DS.ProjectInfo, MyXML)
                    ' Debris acts from DebrisTopElev up to the water. Full-height mode starts at
                    ' ground; user height is measured down from the water and clamped to ground.
                    ' For example, water 12, ground 5 and height 3 give 9, while height 10 gives
                    ' 2, which is raised to 5.
                    Dim DebrisTopElev As Double = ELsurface
                    Select Case myStage.FloodSettings.DebrisDamningHeightMode
                        Case MOD_FloodLoads.FloodAnalysisSettings.DebrisHeight_USER
                            DebrisTopElev = WLwork - myStage.FloodSettings.DebrisHeightUser
                            Call MyXML.Add_SimpleEqual("H", "debris", Math.Round(myStage.FloodSettings.DebrisHeightUser, 3), DS.ProjectInfo.UnitL & " below water table")
                            DebrisTopElev = Math.Max(DebrisTopElev, ELsurface)
                            Call MyXML.Add_TwoParameterSubtract("EL", "debris", "EL", "water", "H", "debris", Math.Round(DebrisTopElev, 3), DS.ProjectInfo.UnitL & " but not smaller than ground EL")
                        Case Else
                            Call MyXML.Add_SimpleEqual("EL", "debris", Math.Round(DebrisTopElev, 3), DS.ProjectInfo.UnitL & " at ground elevation")
                    End Select

                    ' This 2 goes into the Cd position of WaterDragPressure, so each debris
                    ' pressure is the flow drag pressure at that point recomputed with coefficient
                    ' 2.
                    Dim VelocityDebris As Double = 2
                    'assume debris velocity constant is 2 ft/sec/sec
                    For i As Integer = 0 To ELmax 'IN PILE PRESSURES
                        If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= DebrisTopElev Then
                            ' Scaled by the closure ratio and by gap over wall spacing, e.g. drag
                            ' 0.124 with Ccx 0.7, gap 6 and S 8 gives 0.124 × 0.7 × 6 / 8 = 0.065.
                            ' velocity(i) is already filled here because DebrisTopElev is never
                            ' below ELsurface.
                            PressureDebrisDam(i) = WaterDragPressure(DS.ProjectInfo, velocity(i), VelocityDebris, WaterGamma, MyXML, Wres.RES.EL(i)) * CdebrisDamCoeff * ClearDistance / WSEC(DS.Staging(Windex).MyWall.MyWallIndex).S
                            Call MyXML.Add_FractionTwoByOne("p", "debris.EL" & Math.Round(Wres.RES.EL(i), 3), "p", "flow.EL" & Math.Round(Wres.RES.EL(i), 3), "", "clear.distance C", "cx", "", "Wall", "spacing", "", Math.Round(PressureDebrisDam(i), DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " adjusted for wall spacing")
                        End If
                    Next
                End If

                ' Wave mode adds into uWaveL or uWaveR, so existing wave pressures for stage MyN
                ' are kept. The stand-alone branch assigns uFlowL or uFlowR, replacing earlier
                ' values at submerged points. Points outside the band are untouched in both cases.
                If AddToWavePressures = True Then
                    If myFloodLoadSide = -1 Then
                        MyXML.Add_SimpleText("Water flow pressures and impact added to wave pressures on left side.")
                        MyXML.Add_TwoParameterAdd("u", "wave.L", "add m x p", "water.flow", "FS.debris p", "debris", " typical equation", "")
                        MyXML.Add_SimpleEqual("m", "", Math.Round(FactorLoadFlood, 3), " factor on flow pressures")
                        MyXML.Add_SimpleEqual("FS", "debris", Math.Round(FactorLoadDebris, 3), " load factor on debris")
                        MyXML.Add_SimpleText("If using an LRFD combination these loads will be multiplied in the beam analysis or other parts of the calculation")
                        For i As Integer = 0 To ELmax
                            If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then
                                ' Total is flow × factor plus debris × factor, e.g. 0.124 × 1.2 +
                                ' 0.065 × 1.2 = 0.227, added to the wave value already stored.
                                Wres.uWaveL(i, MyN) += PressureStatic(i) * FactorLoadFlood + PressureDebrisDam(i) * FactorLoadDebris
                            End If
                        Next
                    ElseIf myFloodLoadSide = 1 Then
                        MyXML.Add_SimpleText("Water flow pressures added to wave pressures on right side.")
                        MyXML.Add_TwoParameterAdd("u", "wave.R", "add m x p", "water.flow", "FS.debris p", "debris", " typical equation", "")
                        MyXML.Add_SimpleEqual("m", "", Math.Round(FactorLoadFlood, 3), " factor on flow pressures")
                        MyXML.Add_SimpleEqual("FS", "debris", Math.Round(FactorLoadDebris, 3), " load factor on debris")
                        MyXML.Add_SimpleText("If using an LRFD combination these loads will be multiplied in the beam analysis or other parts of the calculation")
                        For i As Integer = 0 To ELmax
                            If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then
                                Wres.uWaveR(i, MyN) += PressureStatic(i) * FactorLoadFlood + PressureDebrisDam(i) * FactorLoadDebris
                            End If
                        Next
                    End If
                Else 'not added to wave pressures - present as stand alone
                    If myFloodLoadSide = -1 Then
                        MyXML.Add_SimpleText("Water flow pressures and impact added on left side.")
                        MyXML.Add_TwoParameterAdd("u", "flow.L", "m x p", "water.flow", "FS.debris p", "debris", " typical equation", "")
                        MyXML.Add_SimpleEqual("m", "", Math.Round(FactorLoadFlood, 3), " factor on flow pressures")
                        MyXML.Add_SimpleEqual("FS", "debris", Math.Round(FactorLoadDebris, 3), " load factor on debris")
                        MyXML.Add_SimpleText("If using an LRFD combination these loads will be multiplied in the beam analysis or other parts of the calculation")
                        For i As Integer = 0 To ELmax
                            If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then
                                Wres.uFlowL(i, MyN) = PressureStatic(i) * FactorLoadFlood + PressureDebrisDam(i) * FactorLoadDebris
                            End If
                        Next
                    ElseIf myFloodLoadSide = 1 Then
                        MyXML.Add_SimpleText("Water flow pressures and impact added on right side.")
                        MyXML.Add_TwoParameterAdd("u", "flow.R", "m x p", "water.flow", "FS.debris p", "debris", " typical equation", "")
                        MyXML.Add_SimpleEqual("m", "", Math.Round(FactorLoadFlood, 3), " factor on flow pressures")
                        MyXML.Add_SimpleEqual("m", "", Math.Round(FactorLoadFlood, 3), " ")
                        MyXML.Add_SimpleEqual("FS", "debris", Math.Round(FactorLoadDebris, 3), " load factor on debris")
                        MyXML.Add_SimpleText("If using an LRFD combination these loads will be multiplied in the beam analysis or other parts of the calculation")
                        For i As Integer = 0 To ELmax
                            If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then
                                Wres.uFlowR(i, MyN) = PressureStatic(i) * FactorLoadFlood + PressureDebrisDam(i) * FactorLoadDebris
                            End If
                        Next
                    End If

                End If
                ' dWater is positive inside this block, so only the impact mode decides here; the
                ' call writes to the stage's own report object, not to MyXML.
                If myStage.FloodSettings.DebrisImpactMode > MOD_FloodLoads.FloodAnalysisSettings.DebrisMode_None And dWater > 0 Then
                    Call AdjustVesselImpactLoad(myStage.FloodSettings, dWater, Windex, DS, MyN, myFloodLoadSide, myStage.MyXML)
                End If

            End If
        End Sub
        ''' <summary>
        ''' Runs the same flow and debris pipeline at one result line located at Wres.RES.x for
        ''' stage DS.Stages(MyN). The drag dimension, concrete shape, clear distance and flow
        ''' direction come from the caller instead of from a wall. The side stays -1 throughout, so
        ''' results land in uWaveL or uFlowL only. Velocities are reduced by the cosine of the angle
        ''' between flow and the line's axis, and nothing is computed when that cosine is negative.
        ''' </summary>
        Public Shared Sub CalculateFloodPressuresOnWallResults(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer _
                                              , ByRef Wres As MOD_WallResults.WallResults, ByRef tempCASE As MOD_SoilCodes.SoilCodeCase _
                                              , ByVal Standardize As Boolean, ByVal StandardFactor As Double _
                                              , ByVal AddToWavePressures As Boolean _
                                              , ByVal DoNotAmplifyFlowLoads As Boolean _
                                              , ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef ShapeType As Integer _
                                              , ByRef StructureWidth As Double, ByRef ClearDistanceBetweenElements As Double _
                                              , ByRef FlowDirectionRAD As Double, ByRef LongDirectionToFlow As Boolean)
            ' Cosine of the difference between flow direction and xAxisRAD, both in radians. A 30
            ' degree difference gives 0.866, and because pressure goes with velocity squared the
            ' pressures drop to about 0.75 of the head-on value. Exactly 90 degrees gives about 0,
            ' which still passes the test below and yields near-zero pressures.
            Dim flowFactor As Double = Math.Cos(FlowDirectionRAD - Wres.RES.xAxisRAD) 'reduces maximum velocity due to flow direction angle
            'incident angle between 0 and 1, 1 = perpendicular, 0 = parallel.  ASCE7-16 does not account for this, nor does FEMA, but code should.
            If flowFactor >= 0 Then 'otherwise flow is away from wall and does not load. (is it possible to calculate the suction from draft skew????)

                'DETERMINE SURGE TO APPLY
                '   below is a hack only to get a sense for loading
                Dim myStage As MOD_StageClass.Stage = DS.Stages(MyN)
                Dim xWall As Double = Wres.RES.x
                ' Nothing below reassigns this, so the left-side branches are the ones taken in
                ' this routine.
                Dim myFloodLoadSide As Integer = -1  'calculated below 1 = right side, -1 = left side, 0 is center not considered
                Dim IsCoastal As Boolean = myStage.FloodSettings.IsCoastal
                Dim FactorLoadFlood As Double = tempCASE.ReturnFloodWallFactor(IsCoastal, True)

                If Standardize Then FactorLoadFlood = FactorLoadFlood * (1 / StandardFactor)
                If DoNotAmplifyFlowLoads Then FactorLoadFlood = 1

                Dim WLleft, WLright, WLwork, ELsurface As Double
                ' Water is sampled once at xWall and used for both sides; ground comes from the
                ' surface without walls at the same x.
                WLleft = MODwater.Y_water(MyN, myStage.Water, xWall, xWall)
                WLright = WLleft
                ELsurface = MOD_SVE.Y_SurfaceNoWalls(xWall, myStage)

                ' With the side fixed at -1, this takes WLleft.
                If myFloodLoadSide = -1 Then
                    WLwork = WLleft
                ElseIf myFloodLoadSide = 1 Then
                    WLwork = WLright
                End If
                If WLwork > ELsurface Then
                    Dim dWater As Double = WLwork - ELsurface
                    MyXML.Add_SimpleText("Calculate water flow flood pressures on wall results x " &
                                         Wres.RES.x & " at stage " & DS.Stages(MyN).Name)

                    MyXML.Add_SimpleEqual("EL", "water", Math.Round(WLwork, 3), DS.ProjectInfo.UnitL)
                    MyXML.Add_SimpleEqual("EL", "ground", Math.Round(ELsurface, 3), DS.ProjectInfo.UnitL)
                    MyXML.Add_TwoParameterSubtract("d", "f", "EL", "water", "EL", "ground", Math.Round(dWater, 3), DS.ProjectInfo.UnitL)

                    Dim VelocityMAX As Double = GetFloodVelocityMax(myStage.FloodSettings, dWater, DS.ProjectInfo, MyXML)

                    '### Now calculate at wall results level
                    'calculate velocity profile with depth
                    Dim ELmax As Double = Wres.RES.EL.GetUpperBound(0)
                    Dim velocity(ELmax) As Double
                    Dim PressureStatic(ELmax) As Double

                    Dim VelocityBase As Double = VelocityMAX
                    Dim VelocityUnit As String = DS.ProjectInfo.UnitL & "/sec"

                    Select Case myStage.FloodSettings.WaterVelocityDistribution
                        Case MOD_FloodLoads.FloodAnalysisSettings.WATERV_EQUAL
                            Call MyXML.Add_SimpleEqual("v", "base", Math.Round(VelocityBase, 3), VelocityUnit & " water flow velocity assumed equal for all water column")
                        Case MOD_FloodLoads.FloodAnalysisSettings.WATER_TRIANG
                            VelocityBase = 0
                            Call MyXML.Add_SimpleEqual("v", "base", "0", " water flow velocity assumed zero at base per user selection")
                        Case MOD_FloodLoads.FloodAnalysisSettings.WATER_TRAP
                            VelocityBase = myStage.FloodSettings.VbasePercent * VelocityMAX / 100
                            Call MyXML.Add_TwoParameterMultiply("v", "base", Math.Round(myStage.FloodSettings.VbasePercent, 3) & "%", "", "v", "max", Math.Round(VelocityBase, 3), " base velocity set as percent from max")
                    End Select

                    ' Both ends of the profile shrink by the same cosine, so every interpolated
                    ' velocity shrinks by it too; at exactly 1 no scaling happens and no report
                    ' lines are added.
                    If flowFactor < 1 Then
                        'adjust max and base by incident angle, and all other velocitties not computed here.
                        VelocityBase = VelocityBase * flowFactor
                        VelocityMAX = VelocityMAX * flowFactor

                        MyXML.Add_SimpleText("Flow direction differs From face, adjust by cos of insident angle")
                        MyXML.Add_SimpleEqual("cos(a)", "", Math.Round(flowFactor, 3), " incident angle cosine")
                        MyXML.Add_SimpleEqual("v", "max", Math.Round(VelocityMAX, 3), " max velocity adjusted")
                        MyXML.Add_SimpleEqual("v", "base", Math.Round(VelocityBase, 3), " base velocity adjusted")
                    End If

                    '###########################
                    Dim WaterDragCoefficient As Double = 2.0
                    Dim LinearStructureDragCoefficient As Double = 2.0
                    Dim WaterGamma As Double = DS.Water().g
                    Select Case myStage.FloodSettings.DragCoefficientMode
                        Case FloodAnalysisSettings.DragCoefficient_LinearStructure
                            ' The caller's StructureWidth is the plan dimension compared against
                            ' flood depth.
                            WaterDragCoefficient = DragCoefficientRectlinearStructures(StructureWidth, dWater)
                            Call MyXML.Add_SimpleEqual("c", "d", Math.Round(WaterDragCoefficient, 3), " drag coefficient for linear structure")
                        Case FloodAnalysisSettings.DragCoefficient_User
                            WaterDragCoefficient = myStage.FloodSettings.Cd
                            Call MyXML.Add_SimpleEqual("c", "d", Math.Round(WaterDragCoefficient, 3), " user defined drag coefficient")
                        Case FloodAnalysisSettings.DragCoefficient_AUTO
                            'will be done later
                    End Select
                    'drag coef
                    If myStage.FloodSettings.DragCoefficientMode = FloodAnalysisSettings.DragCoefficient_AUTO Then
                        ' AUTO here takes one concrete-shape coefficient from the caller's
                        ' ShapeType for every submerged point, never diagonal, with
                        ' LongDirectionToFlow mattering only for the rectangular shape code (1.6
                        ' instead of 2.0).
                        Dim DraoForLinear(ELmax) As Double
                        Call MyXML.Add_SimpleEqual("c", "d.linear", Math.Round(LinearStructureDragCoefficient, 3), " for a linear structure")
                        Call Mod_Math.ArraySetVal(DraoForLinear, LinearStructureDragCoefficient)
                        'for first pass, assume steel piles with WT
                        For i As Integer = 0 To ELmax
                            If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then
                                DraoForLinear(i) = DragCoefficientConcreteShape(ShapeType, False, LongDirectionToFlow)
                            End If
                        Next
                        For i As Integer = 0 To ELmax
                            If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then
                                velocity(i) = Mod_Math.Find_VALinBetweenX(Wres.RES.EL(i), ELsurface, VelocityBase, WLwork, VelocityMAX)
                                PressureStatic(i) = WaterDragPressure(DS.ProjectInfo, velocity(i), DraoForLinear(i), WaterGamma, MyXML, Wres.RES.EL(i))
                            End If
                        Next
                    Else
                        For i As Integer = 0 To ELmax
                            If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then
                                velocity(i) = Mod_Math.Find_VALinBetweenX(Wres.RES.EL(i), ELsurface, VelocityBase, WLwork, VelocityMAX)
                                PressureStatic(i) = WaterDragPressure(DS.ProjectInfo, velocity(i), WaterDragCoefficient, WaterGamma, MyXML, Wres.RES.EL(i))
                            End If
                        Next
                    End If

                    '##############################
                    Dim ClearDistance As Double = ClearDistanceBetweenElements
                    ' The caller's clear distance replaces the wall-spacing lookup of the wall
                    ' routine, and StructureWidth replaces the wall spacing S as the divisor
                    ' below.
                    Dim CdebrisDamCoeff As Double
                    Dim PressureDebrisDam(ELmax) As Double
                    Dim FactorLoadDebris As Double = FactorLoadFlood
                    If ClearDistance > 0 Then
                        Call MyXML.Add_SimpleEqual("clear", "distance", Math.Round(ClearDistance, 3), DS.ProjectInfo.UnitL & " between wall elements")
                        CdebrisDamCoeff = Ccx_DebrisDamningClosureRatio(ClearDistance, DS.ProjectInfo, MyXML)
                        Dim DebrisTopElev As Double = ELsurface
                        Select Case myStage.FloodSettings.DebrisDamningHeightMode
                            Case MOD_FloodLoads.FloodAnalysisSettings.DebrisHeight_USER
                                DebrisTopElev = WLwork - myStage.FloodSettings.DebrisHeightUser
                                Call MyXML.Add_SimpleEqual("H", "debris", Math.Round(myStage.FloodSettings.DebrisHeightUser, 3), DS.ProjectInfo.UnitL & " below water table")
                                DebrisTopElev = Math.Max(DebrisTopElev, ELsurface)
                                Call MyXML.Add_TwoParameterSubtract("EL", "debris", "EL", "water", "H", "debris", Math.Round(DebrisTopElev, 3), DS.ProjectInfo.UnitL & " but not smaller than ground EL")
                            Case Else
                                Call MyXML.Add_SimpleEqual("EL", "debris", Math.Round(DebrisTopElev, 3), DS.ProjectInfo.UnitL & " at ground elevation")
                        End Select

                        Dim VelocityDebris As Double = 2
                        'assume debris velocity constant is 2 ft/sec/sec

                        If CdebrisDamCoeff > 0 Then
                            ' Skipped when the closure ratio is 0, i.e. gaps at or beyond the
                            ' second limit, so no zero debris lines reach the report.
                            For i As Integer = 0 To ELmax 'IN PILE PRESSURES
                                If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= DebrisTopElev Then
                                    ' For example, drag 0.124, Ccx 0.35, gap 20 and StructureWidth
                                    ' 40 give 0.124 × 0.35 × 20 / 40 = 0.0217.
                                    PressureDebrisDam(i) = WaterDragPressure(DS.ProjectInfo, velocity(i), VelocityDebris, WaterGamma, MyXML, Wres.RES.EL(i)) * CdebrisDamCoeff * ClearDistance / StructureWidth
                                    Call MyXML.Add_FractionTwoByOne("p", "debris.EL" & Math.Round(Wres.RES.EL(i), 3), "p", "flow.EL" & Math.Round(Wres.RES.EL(i), 3), "", "clear.distance C", "cx", "", "Wall", "spacing", "", Math.Round(PressureDebrisDam(i), DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " adjusted for wall spacing")
                                End If
                            Next
                        End If

                    End If

                    '#########
                    If AddToWavePressures = True Then
                        ' Only the left-side branches can run, since the side stays -1 in this
                        ' routine.
                        If myFloodLoadSide = -1 Then
                            MyXML.Add_SimpleText("Water flow pressures and impact added to wave pressures on left side.")
                            MyXML.Add_TwoParameterAdd("u", "wave.L", "add m x p", "water.flow", "FS.debris p", "debris", " typical equation", "")
                            MyXML.Add_SimpleEqual("m", "", Math.Round(FactorLoadFlood, 3), " factor on flow pressures")
                            MyXML.Add_SimpleEqual("FS", "debris", Math.Round(FactorLoadDebris, 3), " load factor on debris")
                            MyXML.Add_SimpleText("If using an LRFD combination these loads will be multiplied in the beam analysis or other parts of the calculation")
                            For i As Integer = 0 To ELmax
                                If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then
                                    Wres.uWaveL(i, MyN) += PressureStatic(i) * FactorLoadFlood + PressureDebrisDam(i) * FactorLoadDebris
                                End If
                            Next
                        ElseIf myFloodLoadSide = 1 Then
                            MyXML.Add_SimpleText("Water flow pressures added to wave pressures on right side.")
                            MyXML.Add_TwoParameterAdd("u", "wave.R", "add m x p", "water.flow", "FS.debris p", "debris", " typical equation", "")
                            MyXML.Add_SimpleEqual("m", "", Math.Round(FactorLoadFlood, 3), " factor on flow pressures")
                            MyXML.Add_SimpleEqual("FS", "debris", Math.Round(FactorLoadDebris, 3), " load factor on debris")
                            MyXML.Add_SimpleText("If using an LRFD combination these loads will be multiplied in the beam analysis or other parts of the calculation")
                            For i As Integer = 0 To ELmax
                                If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then
                                    Wres.uWaveR(i, MyN) += PressureStatic(i) * FactorLoadFlood + PressureDebrisDam(i) * FactorLoadDebris
                                End If
                            Next
                        End If
                    Else 'not added to wave pressures - present as stand alone
                        If myFloodLoadSide = -1 Then
                            MyXML.Add_SimpleText("Water flow pressures and impact added on left side.")
                            MyXML.Add_TwoParameterAdd("u", "flow.L", "m x p", "water.flow", "FS.debris p", "debris", " typical equation", "")
                            MyXML.Add_SimpleEqual("m", "", Math.Round(FactorLoadFlood, 3), " factor on flow pressures")
                            MyXML.Add_SimpleEqual("FS", "debris", Math.Round(FactorLoadDebris, 3), " load factor on debris")
                            MyXML.Add_SimpleText("If using an LRFD combination these loads will be multiplied in the beam analysis or other parts of the calculation")
                            For i As Integer = 0 To ELmax
                                If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then
                                    Wres.uFlowL(i, MyN) = PressureStatic(i) * FactorLoadFlood + PressureDebrisDam(i) * FactorLoadDebris
                                End If
                            Next
                        ElseIf myFloodLoadSide = 1 Then
                            MyXML.Add_SimpleText("Water flow pressures and impact added on right side.")
                            MyXML.Add_TwoParameterAdd("u", "flow.R", "m x p", "water.flow", "FS.debris p", "debris", " typical equation", "")
                            MyXML.Add_SimpleEqual("m", "", Math.Round(FactorLoadFlood, 3), " factor on flow pressures")
                            MyXML.Add_SimpleEqual("m", "", Math.Round(FactorLoadFlood, 3), " ")
                            MyXML.Add_SimpleEqual("FS", "debris", Math.Round(FactorLoadDebris, 3), " load factor on debris")
                            MyXML.Add_SimpleText("If using an LRFD combination these loads will be multiplied in the beam analysis or other parts of the calculation")
                            For i As Integer = 0 To ELmax
                                If Wres.RES.EL(i) <= WLwork And Wres.RES.EL(i) >= ELsurface Then
                                    Wres.uFlowR(i, MyN) = PressureStatic(i) * FactorLoadFlood + PressureDebrisDam(i) * FactorLoadDebris
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Computes flow and debris loads for one pile at stage MyN at its stress points Z and
        ''' resolves them into plan X and Y line loads. Ground comes from the stress point at the
        ''' ground index, and water from the stage water at the pile's x. Drag pressure is
        ''' multiplied by each point's tributary widths xWidth and yWidth. When water is above
        ''' ground, uFlowX and uFlowY are cleared at every point and then filled in stand-alone
        ''' mode; wave mode adds into uWaveX and uWaveY instead.
        ''' </summary>
        Public Shared Sub CalculateFloodPressuresOnPileElement(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer _
                                              , ByRef MyPILE As MOD_Helical.Helical_Pile, ByRef MyPileX As Double, ByRef MyPileY As Double, ByRef MyPileAnglePlanRAD As Double _
                                              , ByRef Wres As MOD_HelicalPileResults.HelicalPileResults, ByRef tempCASE As MOD_SoilCodes.SoilCodeCase _
                                              , ByVal Standardize As Boolean, ByVal StandardFactor As Double _
                                              , ByVal AddToWavePressures As Boolean _
                                              , ByVal DoNotAmplifyFlowLoads As Boolean _
                                              , ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Bstructure As Double _
                                              , ByRef FlowDirectionRAD As Double, ByRef ClearDistance As Double _
                                              , ByRef ReferenceAngleRAD As Double _
                                              )
            'DETERMINE SURGE TO APPLY
            Dim xWall As Double = MyPileX
            '   below is a hack only to get a sense for loading
            Dim myStage As MOD_StageClass.Stage = DS.Stages(MyN)
            Dim Flowdir As Double = FlowDirectionRAD
            ' Angle used to resolve the load: pile plan angle plus reference angle minus flow
            ' direction, in radians. For example, 0 + 0 − π/2 gives −π/2, so cos is 0 and sin is
            ' −1, and the whole load goes to Y with a negative sign.
            Flowdir = MyPileAnglePlanRAD + ReferenceAngleRAD - FlowDirectionRAD
            Dim IsCoastal As Boolean = myStage.FloodSettings.IsCoastal
            ' Index of this stage's stress point at ground; its Z becomes the ground elevation, so
            ' the flood depth follows the pile's own stress-point grid.
            Dim KeyPointIndex As Integer = Wres.FindPointIndexAtGround(MyN)
            Dim FactorLoadFlood As Double = tempCASE.ReturnFloodWallFactor(IsCoastal, True)

            If Standardize Then FactorLoadFlood = FactorLoadFlood * (1 / StandardFactor)
            If DoNotAmplifyFlowLoads Then FactorLoadFlood = 1

            ' None of the branches assigns anything, so the pile uses the single water level at
            ' its x whatever WallSideMode holds.
            Select Case myStage.FloodSettings.WallSideMode
                Case MOD_FloodLoads.FloodAnalysisSettings.WallSide_Auto

                Case MOD_FloodLoads.FloodAnalysisSettings.WallSide_Left

                Case MOD_FloodLoads.FloodAnalysisSettings.WallSide_Right

            End Select
            Dim WLleft, WLwork, ELsurface As Double
            'WL computed as receding as waller for various wall options from help menu
            WLleft = MODwater.Y_water(MyN, DS.Stages(MyN).Water, xWall, xWall)

            ELsurface = Wres.StressPoints(MyN).Z(KeyPointIndex)
            WLwork = WLleft

            If WLwork > ELsurface Then
                Dim dWater As Double = WLwork - ELsurface


                MyXML.Add_SimpleText("Calculate water flow flood pressures on pile " & MyPILE.Name & " at stage " & DS.Stages(MyN).Name)

                MyXML.Add_SimpleEqual("EL", "water", Math.Round(WLwork, 3), DS.ProjectInfo.UnitL)
                MyXML.Add_SimpleEqual("EL", "ground", Math.Round(ELsurface, 3), DS.ProjectInfo.UnitL)
                MyXML.Add_TwoParameterSubtract("d", "f", "EL", "water", "EL", "ground", Math.Round(dWater, 3), DS.ProjectInfo.UnitL)

                Dim VelocityMAX As Double = GetFloodVelocityMax(myStage.FloodSettings, dWater, DS.ProjectInfo, MyXML)


                '### Now calculate at wall results level
                'calculate velocity profile with depth
                Dim ELmax As Double = Wres.StressPoints(MyN).Z.GetUpperBound(0)
                ' Indexed like the stage's stress points; points outside the submerged band keep
                ' 0.
                Dim velocity(ELmax) As Double
                Dim PressureStatic(ELmax) As Double

                Dim VelocityBase As Double = VelocityMAX
                Dim VelocityUnit As String = DS.ProjectInfo.UnitL & "/sec"

                Select Case myStage.FloodSettings.WaterVelocityDistribution
                    Case MOD_FloodLoads.FloodAnalysisSettings.WATERV_EQUAL
                        Call MyXML.Add_SimpleEqual("v", "base", Math.Round(VelocityBase, 3), VelocityUnit & " water flow velocity assumed equal for all water column")
                    Case MOD_FloodLoads.FloodAnalysisSettings.WATER_TRIANG
                        VelocityBase = 0
                        Call MyXML.Add_SimpleEqual("v", "base", "0", " water flow velocity assumed zero at base per user selection")
                    Case MOD_FloodLoads.FloodAnalysisSettings.WATER_TRAP
                        VelocityBase = myStage.FloodSettings.VbasePercent * VelocityMAX / 100
                        Call MyXML.Add_TwoParameterMultiply("v", "base", Math.Round(myStage.FloodSettings.VbasePercent, 3) & "%", "", "v", "max", Math.Round(VelocityBase, 3), " base velocity set as percent from max")
                End Select

                Dim WaterDragCoefficient As Double = 2.0 'typical used
                Dim LinearStructureDragCoefficient As Double = 2.0 'typical used
                Dim WaterGamma As Double = DS.Water().g
                Select Case myStage.FloodSettings.DragCoefficientMode
                    Case FloodAnalysisSettings.DragCoefficient_LinearStructure
                        ' Bstructure is the plan dimension compared against flood depth.
                        WaterDragCoefficient = DragCoefficientRectlinearStructures(Bstructure, dWater)
                        Call MyXML.Add_SimpleEqual("c", "d", Math.Round(WaterDragCoefficient, 3), " drag coefficient for linear structure")
                    Case FloodAnalysisSettings.DragCoefficient_User
                        WaterDragCoefficient = myStage.FloodSettings.Cd
                        Call MyXML.Add_SimpleEqual("c", "d", Math.Round(WaterDragCoefficient, 3), " user defined drag coefficient")
                    Case FloodAnalysisSettings.DragCoefficient_AUTO
                        'pile type - gets computed in pile depth loop
                End Select
                'drag coef
                If myStage.FloodSettings.DragCoefficientMode = FloodAnalysisSettings.DragCoefficient_AUTO Then
                    Dim DraoForLinear(ELmax) As Double
                    Call MyXML.Add_SimpleEqual("c", "d.linear", Math.Round(LinearStructureDragCoefficient, 3), " for a linear structure")
                    Call Mod_Math.ArraySetVal(DraoForLinear, LinearStructureDragCoefficient)
                    'for first pass, assume steel piles with WT
                    For i As Integer = 0 To ELmax
                        If Wres.StressPoints(MyN).Z(i) <= WLwork And Wres.StressPoints(MyN).Z(i) >= ELsurface Then
                            ' Per-point value from the pile: 2 for helical piles, otherwise from
                            ' the concrete section assigned to that stress point, so the
                            ' coefficient can change down the pile where sections change.
                            DraoForLinear(i) = GetDragCoefficientPileType(MyPILE, MyN, Wres, i)
                        End If
                    Next

                    For i As Integer = 0 To ELmax
                        If Wres.StressPoints(MyN).Z(i) <= WLwork And Wres.StressPoints(MyN).Z(i) >= ELsurface Then
                            velocity(i) = Mod_Math.Find_VALinBetweenX(Wres.StressPoints(MyN).Z(i), ELsurface, VelocityBase, WLwork, VelocityMAX)
                            PressureStatic(i) = WaterDragPressure(DS.ProjectInfo, velocity(i), DraoForLinear(i), WaterGamma, MyXML, Wres.StressPoints(MyN).Z(i))
                        End If
                    Next
                Else
                    For i As Integer = 0 To ELmax
                        If Wres.StressPoints(MyN).Z(i) <= WLwork And Wres.StressPoints(MyN).Z(i) >= ELsurface Then
                            velocity(i) = Mod_Math.Find_VALinBetweenX(Wres.StressPoints(MyN).Z(i), ELsurface, VelocityBase, WLwork, VelocityMAX)
                            PressureStatic(i) = WaterDragPressure(DS.ProjectInfo, velocity(i), WaterDragCoefficient, WaterGamma, MyXML, Wres.StressPoints(MyN).Z(i))
                        End If
                    Next
                End If

                Dim ClearDistanceBetweenPIles As Double = ClearDistance
                Dim CdebrisDamCoeff As Double
                Dim PressureDebrisDam(ELmax) As Double
                Dim FactorLoadDebris As Double = FactorLoadFlood
                If ClearDistanceBetweenPIles > 0 Then

                    Call MyXML.Add_SimpleEqual("clear", "distance", Math.Round(ClearDistanceBetweenPIles, 3), DS.ProjectInfo.UnitL & " between pile elements")
                    CdebrisDamCoeff = Ccx_DebrisDamningClosureRatio(ClearDistanceBetweenPIles, DS.ProjectInfo, MyXML)
                    Dim DebrisTopElev As Double = ELsurface
                    Select Case myStage.FloodSettings.DebrisDamningHeightMode
                        Case MOD_FloodLoads.FloodAnalysisSettings.DebrisHeight_USER
                            DebrisTopElev = WLwork - myStage.FloodSettings.DebrisHeightUser
                            Call MyXML.Add_SimpleEqual("H", "debris", Math.Round(myStage.FloodSettings.DebrisHeightUser, 3), DS.ProjectInfo.UnitL & " below water table")
                            DebrisTopElev = Math.Max(DebrisTopElev, ELsurface)
                            Call MyXML.Add_TwoParameterSubtract("EL", "debris", "EL", "water", "H", "debris", Math.Round(DebrisTopElev, 3), DS.ProjectInfo.UnitL & " but not smaller than ground EL")
                        Case Else
                            Call MyXML.Add_SimpleEqual("EL", "debris", Math.Round(DebrisTopElev, 3), DS.ProjectInfo.UnitL & " at ground elevation")
                    End Select

                    Dim VelocityDebris As Double = 2
                    'assume debris velocity constant is 2 ft/sec/sec
                    For i As Integer = 0 To ELmax 'IN PILE PRESSURES
                        If Wres.StressPoints(MyN).Z(i) <= WLwork And Wres.StressPoints(MyN).Z(i) >= DebrisTopElev Then
                            ' The gap multiplies the pressure with no spacing divisor, and the
                            ' storage loops below add this term outside the xWidth and yWidth
                            ' multipliers.
                            PressureDebrisDam(i) = WaterDragPressure(DS.ProjectInfo, velocity(i), VelocityDebris, WaterGamma, MyXML, Wres.StressPoints(MyN).Z(i)) * CdebrisDamCoeff * ClearDistanceBetweenPIles
                        End If
                    Next
                End If


                ' Cleared at every point before either mode runs, so stand-alone values from an
                ' earlier call never accumulate. In wave mode the flow arrays end up zero for this
                ' stage, while uWaveX and uWaveY keep their earlier content plus these loads.
                For i As Integer = 0 To ELmax
                    Wres.StressPoints(MyN).uFlowX(i) = 0
                    Wres.StressPoints(MyN).uFlowY(i) = 0
                Next


                If AddToWavePressures = True Then
                    MyXML.Add_SimpleText("Water flow pressures and impact added to wave pressures.")
                    MyXML.Add_TwoParameterAdd("u", "wave.L", "add m x p", "water.flow", "FS.debris p", "debris", " typical equation", "")
                    MyXML.Add_SimpleEqual("m", "", Math.Round(FactorLoadFlood, 3), " factor on flow pressures")
                    MyXML.Add_SimpleEqual("FS", "debris", Math.Round(FactorLoadDebris, 3), " load factor on debris")
                    MyXML.Add_SimpleText("If using an LRFD combination these loads will be multiplied in the beam analysis or other parts of the calculation")
                    For i As Integer = 0 To ELmax
                        If Wres.StressPoints(MyN).Z(i) <= WLwork And Wres.StressPoints(MyN).Z(i) >= ELsurface Then
                            ' Width times flow pressure times factor, plus factored debris, then
                            ' resolved by cos for X and sin for Y. For example, xWidth 1.5, flow
                            ' 0.124, factor 1, no debris and Flowdir 0 give 0.186 in X and 0 in Y.
                            Wres.StressPoints(MyN).uWaveX(i) += (Wres.StressPoints(MyN).xWidth(i) * PressureStatic(i) * FactorLoadFlood + PressureDebrisDam(i) * FactorLoadDebris) * Math.Cos(Flowdir)
                            Wres.StressPoints(MyN).uWaveY(i) += (Wres.StressPoints(MyN).yWidth(i) * PressureStatic(i) * FactorLoadFlood + PressureDebrisDam(i) * FactorLoadDebris) * Math.Sin(Flowdir)
                        End If
                    Next
                Else 'these are Stand Alone FLow Pressures
                    MyXML.Add_SimpleText("Water flow pressures separated from wave.")
                    MyXML.Add_TwoParameterAdd("u", "wave.L", "add m x p", "water.flow", "FS.debris p", "debris", " typical equation", "")
                    MyXML.Add_SimpleEqual("m", "", Math.Round(FactorLoadFlood, 3), " factor on flow pressures")
                    MyXML.Add_SimpleEqual("FS", "debris", Math.Round(FactorLoadDebris, 3), " load factor on debris")
                    MyXML.Add_SimpleText("If using an LRFD combination these loads will be multiplied in the beam analysis or other parts of the calculation")
                    For i As Integer = 0 To ELmax
                        If Wres.StressPoints(MyN).Z(i) <= WLwork And Wres.StressPoints(MyN).Z(i) >= ELsurface Then
                            ' The += acts on arrays just cleared above, so each call leaves only
                            ' its own values here.
                            Wres.StressPoints(MyN).uFlowX(i) += (Wres.StressPoints(MyN).xWidth(i) * PressureStatic(i) * FactorLoadFlood + PressureDebrisDam(i) * FactorLoadDebris) * Math.Cos(Flowdir)
                            Wres.StressPoints(MyN).uFlowY(i) += (Wres.StressPoints(MyN).yWidth(i) * PressureStatic(i) * FactorLoadFlood + PressureDebrisDam(i) * FactorLoadDebris) * Math.Sin(Flowdir)
                        End If
                    Next
                End If

            End If
        End Sub
        ''' <summary>
        ''' Dispatches on CalculationMode. User mode returns Vuser unchanged, without the category
        ''' cap applied in the ASCE path; any other mode, including not performed, returns 0.
        ''' </summary>
        Public Shared Function GetFloodVelocityMax(ByRef o As FloodAnalysisSettings, ByRef df As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            Select Case o.CalculationMode
                Case MOD_FloodLoads.FloodAnalysisSettings.CALC_MODE_ASCE7_22
                    Return FloodVelocityCoastal(MyI, o.RiskCategory, df, MyXML)
                Case MOD_FloodLoads.FloodAnalysisSettings.CALC_MODE_UserVelocity
                    Call MyXML.Add_SimpleEqual("V", "max", o.Vuser, MyI.UnitL & "/sec" & " user defined")
                    Return o.Vuser
                Case Else
                    Return 0
            End Select
        End Function
        ''' <summary>
        ''' Velocity from depth is v1 = cV √(g df), then capped at CvMax(CAT) × MAXV. For df 9 ft,
        ''' 0.5 × √(32.2 × 9) = 8.51 ft/s, which is below the Category II cap of 1.35 × 10 = 13.5,
        ''' so 8.51 stands. At df 36 ft, v1 is 17.02 and the 13.5 cap governs.
        ''' </summary>
        Public Shared Function FloodVelocityCoastal(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef CAT As Integer, ByRef df As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, Optional cV As Double = 0.5) As Double
            Dim g As Double = 32.2
            Dim MAXV As Double = 10
            Dim Velocity As Double
            ' UnitSystem 1 keeps the foot-based values; any larger value switches to the
            ' metre-based 9.81 and 3.05.
            If MyI.UnitSystem > 1 Then
                g = 9.81
                MAXV = 3.05
            End If
            Call MyXML.Add_SimpleEqual("g", "", Math.Round(g, 2), MyI.UnitL & "/sec2")
            Call MyXML.Add_SimpleEqual("V", "max.limit", Math.Round(MAXV, 2), MyI.UnitL & "/sec")
            Call MyXML.Add_SimpleEqual("c", "v", Math.Round(cV, 2), " drag coefficient") 'from 5.3.3 last paragraph
            Velocity = cV * Math.Sqrt(g * df)
            Call MyXML.Add_ThreeParameterMergeExternalPower("v", "1", "c", "v", "", "", "(", "g", "", "", "", "d", "f", "", ")", "0.5", Math.Round(Velocity, 3), MyI.UnitL & "/sec ASCE 7-22 Eq. 5.3.4")
            Dim VMAX As Double = CvMax(CAT, MyXML) * MAXV
            Call MyXML.Add_TwoParameterMultiply("v", "max", "c", "v.max1", "v", "1", Math.Round(VMAX, 3), MyI.UnitL & "/sec")
            Velocity = Math.Min(Velocity, VMAX)
            Call MyXML.Add_TwoParameterMinComma("v", "", "v", "1", "v", "max1", Math.Round(Velocity, 3), MyI.UnitL & "/sec") ' asce 7-22 second to last paragraph
            Return Velocity
            'equation only hold for rectangular open structures, just as a note

        End Function

        ''' <summary>
        ''' Cap multiplier by zero-based risk category 0 to 3 (1.0, 1.35, 1.45, 1.5); any other
        ''' category returns 1 and writes no report line.
        ''' </summary>
        Public Shared Function CvMax(ByRef CAT As Integer, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            Select Case CAT
                Case FloodAnalysisSettings.RISK_CATEGORY_I
                    Call MyXML.Add_SimpleEqual("c", "v.max1", "1", " Category I Table 5.3-2")
                    Return 1.0
                Case FloodAnalysisSettings.RISK_CATEGORY_II
                    Call MyXML.Add_SimpleEqual("c", "v.max1", "1.35", " Category II Table 5.3-2")
                    Return 1.35
                Case FloodAnalysisSettings.RISK_CATEGORY_III
                    Call MyXML.Add_SimpleEqual("c", "v.max1", "1.45", " Category III Table 5.3-2")
                    Return 1.45
                Case FloodAnalysisSettings.RISK_CATEGORY_IV
                    Call MyXML.Add_SimpleEqual("c", "v.max1", "1.5", " Category V Table 5.3-2")
                    Return 1.5
            End Select
            Return 1

        End Function
        Public Shared Function CMRI(ByRef CAT As Integer, ByVal LOCATION_TYPE As Integer) As Double
            If CAT = MOD_FloodLoads.FloodAnalysisSettings.RISK_CATEGORY_I Then
                Return 1 'CRMI only applies to coastal areas, not inland riverine.  This should be a modifyable CMRI in tool itself.
            Else
                Dim myTable As New System.Collections.Generic.List(Of Double)
                Select Case LOCATION_TYPE
                    Case MOD_FloodLoads.FloodAnalysisSettings.LOCATION_TYPE_GULFMEXICO
                        myTable.Add(1.0)
                        myTable.Add(1.35)
                        myTable.Add(1.45)
                        myTable.Add(1.5)
                    Case MOD_FloodLoads.FloodAnalysisSettings.LOCATION_TYPE_OTHERCOASTAL
                        myTable.Add(1.0)
                        myTable.Add(1.25)
                        myTable.Add(1.35)
                        myTable.Add(1.4)
                    Case MOD_FloodLoads.FloodAnalysisSettings.LOCATION_TYPE_GREATLAKES
                        myTable.Add(1.0)
                        myTable.Add(1.15)
                        myTable.Add(1.2)
                        myTable.Add(1.25)
                    Case MOD_FloodLoads.FloodAnalysisSettings.LOCATION_TYPE_RIVERINE
                        myTable.Add(1.0)
                        myTable.Add(1.35)
                        myTable.Add(1.45)
                        myTable.Add(1.5)
                    Case Else
                        Return 1.0
                End Select
                Return myTable(CAT)
            End If 'CAT = 0
        End Function
        ''' <summary>
        ''' Depth of still water above grade: stillwater elevation minus ground elevation plus
        ''' sea-level rise, e.g. 13.5 − 6 + 1 = 8.5.
        ''' </summary>
        Public Shared Function DesignStillwaterFloodDepth(ByRef SWELmri As Double, ByRef Ge As Double, ByRef DeltaSLR As Double) As Double
            Return SWELmri - Ge + DeltaSLR
        End Function

        ''' <summary>
        ''' CMRI scales the 100-year level above datum, and DSLR is then added. For example, other
        ''' coastal, category II (1.25), SWEL100 12, Zdatum 2 and DSLR 1 give 1.25 × 10 + 1 = 13.5.
        ''' The multiplier comes from the CMRI function, not from the stored CMRI field.
        ''' </summary>
        Public Shared Function SWELmri(ByRef o As FloodAnalysisSettings) As Double
            Return CMRI(o.RiskCategory, o.LocationType) * (o.SWEL100 - o.Zdatum) + o.DSLR
        End Function

        ''' <summary>
        ''' Closure ratio from clear gap: 0.7 up to the first limit, 0 from the second, linear in
        ''' between, e.g. a 20 ft gap gives 0.35. For UnitSystem above 1, both foot limits are
        ''' multiplied by ft_m before comparing.
        ''' </summary>
        Public Shared Function Ccx_DebrisDamningClosureRatio(ByRef ClearDistance As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            Dim L_Distance_Lim1 As Double = 10
            Dim L_Distance_Lim2 As Double = 30 'feet
            If MyI.UnitSystem > 1 Then
                L_Distance_Lim1 = L_Distance_Lim1 * ft_m
                L_Distance_Lim2 = L_Distance_Lim2 * ft_m
            End If
            Call MyXML.Add_SimpleEqual("L", "lim1", Math.Round(L_Distance_Lim1, 3), MyI.UnitL)
            Call MyXML.Add_SimpleEqual("L", "lim2", Math.Round(L_Distance_Lim2, 3), MyI.UnitL)
            Dim CdebrisDamCoeff As Double
            If ClearDistance <= L_Distance_Lim1 Then
                Call MyXML.Add_SimpleEqual("C", "cx", "0.7", " because clear distance is smaller than L.lim1")
                Return 0.7
            ElseIf ClearDistance >= L_Distance_Lim2 Then
                Call MyXML.Add_SimpleEqual("C", "cx", "0", " because clear distance is larger than L.lim2")
                Return 0
            Else
                CdebrisDamCoeff = Find_VALinBetweenX(ClearDistance, L_Distance_Lim1, 0.7, L_Distance_Lim2, 0)
                Call MyXML.Add_SimpleText("Clear distance between L.lim1 and L.lim2, extrapolate between 0.7 at Lim1 and 0 at Lim2")
                Call MyXML.Add_SimpleEqual("C", "cx", Math.Round(CdebrisDamCoeff, 3), " interpolated")
                Return CdebrisDamCoeff
            End If
        End Function

        ''' <summary>
        ''' Drag pressure is 0.5 ρ Cd v² times a stress conversion. In UnitSystem 1, density is 1.94
        ''' scaled by gWater/62.4 and the result is divided by 1000. For example, gWater 62.4, Cd 2
        ''' and v 8 give 0.5 × 1.94 × 2 × 64 = 124.16, returned as 0.124. Other systems use density
        ''' 1000 with 0.001 times DetermineUnitConvertorStress(2, UnitSystem).
        ''' </summary>
        Public Shared Function WaterDragPressure(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef v As Double, ByRef Cd As Double, ByRef gWater As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef EL As Double) As Double
            'Cd is drag coefficient as calculated above
            'EL is the elevation of the v
            Dim WaterDensity As Double
            Dim dragPressure As Double
            Dim UnitConversionStress As Double = 1
            If MyI.UnitSystem = 1 Then
                WaterDensity = 1.94 * gWater / 62.4 'little 'w' but not specified by code, use 62.4.  No unit conversion to account for
                UnitConversionStress = 0.001 '1000 psf per kip/ft
            Else
                WaterDensity = 1000 'kg/m3
                UnitConversionStress = 0.001 'big kN converted to little kN
                UnitConversionStress = UnitConversionStress * DetermineUnitConvertorStress(2, MyI.UnitSystem)

            End If
            dragPressure = 0.5 * WaterDensity * Cd * (v ^ 2) * UnitConversionStress
            ' Zero velocity, such as the ground point of a triangular profile, returns 0 and
            ' writes nothing; otherwise each call adds two report lines, once per submerged point
            ' in the callers' loops.
            If v <> 0 Then
                Call MyXML.Add_SimpleEqual("v", "el." & Math.Round(EL, 4), Math.Round(v, 3), MyI.UnitL & "/sec")
                Call MyXML.Add_ThreeParameterMerge("p", "flow.EL." & Math.Round(EL, 4), "0.5 p", "water", "", "", "", "c", "d", "", "",
                                                 "v", "", "0.5", "", Math.Round(dragPressure, MyI.RoundF + 1), MyI.UnitS & " from Eq. 5.4.3.1")
            End If
            Return dragPressure

        End Function

        ''' <summary>
        ''' Steel shape codes 1 and 5 give 1.2; codes 2 and 6 give 2.0, or 2.5 when the flow is
        ''' diagonal; any other code gives 2.0.
        ''' </summary>
        Public Shared Function DragCoefficientSteelShape(ByRef SHAPE_TYPE As Integer, ByVal FlowIsDiagonal As Boolean) As Double
            Select Case SHAPE_TYPE
                Case 1 'W
                    Return 1.2
                Case 2 'wt section
                    If FlowIsDiagonal Then Return 2.5
                    Return 2.0
                Case 5 'pipe
                    Return 1.2
                Case 6 'HH section
                    If FlowIsDiagonal Then Return 2.5
                    Return 2.0
                Case Else
                    Return 2.0
            End Select
        End Function
        ''' <summary>
        ''' Codes 4, 7, 8 and 10 give 1.2. Code 0 gives 2.5 when diagonal, else 1.6 when
        ''' RectWallLongToFlow is set, else 2.0; all other codes give 2.0. Diagonal is tested first,
        ''' so it wins over RectWallLongToFlow.
        ''' </summary>
        Public Shared Function DragCoefficientConcreteShape(ByRef SHAPE_TYPE As Integer, ByVal FlowIsDiagonal As Boolean, ByVal RectWallLongToFlow As Boolean) As Double
            'Will require advancement for non traditional walls
            Select Case SHAPE_TYPE
                Case 4, 7, 8, 10 'octagonal and round, insert as diamond
                    Return 1.2
                Case 0 'rectangle
                    If FlowIsDiagonal Then Return 2.5
                    If RectWallLongToFlow Then Return 1.6
                    Return 2.0
                Case Else
                    Return 2.0
            End Select
        End Function
        ''' <summary>
        ''' The ratio of plan width B to flood depth df decides the value: 12 or less gives 1.25,
        ''' 120 or more gives 2.0, and values in between are interpolated. For example, B 60 and df
        ''' 1 give a ratio of 60 and 1.25 + 0.75 × 48 / 108 = 1.583. The callers here pass a
        ''' positive depth.
        ''' </summary>
        Public Shared Function DragCoefficientRectlinearStructures(ByRef B As Double, ByRef df As Double) As Double
            'flow is pereneal like a building or seawall, not a coastal scour method
            Dim BdF As Double = B / df
            If BdF <= 12 Then Return 1.25
            If BdF >= 120 Then Return 2.0
            Return Find_VALinBetweenX(BdF, 12, 1.25, 120, 2)
        End Function

        ''' <summary>
        ''' Total drag force on a B by Df face: the same pressure formula and unit handling as
        ''' WaterDragPressure, multiplied by that area and with no report output.
        ''' </summary>
        Public Shared Function WaterDragForce(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef v As Double, ByRef Cd As Double, ByRef gWater As Double, ByRef B As Double, ByRef Df As Double) As Double
            'Cd is drag coefficient as calculated above
            Dim WaterDensity As Double
            Dim UnitConversionStress As Double = 1
            If MyI.UnitSystem = 1 Then
                WaterDensity = 1.94 * gWater / 62.4 'little 'w' but not specified by code, use 62.4.  No unit conversion to account for
                UnitConversionStress = 0.001 '1000 psf per kip/ft
            Else
                WaterDensity = 1000 'kg/m3
                UnitConversionStress = 0.001 'big kN converted to little kN
                UnitConversionStress = UnitConversionStress * DetermineUnitConvertorStress(2, MyI.UnitSystem)

            End If
            Return 0.5 * WaterDensity * UnitConversionStress * Cd * (v ^ 2) * (B * Df)

        End Function
        ''' <summary>
        ''' Returns at once when the impact mode is None; otherwise walks DS.LineLoads and leaves at
        ''' the first load of type 15 that sits on the wall with index Windex.
        ''' </summary>
        Public Shared Sub AdjustVesselImpactLoad(ByRef FL As MOD_FloodLoads.FloodAnalysisSettings, ByRef df As Double, ByRef Windex As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef MyXML As MOD_XmlResults.MyXML_Result)
            If FL.DebrisImpactMode = FloodAnalysisSettings.DebrisMode_None Then Exit Sub
            'must be one of vessel modes
            For Each ip As MOD_LineLoads.LineLoad In DS.LineLoads
                If ip.Type = 15 And ip.IsOnWall = True Then
                    If ip.WallIndex = Windex Then
                        'a debris point load already exists.  Undo it in this instance - this is helper routine for manual entered loads
                        Exit Sub
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' None gives 0, simple vessel a fixed force, typical ASCE types the table weight and
        ''' stiffness, and user mode the stored Wdebris and Ke_debris. Both detailed modes take
        ''' velocity from GetFloodVelocityMax plus the depth and stagnation coefficients before
        ''' calling DebrisImpactDetailedEQ. A mode value not listed returns the function's default
        ''' 0.
        ''' </summary>
        Public Shared Function DebrisImpactLoad(ByRef o As FloodAnalysisSettings, ByRef df As Double, ByRef myI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef BuildingWidth As Double, ByRef DistanceFromEdge As Boolean) As Double
            Select Case o.DebrisImpactMode
                Case FloodAnalysisSettings.DebrisMode_None
                    Call MyXML.Add_SimpleText("Debris impact not specified")
                    Return 0
                Case FloodAnalysisSettings.DebrisMode_SimpleVessel
                    Call MyXML.Add_SimpleText("Debris specified for small vessel:")
                    Return DebrisImpactSmallVessel(myI, MyXML)
                Case FloodAnalysisSettings.DebrisMode_ASCE7_TYP
                    Call MyXML.Add_SimpleText("Debris specified for ASCE 7-22 impact types:")
                    Dim v As Double = GetFloodVelocityMax(o, df, myI, MyXML)
                    Dim wDebris As Double
                    Dim KeDebris As Double
                    Dim CrDepthCoeff As Double = Cr_DebrisDepthCoefficient(df, myI)
                    Dim CsVelocityStag_Coeff As Double = Cs_DebrisVelocityStagnationCoeff(BuildingWidth, DistanceFromEdge, myI)
                    Call MyXML.Add_SimpleEqual("C", "r", Math.Round(CrDepthCoeff, 3), " debris depth coefficient")
                    Call MyXML.Add_SimpleEqual("C", "s", Math.Round(CsVelocityStag_Coeff, 3), " debris velocity stagnation coefficient")
                    Call SetTypicalMinimumDebrisProperties(wDebris, KeDebris, o.DebrisASCETYPE, myI, MyXML)
                    Return DebrisImpactDetailedEQ(v, wDebris, CrDepthCoeff, CsVelocityStag_Coeff, KeDebris, myI, MyXML)
                Case FloodAnalysisSettings.DebrisMode_User
                    Call MyXML.Add_SimpleText("Debris specified for ASCE 7-22 user load:")
                    Dim v As Double = GetFloodVelocityMax(o, df, myI, MyXML)
                    Dim CrDepthCoeff As Double = Cr_DebrisDepthCoefficient(df, myI)
                    Dim CsVelocityStag_Coeff As Double = Cs_DebrisVelocityStagnationCoeff(BuildingWidth, DistanceFromEdge, myI)
                    Dim wDebris As Double = o.Wdebris
                    Dim KeDebris As Double = o.Ke_debris
                    Call MyXML.Add_SimpleEqual("C", "r", Math.Round(CrDepthCoeff, 3), " debris depth coefficient")
                    Call MyXML.Add_SimpleEqual("C", "s", Math.Round(CsVelocityStag_Coeff, 3), " debris velocity stagnation coefficient")
                    Call MyXML.Add_SimpleEqual("w", "debris", Math.Round(wDebris, myI.RoundF), myI.UnitF & " user defined")
                    Call MyXML.Add_SimpleEqual("k", "e.debris", Math.Round(KeDebris, myI.RoundF + 1), myI.UnitF & "/" & myI.UnitL & " user defined")

                    Return DebrisImpactDetailedEQ(v, wDebris, CrDepthCoeff, CsVelocityStag_Coeff, KeDebris, myI, MyXML)

            End Select
        End Function
        ''' <summary>
        ''' Fixed 45.6, the 0.8 × 57 product named in the report text; unit systems above 1 multiply
        ''' it by the force converter.
        ''' </summary>
        Public Shared Function DebrisImpactSmallVessel(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            Dim Fkps As Double = 45.6 'kips
            If MyI.UnitSystem > 1 Then Fkps = Fkps * DetermineUnitConvertorForce(1, MyI.UnitSystem) 'convert to kN
            Call MyXML.Add_SimpleEqual("F", "impact", Math.Round(Fkps, MyI.RoundF), " from 0.8 x 57 kips ASCE 7-22 Eq. 5.4-19")
            Return Fkps
        End Function

        ''' <summary>
        ''' F = 0.8 v Cr Cs √(Ke w); e.g. v 8, Cr 1, Cs 1, Ke 360 and w 2.5 give 0.8 × 8 × √900 =
        ''' 192. The weight arrives in mDebris exactly as the caller passes it.
        ''' </summary>
        Public Shared Function DebrisImpactDetailedEQ(ByRef V As Double, ByRef mDebris As Double, ByRef Cr As Double, ByRef Cs As Double, ByRef Ke As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            Dim Fkps As Double = 0.8 * V * Cr * Cs * ((Ke * mDebris) ^ 0.5)
            Call MyXML.Add_SimpleEqual("C", "o", "0.8", " ")
            Call MyXML.Add_SimpleEqual("F", "impact", "Co v Cr Cs (Ke wDebris)^0.5 = " & Math.Round(Fkps, MyI.RoundF), MyI.UnitF & " ASCE 7-22 eq")
            Return Fkps
        End Function

        ''' <summary>
        ''' Returns 1 at or above the upper depth, 0 at or below the lower depth, and interpolates
        ''' linearly in between, e.g. 3 ft gives 0.5; unit systems above 1 use 1.52 and 0.3.
        ''' </summary>
        Public Shared Function Cr_DebrisDepthCoefficient(ByRef depthFlood As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim depth_lim1 As Double = 5 'ft
            Dim depth_lim2 As Double = 1

            If MyI.UnitSystem > 1 Then
                depth_lim1 = 1.52
                depth_lim2 = 0.3
            End If

            If depthFlood >= depth_lim1 Then Return 1
            If depthFlood <= depth_lim2 Then Return 0
            Return Find_VALinBetweenX(depthFlood, depth_lim2, 0, depth_lim1, 1)
        End Function

        ''' <summary>
        ''' Returns 1 when the distance from the edge is within the larger of 10 (3.048 for unit
        ''' systems above 1) and 0.2 × width, otherwise 0.5. For example, width 80 gives a threshold
        ''' of 16, so a distance of 12 gives 1 and 20 gives 0.5.
        ''' </summary>
        Public Shared Function Cs_DebrisVelocityStagnationCoeff(ByRef B_buildingWidth As Double, ByRef distanceFromEdge As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'Asce 7-22 5.4.3.6
            Dim MinA As Double = 0.2 * B_buildingWidth
            Dim MinB As Double = 10 'ft
            If MyI.UnitSystem > 1 Then
                MinB = 3.048 'meters
                'MinA is onstant depth ratio above
            End If
            MinB = Math.Max(MinB, MinA)

            If distanceFromEdge <= MinB Then
                Return 1 '0 to min distance from edge
            Else
                Return 0.5
            End If
        End Function

        ''' <summary>
        ''' Fills weight and stiffness by reference for debris codes 0 to 5, which match the
        ''' DEBRIS_TYPE constants. Any other code, including 6, gives weight −1 and stiffness 0 with
        ''' the name 'load type not defined'. Table values are in kips and kips/ft, reported first
        ''' and converted afterwards when UnitSystem is above 1.
        ''' </summary>
        Public Shared Sub SetTypicalMinimumDebrisProperties(ByRef Wdebris As Double, ByRef Ke As Double, ByRef TYPE_DEBRIS As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result)
            Dim myLoadName As String = "load type not defined"
            Select Case TYPE_DEBRIS
                Case 0
                    myLoadName = "Wood log pole debris"
                    Wdebris = 1 'kips
                    Ke = 4200 ' kips /ft
                Case 1
                    myLoadName = "Passenger vehicle debris"
                    Wdebris = 2.4 'kips
                    Ke = 72 'kips/ft
                Case 2
                    myLoadName = "Small vessel debris"
                    Wdebris = 2.5 'kips
                    Ke = 360 ' kips /ft
                Case 3
                    myLoadName = "20 ft shipping container debris"
                    Wdebris = 5 'kips
                    Ke = 2940 'kips/ft
                Case 4
                    myLoadName = "40 ft shipping container debris"
                    Wdebris = 8.4 'kips
                    Ke = 2040 'kips/ft
                Case 5
                    myLoadName = "Large timber debris"
                    Wdebris = 4 'kips
                    Ke = 8200 ' kips /ft
                Case Else
                    Wdebris = -1
                    Ke = 0
            End Select
            Call MyXML.Add_SimpleText(myLoadName & " weight and stiffness for impact load calculation:")
            Call MyXML.Add_SimpleEqual("w", "debris", Math.Round(Wdebris, 2), " kips per ASCE 7-22 table")
            Call MyXML.Add_SimpleEqual("k", "e.debris", Math.Round(Ke, 2), " kips/ft per ASCE 7-22 table")
            If MyI.UnitSystem > 1 Then
                Wdebris = Wdebris * DetermineUnitConvertorForce(1, MyI.UnitSystem)
                ' Stiffness is force per length, so it takes the force converter divided by ft_m.
                Ke = Ke * (DetermineUnitConvertorForce(1, MyI.UnitSystem) / ft_m) 'stiffness is per length
                'done this way to avoid problems due to ft to meter unit twists cases
                Call MyXML.Add_SimpleEqual("w", "debris", Math.Round(Wdebris, MyI.RoundF), MyI.UnitF & " per ASCE 7-22 table")
                Call MyXML.Add_SimpleEqual("k", "e.debris", Math.Round(Ke, MyI.RoundF + 1), MyI.UnitF & "/" & MyI.UnitL & " per ASCE 7-22 table")
            End If
        End Sub

        ''' <summary>
        ''' Helical piles return 2 at once. Otherwise the concrete section attached to this stress
        ''' point sets the shape, with diagonal and long-to-flow both False (0 converts to False,
        ''' and 0 = 1 is False), so a rectangle gives 2.0 and round codes give 1.2.
        ''' </summary>
        Public Shared Function GetDragCoefficientPileType(ByRef MyPile As MOD_Helical.Helical_Pile, ByRef MyN As Integer, ByRef Wres As MOD_HelicalPileResults.HelicalPileResults, ByRef iNODE As Integer)
            Dim DragCoeficient As Double = 2 'typical usage for steel cross section piles
            If MyPile.IsHelical = True Then Return DragCoeficient
            Dim FlowIsDiagonal As Boolean = 0
            With CType(MOD_3D_Project.NonHelicalSections(Wres.StressPoints(MyN).NHsectionID(iNODE)).GetConcreteSection, MOD_ConcreteSections.ConcreteSection)
                DragCoeficient = DragCoefficientConcreteShape(.Type, FlowIsDiagonal, 0 = 1)
            End With
            Return DragCoeficient
        End Function

        ''' <summary>
        ''' Starts at 2 and changes it only for WallType 0 with OptConsiderSoldierPileWithoutLagging
        ''' set, and for types 3 and 4 when spacing S exceeds Swater. The only call in this file
        ''' passes False, so a type 0 wall keeps 2 there.
        ''' </summary>
        Public Shared Function GetDragCoefficientWallType(ByRef w As MOD_Walls.Wall, ByRef MyI As MODprojectInfo.ProjectInformation, ByVal OptConsiderSoldierPileWithoutLagging As Boolean) As Double
            Dim DragCoeficient As Double = 2 'typical usage for steel cross section piles
            Select Case w.WallType
                Case 0
                    If OptConsiderSoldierPileWithoutLagging = True Then
                        Dim UseRconcrete As Boolean
                        Dim EctraWidth As Double
                        If MOD_Walls.WallUsesRConcrete(w, UseRconcrete, EctraWidth, MyI) = True Then
                            'conc lagging
                            Dim IsOctaOrRoundConcrete As Boolean = False
                            Dim FlowIsDiagonal As Boolean = False
                            ' This flag goes into the RectWallLongToFlow argument, so it only
                            ' changes the result for diaphragm shape code 0 (1.6 instead of 2.0).
                            If w.W > w.Swater Then IsOctaOrRoundConcrete = True 'actually it is a 16 sided wall, but just use round
                            DragCoeficient = DragCoefficientConcreteShape(w.Diaphragm(0).Type, FlowIsDiagonal, IsOctaOrRoundConcrete)
                        Else
                            'no conc lage
                            If Math.Round(w.W, 3) = Math.Round(w.Beam.D * MyI.ConvDX, 3) Then
                                'steel lagging.  Sheet piles not allowed in H=pile walls
                                Dim FlowIsDiagonalForSheetPileToFlow As Boolean = False
                                ' Reached when W equals the beam depth D times ConvDX, compared at
                                ' three decimals; the beam's steel shape code sets the
                                ' coefficient, never diagonal.
                                DragCoeficient = DragCoefficientSteelShape(w.Beam.Type, FlowIsDiagonalForSheetPileToFlow)
                            Else
                                'wood lagging
                                Dim IsOctaOrRoundConcrete As Integer = 4
                                Dim FlowIsDiagonal As Boolean = False
                                ' Other widths use shape code 4, which gives 1.2.
                                DragCoeficient = DragCoefficientConcreteShape(IsOctaOrRoundConcrete, FlowIsDiagonal, False)
                            End If
                        End If
                    End If
                ' A type 3 wall with S above Swater uses shape code 4 and gets 1.2; without that
                ' gap the default 2 stays.
                Case 3 'drilled shafts, never diagonal
                    If w.S > w.Swater Then
                        Dim ST As Integer = 4
                        Dim IsDiagonal As Boolean = False
                        DragCoeficient = DragCoefficientConcreteShape(ST, IsDiagonal, False)
                    End If
                Case 4
                    If w.S > w.Swater Then
                        Dim IsDiagonal As Boolean = False 'steel lagging
                        Dim IsOctaOrRoundConcrete As Boolean = False
                        If w.W > w.Swater Then IsOctaOrRoundConcrete = True 'actually it is a 16 sided wall, but just use round
                        ' Same gap test as type 3, but the first diaphragm's shape code decides,
                        ' with W above Swater passed as the RectWallLongToFlow flag.
                        DragCoeficient = DragCoefficientConcreteShape(w.Diaphragm(0).Type, IsDiagonal, IsOctaOrRoundConcrete)
                    End If

                Case Else
                    'others not done or needed because either piles are cohesive or not used widely or not implemented
            End Select

            Return DragCoeficient
        End Function
        ''' <summary>
        ''' Gap between elements, e.g. S 8 and Swater 2 give 6; a Swater at or above S gives 0.
        ''' </summary>
        Public Shared Function ReturnClearDistance(ByRef w As MOD_Walls.Wall) As Double
            Return Math.Max((w.S - w.Swater), 0)
        End Function


    End Class
    '###########################################################
    Public Class FloodAnalysisSettings
        'flood analysis settings should be used to define and manage all possible flood loading conditions and varibles
        'probably should not use any resources other than Math.
        Public Const RISK_CATEGORY_I As Integer = 0
        ''' <summary>
        ''' Risk categories are numbered from 0, so they serve directly as indexes into the CMRI
        ''' tables and display as RiskCategory + 1.
        ''' </summary>
        Public Const RISK_CATEGORY_II As Integer = 1
        Public Const RISK_CATEGORY_III As Integer = 2
        Public Const RISK_CATEGORY_IV As Integer = 3
        ''' <summary>
        ''' Location codes pick the CMRI table row and decide IsCoastal.
        ''' </summary>
        Public Const LOCATION_TYPE_GULFMEXICO As Integer = 0
        Public Const LOCATION_TYPE_OTHERCOASTAL As Integer = 1
        Public Const LOCATION_TYPE_GREATLAKES As Integer = 2
        Public Const LOCATION_TYPE_RIVERINE As Integer = 3

        '##########################################################
        Public Const DEBRIS_TYPE_WOOD_LOG_POLE As Integer = 0
        ''' <summary>
        ''' Codes 0 to 5 match the cases of SetTypicalMinimumDebrisProperties.
        ''' </summary>
        Public Const DEBRIS_TYPE_PASSENGER_VEHICLE As Integer = 1
        Public Const DEBRIS_TYPE_SMALL_VESSEL As Integer = 2
        Public Const DEBRIS_TYPE_20_FT_SHIPPING_CONTAINER As Integer = 3
        Public Const DEBRIS_TYPE_40_FT_SHIPPING_CONTAINER As Integer = 4
        Public Const DEBRIS_TYPE_LARGE_TIMBER As Integer = 5

        '######################################
        Public Const DEBRIS_TYPE_SHIP_BARGES As Integer = 6 'large vessel debris - Load directly to superstructure might need to cause general scour

        ''' <summary>
        ''' Default 0 means not performed, which makes GetFloodVelocityMax return 0 and so every
        ''' flow pressure 0.
        ''' </summary>
        Public CalculationMode As Integer = 0
        Public Const CALC_MODE_NOT_PERFORMED As Integer = 0
        Public Const CALC_MODE_ASCE7_22 As Integer = 1
        Public Const CALC_MODE_UserVelocity As Integer = 2
        ''' <summary>
        ''' Length per second; rescaled with U.L in ModifyUnits.
        ''' </summary>
        Public Vuser As Double = 0

        ''' <summary>
        ''' Selects how velocity varies from ground to water surface in all three pressure routines.
        ''' </summary>
        Public WaterVelocityDistribution As Integer = 0
        Public Const WATERV_EQUAL As Integer = 0
        Public Const WATER_TRIANG As Integer = 1
        Public Const WATER_TRAP As Integer = 2

        ''' <summary>
        ''' Percent from 0 to 100; divided by 100 when the trapezoidal profile sets the base
        ''' velocity.
        ''' </summary>
        Public VbasePercent As Double = 75 'when trapazoidial velocity is used,what % is it of total velocity


        ''' <summary>
        ''' Defaults are category I, for which CMRI and CvMax both give 1, and other coastal, which
        ''' IsCoastal counts as coastal.
        ''' </summary>
        Public RiskCategory As Integer = RISK_CATEGORY_I
        Public LocationType As Integer = LOCATION_TYPE_OTHERCOASTAL

        ''' <summary>
        ''' Read by WaterElevationSwellString to decide on which side the design stillwater label
        ''' shows.
        ''' </summary>
        Public WaterElevationMode As Integer = 0
        Public Const WATEREL_MODEL As Integer = 0
        Public Const WATEREL_ALLSIDES As Integer = 1
        Public Const WATEREL_LEFT As Integer = 2
        Public Const WATEREL_RIGHT As Integer = 3

        ''' <summary>
        ''' Lengths combined by SWELmri; all three scale with U.L in ModifyUnits.
        ''' </summary>
        Public DSLR As Double = 0
        Public Zdatum As Double = 0
        Public SWEL100 As Double = 0

        Public CMRI_MODE As Integer = 0
        Public Const CMRI_MODE_USER As Integer = 0
        Public Const CMRI_MODE_ASCE7_22 As Integer = 1
        Public CMRI As Double = 1.0
        ''' <summary>
        ''' Default 0 is user mode, so Cd 2 applies unless changed.
        ''' </summary>
        Public DragCoefficientMode As Integer = 0
        Public Const DragCoefficient_User As Integer = 0
        Public Const DragCoefficient_LinearStructure As Integer = 1
        Public Const DragCoefficient_AUTO As Integer = 2
        Public Cd As Double = 2

        ''' <summary>
        ''' Default 0 means no impact; DebrisASCETYPE default 2 selects the small vessel row when
        ''' typical ASCE debris is chosen.
        ''' </summary>
        Public DebrisImpactMode As Integer = 0
        Public DebrisASCETYPE As Integer = 2
        Public Const DebrisMode_None As Integer = 0
        Public Const DebrisMode_SimpleVessel As Integer = 1
        Public Const DebrisMode_ASCE7_TYP As Integer = 2
        Public Const DebrisMode_User As Integer = 3
        ''' <summary>
        ''' Read only in user impact mode, as a force and a force per length.
        ''' </summary>
        Public Wdebris As Double = 0
        Public Ke_debris As Double = 0

        Public HoverGWTtoApply As Double

        Public DebrisDamningClosureMode As Integer = 2
        Public Const DebrisDamning_None As Integer = 0
        Public Const DebrisDamning_ASCE7_22 As Integer = 1
        Public Const DebrisDamning_User As Integer = 2
        Public Ccx_User As Double = 0.7

        ''' <summary>
        ''' Full height (0) starts debris at ground; user height (1) measures DebrisHeightUser down
        ''' from the water surface.
        ''' </summary>
        Public DebrisDamningHeightMode As Integer = 0
        Public Const DebrisHeight_FULL As Integer = 0
        Public Const DebrisHeight_USER As Integer = 1
        Public DebrisHeightUser As Double = 0

        ''' <summary>
        ''' Auto follows the stage's DR_Side; only the wall-side routine acts on this value.
        ''' </summary>
        Public WallSideMode As Integer = 0
        Public Const WallSide_Auto As Integer = 0
        Public Const WallSide_Left As Integer = 1
        Public Const WallSide_Right As Integer = 2

        Public DebrisImpactDistribution As Integer = 0
        Public Const DebrisImpactDistribution_WallSpacing As Integer = 0
        Public Const DebrisImpactDistribution_User As Integer = 1

        Public DebrisDistributionWidth As Double = 1

        ''' <summary>
        ''' Field initialisers supply every default, so the constructor has nothing to set.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Gulf of Mexico and other coastal count as coastal, riverine and Great Lakes do not; any
        ''' other value is treated as coastal.
        ''' </summary>
        Public Function IsCoastal() As Boolean
            Select Case LocationType
                Case LOCATION_TYPE_OTHERCOASTAL, LOCATION_TYPE_GULFMEXICO
                    Return True
                Case LOCATION_TYPE_RIVERINE, LOCATION_TYPE_GREATLAKES
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' Copies every field one by one into a new object; all are value types, so the copy shares
        ''' nothing with the original. A field added to the class must also be added here, in
        ''' WriteToXML and in ReadXML, or it is lost on clone, save or load.
        ''' </summary>
        Public Function Clone() As FloodAnalysisSettings
            Return New FloodAnalysisSettings With {.CalculationMode = CalculationMode, .Vuser = Vuser _
             , .WaterVelocityDistribution = WaterVelocityDistribution, .VbasePercent = VbasePercent _
            , .RiskCategory = RiskCategory, .LocationType = LocationType, .DSLR = DSLR _
            , .Zdatum = Zdatum, .SWEL100 = SWEL100, .CMRI_MODE = CMRI_MODE, .CMRI = CMRI _
            , .DragCoefficientMode = DragCoefficientMode, .Cd = Cd, .DebrisImpactMode = DebrisImpactMode _
            , .DebrisASCETYPE = DebrisASCETYPE, .Wdebris = Wdebris, .Ke_debris = Ke_debris _
            , .HoverGWTtoApply = HoverGWTtoApply, .DebrisDamningClosureMode = DebrisDamningClosureMode _
            , .Ccx_User = Ccx_User, .DebrisDamningHeightMode = DebrisDamningHeightMode _
            , .DebrisHeightUser = DebrisHeightUser, .WallSideMode = WallSideMode _
            , .WaterElevationMode = WaterElevationMode, .DebrisDistributionWidth = DebrisDistributionWidth _
            , .DebrisImpactDistribution = DebrisImpactDistribution _
            }

        End Function
        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute and one child per field. Numbers
        ''' go through VB's implicit string conversion and are read back through CInt and CDbl in
        ''' ReadXML, both of which depend on the current culture.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional GENNAME As String = "FloodAnalysisSettings")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("CalculationMode", CalculationMode)

            w.WriteElementString("Vuser", Vuser)

            w.WriteElementString("WaterVelocityDistribution", WaterVelocityDistribution)
            w.WriteElementString("VbasePercent", VbasePercent)

            w.WriteElementString("RiskCategory", RiskCategory)
            w.WriteElementString("LocationType", LocationType)

            w.WriteElementString("DSLR", DSLR)
            w.WriteElementString("Zdatum", Zdatum)
            w.WriteElementString("SWEL100", SWEL100)

            w.WriteElementString("CMRI_MODE", CMRI_MODE)
            w.WriteElementString("CMRI", CMRI)
            w.WriteElementString("DragCoefficientMode", DragCoefficientMode)
            w.WriteElementString("Cd", Cd)

            w.WriteElementString("DebrisImpactMode", DebrisImpactMode)
            w.WriteElementString("DebrisASCETYPE", DebrisASCETYPE)
            w.WriteElementString("Wdebris", Wdebris)
            w.WriteElementString("Ke_debris", Ke_debris)
            w.WriteElementString("HoverGWTtoApply", HoverGWTtoApply)

            w.WriteElementString("DebrisDamningClosureMode", DebrisDamningClosureMode)
            w.WriteElementString("Ccx_User", Ccx_User)
            w.WriteElementString("DebrisDamningHeightMode", DebrisDamningHeightMode)
            w.WriteElementString("DebrisHeightUser", DebrisHeightUser)

            w.WriteElementString("WallSideMode", WallSideMode)
            w.WriteElementString("WaterElevationMode", WaterElevationMode)

            w.WriteElementString("DebrisDistributionWidth", DebrisDistributionWidth)
            w.WriteElementString("DebrisImpactDistribution", DebrisImpactDistribution)

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Matches children by LocalName; unknown names are skipped and missing ones leave the
        ''' current values, so initialiser defaults survive for files that lack a field. CInt rounds
        ''' non-integer text to a whole number.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each n As XmlNode In wn

                Select Case n.LocalName
                    Case "CalculationMode" : CalculationMode = CInt(n.InnerText)

                    Case "Vuser" : Vuser = CDbl(n.InnerText)

                    Case "WaterVelocityDistribution" : WaterVelocityDistribution = CInt(n.InnerText)
                    Case "VbasePercent" : VbasePercent = CDbl(n.InnerText)

                    Case "RiskCategory" : RiskCategory = CInt(n.InnerText)
                    Case "LocationType" : LocationType = CInt(n.InnerText)
                    Case "DSLR" : DSLR = CDbl(n.InnerText)
                    Case "Zdatum" : Zdatum = CDbl(n.InnerText)
                    Case "SWEL100" : SWEL100 = CDbl(n.InnerText)

                    Case "CMRI_MODE" : CMRI_MODE = CInt(n.InnerText)
                    Case "CMRI" : CMRI = CDbl(n.InnerText)
                    Case "DragCoefficientMode" : DragCoefficientMode = CInt(n.InnerText)
                    Case "Cd" : Cd = CDbl(n.InnerText)

                    Case "DebrisImpactMode" : DebrisImpactMode = CInt(n.InnerText)
                    Case "DebrisASCETYPE" : DebrisASCETYPE = CInt(n.InnerText)
                    Case "Wdebris" : Wdebris = CDbl(n.InnerText)
                    Case "Ke_debris" : Ke_debris = CDbl(n.InnerText)
                    Case "HoverGWTtoApply" : HoverGWTtoApply = CDbl(n.InnerText)

                    Case "DebrisDamningClosureMode" : DebrisDamningClosureMode = CInt(n.InnerText)
                    Case "Ccx_User" : Ccx_User = CDbl(n.InnerText)
                    Case "DebrisDamningHeightMode" : DebrisDamningHeightMode = CInt(n.InnerText)
                    Case "DebrisHeightUser" : DebrisHeightUser = CDbl(n.InnerText)

                    Case "WallSideMode" : WallSideMode = CInt(n.InnerText)
                    Case "WaterElevationMode" : WaterElevationMode = CInt(n.InnerText)

                    Case "DebrisDistributionWidth" : DebrisDistributionWidth = CDbl(n.InnerText)
                    Case "DebrisImpactDistribution" : DebrisImpactDistribution = CInt(n.InnerText)

                End Select
            Next
        End Sub
        ''' <summary>
        ''' Empty unless the mode is ASCE 7-22, the elevation mode is not the model, and SWEL100
        ''' differs from Zdatum. All-sides mode returns the label for either side; left and right
        ''' modes return it only for the matching side, −1 or 1. The category shows one-based, e.g.
        ''' RiskCategory 1 gives ' (SWELL.CAT 2)'.
        ''' </summary>
        Public Function WaterElevationSwellString(ByRef MyWallSide As Integer) As String 'positive on right side, negative on left side .  Used to show in Water Elevation Input flood options
            If CalculationMode <> FloodAnalysisSettings.CALC_MODE_ASCE7_22 Then Return ""
            If WaterElevationMode = FloodAnalysisSettings.WATEREL_MODEL Then Return ""
            If SWEL100 = Zdatum Then Return ""
            Dim DesignSwellString As String = " (SWELL.CAT " & RiskCategory + 1 & ")"
            Select Case WaterElevationMode
                Case FloodAnalysisSettings.WATEREL_ALLSIDES
                    Return DesignSwellString
                Case FloodAnalysisSettings.WATEREL_LEFT
                    If MyWallSide = -1 Then Return DesignSwellString
                    Return "" 'right side - pile results only
                Case FloodAnalysisSettings.WATEREL_RIGHT
                    If MyWallSide = 1 Then Return DesignSwellString
                    Return "" 'left side - pile results only
            End Select
            Return "" 'Model mode - should not get here but protecting against error/exception
        End Function

        ''' <summary>
        ''' Lengths multiply by U.L, forces by U.F, and the stiffness Ke_debris by U.F / U.L;
        ''' VbasePercent, Cd, Ccx_User and CMRI are ratios and stay unchanged. For example, with U.L
        ''' of 2 a SWEL100 of 10 becomes 20. With DoRound, lengths round to U.rL digits and weight
        ''' and stiffness to U.rF.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
            SWEL100 = SWEL100 * U.L
            Vuser = Vuser * U.L
            DebrisHeightUser = DebrisHeightUser * U.L
            Zdatum *= U.L
            DSLR *= U.L
            DebrisDistributionWidth *= U.L


            Wdebris *= U.F
            Ke_debris *= U.F / U.L
            HoverGWTtoApply *= U.L

            If DoRound Then
                SWEL100 = Math.Round(SWEL100, U.rL)
                Vuser = Math.Round(Vuser, U.rL)
                DebrisHeightUser = Math.Round(DebrisHeightUser, U.rL)
                Zdatum = Math.Round(Zdatum, U.rL)
                DSLR = Math.Round(DSLR, U.rL)
                DebrisDistributionWidth = Math.Round(DebrisDistributionWidth, U.rL)

                Wdebris = Math.Round(Wdebris, U.rF)
                Ke_debris = Math.Round(Ke_debris, U.rF)
                HoverGWTtoApply = Math.Round(HoverGWTtoApply, U.rL)
            End If
        End Sub
    End Class 'class shared by project dataspace and flood flat disk loading

End Module
