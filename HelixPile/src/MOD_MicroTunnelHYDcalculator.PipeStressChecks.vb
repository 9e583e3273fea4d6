' Works out pipe stresses along a bored alignment and the drilling pressures needed to keep fluid
' moving, and writes the results onto each result point of an HydFractureStageResults.
' PerformBendingAnalysis fills bending stress from each point's curve radius, and
' PerformCombinedStressAnalysis then adds axial stress and external pressures before sending the
' points to the steel or HDPE check routines. The utility section found by the alignment's tag
' picks the steel or HDPE path. HDPE moduli are scaled by time-dependent change ratios from the
' material. Every check returns a demand-over-capacity ratio, and StressCheckMax keeps the larger
' of the installation and operation values.
Imports HelixPile.MOD_GEOMETRY
Imports HelixPile.MOD_HDPE_MATERIALS
Imports HelixPile.MOD_RC_Slab
Imports HelixPile.MOD_SubwayAlignment
Imports HelixPile.MOD_SVE
Imports HelixPile.MOD_UtilitySection
Partial Module MOD_MicroTunnelHYDcalculator


    Partial Class MicroTunnelHydraulicFractureCalculator


        ''' <summary>
        ''' Bending stress is needed before PerformCombinedStressAnalysis runs, because the combined
        ''' checks read BendingStress and BendingStressOperational from each point.
        ''' </summary>
        Sub PerformBendingAnalysis(ByRef r As HydFractureStageResults, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep, ByRef u As SubwayAlignment)


            ' Only interior points get bending stress, so at least three points are needed. The
            ' first and last points keep whatever values they already hold.
            If r.PT.Count > 2 Then

                ' The first project steel modulus is the fallback. It is replaced by the section's
                ' own beam modulus whenever the alignment's section tag resolves.
                Dim Es = Project3D.Steel(0).E
                Dim uts As UtilitySection = UtilitySection.ReturnFromTag(P3.UtilitySections, u.UtilitySectionTag)
                Dim setype = 0


                If uts IsNot Nothing Then
                    Es = uts.BM.E
                    setype = uts.TYPE
                End If


                Select Case setype
                    Case UtilitySection.SECTION_TYPE.STEEL
                        ' The loop runs over indices 1 to Count-2, which leaves out both end
                        ' points.
                        For i = 1 To r.PT.Count - 2

                            ' A radius of zero marks a straight segment. Setting the stress to
                            ' zero also avoids dividing by zero in PipeBendingStress.
                            If r.PT(i).INST.CurveRadius = 0 Then

                                r.PT(i).INST.BendingStress = 0

                            Else
                                r.PT(i).INST.BendingStress = PipeBendingStress(Es, r.PT(i).INST.CurveRadius, r.PT(i).Rpipe, MyI)

                            End If

                            ' Steel is treated as time-independent, so the operational bending
                            ' stress simply copies the installation value.
                            r.PT(i).INST.BendingStressOperational = r.PT(i).INST.BendingStress

                        Next

                    Case UtilitySection.SECTION_TYPE.OTHER

                        Exit Sub
                    Case UtilitySection.SECTION_TYPE.HDPE
                        ' HDPE jumps to the label below. The Exit Sub that comes before the label
                        ' keeps the steel case from running into the HDPE block.
                        GoTo PerformHDPEanalysis
                    Case Else
                        Exit Sub
                End Select

                Exit Sub
PerformHDPEanalysis:

                ' The material is looked up by the section's material name and cloned before its
                ' material points are read and scaled.
                Dim mIndex As Integer = HDPE_Material.ReturnIndexFromTag(P3.HPDE_Materials, uts.MATERIAL_NAME)
                Dim mat As HDPE_Material = P3.HPDE_Materials(mIndex).Clone
                ' Each time span is made by adding to a default Date and converting to OLE
                ' Automation days. The three values therefore share one origin and differ only by
                ' 50 years, the installation hours and the design life.
                Dim DateFinal As Date
                DateFinal = DateFinal.AddYears(50)
                Dim dOADateFinal As Double = DateFinal.ToOADate

                Dim DateHour As Date
                DateHour = DateHour.AddHours(HDPE_InstallTimeHours)
                Dim dOADatehour As Double = DateHour.ToOADate
                Dim DateDesign As Date
                DateDesign = DateDesign.AddYears(HDPE_DesignLife)
                Dim dOADatedesign As Double = DateDesign.ToOADate

                ' The change ratios compare the modulus at the installation duration and at the
                ' design life against the 50-year reference. They scale the temperature-dependent
                ' moduli inside the loop.
                Dim ChangeRatioInstallation As Double = mat.GetChangeRatioFromEref(dOADateFinal, dOADatehour)
                Dim ChangeRatioOperation As Double = mat.GetChangeRatioFromEref(dOADateFinal, dOADatedesign)

                For i = 1 To r.PT.Count - 2

                    ' Installation and operation can be at different temperatures, so each point
                    ' picks two material points. Each one is then scaled by its own duration
                    ' ratio.
                    Dim INST_MatPT As HDPE_MaterialPoint = mat.ReturnMaterialPointAtTemperature(r.PT(i).Temperature_Install)
                    Dim OPER_MatPT As HDPE_MaterialPoint = mat.ReturnMaterialPointAtTemperature(r.PT(i).Temperature_Operate)
                    INST_MatPT.E *= ChangeRatioInstallation
                    OPER_MatPT.E *= ChangeRatioOperation

                    If r.PT(i).INST.CurveRadius = 0 Then
                        r.PT(i).INST.BendingStress = 0
                        r.PT(i).INST.BendingStressOperational = 0

                    Else
                        ' Both stresses use the same curve radius and pipe radius and differ only
                        ' in modulus. For example, a modulus that is halved over the design life
                        ' halves the operational bending stress.
                        r.PT(i).INST.BendingStress = PipeBendingStress(INST_MatPT.E, r.PT(i).INST.CurveRadius, r.PT(i).Rpipe, MyI)
                        r.PT(i).INST.BendingStressOperational = PipeBendingStress(OPER_MatPT.E, r.PT(i).INST.CurveRadius, r.PT(i).Rpipe, MyI)
                    End If


                Next
            End If


        End Sub
        ''' <summary>
        ''' nST is the stage being checked. It is compared with the alignment's first active stage
        ''' to decide which checks apply, and the work is then handed to the section-specific check
        ''' routine.
        ''' </summary>
        Sub PerformCombinedStressAnalysis(ByRef r As HydFractureStageResults,
                                          ByRef MyI As ProjectInformation,
                                          ByRef u As SubwayAlignment,
                                          ByRef P3 As Project3D_Deep, ByRef nST As Integer, Optional IsFEM As Boolean = False)


            Dim uts As UtilitySection = UtilitySection.ReturnFromTag(P3.UtilitySections, u.UtilitySectionTag)
            Dim setype = 0


            If uts IsNot Nothing Then
                setype = uts.TYPE
            End If
            ' If the first active stage is nST, both checks run. If this result's stage MyN is the
            ' first active stage, only installation runs. Any other case runs only operation.
            Dim firstStage As Integer = u.ReturnFirstActiveStage(nST)
            Dim CheckInstallation As Boolean = False
            Dim CheckOperation As Boolean = False

            If firstStage = nST Then
                CheckInstallation = True
                CheckOperation = True
            ElseIf r.MyN = firstStage Then
                CheckInstallation = True
            Else
                CheckOperation = True
            End If

            Dim bm As SteelBeam
            bm = GetSteelBeamFromSubwayAlignment(u, P3)

            ' Axial stress and both external pressures are set for every point, including the end
            ' points, because the check routines loop over the whole list.
            For i = 0 To r.PT.Count - 1
                r.PT(i).INST.AxialStress = PipeAxialStress(bm, r.PT(i).INST.TotalThrustToPoint, MyI)
                ' The installation pressure is the larger of earth pressure plus pore pressure and
                ' the drilling fluid pressure. For example, Pe 50, u 20 and uFluid 90 give 90.
                r.PT(i).INST.pEXT = Math.Max(r.PT(i).INST.ReturnPe + r.PT(i).u, r.PT(i).uFluid)
                ' The operational pressure drops the fluid term and adds the point's q to earth
                ' pressure and pore pressure.
                r.PT(i).INST.pEXToperational = r.PT(i).INST.ReturnPe + r.PT(i).u + r.PT(i).INST.q
            Next

            ' Temperature stress is added only when a temperature calculation is enabled and the
            ' operation check applies. It runs before the section checks, so anything it writes to
            ' the points is in place when they read them.
            If TemperatureCalc > 0 And CheckOperation = True Then
                AddTemperatureStress(uts, r, P3)
            End If


            Select Case setype
                Case UtilitySection.SECTION_TYPE.STEEL
                    SetStressChecksSteel(r, bm, P3, CheckInstallation, CheckOperation, IsFEM)

                Case UtilitySection.SECTION_TYPE.HDPE
                    SetHDPEstressChecks(r, uts, P3, CheckInstallation, CheckOperation)
                ' Any section type other than steel or HDPE gets no stress check.
                Case Else

            End Select


        End Sub

        ''' <summary>
        ''' Returns the radius of the circle through three nodes, R = abc / (4·area), with the area
        ''' taken from Heron's formula. For sides 3, 4 and 5 the area is 6, so R = 60 / 24 = 2.5.
        ''' Collinear nodes give a zero area and an infinite Double result, and two coinciding nodes
        ''' give 0/0.
        ''' </summary>
        Function CalculateCurveRadius(N1 As Node3D, N2 As Node3D, N3 As Node3D) As Double
            ' Calculate the distances between the three nodes
            Dim a As Double = Node_Distance(N2, N3)
            Dim b As Double = Node_Distance(N1, N3)
            Dim c As Double = Node_Distance(N1, N2)

            ' Calculate the semi-perimeter
            Dim s As Double = (a + b + c) / 2

            ' Calculate the area of the triangle using Heron's formula
            Dim area As Double = Math.Sqrt(s * (s - a) * (s - b) * (s - c))

            ' Calculate and return the radius of curvature
            Return (a * b * c) / (4 * area)
        End Function
        ''' <summary>
        ''' The cross-product magnitude equals |v1|·|v2|·sin θ. It is compared with a tolerance
        ''' equal to the mean of the two vector lengths times the percentage. For v1 = (1,0,0), v2 =
        ''' (2,0.01,0) and 1 %, the cross product is 0.01 against a tolerance of about 0.015, so the
        ''' nodes count as collinear.
        ''' </summary>
        Function AreNodesCollinear(N1 As Node3D, N2 As Node3D, N3 As Node3D, tolerancePercentage As Double) As Boolean
            ' Create vectors v1 and v2
            Dim v1 As New Node3D(N2.X - N1.X, N2.Y - N1.Y, N2.Z - N1.Z)
            Dim v2 As New Node3D(N3.X - N1.X, N3.Y - N1.Y, N3.Z - N1.Z)

            ' Calculate the cross product of v1 and v2
            Dim crossProduct As New Node3D(v1.Y * v2.Z - v1.Z * v2.Y, v1.Z * v2.X - v1.X * v2.Z, v1.X * v2.Y - v1.Y * v2.X)

            ' Calculate the magnitudes of the cross product, v1, and v2
            Dim magnitudeCrossProduct As Double = Math.Sqrt(Math.Pow(crossProduct.X, 2) + Math.Pow(crossProduct.Y, 2) + Math.Pow(crossProduct.Z, 2))
            Dim magnitudeV1 As Double = Math.Sqrt(Math.Pow(v1.X, 2) + Math.Pow(v1.Y, 2) + Math.Pow(v1.Z, 2))
            Dim magnitudeV2 As Double = Math.Sqrt(Math.Pow(v2.X, 2) + Math.Pow(v2.Y, 2) + Math.Pow(v2.Z, 2))

            ' Calculate the tolerance based on the average distance between N1-N2 and N1-N3
            Dim tolerance As Double = ((magnitudeV1 + magnitudeV2) / 2) * tolerancePercentage / 100

            ' Check if the magnitude of the cross product is within the tolerance
            Return magnitudeCrossProduct <= tolerance
        End Function

        ''' <summary>
        ''' The length conversion appears in both numerator and denominator and cancels, leaving
        ''' Rpipe·Es·ConvFY / R. For example, Rpipe 0.5, Es 200000, R 1000 and ConvFY 1 give 100.
        ''' </summary>
        Function PipeBendingStress(ByRef Es As Double, ByRef R As Double, ByRef Rpipe As Double, ByRef MyI As ProjectInformation) As Double
            Return Rpipe * 2 * MyI.ConvLD * Es * MyI.ConvFY / (2 * R * MyI.ConvLD)
        End Function

        ''' <summary>
        ''' Axial stress is the thrust divided by the section area, with no unit conversion.
        ''' </summary>
        Function PipeAxialStress(ByRef s As SteelBeam, ByRef Ftension As Double, ByRef MyI As ProjectInformation) As Double
            Return Ftension / s.A

        End Function

        ''' <summary>
        ''' Writes the installation ratio, the operation ratio and their maximum onto every point.
        ''' The installation check uses pEXT and the installation axial stress, while the operation
        ''' check uses the operational pressure and AxialStressOperational.
        ''' </summary>
        Sub SetStressChecksSteel(ByRef r As HydFractureStageResults, ByRef s As SteelBeam, ByRef P3 As Project3D_Deep, CheckInstallation As Boolean, CheckOperation As Boolean, UseFEM As Boolean)
            If CheckInstallation Then
                For i = 0 To r.PT.Count - 1
                    r.PT(i).INST.StressCheckInstallation = ANSI_CombinedCheckAtPointInstallation(s, r.PT(i).INST.pEXT, r.PT(i).INST.AxialStress, r.PT(i).INST.BendingStress, P3.GeneralInfo)

                Next

            End If
            If CheckOperation = True Then
                ' The FEM condition passed to CEPA_StressChecks is 1 by default and 2 when FEM
                ' results are in use.
                Dim FEM_Condition As Integer = 1
                If UseFEM Then
                    FEM_Condition = 2
                End If

                For i = 0 To r.PT.Count - 1
                    r.PT(i).INST.StressCheckANSI_OPER = ANSI_CombinedCheckAtPointInstallation(s, r.PT(i).INST.pEXToperational, r.PT(i).INST.AxialStressOperational, r.PT(i).INST.BendingStress, P3.GeneralInfo)
                    r.PT(i).INST.StressCheckCEPA = CEPA_StressChecks(r.PT(i), s, 0.3, s.E, P3.GeneralInfo, FEM_Condition)

                    ' The operation ratio is whichever is larger, the ANSI ratio or the CEPA
                    ' ratio.
                    r.PT(i).INST.StressCheckOperation = Math.Max(r.PT(i).INST.StressCheckANSI_OPER, r.PT(i).INST.StressCheckCEPA)

                Next

            End If

            ' StressCheckMax is recomputed for every point even when a check was skipped. A
            ' skipped check then contributes whatever value the point already held.
            For i = 0 To r.PT.Count - 1
                r.PT(i).INST.StressCheckMax = Math.Max(r.PT(i).INST.StressCheckInstallation, r.PT(i).INST.StressCheckOperation)
            Next



        End Sub
        ''' <summary>
        ''' Returns the largest of four ratios: combined axial plus bending, a hoop interaction,
        ''' hoop stress against 0.67·Fc, and maximum shear.
        ''' </summary>
        Function ANSI_CombinedCheckAtPointInstallation(ByRef s As SteelBeam, ByRef pEXT As Double,
                                                       ByRef Ftension As Double,
                                                       ByRef MyFbendingStress As Double, ByRef MyI As ProjectInformation) As Double


            '26.2.5 Pipe specified minimum yield strength
            Dim Fb = ANSI_2000_fb(s, MyI)

            '5.2.2 Column buckling - axial compression - 'if check is positive, use it, otherwise use smaller check for bending
            Dim Fc = ANSI_Buckling_Fc(s, MyI)

            ' Hoop stress comes from external pressure as p·D / (2t). In the SI_MKS system it is
            ' divided by ConvLD squared to bring it to the stress units of sigmaY.
            Dim fhoop As Double = pEXT * s.D / (2 * s.tP)
            Dim sigmaY As Double = s.Fy * MyI.ConvFY
            Dim sigmaX As Double = Ftension
            If MyI.UnitSystem = UnitSystemGlobal.SI_MKS Then
                fhoop = fhoop * (1 / (MyI.ConvLD ^ 2))
            End If

            Dim CheckStress As Double = ANSI_CombinedCheckSimple(sigmaY, sigmaX, MyFbendingStress, Fb)
            Dim CheckHoop As Double = ANSI_CombinedCheckWithHoopAction(sigmaY, MyFbendingStress, sigmaX, fhoop, Fc)

            ' For example, Fc = 100 and fhoop = 33.5 give 33.5 / 67 = 0.5.
            Dim FcCheck As Double = Math.Abs(fhoop / (0.67 * Fc))
            ' Maximum shear (sigmaX - hoop) / 2 against 0.45 sigmaY. External pressure makes the hoop
            ' stress compressive, so the hoop is -fhoop.
            Dim FtCheck As Double = Math.Abs(sigmaX + fhoop) / (2 * 0.45 * sigmaY)


            Return Math.Max(Math.Max(Math.Max(CheckStress, CheckHoop), FcCheck), FtCheck)

        End Function

        ''' <summary>
        ''' Chooses the allowable bending stress from D/t bands. The band limits scale inversely
        ''' with the converted yield value Fcy. For Fcy = 50000 the limits are 30 and 60, so a D/t
        ''' of 25 gives 0.75·Fy.
        ''' </summary>
        Function ANSI_2000_fb(ByRef s As SteelBeam, ByRef MyI As ProjectInformation) As Double
            Dim fb As Double

            '26.2.5 Pipe Specified Minimum Yield Strength
            Dim DovertP As Double = s.D / s.tP

            Dim Fcy As Double = s.Fy
            If MyI.UnitSystem <> UnitSystemGlobal.SI_MKS Then
                ' Outside SI_MKS, the yield value is passed through RCsolver.Return_FcKsi before
                ' the band limits are formed.
                Fcy = RCsolver.Return_FcKsi(Fcy, MyI)
            End If
            Dim D_t_1 As Double = 1500000 / Fcy
            Dim Fy As Double = s.Fy * MyI.ConvFY

            If DovertP <= D_t_1 Then
                fb = 0.75 * Fy
            Else

                Dim D_t_2 = 3000000 / Fcy

                Dim D_t_3 As Double = 300000
                If DovertP <= D_t_2 Then
                    ' In the middle band, the allowable stress drops linearly with Fy·D / (E·t).
                    fb = (0.84 - 1.74 * s.Fy * s.D / (s.E * s.tP)) * Fy
                Else
                    If DovertP <= D_t_3 Then
                        fb = (0.72 - 0.58 * s.Fy * s.D / (s.E * s.tP)) * Fy
                    Else
                        ' Beyond the last band a near-zero allowable is returned. This makes the
                        ' bending ratio very large without a division by zero.
                        fb = 0.00001

                    End If
                End If

            End If


            Return fb

        End Function

        ''' <summary>
        ''' The required thickness grows with the cube root of external pressure over the converted
        ''' modulus. For example, 864·Pi/E = 0.001 gives D / 1.2.
        ''' </summary>
        Function HoopMinThickness(ByRef s As SteelBeam, ByRef Pext As Double, ByRef MyI As ProjectInformation) As Double
            Dim Pi As Double = Pext
            Dim E As Double = s.E * MyI.ConvFY * MyI.ConvLD ^ 2

            Return s.D / (12 * (864 * Pi / E) ^ (1 / 3)) 'mm

        End Function
        ''' <summary>
        ''' Returns the allowable hoop compression. C = 0.88·E·(t/D)² is compared with 0.55, 1.6 and
        ''' 6.2 times yield. For yield 100 and C = 100, the second band applies and gives 45 + 18 =
        ''' 63.
        ''' </summary>
        Function ANSI_Buckling_Fc(ByRef s As SteelBeam, ByRef MyI As ProjectInformation) As Double
            Dim Fc As Double
            Dim E As Double = s.E * MyI.ConvFY
            Dim C As Double = 0.88 * E * (s.tP / s.D) ^ 2
            Dim Fcy As Double = s.Fy * MyI.ConvFY

            Dim B1 As Double = 0.55 * Fcy

            If C <= B1 Then
                Fc = C
            Else
                Dim B2 = 1.6 * Fcy
                If C <= B2 Then
                    Fc = 0.45 * Fcy + 0.18 * C
                Else
                    Dim B3 = 6.2 * Fcy
                    If C <= B3 Then
                        Fc = 1.31 * Fcy / (1.15 + Fcy / C)
                    Else
                        'THERE SEEMS TO BE A TYPO IN THE UFC DOCUMENT! 
                        Fc = Fcy
                    End If
                End If

            End If
            Return Fc

        End Function
        ''' <summary>
        ''' A non-positive allowable or yield returns 100, so bad input shows up as a failing ratio.
        ''' Otherwise the two ratios add. For example, ft 45 with Fy 100 gives 0.5, and fb 30 with
        ''' Fb 60 gives 0.5, for a total of 1.0.
        ''' </summary>
        Function ANSI_CombinedCheckSimple(ByRef Fy As Double, ByRef ft As Double, ByRef Myfb As Double, ByVal Fb As Double) As Double

            If Fb <= 0 Then
                'fb must be > 0!
                Return 100
            Else
                If Fy <= 0 Then
                    'Fy must be > 0!
                    Return 100
                Else
                    Return Math.Abs(ft / (0.9 * Fy)) + Math.Abs(Myfb / Fb) 'Determine the corroded condition
                End If
            End If


        End Function

        ''' <summary>
        ''' rhs_1 can turn negative when hoop stress dominates. Squaring it and taking its absolute
        ''' value keeps every term non-negative. For ft 0, fb 40, no hoop stress and Fy 100, the
        ''' result is 0.5² = 0.25.
        ''' </summary>
        Function ANSI_CombinedCheckWithHoopAction(ByRef Fy As Double, ByRef fb As Double, ByRef ft As Double, ByRef fhoop As Double, ByRef Fhc As Double) As Double
            Dim rhs_1 As Double = (Math.Abs(ft) + Math.Abs(fb) - 0.5 * Math.Abs(fhoop)) * 1.25 / Fy
            Dim rhs_2 As Double = Math.Abs(1.5 * fhoop / Fhc)
            Dim Nu As Double = 0.3
            Return rhs_1 ^ 2 + rhs_2 ^ 2 + 2 * Nu * Math.Abs(rhs_1) * rhs_2
        End Function


        ''' <summary>
        ''' Walks the points from the alignment end named by StartsFromMinX and accumulates the bore
        ''' length. Each point's minimum drilling pressure is then based on the distance drilled so
        ''' far.
        ''' </summary>
        Sub CalculateMinDrillingPressures(ByRef res As HydFractureStageResults, ByRef MyI As ProjectInformation, ByRef p As SubwayAlignment)

            Dim Q_Lsec As Double
            Dim Viscosity_Fsec As Double
            Dim Ty As Double
            Q_Lsec = ConvertMudFlowRateToLsec(MudFlowRate, MyI)
            Viscosity_Fsec = ConvertViscosityToFsec(FluidViscocity, MyI)
            Ty = ConvertFluidYieldStress(tFluid, MyI)

            Dim Lrunner As Double = 0

            Dim strt = 1
            Dim stp = 1
            Dim step1 = 1

            strt = 1
            ' Going forward, i runs from 1 to the last index and the previous point is i-1. In
            ' reverse, i runs from Count-2 down to 0 and the previous point is i+1. The starting
            ' point itself never gets pMIN.
            stp = res.PT.Count - 1
            If p.HYDsettings.StartsFromMinX = False Then
                strt = res.PT.Count - 2
                stp = 0
                step1 = -1
            End If
            Dim Dhole As Double
            Dim Dbore As Double
            ' Both diameters are converted with ConvDX so their difference gives the annulus gap
            ' used in PminDrillingPressure.
            Dhole = p.DiameterDXdrilling * MyI.ConvDX


            Dbore = p.DiameterBorePipe * MyI.ConvDX

            For i = strt To stp Step step1
                Dim pt1 = res.PT(i - step1)
                Dim pt2 = res.PT(i)
                Dim dL As Double = Node_Distance(pt1.PT, pt2.PT)

                Dim ueq As Double = pt2.uFluid
                ' Lrunner keeps growing over the loop. Points farther from the start therefore
                ' carry a larger friction term.
                Lrunner += dL
                pt2.pMIN = PminDrillingPressure(Q_Lsec, Dhole, Dbore, Viscosity_Fsec, Ty, Lrunner, ueq, MyI)

            Next i
        End Sub

        ''' <summary>
        ''' The input is divided by 60 to go from a per-minute rate to a per-second rate, then
        ''' scaled by a factor that depends on the unit system.
        ''' </summary>
        Shared Function ConvertMudFlowRateToLsec(ByRef Q As Double, ByRef MyI As ProjectInformation) As Double
            Dim Qm3sec As Double = Q / 60

            Select Case MyI.UnitSystem
                Case UnitSystemGlobal.SI_MKS
                    Return Qm3sec * 0.133681
                Case Else
                    Return Qm3sec * 0.001
            End Select

        End Function
        ''' <summary>
        ''' SI_MKS uses a fixed factor. Other systems scale by 0.001 and then by the project's
        ''' stress converter.
        ''' </summary>
        Shared Function ConvertViscosityToFsec(ByRef viscosity_cP As Double, ByRef MyI As ProjectInformation) As Double    'F/L3
            If MyI.UnitSystem = UnitSystemGlobal.SI_MKS Then
                Return viscosity_cP * 0.0000208854
            Else

                Return viscosity_cP * 0.001 * DetermineUnitConvertorStress(2, MyI.UnitSystem)

            End If


        End Function
        ''' <summary>
        ''' SI_MKS divides by 10^7. Other systems scale by 0.001 and then apply the stress
        ''' converter.
        ''' </summary>
        Shared Function ConvertFluidYieldStress(ByRef tInit As Double, ByRef MyI As ProjectInformation)
            Dim t As Double = tInit
            If MyI.UnitSystem = UnitSystemGlobal.SI_MKS Then

                Return t / 10000000


            Else

                t = t * 0.001
                Return t * DetermineUnitConvertorStress(2, MyI.UnitSystem)

            End If


        End Function

        ''' <summary>
        ''' BoreDiam must exceed dPipe, because every term divides by the annulus gap. An equal
        ''' diameter gives infinite terms. The result is the fluid head plus the bore length times
        ''' the viscous and yield losses per unit length, so uFluid 10, L 100 and losses 0.02 give
        ''' 12.
        ''' </summary>
        Function PminDrillingPressure(ByRef Q As Double, ByVal BoreDiam As Double, ByRef dPipe As Double, ByRef mp1 As Double, ByRef ty As Double, ByRef Lbore As Double, ByRef uFluid As Double, ByRef MyI As ProjectInformation) As Double

            '(1) Q in (L/s) - flow rate of drilling fluid mixture through tool, m3/s
            '(2)    D in ft hole diameter
            '(3)	dInner Inside diameter of casing
            '(4) mPlastic viscosity of drilling fluid
            '(5)	ty y is the yield shear stress
            '(6)	L in ft length of the bore
            '(7)	uFluid - the hydrostatic head pressure increase with depth


            Dim DV As Double = Q / (0.785 * (BoreDiam - dPipe) ^ 2)

            Dim Psv As Double = mp1 * DV / (BoreDiam - dPipe) ^ 2

            Dim Psy As Double = ty / (BoreDiam - dPipe)

            Dim Pmin As Double = uFluid + Lbore * (Psv + Psy)


            Return Pmin
        End Function

        Sub PerformSettlement2D(ByRef RES As HydFractureStageResults, ByRef DS As DesignSection, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep, ByRef u As SubwayAlignment)
            ' Settlement runs only when SettlementMode is positive.
            If SettlementMode > 0 Then

                PerformSettlement2D_Basic(DS, RES.MyN, RES, MySoils, P3, u)
            End If
        End Sub

        ''' <summary>
        ''' Settlement is reset to zero at every point first, so a run that exits early leaves zeros
        ''' rather than earlier values.
        ''' </summary>
        Public Shared Sub PerformSettlement2D_Basic(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef RES As HydFractureStageResults, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep, ByRef u As SubwayAlignment)


            For Each pt In RES.PT
                pt.SettlementDX = 0
            Next


            ' It exits when either diameter is non-positive or when the drilled hole is not wider
            ' than the pipe.
            If u.DiameterBorePipe <= 0 Or u.DiameterDXdrilling <= 0 Then Exit Sub
            If u.DiameterDXdrilling <= u.DiameterBorePipe Then Exit Sub

            For Each pt In RES.PT
                Dim LLE As New List(Of NODE)
                ' In 2D the surface elevation is looked up at the point's X in the design section.
                ' The 3D variant uses the point's stored ground elevation instead.
                Dim y = Y_SurfaceGeneral(MyN, pt.PT.X, DS, P3)

                LLE.Add(New NODE With {.X = pt.PT.x, .Y = pt.PT.y, .Z = y})

                Dim LLdist As New List(Of Double)

                LLdist.Add(0)


            Next

        End Sub
        Sub PerformSettlement3D(ByRef RES As HydFractureStageResults, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep, ByRef u As SubwayAlignment)

            If SettlementMode > 0 Then
                PerformSettlement3D_Basic(RES.MyN, RES, MySoils, P3, u)
            End If
        End Sub
        Public Shared Sub PerformSettlement3D_Basic(ByRef MyN As Integer, ByRef RES As HydFractureStageResults, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep, ByRef u As SubwayAlignment)


            For Each pt In RES.PT
                pt.SettlementDX = 0
            Next

            If u.DiameterBorePipe <= 0 Or u.DiameterDXdrilling <= 0 Then Exit Sub
            If u.DiameterDXdrilling <= u.DiameterBorePipe Then Exit Sub


            For Each pt In RES.PT
                Dim LLE As New List(Of NODE)
                Dim y = pt.ELground

                LLE.Add(New NODE With {.X = pt.PT.x, .Y = pt.PT.y, .Z = y})

                Dim LLdist As New List(Of Double)

                LLdist.Add(0)

            Next

        End Sub

        ''' <summary>
        ''' Takes groundwater from the first water entry of the first design section, scaled by
        ''' ConvG. It clones the material once and uses that clone for every point.
        ''' </summary>
        Sub SetHDPEstressChecks(ByRef RES As HydFractureStageResults, ByRef u As UtilitySection, ByRef P3 As Project3D_Deep, CheckInstallation As Boolean, CheckOperation As Boolean)
            Dim DS = P3.DesignSections(0)
            Dim GroundWaterZ As Double = DS.Water(0).g * P3.GeneralInfo.ConvG
            Dim mIndex As Integer = HDPE_Material.ReturnIndexFromTag(P3.HPDE_Materials, u.MATERIAL_NAME)
            Dim mat As HDPE_Material = P3.HPDE_Materials(mIndex).Clone


            For Each pt In RES.PT

                SetHDPEstressChecksAtPT(pt, u, P3.GeneralInfo, mat, GroundWaterZ, CheckInstallation, CheckOperation)

            Next

        End Sub
        ''' <summary>
        ''' Sets the HDPE installation and operation ratios for one point, then their maximum.
        ''' Pressure ratios divide the external pressure by the critical collapse pressure reduced
        ''' by a factor of safety. Ovality from pressure and from curvature lowers that collapse
        ''' pressure through the So factor.
        ''' </summary>
        Sub SetHDPEstressChecksAtPT(ByRef PT As HYDfractureResultPoint, ByRef u As UtilitySection, ByRef MyI As ProjectInformation, ByRef mat As HDPE_Material, ByRef gw As Double, CheckInstallation As Boolean, CheckOperation As Boolean)

            Dim PhiAllow As Double = HDPE_PHIallow_Install
            Dim DOVERt As Double = u.BM.D / u.BM.tP
            ' ST depends only on installation hours, so 8 hours gives 0.95.
            Dim ST As Double = HDPE_ReturnInstall_FactorST(HDPE_InstallTimeHours)
            Dim MatPT_INST As HDPE_MaterialPoint = mat.ReturnMaterialPointAtTemperature(PT.Temperature_Install)
            Dim MatPT_OPER As HDPE_MaterialPoint = mat.ReturnMaterialPointAtTemperature(PT.Temperature_Operate)

            Dim DateFinal As Date
            DateFinal = DateFinal.AddYears(50)
            Dim dOADateFinal As Double = DateFinal.ToOADate

            Dim DateHour As Date
            DateHour = DateHour.AddHours(HDPE_InstallTimeHours)
            Dim dOADatehour As Double = DateHour.ToOADate
            Dim DateDesign As Date
            DateDesign = DateDesign.AddYears(HDPE_DesignLife)
            Dim dOADatedesign As Double = DateDesign.ToOADate

            Dim ChangeRatioInstallation As Double = mat.GetChangeRatioFromEref(dOADateFinal, dOADatehour)
            Dim ChangeRatioOperation As Double = mat.GetChangeRatioFromEref(dOADateFinal, dOADatedesign)

            Dim E_Install As Double = MatPT_INST.E * ChangeRatioInstallation
            Dim E_Operate As Double = MatPT_OPER.E * ChangeRatioOperation


            Dim Sr As Double = HDPE_Sr()

            If CheckInstallation = True Then
                Dim PercentOvalityInstall As Double = HDPE_PercentOvality(PT.INST.pEXT, DOVERt, E_Install)
                ' Buoyant deformation uses the groundwater value times the fluid density factor as
                ' the mud weight.
                Dim V_boyant As Double = HDPE_BoyantDeformationPercent(Me.FluidDensityFactor * gw, u.BM.D, DOVERt, E_Install, MyI)

                Dim ft As Double = HDPE_ft(MatPT_INST.Temperature, ST, PhiAllow)

                Dim OvalityTotal = HDPE_PercentOvality(PT.INST.pEXT, DOVERt, E_Install)
                Dim Vr As Double = HDPE_OvalityReissnerEffect(u.BM.D, mat.vShortTerm, u.BM.tP, PT.INST.CurveRadius, MyI)


                PT.INST.BoyantDeflection_Install = V_boyant
                PT.INST.DeflectionReissner_Install = Vr

                ' Total installation ovality adds the pressure, Reissner and buoyancy terms. For
                ' example, 2 % + 1 % + 0.5 % gives 3.5 %, which then sets So.
                PT.INST.OvalityTotal_Install = OvalityTotal + Vr + V_boyant
                Dim SoOval As Double = HDPE_OvalityCompensationFactor_So(PT.INST.OvalityTotal_Install)

                PT.INST.OvalityCompensationFactor_Install = SoOval
                Dim PC_critical_Install_ULT As Double = HDPE_Critical_Pc(DOVERt, MatPT_INST.E, mat.vShortTerm, SoOval, Sr, MyI)
                Dim PC_critical_Install_ALL As Double = PC_critical_Install_ULT / HDPE_PcFS_Install

                PT.INST.PC_critical_Install_ALL = PC_critical_Install_ALL
                PT.INST.PC_critical_Install_ULT = PC_critical_Install_ULT

                Dim StressCheckPressure As Double = PT.INST.pEXT / PC_critical_Install_ALL
                Dim sigmaB As Double = PT.INST.BendingStress

                ' The tensile capacity left for axial load is ft minus the bending stress, floored
                ' at zero.
                Dim rhs_2 As Double = Math.Max(ft - Math.Abs(sigmaB), 0)

                Dim sigmaXearth = PT.INST.TotalThrustToPoint / u.BM.A
                Dim StressCHeckAxial As Double = 0
                If rhs_2 > 0 Then
                    ' With no capacity left, the ratio is set to 100 so that the point fails
                    ' instead of dividing by zero.
                    StressCHeckAxial = sigmaXearth / rhs_2
                Else
                    StressCHeckAxial = 100
                End If


                PT.INST.StressCheckInstallation = Math.Max(StressCHeckAxial, StressCheckPressure)

                ' PallowAxial is the remaining capacity times the area. For example, 3 units left
                ' on an area of 0.02 gives 0.06.
                PT.INST.PallowAxial = rhs_2 * u.BM.A

            End If

            If CheckOperation = True Then

                ' The operation check uses the long-term Poisson ratio and the design-life
                ' modulus. It does not include a buoyancy term.
                Dim PercentOvalityOper As Double = HDPE_PercentOvality(PT.INST.pEXToperational, DOVERt, E_Operate)
                Dim Vr As Double = HDPE_OvalityReissnerEffect(u.BM.D, mat.vLongTerm, u.BM.tP, PT.INST.CurveRadius, MyI)
                PT.INST.OvalityTotal_Oper = PercentOvalityOper + Vr
                Dim SoOval As Double = HDPE_OvalityCompensationFactor_So(PercentOvalityOper + Vr)

                Dim PC_critical_Oper_ULT As Double = HDPE_Critical_Pc(DOVERt, MatPT_OPER.E, mat.vLongTerm, SoOval, Sr, MyI)
                Dim PC_critical_Oper_ALL As Double = PC_critical_Oper_ULT / HDPE_PcFS_Operation

                Dim StressCheckPressure As Double = PT.INST.pEXToperational / PC_critical_Oper_ALL
                Dim sigmaB As Double = PT.INST.BendingStressOperational
                '10.2 in tension, the al....
                Dim ft As Double = HDPE_ft(MatPT_OPER.Temperature, ST, PhiAllow)


                ' In operation, bending stress alone is compared with the tensile allowable.
                Dim StressCheckBending As Double = sigmaB / ft

                PT.INST.StressCheckOperation = Math.Max(StressCheckPressure, StressCheckBending)
                PT.INST.PC_critical_Oper_ALL = PC_critical_Oper_ALL
                PT.INST.PC_critical_Oper_ULT = PC_critical_Oper_ULT
            End If
            PT.INST.StressCheckMax = Math.Max(PT.INST.StressCheckOperation, PT.INST.StressCheckInstallation)

        End Sub
        ''' <summary>
        ''' The minimum bend radius is the diameter times the DR-dependent ratio. For example, DR 11
        ''' gives 25, so a diameter of 0.5 needs a radius of 12.5.
        ''' </summary>
        Function MinBendRadiusHDPE(ByRef DlengthUnits As Double, ByRef DR As Double) As Double
            Dim jb As Double = HDPE_MinBendRatio(DR)
            Return DlengthUnits * jb
        End Function
        Function HDPE_MinBendRatio(ByRef DR As Double) As Double
            If DR <= 9 Then
                Return 20
            ElseIf DR > 9 And DR < 11 Then
                Return 22.5

            ElseIf DR >= 11 And DR <= 13.5 Then
                Return 25

            ElseIf DR > 13.5 And DR < 17 Then
                Return 26
            ElseIf DR >= 17 Then
                Return 27

            End If
        End Function
        ''' <summary>
        ''' Returns the product of the three factors. For example, 0.4 × 0.95 × 10 = 3.8.
        ''' </summary>
        Shared Function HDPE_ft(ByRef Ft As Double, ByRef St As Double, Optional ByRef Sy As Double = 0.4) As Double

            Return Sy * St * Ft

        End Function
        ''' <summary>
        ''' Collapse pressure falls with the cube of DR−1, so DR 11 contributes (1/10)³ = 0.001. It
        ''' is multiplied by So and Sr, and an So of zero gives zero capacity.
        ''' </summary>
        Shared Function HDPE_Critical_Pc(ByRef DR As Double, ByRef E As Double, ByRef v As Double, ByRef So As Double, ByRef Sr As Double, ByRef MyI As ProjectInformation) As Double
            Return 2 * E * MyI.ConvFY / (1 - v ^ 2) * (1 / (DR - 1)) ^ 3 * So * Sr
        End Function
        Shared Function HDPE_Pint(ByRef fh As Double, ByRef DR As Double) As Double
            Return 2 * fh / (DR - 1)
        End Function
        ''' <summary>
        ''' The result is a percentage. HDPE_Ovality below gives the same value as a fraction, 100
        ''' times smaller.
        ''' </summary>
        Shared Function HDPE_PercentOvality(ByRef Pe As Double, ByRef DR As Double, ByRef E As Double) As Double
            Return 15 * Pe * (DR - 1) ^ 3 / (E)
        End Function
        Shared Function HDPE_Ovality(ByRef Pe As Double, ByRef DR As Double, ByRef E As Double) As Double
            Return 0.15 * Pe * (DR - 1) ^ 3 / (E)
        End Function
        Shared Function HDPE_BoyantDeformationPercent(mudWt As Double,
                                                     ByRef D As Double, ByRef DR As Double,
                                                     ByRef Elong As Double, ByRef MyI As ProjectInformation) As Double

            Dim gpsi As Double = 1 / (MyI.ConvLD ^ 3)  'because 1 Lb/in3=27680 kg/m3
            Return 0.020327411984 * mudWt * gpsi * D * (DR - 1) ^ 4 * 100 / (Elong * MyI.ConvFY * DR)


        End Function
        ''' <summary>
        ''' Above 12 % ovality the factor is zero, which drives the critical pressure to zero.
        ''' Otherwise it is read from the table with Find_VALatX. If that interpolates linearly, 3 %
        ''' gives 0.775.
        ''' </summary>
        Shared Function HDPE_OvalityCompensationFactor_So(ByRef OvalityPercent As Double) As Double
            If OvalityPercent > 12 Then
                Return 0
            Else
                Dim x = {0.0, 2.0, 4, 6, 8, 10, 12}
                Dim y = {1.0, 0.85, 0.7, 0.55, 0.43, 0.36, 0.35}
                Dim output As Double = Nothing


                Find_VALatX(x, y, OvalityPercent, output, 0)
                Return output

            End If
        End Function

        ''' <summary>
        ''' This constant reduction factor multiplies every critical collapse pressure.
        ''' </summary>
        Shared Function HDPE_Sr() As Double

            Return 0.65

        End Function

        ''' <summary>
        ''' The factor drops in steps as installation time grows: 1 up to 1 hour, 0.95 up to 12,
        ''' 0.91 up to 24, and 0.75 beyond.
        ''' </summary>
        Function HDPE_ReturnInstall_FactorST(ByRef TinstallHours As Double) As Double
            If TinstallHours <= 1 Then
                Return 1
            ElseIf TinstallHours <= 12 Then
                Return 0.95
            ElseIf TinstallHours <= 24 Then
                Return 0.91
            Else
                Return 0.75
            End If
        End Function

        ''' <summary>
        ''' RcurveLength must be nonzero, because it is squared in a denominator after length
        ''' conversion. The result is a polynomial in fixedFactor, so a tighter curve raises ovality
        ''' faster than linearly.
        ''' </summary>
        Function HDPE_OvalityReissnerEffect(ByRef Dpipe As Double, ByRef v As Double, ByRef tPipe As Double, ByRef RcurveLength As Double, ByRef MyI As ProjectInformation) As Double

            Dim fixedFactor As Double = (1.5 * (1 - v ^ 2) * (Dpipe - tPipe) ^ 4) / (16 * tPipe ^ 2 * (RcurveLength * MyI.ConvLD) ^ 2)

            Return (2.0 / 3.0 * fixedFactor + 0.5259259259259259 * fixedFactor ^ 2)

        End Function

    End Class

End Module
