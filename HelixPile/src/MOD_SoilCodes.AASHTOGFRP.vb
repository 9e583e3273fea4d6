' Fills a General_SoilCode object with a default set of five design cases for one code standard.
' It resets the case list, tags the object with its code mode and name, and sizes and fills the
' pile-resistance table through a service-mode PileResistanceFactors helper. It then writes the
' factors of cases 0 to 4 in turn, each block setting nearly the same list of properties on .S(k),
' so cases differ only through the values shown. Case 0 is the only service, slope-linked case;
' cases 1 to 4 are strength and extreme cases kept out of slope analysis.
Partial Module MOD_SoilCodes
    'get a PDF manual here: https://www.fhwa.dot.gov/engineering/geotech/pubs/hif17002.pdf


    Public Sub Set_Default_AASHTO_GFRP_17_2(ByRef S1 As General_SoilCode)
        ' Local helper built in service-limit-state mode; it is used once, to load default
        ' resistance factors into the code object's PileR, and is not kept after the call returns.
        Dim rf As New PileResistanceFactors(FactorsMode.ServiceLimitStateAnalysis)
        ' Index of the case being written; each block sets it before touching .S(k), so a block
        ' can be moved without changing any other block as long as it keeps its own assignment.
        Dim k As Integer
        ' Everything inside the With acts on the caller's object, and because S1 is ByRef the
        ' caller sees the configured code object after return.
        With S1

            ' The case list is reset before any case field is written. The blocks below fill
            ' indices 0 through 4, five cases in all, so adding or removing a block must be
            ' matched here.
            .ResetCases(4)

            ' The mode flag and the mode value are set together, so the flag never stands here
            ' without its value.
            .HasGeneralCodeMode = True
            .GeneralCodeMode = AASHTO_GFRP_2017_20
            .Name = "AASHTO GFRP-2 (2017)"
            ' The resistance table is sized before the default fill on the next line, so that fill
            ' works on a freshly dimensioned PileR.
            .RedimPileResistanceCases(2, 2)
            Call rf.SetDefaultServiceUSA(.PileR)


            .HasAASHTOdefs = True


            'Limit States
            k = 0

            ' Case 0, creep, is the only case with IsService True, UseInSlope True and
            ' HasFSslopeRequirements True, so it is the one that carries slope safety-factor
            ' minimums.
            .S(k).Name = "Creep state"
            .S(k).Description = "Long-term creep state with 20% of live load. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"
            .S(k).F_C = 1.0
            .S(k).F_Fr = 1.0
            .S(k).F_Su = 1.0
            .S(k).F_EQ = 0
            .S(k).F_LP = 1.0
            ' Live load enters at 0.2, the 20% long-term share named in the description, while
            ' permanent load stays at 1.0 and earthquake at 0.
            .S(k).F_LV = 0.2
            .S(k).F_ANCH_P = 1
            .S(k).F_ANCH_T = 1
            .S(k).F_Wall = 1
            .S(k).F_gDSTAB = 1
            .S(k).F_gSTAB = 1
            .S(k).F_RES = 1
            .S(k).F_WaterDR = 1
            .S(k).F_WaterRES = 1
            .S(k).F_HYDgDST = 1
            .S(k).F_HYDgSTAB = 1
            .S(k).F_DriveEarth = 1
            .S(k).UseGlobalMultiplierInParatie = False
            .S(k).F_LPfavor = 1.0
            .S(k).F_LVfavor = 1.0
            .S(k).UseWallFS = False
            .S(k).AllowFSgeoUSER = True
            .S(k).IsService = True
            .S(k).F_Qskin = 1.0
            ' The nail skin-friction factors are higher in this service case (2 and 1.8) than in
            ' cases 1 to 4 (1.54 and 1.39).
            .S(k).F_QskinNails = 2
            .S(k).F_QskinNailsTests = 1.8
            .S(k).F_CnailM = 1.0
            .S(k).F_FrNailM = 1.0
            .S(k).F_SuNailM = 1.0
            .S(k).F_PL = 1.0
            .S(k).F_EksB = 1.0
            .S(k).RcombPiles = PileCapacityCombination.SmallerOfAll
            .S(k).RcombHelical = 2
            .S(k).F_Slope = 1.0
            .S(k).F_Bearing = 1.0
            .S(k).F_Sliding = 1.0
            .S(k).F_BearingMSE = 1.0
            .S(k).UseOnlyInSlope = False
            ' UseOnlyInSlope False with UseInSlope True lets this case run both in slope analysis
            ' and elsewhere. Cases 1 to 4 set UseInSlope False, matching their descriptions.
            .S(k).UseInSlope = True
            ' The structural nail check is enabled only in this case, with FS 2.0. The strength
            ' and extreme cases switch it off and leave the factor at 1.0.
            .S(k).UseFS_STR_Nails = True
            .S(k).FS_STR_NAILS = 2.0
            ' The custom driving-earth safety factors are not selected here, so both stay at 1.0.
            ' Cases 1 to 4 switch them on at 1.5 active and 1.35 at rest.
            .S(k).UseCustomFS_DriveActive = False
            .S(k).FS_DriveActive = 1.0
            .S(k).UseCustomFS_DriveAtRest = False
            .S(k).FS_DriveAtRest = 1.0
            .S(k).LinkCaseToSpecificSlopeCase = False
            .S(k).SlopeLinkCase = SlopeStabilityParameters.SoilAndSlopeCodeCase.General

            .S(k).HasFSslopeRequirements = True
            .S(k).FS_SlopeMinRequired_0General = 1.0
            .S(k).FS_SlopeMinRequired_1Excavate = 1.2 'check h table, fig c.1
            .S(k).FS_SlopeMinRequired_2Temporary = Math.Round(1.0 / 0.75, 3) 'I/0.75 'check h table, fig c.1
            .S(k).FS_SlopeMinRequired_3Permanent = Math.Round(1.0 / 0.65, 3) 'I/0.65 'check h table, fig c.1
            ' The extreme water and earthquake minimums both sit at 1.1, below the 1.2 excavation
            ' minimum and above the 1.0 general one.
            .S(k).FS_SlopeMinRequired_5ExtremeWater = 1.1
            .S(k).FS_SlopeMinRequired_4ExtremeEQK = 1.1
            .S(k).DivideRatEnd = False
            .S(k).FS_STR_SoilNailFacing = 1.35
            .S(k).UseFS_STR_SoinNailFacing = True
            .S(k).FS_STR_SoilNailFacingPermanent = 1.5
            ' This runs after the case's factors are written, so any field it also sets keeps its
            ' value rather than the one written above. The same call with True closes every case
            ' block.
            Call Set_MSE_DefaultParameters(.S(k), True)

            ' Gravity-wall factors are switched off in the service case and left at 1.0. Cases 1
            ' to 4 switch them on with 1.25, 0.9, 1.35 and 1.0.
            .S(k).UseCustomGravityWallFactors = False
            .S(k).F_gWall_Bearing = 1.0
            .S(k).F_gWall_Sliding = 1.0
            .S(k).F_gBackFill_Bearing = 1.0
            .S(k).F_gBackFill_Sliding = 1.0

            k = 1

            ' Among the values shown, cases 1 and 2 differ only in their permanent load factors:
            ' here F_LP is 1.0 with 0.9 favourable, while in case 2 F_LP is 1.35 with 1.0
            ' favourable.
            .S(k).Name = "Strength Ia"
            .S(k).Description = "Basic load combination relating to normal use without wind (with min factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
            .S(k).F_C = 1.0
            .S(k).F_Fr = 1.0
            .S(k).F_Su = 1.0
            .S(k).F_EQ = 0
            .S(k).F_LP = 1.0
            .S(k).F_LV = 1.75
            ' The prestressed anchor factor rises to 1.11 in every strength and extreme case,
            ' against 1 in the service case.
            .S(k).F_ANCH_P = 1.11
            .S(k).F_ANCH_T = 1
            .S(k).F_Wall = 1
            .S(k).F_gDSTAB = 1
            .S(k).F_gSTAB = 1
            .S(k).F_RES = 1
            .S(k).F_WaterDR = 1
            .S(k).F_WaterRES = 1
            .S(k).F_HYDgDST = 1
            .S(k).F_HYDgSTAB = 1
            ' The driving-earth factor of 1.35 is shared by cases 1 to 4; the service case keeps
            ' it at 1.
            .S(k).F_DriveEarth = 1.35
            .S(k).UseGlobalMultiplierInParatie = False
            .S(k).F_LPfavor = 0.9
            ' Favourable live load gets a factor of 0 in cases 1 to 4, so any live load that helps
            ' stability is multiplied by zero in these combinations.
            .S(k).F_LVfavor = 0.0
            .S(k).UseWallFS = False
            .S(k).AllowFSgeoUSER = True
            .S(k).IsService = False
            .S(k).F_Qskin = 1.0
            .S(k).F_QskinNails = 1.54
            .S(k).F_QskinNailsTests = 1.39
            .S(k).F_CnailM = 1.0
            .S(k).F_FrNailM = 1.0
            .S(k).F_SuNailM = 1.0
            .S(k).F_PL = 1.0
            .S(k).F_EksB = 1.0
            .S(k).RcombPiles = PileCapacityCombination.SmallerOfAll
            .S(k).RcombHelical = 2
            .S(k).F_Slope = 1.0
            .S(k).F_Bearing = 1.818 'check g table, fig c.13
            .S(k).F_Sliding = 1.0
            ' This is stored as the unrounded reciprocal, about 1.538, unlike the rounded slope
            ' minimums of case 0.
            .S(k).F_BearingMSE = 1.0 / 0.65

            .S(k).UseOnlyInSlope = False
            .S(k).UseInSlope = False
            .S(k).UseFS_STR_Nails = False
            .S(k).FS_STR_NAILS = 1.0
            ' Custom driving-earth factors are switched on from this case onward, replacing the
            ' 1.0 values used by case 0.
            .S(k).UseCustomFS_DriveActive = True
            .S(k).FS_DriveActive = 1.5
            .S(k).UseCustomFS_DriveAtRest = True
            .S(k).FS_DriveAtRest = 1.35
            .S(k).LinkCaseToSpecificSlopeCase = False
            .S(k).SlopeLinkCase = SlopeStabilityParameters.SoilAndSlopeCodeCase.General

            ' With slope requirements off, each per-category minimum is set to -1 while the
            ' general minimum stays 1.0. The same pattern repeats in cases 2 to 4.
            .S(k).HasFSslopeRequirements = False
            .S(k).FS_SlopeMinRequired_0General = 1.0
            .S(k).FS_SlopeMinRequired_1Excavate = -1
            .S(k).FS_SlopeMinRequired_2Temporary = -1
            .S(k).FS_SlopeMinRequired_3Permanent = -1
            .S(k).FS_SlopeMinRequired_5ExtremeWater = -1
            .S(k).FS_SlopeMinRequired_4ExtremeEQK = -1
            .S(k).DivideRatEnd = False
            .S(k).FS_STR_SoilNailFacing = 1.35
            .S(k).UseFS_STR_SoinNailFacing = True
            .S(k).FS_STR_SoilNailFacingPermanent = 1.5
            Call Set_MSE_DefaultParameters(.S(k), True)


            ' Custom gravity-wall factors are active in cases 1 to 4 with identical values, so a
            ' change meant for all strength and extreme cases must be repeated in each block.
            .S(k).UseCustomGravityWallFactors = True
            .S(k).F_gWall_Bearing = 1.25
            .S(k).F_gWall_Sliding = 0.9
            .S(k).F_gBackFill_Bearing = 1.35
            .S(k).F_gBackFill_Sliding = 1.0

            k = 2

            .S(k).Name = "Strength Ib"
            .S(k).Description = "Basic load combination relating to normal use without wind (with max factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
            .S(k).F_C = 1.0
            .S(k).F_Fr = 1.0
            .S(k).F_Su = 1.0
            .S(k).F_EQ = 0
            ' The permanent load factor here is 1.35, against 1.0 in case 1, and the favourable
            ' share is held at 1.0.
            .S(k).F_LP = 1.35
            .S(k).F_LV = 1.75
            .S(k).F_ANCH_P = 1.11
            .S(k).F_ANCH_T = 1
            .S(k).F_Wall = 1
            .S(k).F_gDSTAB = 1
            .S(k).F_gSTAB = 1
            .S(k).F_RES = 1
            .S(k).F_WaterDR = 1
            .S(k).F_WaterRES = 1
            .S(k).F_HYDgDST = 1
            .S(k).F_HYDgSTAB = 1
            .S(k).F_DriveEarth = 1.35
            .S(k).UseGlobalMultiplierInParatie = False
            .S(k).F_LPfavor = 1.0
            .S(k).F_LVfavor = 0.0
            .S(k).UseWallFS = False
            .S(k).AllowFSgeoUSER = True
            .S(k).IsService = False
            .S(k).F_Qskin = 1.0
            .S(k).F_QskinNails = 1.54
            .S(k).F_QskinNailsTests = 1.39
            .S(k).F_CnailM = 1.0
            .S(k).F_FrNailM = 1.0
            .S(k).F_SuNailM = 1.0
            .S(k).F_PL = 1.0
            .S(k).F_EksB = 1.0
            .S(k).RcombPiles = PileCapacityCombination.SmallerOfAll
            .S(k).RcombHelical = 2
            .S(k).F_Slope = 1.0
            .S(k).F_Bearing = 1.818  'check h table, fig c.1
            .S(k).F_Sliding = 1.0
            .S(k).F_BearingMSE = 1.0 / 0.65
            .S(k).UseOnlyInSlope = False
            .S(k).UseInSlope = False

            .S(k).F_BearingMSE = 1.0 / 0.65

            .S(k).UseFS_STR_Nails = False
            .S(k).FS_STR_NAILS = 1.0
            .S(k).UseCustomFS_DriveActive = True
            .S(k).FS_DriveActive = 1.5
            .S(k).UseCustomFS_DriveAtRest = True
            .S(k).FS_DriveAtRest = 1.35
            .S(k).LinkCaseToSpecificSlopeCase = False
            .S(k).SlopeLinkCase = SlopeStabilityParameters.SoilAndSlopeCodeCase.General

            .S(k).HasFSslopeRequirements = False
            .S(k).FS_SlopeMinRequired_0General = 1.0
            .S(k).FS_SlopeMinRequired_1Excavate = -1
            .S(k).FS_SlopeMinRequired_2Temporary = -1
            .S(k).FS_SlopeMinRequired_3Permanent = -1
            .S(k).FS_SlopeMinRequired_5ExtremeWater = -1
            .S(k).FS_SlopeMinRequired_4ExtremeEQK = -1
            .S(k).DivideRatEnd = False
            .S(k).FS_STR_SoilNailFacing = 1.35
            .S(k).UseFS_STR_SoinNailFacing = True
            .S(k).FS_STR_SoilNailFacingPermanent = 1.5
            Call Set_MSE_DefaultParameters(.S(k), True)


            .S(k).UseCustomGravityWallFactors = True
            .S(k).F_gWall_Bearing = 1.25
            .S(k).F_gWall_Sliding = 0.9
            .S(k).F_gBackFill_Bearing = 1.35
            .S(k).F_gBackFill_Sliding = 1.0

            k = 3

            ' Case 3 keeps the factors of case 2 except live load, which drops from 1.75 to 1.35.
            .S(k).Name = "Strength II"
            .S(k).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"
            .S(k).F_C = 1.0
            .S(k).F_Fr = 1.0
            .S(k).F_Su = 1.0
            .S(k).F_EQ = 0
            .S(k).F_LP = 1.35
            .S(k).F_LV = 1.35
            .S(k).F_ANCH_P = 1.11
            .S(k).F_ANCH_T = 1
            .S(k).F_Wall = 1
            .S(k).F_gDSTAB = 1
            .S(k).F_gSTAB = 1
            .S(k).F_RES = 1
            .S(k).F_WaterDR = 1
            .S(k).F_WaterRES = 1
            .S(k).F_HYDgDST = 1
            .S(k).F_HYDgSTAB = 1
            .S(k).F_DriveEarth = 1.35
            .S(k).UseGlobalMultiplierInParatie = False
            .S(k).F_LPfavor = 1
            .S(k).F_LVfavor = 0
            .S(k).UseWallFS = False
            .S(k).AllowFSgeoUSER = True
            .S(k).IsService = False
            .S(k).F_Qskin = 1
            .S(k).F_QskinNails = 1.54
            .S(k).F_QskinNailsTests = 1.39
            .S(k).F_CnailM = 1
            .S(k).F_FrNailM = 1
            .S(k).F_SuNailM = 1
            .S(k).F_PL = 1
            .S(k).F_EksB = 1
            .S(k).FS_STR_SoilNailFacing = 1.35
            .S(k).RcombPiles = PileCapacityCombination.SmallerOfAll
            .S(k).RcombHelical = 2
            .S(k).F_Slope = 1
            .S(k).F_Bearing = 1.818 'check h table, fig c.1
            .S(k).F_Sliding = 1.0
            .S(k).F_BearingMSE = 1.0 / 0.65
            .S(k).UseOnlyInSlope = False
            .S(k).UseInSlope = False
            .S(k).UseFS_STR_Nails = False
            .S(k).FS_STR_NAILS = 1.0
            .S(k).UseCustomFS_DriveActive = True
            .S(k).FS_DriveActive = 1.5
            .S(k).UseCustomFS_DriveAtRest = True
            .S(k).FS_DriveAtRest = 1.35
            .S(k).LinkCaseToSpecificSlopeCase = False
            .S(k).SlopeLinkCase = SlopeStabilityParameters.SoilAndSlopeCodeCase.General

            .S(k).HasFSslopeRequirements = False
            .S(k).FS_SlopeMinRequired_0General = 1.0
            .S(k).FS_SlopeMinRequired_1Excavate = -1
            .S(k).FS_SlopeMinRequired_2Temporary = -1
            .S(k).FS_SlopeMinRequired_3Permanent = -1
            .S(k).FS_SlopeMinRequired_5ExtremeWater = -1
            .S(k).FS_SlopeMinRequired_4ExtremeEQK = -1
            .S(k).DivideRatEnd = False
            .S(k).FS_STR_SoilNailFacing = 1.35
            .S(k).UseFS_STR_SoinNailFacing = True
            .S(k).FS_STR_SoilNailFacingPermanent = 1.5
            Call Set_MSE_DefaultParameters(.S(k), True)


            .S(k).UseCustomGravityWallFactors = True
            .S(k).F_gWall_Bearing = 1.25
            .S(k).F_gWall_Sliding = 0.9
            .S(k).F_gBackFill_Bearing = 1.35
            .S(k).F_gBackFill_Sliding = 1.0

            k = 4

            ' Case 4 is the only case with F_EQ 1. Its live load falls to 0.5, and its MSE bearing
            ' factor uses 1.2 instead of 1.0 over 0.65.
            .S(k).Name = "Extreme I"
            .S(k).Description = "EQK: Load combination including earthquake, load factor gammaEQ might have to be determined for each project."
            .S(k).F_C = 1
            .S(k).F_Fr = 1
            .S(k).F_Su = 1
            .S(k).F_EQ = 1
            .S(k).F_LP = 1.35
            .S(k).F_LV = 0.5
            .S(k).F_ANCH_P = 1.11
            .S(k).F_ANCH_T = 1
            .S(k).F_Wall = 1
            .S(k).F_gDSTAB = 1
            .S(k).F_gSTAB = 1
            .S(k).F_RES = 1
            .S(k).F_WaterDR = 1
            .S(k).F_WaterRES = 1
            .S(k).F_HYDgDST = 1
            .S(k).F_HYDgSTAB = 1
            .S(k).F_DriveEarth = 1.35
            .S(k).UseGlobalMultiplierInParatie = False
            .S(k).F_LPfavor = 1.0
            .S(k).F_LVfavor = 0
            .S(k).UseWallFS = False
            .S(k).AllowFSgeoUSER = True
            .S(k).IsService = False
            .S(k).F_Qskin = 1
            .S(k).F_QskinNails = 1.54
            .S(k).F_QskinNailsTests = 1.39
            .S(k).F_CnailM = 1
            .S(k).F_FrNailM = 1
            .S(k).F_SuNailM = 1
            .S(k).F_PL = 1
            .S(k).F_EksB = 1
            .S(k).RcombPiles = PileCapacityCombination.SmallerOfAll
            .S(k).RcombHelical = 2
            .S(k).F_Slope = 1
            .S(k).F_Bearing = 1.818 'check h table, fig c.1
            .S(k).F_Sliding = 1.0
            ' 1.2/0.65 = 1.84615..., stored unrounded, against about 1.538 in cases 1 to 3.
            .S(k).F_BearingMSE = 1.2 / 0.65
            .S(k).UseOnlyInSlope = False
            .S(k).UseInSlope = False

            .S(k).UseFS_STR_Nails = False
            .S(k).FS_STR_NAILS = 1.0
            .S(k).UseCustomFS_DriveActive = True
            .S(k).FS_DriveActive = 1.5
            .S(k).UseCustomFS_DriveAtRest = True
            .S(k).FS_DriveAtRest = 1.35
            .S(k).LinkCaseToSpecificSlopeCase = False
            .S(k).SlopeLinkCase = SlopeStabilityParameters.SoilAndSlopeCodeCase.General

            ' Like the other strength cases, this extreme case carries no slope minimums, even
            ' though case 0 defines a separate earthquake minimum of 1.1.
            .S(k).HasFSslopeRequirements = False
            .S(k).FS_SlopeMinRequired_0General = 1.0
            .S(k).FS_SlopeMinRequired_1Excavate = -1
            .S(k).FS_SlopeMinRequired_2Temporary = -1
            .S(k).FS_SlopeMinRequired_3Permanent = -1
            .S(k).FS_SlopeMinRequired_5ExtremeWater = -1
            .S(k).FS_SlopeMinRequired_4ExtremeEQK = -1
            .S(k).DivideRatEnd = False
            .S(k).FS_STR_SoilNailFacing = 1.35
            .S(k).UseFS_STR_SoinNailFacing = True
            .S(k).FS_STR_SoilNailFacingPermanent = 1.5
            Call Set_MSE_DefaultParameters(.S(k), True)


            ' These gravity-wall values match cases 1 to 3 exactly; only the earthquake, live-load
            ' and MSE bearing factors set this case apart.
            .S(k).UseCustomGravityWallFactors = True
            .S(k).F_gWall_Bearing = 1.25
            .S(k).F_gWall_Sliding = 0.9
            .S(k).F_gBackFill_Bearing = 1.35
            .S(k).F_gBackFill_Sliding = 1.0

        End With
    End Sub
End Module
