' Fills a caller-supplied General_SoilCode in place with a crane-load variant of a Canadian 2018
' code: seven load cases, one service case and six LRFD cases, each with a full set of partial
' factors. Code-level settings (name, general code mode, pile resistance tables) are written
' first. Each case block then assigns its fields explicitly and calls shared helpers, whose
' position in the block decides which values win on shared fields. A running index i links the
' blocks and the closing loop, so the blocks must stay in order.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Rebar
Imports HelixPile.ModuleHelix_v5
Imports HelixPile.ModuleHelix_v5.PubLic_HELIX

Partial Module MOD_SoilCodes

    ''' <summary>
    ''' S1 is passed ByRef and changed in place. It ends with seven cases at indices 0 to 6 and the
    ''' code-level flags set. An empty OverWriteName, the default, keeps the fixed name below.
    ''' </summary>
    Public Sub Set_Canadian_2018_WitCranes(ByRef S1 As General_SoilCode, Optional OverWriteName As String = "")

        ' The blocks below write S(0) through S(6), seven entries, so the case array prepared here
        ' must accept index 6. Adding a case block means raising this argument as well.
        S1.ResetCases(6)
        ' i starts one below the first index because every block increments it before writing. The
        ' service block therefore lands at S(0) and the last crane block at S(6).
        Dim i As Integer = -1

        S1.HasGeneralCodeMode = True
        ' The code-level mode is fixed to CANADIAN_CASE_4 whichever case is being evaluated. Each
        ' case still gets its own constant through SetCanadianCaseFactors further down.
        S1.GeneralCodeMode = CANADIAN_CASE_4

        S1.Name = "CAN NR24-28-2018 (Cranes)"
        ' Only a non-empty override replaces the fixed name. Passing "" leaves "CAN NR24-28-2018
        ' (Cranes)".
        If OverWriteName <> "" Then S1.Name = OverWriteName

        ' The resistance-case table is redimensioned before any defaults are written into S1.PileR
        ' on the next lines.
        S1.RedimPileResistanceCases(2, 2)
        Dim P As PileResistanceFactors
        ' P is a local that is not stored anywhere. It serves only as the object whose
        ' SetDefaultServiceUSA call writes into S1.PileR.
        P = New PileResistanceFactors(0)
        P.SetDefaultServiceUSA(S1.PileR)
        S1.HasAASHTOdefs = True

        ' Service case, index 0.
        i = i + 1
        S1.S(i).Name = "Service"
        S1.S(i).Description = "Service case"
        ' The helper runs before the explicit assignments that follow. Any field it sets that is
        ' also assigned below ends up with the value written below.
        SetAASHTOcaseFactors(S1.S(i), 8, False)
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 1.0
        S1.S(i).F_LP = 1.0
        S1.S(i).F_LV = 1.0
        S1.S(i).F_ANCH_P = 1.0
        S1.S(i).F_ANCH_T = 1.0
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.0
        S1.S(i).F_gSTAB = 1.0
        S1.S(i).F_RES = 1.0
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

        S1.S(i).F_DriveEarth = 1
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 1
        S1.S(i).UseWallFS = False

        S1.S(i).AllowFSgeoUSER = True
        ' This is the only case flagged as service. All six crane cases set IsService to False.
        S1.S(i).IsService = True
        S1.S(i).F_Qskin = 1.0
        ' Nail skin factors here are 2.0 and 1.8, compared with 1.54 and 1.39 in every crane case.
        S1.S(i).F_QskinNails = 2.0

        S1.S(i).F_QskinNailsTests = 1.8

        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.00
        S1.S(i).F_Sliding = 1.0
        ' This copies the bearing factor assigned just above, so it has to stay after the
        ' F_Bearing line. In the crane cases the same line picks up 1.818.
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing

        S1.S(i).UseOnlyInSlope = False
        ' The service case is the only one used in slope analysis and the only one with slope
        ' minimums enabled. Every crane case sets both UseInSlope and HasFSslopeRequirements to
        ' False.
        S1.S(i).UseInSlope = True
        S1.S(i).UseFS_STR_Nails = True
        ' The structural nail factor of 2.0 is switched on only here. The crane cases turn
        ' UseFS_STR_Nails off and leave FS_STR_NAILS at 1.0.
        S1.S(i).FS_STR_NAILS = 2.0
        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1.0
        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1.0

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = True
        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = 1.2
        ' Both values are rounded to three places. 1 / 0.75 = 1.3333… gives 1.333, and 1 / 0.65 =
        ' 1.53846… gives 1.538 on the next line.
        S1.S(i).FS_SlopeMinRequired_2Temporary = Math.Round(1 / 0.75, 3)
        S1.S(i).FS_SlopeMinRequired_3Permanent = Math.Round(1 / 0.65, 3)
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = 1.1

        S1.S(i).DivideRatEnd = False
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5
        ' The MSE helper runs after the nail-facing fields and before the gravity-wall block. On
        ' any field it shares with either group, the later assignment wins.
        Set_MSE_DefaultParameters(S1.S(i), True)

        ' Custom gravity-wall factors are off for service, and all four values stay at 1.0. The
        ' crane cases switch them on with 1.25, 0.9, 1.35 and 1.0.
        S1.S(i).UseCustomGravityWallFactors = False
        S1.S(i).F_gWall_Bearing = 1.0
        S1.S(i).F_gWall_Sliding = 1.0
        S1.S(i).F_gBackFill_Bearing = 1.0    'for stress from fill itself
        S1.S(i).F_gBackFill_Sliding = 1.0    'sliding of F = W*F_gBackFill_Sliding * tan(PHI1) on base


        ' This sets up the code-level PileR_AASHTO table rather than a single case. Its position
        ' between blocks does not depend on i.
        Call SetUpCanadian_NBCC_PileResistanceFactors_2005(S1.PileR_AASHTO)

        ' Crane case 1, index 1. Cases 1 to 3 share F_EQ = 0 and F_RES = 1.33, and they differ in
        ' the live and lateral factors.
        i = i + 1
        S1.S(i).Name = "1-Cranes"
        S1.S(i).Description = "LRFD Cranes"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0
        ' Case 1 is the only crane case with F_LP = 1.0 and F_LPfavor = 0.9. Cases 2 to 6 use 1.35
        ' and 1.0.
        S1.S(i).F_LP = 1.0
        S1.S(i).F_LV = 1.75
        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.0
        S1.S(i).F_gSTAB = 1.0
        S1.S(i).F_RES = 1.33
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

        S1.S(i).F_DriveEarth = 1.35
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 0.9
        ' F_LVfavor is 0 in every crane case, against 1 in service.
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = False

        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 1.54

        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing

        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0
        ' Custom drive factors are active in every crane case: 1.5 active and 1.35 at rest. In
        ' service both are 1.0 with the switches off.
        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False
        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        ' The -1 entries are written while HasFSslopeRequirements is False.
        ' FS_SlopeMinRequired_0General alone keeps 1.0.
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(i).DivideRatEnd = False
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(i), True)

        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35    'for stress from fill itself
        S1.S(i).F_gBackFill_Sliding = 1.0    'sliding of F = W*F_gBackFill_Sliding * tan(PHI1) on base
        ' SetCanadianCaseFactors is the last call in each crane block. Any field it writes
        ' overrides the explicit value assigned earlier in the block.
        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_1_CRANE)

        i = i + 1
        ' Crane case 2, index 2. Its explicit values match case 1 except F_LP = 1.35 and F_LPfavor
        ' = 1.0.
        S1.S(i).Name = "2-Cranes"
        S1.S(i).Description = "LRFD cranes"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0
        S1.S(i).F_LP = 1.35
        S1.S(i).F_LV = 1.75
        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.0
        S1.S(i).F_gSTAB = 1.0
        S1.S(i).F_RES = 1.33
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

        S1.S(i).F_DriveEarth = 1.35
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = False

        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing

        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0
        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False
        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(i).DivideRatEnd = False
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(i), True)

        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35    'for stress from fill itself
        S1.S(i).F_gBackFill_Sliding = 1.0    'sliding of F = W*F_gBackFill_Sliding * tan(PHI1) on base
        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_2_CRANE)

        i = i + 1
        ' Crane case 3, index 3. It matches case 2 except F_LV, which drops from 1.75 to 1.35.
        S1.S(i).Name = "3-Cranes"
        S1.S(i).Description = "LRFD Cranes"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0
        S1.S(i).F_LP = 1.35
        S1.S(i).F_LV = 1.35
        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.0
        S1.S(i).F_gSTAB = 1.0
        S1.S(i).F_RES = 1.33
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

        S1.S(i).F_DriveEarth = 1.35
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = False

        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing

        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0
        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False
        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(i).DivideRatEnd = False
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(i), True)

        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35    'for stress from fill itself
        S1.S(i).F_gBackFill_Sliding = 1.0    'sliding of F = W*F_gBackFill_Sliding * tan(PHI1) on base
        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_3_CRANE)

        i = i + 1
        ' Crane case 4, index 4. F_EQ becomes 1, F_LV drops to 0.5 and F_RES falls from 1.33 to
        ' 1.0.
        S1.S(i).Name = "4-Cranes"
        S1.S(i).Description = "LRFD cranes"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 1
        S1.S(i).F_LP = 1.35
        S1.S(i).F_LV = 0.5
        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.0
        S1.S(i).F_gSTAB = 1.0
        S1.S(i).F_RES = 1.0
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

        S1.S(i).F_DriveEarth = 1.35
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = False

        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing

        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0
        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False
        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(i).DivideRatEnd = False
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(i), True)

        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35    'for stress from fill itself
        S1.S(i).F_gBackFill_Sliding = 1.0    'sliding of F = W*F_gBackFill_Sliding * tan(PHI1) on base
        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_4_CRANE)


        i = i + 1
        ' Crane case 5, index 5. Its explicit factors are identical to case 4. It differs only in
        ' name, description and the constant passed to SetCanadianCaseFactors.
        S1.S(i).Name = "5-Cranes"
        S1.S(i).Description = "LRFD Cranes"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 1
        S1.S(i).F_LP = 1.35
        S1.S(i).F_LV = 0.5
        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.0
        S1.S(i).F_gSTAB = 1.0
        S1.S(i).F_RES = 1.0
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

        S1.S(i).F_DriveEarth = 1.35
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = False

        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing

        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0
        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False
        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(i).DivideRatEnd = False
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(i), True)

        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35    'for stress from fill itself
        S1.S(i).F_gBackFill_Sliding = 1.0    'sliding of F = W*F_gBackFill_Sliding * tan(PHI1) on base
        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_5_CRANE)


        i = i + 1
        ' Case 6, index 6. Its explicit factors again equal cases 4 and 5, so its behaviour
        ' differs only through CANADIAN_CASE_6_CRANE.
        S1.S(i).Name = "Case 6 (EQ)"
        S1.S(i).Description = "Seismic with crane"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 1
        S1.S(i).F_LP = 1.35
        S1.S(i).F_LV = 0.5
        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.0
        S1.S(i).F_gSTAB = 1.0
        S1.S(i).F_RES = 1.0
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1.0
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

        S1.S(i).F_DriveEarth = 1.35
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = False

        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1.0
        S1.S(i).F_FrNailM = 1.0
        S1.S(i).F_SuNailM = 1.0
        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing

        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0
        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False
        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(i).DivideRatEnd = False
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(i), True)

        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35    'for stress from fill itself
        S1.S(i).F_gBackFill_Sliding = 1.0    'sliding of F = W*F_gBackFill_Sliding * tan(PHI1) on base
        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_6_CRANE)

        'set extended definitions for all cases by default
        Dim k As Integer
        ' The loop ends at i, which is 6 at this point, so it covers the service case and all six
        ' crane cases. It runs after every helper call, so these three fields always end with the
        ' values set here.
        For k = 0 To i
            S1.S(k).UseExtendedAASHTOdefinitions = True
            ' The non-redundant pile option is disabled and its factor set to 1.0 for every case.
            S1.S(k).HasAdditionalPHIforNonRedundantPiles = False
            S1.S(k).PHI_NON_REDUNDANT_PILES = 1.0
        Next

    End Sub

End Module
