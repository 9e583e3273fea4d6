' Computes the geotechnical axial capacities of a pile at one stress point for one stage index,
' and stores them in the result arrays at that index. A single method runs the whole sequence. It
' fills the stress point's soil properties, then adjusts side resistance and tip resistance, then
' derives ultimate and design shaft and tip values for compression and tension. Design values come
' either from safety factors or from AASHTO resistance factors. It then picks the governing
' capacities and can add the pile's self weight to the tension capacity. Each step is written to
' the XML result log, so that log follows the calculation in order.
Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator

        ''' <summary>
        ''' Order matters here: the stress point is populated first, then bonds and plug state feed
        ''' the design shear calculation, and only then are shaft and tip values read back from
        ''' HRES. MyN indexes every HRES array and also DS.Stages, so each call fills exactly one
        ''' stage slot.
        ''' </summary>
        Public Sub SetAllStressPointsNH(ByRef P3 As Project3D_Deep, ByVal MyN As Int32, _
                                     ByVal MyB As MOD_BoringClass.Boring, ByVal nF As Int32, ByRef MySoils As List(Of Soil), _
                                     ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, _
                                     ByRef UseSoilBonds As Boolean, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, _
                                     ByRef STRP As StressPoint, ByVal FS_Shaft As Double, ByVal FS_Bearing As Double, _
                                     ByRef MyXL As MyXML_Result, ByRef HP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, _
                                     ByRef HRES As HelicalPileResults, _
                                     ByVal OptionLimitSVEtoTopOfPile As Boolean, _
                                     Optional ByRef PSIDEREDUCTION As Double = 1.0, _
                                     Optional DoNotPassCapacitiesToResults As Boolean = False)

            Dim CreateLog As Int32 = 0 'Flag to create detailed log. If 1 create, if 0 do not create

            If DS.ModelType = 1 Then
                ' Fills the stress point's basic soil and geometry properties; every later step
                ' reads the STRP produced here.
                Me.SetStressPointBasicProperties(MyN, MyB, nF, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, DS, UseSoilBonds, UseCustomLineMode, UseSlopeCodeB, tempECHO, STRP, False, HP, HRES, OptionLimitSVEtoTopOfPile, HP.AnglePlan, P3)
            Else
                Me.SetStressPointBasicProperties(MyN, MyB, nF, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, DS, UseSoilBonds, UseCustomLineMode, UseSlopeCodeB, tempECHO, STRP, False, HP, HRES, OptionLimitSVEtoTopOfPile, HP.AnglePlan, P3)
            End If

            'Adjust side resistance for soil bonds for these installation methods
            If HP.PileInstallMethod = 3 Or HP.PileInstallMethod = 1 Or HP.PileInstallMethod = 5 Then
                ' Runs only for install method codes 1, 3 and 5. It comes after the basic
                ' properties are set and before the design shear calculation, which works on the
                ' same stress point.
                Me.DrilledPile_AdjustSideForBonds(MyN, MyB, nF, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, DS, UseSoilBonds, UseCustomLineMode, UseSlopeCodeB, tempECHO, STRP, HA, HP)
            End If

            'Determine if the pile is plugged.
            Dim IsPlugged As Boolean = False
            ' IsPlugged becomes true only when all three checks pass: general type 0, a pile that
            ' PileCanBePlugged accepts, and a plug condition above zero. It is passed on to the
            ' design shear calculation.
            If HP.GeneralType = 0 Then
                If Me.PileCanBePlugged(HP) = True Then
                    If HP.PileTipPlugCondition > 0 Then
                        IsPlugged = True
                    End If
                End If
            End If

            Dim Pindividual As Double
            Dim PultIndividual As Double
            Dim PindividualTension As Double
            Dim PindividualTension_ULT As Double
            Dim VerticalEquivelent_DF_Phi_TIP As Double
            Dim Radial_VDK_Phi_TIP As Double
            Dim VerticalEquivelent_DF_Phi_SIDE As Double
            Dim Radial_VDK_Phi_SIDE As Double

            ' Computes the stress point's design shear with the plug state from above; the shaft
            ' and tip values read later in this method come from HRES after this call.
            Me.CalculateStressPointDesignShearNH(P3, MyN, MyB, nF, MySoils, tempUserCode, DS, UseSoilBonds, UseCustomLineMode, UseSlopeCodeB, tempECHO, STRP, MyXL, HP, HA, HRES, OptionLimitSVEtoTopOfPile, IsPlugged, False)

            ' The automatic tip adjustment applies only to general type 0 piles that can be
            ' plugged, with plug condition 2 and install method 2; any other combination keeps the
            ' tip values from the previous call.
            If HP.GeneralType = 0 AndAlso (Me.PileCanBePlugged(HP) And HP.PileTipPlugCondition = 2) AndAlso HP.PileInstallMethod = 2 Then
                Me.AdjustTipResistanceForDrivenOpenPilesAuto(P3, MyN, MyB, nF, MySoils, tempUserCode, DS, False, UseCustomLineMode, UseSlopeCodeB, tempECHO, STRP, MyXL, HP, HA, HRES, True)
            End If

            ' Ultimate shaft resistance for this stage; every shaft design and tension value below
            ' is derived from this one number.
            Dim ShaftGEO_ULT As Double = Me.Return_ShaftGEoNH(DS, STRP, HP)
            HRES.FXshaftGEO_ULT(MyN) = ShaftGEO_ULT

            If HP.GeneralType = 2 Then
                MyXL.Add_SimpleText("Ultimate shaft resistance set to zero for stone columns because soil settles with column in analytical methods.")
                ' Overwrites the stored value after the log line, so later sums for general type 2
                ' use zero shaft resistance.
                HRES.FXshaftGEO_ULT(MyN) = 0.0
            End If

            Dim iTip As Int32 = 0
            Dim Design_DEPTH As Double = 0.0

            If HP.IsHelical Then
                ' Design_DEPTH stays 0 for non-helical piles; for helical piles it is the distance
                ' from the stress point to the first plate (index iTip = 0), and it is passed to
                ' the AASHTO lookups.
                Design_DEPTH = StressPointDistanceToHelicalPlate(0, HP.MyPlates(iTip), STRP)
            End If

            ' Cylinder-mode shaft resistance is fixed at zero, so cylinder-mode sums further down
            ' reduce to the tip plate terms.
            HRES.FXshaftCylinderGEO_ULT(MyN) = 0.0

            'WRITE RESULT
            MyXL.Add_SimpleEqual("R", "GEO.SHAFT_PL.ULT", Math.Round(HRES.FXshaftGEO_ULT(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF & " (Shaft resistance for plate mode)")

            If HP.GeneralType = 2 Then
                HRES.FXshaftCylinderGEO_ULT(MyN) = 0.0
            End If

            'WRITE RESULT
            If CreateLog = 1 Then
                MyXL.Add_SimpleEqual("L", "CYL.1", Math.Round(Design_DEPTH, 3) & MOD_3D_Project.GeneralInfo().UnitL, " length from tip to top plate for shaft resistance in cylinder mode.")
                MyXL.Add_SimpleEqual("R", "GEO.SHAFT_CYL.ULT", Math.Round(HRES.FXshaftCylinderGEO_ULT(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF & " (Shaft resistance for cylinder mode)")
            End If

            'Calculate cylinder pile tip

            HRES.FXcylinderGEO_ULT(MyN) = 0.0

            If CreateLog = 1 Then
                MyXL.Add_SimpleEqual("R", "GEO.CYL.ULT", Math.Round(HRES.FXcylinderGEO_ULT(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF & " (Cylinder body ultimate geotechnical strength)")
            End If

            HRES.FXcylinderGEO(MyN) = 0.0
            '================================END CYLINDER MODE ==================================================================
            If CreateLog = 1 Then
                MyXL.Add_TwoParameterFractionExtended("R", "GEO.CYL.DES", "R", "GEO.CYL.ULT", "", "FS", "SHAFT.GEO", "", Math.Round(HRES.FXcylinderGEO(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF, Math.Round(HRES.FXcylinderGEO_ULT(MyN), P3.GeneralInfo.RoundF), 1.0, 1.0, Math.Round(FS_Shaft, 3))
            End If
            HRES.FXcylinderGEO_Tension(MyN) = HRES.FXcylinderGEO(MyN)

            ' Design shaft resistance is the ultimate value divided by the shaft factor of safety,
            ' e.g. 300 / 2.0 = 150. FS_Shaft must be nonzero; with Doubles a zero divisor gives
            ' Infinity rather than an exception.
            HRES.FXshaftGEO(MyN) = HRES.FXshaftGEO_ULT(MyN) / FS_Shaft

            MyXL.Add_TwoParameterFractionExtended("R", "GEO.SHAFT.DES", "R", "GEO.SHAFT.ULT", "", "FS", "SHAFT.GEO", "", Math.Round(HRES.FXshaftGEO(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF, Math.Round(HRES.FXshaftGEO_ULT(MyN), P3.GeneralInfo.RoundF), 1.0, 1.0, Math.Round(FS_Shaft, 3))

            'Resistance factor also applied to pile capacity in cylinder mode
            HRES.FXshaftCylinderGEO(MyN) = HRES.FXshaftCylinderGEO_ULT(MyN) / FS_Shaft

            If CreateLog = 1 Then
                MyXL.Add_TwoParameterFractionExtended("R", "GEO.SHAFT_CYL.DES", "R", "GEO.SHAFT_CYL.ULT", "", "FS", "SHAFT.GEO", "", Math.Round(HRES.FXshaftCylinderGEO(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF, Math.Round(HRES.FXshaftCylinderGEO_ULT(MyN), P3.GeneralInfo.RoundF), 1.0, 1.0, Math.Round(FS_Shaft, 3))
            End If

            ' Tension design shaft starts equal to compression design shaft; only the AASHTO
            ' branch below gives it its own factor.
            HRES.FXshaftTensionGEO(MyN) = HRES.FXshaftGEO(MyN)
            HRES.FXshaftCylinderGEOtension(MyN) = HRES.FXshaftCylinderGEO(MyN)

            'Plug will increase resistance
            If HP.GeneralType = 0 AndAlso HP.PileInstallMethod = 2 Then
                Select Case HP.PileTipPlugCondition
                End Select
            End If

            ' With the cylinder body and cylinder shaft terms zeroed above, these sums equal the
            ' tip plate capacity (compression) or zero (tension). Further down they are replaced
            ' by the individual-mode values.
            HRES.FXcylinderMethod(MyN) = HRES.FXcylinderGEO(MyN) + HRES.FXshaftCylinderGEO(MyN) + HRES.MyTipPlate.CAPGEO(MyN)
            HRES.FXcylinderMethod_ULT(MyN) = HRES.FXcylinderGEO_ULT(MyN) + HRES.FXshaftCylinderGEO_ULT(MyN) + HRES.MyTipPlate.CAPGEOULT(MyN)
            HRES.FXcylinderMethod_Tension(MyN) = HRES.FXcylinderGEO(MyN) + HRES.FXshaftCylinderGEOtension(MyN)

            HRES.FXcylinderMethod_Tension_ULT(MyN) = HRES.FXcylinderGEO_ULT(MyN) + HRES.FXshaftCylinderGEO_ULT(MyN)
            '***************************** COMPRESSION AXIAL CAPACITY - INDIVIDUAL PLATE FAILURE MODE ***********************

            'print capacity of individual method
            MyXL.Add_SimpleText("Calculate tip bearing capacities:")

            ' Design compression capacity in individual plate mode adds the design shaft
            ' resistance and the tip plate's design capacity.
            HRES.FXindividualPlate(MyN) = Pindividual + HRES.FXshaftGEO(MyN) + HRES.MyTipPlate.CAPGEO(MyN)
            MyXL.Add_SimpleText("Geotechnical Design capacity for compression:")
            MyXL.Add_TwoParameterAdd("R", "SHAFT.DES", "R", "GEO.SHAFT.DES", "Q", "GEO.TIP.DES", Math.Round(HRES.FXindividualPlate(MyN), P3.GeneralInfo.RoundF), _
                                     MOD_3D_Project.GeneralInfo().UnitF, Math.Round(HRES.FXshaftGEO(MyN), P3.GeneralInfo.RoundF), Math.Round(HRES.MyTipPlate.CAPGEO(MyN), P3.GeneralInfo.RoundF))

            'print capacity of individual method
            MyXL.Add_SimpleText("Calculate ultimate geotechnical capacity in compression:")

            ' Ultimate compression capacity combines the unfactored shaft and the tip plate's
            ' ultimate capacity in the same way.
            HRES.FXindividualPlate_ULT(MyN) = PultIndividual + HRES.FXshaftGEO_ULT(MyN) + HRES.MyTipPlate.CAPGEOULT(MyN)
            MyXL.Add_SimpleText("Ultimate capacity for individual failure mode in compression:")
            MyXL.Add_TwoParameterAdd("R", "SHAFT.ULT", "R", "GEO.SHAFT.ULT", "Q", "GEO.TIP.ULT", Math.Round(HRES.FXindividualPlate_ULT(MyN), P3.GeneralInfo.RoundF), _
                                     MOD_3D_Project.GeneralInfo().UnitF, Math.Round(HRES.FXshaftGEO_ULT(MyN), P3.GeneralInfo.RoundF), Math.Round(HRES.MyTipPlate.CAPGEOULT(MyN), P3.GeneralInfo.RoundF))

            MyXL.Add_SimpleText("Calculate capacities for individual plate mode in tension:")

            '***************************** TENSION AXIAL CAPACITY - INDIVIDUAL PLATE FAILURE MODE ***********************
            'Shaft capacity should be same as compression because
            'circular shaft has same bearing area in tension or compression
            MyXL.Add_SimpleText("Calculate design capacity:")

            ' Tension capacity carries no tip plate term; only shaft resistance resists pull-out
            ' here.
            HRES.FXindividualPlateTension(MyN) = PindividualTension + HRES.FXshaftTensionGEO(MyN)
            MyXL.Add_SimpleEqual("R", "SHAFT.DES.TENSION", Math.Round(HRES.FXindividualPlateTension(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)

            MyXL.Add_SimpleText("Calculate ultimate capacity:")
            HRES.FXindividualPlateTension_ULT(MyN) = PindividualTension_ULT + HRES.FXshaftGEO_ULT(MyN)
            MyXL.Add_SimpleEqual("R", "SHAFT.ULT.TENSION", Math.Round(HRES.FXindividualPlateTension_ULT(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
            MyXL.Add_SimpleText("Note: Cylinder failure mode not calculated for regular pile types (applies to helical piles)")

            ' Each cylinder entry is set to the matching individual-mode value plus 0.001. This
            ' keeps cylinder mode just above individual mode, so the Math.Min calls below always
            ' select the individual values; e.g. 150.0 vs 150.001 gives 150.0.
            HRES.FXcylinderMethod(MyN) = HRES.FXindividualPlate(MyN) + 0.001

            HRES.FXcylinderMethod_ULT(MyN) = HRES.FXindividualPlate_ULT(MyN) + 0.001

            HRES.FXcylinderMethod_Tension(MyN) = HRES.FXindividualPlateTension(MyN) + 0.001

            HRES.FXcylinderMethod_Tension_ULT(MyN) = HRES.FXindividualPlateTension_ULT(MyN) + 0.001

            'Print shaft capacities in both modes
            HRES.FXshaftCylinderGEO(MyN) = HRES.FXshaftCylinderGEO(MyN)
            HRES.FXshaftCylinderGEO_ULT(MyN) = HRES.FXshaftCylinderGEO_ULT(MyN)
            '================================ 2. CALCULATE RESISTANCE VALUES, AASHTO RESISTANCE FACTORS ==================================================================================

            Dim Rphi_IND_Compression_ADJUST As Double = 1.0
            ' Both resistance factors default to 1.0 and are read only inside the AASHTO branch.
            Dim Rphi_IND_Tension_ADJUST As Double = 1.0

            ' When the user code carries AASHTO definitions, design values are rebuilt as ultimate
            ' times a resistance factor instead of ultimate divided by FS_Shaft. Ultimate
            ' capacities are left unchanged.
            If tempUserCode.HasAASHTOdefs = True Then
                Dim AASHTOpileType As Int32 = HP.ReturnAASHTOpileType
                Dim FrictionMethod As Int32 = HA.Shaft_Friction_Method
                ' Returns the compression and tension resistance factors for this pile type and
                ' friction method through its first two arguments.
                Me.ReturnEquivalentPhi_AASHTOtype(Rphi_IND_Compression_ADJUST, Rphi_IND_Tension_ADJUST, STRP, tempUserCode.PileR_AASHTO(AASHTOpileType), AASHTOpileType, FrictionMethod)
                Me.ReturnEquivalentPhi_AASHTOtype(VerticalEquivelent_DF_Phi_TIP, Radial_VDK_Phi_TIP, STRP, tempUserCode.PileR_AASHTO(AASHTOpileType), AASHTOpileType, FrictionMethod, Design_DEPTH)
                Me.ReturnEquivalentPhi_AASHTOtype(VerticalEquivelent_DF_Phi_SIDE, Radial_VDK_Phi_SIDE, STRP, tempUserCode.PileR_AASHTO(AASHTOpileType), AASHTOpileType, FrictionMethod, Design_DEPTH)

                ' Example: an ultimate shaft of 200 with a compression factor of 0.45 gives a
                ' design shaft of 90. Tension uses the same ultimate value with its own factor.
                HRES.FXshaftGEO(MyN) = HRES.FXshaftGEO_ULT(MyN) * Rphi_IND_Compression_ADJUST
                HRES.FXshaftTensionGEO(MyN) = HRES.FXshaftGEO_ULT(MyN) * Rphi_IND_Tension_ADJUST
                HRES.FXindividualPlate(MyN) = Pindividual + HRES.FXshaftGEO(MyN) + HRES.MyTipPlate.CAPGEO(MyN)
                HRES.FXindividualPlateTension(MyN) = Pindividual + HRES.FXshaftTensionGEO(MyN)

                ' The 0.001 offsets are reapplied because the individual values just changed. The
                ' compression ULT entry is not reset here, since ultimate values are unaffected by
                ' the factors.
                HRES.FXcylinderMethod_Tension(MyN) = HRES.FXindividualPlateTension(MyN) + 0.001
                HRES.FXcylinderMethod_Tension_ULT(MyN) = HRES.FXindividualPlateTension_ULT(MyN) + 0.001
                HRES.FXcylinderMethod(MyN) = HRES.FXindividualPlate(MyN) + 0.001
            End If

            '================================ 2. CALCULATE RESISTANCE VALUES ADD AASHTO RESISTANCE FACTORS ==================================================================================

            'INDIVIDUAL PLATE FAILURE MODE 
            HRES.PallGEO(MyN) = Math.Min(HRES.FXindividualPlate(MyN), HRES.FXcylinderMethod(MyN))
            ' Governing design and ultimate capacities take the smaller of the two modes. Because
            ' of the offsets above, the individual-plate values are the ones selected.
            HRES.PallGEOtension(MyN) = Math.Min(HRES.FXindividualPlateTension(MyN), HRES.FXcylinderMethod_Tension(MyN))
            HRES.PultGEO(MyN) = Math.Min(HRES.FXindividualPlate_ULT(MyN), HRES.FXcylinderMethod_ULT(MyN))
            HRES.PultGEOtension(MyN) = Math.Min(HRES.FXindividualPlateTension_ULT(MyN), HRES.FXcylinderMethod_Tension_ULT(MyN))

            If CreateLog = 1 Then
                MyXL.Add_SimpleText("The critical design geotechnical capacity in compression is:")
                MyXL.Add_SimpleEqual("R", "GEO.DES.COMP", Math.Round(HRES.PallGEO(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
                MyXL.Add_SimpleText("The critical ultimate geotechnical capacity in compression is: ")
                MyXL.Add_SimpleEqual("R", "GEO.ULT.COMP", Math.Round(HRES.PultGEO(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)

                MyXL.Add_SimpleText("The critical design geotechnical capacity in tension is determined from:")
                MyXL.Add_SimpleEqual("R", "GEO.DES.TENSION", Math.Round(HRES.PallGEOtension(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
                MyXL.Add_SimpleText("The critical ultimate geotechnical capacity in tension is:")
                MyXL.Add_SimpleEqual("R", "GEO.ULT.TENSION", Math.Round(HRES.PultGEOtension(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)

            Else
                ' Logs the four governing capacities. Tension values are shown before any pile
                ' weight is added.
                MyXL.Add_SimpleText("The critical design geotechnical capacity in compression is:")
                MyXL.Add_SimpleEqual("R", "GEO.DES.COMP", Math.Round(HRES.PallGEO(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
                MyXL.Add_SimpleText("The ultimate design geotechnical capacity in compression is:")
                MyXL.Add_SimpleEqual("R", "GEO.ULT.COMP", Math.Round(HRES.PultGEO(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)

                MyXL.Add_SimpleText("The critical design geotechnical capacity in tension is:")
                MyXL.Add_SimpleEqual("R", "GEO.DES.TENSION", Math.Round(HRES.PallGEOtension(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
                MyXL.Add_SimpleText("The ultimate design geotechnical capacity in tension is:")
                MyXL.Add_SimpleEqual("R", "GEO.ULT.TENSION", Math.Round(HRES.PultGEOtension(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
            End If

            ' FS_GEO is the ratio of ultimate to design compression capacity, e.g. 300 / 150 =
            ' 2.0. A zero or negative design capacity falls back to FS_Bearing, which avoids a
            ' division by zero. It is computed before any pile weight is added, so weight never
            ' changes it.
            If HRES.PallGEO(MyN) > 0.0 Then
                HRES.FS_GEO(MyN) = HRES.PultGEO(MyN) / HRES.PallGEO(MyN)
            Else
                HRES.FS_GEO(MyN) = FS_Bearing
            End If

            ' Pile weight is always computed and stored on HP, but it enters the capacities only
            ' when IncludePileWeight is above zero.
            HP.PileWeight = Me.PileWeight_NH(MyN, 0, DS.ProjectInfo, HP, HRES, P3)
            If HA.IncludePileWeight > 0 Then
                MyXL.Add_SimpleText("Resistance will also include pile self weight for tension according to user settings")
                ' Fweight defaults to FS_Shaft. When a soil code is used, it becomes the favorable
                ' load factor instead. With AASHTO definitions it becomes 1 / ValMin, so dividing
                ' the weight by Fweight multiplies it by the minimum dead load factor: e.g. ValMin
                ' 0.9 and a weight of 10 add 9.
                Dim Fweight As Double = FS_Shaft
                If DS.Stages(MyN).SoilCode_Use = True Or DS.Stages(MyN).UseMultipleCodes = True Then
                    Dim Fweight_Ordinary As Double = tempUserCode.S(0).F_LP

                    Fweight = tempUserCode.S(0).F_LPfavor

                    If tempUserCode.HasAASHTOdefs Then
                        Fweight_Ordinary = tempUserCode.S(0).FS_DeadLoad.ValMax
                        Fweight = 1.0 / tempUserCode.S(0).FS_DeadLoad.ValMin
                    End If

                End If

                MyXL.Add_SimpleEqual("PILE", "WEIGHT", Math.Round(HP.PileWeight, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF)
                ' Ultimate tension receives the full self weight, while design tension receives
                ' the weight reduced by Fweight.
                HRES.PultGEOtension(MyN) += HP.PileWeight
                MyXL.Add_TwoParameterAdd("R", "GEO.ULT.TENSION.W", "R", "GEO.ULT.TENSION", "PILE", "WEIGHT", Math.Round(HRES.PultGEOtension(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
                HRES.PallGEOtension(MyN) += HP.PileWeight / Fweight
                MyXL.Add_TwoParameterAdd("R", "GEO.ALL.TENSION.W", "R", "GEO.DES.TENSION", Math.Round(1.0 / Fweight, 3) & " x PILE", "WEIGHT", Math.Round(HRES.PallGEOtension(MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
            End If

        End Sub

    End Class

End Module
