' Builds the default modified CALTRANS LRFD 2012 soil code on a General_SoilCode. It sizes the
' case list, sets the code mode, the AASHTO flag and the pile resistance defaults, then writes
' five cases into S1.S by index. Each case block sets the same group of factors and flags, then
' calls Set_MSE_DefaultParameters, then writes the four gravity-wall fields. The service case is
' the only one marked IsService, used in slope analysis and given slope minimums. The four others
' share most values and differ in a few load factors.
Partial Module MOD_SoilCodes


    ''' <summary>
    ''' Fills S1 with five fixed slots: 0 Service I, 1 Strength Ia, 2 Strength Ib, 3 Strength II, 4
    ''' Extreme I.
    ''' </summary>
    Public Sub Set_Default_CALTRANS_2012_MODIFIED(ByRef S1 As General_SoilCode)

        ' Pd is used only once, to write the service defaults into S1.PileR below. Nothing else in
        ' the routine reads it.
        Dim Pd As New PileResistanceFactors(0)

        ' The blocks below write S(0) through S(4), so this call must leave index 4 valid. Adding
        ' a case means raising this count as well.
        S1.ResetCases(4)

        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = 4

        S1.Name = "CALTRANS LRFD (2012) x Approach "
        ' The pile resistance table is sized before SetDefaultServiceUSA writes into S1.PileR.
        ' Keeping this order means the defaults are written into the table at its new size.
        S1.RedimPileResistanceCases(2, 2)
        Pd.SetDefaultServiceUSA(S1.PileR)


        S1.HasAASHTOdefs = True

        Dim A As Integer

        ' A selects the slot that every S1.S(A) line writes until A is set again. A copied block
        ' that keeps the old A would overwrite the earlier case instead of filling a new one.
        A = 0
        S1.S(A).Name = "Service I"
        S1.S(A).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"

        ' In the service case every factor in this group is 1. The strength cases raise F_LV to
        ' 1.75 and F_ANCH_P to 1.11, and they set F_EQ to 0.
        S1.S(A).F_C = 1
        S1.S(A).F_Fr = 1
        S1.S(A).F_Su = 1
        S1.S(A).F_EQ = 1
        S1.S(A).F_LP = 1
        S1.S(A).F_LV = 1
        S1.S(A).F_ANCH_P = 1
        S1.S(A).F_ANCH_T = 1
        S1.S(A).F_Wall = 1

        S1.S(A).F_gDSTAB = 1
        S1.S(A).F_gSTAB = 1
        S1.S(A).F_RES = 1
        S1.S(A).F_WaterDR = 1
        S1.S(A).F_WaterRES = 1
        S1.S(A).F_HYDgDST = 1
        S1.S(A).F_HYDgSTAB = 1
        S1.S(A).F_DriveEarth = 1

        ' This is False only in the service case, and True in all four others. F_LVfavor is 1 here
        ' and 0 in every other case.
        S1.S(A).UseGlobalMultiplierInParatie = False
        S1.S(A).F_LPfavor = 1
        S1.S(A).F_LVfavor = 1

        ' IsService is True only in slot 0. The other four slots set it False.
        S1.S(A).UseWallFS = False
        S1.S(A).AllowFSgeoUSER = True
        S1.S(A).IsService = True

        S1.S(A).F_Qskin = 1
        ' The service nail factors are 2 and 1.8. The other cases use 1.54 and 1.39, about 0.77 of
        ' these, for example 2 × 0.77 = 1.54.
        S1.S(A).F_QskinNails = 2
        S1.S(A).F_QskinNailsTests = 1.8
        S1.S(A).F_CnailM = 1.0#
        S1.S(A).F_FrNailM = 1.0#
        S1.S(A).F_SuNailM = 1.0#
        S1.S(A).F_PL = 1.0#
        S1.S(A).F_EksB = 1.0#


        ' Both values are the same in all five cases: piles 0 and helical 2.
        S1.S(A).RcombPiles = 0 'need for adding
        S1.S(A).RcombHelical = 2 'need for adding

        ' The service case leaves bearing and MSE bearing at 1. Every other case sets F_Bearing to
        ' 1.818 and F_BearingMSE to at least 20/13.
        S1.S(A).F_Slope = 1
        S1.S(A).F_Bearing = 1
        S1.S(A).F_Sliding = 1
        S1.S(A).F_BearingMSE = 1

        S1.S(A).UseOnlyInSlope = False
        ' UseInSlope is True only for this case. This matches the strength descriptions, which say
        ' those combinations do not apply to slope stability.
        S1.S(A).UseInSlope = True

        ' The nail structural factor is on, at 2, only in the service case. The other cases turn
        ' it off and store 1.
        S1.S(A).UseFS_STR_Nails = True
        S1.S(A).FS_STR_NAILS = 2

        ' Both custom driving flags are off, and their factors are left at 1. The non-service
        ' cases turn both flags on, with active at 1.5 and at-rest at 1.35.
        S1.S(A).UseCustomFS_DriveActive = False
        S1.S(A).FS_DriveActive = 1

        S1.S(A).UseCustomFS_DriveAtRest = False
        S1.S(A).FS_DriveAtRest = 1


        ' No case is linked to a slope case. Every block writes False and 0.
        S1.S(A).LinkCaseToSpecificSlopeCase = False
        S1.S(A).SlopeLinkCase = 0

        S1.S(A).HasFSslopeRequirements = True


        ' The slope minimums rise from general 1.0 to excavation 1.2, temporary 1.333 and
        ' permanent 1.538. Both extreme cases are 1.1.
        S1.S(A).FS_SlopeMinRequired_0General = 1.0#
        S1.S(A).FS_SlopeMinRequired_1Excavate = 1.2
        S1.S(A).FS_SlopeMinRequired_2Temporary = Math.Round((4 / 3), 3)
        ' Both values are rounded to three places. This gives 1.538, which is 1/0.65. The line
        ' above gives 1.333, which is 1/0.75.
        S1.S(A).FS_SlopeMinRequired_3Permanent = Math.Round(1.5384615384615383, 3)
        ' Water and earthquake minimums are separate fields, so writing 5 before 4 has no effect
        ' on either value.
        S1.S(A).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(A).FS_SlopeMinRequired_4ExtremeEQK = 1.1

        ' DivideRatEnd is False in all five cases.
        S1.S(A).DivideRatEnd = False

        ' Facing uses 1.35 for the temporary factor and 1.5 for the permanent one. Both values and
        ' the enabling flag are the same in every case.
        S1.S(A).FS_STR_SoilNailFacing = 1.35
        S1.S(A).UseFS_STR_SoinNailFacing = True
        S1.S(A).FS_STR_SoilNailFacingPermanent = 1.5

        ' The net water method flag is False in every case.
        S1.S(A).DoNotUseNetWaterMethod = False


        ' The gravity-wall fields are assigned after this call, so the values below are the ones
        ' the case ends with, whatever the call sets.
        Set_MSE_DefaultParameters(S1.S(A), True)
        ' Only the service case leaves custom gravity-wall factors off, with all four at 1. The
        ' other cases turn them on with 1.25, 0.9, 1.35 and 1.
        S1.S(A).UseCustomGravityWallFactors = False
        S1.S(A).F_gWall_Bearing = 1
        S1.S(A).F_gWall_Sliding = 1
        S1.S(A).F_gBackFill_Bearing = 1
        S1.S(A).F_gBackFill_Sliding = 1

        ' Strength Ia starts the four non-service cases, which share the block layout used for the
        ' service case.
        A = 1
        S1.S(A).Name = "Strength Ia"
        S1.S(A).Description = "Basic load combination relating to normal use without wind (with min factors for permanent favorable loads). Combination is not applicable to slope stability analysis."


        S1.S(A).F_C = 1
        S1.S(A).F_Fr = 1
        S1.S(A).F_Su = 1
        S1.S(A).F_EQ = 0
        ' Strength Ia and Ib differ only in F_LP (1 vs 1.35) and F_LPfavor (0.9 vs 1), matching
        ' the min/max wording of their descriptions. Every other field is set the same, so keep
        ' the two blocks in step when editing.
        S1.S(A).F_LP = 1
        S1.S(A).F_LV = 1.75
        S1.S(A).F_ANCH_P = 1.11
        S1.S(A).F_ANCH_T = 1
        S1.S(A).F_Wall = 1

        S1.S(A).F_gDSTAB = 1
        S1.S(A).F_gSTAB = 1
        S1.S(A).F_RES = 1
        S1.S(A).F_WaterDR = 1
        S1.S(A).F_WaterRES = 1
        S1.S(A).F_HYDgDST = 1
        S1.S(A).F_HYDgSTAB = 1
        S1.S(A).F_DriveEarth = 1.35

        S1.S(A).UseGlobalMultiplierInParatie = True
        S1.S(A).F_LPfavor = 0.9
        ' F_LVfavor is 0 in every non-service case.
        S1.S(A).F_LVfavor = 0


        S1.S(A).UseWallFS = False
        S1.S(A).AllowFSgeoUSER = True
        S1.S(A).IsService = False

        S1.S(A).F_Qskin = 1
        ' These nail skin values are repeated unchanged in Strength Ib, Strength II and Extreme I.
        S1.S(A).F_QskinNails = 1.54
        S1.S(A).F_QskinNailsTests = 1.39
        S1.S(A).F_CnailM = 1.0#
        S1.S(A).F_FrNailM = 1.0#
        S1.S(A).F_SuNailM = 1.0#
        S1.S(A).F_PL = 1.0#
        S1.S(A).F_EksB = 1.0#


        S1.S(A).RcombPiles = 0 'need for adding
        S1.S(A).RcombHelical = 2 'need for adding


        S1.S(A).F_Slope = 1
        ' 1.818 is 1/0.55 to three places. The same bearing value is repeated in every non-service
        ' case.
        S1.S(A).F_Bearing = 1.818
        S1.S(A).F_Sliding = 1
        ' This is 20/13 stored unrounded. F_Bearing above is the rounded 1.818.
        S1.S(A).F_BearingMSE = 1.5384615384615383


        S1.S(A).UseOnlyInSlope = False
        ' Both slope flags are off, so this case is kept out of slope analysis.
        S1.S(A).UseInSlope = False


        ' The nail structural factor is off here, and 1 is stored in place of the service value of
        ' 2.
        S1.S(A).UseFS_STR_Nails = False
        S1.S(A).FS_STR_NAILS = 1

        ' Custom driving factors are on only in non-service cases. The at-rest value of 1.35
        ' matches F_DriveEarth in those cases.
        S1.S(A).UseCustomFS_DriveActive = True
        S1.S(A).FS_DriveActive = 1.5

        S1.S(A).UseCustomFS_DriveAtRest = True
        S1.S(A).FS_DriveAtRest = 1.35


        S1.S(A).LinkCaseToSpecificSlopeCase = False
        S1.S(A).SlopeLinkCase = 0

        S1.S(A).HasFSslopeRequirements = False

        S1.S(A).FS_SlopeMinRequired_0General = 1
        ' HasFSslopeRequirements is off here, so only the general minimum keeps a positive value.
        ' The other slope minimums are -1, the same in every non-service case.
        S1.S(A).FS_SlopeMinRequired_1Excavate = -1
        S1.S(A).FS_SlopeMinRequired_2Temporary = -1
        S1.S(A).FS_SlopeMinRequired_3Permanent = -1
        S1.S(A).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(A).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(A).DivideRatEnd = False


        S1.S(A).FS_STR_SoilNailFacing = 1.35
        S1.S(A).UseFS_STR_SoinNailFacing = True
        S1.S(A).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(A).DoNotUseNetWaterMethod = False

        Set_MSE_DefaultParameters(S1.S(A), True)
        ' These four values are written after Set_MSE_DefaultParameters, so the case keeps 1.25,
        ' 0.9, 1.35 and 1 whatever the call set. The same four values appear in each non-service
        ' case.
        S1.S(A).UseCustomGravityWallFactors = True
        S1.S(A).F_gWall_Bearing = 1.25
        S1.S(A).F_gWall_Sliding = 0.9
        S1.S(A).F_gBackFill_Bearing = 1.35
        S1.S(A).F_gBackFill_Sliding = 1


        ' Strength Ib copies Strength Ia field for field, except for the two permanent-load
        ' factors.
        A = 2
        S1.S(A).Name = "Strength Ib"
        S1.S(A).Description = "Basic load combination relating to normal use without wind (with max factors for permanent favorable loads). Combination is not applicable to slope stability analysis."

        S1.S(A).F_C = 1
        S1.S(A).F_Fr = 1
        S1.S(A).F_Su = 1
        S1.S(A).F_EQ = 0
        S1.S(A).F_LP = 1.35
        S1.S(A).F_LV = 1.75
        S1.S(A).F_ANCH_P = 1.11
        S1.S(A).F_ANCH_T = 1
        S1.S(A).F_Wall = 1

        S1.S(A).F_gDSTAB = 1
        S1.S(A).F_gSTAB = 1
        S1.S(A).F_RES = 1
        S1.S(A).F_WaterDR = 1
        S1.S(A).F_WaterRES = 1
        S1.S(A).F_HYDgDST = 1
        S1.S(A).F_HYDgSTAB = 1
        S1.S(A).F_DriveEarth = 1.35

        S1.S(A).UseGlobalMultiplierInParatie = True
        S1.S(A).F_LPfavor = 1
        S1.S(A).F_LVfavor = 0


        S1.S(A).UseWallFS = False
        S1.S(A).AllowFSgeoUSER = True
        S1.S(A).IsService = False

        S1.S(A).F_Qskin = 1
        S1.S(A).F_QskinNails = 1.54
        S1.S(A).F_QskinNailsTests = 1.39
        S1.S(A).F_CnailM = 1.0#
        S1.S(A).F_FrNailM = 1.0#
        S1.S(A).F_SuNailM = 1.0#
        S1.S(A).F_PL = 1.0#
        S1.S(A).F_EksB = 1.0#


        S1.S(A).RcombPiles = 0 'need for adding
        S1.S(A).RcombHelical = 2 'need for adding

        S1.S(A).F_Slope = 1
        S1.S(A).F_Bearing = 1.818
        S1.S(A).F_Sliding = 1
        S1.S(A).F_BearingMSE = 1.5384615384615383

        S1.S(A).UseOnlyInSlope = False
        S1.S(A).UseInSlope = False


        S1.S(A).UseFS_STR_Nails = False
        S1.S(A).FS_STR_NAILS = 1

        S1.S(A).UseCustomFS_DriveActive = True
        S1.S(A).FS_DriveActive = 1.5

        S1.S(A).UseCustomFS_DriveAtRest = True
        S1.S(A).FS_DriveAtRest = 1.35

        S1.S(A).LinkCaseToSpecificSlopeCase = False
        S1.S(A).SlopeLinkCase = 0

        S1.S(A).HasFSslopeRequirements = False


        S1.S(A).FS_SlopeMinRequired_0General = 1
        S1.S(A).FS_SlopeMinRequired_1Excavate = -1
        S1.S(A).FS_SlopeMinRequired_2Temporary = -1
        S1.S(A).FS_SlopeMinRequired_3Permanent = -1
        S1.S(A).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(A).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(A).DivideRatEnd = False

        S1.S(A).FS_STR_SoilNailFacing = 1.35
        S1.S(A).UseFS_STR_SoinNailFacing = True
        S1.S(A).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(A).DoNotUseNetWaterMethod = False

        Set_MSE_DefaultParameters(S1.S(A), True)
        S1.S(A).UseCustomGravityWallFactors = True
        S1.S(A).F_gWall_Bearing = 1.25
        S1.S(A).F_gWall_Sliding = 0.9
        S1.S(A).F_gBackFill_Bearing = 1.35
        S1.S(A).F_gBackFill_Sliding = 1


        ' Strength II starts from the Strength Ib values, with F_LP at 1.35 and F_LPfavor at 1.
        A = 3
        S1.S(A).Name = "Strength II"
        S1.S(A).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"

        S1.S(A).F_C = 1
        S1.S(A).F_Fr = 1
        S1.S(A).F_Su = 1
        S1.S(A).F_EQ = 0
        S1.S(A).F_LP = 1.35
        ' Strength II differs from Strength Ib only here, with 1.35 instead of 1.75.
        S1.S(A).F_LV = 1.35
        S1.S(A).F_ANCH_P = 1.11
        S1.S(A).F_ANCH_T = 1
        S1.S(A).F_Wall = 1

        S1.S(A).F_gDSTAB = 1
        S1.S(A).F_gSTAB = 1
        S1.S(A).F_RES = 1
        S1.S(A).F_WaterDR = 1
        S1.S(A).F_WaterRES = 1
        S1.S(A).F_HYDgDST = 1
        S1.S(A).F_HYDgSTAB = 1
        S1.S(A).F_DriveEarth = 1.35

        S1.S(A).UseGlobalMultiplierInParatie = True
        S1.S(A).F_LPfavor = 1
        S1.S(A).F_LVfavor = 0

        S1.S(A).UseWallFS = False
        S1.S(A).AllowFSgeoUSER = True
        S1.S(A).IsService = False

        S1.S(A).F_Qskin = 1
        S1.S(A).F_QskinNails = 1.54
        S1.S(A).F_QskinNailsTests = 1.39
        S1.S(A).F_CnailM = 1.0#
        S1.S(A).F_FrNailM = 1.0#
        S1.S(A).F_SuNailM = 1.0#
        S1.S(A).F_PL = 1.0#
        S1.S(A).F_EksB = 1.0#

        ' Here the facing factor and the net water flag are set in the middle of the block. The
        ' facing factor is written again with the same 1.35 further down, so the case ends with
        ' 1.35.
        S1.S(A).FS_STR_SoilNailFacing = 1.35
        S1.S(A).DoNotUseNetWaterMethod = False

        S1.S(A).RcombPiles = 0 'need for adding
        S1.S(A).RcombHelical = 2 'need for adding

        S1.S(A).F_Slope = 1
        S1.S(A).F_Bearing = 1.818
        S1.S(A).F_Sliding = 1
        S1.S(A).F_BearingMSE = 1.5384615384615383

        S1.S(A).UseOnlyInSlope = False
        S1.S(A).UseInSlope = False


        S1.S(A).UseFS_STR_Nails = False
        S1.S(A).FS_STR_NAILS = 1

        S1.S(A).UseCustomFS_DriveActive = True
        S1.S(A).FS_DriveActive = 1.5

        S1.S(A).UseCustomFS_DriveAtRest = True
        S1.S(A).FS_DriveAtRest = 1.35

        S1.S(A).LinkCaseToSpecificSlopeCase = False
        S1.S(A).SlopeLinkCase = 0

        S1.S(A).HasFSslopeRequirements = False


        S1.S(A).FS_SlopeMinRequired_0General = 1
        S1.S(A).FS_SlopeMinRequired_1Excavate = -1
        S1.S(A).FS_SlopeMinRequired_2Temporary = -1
        S1.S(A).FS_SlopeMinRequired_3Permanent = -1
        S1.S(A).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(A).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(A).DivideRatEnd = False

        S1.S(A).FS_STR_SoilNailFacing = 1.35
        S1.S(A).UseFS_STR_SoinNailFacing = True
        S1.S(A).FS_STR_SoilNailFacingPermanent = 1.5

        ' In this block the facing values are written before Set_MSE_DefaultParameters, as in the
        ' other non-service cases. The gravity-wall fields are again written after the call.
        Set_MSE_DefaultParameters(S1.S(A), True)
        S1.S(A).UseCustomGravityWallFactors = True
        S1.S(A).F_gWall_Bearing = 1.25
        S1.S(A).F_gWall_Sliding = 0.9
        S1.S(A).F_gBackFill_Bearing = 1.35
        S1.S(A).F_gBackFill_Sliding = 1


        A = 4
        S1.S(A).Name = "Extreme I"
        S1.S(A).Description = "EQK: Load combination including earthquake, load factor gammaEQ might have to be determined for each project."
        S1.S(A).F_C = 1
        S1.S(A).F_Fr = 1
        S1.S(A).F_Su = 1
        ' Defaults to 1, while the three strength cases hold it at 0. The description notes this
        ' factor may need a project-specific value.
        S1.S(A).F_EQ = 1
        S1.S(A).F_LP = 1.35
        ' The live-load factor is 0.5 here, the lowest of the five cases. F_LP stays at the
        ' strength value of 1.35.
        S1.S(A).F_LV = 0.5
        S1.S(A).F_ANCH_P = 1.11
        S1.S(A).F_ANCH_T = 1
        S1.S(A).F_Wall = 1

        S1.S(A).F_gDSTAB = 1
        S1.S(A).F_gSTAB = 1
        S1.S(A).F_RES = 1
        S1.S(A).F_WaterDR = 1
        S1.S(A).F_WaterRES = 1
        S1.S(A).F_HYDgDST = 1
        S1.S(A).F_HYDgSTAB = 1
        S1.S(A).F_DriveEarth = 1.35

        S1.S(A).UseGlobalMultiplierInParatie = True
        S1.S(A).F_LPfavor = 1
        S1.S(A).F_LVfavor = 0


        S1.S(A).UseWallFS = False
        S1.S(A).AllowFSgeoUSER = True
        S1.S(A).IsService = False

        S1.S(A).F_Qskin = 1
        S1.S(A).F_QskinNails = 1.54
        S1.S(A).F_QskinNailsTests = 1.39
        S1.S(A).F_CnailM = 1.0#
        S1.S(A).F_FrNailM = 1.0#
        S1.S(A).F_SuNailM = 1.0#
        S1.S(A).F_PL = 1.0#
        S1.S(A).F_EksB = 1.0#


        S1.S(A).RcombPiles = 0 'need for adding
        S1.S(A).RcombHelical = 2 'need for adding

        S1.S(A).F_Slope = 1

        ' The bearing factor stays at 1.818, the same as in the strength cases. Only F_BearingMSE
        ' is raised in this case.
        S1.S(A).F_Bearing = 1.818

        S1.S(A).F_Sliding = 1

        ' 1.846153846... is 24/13. That is 1.2 times the 1.538 (20/13) used for F_BearingMSE in
        ' the strength cases.
        S1.S(A).F_BearingMSE = 1.846153846153846

        S1.S(A).UseOnlyInSlope = False
        S1.S(A).UseInSlope = False


        S1.S(A).UseFS_STR_Nails = False
        S1.S(A).FS_STR_NAILS = 1

        S1.S(A).UseCustomFS_DriveActive = True
        S1.S(A).FS_DriveActive = 1.5

        S1.S(A).UseCustomFS_DriveAtRest = True
        S1.S(A).FS_DriveAtRest = 1.35

        S1.S(A).LinkCaseToSpecificSlopeCase = False
        S1.S(A).SlopeLinkCase = 0

        S1.S(A).HasFSslopeRequirements = False


        ' As in the strength cases, only the general slope minimum is positive here, and the
        ' others are -1.
        S1.S(A).FS_SlopeMinRequired_0General = 1
        S1.S(A).FS_SlopeMinRequired_1Excavate = -1
        S1.S(A).FS_SlopeMinRequired_2Temporary = -1
        S1.S(A).FS_SlopeMinRequired_3Permanent = -1
        S1.S(A).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(A).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(A).DivideRatEnd = False

        S1.S(A).FS_STR_SoilNailFacing = 1.35
        S1.S(A).UseFS_STR_SoinNailFacing = True
        S1.S(A).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(A).DoNotUseNetWaterMethod = False

        Set_MSE_DefaultParameters(S1.S(A), True)
        S1.S(A).UseCustomGravityWallFactors = True
        ' These are the same four gravity-wall values as in the strength cases, written after the
        ' MSE defaults so they are the final values for slot 4.
        S1.S(A).F_gWall_Bearing = 1.25
        S1.S(A).F_gWall_Sliding = 0.9
        S1.S(A).F_gBackFill_Bearing = 1.35
        S1.S(A).F_gBackFill_Sliding = 1


    End Sub

End Module
