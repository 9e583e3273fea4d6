' Fills a General_SoilCode in place with the AASHTO LRFD 8 load and resistance cases: five cases
' by default, and six when UseExtendedDef is True. It first sizes the case list, sets the code
' mode and name, and fills the two pile resistance tables. It then writes every factor of each
' case by fixed index. In extended mode, each case from index 1 onward gets its basic fields first
' and then a SetAASHTOcaseFactors call with its own selector, so that call decides the final value
' of any field it writes. Each case block holds its own full copy of the field list, so a value
' changed in one block does not change the others.
Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Builds S1 in place through the ByRef parameter. OverWriteName only replaces the display
    ''' name. UseExtendedDef both adds case 5 and turns on the extended factor calls for cases 1 to
    ''' 5. Case 0 gets no extended call in either mode.
    ''' </summary>
    Public Sub Set_AASHTO_LRFD8(ByRef S1 As General_SoilCode, Optional OverWriteName As String = "", Optional UseExtendedDef As Boolean = False)

        ' The argument is the highest case index. 5 gives slots 0 to 5, and 4 gives slots 0 to 4.
        ' The extended block at the end writes S1.S(5), so this branch and that block must stay
        ' tied to the same flag.
        If UseExtendedDef Then
            S1.ResetCases(5) 'we have 6cases
        Else
            S1.ResetCases(4) 'came with 5 cases
        End If

        ' Both code-mode fields are written on every call, whatever the optional arguments are, so
        ' any mode S1 held before is replaced here.
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = 4
        S1.Name = "AASHTO LRFD 8 (2018)"
        ' An empty OverWriteName keeps the default name set just above.
        If OverWriteName <> "" Then S1.Name = OverWriteName

        ' Sizes the pile resistance case table of S1 before the next lines write into S1.PileR and
        ' S1.PileR_AASHTO; keep it ahead of those fills.
        S1.RedimPileResistanceCases(2, 2)
        ' UsedFac is a local helper built with argument 0. It is used once to write the US service
        ' defaults into S1.PileR and is not stored in S1.
        Dim UsedFac As New PileResistanceFactors(0)
        UsedFac.SetDefaultServiceUSA(S1.PileR)
        ' The AASHTO resistance factors go into a separate table, S1.PileR_AASHTO, filled by its
        ' own routine independently of S1.PileR.
        SetUpAASHTO_PileResistanceFactors_9TH(S1.PileR_AASHTO)

        ' Set in both modes. By contrast, UseExtendedAASHTOdefinitions is set per case, and only
        ' when UseExtendedDef is True.
        S1.HasAASHTOdefs = True

        ' Case order is fixed by index: 0 is the only service case, 1 to 3 are strength cases and
        ' 4 to 5 are extreme cases. Code that reads cases by index depends on this order.
        Dim i As Integer = 0
        S1.S(i).Name = "Service I"
        S1.S(i).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"

        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0
        S1.S(i).F_LP = 1
        S1.S(i).F_LV = 1
        S1.S(i).F_ANCH_P = 1
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1
        S1.S(i).F_gSTAB = 1
        S1.S(i).F_RES = 1
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1
        S1.S(i).F_DriveEarth = 1

        S1.S(i).UseGlobalMultiplierInParatie = False
        ' Both favourable factors are 1 here. Every later case sets F_LVfavor to 0, so this is the
        ' only case with F_LVfavor above 0.
        S1.S(i).F_LPfavor = 1.0#
        S1.S(i).F_LVfavor = 1.0#

        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        ' Only case 0 sets IsService True. All other cases set it False.
        S1.S(i).IsService = True
        S1.S(i).F_Qskin = 1.0#
        ' Nail skin factors are 2.0, and 1.8 with tests, in this case only. All later cases use
        ' 1.54 and 1.39, so in both pairs the value with tests is the lower one.
        S1.S(i).F_QskinNails = 2.0#
        S1.S(i).F_QskinNailsTests = 1.8

        ' The nail material factors, F_PL and F_EksB are 1 in every case of this routine.
        S1.S(i).F_CnailM = 1.0#
        S1.S(i).F_FrNailM = 1.0#
        S1.S(i).F_SuNailM = 1.0#
        S1.S(i).F_PL = 1.0#
        S1.S(i).F_EksB = 1.0#
        ' RcombPiles 0 and RcombHelical 2 are written as plain numbers and are the same in every
        ' case of this routine.
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 2

        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1
        S1.S(i).F_Sliding = 1.0#
        S1.S(i).F_BearingMSE = 1.0#
        S1.S(i).UseOnlyInSlope = False
        ' Case 0 is the only case with UseInSlope True, which matches its description. The
        ' strength cases state they are not applicable to slope stability and set UseInSlope
        ' False.
        S1.S(i).UseInSlope = True
        ' The structural nail factor is switched on only here, at 2.0. Every later case turns the
        ' flag off and leaves FS_STR_NAILS at 1.0.
        S1.S(i).UseFS_STR_Nails = True
        S1.S(i).FS_STR_NAILS = 2.0#
        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1.0#
        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1.0#

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        ' Every case leaves LinkCaseToSpecificSlopeCase False with SlopeLinkCase 0, so no case is
        ' tied to a particular slope case.
        S1.S(i).SlopeLinkCase = 0
        ' Only the service case carries slope safety requirements. The other cases turn these off
        ' and set every specific minimum to -1, keeping only the general minimum at 1.
        S1.S(i).HasFSslopeRequirements = True
        S1.S(i).FS_SlopeMinRequired_0General = 1
        S1.S(i).FS_SlopeMinRequired_1Excavate = 1.2
        ' Rounded to three decimals: 1.3333333333333333 becomes 1.333 and 1.5384615384615383
        ' becomes 1.538.
        S1.S(i).FS_SlopeMinRequired_2Temporary = Math.Round(1.3333333333333333, 3)
        S1.S(i).FS_SlopeMinRequired_3Permanent = Math.Round(1.5384615384615383, 3)
        ' With requirements on, the minima here are 1 general, 1.2 excavate, 1.333 temporary,
        ' 1.538 permanent, and 1.1 for each of the two extreme kinds.
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = 1.1
        S1.S(i).DivideRatEnd = False

        ' The facing factors are 1.35, and 1.5 for permanent facing, with the flag on. The same
        ' three values are written in every case.
        S1.S(i).FS_STR_SoilNailFacing = 1.35#
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5#
        ' The reinforcement flag is set True just before the If that reads it. With True, the
        ' pairs are steel strip 0.75 static and 1.0 Eq, steel grid 0.65 and 0.85, and
        ' geosynthetics 0.9 and 1.2. With False, all six are 1.0.
        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0#
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0#
            S1.S(i).FS_SteelStrip_Eq = 1.0#
            S1.S(i).FS_SteelGrid_Static = 1.0#
            S1.S(i).FS_SteelGrid_Eq = 1.0#
            S1.S(i).FS_Geosynthetics_Static = 1.0#
            S1.S(i).FS_Geosynthetics_Eq = 1.0#
        End If
        S1.S(i).UseCustomGravityWallFactors = False
        S1.S(i).F_gWall_Bearing = 1.0#
        S1.S(i).F_gWall_Sliding = 1.0#
        S1.S(i).F_gBackFill_Bearing = 1.0#
        S1.S(i).F_gBackFill_Sliding = 1.0#

        i = 1
        S1.S(i).Name = "Strength Ia"
        S1.S(i).Description = "Basic load combination relating to normal use without wind (with min factors for permanent favorable loads). Combination is not applicable to slope stability analysis."

        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0
        S1.S(i).F_LP = 1
        ' F_LV steps by case: 1 in Service I, 1.75 in Strength Ia and Ib, 1.35 in Strength II, and
        ' 0.5 in both extreme cases.
        S1.S(i).F_LV = 1.75
        ' F_ANCH_P is 1.11 in this and every later case, and 1 only in Service I. F_ANCH_T stays 1
        ' throughout.
        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1
        S1.S(i).F_gSTAB = 1
        ' F_RES is 1.33 and F_DriveEarth is 1.35 in the strength cases, against 1 in the service
        ' and extreme cases.
        S1.S(i).F_RES = 1.33
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1
        S1.S(i).F_DriveEarth = 1.35

        S1.S(i).UseGlobalMultiplierInParatie = False
        ' Ia and Ib differ in their permanent load factors. Ia uses F_LP 1 with F_LPfavor 0.9,
        ' while Ib uses F_LP 1.35 with F_LPfavor 1.0. The live load favourable factor is 0 in
        ' every non-service case.
        S1.S(i).F_LPfavor = 0.9
        S1.S(i).F_LVfavor = 0.0#

        ' UseWallFS False and AllowFSgeoUSER True are written identically in every case.
        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1.0#
        S1.S(i).F_QskinNails = 1.54#
        S1.S(i).F_QskinNailsTests = 1.39

        S1.S(i).F_CnailM = 1.0#
        S1.S(i).F_FrNailM = 1.0#
        S1.S(i).F_SuNailM = 1.0#
        S1.S(i).F_PL = 1.0#
        S1.S(i).F_EksB = 1.0#
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 2

        ' F_Slope and F_Sliding are 1 in every case. Only F_Bearing and F_BearingMSE differ
        ' between the service case and the rest.
        S1.S(i).F_Slope = 1
        ' F_Bearing is 1.818 in every case except service, which uses 1. F_BearingMSE is stored
        ' unrounded here, whereas the slope minimums in case 0 are rounded with Math.Round.
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0#
        ' This literal is 1 / 0.65 written out, and every non-service case stores the same value,
        ' including both extreme cases. Rounded to three places it gives the 1.538 used as the
        ' permanent slope minimum in case 0.
        S1.S(i).F_BearingMSE = 1.5384615384615383
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0#

        ' The custom drive factors are switched on here: 1.5 for active and 1.35 for at-rest. In
        ' the service case both flags are False and both factors are 1.0. In the extreme cases the
        ' flags are True but both factors are 1.0.
        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5#
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35#

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0
        S1.S(i).HasFSslopeRequirements = False
        S1.S(i).FS_SlopeMinRequired_0General = 1
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0#
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0#
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0#
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0#
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0#
        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.35#
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5#
        ' This reinforcement block is a copy of the one in Service I. Each case has its own copy,
        ' so a changed factor must be edited in every case that should get it.
        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0#
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0#
            S1.S(i).FS_SteelStrip_Eq = 1.0#
            S1.S(i).FS_SteelGrid_Static = 1.0#
            S1.S(i).FS_SteelGrid_Eq = 1.0#
            S1.S(i).FS_Geosynthetics_Static = 1.0#
            S1.S(i).FS_Geosynthetics_Eq = 1.0#
        End If
        ' Gravity wall and backfill factors apply from this case onward. The service case leaves
        ' UseCustomGravityWallFactors False with all four factors at 1.0.
        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25#
        S1.S(i).F_gWall_Sliding = 0.9#
        S1.S(i).F_gBackFill_Bearing = 1.35#
        S1.S(i).F_gBackFill_Sliding = 1.0#

        If UseExtendedDef Then
            ' SetAASHTOcaseFactors runs after all basic fields are set, so any value it writes
            ' replaces the value assigned above.
            S1.S(i).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(i), 1, False) ' Defines Strength Ia factors according to AASHTO LRFD 8
        End If

        ' Strength Ib keeps every basic field of Strength Ia except the two permanent load
        ' factors, so edits to either block should normally be made in both.
        i = 2
        S1.S(i).Name = "Strength Ib"
        S1.S(i).Description = "Basic load combination relating to normal use without wind (with max factors for permanent favorable loads). Combination is not applicable to slope stability analysis."

        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0
        S1.S(i).F_LP = 1.35
        S1.S(i).F_LV = 1.75
        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1
        S1.S(i).F_gSTAB = 1
        S1.S(i).F_RES = 1.33
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1
        S1.S(i).F_DriveEarth = 1.35

        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0#
        S1.S(i).F_LVfavor = 0.0#

        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1.0#
        S1.S(i).F_QskinNails = 1.54#
        S1.S(i).F_QskinNailsTests = 1.39

        S1.S(i).F_CnailM = 1.0#
        S1.S(i).F_FrNailM = 1.0#
        S1.S(i).F_SuNailM = 1.0#
        S1.S(i).F_PL = 1.0#
        S1.S(i).F_EksB = 1.0#
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 2

        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0#
        S1.S(i).F_BearingMSE = 1.5384615384615383
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0#

        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5#
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35#


        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0
        S1.S(i).HasFSslopeRequirements = False
        S1.S(i).FS_SlopeMinRequired_0General = 1
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0#
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0#
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0#
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0#
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0#
        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.35#
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5#
        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0#
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0#
            S1.S(i).FS_SteelStrip_Eq = 1.0#
            S1.S(i).FS_SteelGrid_Static = 1.0#
            S1.S(i).FS_SteelGrid_Eq = 1.0#
            S1.S(i).FS_Geosynthetics_Static = 1.0#
            S1.S(i).FS_Geosynthetics_Eq = 1.0#
        End If
        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25#
        S1.S(i).F_gWall_Sliding = 0.9#
        S1.S(i).F_gBackFill_Bearing = 1.35#
        S1.S(i).F_gBackFill_Sliding = 1.0#

        ' Strength Ib passes the same selector 1 as Ia, so both get the same extended factors. In
        ' that mode, the only difference between Ia and Ib comes from the fields set above, unless
        ' the call overwrites them.
        If UseExtendedDef Then
            S1.S(i).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(i), 1, False) ' Defines Strength Ia factors according to AASHTO LRFD 8
        End If

        i = 3
        S1.S(i).Name = "Strength II"
        S1.S(i).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"

        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0
        S1.S(i).F_LP = 1.35
        ' Strength II matches Ib in every basic field except F_LV, which is 1.35 instead of 1.75.
        ' In extended mode it uses selector 2.
        S1.S(i).F_LV = 1.35
        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1
        S1.S(i).F_gSTAB = 1
        S1.S(i).F_RES = 1.33
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1
        S1.S(i).F_DriveEarth = 1.35

        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0#
        S1.S(i).F_LVfavor = 0.0#

        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1.0#
        S1.S(i).F_QskinNails = 1.54#
        S1.S(i).F_QskinNailsTests = 1.39

        S1.S(i).F_CnailM = 1.0#
        S1.S(i).F_FrNailM = 1.0#
        S1.S(i).F_SuNailM = 1.0#
        S1.S(i).F_PL = 1.0#
        S1.S(i).F_EksB = 1.0#
        ' FS_STR_SoilNailFacing is assigned here and again later in this block, both times as
        ' 1.35. The later assignment is the one that stays, so a new value must go into both
        ' lines.
        S1.S(i).FS_STR_SoilNailFacing = 1.35#
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 2

        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0#
        S1.S(i).F_BearingMSE = 1.5384615384615383
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0#
        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5#
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35#


        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0
        S1.S(i).HasFSslopeRequirements = False
        S1.S(i).FS_SlopeMinRequired_0General = 1
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0#
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0#
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0#
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0#
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0#
        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.35#
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5#
        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0#
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0#
            S1.S(i).FS_SteelStrip_Eq = 1.0#
            S1.S(i).FS_SteelGrid_Static = 1.0#
            S1.S(i).FS_SteelGrid_Eq = 1.0#
            S1.S(i).FS_Geosynthetics_Static = 1.0#
            S1.S(i).FS_Geosynthetics_Eq = 1.0#
        End If
        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25#
        S1.S(i).F_gWall_Sliding = 0.9#
        S1.S(i).F_gBackFill_Bearing = 1.35#
        S1.S(i).F_gBackFill_Sliding = 1.0#
        If UseExtendedDef Then
            S1.S(i).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(i), 2, False)
        End If

        i = 4
        S1.S(i).Name = "Extreme I"
        S1.S(i).Description = "EQK: Load combination including earthquake, load factor gammaEQ might have to be determined for each project."

        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        ' F_EQ is 1 only in Extreme I and 0 everywhere else. F_LV drops to 0.5 here.
        S1.S(i).F_EQ = 1
        S1.S(i).F_LP = 1
        S1.S(i).F_LV = 0.5#
        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1
        S1.S(i).F_gSTAB = 1
        S1.S(i).F_RES = 1
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1
        S1.S(i).F_DriveEarth = 1

        S1.S(i).UseGlobalMultiplierInParatie = False
        S1.S(i).F_LPfavor = 1.0#
        S1.S(i).F_LVfavor = 0.0#

        S1.S(i).UseWallFS = False
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1.0#
        S1.S(i).F_QskinNails = 1.54#
        S1.S(i).F_QskinNailsTests = 1.39

        S1.S(i).F_CnailM = 1.0#
        S1.S(i).F_FrNailM = 1.0#
        S1.S(i).F_SuNailM = 1.0#
        S1.S(i).F_PL = 1.0#
        S1.S(i).F_EksB = 1.0#
        S1.S(i).RcombPiles = 0
        S1.S(i).RcombHelical = 2

        S1.S(i).F_Slope = 1
        ' F_Bearing and F_BearingMSE stay at the strength-case values, so the earthquake case
        ' changes loads here but not these two factors.
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1.0#
        S1.S(i).F_BearingMSE = 1.5384615384615383
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1.0#

        S1.S(i).UseCustomFS_DriveActive = True
        ' The custom drive flags stay True as in the strength cases, but both factors are 1.0, so
        ' this case applies no extra driving factor.
        S1.S(i).FS_DriveActive = 1.0#
        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.0#
        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0
        S1.S(i).HasFSslopeRequirements = False
        S1.S(i).FS_SlopeMinRequired_0General = 1
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0#
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0#
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0#
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0#
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0#
        S1.S(i).DivideRatEnd = False

        S1.S(i).FS_STR_SoilNailFacing = 1.35#
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5#
        S1.S(i).UseSoilReinf_FS = True
        If S1.S(i).UseSoilReinf_FS Then
            S1.S(i).FS_SteelStrip_Static = 0.75
            S1.S(i).FS_SteelStrip_Eq = 1.0#
            S1.S(i).FS_SteelGrid_Static = 0.65
            S1.S(i).FS_SteelGrid_Eq = 0.85
            S1.S(i).FS_Geosynthetics_Static = 0.9
            S1.S(i).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(i).FS_SteelStrip_Static = 1.0#
            S1.S(i).FS_SteelStrip_Eq = 1.0#
            S1.S(i).FS_SteelGrid_Static = 1.0#
            S1.S(i).FS_SteelGrid_Eq = 1.0#
            S1.S(i).FS_Geosynthetics_Static = 1.0#
            S1.S(i).FS_Geosynthetics_Eq = 1.0#
        End If
        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25#
        S1.S(i).F_gWall_Sliding = 0.9#
        S1.S(i).F_gBackFill_Bearing = 1.35#
        S1.S(i).F_gBackFill_Sliding = 1.0#

        If UseExtendedDef Then
            S1.S(i).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(i), 6, False)
        End If


        ' Index 5 exists only after ResetCases(5) above, so this block has to stay under the same
        ' flag.
        If UseExtendedDef Then
            ' define new case
            i = 5
            S1.S(i).Name = "Extreme II"
            S1.S(i).Description = "Extreme load other than seismic"

            S1.S(i).F_C = 1
            S1.S(i).F_Fr = 1
            S1.S(i).F_Su = 1
            ' With F_EQ at 0, this case keeps the reduced live load factor of 0.5 but carries no
            ' earthquake factor.
            S1.S(i).F_EQ = 0
            S1.S(i).F_LP = 1
            S1.S(i).F_LV = 0.5#
            S1.S(i).F_ANCH_P = 1.11
            S1.S(i).F_ANCH_T = 1
            S1.S(i).F_Wall = 1
            S1.S(i).F_gDSTAB = 1
            S1.S(i).F_gSTAB = 1
            S1.S(i).F_RES = 1
            S1.S(i).F_WaterDR = 1
            S1.S(i).F_WaterRES = 1
            S1.S(i).F_HYDgDST = 1
            S1.S(i).F_HYDgSTAB = 1
            S1.S(i).F_DriveEarth = 1

            S1.S(i).UseGlobalMultiplierInParatie = False
            S1.S(i).F_LPfavor = 1.0#
            S1.S(i).F_LVfavor = 0.0#

            S1.S(i).UseWallFS = False
            S1.S(i).AllowFSgeoUSER = True
            S1.S(i).IsService = False
            S1.S(i).F_Qskin = 1.0#
            S1.S(i).F_QskinNails = 1.54#
            S1.S(i).F_QskinNailsTests = 1.39

            S1.S(i).F_CnailM = 1.0#
            S1.S(i).F_FrNailM = 1.0#
            S1.S(i).F_SuNailM = 1.0#
            S1.S(i).F_PL = 1.0#
            S1.S(i).F_EksB = 1.0#
            S1.S(i).RcombPiles = 0
            S1.S(i).RcombHelical = 2

            S1.S(i).F_Slope = 1
            S1.S(i).F_Bearing = 1.818
            S1.S(i).F_Sliding = 1.0#
            S1.S(i).F_BearingMSE = 1.5384615384615383
            S1.S(i).UseOnlyInSlope = False
            S1.S(i).UseInSlope = False
            S1.S(i).UseFS_STR_Nails = False
            S1.S(i).FS_STR_NAILS = 1.0#

            ' As in Extreme I, the custom drive flags are on but both drive factors are 1.0.
            S1.S(i).UseCustomFS_DriveActive = True
            S1.S(i).FS_DriveActive = 1.0#
            S1.S(i).UseCustomFS_DriveAtRest = True
            S1.S(i).FS_DriveAtRest = 1.0#
            S1.S(i).LinkCaseToSpecificSlopeCase = False
            S1.S(i).SlopeLinkCase = 0
            S1.S(i).HasFSslopeRequirements = False
            S1.S(i).FS_SlopeMinRequired_0General = 1
            S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0#
            S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0#
            S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0#
            S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0#
            S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0#
            S1.S(i).DivideRatEnd = False

            S1.S(i).FS_STR_SoilNailFacing = 1.35#
            S1.S(i).UseFS_STR_SoinNailFacing = True
            S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5#
            ' The reinforcement factors here match those of every other case in this routine.
            S1.S(i).UseSoilReinf_FS = True
            If S1.S(i).UseSoilReinf_FS Then
                S1.S(i).FS_SteelStrip_Static = 0.75
                S1.S(i).FS_SteelStrip_Eq = 1.0#
                S1.S(i).FS_SteelGrid_Static = 0.65
                S1.S(i).FS_SteelGrid_Eq = 0.85
                S1.S(i).FS_Geosynthetics_Static = 0.9
                S1.S(i).FS_Geosynthetics_Eq = 1.2
            Else
                S1.S(i).FS_SteelStrip_Static = 1.0#
                S1.S(i).FS_SteelStrip_Eq = 1.0#
                S1.S(i).FS_SteelGrid_Static = 1.0#
                S1.S(i).FS_SteelGrid_Eq = 1.0#
                S1.S(i).FS_Geosynthetics_Static = 1.0#
                S1.S(i).FS_Geosynthetics_Eq = 1.0#
            End If
            ' The gravity wall factors match the other non-service cases: 1.25 and 0.9 for the
            ' wall, and 1.35 and 1.0 for the backfill.
            S1.S(i).UseCustomGravityWallFactors = True
            S1.S(i).F_gWall_Bearing = 1.25#
            S1.S(i).F_gWall_Sliding = 0.9#
            S1.S(i).F_gBackFill_Bearing = 1.35#
            S1.S(i).F_gBackFill_Sliding = 1.0#

            If UseExtendedDef Then
                S1.S(i).UseExtendedAASHTOdefinitions = True
                ' Extreme II uses selector 7 for its extended factors.
                SetAASHTOcaseFactors(S1.S(i), 7, False)
            End If
        End If

    End Sub

End Module
