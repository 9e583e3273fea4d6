' Three routines fill a General_SoilCode with default factor sets for three levels, and each
' writes the same two cases: index 0 is a strength case and index 1 is a stability case flagged
' for slope use. Each routine names the code, picks a general code mode and calls ResetCases(1)
' before writing S(0) and then S(1) field by field. The levels differ mainly in the strength-case
' action factors (1.375, 1.25, 1.125) and in the stability-case general minimum slope factor
' (1.35, 1.3, 1.25). Several fields are copied from fields set earlier in the same case, so the
' order of assignments matters.
Option Explicit On
Option Strict On
Partial Module MOD_SoilCodes

#Region "EXISTING CODES"


#Region "CHINA"
    ''' <summary>
    ''' Builds the Level 1 set into S1. ByRef lets the caller's variable receive the changes even if
    ''' General_SoilCode is a value type. Case 0 points at case 1 through SlopeLinkCase, so both
    ''' must be written here.
    ''' </summary>
    Public Sub Set_Default_CHINA_Combs_Level1(ByRef S1 As General_SoilCode)

        ' PF is created only to call SetDefaultEC7 on S1.PileR, and PF itself is never stored in
        ' S1.
        Dim PF As New PileResistanceFactors(0)

        S1.Name = "CN-Level 1"

        S1.HasGeneralCodeMode = True
        ' Level 1 picks AASHTO_2010_ServiceIV, while Level 2 and Level 3 pick CANADIAN_CASE_1 and
        ' CANADIAN_CASE_2.
        S1.GeneralCodeMode = AASHTO_2010_ServiceIV

        ' This must run before any S(i) write, and the routine then writes indices 0 and 1, so it
        ' relies on this call leaving both slots in place.
        S1.ResetCases(1)
        Dim i As Integer = 0
        S1.S(i).Name = "STR-Lev. 1"
        S1.S(i).Description = "Strength"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0

        ' Strength-case action factors F_LP, F_LV, F_WaterDR and F_DriveEarth are all 1.375 at
        ' Level 1. They step down by 0.125 per level, to 1.25 at Level 2 and 1.125 at Level 3,
        ' while the material factors stay at 1.
        S1.S(i).F_LP = 1.375
        S1.S(i).F_LV = 1.375
        S1.S(i).F_ANCH_P = 1
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1


        ' F_gDSTAB is 1.05 in every case of all three levels, whereas F_gSTAB and the hydraulic
        ' factors stay at 1.
        S1.S(i).F_gDSTAB = 1.05
        S1.S(i).F_gSTAB = 1
        S1.S(i).F_RES = 1
        S1.S(i).F_WaterDR = 1.375
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

        S1.S(i).F_DriveEarth = 1.375
        S1.S(i).UseGlobalMultiplierInParatie = True
        S1.S(i).UseGlobalMultiplierInLEM = True
        S1.S(i).FS_EffectActionsLEM = S1.S(i).F_DriveEarth

        ' In every case here F_LPfavor is 1 while F_LVfavor is 0.
        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        S1.S(i).F_Qskin = S1.S(i).F_Su

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin


        ' These calls act on S1 and S1.PileR, not on S(i), so the pile resistance table belongs to
        ' the whole code. The stability block repeats them on the same object.
        S1.RedimPileResistanceCases(2, 2)
        PF.SetDefaultEC7(S1.PileR)
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 0

        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(i).F_Sliding = 1

        ' The Level 1 strength case has UseInSlope False, whereas the Level 2 and Level 3 strength
        ' cases set it True. Every stability case sets both flags True.
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False

        'nail

        S1.S(i).F_FrNailM = 1
        S1.S(i).F_CnailM = 1
        S1.S(i).F_SuNailM = 1
        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        S1.S(i).F_QskinNails = S1.S(i).F_Qskin
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1

        S1.S(i).LinkCaseToSpecificSlopeCase = True
        S1.S(i).SlopeLinkCase = 1 'link to STAB case

        ' In every level the strength case has HasFSslopeRequirements False, a general minimum of
        ' 1 and -1 for each other slope category. The stability cases set it True with a higher
        ' general minimum.
        S1.S(i).HasFSslopeRequirements = False '' uses Slope lookup table
        S1.S(i).FS_SlopeMinRequired_0General = 1
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(i).DivideRatEnd = False


        ' The facing factors are 1.35, with 1.5 for the permanent value, in every case except the
        ' Level 3 stability case, which uses 1 for both.
        S1.S(i).FS_STR_SoilNailFacing = 1.35

        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5


        S1.S(i).DoNotUseNetWaterMethod = True

        ' Only this case is passed, so MSE defaults are applied case by case; every call here
        ' passes False.
        Set_MSE_DefaultParameters(S1.S(i), False)

        S1.S(i).LinkCaseToSpecificSlopeCase = True
        S1.S(i).SlopeLinkCase = 1

        S1.S(i).HasFSrecommendations = True
        ' The level number passed (1, 2 or 3) matches the routine. This routine sets FS
        ' recommendations only on the strength case.
        S1.S(i).FSrecommend = SetCN_minFSrequirements(1)

        '2----------------------------------------------------------------------------------------------------------------------
        i = 1

        ' Case index 1 writes the same fields as case 0, but with action factors of 1 and with the
        ' requirement carried by a minimum slope factor instead.
        S1.S(i).Name = "STAB.Lev. 1"
        S1.S(i).Description = "Stability"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0

        S1.S(i).F_LP = 1
        S1.S(i).F_LV = 1
        S1.S(i).F_ANCH_P = 1
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1


        S1.S(i).F_gDSTAB = 1.05
        S1.S(i).F_gSTAB = 1
        S1.S(i).F_RES = 1
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

        ' Unlike case 0, this routine sets neither UseGlobalMultiplierInLEM nor
        ' FS_EffectActionsLEM for this case.
        S1.S(i).F_DriveEarth = 1
        S1.S(i).UseGlobalMultiplierInParatie = True

        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        S1.S(i).F_Qskin = S1.S(i).F_Su

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin


        S1.RedimPileResistanceCases(2, 2)
        PF.SetDefaultEC7(S1.PileR)
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 0

        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(i).F_Sliding = 1

        ' With both flags True, this is the slope case that case 0 links to through SlopeLinkCase
        ' 1.
        S1.S(i).UseOnlyInSlope = True
        S1.S(i).UseInSlope = True

        'nail

        S1.S(i).F_FrNailM = 1
        S1.S(i).F_CnailM = 1
        S1.S(i).F_SuNailM = 1
        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        S1.S(i).F_QskinNails = S1.S(i).F_Qskin
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1


        ' The stability case links to no other case; only the strength case points here.
        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        ' The general minimum slope factor drops by 0.05 per level: 1.35 here, 1.3 at Level 2 and
        ' 1.25 at Level 3.
        S1.S(i).HasFSslopeRequirements = True '' uses Slope lookup table
        S1.S(i).FS_SlopeMinRequired_0General = 1.35
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(i).DivideRatEnd = False


        S1.S(i).FS_STR_SoilNailFacing = 1.35

        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5


        S1.S(i).DoNotUseNetWaterMethod = True

        Set_MSE_DefaultParameters(S1.S(i), False)

        ' Only the stability cases set these tieback options, and they use the same 0.5 factor at
        ' every level.
        S1.S(i).UseSlopeFactorForTiebackShear = True
        S1.S(i).SlopeFactorForTiebackShear = 0.5
        S1.S(i).IgnoreNormalTiebackAtWall = True

    End Sub

    ''' <summary>
    ''' Level 2 uses the same two-case layout as Level 1. It differs in its names, in code mode
    ''' CANADIAN_CASE_1, in strength action factors of 1.25 and in a stability general minimum of
    ''' 1.3.
    ''' </summary>
    Public Sub Set_Default_CHINA_Combs_Level2(ByRef S1 As General_SoilCode)

        Dim PF As New PileResistanceFactors(0)

        S1.Name = "CN-Level 2"

        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = CANADIAN_CASE_1


        S1.ResetCases(1)
        Dim i As Integer = 0
        S1.S(i).Name = "STR-Lev. 2"
        S1.S(i).Description = "Strength"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0

        ' F_LP, F_LV, F_WaterDR and F_DriveEarth are 1.25 here. F_DriveEarth then feeds
        ' FS_EffectActionsLEM, so that also becomes 1.25.
        S1.S(i).F_LP = 1.25
        S1.S(i).F_LV = 1.25
        S1.S(i).F_ANCH_P = 1
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1


        S1.S(i).F_gDSTAB = 1.05
        S1.S(i).F_gSTAB = 1
        S1.S(i).F_RES = 1
        S1.S(i).F_WaterDR = 1.25
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

        S1.S(i).F_DriveEarth = 1.25
        S1.S(i).UseGlobalMultiplierInParatie = True
        S1.S(i).UseGlobalMultiplierInLEM = True
        S1.S(i).FS_EffectActionsLEM = S1.S(i).F_DriveEarth

        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        S1.S(i).F_Qskin = S1.S(i).F_Su

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin


        S1.RedimPileResistanceCases(2, 2)
        PF.SetDefaultEC7(S1.PileR)
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 0

        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(i).F_Sliding = 1

        S1.S(i).UseOnlyInSlope = False
        ' Unlike Level 1, this strength case sets UseInSlope True while keeping UseOnlyInSlope
        ' False.
        S1.S(i).UseInSlope = True

        'nail

        S1.S(i).F_FrNailM = 1
        S1.S(i).F_CnailM = 1
        S1.S(i).F_SuNailM = 1
        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        S1.S(i).F_QskinNails = S1.S(i).F_Qskin
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1

        S1.S(i).LinkCaseToSpecificSlopeCase = True
        S1.S(i).SlopeLinkCase = 1 'link to STAB case

        S1.S(i).HasFSslopeRequirements = False '' uses Slope lookup table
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


        S1.S(i).DoNotUseNetWaterMethod = True

        Set_MSE_DefaultParameters(S1.S(i), False)

        S1.S(i).LinkCaseToSpecificSlopeCase = True
        S1.S(i).SlopeLinkCase = 1

        S1.S(i).HasFSrecommendations = True
        ' Passes 2 to get the Level 2 requirement set, and again only on the strength case.
        S1.S(i).FSrecommend = SetCN_minFSrequirements(2)

        '2----------------------------------------------------------------------------------------------------------------------
        i = 1

        ' This stability case is named without a level suffix, unlike "STAB.Lev. 1" and "STAB.Lev.
        ' 3".
        S1.S(i).Name = "STAB."
        S1.S(i).Description = "Stability"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0

        S1.S(i).F_LP = 1
        S1.S(i).F_LV = 1
        S1.S(i).F_ANCH_P = 1
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1


        S1.S(i).F_gDSTAB = 1.05
        S1.S(i).F_gSTAB = 1
        S1.S(i).F_RES = 1
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

        S1.S(i).F_DriveEarth = 1
        S1.S(i).UseGlobalMultiplierInParatie = True

        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        S1.S(i).F_Qskin = S1.S(i).F_Su

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin


        S1.RedimPileResistanceCases(2, 2)
        PF.SetDefaultEC7(S1.PileR)
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 0

        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(i).F_Sliding = 1

        S1.S(i).UseOnlyInSlope = True
        S1.S(i).UseInSlope = True

        'nail

        S1.S(i).F_FrNailM = 1
        S1.S(i).F_CnailM = 1
        S1.S(i).F_SuNailM = 1
        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        S1.S(i).F_QskinNails = S1.S(i).F_Qskin
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1


        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = True '' uses Slope lookup table
        ' At 1.3, the Level 2 general minimum sits between Level 1 (1.35) and Level 3 (1.25).
        S1.S(i).FS_SlopeMinRequired_0General = 1.3
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(i).DivideRatEnd = False


        S1.S(i).FS_STR_SoilNailFacing = 1.35

        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5


        S1.S(i).DoNotUseNetWaterMethod = True


        Set_MSE_DefaultParameters(S1.S(i), False)

        S1.S(i).UseSlopeFactorForTiebackShear = True
        S1.S(i).SlopeFactorForTiebackShear = 0.5
        S1.S(i).IgnoreNormalTiebackAtWall = True

    End Sub

    ''' <summary>
    ''' Level 3 uses code mode CANADIAN_CASE_2, strength action factors of 1.125 and a stability
    ''' minimum of 1.25. Its stability case also differs from the other levels in F_DriveEarth and
    ''' in the nail facing factors.
    ''' </summary>
    Public Sub Set_Default_CHINA_Combs_Level3(ByRef S1 As General_SoilCode)

        Dim PF As New PileResistanceFactors(0)

        S1.Name = "CN-Level 3"

        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = CANADIAN_CASE_2


        S1.ResetCases(1)
        Dim i As Integer = 0
        S1.S(i).Name = "STR-Lev. 3"
        S1.S(i).Description = "Strength"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0

        S1.S(i).F_LP = 1.125
        S1.S(i).F_LV = 1.125
        S1.S(i).F_ANCH_P = 1
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1


        S1.S(i).F_gDSTAB = 1.05
        S1.S(i).F_gSTAB = 1
        S1.S(i).F_RES = 1
        S1.S(i).F_WaterDR = 1.125
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

        S1.S(i).F_DriveEarth = 1.125
        S1.S(i).UseGlobalMultiplierInParatie = True
        S1.S(i).UseGlobalMultiplierInLEM = True
        S1.S(i).FS_EffectActionsLEM = S1.S(i).F_DriveEarth


        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        S1.S(i).F_Qskin = S1.S(i).F_Su

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin


        S1.RedimPileResistanceCases(2, 2)
        PF.SetDefaultEC7(S1.PileR)
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 0

        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(i).F_Sliding = 1

        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = True

        'nail

        S1.S(i).F_FrNailM = 1
        S1.S(i).F_CnailM = 1
        S1.S(i).F_SuNailM = 1
        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        S1.S(i).F_QskinNails = S1.S(i).F_Qskin
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1

        S1.S(i).LinkCaseToSpecificSlopeCase = True
        S1.S(i).SlopeLinkCase = 1 'link to STAB case

        S1.S(i).HasFSslopeRequirements = False '' uses Slope lookup table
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

        S1.S(i).DoNotUseNetWaterMethod = True

        Set_MSE_DefaultParameters(S1.S(i), False)

        S1.S(i).LinkCaseToSpecificSlopeCase = True
        S1.S(i).SlopeLinkCase = 1

        S1.S(i).HasFSrecommendations = True
        ' Passes 3 to get the Level 3 requirement set, matching this routine.
        S1.S(i).FSrecommend = SetCN_minFSrequirements(3)

        '2----------------------------------------------------------------------------------------------------------------------
        i = 1

        S1.S(i).Name = "STAB.Lev. 3"
        S1.S(i).Description = "Stability"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0

        S1.S(i).F_LP = 1
        S1.S(i).F_LV = 1
        S1.S(i).F_ANCH_P = 1
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1


        S1.S(i).F_gDSTAB = 1.05
        S1.S(i).F_gSTAB = 1
        S1.S(i).F_RES = 1
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

        ' Only the Level 3 stability case raises F_DriveEarth above 1, to 1.1; the other stability
        ' cases keep 1.
        S1.S(i).F_DriveEarth = 1.1
        S1.S(i).UseGlobalMultiplierInParatie = True

        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        S1.S(i).F_Qskin = S1.S(i).F_Su

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin


        S1.RedimPileResistanceCases(2, 2)
        PF.SetDefaultEC7(S1.PileR)
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 0

        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(i).F_Sliding = 1

        S1.S(i).UseOnlyInSlope = True
        S1.S(i).UseInSlope = True

        'nail

        S1.S(i).F_FrNailM = 1
        S1.S(i).F_CnailM = 1
        S1.S(i).F_SuNailM = 1
        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        S1.S(i).F_QskinNails = S1.S(i).F_Qskin
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = True '' uses Slope lookup table
        ' At 1.25, this completes the 1.35 / 1.3 / 1.25 sequence of stability minimums across the
        ' three levels.
        S1.S(i).FS_SlopeMinRequired_0General = 1.25
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(i).DivideRatEnd = False


        ' Both facing factors are 1 here, unlike the 1.35 and 1.5 used by every other case.
        S1.S(i).FS_STR_SoilNailFacing = 1

        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1


        S1.S(i).DoNotUseNetWaterMethod = True


        Set_MSE_DefaultParameters(S1.S(i), False)

        ' The tieback settings match the other stability cases, so the only Level 3 stability
        ' differences are F_DriveEarth, the minimum slope factor and the facing factors.
        S1.S(i).UseSlopeFactorForTiebackShear = True
        S1.S(i).SlopeFactorForTiebackShear = 0.5
        S1.S(i).IgnoreNormalTiebackAtWall = True

    End Sub

#End Region

#End Region

End Module
