' Computes, for one construction stage, the allowable hydraulic-fracture pressure at each point of
' a micro-tunnel alignment. When thrust mode is on, it also computes soil side resistance, torque
' and the cumulative push or pull thrust. It can then run bending and combined-stress checks. The
' stage routine first stores curve radii and weight per length on every point. It then runs
' per-point fracture, sampling and unit-resistance steps, and on the first active stage integrates
' the thrust along the alignment. All steps share the instance's mode settings and write into each
' point's INST record, so radii and weights must be set before the resistance steps read them.
Partial Module MOD_MicroTunnelHYDcalculator

    Partial Public Class MicroTunnelHydraulicFractureCalculator

        ''' <summary>
        ''' Updates every point of o in place for stage o.MyN, which is clamped to zero or above
        ''' before it indexes borings, water and surface lookups.
        ''' </summary>
        Public Sub CalculateForHYDfractureStageResultP3(ByRef o As HydFractureStageResults, ByRef p As MOD_SubwayAlignment.SubwayAlignment, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MySoils As List(Of MODsoils.Soil))
            Dim SoilArray As New List(Of MODsoils.Soil)
            Dim BaseSoilArray As New List(Of MODsoils.Soil)

            MODsoils.Soil.CopyArray(MySoils, SoilArray, False, True)
            ' The side-resistance step reads layer soils from this copy, while the
            ' fracture-pressure call receives MySoils directly.
            MODsoils.Soil.CopyArray(MySoils, BaseSoilArray, False, True)

            o.MyN = Math.Max(o.MyN, 0)

            Dim tempUserCode As New General_SoilCode

            ' Fills tempUserCode from the first design section and passes it to the surcharge step
            ' for every point.
            P3.DesignSections(0).Return_TempUserCode(0, tempUserCode)
            Dim gw As Double = P3.DesignSections(0).Water(0).g
            ' Half the converted diameter, so this is a radius; for example DiameterDX 2.0 with
            ' ConvDX 1 gives 1.0, used as the crown and invert offset when sampling soil.
            Dim D_pipe As Double = p.DiameterDX * P3.GeneralInfo.ConvDX * 0.5
            Dim UndrainedMode As Integer = 0
            ' Resolved once; every point's industry-method resistance uses the same section
            ' properties.
            Dim myBeam As SteelBeam = GetSteelBeamFromSubwayAlignment(p, P3)
            Dim FinalStage As Integer
            Dim FirstStage As Integer

            ' Curve radii and per-length weights must be on the points before the loop, because
            ' SideResistanceIndustryBasicMethod reads INST.CurveRadius and INST.sectionWeight.
            SetCurveRadiusValues(o, P3.GeneralInfo, P3, p)
            SetPipeWeightAndUpliftsEtc(o, p, P3)

            FinalStage = P3.MaxNumberOfStages()
            ' Thrust is integrated only when the current stage equals this first active stage.
            FirstStage = p.ReturnFirstActiveStage(FinalStage)

            For Each pt As HYDfractureResultPoint In o.PT
                Dim B As Boring = P3.GetBoringAtFEM3D(pt.PT.X, pt.PT.Y, o.MyN)

                Dim ELW As Double = P3.GetWaterElevation(pt.PT.X, pt.PT.Y, o.MyN, P3.DesignSections(0))
                ' Pore pressure at the pipe axis, zero above the water table; for example ELW 100,
                ' Z 90, gw 62.4 and ConvG 1 give 624.
                Dim PW As Double = gw * (Math.Max(0, (ELW - pt.PT.Z))) * P3.GeneralInfo.ConvG
                Dim q As Double
                q = 0

                pt.ELground = B.MyLayers(1).EL
                ' The project surface elevation for this stage replaces the boring's top-layer
                ' elevation, and the boring is then adjusted to it.
                pt.ELground = P3.GetSurfaceElevation(pt.PT.X, pt.PT.Y, o.MyN)

                B.AdjustBoringForSurfaceElevation(pt.ELground)
                pt.ELW = ELW

                ' Surcharge is passed as 0 and D_pipe as the radius, and the fracture pressure is
                ' written into pt.
                CalculateHYDpressureDelftOnBoring(B, pt.PT.Z, ELW, PW, 0, D_pipe, P3.GeneralInfo, MySoils, gw, UndrainedMode, pt)
                Call SetSurcharges3D(pt, o.MyN, tempUserCode, 0.25, P3)
                ' Recomputes pALLOW for every point of o on each pass, so after the last iteration
                ' all points reflect their final pMAX.
                SetPallowFrac(o)

                If Me.ThrustCalcMode > 0 Then
                    ' q stays 0, so no surcharge is added to the sampled vertical effective
                    ' stresses.
                    SetResPointSideResETC(B, ELW, q, D_pipe, P3.GeneralInfo, BaseSoilArray, gw, UndrainedMode, pt, myBeam)
                End If
            Next

            If Me.ThrustCalcMode > 0 Then
                ' FromStart is the inverse of StartsFromMinX, so a true StartsFromMinX integrates
                ' from the last point back toward index 0.
                Dim StartsFromSTart As Boolean = Not p.HYDsettings.StartsFromMinX
                If Me.PipeWeightMethod > 0 Then
                    ' Recomputes sectionWeight on every point right before the thrust integration
                    ' reads it.
                    SetPipeWeightAndUpliftsEtc(o, p, P3)
                End If
                If FirstStage = o.MyN Then
                    Call CalculatePushPullThrust(o, P3.GeneralInfo, StartsFromSTart)
                End If
            End If

            If Me.InstallationStressCalculation > 0 Then
                'calculate normal stress there (ZERO Surcharge is applied - even though in CALCULATEPIPE, it will be reset to the maximum value of hydr fracture if needded)
                Call PerformBendingAnalysis(o, P3.GeneralInfo, P3, p)
                PerformCombinedStressAnalysis(o, P3.GeneralInfo, p, P3, FinalStage, False)
            End If
        End Sub
        Public Sub SetSurcharges3D(ByRef pt As HYDfractureResultPoint, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef v As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        End Sub

        ''' <summary>
        ''' pALLOW = pMAX / FS for every point; for example pMAX 30 and FS 1.5 give 20, and FS 0
        ''' gives infinite or NaN values under Double division.
        ''' </summary>
        Public Sub SetPallowFrac(ByRef r As HydFractureStageResults)
            For Each p As HYDfractureResultPoint In r.PT
                p.pALLOW = p.pMAX / FS
            Next
        End Sub
        Public Sub SetResPointSideResETC(ByRef B As Boring, ByRef ELW As Double, ByRef q As Double, ByRef Ro As Double, ByRef MyI As ProjectInformation, ByRef SL As List(Of Soil), ByRef gw As Double, ByVal UndrainedMode As Integer, ByRef RES As HYDfractureResultPoint, ByRef sb As SteelBeam)
            RES.INST.PTS = New List(Of HDDinstallResultSoilPoint)
            Dim ELAR As New List(Of Double)
            Dim LOC As New List(Of Integer)
            ' PointMode 0 samples only the axis (location 0), and mode 1 samples crown, axis and
            ' invert (locations 1, 0, 2), so Z 50 with Ro 1 gives 51, 50 and 49. Any other mode
            ' leaves the list empty, and the torque step then returns zero.
            Select Case Me.PointMode
                Case 0
                    ELAR.Add(RES.PT.Z)
                    LOC.Add(0)
                Case 1
                    ELAR.Add(RES.PT.Z + Ro)
                    LOC.Add(1)
                    ELAR.Add(RES.PT.Z)
                    LOC.Add(0)
                    ELAR.Add(RES.PT.Z - Ro)
                    LOC.Add(2)
            End Select

            ' Cnt keeps LOC aligned with the elevation being processed.
            Dim Cnt As Integer = -1
            For Each EL As Double In ELAR
                Cnt = Cnt + 1
                Dim pc As New HDDinstallResultSoilPoint
                pc.Location = LOC(Cnt)

                Dim PWTEL As Double = Math.Max(0, (ELW - EL)) * gw * MyI.ConvG
                ' Vertical effective stress at the sample elevation from the boring, using the
                ' pore pressure at that elevation, plus surcharge q.
                pc.sve = SVE_BASE_BORING(EL, ELW, PWTEL, B, True, SL, MyI, gw) + q
                Dim INX As Integer = B.LayerIndexAtEL(EL)
                ' Soil and Ko are copied only for a positive layer index; otherwise pc.SL and
                ' pc.Ko keep their defaults.
                If INX > 0 Then
                    SL(B.MyLayers(INX).LayerIndx).CopyTo(pc.SL, False, False)
                    ' Adjusts the copied soil in place, so the layer soil in SL is unchanged.
                    AdjustSoilForUndrainedState(UndrainedMode, pc.SL, pc.SL)
                    pc.Ko = B.MyLayers(INX).Ko
                End If

                RES.INST.PTS.Add(pc)
            Next
            ' Unit resistances must exist before CalculateTorquesPushEtc integrates
            ' sideResistanceTop and sideResistanceCenter.
            Call SetResPointSideResistances(RES, MyI, ThrustCalcMode, sb)

            Call CalculateTorquesPushEtc(RES)
        End Sub

        ''' <summary>
        ''' Turns each sample's sve into earth pressure Pe and unit side resistances. Thrust modes 0
        ''' and 1 use adhesion plus friction, and mode 2 uses the industry method. Any other mode
        ''' leaves the samples untouched.
        ''' </summary>
        Public Sub SetResPointSideResistances(ByRef RES As HYDfractureResultPoint, ByRef MyI As ProjectInformation, ByRef MyThrustMode As Integer, ByRef sb As SteelBeam)

            Dim AdhesionPerc As Double = 1
            ' Adhesion counts fully unless AdhesionMode is 1; Delta scales tan(φ), so DeltaPercent
            ' 50 gives 0.5.
            If Me.AdhesionMode = 1 Then AdhesionPerc = Me.AdhesionPercent / 100
            Dim Delta As Double = Me.DeltaPercent / 100

            Select Case MyThrustMode
                Case 0, 1
                    Select Case Me.TopArchingMode
                        Case 0
                            For Each Pt As HDDinstallResultSoilPoint In RES.INST.PTS

                                Pt.Pe = Pt.sve

                                'delta settings

                                Pt.sideResistanceCenter = MyI.ConvC * Pt.SL.c * AdhesionPerc + Pt.sve * Delta * Math.Tan(RAD(Pt.SL.FR)) * Pt.Ko
                                ' With c 0, sve 1000, Delta 0.5, φ 30° and Ko 0.5, the center
                                ' gives 1000·0.5·0.577·0.5 ≈ 144. The top omits Ko from the
                                ' friction term but adds sve·Delta·|sin αv|·Ko, so with αv 0 it
                                ' gives ≈ 289.
                                Pt.sideResistanceTop = MyI.ConvC * Pt.SL.c * AdhesionPerc + Pt.sve * Delta * Math.Tan(RAD(Pt.SL.FR)) + Pt.sve * Delta * Math.Abs(Math.Sin(RES.INST.AlphaVRAD)) * Pt.Ko
                            Next
                        Case 1
                            For Each Pt As HDDinstallResultSoilPoint In RES.INST.PTS
                                ' Cover is measured from ground to axis plus the pipe radius, and
                                ' the arching factor K replaces both the friction term and Ko, so
                                ' top and center are equal.
                                Dim MyValue As Double = RES.ELground - RES.PT.Z + RES.Rpipe
                                Dim K As Double = ASTM_F1962_kArching(Pt.SL, MyValue, Delta, MyI, 2 * RES.Rpipe)
                                Pt.Pe = K * Pt.sve
                                Pt.sideResistanceCenter = MyI.ConvC * Pt.SL.c * AdhesionPerc + Pt.sve * K
                                Pt.sideResistanceTop = Pt.sideResistanceCenter
                            Next
                    End Select
                Case 2 'industry basic method
                    For Each Pt As HDDinstallResultSoilPoint In RES.INST.PTS
                        Select Case Me.TopArchingMode
                            Case 0
                                ' Pe averages vertical and horizontal stress; sve 1000 with Ko 0.5
                                ' gives 750.
                                Pt.Pe = 0.5 * (Pt.sve * (1 + Pt.Ko))
                            Case 1
                                Dim MyValue As Double = RES.ELground - RES.PT.Z + RES.Rpipe
                                Dim K As Double = ASTM_F1962_kArching(Pt.SL, MyValue, Delta, MyI, 2 * RES.Rpipe)
                                Pt.Pe = K * Pt.sve
                        End Select

                        ' Top and center share one value, computed from the point's curvature and
                        ' weight with Pe used as the push friction.
                        Pt.sideResistanceTop = Me.SideResistanceIndustryBasicMethod(RES, sb, MyI, Pt.Pe)
                        Pt.sideResistanceCenter = Pt.sideResistanceTop
                    Next
            End Select


        End Sub
        ''' <summary>
        ''' ASTM F1962 arching factor, returning 0 for non-positive cover. With δ =
        ''' atan(deltaP·tanφ), φ 30°, deltaP 1, Ka 1/3 and H/D 5, x = Ka·H/D·tan15° ≈ 0.447 and k =
        ''' (1 − e^(−2x))/(2x) ≈ 0.661. A zero friction angle makes numerator and denominator both
        ''' zero, giving NaN.
        ''' </summary>
        Public Function ASTM_F1962_kArching(ByRef sl As Soil, ByRef Hcover As Double, ByRef deltaP As Double, ByRef MyI As ProjectInformation, ByRef Dpipe As Double) As Double
            'F1962
            'k = 1 - e^(-2*Ka*H/D * TAN(delta/2)) / 2*(Ka*H/D)*TAN(delta/2)

            If Hcover <= 0 Then
                Return 0
            End If

            Dim FR As Double = RAD(sl.FR)
            Dim D As Double = Dpipe
            Dim Ka As Double = Rankine_Ka(FR)
            Dim DELTAangle As Double = Math.Atan(deltaP * Math.Tan(FR))
            Dim CALC As Double = -2 * Ka * Hcover / D * Math.Tan(DELTAangle / 2)
            Return (1 - Math.Exp(CALC)) / (2 * (Ka * Hcover / D) * Math.Tan(DELTAangle / 2))
        End Function
        ''' <summary>
        ''' Integrates the unit side resistance around the circumference 2π·Ro into a force per
        ''' length, and multiplies each part by Rpipe to get torque. aA weights the center value, aB
        ''' the top value and aC the share of arc. Sample counts other than 1 or 3 leave the weight
        ''' lists empty and the results zero.
        ''' </summary>
        Public Sub CalculateTorquesPushEtc(ByRef RES As HYDfractureResultPoint)
            RES.INST.TORQUE = 0
            RES.INST.SideResistance = 0
            If RES.INST.PTS.Count = 0 Then Exit Sub
            If RES.INST.PTS Is Nothing Then Exit Sub
            Dim aA As New List(Of Double)
            Dim aB As New List(Of Double)
            Dim aC As New List(Of Double)
            Dim LocIndx As New List(Of Integer)
            ' With one sample, two entries of equal arc each take half the circumference, one at
            ' twice the center value and one at twice the top value. For example Ro 1, center 100
            ' and top 200 give π·200 + π·400 ≈ 1885.
            If RES.INST.PTS.Count = 1 Then
                aA.Add(2)
                aB.Add(0)
                aC.Add(1)
                LocIndx.Add(0)
                aA.Add(0)
                aB.Add(2)
                aC.Add(1)
                LocIndx.Add(0)
            ElseIf RES.INST.PTS.Count = 3 Then
                Dim ZZ As Integer = -1
                For Each pt As HDDinstallResultSoilPoint In RES.INST.PTS
                    ZZ = ZZ + 1
                    LocIndx.Add(ZZ)
                    ' With three samples, the axis gets aC 2 (half the arc) at twice its center
                    ' value, and crown and invert each get a quarter of the arc at their top
                    ' value.
                    Select Case pt.Location
                        Case 0
                            aA.Add(2)
                            aB.Add(0)
                            aC.Add(2)
                        Case Else
                            aA.Add(0)
                            aB.Add(1)
                            aC.Add(1)
                    End Select
                Next
            End If

            Dim SUMdeltaA As Double = 0
            For Each MyValue As Double In aC
                SUMdeltaA = SUMdeltaA + MyValue
            Next

            Dim TORQUE As Double = 0
            Dim PushSUM As Double = 0
            Dim TotSideRes As Double = 0
            Dim SideRes As Double = 0
            Dim TotTQtogo As Double = RES.Ro * Math.PI * 2

            For Ix As Integer = 0 To LocIndx.Count - 1
                Dim Indx As Integer = LocIndx(Ix)
                Dim deltaA As Double = TotTQtogo * aC(Ix) / SUMdeltaA
                SideRes = RES.INST.PTS(Indx).sideResistanceTop * aB(Ix) + RES.INST.PTS(Indx).sideResistanceCenter * aA(Ix)

                PushSUM = PushSUM + SideRes * deltaA
                TORQUE = TORQUE + SideRes * deltaA * RES.Rpipe
            Next
            RES.INST.TORQUE = TORQUE
            RES.INST.SideResistance = PushSUM

        End Sub
        ''' <summary>
        ''' Accumulates thrust point to point by the trapezoid rule on SideResistance; points 10
        ''' apart with 100 and 120 add 1100. FromStart true starts at index 1 and walks upward from
        ''' index 0. Otherwise it walks down from the second-to-last point, seeded by the last. The
        ''' seed point keeps zero thrust.
        ''' </summary>
        Public Sub CalculatePushPullThrust(ByRef RES As HydFractureStageResults, ByRef MyI As ProjectInformation, Optional ByVal FromStart As Boolean = False)
            Dim MyN As Integer = RES.PT.Count - 1
            Dim STARTER As Integer = 1
            Dim EndBRK As Integer = MyN
            Dim myDIR As Integer = 1

            If FromStart = False Then
                STARTER = MyN - 1
                EndBRK = 0
                myDIR = -1
            End If

            For Each p As HYDfractureResultPoint In RES.PT
                p.INST.TotalThrustToPoint = 0
                p.INST.DragPointResistance = 0
            Next

            ' Converted once, because the drag value is the same for every segment.
            Dim FluidDragInStressUnits As Double = ConvertFluidDragToStressUnits(MyI, Me.FluidDragResistance)

            For I = STARTER To EndBRK Step myDIR
                Dim pT0 As HYDfractureResultPoint = RES.PT(I - myDIR)
                Dim pT1 As HYDfractureResultPoint = RES.PT(I)
                Dim deltaL As Double = Node_Distance(pT0.PT, pT1.PT)

                pT1.INST.TotalThrustToPoint = pT0.INST.TotalThrustToPoint + deltaL * 0.5 * (pT0.INST.SideResistance + pT1.INST.SideResistance)
                ' Any nonzero mode enters this block, but only mode 1 adds the per-length drag
                ' 2π·Rpipe·f times the segment length; the hydrokinetic term applies for every
                ' nonzero mode.
                If KineticDragCalculationMode Then
                    Select Case KineticDragCalculationMode
                        Case 1
                            'drag resistance per unit length
                            pT1.INST.DragPointResistance = 2 * Math.PI * pT0.Rpipe * FluidDragInStressUnits
                            pT1.INST.TotalThrustToPoint += deltaL * pT1.INST.DragPointResistance
                    End Select

                    'hydrokinetic resistance
                    Dim FluidHydr As Double = 0
                    Select Case Me.HydrokineticCalcMode
                        Case 0 'value from literature
                            FluidHydr = 1.44 '[psf]
                            ' Both hydrokinetic modes use 70 scaled by the stress converter when
                            ' UnitSystem > 1, so FluidHydrokineticPressure only matters otherwise;
                            ' there 10 becomes 10·0.144/1000 = 0.00144.
                            If MyI.UnitSystem > 1 Then
                                FluidHydr = 70 * ModMain.DetermineUnitConvertorStress(2, MyI.UnitS)
                            Else
                                'nothing
                            End If
                        Case 1
                            FluidHydr = Me.FluidHydrokineticPressure
                            If MyI.UnitSystem > 1 Then
                                FluidHydr = 70 * ModMain.DetermineUnitConvertorStress(2, MyI.UnitS)
                            Else
                                FluidHydr = FluidHydr * 0.144 / 1000
                            End If
                    End Select

                    ' Pressure on half the annulus between Rpipe and Ro, added once per point and
                    ' not scaled by segment length.
                    pT1.INST.HydrokineticResistance = FluidHydr * Math.PI * (pT1.Rpipe ^ 2 - pT1.Ro ^ 2) / 2
                    pT1.INST.TotalThrustToPoint += pT1.INST.HydrokineticResistance
                End If

                If PipeWeightMethod > 0 Then
                    ' Weight along the slope, signed by the rise from pT0 to pT1; w 50, ΔL 10 and
                    ' ΔZ 1 give 500·sin(0.1) ≈ 49.9.
                    pT1.INST.sectionWeightForce = deltaL * pT1.INST.sectionWeight * Math.Sin((pT1.PT.Z - pT0.PT.Z) / deltaL)
                    pT1.INST.TotalThrustToPoint += pT1.INST.sectionWeightForce
                End If
            Next
        End Sub
        ''' <summary>
        ''' Values pass through for UnitSystem &gt; 1, otherwise they are multiplied by 144/1000, so
        ''' 5 becomes 0.72.
        ''' </summary>
        Public Function ConvertFluidDragToStressUnits(ByRef MyI As ProjectInformation, ByRef valINIT As Double) As Double
            If MyI.UnitSystem > 1 Then
                Return valINIT
            Else
                Return valINIT * 144 / 1000
            End If
        End Function
        ''' <summary>
        ''' Weight per length comes from the utility section if its tag resolves, else from the
        ''' first construction section's tunnel, else it is 0. DUFT is the full outer area and
        ''' DeltaF the bore area. The clamped result is written to every point.
        ''' </summary>
        Public Sub SetPipeWeightAndUpliftsEtc(ByRef RES As HydFractureStageResults, ByRef u As MOD_SubwayAlignment.SubwayAlignment, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim WeightPerLength As Double = 0.0
            Dim DeltaF As Double = 0
            Dim DUFT As Double = 0
            Dim USF As MOD_UtilitySection.UtilitySection
            Dim gW_bulk As Double = P3.DesignSections(0).Water(0).g * P3.GeneralInfo.ConvG
            Dim gW_free As Double = gW_bulk * Me.FluidDensityFactor
            Dim gSteel As Double = gW_bulk
            USF = MOD_UtilitySection.UtilitySection.ReturnFromTag(P3.UtilitySections, u.UtilitySectionTag)
            If USF IsNot Nothing Then
                WeightPerLength = USF.ReturnWeight(P3)
                DUFT = Math.PI * USF.BM.D ^ 2 / 4 * Math.Pow(P3.GeneralInfo.ConvDX, 2)
                DeltaF = Math.PI * (USF.BM.D - 2 * USF.BM.tP) ^ 2 / 4 * Math.Pow(P3.GeneralInfo.ConvDX, 2)
            Else
                'tunnel pipe liner is checking
                If u.ConstructionSections.Count > 0 Then
                    Dim TS As TunnelSection = TunnelSection.ReturnBasedOnTag(u.ConstructionSections(0).TUNNEL_SECTION_TAG, P3.TunnelSections)
                    If TS IsNot Nothing Then
                        WeightPerLength = TS.ReturnTotalWeigth(P3.Linings)
                        Dim Area As Double = TS.ReturnCrossSectionArea(P3.Linings)
                        Dim AreaOpening As Double = TS.ReturnOpeningArea(P3.Linings)
                        DeltaF = AreaOpening
                        DUFT = TS.ReturnFullArea(P3.Linings)
                    End If
                End If

            End If
            ' Method 1 adds a full bore of water, method 3 the filled fraction and method 0 zeroes
            ' the weight; other values keep the dry weight. For example 100 + 62.4·1 = 162.4.
            Select Case Me.PipeWeightMethod
                Case 1
                    WeightPerLength = WeightPerLength + gW_bulk * DeltaF
                Case 3 'partially full
                    WeightPerLength = WeightPerLength + gW_bulk * DeltaF * Me.PipePercentFilled / 100
                Case 0 'empty
                    WeightPerLength = 0
            End Select

            ' Buoyancy over the outer area uses bulk water in mode 1 and density-scaled water in
            ' mode 2; 162.4 − 62.4·1.2 = 87.52.
            Select Case Me.PipeUpliftMethod
                Case 1
                    WeightPerLength = WeightPerLength - gW_bulk * DUFT
                Case 2
                    WeightPerLength = WeightPerLength - gW_free * DUFT
                Case 0 'nothing
            End Select
            WeightPerLength = Math.Max(WeightPerLength, 0)
            For Each p As HYDfractureResultPoint In RES.PT
                p.INST.sectionWeight = WeightPerLength
            Next
        End Sub

        ''' <summary>
        ''' Supplies the section whose E and tP drive the industry method. Zero E or Fy on a utility
        ''' beam falls back to the first steel entry. Otherwise a pipe is built from the lining's
        ''' mean radius and thickness, or from the alignment diameter with a default wall.
        ''' </summary>
        Public Function GetSteelBeamFromSubwayAlignment(ByRef u As MOD_SubwayAlignment.SubwayAlignment, ByRef P3 As MOD_3D_Project.Project3D_Deep) As SteelBeam
            Dim USF As MOD_UtilitySection.UtilitySection
            Dim myBeam As New SteelBeam
            myBeam.D = u.DiameterDX
            USF = MOD_UtilitySection.UtilitySection.ReturnFromTag(P3.UtilitySections, u.UtilitySectionTag)
            If USF IsNot Nothing Then
                myBeam = USF.BM
                If myBeam.E = 0 Then myBeam.E = P3.Steel(0).E
                If myBeam.Fy = 0 Then myBeam.Fy = P3.Steel(0).Ft(0)
            Else
                If u.ConstructionSections.Count > 0 Then
                    Dim TS As TunnelSection = TunnelSection.ReturnBasedOnTag(u.ConstructionSections(0).TUNNEL_SECTION_TAG, P3.TunnelSections)
                    Dim rAve As Double = TS.r
                    Dim THK As Double = TS.ReturnThickness(P3.Linings)

                    Dim LINE As String = ConstructPipeDesignation(P3.GeneralInfo, rAve * 2, THK)

                    Dim LiningSteel As SteelBeam = P3.Linings(TS.LiningId_final).getSteelSection()
                    Dim oldYild As Double = LiningSteel.Fy
                    Dim OLDE As Double = LiningSteel.E
                    ' Yield and modulus are saved before and reassigned after, so the result
                    ' carries the lining's values whatever PipeSectionEnter sets.
                    PipeSectionEnter(LINE, False, myBeam, P3.GeneralInfo)
                    myBeam.Fy = oldYild
                    myBeam.E = OLDE
                Else
                    ' Default wall is 0.375, or 0.01·ConvLD when UnitSystem > 1.
                    Dim THK As Double = 0.375
                    If P3.GeneralInfo.UnitSystem > 1 Then
                        THK = 0.01 * P3.GeneralInfo.ConvLD
                    End If
                    Dim OP As String = ConstructPipeDesignation(P3.GeneralInfo, myBeam.D, THK)
                    Dim oldYild As Double = P3.Steel(0).Ft(0)
                    Dim OLDE As Double = P3.Steel(0).E
                    PipeSectionEnter(OP, False, myBeam, P3.GeneralInfo)
                    myBeam.Fy = oldYild
                    myBeam.E = OLDE
                End If
            End If
            Return myBeam
        End Function
        Public Function SideResistanceIndustryBasicMethod(ByRef P As HYDfractureResultPoint, ByRef S As SteelBeam, ByRef MyI As ProjectInformation, ByRef Pext As Double) As Double
            Dim minxRadius As Double = 10000

            Dim Delta As Double = Me.DeltaPercent / 100

            Dim E_Pip As Double = S.E * MyI.ConvFY
            E_Pip = E_Pip * MyI.ConvLD ^ 2
            Dim A_pipe As Double = 1
            Dim t_pip As Double = S.tP * MyI.ConvDX
            ' A radius of 0 or above 10000 counts as straight, giving weight·Delta·tanφ;
            ' 50·0.5·0.577 ≈ 14.4.
            If P.INST.CurveRadius = 0 Or P.INST.CurveRadius > minxRadius Then
                Return P.INST.sectionWeight * Delta * Math.Tan(Mod_Math.RAD(P.FR))
            Else
                Dim PushFrs As Double = Pext * Delta * Math.Tan(Mod_Math.RAD(P.FR))
                ' PushFrs goes in as tAverage and A_pipe (1) as the arc length, and the resistance
                ' is twice the absolute normal stress times Delta·tanφ.
                Dim SigmaV As Double = NormalStressCurvedSection(P.INST.CurveRadius, P.INST.AlphaVRAD, E_Pip, P.Rpipe * 2, t_pip, A_pipe, PushFrs, P.INST.sectionWeight)
                Return 2 * Math.Abs(SigmaV) * Delta * Math.Tan(Mod_Math.RAD(P.FR))
            End If
        End Function
        Public Function NormalStressCurvedSection(ByRef Rcurve As Double, ByRef THETAcurve As Double, ByRef Epipe As Double, ByRef Dpipe As Double, ByRef Tpipe As Double, ByRef Larc As Double, ByRef tAverage As Double, ByRef Wsec As Double) As Double
            'bending on curved section
            Dim hA As Double = Rcurve * (1 - Math.Abs(Math.Cos(THETAcurve / 2)))
            Dim IpipeCurve As Double = Math.PI * Math.Pow(Dpipe - Tpipe, 3) * (Tpipe / 8)
            Dim la As Double = Math.Pow(Epipe * IpipeCurve / tAverage, 0.5)
            Dim alfaNUM As Double = Larc / la
            Dim DtNUM As Double = 3 * Larc - 0.5 * la * Mod_Math.tanh(alfaNUM / 2)
            Dim DtDen As Double = 18 * Math.Pow(Larc, 2) - Math.Pow(la, 2) * (1 - 1 / Math.Cosh(alfaNUM * 0.5))
            Dim STRESS As Double = 0
            If DtNUM > 0 Then
                STRESS = (tAverage * hA - Wsec * Math.Abs(Math.Cos(THETAcurve / 2)) * DtDen) / DtNUM
            End If
            Return STRESS
        End Function
        ''' <summary>
        ''' Sets radii only on interior points, so the first and last keep theirs, and fewer than
        ''' three points changes nothing. A straight triple takes a radius only from a curved
        ''' vertical segment (TYPE_GENERAL &gt; 0). A bent triple combines the horizontal
        ''' three-point circle and the vertical radius in series; Rh 300 with Rv 400 gives 240.
        ''' </summary>
        Public Sub SetCurveRadiusValues(ByRef r As HydFractureStageResults, ByRef MyI As ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef u As MOD_SubwayAlignment.SubwayAlignment)
            If r.PT.Count <= 2 Then Exit Sub
            For I As Integer = 1 To r.PT.Count - 2
                If AreNodesCollinear(r.PT(I - 1).PT, r.PT(I).PT, r.PT(I + 1).PT, 0.001) AndAlso PointBelongsToLine(r.PT(I - 1).PT, r.PT(I + 1).PT, r.PT(I).PT, 4) Then
                    r.PT(I).INST.CurveRadius = 0
                    r.PT(I).INST.CurveRadiusVertical = 0
                    r.PT(I).INST.CurveRadiusHorizontal = 0
                    If u.UseVerticalProfiles Then
                        Dim RES As List(Of Mod_PairItemSelection.PairItemSelection) = u.FindMatchingVerticalProfile(r.PT(I).Station)
                        r.PT(I).INST.CurveRadiusVertical = 0
                        If RES IsNot Nothing AndAlso RES.Count > 0 Then
                            For Each rr As Mod_PairItemSelection.PairItemSelection In RES
                                If u.VerticalProfiles(rr.Index1).Segment(rr.Index2).TYPE_GENERAL > 0 Then
                                    r.PT(I).INST.CurveRadiusVertical = u.VerticalProfiles(rr.Index1).Segment(rr.Index2).Radius
                                    r.PT(I).INST.CurveRadius = r.PT(I).INST.CurveRadiusVertical
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Else
                    If u.UseVerticalProfiles Then
                        Dim RES As List(Of Mod_PairItemSelection.PairItemSelection) = u.FindMatchingVerticalProfile(r.PT(I).Station)
                        r.PT(I).INST.CurveRadiusVertical = 0
                        If RES IsNot Nothing AndAlso RES.Count > 0 Then
                            For Each rr As Mod_PairItemSelection.PairItemSelection In RES
                                If u.VerticalProfiles(rr.Index1).Segment(rr.Index2).TYPE_GENERAL > 0 Then
                                    r.PT(I).INST.CurveRadiusVertical = u.VerticalProfiles(rr.Index1).Segment(rr.Index2).Radius
                                    Exit For
                                End If
                            Next
                        End If
                        If PointBelongsToLine(r.PT(I - 1).PT, r.PT(I + 1).PT, r.PT(I).PT, 4) Then
                            r.PT(I).INST.CurveRadiusHorizontal = 0
                            r.PT(I).INST.CurveRadius = r.PT(I).INST.CurveRadiusVertical
                        Else
                            Dim centerNode As New Node3D
                            Dim RCircle As Double
                            Circle_FindRadiusAndCenterFrom3Points(r.PT(I - 1).PT, r.PT(I).PT, r.PT(I + 1).PT, centerNode, RCircle)
                            r.PT(I).INST.CurveRadiusHorizontal = RCircle

                            If r.PT(I).INST.CurveRadiusVertical = 0 Then
                                r.PT(I).INST.CurveRadius = r.PT(I).INST.CurveRadiusHorizontal
                            ElseIf r.PT(I).INST.CurveRadiusHorizontal > 1 Then
                                r.PT(I).INST.CurveRadius = Math.Sqrt(r.PT(I).INST.CurveRadiusHorizontal ^ 2 * r.PT(I).INST.CurveRadiusVertical ^ 2 / (r.PT(I).INST.CurveRadiusHorizontal ^ 2 + r.PT(I).INST.CurveRadiusVertical ^ 2))
                            Else
                                r.PT(I).INST.CurveRadius = r.PT(I).INST.CurveRadiusHorizontal
                            End If
                        End If
                    Else
                        ' Without vertical profiles, the three-point radius is used directly.
                        r.PT(I).INST.CurveRadius = CalculateCurveRadius(r.PT(I - 1).PT, r.PT(I).PT, r.PT(I + 1).PT)

                    End If
                End If
            Next
        End Sub

    End Class

End Module
