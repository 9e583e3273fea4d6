' Fills a soil code object with a fixed BS 6349 preset: its name and code mode, EC7 pile
' resistance defaults, and three limit state cases (EQU Set A, STR/GEO Set B, STR/GEO Set C). Each
' case is written as one block that sets index i and then assigns every factor of S1.S(i) by
' literal value or by copying another field of the same case. The code fixes the call order: the
' case array and pile resistance arrays are sized first, then filled. Within each case, some
' values are copied from fields assigned earlier in the same block.
Partial Module MOD_SoilCodes


    ''' <summary>
    ''' Writes into the caller's S1 in place. Every value comes from a literal or from a field set
    ''' earlier in this call, so repeated calls give the same preset.
    ''' </summary>
    Public Sub Set_Default_BS6349_Combs(ByRef S1 As General_SoilCode)
        '#################################################################################
        'RECOMMENDED to:
        '   Only allowed with PileResistances = EC7
        '
        'THE 3 COMBS ARE THE limit state design of the following load conditions:
        '#################################################################################

        Dim PileR As New PileResistanceFactors(0)
        ' Case index shared by the three blocks. Every S1.S(i) line that follows refers to the
        ' case chosen by the most recent i assignment, so a copied block must set i again.
        Dim i As Integer


        ' The blocks below write S(0), S(1) and S(2), so the case array left by this call has to
        ' reach index 2.
        S1.ResetCases(2)
        S1.Name = "BS-6349-1-2-2016"
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = SoilCodeMode.BS_6349
        ' Sizes the pile resistance storage before SetDefaultEC7 fills S1.PileR on the next line.
        ' The local PileR serves only to make that call.
        S1.RedimPileResistanceCases(2, 2)
        PileR.SetDefaultEC7(S1.PileR)

        '############################
        'EQU (Set A)
        '############################

        i = 0
        S1.S(i).Name = "EQU (Set A)"
        S1.S(i).Description = "EQU (Set A) from BS 6349-1-2-2016"

        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1

        ' F_EQ is 1 only in this case. Set B and Set C set it to 0.
        S1.S(i).F_EQ = 1


        ' The unfavourable F_LP is 1.05 here against 1.2 in Set B and 1 in Set C. F_LPfavor stays
        ' at 0.95 in both Set A and Set B.
        S1.S(i).F_LP = 1.05
        S1.S(i).F_LPfavor = 0.95
        S1.S(i).F_LV = 1.5

        S1.S(i).F_ANCH_P = 1.1
        S1.S(i).F_ANCH_T = 1.1

        S1.S(i).F_Wall = 1
        'Stbability - force
        S1.S(i).F_gDSTAB = 1
        S1.S(i).F_gSTAB = 0.9
        'Resistance - height
        S1.S(i).F_RES = 1

        S1.S(i).F_WaterDR = 1.421
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1.35
        S1.S(i).F_HYDgSTAB = 0.9
        ' F_DriveEarth is 1.05 here, 1.35 in Set B and 1 in Set C.
        S1.S(i).F_DriveEarth = 1.05

        S1.S(i).UseGlobalMultiplierInParatie = True
        S1.S(i).UseWallFS = True
        S1.S(i).AllowFSgeoUSER = True

        S1.S(i).IsService = False

        ' F_Su is copied after it is set above, so both are 1. F_QskinNails then copies F_Qskin,
        ' giving 1 for all three. Moving these copies above the F_Su line would copy whatever F_Su
        ' held before.
        S1.S(i).F_Qskin = S1.S(i).F_Su
        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        S1.S(i).RcombPiles = SoilCodeCombinationMode.Highest_factor
        S1.S(i).RcombHelical = SoilCodeCombinationMode.Highest_factor

        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1
        S1.S(i).F_Sliding = 1

        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = True

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1
        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0


        ' Copies F_Bearing from its assignment above (1), so it must stay after that line.
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing

        S1.S(i).HasFSslopeRequirements = True
        ' Of the six slope minimum categories, only the general one gets 1. The other five are set
        ' to -1 in all three cases.
        S1.S(i).FS_SlopeMinRequired_0General = 1
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(i).DivideRatEnd = False
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True

        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5


        ' Called with False in every case, after that case's factors and before the BS 6349
        ' extended values are written.
        Set_MSE_DefaultParameters(S1.S(i), False)

        'Set the BS6349 specifications
        S1.S(i).HasExtendedBS_6349_definitions = True

        ' Set A and Set B use the same ten ValMax values. Set C lowers them, for example FS_WV 1.5
        ' to 1.3 and FS_TH 1.5 to 1.2.
        S1.S(i).FS_WV.ValMax = 1.5
        S1.S(i).FS_WT.ValMax = 1.5
        S1.S(i).FS_FA_T.ValMax = 1.35
        S1.S(i).FS_FA_C.ValMax = 1.5
        S1.S(i).FS_FA_L.ValMax = 1.05
        S1.S(i).FS_FA_B.ValMax = 1.35
        S1.S(i).FS_BT_D.ValMax = 1.2
        S1.S(i).FS_MR.ValMax = 1.5
        S1.S(i).FS_MR_E.ValMax = 1.3
        S1.S(i).FS_TH.ValMax = 1.5

        '############################
        'STR/GEO SET B
        '############################

        i = 1
        S1.S(i).Name = "STR/GEO (Set B)"
        S1.S(i).Description = "STR/GEO Set B, from BS 6349-1-2-2016 (BS EN 1997 Set A1)"

        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1

        ' F_EQ is 0 here. With F_LP raised to 1.2 and F_DriveEarth to 1.35, this differs from Set
        ' A's 1, 1.05 and 1.05.
        S1.S(i).F_EQ = 0


        S1.S(i).F_LP = 1.2
        S1.S(i).F_LPfavor = 0.95
        S1.S(i).F_LV = 1.5


        S1.S(i).F_ANCH_P = 1.1
        S1.S(i).F_ANCH_T = 1.1

        S1.S(i).F_Wall = 1
        'Stbability - force
        S1.S(i).F_gDSTAB = 1
        S1.S(i).F_gSTAB = 0.9

        'Resistance - height
        S1.S(i).F_RES = 1

        S1.S(i).F_WaterDR = 1.421
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1.35
        S1.S(i).F_HYDgSTAB = 0.9
        S1.S(i).F_DriveEarth = 1.35

        S1.S(i).UseGlobalMultiplierInParatie = True
        S1.S(i).UseWallFS = True
        S1.S(i).AllowFSgeoUSER = True

        S1.S(i).IsService = False

        S1.S(i).F_Qskin = S1.S(i).F_Su
        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        ' UseCustomGravityWallFactors and the four gravity wall factors below are assigned only in
        ' this case. Set A and Set C leave them as they were.
        S1.S(i).UseCustomGravityWallFactors = True
        'MIT EN 1997-1 DA 1
        S1.S(i).F_gWall_Sliding = 0.95
        S1.S(i).F_gBackFill_Sliding = 0.95
        S1.S(i).F_gWall_Bearing = 1.35
        S1.S(i).F_gBackFill_Bearing = 0.95

        ' Set A and Set B combine pile and helical resistance with Highest_factor. Set C uses
        ' VROKOV_bottom_down instead.
        S1.S(i).RcombPiles = SoilCodeCombinationMode.Highest_factor
        S1.S(i).RcombHelical = SoilCodeCombinationMode.Highest_factor

        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1
        S1.S(i).F_Sliding = 1

        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = True

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1
        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0


        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing

        S1.S(i).HasFSslopeRequirements = True
        S1.S(i).FS_SlopeMinRequired_0General = 1
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5

        Set_MSE_DefaultParameters(S1.S(i), False)

        'Set the BS6349 specifications
        S1.S(i).HasExtendedBS_6349_definitions = True

        S1.S(i).FS_WV.ValMax = 1.5
        S1.S(i).FS_WT.ValMax = 1.5
        S1.S(i).FS_FA_T.ValMax = 1.35
        S1.S(i).FS_FA_C.ValMax = 1.5
        S1.S(i).FS_FA_L.ValMax = 1.05
        S1.S(i).FS_FA_B.ValMax = 1.35
        S1.S(i).FS_BT_D.ValMax = 1.2
        S1.S(i).FS_MR.ValMax = 1.5
        S1.S(i).FS_MR_E.ValMax = 1.3
        S1.S(i).FS_TH.ValMax = 1.5

        '############################
        'EN A2 (STR/GEO Set C)
        '############################

        i = 2
        ' This block sets no Description, unlike the other two.
        S1.S(i).Name = "STR/GEO Set C, EN A2"
        ' Only this case factors the strength fields: F_C 1.25, F_Fr 1.25 and F_Su 1.4. Set A and
        ' Set B keep all three at 1.
        S1.S(i).F_C = 1.25
        S1.S(i).F_Fr = 1.25
        S1.S(i).F_Su = 1.4

        S1.S(i).F_EQ = 0


        S1.S(i).F_LP = 1
        ' F_LV is 1.3 here against 1.5 in the other two cases, and F_LP is 1.
        S1.S(i).F_LV = 1.3

        S1.S(i).F_ANCH_P = 1.1
        S1.S(i).F_ANCH_T = 1.1

        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1
        S1.S(i).F_gSTAB = 0.9


        S1.S(i).F_RES = 1

        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1.35
        S1.S(i).F_HYDgSTAB = 0.9
        S1.S(i).F_DriveEarth = 1

        ' UseGlobalMultiplierInParatie and AllowFSgeoUSER are False only in this case.
        S1.S(i).UseGlobalMultiplierInParatie = False

        S1.S(i).F_LPfavor = 1
        ' F_LVfavor is assigned only in this case, set to 0. F_LPfavor is 1 here, against 0.95 in
        ' Set A and Set B.
        S1.S(i).F_LVfavor = 0

        S1.S(i).UseWallFS = True
        S1.S(i).AllowFSgeoUSER = False

        S1.S(i).IsService = False

        ' F_Qskin is written as the literal 1.4, which equals F_Su, instead of being copied from
        ' it. Changing F_Su alone would therefore not carry over here, unlike in the other cases.
        S1.S(i).F_Qskin = 1.4
        ' The nail factors differ here (F_FrNailM 1.35, F_CnailM 1.7, F_SuNailM 1.4), while the
        ' other cases keep them at 1.
        S1.S(i).F_FrNailM = 1.35
        S1.S(i).F_CnailM = 1.7
        S1.S(i).F_SuNailM = 1.4

        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        ' Copies the 1.4 set above, so F_QskinNails also ends at 1.4.
        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).RcombPiles = SoilCodeCombinationMode.VROKOV_bottom_down
        S1.S(i).RcombHelical = SoilCodeCombinationMode.VROKOV_bottom_down

        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1
        S1.S(i).F_Sliding = 1

        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = True

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1
        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0


        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing


        S1.S(i).HasFSslopeRequirements = True
        S1.S(i).FS_SlopeMinRequired_0General = 1
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(i).DivideRatEnd = False
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True

        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(i), False)

        'Set the BS6349 specifications
        S1.S(i).HasExtendedBS_6349_definitions = True

        ' Lower ValMax set for this case: FS_WT, FS_FA_T, FS_FA_B and FS_MR_E are 1.15, FS_FA_L is
        ' 1, FS_BT_D is 1.1 and FS_TH is 1.2.
        S1.S(i).FS_WV.ValMax = 1.3
        S1.S(i).FS_WT.ValMax = 1.15
        S1.S(i).FS_FA_T.ValMax = 1.15
        S1.S(i).FS_FA_C.ValMax = 1.3
        S1.S(i).FS_FA_L.ValMax = 1
        S1.S(i).FS_FA_B.ValMax = 1.15
        S1.S(i).FS_BT_D.ValMax = 1.1
        S1.S(i).FS_MR.ValMax = 1.3
        S1.S(i).FS_MR_E.ValMax = 1.15
        S1.S(i).FS_TH.ValMax = 1.2


    End Sub

End Module
