Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Fills S1 in place. UseExtendedDef decides two things: whether index 8 (Extreme II) is
    ''' written, and whether the strength and extreme cases get the SetAASHTOcaseFactors pass.
    ''' Called with the defaults, the routine writes nine cases, indices 0 to 8, and keeps its
    ''' built-in name.
    ''' </summary>
    Public Sub Set_AASHTO_LRFD9_WITH_WIND_SEPARATE(ByRef S1 As General_SoilCode, Optional OverWriteName As String = "", Optional UseExtendedDef As Boolean = True)
        ' ResetCases runs before any S1.S(i) entry is written. Its argument equals the highest
        ' case index written below: 8 when Extreme II at index 8 is included, 7 otherwise. Keep
        ' this number in step with any case added or removed at the end.
        If UseExtendedDef Then
            S1.ResetCases(8)
        Else
            S1.ResetCases(7)
        End If


        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = 4

        ' The built-in name is always written first and replaced only when OverWriteName is
        ' non-empty, so the default empty argument keeps it.
        S1.Name = "AASHTO LRFD 9 (2020)"
        If OverWriteName <> "" Then S1.Name = OverWriteName

        S1.RedimPileResistanceCases(2, 2)


        ' The local PileResistanceFactors instance is only the object SetDefaultServiceUSA is
        ' called on, and S1.PileR is what it is handed. The AASHTO-specific resistance table goes
        ' separately into S1.PileR_AASHTO through SetUpAASHTO_PileResistanceFactors_9TH.
        Dim pPileR As New PileResistanceFactors(0)
        pPileR.SetDefaultServiceUSA(S1.PileR)
        SetUpAASHTO_PileResistanceFactors_9TH(S1.PileR_AASHTO)

        S1.HasAASHTOdefs = True


        ' Index 0 is the only case with IsService True. Its load and earth-pressure multipliers
        ' are all 1, with F_EQ 0, while the nail skin and nail structural values carry the margins
        ' instead.
        Dim i As Integer = 0 'Service I
        S1.S(i).Name = "Service I"
        S1.S(i).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"
        S1.S(i).F_C = 1 : S1.S(i).F_Fr = 1 : S1.S(i).F_Su = 1 : S1.S(i).F_EQ = 0
        S1.S(i).F_LP = 1 : S1.S(i).F_LV = 1
        S1.S(i).F_ANCH_P = 1 : S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1 : S1.S(i).F_gSTAB = 1 : S1.S(i).F_RES = 1 : S1.S(i).F_WaterDR = 1 : S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1 : S1.S(i).F_HYDgSTAB = 1
        S1.S(i).F_DriveEarth = 1
        ' UseGlobalMultiplierInParatie is False, and UseWallFS is False with AllowFSgeoUSER True,
        ' in every case this routine writes.
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 1
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = True
        ' F_Qskin is 1 in every case. The nail skin values here, 2 and 1.8, are the highest in the
        ' routine; every other case uses 1.54 and 1.39.
        S1.S(i).F_Qskin = 1
        S1.S(i).F_QskinNails = 2 'according to table 5.3 in FHWA0-IF-03-017
        S1.S(i).F_QskinNailsTests = 1.8 'Give lower value for test piles.
        S1.S(i).F_CnailM = 1 : S1.S(i).F_FrNailM = 1 : S1.S(i).F_SuNailM = 1 : S1.S(i).F_PL = 1 : S1.S(i).F_EksB = 1
        ' RcombPiles 0 and RcombHelical 2 are the same in every case written here, as is F_Slope
        ' 1.
        S1.S(i).RcombPiles = 0 : S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1

        S1.S(i).F_Bearing = 1 : S1.S(i).F_Sliding = 1 : S1.S(i).F_BearingMSE = 1

        S1.S(i).UseOnlyInSlope = False

        ' UseInSlope is True only for Service I, which matches its description as the combination
        ' used with slope stability. Every other case sets it False, and UseOnlyInSlope is False
        ' everywhere.
        S1.S(i).UseInSlope = True  'NEW BEHAVIOR
        ' The nail structural check is switched on, with FS 2, only in Service I. The other cases
        ' switch it off and leave FS_STR_NAILS at 1.
        S1.S(i).UseFS_STR_Nails = True
        S1.S(i).FS_STR_NAILS = 2

        ' Custom drive factors are switched off for Service I, so the values of 1 stored for
        ' active and at-rest pressure come with flags that mark them as not custom.
        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1

        S1.S(i).LinkCaseToSpecificSlopeCase = False 'General Requirement Case (Standard)
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = True
        S1.S(i).FS_SlopeMinRequired_0General = 1
        S1.S(i).FS_SlopeMinRequired_1Excavate = 1.2
        ' The two derived minimums are reciprocals rounded to three places: 1/0.75 = 1.3333… is
        ' stored as 1.333, and 1/0.65 = 1.53846… is stored as 1.538.
        S1.S(i).FS_SlopeMinRequired_2Temporary = Math.Round(1.0 / 0.75, 3)
        S1.S(i).FS_SlopeMinRequired_3Permanent = Math.Round(1.0 / 0.65, 3)
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = 1.1


        ' DivideRatEnd is False in every case.
        S1.S(i).DivideRatEnd = False

        ' The soil nail facing values, 1.35 and 1.5 for permanent facing, are switched on and
        ' identical in every case this routine writes.
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5

        ' Each reinforcement type gets a static value and a higher earthquake value: 0.75 and 1.0
        ' for steel strips, 0.65 and 0.85 for steel grids, 0.9 and 1.2 for geosynthetics. The same
        ' six numbers appear in every case.
        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 1.0
            S1.S(i).FS_SteelGrid_Eq = 1.0
            S1.S(i).FS_Geosynthetics_Static = 1.0
            S1.S(i).FS_Geosynthetics_Eq = 1.0
        End If

        S1.S(i).UseCustomGravityWallFactors = False
        S1.S(i).F_gWall_Bearing = 1.0
        S1.S(i).F_gWall_Sliding = 1.0
        S1.S(i).F_gBackFill_Bearing = 1.0
        S1.S(i).F_gBackFill_Sliding = 1.0

        ' Strength Ia and Ib differ only in the permanent load factors: Ia uses F_LP 1 with
        ' F_LPfavor 0.9, and Ib uses 1.35 with 1.0. Every other field they write is the same,
        ' including code 1 passed to SetAASHTOcaseFactors.
        i = 1 'Strength Ia
        S1.S(i).Name = "Strength Ia"
        S1.S(i).Description = "Basic load combination relating to normal use without wind (with min factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
        S1.S(i).F_C = 1 : S1.S(i).F_Fr = 1 : S1.S(i).F_Su = 1 : S1.S(i).F_EQ = 0
        ' F_LV 1.75 appears only in Strength Ia and Ib. Strength II and V use 1.35, Strength III
        ' and IV use 0.0, and both extreme cases use 0.5.
        S1.S(i).F_LP = 1 : S1.S(i).F_LV = 1.75
        ' From Strength Ia onward every case uses F_ANCH_P 1.11, against 1 in Service I.
        S1.S(i).F_ANCH_P = 1.11 : S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        ' F_RES 1.33 and F_DriveEarth 1.35 hold for Strength Ia through Strength V. Both extreme
        ' cases return them to 1.
        S1.S(i).F_gDSTAB = 1 : S1.S(i).F_gSTAB = 1 : S1.S(i).F_RES = 1.33 : S1.S(i).F_WaterDR = 1 : S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1 : S1.S(i).F_HYDgSTAB = 1
        S1.S(i).F_DriveEarth = 1.35
        S1.S(i).UseGlobalMultiplierInParatie = False
        ' F_LPfavor is 0.9 only here. F_LVfavor is 0.0 in every case except Service I, where it is
        ' 1.
        S1.S(i).F_LPfavor = 0.9
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1
        S1.S(i).F_QskinNails = 1.54 'n-dimenzija
        S1.S(i).F_QskinNailsTests = 1.39 'test dimenzija
        S1.S(i).F_CnailM = 1 : S1.S(i).F_FrNailM = 1 : S1.S(i).F_SuNailM = 1 : S1.S(i).F_PL = 1 : S1.S(i).F_EksB = 1
        S1.S(i).RcombPiles = 0 : S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1

        S1.S(i).F_Bearing = 1.818 : S1.S(i).F_Sliding = 1 : S1.S(i).F_BearingMSE = 1.0 / 0.65

        S1.S(i).UseOnlyInSlope = False

        S1.S(i).UseInSlope = False 'NEW BEHAVIOR
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        ' The strength cases switch on custom drive factors of 1.5 for active pressure and 1.35 at
        ' rest. The extreme cases keep the flags on but set both to 1.
        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5

        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False 'General Requirement Case (Standard)
        S1.S(i).SlopeLinkCase = 0

        ' The -1 slope minimums appear only in cases where HasFSslopeRequirements is False.
        ' FS_SlopeMinRequired_0General stays 1 in every case.
        S1.S(i).HasFSslopeRequirements = False 'ZA STRENGTH CASES, KER SE OBICAJNO NE DELA NA SLOPE STABILITY !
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

        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 1.0
            S1.S(i).FS_SteelGrid_Eq = 1.0
            S1.S(i).FS_Geosynthetics_Static = 1.0
            S1.S(i).FS_Geosynthetics_Eq = 1.0
        End If

        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35
        S1.S(i).F_gBackFill_Sliding = 1.0

        ' SetAASHTOcaseFactors runs first and FS_WL and FS_WS are written after it. Whatever that
        ' call assigns to them, the case keeps these later zero values.
        If UseExtendedDef Then
            S1.S(i).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(i), 1, False)
            S1.S(i).FS_WL.SetValues(0.0, 0.0)
            S1.S(i).FS_WS.SetValues(0.0, 0.0)
        End If

        i = 2 'Strength Ib
        S1.S(i).Name = "Strength Ib"    '2020-UPDATE
        S1.S(i).Description = "Basic load combination relating to normal use without wind (with max factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
        S1.S(i).F_C = 1 : S1.S(i).F_Fr = 1 : S1.S(i).F_Su = 1 : S1.S(i).F_EQ = 0
        ' F_LP 1.35 together with F_LPfavor 1.0 is the whole difference from Strength Ia.
        S1.S(i).F_LP = 1.35 : S1.S(i).F_LV = 1.75
        S1.S(i).F_ANCH_P = 1.11 : S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1 : S1.S(i).F_gSTAB = 1 : S1.S(i).F_RES = 1.33 : S1.S(i).F_WaterDR = 1 : S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1 : S1.S(i).F_HYDgSTAB = 1
        S1.S(i).F_DriveEarth = 1.35
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1 : S1.S(i).F_FrNailM = 1 : S1.S(i).F_SuNailM = 1 : S1.S(i).F_PL = 1 : S1.S(i).F_EksB = 1
        S1.S(i).RcombPiles = 0 : S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1

        S1.S(i).F_Bearing = 1.818 : S1.S(i).F_Sliding = 1 : S1.S(i).F_BearingMSE = 1.0 / 0.65

        S1.S(i).UseOnlyInSlope = False

        S1.S(i).UseInSlope = False 'NEW BEHAVIOR
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5

        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False 'General Requirement Case (Standard)
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False 'ZA STRENGTH CASES, KER SE OBICAJNO NE DELA NA SLOPE STABILITY !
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

        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 1.0
            S1.S(i).FS_SteelGrid_Eq = 1.0
            S1.S(i).FS_Geosynthetics_Static = 1.0
            S1.S(i).FS_Geosynthetics_Eq = 1.0
        End If

        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35
        S1.S(i).F_gBackFill_Sliding = 1.0

        If UseExtendedDef Then
            S1.S(i).UseExtendedAASHTOdefinitions = True
            ' Ib reuses code 1, so from this case on the code passed is one less than the case
            ' index: Strength II at index 3 passes 2, and so on up to Extreme II at index 8, which
            ' passes 7. The third argument is False in every call.
            SetAASHTOcaseFactors(S1.S(i), 1, False)
            S1.S(i).FS_WL.SetValues(0.0, 0.0)
            S1.S(i).FS_WS.SetValues(0.0, 0.0)
        End If


        ' Strength II writes the same base values as Strength V, F_LP and F_LV both 1.35. They
        ' differ only in the extended block: II sets FS_WA, while V sets FS_WL and FS_WS.
        i = 3 'Strength II
        S1.S(i).Name = "Strength II"
        S1.S(i).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"
        S1.S(i).F_C = 1 : S1.S(i).F_Fr = 1 : S1.S(i).F_Su = 1 : S1.S(i).F_EQ = 0
        S1.S(i).F_LP = 1.35 : S1.S(i).F_LV = 1.35
        S1.S(i).F_ANCH_P = 1.11 : S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1 : S1.S(i).F_gSTAB = 1 : S1.S(i).F_RES = 1.33 : S1.S(i).F_WaterDR = 1 : S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1 : S1.S(i).F_HYDgSTAB = 1
        S1.S(i).F_DriveEarth = 1.35
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1 : S1.S(i).F_FrNailM = 1 : S1.S(i).F_SuNailM = 1 : S1.S(i).F_PL = 1 : S1.S(i).F_EksB = 1
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).RcombPiles = 0 : S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1

        S1.S(i).F_Bearing = 1.818 : S1.S(i).F_Sliding = 1 : S1.S(i).F_BearingMSE = 1.0 / 0.65

        S1.S(i).UseOnlyInSlope = False

        S1.S(i).UseInSlope = False 'NEW BEHAVIOR
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5

        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False 'General Requirement Case (Standard)
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False 'ZA STRENGTH CASES, KER SE OBICAJNO NE DELA NA SLOPE STABILITY !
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

        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 1.0
            S1.S(i).FS_SteelGrid_Eq = 1.0
            S1.S(i).FS_Geosynthetics_Static = 1.0
            S1.S(i).FS_Geosynthetics_Eq = 1.0
        End If

        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35
        S1.S(i).F_gBackFill_Sliding = 1.0

        If UseExtendedDef Then
            S1.S(i).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(i), 2, False)
            S1.S(i).FS_WL.SetValues(0.0, 0.0)
            S1.S(i).FS_WS.SetValues(0.0, 0.0)
            ' FS_WA is set only for Strength II and Strength IV, both times to (1.0, 1.0). Both
            ' keep FS_WL and FS_WS at zero.
            S1.S(i).FS_WA.SetValues(1.0, 1.0)

            ' Name is written again after SetAASHTOcaseFactors, so the case keeps this name
            ' whatever that call writes to Name. Strength III does the same.
            S1.S(i).Name = "Strength II"
        End If

        ' Strength III and Strength IV write identical base values, with F_LP 1.35 and F_LV 0.0.
        ' Only the extended block tells them apart.
        i = 4 'Strength III
        S1.S(i).Name = "Strength III"
        S1.S(i).Description = " "
        S1.S(i).F_C = 1 : S1.S(i).F_Fr = 1 : S1.S(i).F_Su = 1 : S1.S(i).F_EQ = 0
        S1.S(i).F_LP = 1.35 : S1.S(i).F_LV = 0.0
        S1.S(i).F_ANCH_P = 1.11 : S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1 : S1.S(i).F_gSTAB = 1 : S1.S(i).F_RES = 1.33 : S1.S(i).F_WaterDR = 1 : S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1 : S1.S(i).F_HYDgSTAB = 1
        S1.S(i).F_DriveEarth = 1.35
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1 : S1.S(i).F_FrNailM = 1 : S1.S(i).F_SuNailM = 1 : S1.S(i).F_PL = 1 : S1.S(i).F_EksB = 1
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).RcombPiles = 0 : S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1

        S1.S(i).F_Bearing = 1.818 : S1.S(i).F_Sliding = 1 : S1.S(i).F_BearingMSE = 1.0 / 0.65

        S1.S(i).UseOnlyInSlope = False

        S1.S(i).UseInSlope = False 'NEW BEHAVIOR
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5

        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False 'General Requirement Case (Standard)
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False 'ZA STRENGTH CASES, KER SE OBICAJNO NE DELA NA SLOPE STABILITY !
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

        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 1.0
            S1.S(i).FS_SteelGrid_Eq = 1.0
            S1.S(i).FS_Geosynthetics_Static = 1.0
            S1.S(i).FS_Geosynthetics_Eq = 1.0
        End If

        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35
        S1.S(i).F_gBackFill_Sliding = 1.0

        If UseExtendedDef Then
            S1.S(i).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(i), 3, False)
            S1.S(i).FS_WL.SetValues(0.0, 0.0)
            ' Strength III sets only the first value of FS_WS to 1.0 and leaves FS_WL at zero.
            S1.S(i).FS_WS.SetValues(1.0, 0.0)
            S1.S(i).Name = "Strength III"
        End If

        ' Apart from the name and description, this block matches Strength III up to the extended
        ' step. There it passes code 4 and sets FS_WA instead of FS_WS.
        i = 5 'Strength IV
        S1.S(i).Name = "Strength IV"
        S1.S(i).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"
        S1.S(i).F_C = 1 : S1.S(i).F_Fr = 1 : S1.S(i).F_Su = 1 : S1.S(i).F_EQ = 0
        S1.S(i).F_LP = 1.35 : S1.S(i).F_LV = 0.0
        S1.S(i).F_ANCH_P = 1.11 : S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1 : S1.S(i).F_gSTAB = 1 : S1.S(i).F_RES = 1.33 : S1.S(i).F_WaterDR = 1 : S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1 : S1.S(i).F_HYDgSTAB = 1
        S1.S(i).F_DriveEarth = 1.35
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1 : S1.S(i).F_FrNailM = 1 : S1.S(i).F_SuNailM = 1 : S1.S(i).F_PL = 1 : S1.S(i).F_EksB = 1
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).RcombPiles = 0 : S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1

        S1.S(i).F_Bearing = 1.818 : S1.S(i).F_Sliding = 1 : S1.S(i).F_BearingMSE = 1.0 / 0.65

        S1.S(i).UseOnlyInSlope = False

        S1.S(i).UseInSlope = False 'NEW BEHAVIOR
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5

        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False 'General Requirement Case (Standard)
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False 'ZA STRENGTH CASES, KER SE OBICAJNO NE DELA NA SLOPE STABILITY !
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

        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 1.0
            S1.S(i).FS_SteelGrid_Eq = 1.0
            S1.S(i).FS_Geosynthetics_Static = 1.0
            S1.S(i).FS_Geosynthetics_Eq = 1.0
        End If

        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35
        S1.S(i).F_gBackFill_Sliding = 1.0

        If UseExtendedDef Then
            S1.S(i).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(i), 4, False)
            S1.S(i).FS_WL.SetValues(0.0, 0.0)
            S1.S(i).FS_WS.SetValues(0.0, 0.0)
            S1.S(i).FS_WA.SetValues(1.0, 1.0)
        End If

        ' Strength V repeats the Strength II base values with F_LP and F_LV at 1.35, and passes
        ' code 5.
        i = 6 'Strength V
        S1.S(i).Name = "Strength V"
        S1.S(i).Description = "Load combination relating for wind"
        S1.S(i).F_C = 1 : S1.S(i).F_Fr = 1 : S1.S(i).F_Su = 1 : S1.S(i).F_EQ = 0
        S1.S(i).F_LP = 1.35 : S1.S(i).F_LV = 1.35
        S1.S(i).F_ANCH_P = 1.11 : S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1 : S1.S(i).F_gSTAB = 1 : S1.S(i).F_RES = 1.33 : S1.S(i).F_WaterDR = 1 : S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1 : S1.S(i).F_HYDgSTAB = 1
        S1.S(i).F_DriveEarth = 1.35
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39
        S1.S(i).F_CnailM = 1 : S1.S(i).F_FrNailM = 1 : S1.S(i).F_SuNailM = 1 : S1.S(i).F_PL = 1 : S1.S(i).F_EksB = 1
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).RcombPiles = 0 : S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1

        S1.S(i).F_Bearing = 1.818 : S1.S(i).F_Sliding = 1 : S1.S(i).F_BearingMSE = 1.0 / 0.65

        S1.S(i).UseOnlyInSlope = False

        S1.S(i).UseInSlope = False 'NEW BEHAVIOR
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5

        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False 'General Requirement Case (Standard)
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False 'ZA STRENGTH CASES, KER SE OBICAJNO NE DELA NA SLOPE STABILITY !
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

        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 1.0
            S1.S(i).FS_SteelGrid_Eq = 1.0
            S1.S(i).FS_Geosynthetics_Static = 1.0
            S1.S(i).FS_Geosynthetics_Eq = 1.0
        End If

        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35
        S1.S(i).F_gBackFill_Sliding = 1.0

        If UseExtendedDef Then
            S1.S(i).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(i), 5, False)
            ' Strength V is the only case with a non-zero FS_WL. Both FS_WL and FS_WS get 1.0 as
            ' their first value and 0.0 as their second.
            S1.S(i).FS_WL.SetValues(1.0, 0.0)
            S1.S(i).FS_WS.SetValues(1.0, 0.0)
        End If

        i = 7 'Extreme I

        S1.S(i).Name = "Extreme I"
        S1.S(i).Description = "EQK: Load combination including earthquake, load factor gammaEQ might have to be determined for each project."
        ' F_EQ is 1 only here; every other case writes 0.
        S1.S(i).F_C = 1 : S1.S(i).F_Fr = 1 : S1.S(i).F_Su = 1 : S1.S(i).F_EQ = 1
        S1.S(i).F_LP = 1 : S1.S(i).F_LV = 0.5
        S1.S(i).F_ANCH_P = 1.11 : S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1 : S1.S(i).F_gSTAB = 1 : S1.S(i).F_RES = 1 : S1.S(i).F_WaterDR = 1 : S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1 : S1.S(i).F_HYDgSTAB = 1
        S1.S(i).F_DriveEarth = 1
        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1
        S1.S(i).F_QskinNails = 1.54 'n-dimenzija
        S1.S(i).F_QskinNailsTests = 1.39 'test dimenzija
        S1.S(i).F_CnailM = 1 : S1.S(i).F_FrNailM = 1 : S1.S(i).F_SuNailM = 1 : S1.S(i).F_PL = 1 : S1.S(i).F_EksB = 1
        S1.S(i).RcombPiles = 0 : S1.S(i).RcombHelical = 2
        S1.S(i).F_Slope = 1

        S1.S(i).F_Bearing = 1.818 : S1.S(i).F_Sliding = 1 : S1.S(i).F_BearingMSE = 1.0 / 0.65

        S1.S(i).UseOnlyInSlope = False

        S1.S(i).UseInSlope = False 'NEW BEHAVIOR
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1

        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1

        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1

        S1.S(i).LinkCaseToSpecificSlopeCase = False 'General Requirement Case (Standard)
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False 'ZA STRENGTH CASES, KER SE OBICAJNO NE DELA NA SLOPE STABILITY !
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

        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0
            S1.S(i).FS_SteelStrip_Eq = 1.0
            S1.S(i).FS_SteelGrid_Static = 1.0
            S1.S(i).FS_SteelGrid_Eq = 1.0
            S1.S(i).FS_Geosynthetics_Static = 1.0
            S1.S(i).FS_Geosynthetics_Eq = 1.0
        End If

        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35
        S1.S(i).F_gBackFill_Sliding = 1.0

        If UseExtendedDef Then
            S1.S(i).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(i), 6, False)
            S1.S(i).FS_WL.SetValues(0.0, 0.0)
            S1.S(i).FS_WS.SetValues(0.0, 0.0)
        End If

        ' Index 8 is written under the same UseExtendedDef test that chose 8 for ResetCases, so
        ' the entry exists whenever this block runs. Without it, the routine ends after Extreme I.
        If UseExtendedDef Then
            i = 8 'Extreme II
            S1.S(i).Name = "Extreme II"
            S1.S(i).Description = "Extreme load other than seismic"

            S1.S(i).F_C = 1 : S1.S(i).F_Fr = 1 : S1.S(i).F_Su = 1 : S1.S(i).F_EQ = 0
            S1.S(i).F_LP = 1 : S1.S(i).F_LV = 0.5

            S1.S(i).F_ANCH_P = 1.11 : S1.S(i).F_ANCH_T = 1
            S1.S(i).F_Wall = 1
            S1.S(i).F_gDSTAB = 1 : S1.S(i).F_gSTAB = 1 : S1.S(i).F_RES = 1 : S1.S(i).F_WaterDR = 1 : S1.S(i).F_WaterRES = 1
            S1.S(i).F_HYDgDST = 1 : S1.S(i).F_HYDgSTAB = 1
            S1.S(i).F_DriveEarth = 1
            S1.S(i).UseGlobalMultiplierInParatie = False
            S1.S(i).F_LPfavor = 1.0
            S1.S(i).F_LVfavor = 0.0
            S1.S(i).UseWallFS = False
            S1.S(i).AllowFSgeoUSER = True
            S1.S(i).IsService = False
            S1.S(i).F_Qskin = 1
            S1.S(i).F_QskinNails = 1.54 'n-dimenzija
            S1.S(i).F_QskinNailsTests = 1.39 'test dimenzija
            S1.S(i).F_CnailM = 1 : S1.S(i).F_FrNailM = 1 : S1.S(i).F_SuNailM = 1 : S1.S(i).F_PL = 1 : S1.S(i).F_EksB = 1
            S1.S(i).RcombPiles = 0 : S1.S(i).RcombHelical = 2
            S1.S(i).F_Slope = 1

            S1.S(i).F_Bearing = 1.818 : S1.S(i).F_Sliding = 1 : S1.S(i).F_BearingMSE = 1.0 / 0.65

            S1.S(i).UseOnlyInSlope = False

            S1.S(i).UseInSlope = False 'NEW BEHAVIOR
            S1.S(i).UseFS_STR_Nails = False
            S1.S(i).FS_STR_NAILS = 1

            S1.S(i).UseCustomFS_DriveActive = True
            S1.S(i).FS_DriveActive = 1

            S1.S(i).UseCustomFS_DriveAtRest = True
            S1.S(i).FS_DriveAtRest = 1

            S1.S(i).LinkCaseToSpecificSlopeCase = False 'General Requirement Case (Standard)
            S1.S(i).SlopeLinkCase = 0

            S1.S(i).HasFSslopeRequirements = False 'ZA STRENGTH CASES, KER SE OBICAJNO NE DELA NA SLOPE STABILITY !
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

            S1.S(i).UseSoilReinf_FS = True
            If S1.S(i).UseSoilReinf_FS Then
                S1.S(i).FS_SteelStrip_Static = 0.75
                S1.S(i).FS_SteelStrip_Eq = 1.0
                S1.S(i).FS_SteelGrid_Static = 0.65
                S1.S(i).FS_SteelGrid_Eq = 0.85
                S1.S(i).FS_Geosynthetics_Static = 0.9
                S1.S(i).FS_Geosynthetics_Eq = 1.2
            Else
                S1.S(i).FS_SteelStrip_Static = 1.0
                S1.S(i).FS_SteelStrip_Eq = 1.0
                S1.S(i).FS_SteelGrid_Static = 1.0
                S1.S(i).FS_SteelGrid_Eq = 1.0
                S1.S(i).FS_Geosynthetics_Static = 1.0
                S1.S(i).FS_Geosynthetics_Eq = 1.0
            End If

            S1.S(i).UseCustomGravityWallFactors = True
            S1.S(i).F_gWall_Bearing = 1.25
            S1.S(i).F_gWall_Sliding = 0.9
            S1.S(i).F_gBackFill_Bearing = 1.35
            S1.S(i).F_gBackFill_Sliding = 1.0

            If UseExtendedDef Then
                S1.S(i).UseExtendedAASHTOdefinitions = True
                ' Code 7 is the highest passed in this routine. As in every other case, FS_WL and
                ' FS_WS are zeroed after the call.
                SetAASHTOcaseFactors(S1.S(i), 7, False)
                S1.S(i).FS_WL.SetValues(0.0, 0.0)
                S1.S(i).FS_WS.SetValues(0.0, 0.0)
            End If
        End If

    End Sub

End Module
