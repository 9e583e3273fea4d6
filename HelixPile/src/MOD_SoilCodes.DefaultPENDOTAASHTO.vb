' Loads a six-case PENDOT AASHTO preset into the General_SoilCode passed by reference, filling
' slots 0 to 5 of its S array with one service case, three strength cases and two extreme-event
' cases. The single routine first sizes the case list and the pile-resistance table, sets the
' code's name and mode flags, and passes PileR to a PileResistanceFactors helper. It then writes
' each case in turn. Every case block assigns the same fields in the same order and calls
' Set_MSE_DefaultParameters at the same point, so the cases differ only in the values written.
' Because S1 is edited in place, every field assigned here replaces what the caller's object held
' before.
Partial Module MOD_SoilCodes


    ''' <summary>
    ''' S1 is never replaced, only its members are set inside the With block, so the caller sees
    ''' every change through the same object it passed in.
    ''' </summary>
    Public Sub Set_Default_PENDOT_AASHTO(ByRef S1 As General_SoilCode)

        ' A local object that is never stored in S1; its only use here is the SetDefaultServiceUSA
        ' call on PileR further down.
        Dim Rfac As New PileResistanceFactors(0)

        With S1 'AASHTO new 2019 series

            ' The blocks below write S(0) through S(5), so after this call the case array must
            ' reach index 5. Changing the number of cases means adding or removing a whole block
            ' and keeping this argument in step.
            .ResetCases(5)

            .HasGeneralCodeMode = True
            ' The mode number is set together with HasGeneralCodeMode just above and is passed on
            ' as it stands.
            .GeneralCodeMode = 4

            .Name = "PEN DOT AASHTO (2019)"


            ' The resize comes before PileR is passed to SetDefaultServiceUSA, so whatever that
            ' call writes goes into the table as sized here.
            .RedimPileResistanceCases(2, 2)

            Rfac.SetDefaultServiceUSA(.PileR)

            .HasAASHTOdefs = True

            ' One index is shared by all six blocks. Each block starts by setting i, so a block
            ' that is copied or moved must set its own i first, or it overwrites the previous
            ' case.
            Dim i As Integer

            i = 0
            ' Case 0 is the only case with IsService True, the only one with UseInSlope True and
            ' the only one with HasFSslopeRequirements True. Its load factors from F_C through
            ' F_DriveEarth are all 1.0.
            .S(i).Name = "SERV I"

            .S(i).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"
            .S(i).F_C = 1.0
            .S(i).F_Fr = 1.0
            .S(i).F_Su = 1.0
            ' F_EQ is 1.0 only in cases 0 and 4 and 0.0 in cases 1, 2, 3 and 5.
            .S(i).F_EQ = 1.0
            .S(i).F_LP = 1.0
            .S(i).F_LV = 1.0

            .S(i).F_ANCH_P = 1.0
            .S(i).F_ANCH_T = 1.0

            .S(i).F_Wall = 1.0
            .S(i).F_gDSTAB = 1.0
            .S(i).F_gSTAB = 1.0
            .S(i).F_RES = 1.0

            .S(i).F_WaterDR = 1.0
            .S(i).F_WaterRES = 1.0
            .S(i).F_HYDgDST = 1.0
            .S(i).F_HYDgSTAB = 1.0
            .S(i).F_DriveEarth = 1.0


            ' UseGlobalMultiplierInParatie is False in all six cases, and F_LPfavor and F_LVfavor
            ' are 1.0 only here.
            .S(i).UseGlobalMultiplierInParatie = False
            .S(i).F_LPfavor = 1.0
            .S(i).F_LVfavor = 1.0
            .S(i).UseWallFS = False


            ' AllowFSgeoUSER is True in every case of this preset.
            .S(i).AllowFSgeoUSER = True

            .S(i).IsService = True

            .S(i).F_Qskin = 1.0
            ' The nail skin factor is 2.0 here against 1.54 in cases 1 to 5, and the test-based
            ' value drops in the same way, from 1.8 to 1.39.
            .S(i).F_QskinNails = 2.0 'PENNDOT
            .S(i).F_QskinNailsTests = 1.8
            .S(i).F_CnailM = 1.0
            .S(i).F_FrNailM = 1.0 'multiplier
            .S(i).F_SuNailM = 1.0  'soil multiplier
            .S(i).F_PL = 1.0 'LP limits
            .S(i).F_EksB = 1.0
            ' RcombPiles 0 and RcombHelical 2 are the same in all six cases, so a change to these
            ' defaults has to be made in every block.
            .S(i).RcombPiles = 0
            .S(i).RcombHelical = 2
            .S(i).F_Slope = 1.0
            .S(i).F_Bearing = 1.0
            .S(i).F_Sliding = 1.0
            .S(i).F_BearingMSE = 1.0
            .S(i).UseOnlyInSlope = False
            .S(i).UseInSlope = True



            ' Only the service case turns on the nail structural factor, with 2.0. Cases 1 to 5
            ' switch it off and leave FS_STR_NAILS at 1.0.
            .S(i).UseFS_STR_Nails = True
            .S(i).FS_STR_NAILS = 2.0 'PENNDOT
            ' Custom driving factors are off in this case, with both values at 1.0. Every other
            ' case turns them on with 1.5 for active and 1.35 for at-rest.
            .S(i).UseCustomFS_DriveActive = False
            .S(i).FS_DriveActive = 1.0
            .S(i).UseCustomFS_DriveAtRest = False
            .S(i).FS_DriveAtRest = 1.0

            ' No case in this preset links to a specific slope case. All six keep linking off with
            ' SlopeLinkCase 0.
            .S(i).LinkCaseToSpecificSlopeCase = False
            .S(i).SlopeLinkCase = 0 'general - case 0 general - slope


            ' These are the minimum slope safety factors by situation, kept only in this case. The
            ' temporary and permanent values are reciprocals rounded to three places: 1/0.75 =
            ' 1.3333… gives 1.333, and 1/0.65 = 1.53846… gives 1.538.
            .S(i).HasFSslopeRequirements = True
            .S(i).FS_SlopeMinRequired_0General = 1.0
            .S(i).FS_SlopeMinRequired_1Excavate = 1.2
            .S(i).FS_SlopeMinRequired_2Temporary = Math.Round(1 / 0.75, 3) '1.333
            .S(i).FS_SlopeMinRequired_3Permanent = Math.Round(1 / 0.65, 3) '1.538
            .S(i).FS_SlopeMinRequired_5ExtremeWater = 1.1
            .S(i).FS_SlopeMinRequired_4ExtremeEQK = 1.1

            ' DivideRatEnd is False in all six cases.
            .S(i).DivideRatEnd = False


            ' The facing factors are identical in every case: 1.35, switched on, with 1.5 for
            ' permanent facing.
            .S(i).FS_STR_SoilNailFacing = 1.35
            .S(i).UseFS_STR_SoinNailFacing = True      'ADOT
            .S(i).FS_STR_SoilNailFacingPermanent = 1.5 'ADOT

            ' Called at this same point in all six blocks, always with True. It receives the case
            ' itself, so it works on the same S(i) these lines fill.
            Set_MSE_DefaultParameters(.S(i), True)

            ' The gravity-wall factors stay off and at 1.0 in the service case. Cases 1 to 5 turn
            ' them on with 1.25, 0.9, 1.35 and 1.0.
            .S(i).UseCustomGravityWallFactors = False
            .S(i).F_gWall_Bearing = 1.0
            .S(i).F_gWall_Sliding = 1.0
            .S(i).F_gBackFill_Bearing = 1.0
            .S(i).F_gBackFill_Sliding = 1.0

            i = 1
            ' Apart from name and description, cases 1 and 2 differ only in F_LV: 1.75 here and
            ' 1.35 in STR IP.
            .S(i).Name = "STR I"

            .S(i).Description = "Basic load combination relating to normal use without wind (with min factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
            .S(i).F_C = 1.0
            .S(i).F_Fr = 1.0
            .S(i).F_Su = 1.0
            .S(i).F_EQ = 0.0
            .S(i).F_LP = 1.25
            .S(i).F_LV = 1.75   'AASHTO One traffic only 1.75

            ' F_ANCH_P is 1.11 in all five non-service cases, and F_ANCH_T is 1.0 in every case.
            .S(i).F_ANCH_P = 1.11
            .S(i).F_ANCH_T = 1.0

            .S(i).F_Wall = 1.0
            .S(i).F_gDSTAB = 1.0
            .S(i).F_gSTAB = 1.0
            ' F_RES is 1.33 in the three STR cases and 1.0 in the service and both extreme cases.
            .S(i).F_RES = 1.33

            .S(i).F_WaterDR = 1.0
            .S(i).F_WaterRES = 1.0
            .S(i).F_HYDgDST = 1.0
            .S(i).F_HYDgSTAB = 1.0

            ' F_DriveEarth is 1.35 in cases 1 to 5 and 1.0 only in the service case.
            .S(i).F_DriveEarth = 1.35 '1,35 (min)2018

            .S(i).UseGlobalMultiplierInParatie = False
            ' The favorable factors 0.9 and 0.0 are the same in all five non-service cases.
            .S(i).F_LPfavor = 0.9
            .S(i).F_LVfavor = 0.0
            .S(i).UseWallFS = False

            .S(i).AllowFSgeoUSER = True


            ' IsService is False here and in every later case, which leaves case 0 as the only
            ' service case.
            .S(i).IsService = False

            .S(i).F_Qskin = 1.0
            .S(i).F_QskinNails = 1.54
            .S(i).F_QskinNailsTests = 1.39
            .S(i).F_CnailM = 1.0
            .S(i).F_FrNailM = 1.0 'multiplier
            .S(i).F_SuNailM = 1.0  'soil multiplier
            .S(i).F_PL = 1.0         'LP limits
            .S(i).F_EksB = 1.0
            .S(i).RcombPiles = 0
            .S(i).RcombHelical = 2
            .S(i).F_Slope = 1.0
            ' F_Bearing is 1.818 in cases 1 to 5 and 1.0 only in the service case.
            .S(i).F_Bearing = 1.818
            .S(i).F_Sliding = 1.0
            ' Kept as the unrounded quotient 1/0.65 = 1.53846…, unlike the three-place slope
            ' threshold in case 0. Case 4 alone sets 1.0 instead.
            .S(i).F_BearingMSE = 1 / 0.65

            .S(i).UseOnlyInSlope = False
            ' UseInSlope is False in cases 1 to 5, so only case 0 is marked for slope use.
            .S(i).UseInSlope = False

            .S(i).UseFS_STR_Nails = False
            .S(i).FS_STR_NAILS = 1.0
            .S(i).UseCustomFS_DriveActive = True
            .S(i).FS_DriveActive = 1.5
            .S(i).UseCustomFS_DriveAtRest = True
            .S(i).FS_DriveAtRest = 1.35

            .S(i).LinkCaseToSpecificSlopeCase = False
            .S(i).SlopeLinkCase = 0 'general - case 0 general - slope

            ' With slope requirements off, only the general threshold keeps a positive value, 1.0.
            ' The other five are set to -1.0, and cases 1 to 5 all repeat this pattern.
            .S(i).HasFSslopeRequirements = False

            .S(i).FS_SlopeMinRequired_0General = 1.0
            .S(i).FS_SlopeMinRequired_1Excavate = -1.0
            .S(i).FS_SlopeMinRequired_2Temporary = -1.0
            .S(i).FS_SlopeMinRequired_3Permanent = -1.0
            .S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
            .S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

            .S(i).DivideRatEnd = False

            .S(i).FS_STR_SoilNailFacing = 1.35
            .S(i).UseFS_STR_SoinNailFacing = True      'ADOT
            .S(i).FS_STR_SoilNailFacingPermanent = 1.5 'ADOT

            Set_MSE_DefaultParameters(.S(i), True)

            ' The gravity-wall factors turn on here with values that cases 2 to 5 repeat
            ' unchanged.
            .S(i).UseCustomGravityWallFactors = True
            .S(i).F_gWall_Bearing = 1.25
            .S(i).F_gWall_Sliding = 0.9
            .S(i).F_gBackFill_Bearing = 1.35
            .S(i).F_gBackFill_Sliding = 1.0

            i = 2
            .S(i).Name = "STR IP"
            .S(i).Description = "Basic load combination relating to normal use without wind (with max factors for permanent favorable loads). Combination is not applicable to slope stability analysis. All live loads factor to 1.35 whereas for pedestrian code uses 1.75. If pedestrian traffic then STR I will control."

            .S(i).F_C = 1.0
            .S(i).F_Fr = 1.0
            .S(i).F_Su = 1.0
            .S(i).F_EQ = 0.0
            .S(i).F_LP = 1.25
            .S(i).F_LV = 1.35 'One traffic only 1.75

            .S(i).F_ANCH_P = 1.11
            .S(i).F_ANCH_T = 1.0

            .S(i).F_Wall = 1.0
            .S(i).F_gDSTAB = 1.0
            .S(i).F_gSTAB = 1.0
            .S(i).F_RES = 1.33

            .S(i).F_WaterDR = 1.0
            .S(i).F_WaterRES = 1.0
            .S(i).F_HYDgDST = 1.0
            .S(i).F_HYDgSTAB = 1.0

            .S(i).F_DriveEarth = 1.35 '1,35 (min)2018

            .S(i).UseGlobalMultiplierInParatie = False
            .S(i).F_LPfavor = 0.9
            .S(i).F_LVfavor = 0.0
            .S(i).UseWallFS = False

            .S(i).AllowFSgeoUSER = True


            .S(i).IsService = False

            .S(i).F_Qskin = 1.0
            .S(i).F_QskinNails = 1.54
            .S(i).F_QskinNailsTests = 1.39
            .S(i).F_CnailM = 1.0
            .S(i).F_FrNailM = 1.0 'multiplier
            .S(i).F_SuNailM = 1.0  'soil multiplier
            .S(i).F_PL = 1.0         'LP limits
            .S(i).F_EksB = 1.0
            .S(i).RcombPiles = 0
            .S(i).RcombHelical = 2
            .S(i).F_Slope = 1.0
            .S(i).F_Bearing = 1.818
            .S(i).F_Sliding = 1.0
            .S(i).F_BearingMSE = 1 / 0.65

            .S(i).UseOnlyInSlope = False
            .S(i).UseInSlope = False


            .S(i).UseFS_STR_Nails = False
            .S(i).FS_STR_NAILS = 1.0
            .S(i).UseCustomFS_DriveActive = True
            .S(i).FS_DriveActive = 1.5
            .S(i).UseCustomFS_DriveAtRest = True
            .S(i).FS_DriveAtRest = 1.35

            .S(i).LinkCaseToSpecificSlopeCase = False
            .S(i).SlopeLinkCase = 0 'general - case 0 general - slope

            .S(i).HasFSslopeRequirements = False


            .S(i).FS_SlopeMinRequired_0General = 1.0
            .S(i).FS_SlopeMinRequired_1Excavate = -1.0
            .S(i).FS_SlopeMinRequired_2Temporary = -1.0
            .S(i).FS_SlopeMinRequired_3Permanent = -1.0
            .S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
            .S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

            .S(i).DivideRatEnd = False

            .S(i).FS_STR_SoilNailFacing = 1.35
            .S(i).UseFS_STR_SoinNailFacing = True      'ADOT
            .S(i).FS_STR_SoilNailFacingPermanent = 1.5 'ADOT

            Set_MSE_DefaultParameters(.S(i), True)

            .S(i).UseCustomGravityWallFactors = True
            .S(i).F_gWall_Bearing = 1.25
            .S(i).F_gWall_Sliding = 0.9
            .S(i).F_gBackFill_Bearing = 1.35
            .S(i).F_gBackFill_Sliding = 1.0

            i = 3
            ' The values written in this block are the same as those of STR IP, including F_LV
            ' 1.35. Only the name and description differ.
            .S(i).Name = "STR II (STR III, STR V)"
            .S(i).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles. For excavations STR III and STR V produce non critical results as STR II controls." '20220311

            .S(i).F_C = 1.0
            .S(i).F_Fr = 1.0
            .S(i).F_Su = 1.0
            .S(i).F_EQ = 0.0
            .S(i).F_LP = 1.25
            .S(i).F_LV = 1.35

            .S(i).F_ANCH_P = 1.11
            .S(i).F_ANCH_T = 1.0

            .S(i).F_Wall = 1.0
            .S(i).F_gDSTAB = 1.0
            .S(i).F_gSTAB = 1.0
            .S(i).F_RES = 1.33

            .S(i).F_WaterDR = 1.0
            .S(i).F_WaterRES = 1.0
            .S(i).F_HYDgDST = 1.0
            .S(i).F_HYDgSTAB = 1.0

            .S(i).F_DriveEarth = 1.35 '1,35 (min)2018

            .S(i).UseGlobalMultiplierInParatie = False
            .S(i).F_LPfavor = 0.9
            .S(i).F_LVfavor = 0.0
            .S(i).UseWallFS = False

            .S(i).AllowFSgeoUSER = True

            .S(i).IsService = False


            .S(i).F_Qskin = 1.0
            .S(i).F_QskinNails = 1.54
            .S(i).F_QskinNailsTests = 1.39
            .S(i).F_CnailM = 1.0
            .S(i).F_FrNailM = 1.0 'multiplier
            .S(i).F_SuNailM = 1.0  'soil multiplier
            .S(i).F_PL = 1.0         'LP limits
            .S(i).F_EksB = 1.0
            .S(i).FS_STR_SoilNailFacing = 1.35
            .S(i).RcombPiles = 0
            .S(i).RcombHelical = 2
            .S(i).F_Slope = 1.0

            .S(i).F_Bearing = 1.818
            .S(i).F_Sliding = 1.0
            .S(i).F_BearingMSE = 1 / 0.65

            .S(i).UseOnlyInSlope = False
            .S(i).UseInSlope = False


            .S(i).UseFS_STR_Nails = False
            .S(i).FS_STR_NAILS = 1.0
            .S(i).UseCustomFS_DriveActive = True
            .S(i).FS_DriveActive = 1.5
            .S(i).UseCustomFS_DriveAtRest = True
            .S(i).FS_DriveAtRest = 1.35

            .S(i).LinkCaseToSpecificSlopeCase = False
            .S(i).SlopeLinkCase = 0 'general - case 0 general - slope

            .S(i).HasFSslopeRequirements = False

            .S(i).FS_SlopeMinRequired_0General = 1.0
            .S(i).FS_SlopeMinRequired_1Excavate = -1.0
            .S(i).FS_SlopeMinRequired_2Temporary = -1.0
            .S(i).FS_SlopeMinRequired_3Permanent = -1.0
            .S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
            .S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

            .S(i).DivideRatEnd = False

            .S(i).FS_STR_SoilNailFacing = 1.35
            .S(i).UseFS_STR_SoinNailFacing = True      'ADOT
            .S(i).FS_STR_SoilNailFacingPermanent = 1.5 'ADOT

            Set_MSE_DefaultParameters(.S(i), True)

            .S(i).UseCustomGravityWallFactors = True
            .S(i).F_gWall_Bearing = 1.25
            .S(i).F_gWall_Sliding = 0.9
            .S(i).F_gBackFill_Bearing = 1.35
            .S(i).F_gBackFill_Sliding = 1.0


            i = 4
            .S(i).Name = "Extreme I"
            .S(i).Description = "EQK: Load combination including earthquake, load factor gammaEQ might have to be determined for each project."

            .S(i).F_C = 1.0
            .S(i).F_Fr = 1.0
            .S(i).F_Su = 1.0
            .S(i).F_EQ = 1.0
            .S(i).F_LP = 1.25
            .S(i).F_LV = 1.0

            .S(i).F_ANCH_P = 1.11
            .S(i).F_ANCH_T = 1.0

            .S(i).F_Wall = 1.0
            .S(i).F_gDSTAB = 1.0
            .S(i).F_gSTAB = 1.0
            .S(i).F_RES = 1.0

            .S(i).F_WaterDR = 1.0
            .S(i).F_WaterRES = 1.0
            .S(i).F_HYDgDST = 1.0
            .S(i).F_HYDgSTAB = 1.0

            .S(i).F_DriveEarth = 1.35 '1,35 (min)2018

            .S(i).UseGlobalMultiplierInParatie = False
            .S(i).F_LPfavor = 0.9
            .S(i).F_LVfavor = 0.0
            .S(i).UseWallFS = False

            .S(i).AllowFSgeoUSER = True


            .S(i).IsService = False

            .S(i).F_Qskin = 1.0
            .S(i).F_QskinNails = 1.54
            .S(i).F_QskinNailsTests = 1.39
            .S(i).F_CnailM = 1.0
            .S(i).F_FrNailM = 1.0 'multiplier
            .S(i).F_SuNailM = 1.0  'soil multiplier
            .S(i).F_PL = 1.0         'LP limits
            .S(i).F_EksB = 1.0
            .S(i).RcombPiles = 0
            .S(i).RcombHelical = 2
            .S(i).F_Slope = 1.0
            .S(i).F_Bearing = 1.818
            .S(i).F_Sliding = 1.0
            ' This is the one case that does not use 1/0.65 for the MSE bearing factor.
            .S(i).F_BearingMSE = 1.0

            .S(i).UseOnlyInSlope = False
            .S(i).UseInSlope = False

            .S(i).UseFS_STR_Nails = False
            .S(i).FS_STR_NAILS = 1.0
            .S(i).UseCustomFS_DriveActive = True
            .S(i).FS_DriveActive = 1.5
            .S(i).UseCustomFS_DriveAtRest = True
            .S(i).FS_DriveAtRest = 1.35

            .S(i).LinkCaseToSpecificSlopeCase = False
            .S(i).SlopeLinkCase = 0 'general - case 0 general - slope

            .S(i).HasFSslopeRequirements = False


            .S(i).FS_SlopeMinRequired_0General = 1.0
            .S(i).FS_SlopeMinRequired_1Excavate = -1.0
            .S(i).FS_SlopeMinRequired_2Temporary = -1.0
            .S(i).FS_SlopeMinRequired_3Permanent = -1.0
            .S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
            .S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

            .S(i).DivideRatEnd = False

            .S(i).FS_STR_SoilNailFacing = 1.35
            .S(i).UseFS_STR_SoinNailFacing = True      'ADOT
            .S(i).FS_STR_SoilNailFacingPermanent = 1.5 'ADOT

            Set_MSE_DefaultParameters(.S(i), True)

            .S(i).UseCustomGravityWallFactors = True
            .S(i).F_gWall_Bearing = 1.25
            .S(i).F_gWall_Sliding = 0.9
            .S(i).F_gBackFill_Bearing = 1.35
            .S(i).F_gBackFill_Sliding = 1.0

            i = 5
            ' Compared with Extreme I, F_LV drops to 0.5, F_EQ goes back to 0.0 and F_BearingMSE
            ' returns to 1/0.65, while F_RES stays 1.0.
            .S(i).Name = "Extreme II"
            .S(i).Description = "Other very rare extreme event, non earthquake"

            .S(i).F_C = 1.0
            .S(i).F_Fr = 1.0
            .S(i).F_Su = 1.0
            .S(i).F_EQ = 0.0
            .S(i).F_LP = 1.25
            .S(i).F_LV = 0.5

            .S(i).F_ANCH_P = 1.11
            .S(i).F_ANCH_T = 1.0

            .S(i).F_Wall = 1.0
            .S(i).F_gDSTAB = 1.0
            .S(i).F_gSTAB = 1.0
            .S(i).F_RES = 1.0

            .S(i).F_WaterDR = 1.0
            .S(i).F_WaterRES = 1.0
            .S(i).F_HYDgDST = 1.0
            .S(i).F_HYDgSTAB = 1.0

            ' Same 1.35 as in the other non-service cases.
            .S(i).F_DriveEarth = 1.35 '1,35--> must be 1,35 2018

            .S(i).UseGlobalMultiplierInParatie = False
            .S(i).F_LPfavor = 0.9
            .S(i).F_LVfavor = 0.0
            .S(i).UseWallFS = False

            .S(i).AllowFSgeoUSER = True

            .S(i).IsService = False

            .S(i).F_Qskin = 1.0
            .S(i).F_QskinNails = 1.54
            .S(i).F_QskinNailsTests = 1.39
            .S(i).F_CnailM = 1.0
            .S(i).F_FrNailM = 1.0 'multiplier
            .S(i).F_SuNailM = 1.0  'soil multiplier
            .S(i).F_PL = 1.0         'LP limits
            .S(i).F_EksB = 1.0
            .S(i).RcombPiles = 0
            .S(i).RcombHelical = 2
            .S(i).F_Slope = 1.0
            .S(i).F_Bearing = 1.818
            .S(i).F_Sliding = 1.0
            .S(i).F_BearingMSE = 1 / 0.65

            .S(i).UseOnlyInSlope = False
            .S(i).UseInSlope = False

            .S(i).UseFS_STR_Nails = False
            .S(i).FS_STR_NAILS = 1.0
            .S(i).UseCustomFS_DriveActive = True
            .S(i).FS_DriveActive = 1.5
            .S(i).UseCustomFS_DriveAtRest = True
            .S(i).FS_DriveAtRest = 1.35

            .S(i).LinkCaseToSpecificSlopeCase = False
            .S(i).SlopeLinkCase = 0 'general - case 0 general - slope

            .S(i).HasFSslopeRequirements = False

            .S(i).FS_SlopeMinRequired_0General = 1.0
            .S(i).FS_SlopeMinRequired_1Excavate = -1.0
            .S(i).FS_SlopeMinRequired_2Temporary = -1.0
            .S(i).FS_SlopeMinRequired_3Permanent = -1.0
            .S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
            .S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

            .S(i).DivideRatEnd = False

            .S(i).FS_STR_SoilNailFacing = 1.35
            .S(i).UseFS_STR_SoinNailFacing = True      'ADOT
            .S(i).FS_STR_SoilNailFacingPermanent = 1.5 'ADOT

            ' This is the last MSE call, placed exactly as in the five earlier blocks.
            Set_MSE_DefaultParameters(.S(i), True)

            ' This is the last block. Nothing after it revisits the cases, so these values are
            ' what S1 holds for case 5 when the Sub returns.
            .S(i).UseCustomGravityWallFactors = True
            .S(i).F_gWall_Bearing = 1.25
            .S(i).F_gWall_Sliding = 0.9
            .S(i).F_gBackFill_Bearing = 1.35
            .S(i).F_gBackFill_Sliding = 1.0

        End With
    End Sub


End Module
