' Fills a General_SoilCode with preset partial-factor cases for three variants: a standard
' two-case set, an accidental two-case set, and a three-case set that joins the standard pair with
' one accidental case. Each preset first calls ResetCases with the highest case index it fills (1,
' 1 and 2). It then sets the code's name and mode and writes the factors and flags of each case in
' turn. Pile resistance tables are resized and filled once per preset, among the fields of case 0,
' and Set_MSE_DefaultParameters closes every case. Several fields are copies of others taken at
' the moment of assignment, so statement order within a case matters.
Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Standard preset. Case 0 raises the actions (permanent 1.35, variable 1.5, driving earth and
    ''' water 1.35) and keeps unit strength factors. Case 1 keeps permanent actions at 1.0 and
    ''' raises the strength factors instead.
    ''' </summary>
    Public Sub Set_BS_EC7_Standard(ByRef S1 As General_SoilCode)

        ' The reset runs before any case field is written, so none of the values set below are
        ' cleared by it.
        S1.ResetCases(1)

        S1.Name = "BSEN 1997-1"
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = 0

        ' While i is 0, S(i) and S(0) name the same case, so the mixed indexing in this block all
        ' lands in case 0. The switch to i = 1 must stay after the last case-0 line, or those S(i)
        ' writes would move into case 1.
        Dim i As Integer = 0

        S1.S(0).Name = "DA-1, Comb. 1: A1 + M1 + R1"

        S1.S(0).Description = "STR case 1 for Eurocode 7, 1997)"

        S1.S(0).F_C = 1.0
        S1.S(0).F_Fr = 1.0
        S1.S(0).F_Su = 1.0
        ' F_EQ is 0.0 in every case of all three presets.
        S1.S(0).F_EQ = 0.0
        S1.S(0).F_LP = 1.35
        S1.S(0).F_LV = 1.5
        S1.S(0).F_ANCH_P = 1.1
        S1.S(0).F_ANCH_T = 1.1
        S1.S(0).F_Wall = 1.0
        S1.S(0).F_gDSTAB = 1.1
        S1.S(0).F_gSTAB = 0.9  'Eq. 7.1
        S1.S(0).F_RES = 1.0
        S1.S(0).F_WaterDR = 1.35
        S1.S(0).F_WaterRES = 1.0
        S1.S(0).F_HYDgDST = 1.35
        S1.S(0).F_HYDgSTAB = 0.9

        S1.S(0).F_DriveEarth = 1.35

        S1.S(0).UseGlobalMultiplierInParatie = True

        S1.S(0).F_LPfavor = 1.0
        S1.S(0).F_LVfavor = 0.0

        S1.S(0).UseWallFS = True

        S1.S(0).AllowFSgeoUSER = True

        ' IsService is False in every case this module defines.
        S1.S(0).IsService = False

        ' F_Qskin copies F_Su as it stands here (1.0), and F_QskinNails then copies F_Qskin. F_Su
        ' must already be set, and a later change to F_Su will not carry over.
        S1.S(0).F_Qskin = S1.S(0).F_Su
        S1.S(0).F_QskinNails = S1.S(0).F_Qskin

        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        ' The pile resistance store is resized before SetDefaultEC7 fills S1.PileR. The
        ' PileResistanceFactors object is a local created only to make that call.
        S1.RedimPileResistanceCases(2, 2)

        Dim fr As New PileResistanceFactors(0)

        fr.SetDefaultEC7(S1.PileR)

        ' RcombPiles and RcombHelical are 0 for the first case and 3 for every later case in all
        ' three presets.
        S1.S(0).RcombPiles = 0 'EC7-1 Standard
        S1.S(0).RcombHelical = 0

        S1.S(0).F_Slope = 1.0
        S1.S(0).F_Bearing = 1.0
        S1.S(0).F_BearingMSE = 1.0
        S1.S(0).F_Sliding = 1.0

        S1.S(0).UseOnlyInSlope = False
        S1.S(0).UseInSlope = True

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1.0

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1.0

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = True

        ' Only the general slope minimum gets a positive value, 1.0. The five other categories are
        ' set to -1.0, and every case in this module uses this same pattern.
        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(i).DivideRatEnd = False

        ' Facing factors here are 1.35 and 1.5 for permanent. The accidental cases use 1.1, with a
        ' permanent value of 1.25 or 1.1.
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5

        ' Called last for each case, after its other fields, with i pointing at the case just
        ' filled.
        Set_MSE_DefaultParameters(S1.S(i), False)

        ' Every line from here on indexes S(i), so this one assignment redirects all following
        ' writes to case 1.
        i = 1

        ' Case 1 is given no Description here, unlike case 0.
        S1.S(i).Name = "DA-1, Comb. 2: A2 + M2 + R1"

        ' The factoring shifts from actions to strengths: F_LP drops to 1.0 and F_LV to 1.3. The
        ' cohesion, friction and undrained factors rise to 1.25, 1.25 and 1.4.
        S1.S(i).F_C = 1.25
        S1.S(i).F_Fr = 1.25
        S1.S(i).F_Su = 1.4
        S1.S(i).F_EQ = 0.0
        S1.S(i).F_LP = 1.0
        S1.S(i).F_LV = 1.3
        S1.S(i).F_ANCH_P = 1.1
        S1.S(i).F_ANCH_T = 1.1
        S1.S(i).F_Wall = 1.0
        S1.S(i).F_gDSTAB = 1.1
        S1.S(i).F_gSTAB = 0.9 'Eq. 7.2
        S1.S(i).F_RES = 1.0
        S1.S(i).F_WaterDR = 1.0
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1.35
        S1.S(i).F_HYDgSTAB = 0.9

        S1.S(i).F_DriveEarth = 1.0

        ' Only case 0 of each preset sets UseGlobalMultiplierInParatie to True.
        S1.S(i).UseGlobalMultiplierInParatie = False

        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0

        S1.S(i).UseWallFS = True
        ' AllowFSgeoUSER is True only in case 0 of this preset and of the accidental one. Every
        ' other case, including all cases of the anchors preset, sets it False.
        S1.S(i).AllowFSgeoUSER = False

        S1.S(i).IsService = False

        ' F_Qskin is a literal here rather than a copy of F_Su. Both are 1.4, but changing F_Su
        ' alone would now leave the skin factor behind.
        S1.S(i).F_Qskin = 1.4
        ' Nail material factors are set apart from the soil ones. Friction is 1.35 and cohesion
        ' 1.7, against 1.25 for the soil, while F_SuNailM matches F_Su at 1.4.
        S1.S(i).F_FrNailM = 1.35
        S1.S(i).F_CnailM = 1.7
        S1.S(i).F_SuNailM = 1.4
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0


        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).RcombPiles = 3 'EC7-1 Standard
        S1.S(i).RcombHelical = 3

        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.0
        S1.S(i).F_BearingMSE = 1.0
        S1.S(i).F_Sliding = 1.0

        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = True

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1.0

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1.0

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = True

        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5


        Set_MSE_DefaultParameters(S1.S(i), False)

    End Sub

    ''' <summary>
    ''' Accidental preset, with the same two-case layout and flags as the standard one. Actions stay
    ''' at 1.0 in both cases (F_LP, F_LV, F_DriveEarth, F_WaterDR, F_HYDgDST), and case 1 uses
    ''' milder strength factors of 1.12, 1.12 and 1.18.
    ''' </summary>
    Public Sub Set_BS_EC7_Accidental(ByRef S1 As General_SoilCode)

        S1.ResetCases(1)

        S1.Name = "BSEN-1997-1-Accidental"

        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = 0

        Dim i As Integer = 0

        S1.S(0).Name = "DA1C1-Accidental: A1+M1+R1"
        S1.S(0).Description = "STR case 1 for Eurocode 7, 1997)"

        S1.S(0).F_C = 1.0
        S1.S(0).F_Fr = 1.0
        S1.S(0).F_Su = 1.0
        S1.S(0).F_EQ = 0.0
        S1.S(0).F_LP = 1.0
        S1.S(0).F_LV = 1.0
        S1.S(0).F_ANCH_P = 1.1
        S1.S(0).F_ANCH_T = 1.1
        S1.S(0).F_Wall = 1.0
        S1.S(0).F_gDSTAB = 1.1
        S1.S(0).F_gSTAB = 0.9
        S1.S(0).F_RES = 1.0
        S1.S(0).F_WaterDR = 1.0
        S1.S(0).F_WaterRES = 1.0
        S1.S(0).F_HYDgDST = 1.0
        S1.S(0).F_HYDgSTAB = 0.9
        S1.S(0).F_DriveEarth = 1.0

        S1.S(0).UseGlobalMultiplierInParatie = True

        S1.S(0).F_LPfavor = 1.0
        S1.S(0).F_LVfavor = 0.0

        S1.S(0).UseWallFS = True

        S1.S(0).AllowFSgeoUSER = True

        S1.S(0).IsService = False

        S1.S(0).F_Qskin = S1.S(0).F_Su
        S1.S(0).F_QskinNails = S1.S(0).F_Qskin

        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.RedimPileResistanceCases(2, 2)
        Dim fr As New PileResistanceFactors(0)
        ' Piles get unit resistance values through SetDefaultUnityValues, where the other two
        ' presets call SetDefaultEC7. The resize before it is the same (2, 2).
        fr.SetDefaultUnityValues(S1.PileR)

        S1.S(0).RcombPiles = 0
        S1.S(0).RcombHelical = 0

        S1.S(0).F_Slope = 1.0
        S1.S(0).F_Bearing = 1.0
        ' F_BearingMSE copies F_Bearing instead of taking a literal, so it depends on the line
        ' above having run first. With i = 0 both refer to case 0, giving 1.0.
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(0).F_Sliding = 1.0

        S1.S(0).UseOnlyInSlope = False
        S1.S(0).UseInSlope = True

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1.0

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1.0

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = True

        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(i).DivideRatEnd = False

        ' Case 0 uses 1.1 temporary and 1.25 permanent for facing, both below the standard 1.35
        ' and 1.5.
        S1.S(i).FS_STR_SoilNailFacing = 1.1
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.25

        Set_MSE_DefaultParameters(S1.S(i), False)

        i = 1

        S1.S(i).Name = "DA1C2-Accidental: A2+M3+R1"

        S1.S(i).F_C = 1.12
        S1.S(i).F_Fr = 1.12
        S1.S(i).F_Su = 1.18
        S1.S(i).F_EQ = 0.0
        S1.S(i).F_LP = 1.0
        S1.S(i).F_LV = 1.0
        S1.S(i).F_ANCH_P = 1.1
        S1.S(i).F_ANCH_T = 1.1
        S1.S(i).F_Wall = 1.0
        S1.S(i).F_gDSTAB = 1.1
        S1.S(i).F_gSTAB = 0.9
        S1.S(i).F_RES = 1.0
        S1.S(i).F_WaterDR = 1.0
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1.0
        S1.S(i).F_HYDgSTAB = 0.9
        S1.S(i).F_DriveEarth = 1.0

        S1.S(i).UseGlobalMultiplierInParatie = False

        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0


        S1.S(i).UseWallFS = True

        S1.S(i).AllowFSgeoUSER = False

        S1.S(i).IsService = False

        ' As in the standard case 1, F_Qskin and F_SuNailM equal F_Su (1.18), and the nail
        ' friction and cohesion factors equal the soil ones (1.12).
        S1.S(i).F_Qskin = 1.18
        S1.S(i).F_FrNailM = 1.12
        S1.S(i).F_CnailM = 1.12
        S1.S(i).F_SuNailM = 1.18
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).RcombPiles = 3
        S1.S(i).RcombHelical = 3

        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.0
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(i).F_Sliding = 1.0

        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = True

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1.0

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1.0

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = True

        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.1
        S1.S(i).UseFS_STR_SoinNailFacing = True
        ' Case 1 uses 1.1 for both facing factors, so the permanent value no longer exceeds the
        ' temporary one.
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.1

        Set_MSE_DefaultParameters(S1.S(i), False)

    End Sub


    ''' <summary>
    ''' Anchors preset with three cases: cases 0 and 1 carry the standard factors, and case 2
    ''' matches case 1 of the accidental preset. ResetCases receives 2 because index 2 is filled.
    ''' </summary>
    Public Sub Set_BS_EC7_Standard_UpdatedGroundAnchors(ByRef S1 As General_SoilCode)

        S1.ResetCases(2)

        S1.Name = "BSEN 1997-1 (M=1 Anchors)"
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = 0

        Dim i As Integer = 0

        S1.S(0).Name = "DA-1, Comb. 1: A1 + M1 + R1"

        S1.S(0).Description = "STR case 1 for Eurocode 7, 1997)"

        S1.S(0).F_C = 1.0
        S1.S(0).F_Fr = 1.0
        S1.S(0).F_Su = 1.0
        S1.S(0).F_EQ = 0.0
        S1.S(0).F_LP = 1.35
        S1.S(0).F_LV = 1.5
        S1.S(0).F_ANCH_P = 1.1
        S1.S(0).F_ANCH_T = 1.1
        S1.S(0).F_Wall = 1.0
        S1.S(0).F_gDSTAB = 1.1
        S1.S(0).F_gSTAB = 0.9  'Eq. 7.1
        S1.S(0).F_RES = 1.0
        S1.S(0).F_WaterDR = 1.35
        S1.S(0).F_WaterRES = 1.0
        S1.S(0).F_HYDgDST = 1.35
        S1.S(0).F_HYDgSTAB = 0.9

        S1.S(0).F_DriveEarth = 1.35

        S1.S(0).UseGlobalMultiplierInParatie = True

        S1.S(0).F_LPfavor = 1.0
        S1.S(0).F_LVfavor = 0.0

        S1.S(0).UseWallFS = True

        ' Unlike the standard preset, case 0 here also clears AllowFSgeoUSER.
        S1.S(0).AllowFSgeoUSER = False

        S1.S(0).IsService = False

        ' F_Qskin is written as 1.0 instead of copied from F_Su. The two agree here only because
        ' F_Su is also 1.0.
        S1.S(0).F_Qskin = 1.0
        S1.S(0).F_QskinNails = S1.S(0).F_Qskin

        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        ' Pile resistance setup is identical to the standard preset: resized to (2, 2), then
        ' filled with the EC7 defaults.
        S1.RedimPileResistanceCases(2, 2)

        Dim fr As New PileResistanceFactors(0)

        fr.SetDefaultEC7(S1.PileR)

        S1.S(0).RcombPiles = 0 'EC7-1 Standard
        S1.S(0).RcombHelical = 0

        S1.S(0).F_Slope = 1.0
        S1.S(0).F_Bearing = 1.0
        S1.S(0).F_BearingMSE = 1.0
        S1.S(0).F_Sliding = 1.0

        S1.S(0).UseOnlyInSlope = False
        S1.S(0).UseInSlope = True

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1.0

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1.0

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = True

        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5

        Set_MSE_DefaultParameters(S1.S(i), False)

        i = 1

        S1.S(i).Name = "DA-1, Comb. 2: A2 + M2 + R1"

        S1.S(i).F_C = 1.25
        S1.S(i).F_Fr = 1.25
        S1.S(i).F_Su = 1.4
        S1.S(i).F_EQ = 0.0
        S1.S(i).F_LP = 1.0
        S1.S(i).F_LV = 1.3
        S1.S(i).F_ANCH_P = 1.1
        S1.S(i).F_ANCH_T = 1.1
        S1.S(i).F_Wall = 1.0
        S1.S(i).F_gDSTAB = 1.1
        S1.S(i).F_gSTAB = 0.9 'Eq. 7.2
        S1.S(i).F_RES = 1.0
        S1.S(i).F_WaterDR = 1.0
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1.35
        S1.S(i).F_HYDgSTAB = 0.9

        S1.S(i).F_DriveEarth = 1.0

        S1.S(i).UseGlobalMultiplierInParatie = False

        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0

        S1.S(i).UseWallFS = True
        S1.S(i).AllowFSgeoUSER = False

        S1.S(i).IsService = False

        ' The standard preset uses 1.4 here. In this preset the skin factor stays 1.0 while F_Su
        ' is 1.4, and F_QskinNails copies that 1.0. The nail material factors below are still
        ' raised to 1.35, 1.7 and 1.4.
        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_FrNailM = 1.35
        S1.S(i).F_CnailM = 1.7
        S1.S(i).F_SuNailM = 1.4
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).RcombPiles = 3 'EC7-1 Standard
        S1.S(i).RcombHelical = 3

        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.0
        S1.S(i).F_BearingMSE = 1.0
        S1.S(i).F_Sliding = 1.0

        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = True

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1.0

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1.0

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = True

        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5


        Set_MSE_DefaultParameters(S1.S(i), False)


        ' Index 2 is filled only by this preset. Apart from its Name, every value from here to the
        ' end matches case 1 of Set_BS_EC7_Accidental.
        i = 2

        S1.S(i).Name = "Accidental: A2+M3+R1"

        S1.S(i).F_C = 1.12
        S1.S(i).F_Fr = 1.12
        S1.S(i).F_Su = 1.18
        S1.S(i).F_EQ = 0.0
        S1.S(i).F_LP = 1.0
        S1.S(i).F_LV = 1.0
        S1.S(i).F_ANCH_P = 1.1
        S1.S(i).F_ANCH_T = 1.1
        S1.S(i).F_Wall = 1.0
        S1.S(i).F_gDSTAB = 1.1
        S1.S(i).F_gSTAB = 0.9 'Eq. 7.2
        S1.S(i).F_RES = 1.0
        S1.S(i).F_WaterDR = 1.0
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1.0
        S1.S(i).F_HYDgSTAB = 0.9

        S1.S(i).F_DriveEarth = 1.0

        S1.S(i).UseGlobalMultiplierInParatie = False

        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0


        S1.S(i).UseWallFS = True
        S1.S(i).AllowFSgeoUSER = False

        S1.S(i).IsService = False

        ' The skin and nail factors follow the same rule as the accidental preset: skin and
        ' undrained values equal F_Su (1.18), and friction and cohesion values equal the soil ones
        ' (1.12).
        S1.S(i).F_Qskin = 1.18
        S1.S(i).F_FrNailM = 1.12
        S1.S(i).F_CnailM = 1.12
        S1.S(i).F_SuNailM = 1.18
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).RcombPiles = 3 'EC7-1 Standard
        S1.S(i).RcombHelical = 3

        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.0
        ' Copies F_Bearing from the line above, so the two must stay in this order.
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(i).F_Sliding = 1.0

        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = True

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0

        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1.0

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1.0

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = True

        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0

        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.1
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.1


        ' Runs with i = 2, so it acts on the accidental case only, after all of that case's other
        ' fields are set.
        Set_MSE_DefaultParameters(S1.S(i), False)


    End Sub

End Module
