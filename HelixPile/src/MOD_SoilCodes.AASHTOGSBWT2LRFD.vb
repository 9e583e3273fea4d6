Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Fills S1 with three cases: index 0 is the service combination and indices 1 and 2 are
    ''' factored combinations. Index 2 is the one that applies earthquake load.
    ''' </summary>
    Public Sub Set_Default_AASHTO_GSBWT2_LRFD(ByRef S1 As General_SoilCode)

        ' This local is used only to run SetDefaultServiceUSA on S1.PileR. The object itself is
        ' never stored in S1.
        Dim PileR As New PileResistanceFactors(0)

        ' Indices 0 to 2 are written below, so this call must leave room for three cases.
        S1.ResetCases(2)
        ' The flag and the mode enum are set together, so the mode value is paired with a True
        ' flag.
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = SoilCodeModeEnum.GSBTW2_14

        S1.Name = "AASHTO-17, GSBTW-2"

        ' The resize comes before the defaults so that SetDefaultServiceUSA writes into the
        ' resized S1.PileR.
        S1.RedimPileResistanceCases(2, 2)
        PileR.SetDefaultServiceUSA(S1.PileR)


        S1.HasAASHTOdefs = True
        Dim I% = 0
        S1.S(I).Name = "All"
        S1.S(I).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"
        S1.S(I).F_C = 1
        S1.S(I).F_Fr = 1
        S1.S(I).F_Su = 1
        S1.S(I).F_EQ = 1
        S1.S(I).F_LP = 1
        S1.S(I).F_LV = 1
        S1.S(I).F_ANCH_P = 1
        S1.S(I).F_ANCH_T = 1
        S1.S(I).F_Wall = 1
        S1.S(I).F_gDSTAB = 1
        S1.S(I).F_gSTAB = 1
        S1.S(I).F_RES = 1
        S1.S(I).F_WaterDR = 1
        S1.S(I).F_WaterRES = 1
        S1.S(I).F_HYDgDST = 1
        S1.S(I).F_HYDgSTAB = 1
        S1.S(I).F_DriveEarth = 1
        ' The service case leaves this False, while both factored cases set it True.
        S1.S(I).UseGlobalMultiplierInParatie = False


        S1.S(I).F_LPfavor = 1
        S1.S(I).F_LVfavor = 1
        S1.S(I).UseWallFS = False
        S1.S(I).AllowFSgeoUSER = True



        'nosilne
        S1.S(I).IsService = True
        ' In the service case the nail skin factors are 2.0 and 1.8. The factored cases lower them
        ' to 1.54 and 1.39.
        S1.S(I).F_Qskin = 1
        S1.S(I).F_QskinNails = 2.0#
        S1.S(I).F_QskinNailsTests = 1.8


        S1.S(I).F_CnailM = 1#
        S1.S(I).F_FrNailM = 1#
        S1.S(I).F_SuNailM = 1#
        S1.S(I).F_PL = 1#
        S1.S(I).F_EksB = 1#

        ' These two values, 0 and 2, are the same in all three cases.
        S1.S(I).RcombPiles = 0
        S1.S(I).RcombHelical = 2


        S1.S(I).F_Slope = 1#
        S1.S(I).F_Bearing = 1.0#
        S1.S(I).F_Sliding = 1#
        S1.S(I).F_BearingMSE = 1#

        S1.S(I).UseOnlyInSlope = False
        ' Only the service case sets UseInSlope True, and UseOnlyInSlope is False in every case.
        S1.S(I).UseInSlope = True


        ' This overwrites the value set above. It keeps the MSE bearing factor equal to F_Bearing
        ' if F_Bearing is changed.
        S1.S(I).F_BearingMSE = S1.S(I).F_Bearing


        ' The structural nail factor of 2 is switched on only for the service case. The factored
        ' cases switch it off and store 1.
        S1.S(I).UseFS_STR_Nails = True
        S1.S(I).FS_STR_NAILS = 2#


        S1.S(I).UseCustomFS_DriveActive = False
        S1.S(I).FS_DriveActive = 1.0#
        S1.S(I).UseCustomFS_DriveAtRest = False
        S1.S(I).FS_DriveAtRest = 1.0#
        S1.S(I).LinkCaseToSpecificSlopeCase = False
        S1.S(I).SlopeLinkCase = 0
        S1.S(I).HasFSslopeRequirements = True

        ' The ExtremeWater minimum (_5) is written before the ExtremeEQK minimum (_4), and both
        ' are 1.1 here.
        S1.S(I).FS_SlopeMinRequired_0General = 1.0#
        S1.S(I).FS_SlopeMinRequired_1Excavate = 1.2#
        ' 1.6 / 1.2 = 1.333 after rounding to three decimals.
        S1.S(I).FS_SlopeMinRequired_2Temporary = Math.Round((1.6 / 1.2), 3)
        ' 2 / 1.3 = 1.538 after rounding to three decimals.
        S1.S(I).FS_SlopeMinRequired_3Permanent = Math.Round((2 / 1.3), 3)
        S1.S(I).FS_SlopeMinRequired_5ExtremeWater = 1.1#
        S1.S(I).FS_SlopeMinRequired_4ExtremeEQK = 1.1



        ' DivideRatEnd is False in all three cases.
        S1.S(I).DivideRatEnd = False

        ' The soil-nail facing factors of 1.35 and 1.5 for permanent, with the flag on, are
        ' identical in all three cases.
        S1.S(I).FS_STR_SoilNailFacing = 1.35#
        S1.S(I).UseFS_STR_SoinNailFacing = True
        S1.S(I).FS_STR_SoilNailFacingPermanent = 1.5#

        ' This call runs after the factor fields above. The gravity-wall fields written next are
        ' therefore the last writes to those fields in this block.
        Set_MSE_DefaultParameters(S1.S(I), True)

        ' The service case keeps gravity-wall factors off and at 1. Both factored cases turn them
        ' on with 1.25, 0.9, 1.35 and 1.0.
        S1.S(I).UseCustomGravityWallFactors = False
        S1.S(I).F_gWall_Bearing = 1.0#
        S1.S(I).F_gWall_Sliding = 1.0#
        S1.S(I).F_gBackFill_Bearing = 1.0#
        S1.S(I).F_gBackFill_Sliding = 1.0#


        ' Cases 1 and 2 are filled field by field with the same values, except for Name, F_EQ,
        ' F_LV and F_BearingMSE. Edit both together.
        I = 1
        S1.S(I).Name = "LRDF-2"
        S1.S(I).Description = ""
        S1.S(I).F_C = 1
        S1.S(I).F_Fr = 1
        S1.S(I).F_Su = 1

        ' With a factor of 0, this combination carries no earthquake load. Case 2 uses 1.
        S1.S(I).F_EQ = 0
        ' The unfavourable permanent-load factor is 1.2, and the favourable one set below is 0.9.
        S1.S(I).F_LP = 1.2#
        S1.S(I).F_LV = 1.6#
        ' F_RES stores 1/0.9 at full precision as 1.1111111111111112, while this anchor factor
        ' stores it rounded to two decimals as 1.11.
        S1.S(I).F_ANCH_P = 1.11#
        S1.S(I).F_ANCH_T = 1
        S1.S(I).F_Wall = 1
        S1.S(I).F_gDSTAB = 1
        S1.S(I).F_gSTAB = 1
        ' This equals 1 / 0.9.
        S1.S(I).F_RES = 1.1111111111111112
        S1.S(I).F_WaterDR = 1#
        S1.S(I).F_WaterRES = 1#
        S1.S(I).F_HYDgDST = 1#
        S1.S(I).F_HYDgSTAB = 1#
        ' The earth-drive factor is 1.6 in both factored cases and 1 in the service case.
        S1.S(I).F_DriveEarth = 1.6#
        S1.S(I).UseGlobalMultiplierInParatie = True

        S1.S(I).F_LPfavor = 0.9#
        ' A favourable variable-load factor of 0 means variable load adds nothing where it would
        ' help.
        S1.S(I).F_LVfavor = 0.0#
        S1.S(I).UseWallFS = False
        S1.S(I).AllowFSgeoUSER = True


        S1.S(I).IsService = False
        S1.S(I).F_Qskin = 1

        S1.S(I).F_QskinNails = 1.54#
        S1.S(I).F_QskinNailsTests = 1.39#


        S1.S(I).F_CnailM = 1#
        S1.S(I).F_FrNailM = 1#
        S1.S(I).F_SuNailM = 1#
        S1.S(I).F_PL = 1#
        S1.S(I).F_EksB = 1#
        S1.S(I).RcombPiles = 0
        S1.S(I).RcombHelical = 2
        S1.S(I).F_Slope = 1#
        ' This is 1 / 0.55 rounded to three decimals.
        S1.S(I).F_Bearing = 1.818#
        S1.S(I).F_Sliding = 1#
        ' This equals 1 / 0.65.
        S1.S(I).F_BearingMSE = 1.5384615384615383

        S1.S(I).UseOnlyInSlope = False
        ' Both factored cases are excluded from slope use.
        S1.S(I).UseInSlope = False


        S1.S(I).UseFS_STR_Nails = False
        S1.S(I).FS_STR_NAILS = 1#


        S1.S(I).UseCustomFS_DriveActive = False
        S1.S(I).FS_DriveActive = 1.6#
        ' Only the at-rest custom factor is enabled, at 1.35. FS_DriveActive still stores 1.6, but
        ' its custom flag stays False.
        S1.S(I).UseCustomFS_DriveAtRest = True
        S1.S(I).FS_DriveAtRest = 1.35#
        S1.S(I).LinkCaseToSpecificSlopeCase = False
        S1.S(I).SlopeLinkCase = 0
        ' Only case 0 sets this flag to True and carries positive slope minima. Here every minimum
        ' except General is -1.
        S1.S(I).HasFSslopeRequirements = False

        S1.S(I).FS_SlopeMinRequired_0General = 1.0#
        ' A value of -1 is stored for each of these minima in both factored cases, in place of the
        ' positive minima of case 0.
        S1.S(I).FS_SlopeMinRequired_1Excavate = -1
        S1.S(I).FS_SlopeMinRequired_2Temporary = -1
        S1.S(I).FS_SlopeMinRequired_3Permanent = -1
        S1.S(I).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(I).FS_SlopeMinRequired_4ExtremeEQK = -1


        S1.S(I).DivideRatEnd = False
        S1.S(I).FS_STR_SoilNailFacing = 1.35#
        S1.S(I).UseFS_STR_SoinNailFacing = True
        S1.S(I).FS_STR_SoilNailFacingPermanent = 1.5#

        Set_MSE_DefaultParameters(S1.S(I), True)

        ' The gravity-wall factors must be kept in step with the matching block in case 2.
        S1.S(I).UseCustomGravityWallFactors = True
        S1.S(I).F_gWall_Bearing = 1.25#
        S1.S(I).F_gWall_Sliding = 0.9#
        S1.S(I).F_gBackFill_Bearing = 1.35#
        S1.S(I).F_gBackFill_Sliding = 1.0#

        I = 2
        ' Apart from the differences noted at case 1, this block repeats case 1 in the same field
        ' order.
        S1.S(I).Name = "LRFD-12 (EQ)"
        S1.S(I).Description = ""
        S1.S(I).F_C = 1
        S1.S(I).F_Fr = 1
        S1.S(I).F_Su = 1

        S1.S(I).F_EQ = 1
        S1.S(I).F_LP = 1.2#
        ' Compared with case 1, the variable-load factor drops from 1.6 to 1.0 when earthquake
        ' load is applied.
        S1.S(I).F_LV = 1.0
        S1.S(I).F_ANCH_P = 1.11#
        S1.S(I).F_ANCH_T = 1
        S1.S(I).F_Wall = 1
        S1.S(I).F_gDSTAB = 1
        S1.S(I).F_gSTAB = 1
        S1.S(I).F_RES = 1.1111111111111112
        S1.S(I).F_WaterDR = 1#
        S1.S(I).F_WaterRES = 1#
        S1.S(I).F_HYDgDST = 1#
        S1.S(I).F_HYDgSTAB = 1#
        S1.S(I).F_DriveEarth = 1.6#
        S1.S(I).UseGlobalMultiplierInParatie = True

        S1.S(I).F_LPfavor = 0.9#
        S1.S(I).F_LVfavor = 0.0#
        S1.S(I).UseWallFS = False
        S1.S(I).AllowFSgeoUSER = True

        S1.S(I).IsService = False
        S1.S(I).F_Qskin = 1

        S1.S(I).F_QskinNails = 1.54#
        S1.S(I).F_QskinNailsTests = 1.39#


        S1.S(I).F_CnailM = 1#
        S1.S(I).F_FrNailM = 1#
        S1.S(I).F_SuNailM = 1#
        S1.S(I).F_PL = 1#
        S1.S(I).F_EksB = 1#
        S1.S(I).RcombPiles = 0
        S1.S(I).RcombHelical = 2
        S1.S(I).F_Slope = 1
        ' F_Bearing stays at 1.818 as in case 1, but F_BearingMSE below is 1.2 times case 1's
        ' value: 1.5384615 × 1.2 = 1.8461538.
        S1.S(I).F_Bearing = 1.818#
        S1.S(I).F_Sliding = 1#
        ' This equals 1.2 / 0.65, which is 24 / 13.
        S1.S(I).F_BearingMSE = 1.846153846153846

        S1.S(I).UseOnlyInSlope = False
        S1.S(I).UseInSlope = False

        S1.S(I).UseFS_STR_Nails = False
        S1.S(I).FS_STR_NAILS = 1#


        S1.S(I).UseCustomFS_DriveActive = False
        S1.S(I).FS_DriveActive = 1.6#
        S1.S(I).UseCustomFS_DriveAtRest = True
        S1.S(I).FS_DriveAtRest = 1.35#
        S1.S(I).LinkCaseToSpecificSlopeCase = False
        S1.S(I).SlopeLinkCase = 0
        S1.S(I).HasFSslopeRequirements = False
        S1.S(I).FS_SlopeMinRequired_0General = 1.0#
        S1.S(I).FS_SlopeMinRequired_1Excavate = -1
        S1.S(I).FS_SlopeMinRequired_2Temporary = -1
        S1.S(I).FS_SlopeMinRequired_3Permanent = -1
        S1.S(I).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(I).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(I).DivideRatEnd = False
        S1.S(I).FS_STR_SoilNailFacing = 1.35#
        S1.S(I).UseFS_STR_SoinNailFacing = True
        S1.S(I).FS_STR_SoilNailFacingPermanent = 1.5#

        ' As in the other cases, the MSE defaults are applied after this case's factor fields and
        ' before its gravity-wall fields.
        Set_MSE_DefaultParameters(S1.S(I), True)

        ' These are the same gravity-wall values as case 1, so the earthquake case changes no wall
        ' or backfill factor.
        S1.S(I).UseCustomGravityWallFactors = True
        S1.S(I).F_gWall_Bearing = 1.25#
        S1.S(I).F_gWall_Sliding = 0.9#
        S1.S(I).F_gBackFill_Bearing = 1.35#
        S1.S(I).F_gBackFill_Sliding = 1.0#


    End Sub

End Module
