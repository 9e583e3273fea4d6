' Computes the geotechnical capacities of a helical pile at stress-point index MyN and writes each
' step to the MyXL report. It first fills STRP with soil properties, then overrides them from
' whichever SPT, DCP or CPT record the design section points to, and sets the design shear along
' the shaft. From those stress points it derives a shaft resistance for plate mode, a
' cylinder-body resistance and a shaft resistance above the plates, and divides each by FS_Shaft.
' These are combined with the plate and tip capacities held in HRES.MyPlates and HRES.MyTipPlate
' into an individual-plate mode and a cylinder mode, each in compression and tension, design and
' ultimate. The smaller mode becomes PallGEO and PultGEO, after AASHTO factors, a single-plate
' rule and the ignore-cylinder option have had their chance to replace values. The order of steps
' matters, because each result reads arrays in HRES that earlier steps wrote.
Imports HelixPile.CLASS_3D
Imports HelixPile.MOD_Enums
Imports HelixPile.MOD_HelicalPileAnalysisSettings
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_Sections
Imports MathNet.Numerics

Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator

        ''' <summary>
        ''' MyN indexes every per-point array in HRES, so each result here is stored for one
        ''' analysis point only. FS_Shaft divides the shaft and cylinder resistances. FS_Bearing is
        ''' used only as the fallback FS_GEO when the design compression capacity is not positive.
        ''' IsExaminingTorque switches off the flags passed to the shaft-diameter and cylinder-shaft
        ''' routines and enables the grout-plate zeroing.
        ''' </summary>
        Public Sub SetAllStressPoints(ByRef P3 As Project3D_Deep, ByVal MyN As Integer, ByVal MyB As Boring,
                    ByVal nF As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode,
                    ByRef DS As DesignSection, ByRef UseSoilBonds As Boolean, ByRef UseCustomLineMode As Boolean,
                    ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, ByRef STRP As StressPoint,
                    ByVal FS_Shaft As Double, ByVal FS_Bearing As Double, ByRef MyXL As MyXML_Result,
                    ByRef HP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByRef HRES As HelicalPileResults,
                    ByVal OptionLimitSVEtoTopOfPile As Boolean, Optional ByVal IsExaminingTorque As Boolean = False)


            ' Stays True unless the pile has a single plate (set below). While True, the
            ' cylinder-mode lines are written to the report; otherwise only the plate-mode results
            ' are shown.
            Dim TempBoolean3 As Boolean = True
            ' When torque is examined this flag is False. It is passed both to
            ' Set_Dshaft_AtStressPoints and to the cylinder-mode Return_ShaftGEO call.
            Dim TempBoolean4 As Boolean = True
            If IsExaminingTorque Then TempBoolean4 = False

            ' Base soil properties are written first. The SPT, DCP and CPT adjustments below then
            ' overwrite parts of STRP, so this call must stay ahead of them.
            SetStressPointBasicProperties(MyN, MyB, nF, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, DS, UseSoilBonds,
             UseCustomLineMode, UseSlopeCodeB, tempECHO, STRP, True, HP, HRES, OptionLimitSVEtoTopOfPile, HP.AnglePlan, P3)


            ' A value of -1 means no record was used. Both indices are handed to
            ' SetStressPointSHeffect, which therefore runs only after the record checks.
            Dim SPT_analysisIndex As Integer = -1
            Dim DCP_analysisIndex As Integer = -1

            ' The SPT index is recorded whenever it is non-negative and the record list exists.
            ' The two inner checks against Count bound only the adjustment calls themselves.
            If P3.SPT_Records IsNot Nothing AndAlso DS.SPTindex >= 0 Then
                SPT_analysisIndex = DS.SPTindex
                If DS.SPTindex <= P3.SPT_Records.Count - 1 Then
                    ' The friction-from-SPT switch for SPT records comes from DS.Soil_Equation,
                    ' while the DCP branch below takes its switch from HA.
                    AdjustStressPointsFromSPTrecord(MyN, DS, P3.SPT_Records(DS.SPTindex), tempUserCode, STRP,
                        DS.Soil_Equation.SoilFrictionFromSPT, HA, HP, HRES)
                End If

                If DS.SPTindex <= P3.SPT_Records.Count - 1 Then
                    ' SPT-based lateral parameters are applied whenever the record exists. The DCP
                    ' equivalent is applied only when
                    ' HA.LateralAssume.EstimatePropertiesFromSPTOrCPT is set.
                    AdjustStressPointsLateralAnalysisParameters(MyN, DS, P3.SPT_Records(DS.SPTindex), STRP, HA)
                End If


            End If


            ' DCP adjustments run after the SPT ones. When a section has both records, values
            ' written by both routines end up as the DCP results.
            If DS.DCP_Index >= 0 AndAlso P3.DCP_Records IsNot Nothing AndAlso DS.DCP_Index <= P3.DCP_Records.Count - 1 Then
                DCP_analysisIndex = DS.DCP_Index
                AdjustStressPointsFromDCPrecord(MyN, DS, P3.DCP_Records(DS.DCP_Index), tempUserCode, STRP, HA.SoilFrictionFromSPT, HA, HP, HRES)
                If HA.LateralAssume.EstimatePropertiesFromSPTOrCPT Then AdjustStressPointsLateralAnalysisParametersDCP(MyN, DS, P3.DCP_Records(DS.DCP_Index), STRP, HA)
            End If

            ' CPT adjustments run last of the three in-situ sources, so they act on stress points
            ' already shaped by any SPT or DCP record.
            If DS.CPTindex >= 0 AndAlso P3.CPTlogs IsNot Nothing AndAlso DS.CPTindex <= P3.CPTlogs.Count - 1 Then
                AdjustStressPointsFromCPTlog(MyN, DS, P3.CPTlogs(DS.CPTindex), tempUserCode, STRP, DS.Soil_Equation.SoilFrictionFromSPT, HP, HA, P3)
            End If

            ' Uses the SPT and DCP indices recorded above; each is -1 when the matching record was
            ' not applied.
            SetStressPointSHeffect(MyN, MyB, MySoils, tempUserCode, DS, UseSoilBonds, UseCustomLineMode, UseSlopeCodeB, tempECHO,
        STRP, True, SPT_analysisIndex, HP, HA, DCP_analysisIndex)
            Dim TempBoolean1b As Boolean = True
            If IsExaminingTorque Then TempBoolean1b = False
            ' The shaft diameter at each stress point is set before SetStressPointDesignShear
            ' runs, so the design shear is computed with these diameters.
            Set_Dshaft_AtStressPoints(STRP, MOD_3D_Project.HelicalAnchors(HP.Index), DS, HP, TempBoolean1b, TempBoolean4)

            ' Produces the default design shear. The Texas cone, DCP and CPT blocks that follow
            ' may replace it for their own record type.
            SetStressPointDesignShear(MyN, STRP, UseSoilBonds, DS, HA, tempECHO, MOD_3D_Project.HelicalAnchors(HP.Index), MyXL, HP)

            ' The empty Catch drops any exception, for example a missing SPT list or an index
            ' beyond its end. In that case the shear from the call above is kept. The cone
            ' routines run only when HA.UseTexasDOTcone is set and the record itself is flagged
            ' IsTexasCone.
            If DS.SPTindex >= 0 Then
                Try
                    If HA.UseTexasDOTcone Then
                        If (P3.SPT_Records(DS.SPTindex).IsTexasCone) Then
                            ' TXdotMethod 0, 1 and 2 each select one cone shear routine. Any other
                            ' value matches no Case, so the design shear stays as already set.
                            Select Case HA.TXdotMethod
                                Case Is = 0
                                    ' previous original calculation method

                                    SetStressPointDesignShearTexasCone(MyN, STRP, DS, HA, tempECHO,
                            MOD_3D_Project.HelicalAnchors(HP.Index), MyXL, HP, P3.SPT_Records(DS.SPTindex))

                                Case Is = 1
                                    ' newer original method (perhaps Arasan et al. 2016 it is called)

                                    SetStressPointDesignShearTexasConeSalman(MyN, STRP, DS, HA, tempECHO,
                            MOD_3D_Project.HelicalAnchors(HP.Index), MyXL, HP, P3.SPT_Records(DS.SPTindex))
                                Case Is = 2
                                    ' newer method 2024, but has to be complied with correct cone factors 

                                    SetStressPointDesignShearTexasConeSalman2024(MyN, STRP, DS, HA, tempECHO,
                            MOD_3D_Project.HelicalAnchors(HP.Index), MyXL, HP, P3.SPT_Records(DS.SPTindex))

                            End Select
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If


            If DS.DCP_Index >= 0 Then
                Try
                    ' Only DCP_Method 1 has a routine. A value of 0 skips the block, and values
                    ' above 1 pass the test but match no Case, so nothing changes.
                    If HA.DCP_Method > 0 Then
                        Select Case HA.DCP_Method
                            Case Is = 1
                                ' previous original calculation method based on Schmertmann equation from DIP 
                                SetStressPointDesignShearTRM_DIP(MyN, STRP, DS, HA, tempECHO,
                                    MOD_3D_Project.HelicalAnchors(HP.Index), MyXL, HP, P3.DCP_Records(DS.DCP_Index))


                        End Select
                    End If
                Catch ex As Exception
                End Try

            End If


            ' CPT data usually reported as fs_percent of the cone resistance qc_mpa, but unit may differ based on imported data file
            If DS.CPTindex >= 0 AndAlso P3.CPTlogs IsNot Nothing AndAlso DS.CPTindex <= P3.CPTlogs.Count - 1 Then
                ' A CPT_fsSideMethod of 0 keeps the shear from the earlier steps. Any positive
                ' value lets the CPT sleeve-friction routine adjust it, with CPT_fs_PercentToUpper
                ' passed as the conversion setting.
                If HA.CPT_fsSideMethod > 0 Then AdjustStressPointDesignShearFromCPTlog(HA.CPT_fsSideMethod, MyN, DS, P3.CPTlogs(DS.CPTindex), tempUserCode, STRP, HA.CPT_fs_PercentToUpper, HP, HA, True, False, False)
            End If

            ' adjust for grout plate terrain
            If IsExaminingTorque Then SetZeroShearStressHelicalsAboveGroutPlate(MyN, STRP, HP)
            ' Runs after every shear source and after the grout-plate zeroing, so the
            ' non-redundant adjustment acts on the final shear values.
            AdjustDesignShearForNonRedundantPiles(MyN, STRP, HP, tempUserCode, MyXL)


            ' GetUpperBound(0) = 0 means MyPlates holds exactly one plate. There is then no plate
            ' span for a cylinder, and the cylinder report lines are suppressed.
            If HP.MyPlates.GetUpperBound(0) = 0 Then TempBoolean3 = False
            ' Shaft resistance for plate mode is taken over the stress points without a length
            ' limit. The cylinder-mode call further down passes a length to the uppermost plate.
            HRES.FXshaftGEO_ULT(MyN) = Return_ShaftGEO(MOD_3D_Project.HelicalAnchors(HP.Index), DS, STRP, HP)

            ' Starts from the last plate. If that plate is virtual and lies more than 2.5
            ' diameters (scaled by ConvDX) from the plate before it, the previous plate is used
            ' instead. Example: D = 0.3 and ConvDX = 1 give a limit of 0.75; a 3D gap of 1.0
            ' exceeds it, so the index drops by one.
            Dim N_anchoredPlateIndex As Integer = HP.MyPlates.GetUpperBound(0)
            If HP.MyPlates(N_anchoredPlateIndex).IsVirtualPlate AndAlso
                Math.Sqrt((HRES.MyPlates(N_anchoredPlateIndex).X - HRES.MyPlates(N_anchoredPlateIndex - 1).X) ^ 2 +
                          (HRES.MyPlates(N_anchoredPlateIndex).Z - HRES.MyPlates(N_anchoredPlateIndex - 1).Z) ^ 2 +
                          (HRES.MyPlates(N_anchoredPlateIndex).Y - HRES.MyPlates(N_anchoredPlateIndex - 1).Y) ^ 2) >
                HP.MyPlates(N_anchoredPlateIndex).D * 2.5 * DS.ProjectInfo.ConvDX Then
                N_anchoredPlateIndex = N_anchoredPlateIndex - 1
            End If
            ' The distance from stress point 0 to the chosen plate becomes the length over which
            ' cylinder-mode shaft resistance and the AASHTO shaft factors are taken.
            Dim LengthToTopOfUppermostPlate As Double = StressPointDistanceToHelicalPlate(0, HP.MyPlates(N_anchoredPlateIndex), STRP)
            ' The uplift routine runs between the two shaft-resistance calls and receives HRES, so
            ' it can change results read later in this method.
            UpliftResistance_RIL_Code_Helicals(HP, HRES, HA, MyN, P3.HelicalAnchors(HP.Index), DS.ProjectInfo, True,
                MyXL)
            ' Cylinder-mode shaft resistance counts only the shaft length measured above, and
            ' takes the torque flag.
            HRES.FXshaftCylinderGEO_ULT(MyN) = Return_ShaftGEO(MOD_3D_Project.HelicalAnchors(HP.Index), DS, STRP, HP,
            LengthToTopOfUppermostPlate, TempBoolean4)


            ' The ultimates are zeroed before the divisions by FS_Shaft below, so the design and
            ' tension shaft values derived from them are zero as well.
            If Not HA.IncludeShaftFriction Then
                HRES.FXshaftGEO_ULT(MyN) = 0
                HRES.FXshaftCylinderGEO_ULT(MyN) = 0
                MyXL.Add_SimpleText("Analysis does not include shaft friction-adhesion. Resistances set to zero:")
            End If

            ' nominal unit strength
            MyXL.Add_SimpleEqual("R", "GEO.SHAFT_PL.ULT",
                                  Math.Round(HRES.FXshaftGEO_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                                  MOD_3D_Project.Project3D.GeneralInfo.UnitF & " (Shaft resistance for plate mode)")
            ' These report lines appear only for multi-plate piles. The values are computed either
            ' way.
            If TempBoolean3 Then
                MyXL.Add_SimpleEqual("L", "CYL.1", Math.Round(LengthToTopOfUppermostPlate, 3) & MOD_3D_Project.GeneralInfo().UnitL, " length from tip to top plate for shaft resistance in cylinder mode.")
                MyXL.Add_SimpleEqual("R", "GEO.SHAFT_CYL.ULT",
                                     Math.Round(HRES.FXshaftCylinderGEO_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                                     MOD_3D_Project.Project3D.GeneralInfo.UnitF & " (Shaft resistance for cylinder mode)")
            End If
            ' The cylinder-body resistance is computed for every pile, including single-plate
            ' ones, even though its report line is gated.
            HRES.FXcylinderGEO_ULT(MyN) = Return_CylinderGEO(MOD_3D_Project.HelicalAnchors(HP.Index), DS, STRP, HP)

            If TempBoolean3 Then MyXL.Add_SimpleEqual("R", "GEO.CYL.ULT",
                      Math.Round(HRES.FXcylinderGEO_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      MOD_3D_Project.Project3D.GeneralInfo.UnitF & " (Cylinder body ultimate geotechnical strength)")

            ' total capacities 
            HRES.FXcylinderGEO(MyN) = HRES.FXcylinderGEO_ULT(MyN) / FS_Shaft
            ' Design value equals ultimate divided by FS_Shaft. For example, 300 / 2 = 150. This
            ' holds until the AASHTO branch below replaces it.
            If TempBoolean3 Then MyXL.Add_TwoParameterFractionExtended("R", "GEO.CYL.DES", "R", "GEO.CYL.ULT", "", "FS",
                    "SHAFT.GEO", "", Math.Round(HRES.FXcylinderGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      MOD_3D_Project.Project3D.GeneralInfo.UnitF,
                      Math.Round(HRES.FXcylinderGEO_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), 1, 1, Math.Round(FS_Shaft, 3))

            ' this part is code compliant, because unfactored skin friction has FS=1
            HRES.FXcylinderGEO_Tension(MyN) = HRES.FXcylinderGEO(MyN)

            ' Plate-mode shaft resistance is always reported, because it takes part in the
            ' individual-plate mode even for a single plate.
            HRES.FXshaftGEO(MyN) = HRES.FXshaftGEO_ULT(MyN) / FS_Shaft
            MyXL.Add_TwoParameterFractionExtended("R", "GEO.SHAFT.DES", "R", "GEO.SHAFT.ULT", "", "FS", "SHAFT.GEO", "",
                  Math.Round(HRES.FXshaftGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                  MOD_3D_Project.Project3D.GeneralInfo.UnitF,
                  Math.Round(HRES.FXshaftGEO_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), 1, 1, Math.Round(FS_Shaft, 3))
            ' Same division for the cylinder-mode shaft, for example 80 / 2 = 40.
            HRES.FXshaftCylinderGEO(MyN) = HRES.FXshaftCylinderGEO_ULT(MyN) / FS_Shaft
            If TempBoolean3 Then MyXL.Add_TwoParameterFractionExtended("R", "GEO.SHAFT_CYL.DES", "R", "GEO.SHAFT_CYL.ULT", "", "FS",
                    "SHAFT.GEO", "", Math.Round(HRES.FXshaftCylinderGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      MOD_3D_Project.Project3D.GeneralInfo.UnitF,
                      Math.Round(HRES.FXshaftCylinderGEO_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), 1, 1, Math.Round(FS_Shaft, 3))

            ' this part is code compliant, because unfactored skin friction has FS=1
            HRES.FXshaftTensionGEO(MyN) = HRES.FXshaftGEO(MyN)
            ' Tension design values start as copies of the compression design values. The AASHTO
            ' branch may overwrite them with their own tension factors.
            HRES.FXshaftCylinderGEOtension(MyN) = HRES.FXshaftCylinderGEO(MyN)

            ' force design capacity


            Dim NupperAnchoredPlateIndex As Integer
            ' Always the last plate, regardless of the virtual-plate check above. Its tension
            ' capacity is added in the tension cylinder mode.
            NupperAnchoredPlateIndex = HP.MyPlates.GetUpperBound(0)

            ' Compression cylinder mode = cylinder body + first plate + cylinder-mode shaft + tip.
            ' Example: 150 + 40 + 20 + 10 = 220.
            HRES.FXcylinderMethod(MyN) = HRES.FXcylinderGEO(MyN) + HRES.MyPlates(0).CAPGEO(MyN) +
                                         HRES.FXshaftCylinderGEO(MyN) + HRES.MyTipPlate.CAPGEO(MyN)
            If TempBoolean3 Then
                MyXL.Add_SimpleText("Calculate design cylinder strength mode in compression:")
                MyXL.Add_FourParameterAdd("R", "GEO.CYLINDER.DES", "R", "GEO.CYL.DES", "", "+", "Q", "PL.1.DES", "", "+", "R",
                    "GEO.SHAFT_CYL.DES", "", "+", "Q", "TIP.DES", "",
                      Math.Round(HRES.FXcylinderGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.MyPlates(0).CAPGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.FXshaftCylinderGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.MyTipPlate.CAPGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.FXcylinderMethod(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)
            End If


            ' Same sum built from the ultimate values, so design and ultimate cylinder modes use
            ' the same components.
            HRES.FXcylinderMethod_ULT(MyN) = HRES.FXcylinderGEO_ULT(MyN) + HRES.MyPlates(0).CAPGEOULT(MyN) +
                                             HRES.FXshaftCylinderGEO_ULT(MyN) + HRES.MyTipPlate.CAPGEOULT(MyN)
            If TempBoolean3 Then
                MyXL.Add_SimpleText("Calculate ultimate cylinder strength mode in compression:")
                MyXL.Add_FourParameterAdd("R", "GEO.CYLINDER.ULT", "R", "GEO.CYL.ULT", "", "+", "Q", "PL.1.ULT", "", "+", "R",
                    "GEO.SHAFT_CYL.ULT", "", "+", "Q", "TIP.ULT", "",
                      Math.Round(HRES.FXcylinderGEO_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.MyPlates(0).CAPGEOULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.FXshaftCylinderGEO_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.MyTipPlate.CAPGEOULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.FXcylinderMethod_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)
            End If

            ' Tension cylinder mode uses the last plate's tension capacity and adds no tip term,
            ' because only the top plate bears in uplift here.
            HRES.FXcylinderMethod_Tension(MyN) = HRES.FXcylinderGEO(MyN) + HRES.MyPlates(NupperAnchoredPlateIndex).CAPGEO_TENS(MyN) +
                                                 HRES.FXshaftCylinderGEOtension(MyN)
            If TempBoolean3 Then
                MyXL.Add_SimpleText("Calculate design cylinder strength mode in tension:")
                MyXL.Add_ThreeParameterAdd("R", "GEO.CYLINDER.DES.T", "R", "GEO.CYL.DES", "", "+", "Q",
                                                            "PL." & (NupperAnchoredPlateIndex + 1) & ".DES.T",
                                                            "", "+", "R", "GEO.SHAFT_CYL.DES", "",
                  Math.Round(HRES.FXcylinderGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                  Math.Round(HRES.MyPlates(NupperAnchoredPlateIndex).CAPGEO_TENS(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                  Math.Round(HRES.FXshaftCylinderGEOtension(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                  Math.Round(HRES.FXcylinderMethod_Tension(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)
            End If
            ' Ultimate tension sum adds FXshaftCylinderGEO_ULT directly, since there is no
            ' separate ultimate tension shaft array.
            HRES.FXcylinderMethod_Tension_ULT(MyN) = HRES.FXcylinderGEO_ULT(MyN) +
                                                     HRES.MyPlates(NupperAnchoredPlateIndex).CAPGEOULT_TENS(MyN) +
                                                     HRES.FXshaftCylinderGEO_ULT(MyN)
            If TempBoolean3 Then
                MyXL.Add_SimpleText("Calculate ultimate cylinder strength mode in tension:")
                MyXL.Add_ThreeParameterAdd("R", "GEO.CYLINDER.ULT.T", "R", "GEO.CYL.ULT", "", "+", "Q",
                                                            "PL." & (NupperAnchoredPlateIndex + 1) & ".ULT.T",
                                                            "", "+", "R", "GEO.SHAFT_CYL.ULT", "",
                  Math.Round(HRES.FXcylinderGEO_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                  Math.Round(HRES.MyPlates(NupperAnchoredPlateIndex).CAPGEOULT_TENS(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                  Math.Round(HRES.FXshaftCylinderGEO_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                  Math.Round(HRES.FXcylinderMethod_Tension_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)
            End If

            ' calculate all individual plates

            MyXL.Add_SimpleText("Calculate individual plate failure mode capacities:")

            ' These accumulators start at zero by Visual Basic default. The loop below adds every
            ' plate, including a virtual last plate.
            Dim capgeoSumPlateCompression As Double
            Dim CAPGEOULTsumPlateCompression As Double
            Dim CAPGEO_TENSsumPlateTension As Double
            Dim CAPGEOULT_TENSsumPlateTension As Double

            ' One pass collects all four sums: design and ultimate, in compression and tension.
            ' They are reused for the plate-mode totals and again in the AASHTO branch.
            For i As Integer = 0 To HP.MyPlates.GetUpperBound(0)
                capgeoSumPlateCompression = capgeoSumPlateCompression + HRES.MyPlates(i).CAPGEO(MyN)
                CAPGEOULTsumPlateCompression = CAPGEOULTsumPlateCompression + HRES.MyPlates(i).CAPGEOULT(MyN)
                CAPGEO_TENSsumPlateTension = CAPGEO_TENSsumPlateTension + HRES.MyPlates(i).CAPGEO_TENS(MyN)

                CAPGEOULT_TENSsumPlateTension = CAPGEOULT_TENSsumPlateTension +
                                                              HRES.MyPlates(i).CAPGEOULT_TENS(MyN)

            Next

            MyXL.Add_SimpleText("Calculate design capacities for all plates in compression:")

            For i As Integer = 0 To HP.MyPlates.GetUpperBound(0)

                MyXL.Add_SimpleEqual("Design plate capacity Q", "PL." & (i + 1) & ".DES",
                                      Math.Round(HRES.MyPlates(i).CAPGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)
            Next

            MyXL.Add_SimpleEqual("Sum for all plates: Q", "PLATES.DES", Math.Round(capgeoSumPlateCompression, MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                                  MOD_3D_Project.Project3D.GeneralInfo.UnitF)

            ' Individual-plate compression = sum of all plates + plate-mode shaft + tip. Example:
            ' plates 40 + 35, shaft 30, tip 10 give 115.
            HRES.FXindividualPlate(MyN) = capgeoSumPlateCompression + HRES.FXshaftGEO(MyN) + HRES.MyTipPlate.CAPGEO(MyN)

            MyXL.Add_SimpleText("Design capacity for individual failure mode in compression:")

            MyXL.Add_ThreeParameterAdd("R", "PLATE-MODE.DES", "Q", "PLATES.DES", "", "+", "R",
                                        "GEO.SHAFT.DES", "", "+", "Q",
                "GEO.TIP.DES", "",
                      Math.Round(capgeoSumPlateCompression, MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.FXshaftGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.MyTipPlate.CAPGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.FXindividualPlate(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)

            MyXL.Add_SimpleText("Calculate ultimate capacities for all plates in compression:")

            For i As Integer = 0 To HP.MyPlates.GetUpperBound(0)
                MyXL.Add_SimpleEqual("Ultimate plate capacity Q", "PL." & (i + 1) & ".ULT",
                                      Math.Round(HRES.MyPlates(i).CAPGEOULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)
            Next


            ' Ultimate counterpart, built from the ultimate plate sum, the ultimate shaft and the
            ' ultimate tip.
            HRES.FXindividualPlate_ULT(MyN) = CAPGEOULTsumPlateCompression + HRES.FXshaftGEO_ULT(MyN) +
                                              HRES.MyTipPlate.CAPGEOULT(MyN)

            MyXL.Add_SimpleText("Ultimate capacity for individual failure mode in compression:")

            MyXL.Add_ThreeParameterAdd("R", "PLATE-MODE.ULT", "Q", "PLATES.ULT", "", "+", "R",
                                       "GEO.SHAFT.ULT", "", "+", "Q",
                        "GEO.TIP.ULT", "",
                      Math.Round(CAPGEOULTsumPlateCompression, MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.FXshaftGEO_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.MyTipPlate.CAPGEOULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.FXindividualPlate_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)

            MyXL.Add_SimpleText("Calculate capacities for individual plate mode in tension:")

            MyXL.Add_SimpleText("Calculate design capacity:")

            For i As Integer = 0 To HP.MyPlates.GetUpperBound(0)
                MyXL.Add_SimpleEqual("Design tension plate capacity Q", "PL." & (i + 1) & ".DES.T",
                                      Math.Round(HRES.MyPlates(i).CAPGEO_TENS(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)
            Next
            ' Tension plate mode has no tip term: sum of plate tension capacities + tension shaft.
            HRES.FXindividualPlateTension(MyN) = CAPGEO_TENSsumPlateTension + HRES.FXshaftTensionGEO(MyN)


            MyXL.Add_TwoParameterAdd("R", "PLATE-MODE.DES.TENSION", "Q", "PLATES.DES.TENSION", "R",
                                     "GEO.SHAFT.DES.TENSION",
                      Math.Round(HRES.FXindividualPlateTension(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF,
                      Math.Round(CAPGEO_TENSsumPlateTension, MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                      Math.Round(HRES.FXshaftTensionGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF))

            MyXL.Add_SimpleText("Calculate ultimate capacity:")

            For i As Integer = 0 To HP.MyPlates.GetUpperBound(0)
                MyXL.Add_SimpleEqual("Ultimate tension plate capacity Q", "PL." & (i + 1) & ".ULT.T",
                                      Math.Round(HRES.MyPlates(i).CAPGEOULT_TENS(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)

            Next
            ' The ultimate tension plate mode adds FXshaftGEO_ULT as its shaft term.
            HRES.FXindividualPlateTension_ULT(MyN) = CAPGEOULT_TENSsumPlateTension + HRES.FXshaftGEO_ULT(MyN)
            MyXL.Add_TwoParameterAdd(
                          "R", "PLATE-MODE.ULT.TENSION", "Q", "PLATES.ULT.TENSION", "R", "GEO.SHAFT.ULT.TENSION",
                          Math.Round(HRES.FXindividualPlateTension_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF,
                          Math.Round(CAPGEOULT_TENSsumPlateTension, MOD_3D_Project.Project3D.GeneralInfo.RoundF),
                          Math.Round(HRES.FXshaftGEO_ULT(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF))


            ' For a single plate the four cylinder-mode totals are set 0.001 above the plate-mode
            ' totals, so the Math.Min selections below pick plate mode. Example: plate mode 115
            ' gives cylinder 115.001.
            If HP.MyPlates.GetUpperBound(0) = 0 Then
                MyXL.Add_SimpleText("Cylinder failure mode not calculated since pile has only one plate.")
                HRES.FXcylinderMethod(MyN) = HRES.FXindividualPlate(MyN) + 0.001
                HRES.FXcylinderMethod_ULT(MyN) = HRES.FXindividualPlate_ULT(MyN) + 0.001
                HRES.FXcylinderMethod_Tension(MyN) = HRES.FXindividualPlateTension(MyN) + 0.001
                HRES.FXcylinderMethod_Tension_ULT(MyN) = HRES.FXindividualPlateTension_ULT(MyN) + 0.001
                HRES.FXshaftCylinderGEO(MyN) = HRES.FXshaftCylinderGEO(MyN)
                HRES.FXshaftCylinderGEO_ULT(MyN) = HRES.FXshaftCylinderGEO_ULT(MyN)
            End If

            ' regarding AASHTO limits, for smaller piles
            ' the FS_shaft is used until capacity is reached only
            '  then the pile can be used to FS_bearing
            ' BEGIN 2. ADJUST FS according to AASHTO
            Dim AASHTO_FS_cyl_comp As Double = 1
            ' These act as multipliers on ultimate values, unlike FS_Shaft, which divides. The
            ' cylinder factors start at 1, so a result of 1 leaves the ultimate unchanged.
            Dim AASHTO_FS_cyl_tens As Double = 1
            Dim AASHTO_FS_shaft_compression As Double
            Dim AASHTO_FS_shaft_tension As Double
            Dim AASHTO_FS_shaft_CYLinder_compression As Double
            Dim AASHTO_FS_shaft_CYLinder_tension As Double
            ' Only sections whose code defines AASHTO values re-derive the design capacities here.
            ' Ultimate capacities are not touched in this branch.
            If tempUserCode.HasAASHTOdefs Then
                ' n = 1 selects the first AASHTO resistance entry in both the PileR_AASHTO lookup
                ' and the factor call.
                Dim n As Integer = 1
                Dim NupperAnchoredPlateIndex2 As Integer = HP.MyPlates.GetUpperBound(0)


                ' The body factors are computed without a length. The two shaft calls that follow
                ' pass LengthToTopOfUppermostPlate.
                ReturnEquivalentPhi_AASHTOtype(AASHTO_FS_cyl_comp, AASHTO_FS_cyl_tens, STRP,
                                              tempUserCode.PileR_AASHTO(n), n, 0)

                ReturnEquivalentPhi_AASHTOtype(AASHTO_FS_shaft_compression, AASHTO_FS_shaft_tension, STRP,
                                              tempUserCode.PileR_AASHTO(n), n, 0, LengthToTopOfUppermostPlate)

                ReturnEquivalentPhi_AASHTOtype(AASHTO_FS_shaft_CYLinder_compression, AASHTO_FS_shaft_CYLinder_tension,
                                                STRP, tempUserCode.PileR_AASHTO(n), n, 0,
                                                LengthToTopOfUppermostPlate)
                ' The design value becomes ultimate times factor, for example 80 * 0.6 = 48. This
                ' replaces the FS_Shaft result from above.
                HRES.FXshaftCylinderGEO(MyN) = HRES.FXshaftCylinderGEO_ULT(MyN) * AASHTO_FS_shaft_CYLinder_compression

                HRES.FXshaftCylinderGEOtension(MyN) = HRES.FXshaftCylinderGEO_ULT(MyN) * AASHTO_FS_shaft_CYLinder_tension

                ' The body keeps separate compression and tension factors, so the two design
                ' values can now differ, where above they were equal copies.
                HRES.FXcylinderGEO(MyN) = HRES.FXcylinderGEO_ULT(MyN) * AASHTO_FS_cyl_comp

                ' this is code compliant, because FS_ult section is included in the unfactored adhesion
                HRES.FXcylinderGEO_Tension(MyN) = HRES.FXcylinderGEO_ULT(MyN) * AASHTO_FS_cyl_tens

                ' Compression cylinder mode is re-summed with the factored body and shaft. The
                ' plate and tip terms are the same capacities used before.
                HRES.FXcylinderMethod(MyN) = HRES.FXcylinderGEO(MyN) + HRES.FXshaftCylinderGEO(MyN) +
                             HRES.MyPlates(0).CAPGEO(MyN) + HRES.MyTipPlate.CAPGEO(MyN)


                ' Tension cylinder mode is re-summed from the factored tension values and the last
                ' plate's tension capacity.
                HRES.FXcylinderMethod_Tension(MyN) = HRES.FXcylinderGEO_Tension(MyN) +
                  HRES.FXshaftCylinderGEOtension(MyN) +
                  HRES.MyPlates(NupperAnchoredPlateIndex2).CAPGEO_TENS(MyN)


                ' shaft
                HRES.FXshaftGEO(MyN) = HRES.FXshaftGEO_ULT(MyN) * AASHTO_FS_cyl_comp


                ' this part is code compliant, because unfactored skin friction has FS=1
                HRES.FXshaftTensionGEO(MyN) = HRES.FXshaftGEO_ULT(MyN) * AASHTO_FS_cyl_tens


                ' tension
                HRES.FXindividualPlate(MyN) = capgeoSumPlateCompression +
                    HRES.FXshaftGEO(MyN) + HRES.MyTipPlate.CAPGEO(MyN)

                HRES.FXindividualPlateTension(MyN) = CAPGEO_TENSsumPlateTension + HRES.FXshaftTensionGEO(MyN)

            End If

            ' force compliant design criterion, and recalculate  for fs

            'total ultimate capacities
            HRES.PallGEO(MyN) = Math.Min(HRES.FXindividualPlate(MyN), HRES.FXcylinderMethod(MyN))

            'sustained 
            HRES.PallGEOtension(MyN) = Math.Min(HRES.FXindividualPlateTension(MyN), HRES.FXcylinderMethod_Tension(MyN))

            ' total capacities 

            HRES.PultGEO(MyN) = Math.Min(HRES.FXindividualPlate_ULT(MyN), HRES.FXcylinderMethod_ULT(MyN))

            ' Each of the four governing capacities is the smaller of plate mode and cylinder
            ' mode. Example: plate mode 115 against cylinder 220 gives 115.
            HRES.PultGEOtension(MyN) = Math.Min(HRES.FXindividualPlateTension_ULT(MyN),
                                                HRES.FXcylinderMethod_Tension_ULT(MyN))


            ' Multi-plate piles report each governing value as the minimum of the two modes.
            ' Single-plate piles report plate mode alone.
            If TempBoolean3 Then

                MyXL.Add_SimpleText(
                    "The critical design geotechnical capacity in compression is determined from:")
                MyXL.Add_TwoParameterMinComma("R", "GEO.DES.COMP",
                    "R", "PLATE-MODE.DES", "R", "GEO.CYLINDER.DES",
                    Math.Round(HRES.PallGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)
                MyXL.Add_SimpleText(
                    "The critical ultimate geotechnical capacity in compression is determined from:")


                MyXL.Add_TwoParameterMinComma("R", "GEO.ULT.COMP",
                        "R", "PLATE-MODE.ULT", "R", "GEO.CYLINDER.ULT",
                        Math.Round(HRES.PultGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)

                MyXL.Add_SimpleText(
                    "The critical design geotechnical capacity in tension is determined from:")


                MyXL.Add_TwoParameterMinComma("R", "GEO.DES.TENSION",
                        "R", "PLATE-MODE.DES.T", "R", "GEO.CYLINDER.DES.T",
                        Math.Round(HRES.PallGEOtension(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)

                MyXL.Add_SimpleText(
                    "The critical ultimate geotechnical capacity in tension is determined from:")
                MyXL.Add_TwoParameterMinComma("R", "GEO.ULT.TENSION",
                  "R", "PLATE-MODE.ULT.TENSION", "R", "GEO.CYLINDER.ULT.T",
                  Math.Round(HRES.PultGEOtension(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)


            Else
                ' Reached only for one plate. The values printed still come from Math.Min, which
                ' the 0.001 offset steers to plate mode.
                MyXL.Add_SimpleText(
                    "Pile has one plate, individual plate mode controls capacity:")
                MyXL.Add_SimpleText(
                    "The critical design geotechnical capacity in compression is:")

                MyXL.Add_SimpleEqual("R", "GEO.DES.COMP",
                                      Math.Round(HRES.PallGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)
                MyXL.Add_SimpleText(
                    "The ultimate design geotechnical capacity in compression is:")

                MyXL.Add_SimpleEqual("R", "GEO.ULT.COMP",
                                      Math.Round(HRES.PultGEO(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)
                MyXL.Add_SimpleText(
                    "The critical design geotechnical capacity in tension is:")

                MyXL.Add_SimpleEqual("R", "GEO.DES.TENSION",
                                      Math.Round(HRES.PallGEOtension(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)
                MyXL.Add_SimpleText(
                    "The ultimate design geotechnical capacity in tension is:")

                MyXL.Add_SimpleEqual("R", "GEO.ULT.TENSION",
                                      Math.Round(HRES.PultGEOtension(MyN), MOD_3D_Project.Project3D.GeneralInfo.RoundF), MOD_3D_Project.Project3D.GeneralInfo.UnitF)
            End If

            ' When cylinder failure is ignored, all four governing capacities are taken from plate
            ' mode. The cylinder totals are then set 0.01 above plate mode so they never read as
            ' governing.
            If HA.IgnoreCylinderFailure Then
                MyXL.Add_SimpleText("User has selected option to ignore cylinder strength")
                HRES.PallGEO(MyN) = HRES.FXindividualPlate(MyN)
                HRES.PallGEOtension(MyN) = HRES.FXindividualPlateTension(MyN)
                HRES.PultGEO(MyN) = HRES.FXindividualPlate_ULT(MyN)
                HRES.PultGEOtension(MyN) = HRES.FXindividualPlateTension_ULT(MyN)
                MyXL.Add_SimpleText(
                    "Cylinder strengths set artificially to be slightly greater than plate mode +0.01")
                HRES.FXcylinderMethod_ULT(MyN) = HRES.FXindividualPlate_ULT(MyN) + 0.01
                HRES.FXcylinderMethod(MyN) = HRES.FXindividualPlate(MyN) + 0.01
                HRES.FXcylinderMethod_Tension_ULT(MyN) = HRES.FXindividualPlateTension_ULT(MyN) + 0.01
                HRES.FXcylinderMethod_Tension(MyN) = HRES.FXindividualPlateTension(MyN) + 0.01
            End If
            'Factor of Safety
            'Bearing Capacity Section
            If HRES.PallGEO(MyN) > 0 Then
                HRES.FS_GEO(MyN) = HRES.PultGEO(MyN) / HRES.PallGEO(MyN)
            Else
                HRES.FS_GEO(MyN) = FS_Bearing

            End If


            ' IMPORTANT! IF SOIL IS DISABLED FOR STRENGTH, THEN LIMIT cylinder failure capacities to zero for lateral analysis

            SetCylinderStrenghtToZero(HRES.StressPoints(MyN), HP)

        End Sub

    End Class
End Module
