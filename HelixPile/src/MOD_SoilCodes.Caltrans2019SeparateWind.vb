Imports HelixPile.MOD_SoilCodes

Partial Module MOD_SoilCodes


    ''' <summary>
    ''' Fills S1 in place with the whole preset: name, per-case partial factors, slope minimums and
    ''' reinforcement factors. With UseExtendedDef the cases run from index 0 to 8 and end with
    ''' Extreme II, and each case from index 1 on also gets the per-load factors. Without it they
    ''' stop at index 7 (Extreme I). An empty OverWriteName keeps the default name.
    ''' </summary>
    Public Sub Set_CALTRANS_2019_SEPARATE_WIND(ByRef S1 As General_SoilCode, Optional OverWriteName As String = "", Optional ByVal UseExtendedDef As Boolean = True)
        Dim j, k As Integer
        If UseExtendedDef Then
            ' The argument equals the highest case index written below: 8 when Extreme II is added
            ' at index 8, 7 otherwise. Adding or removing a case means changing both this call and
            ' the UseExtendedDef block that guards index 8.
            S1.ResetCases(8)
        Else
            S1.ResetCases(7)
        End If

        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = eGeneralCodes.CALTRANS_2019_SEPARATE_WIND

        S1.Name = "CALTRANS LRFD 8 (2019)"
        ' An empty string leaves the default name above in place.
        If OverWriteName <> "" Then S1.Name = OverWriteName
        ' Every case below picks pile combination 0 and helical combination 2 through RcombPiles
        ' and RcombHelical. Those indices have to stay within what is sized here.
        S1.RedimPileResistanceCases(2, 2)

        Dim MFU As New PileResistanceFactors(0)
        ' SetDefaultServiceUSA writes into S1.PileR; S1.PileR_AASHTO gets its own factors on the
        ' next line.
        MFU.SetDefaultServiceUSA(S1.PileR)
        SetUpAASHTO_PileResistanceFactors_9TH_CALTRANS_2019_AMEDMENTS(S1.PileR_AASHTO)
        S1.HasAASHTOdefs = True

        ' Strength Cases
        j = 0
        'SERVICE I CALTRANS (WIND 55)
        S1.S(j).Name = "Service I"
        S1.S(j).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"
        S1.S(j).F_C = 1 'Gamma coefficient of shear strength of cohesion
        S1.S(j).F_Fr = 1 'Gamma coefficient of internal friction
        S1.S(j).F_Su = 1 'Gamma coefficient of undrained shear strentgh
        S1.S(j).F_EQ = 0 'Gamma factor for active seismic earth pressure (kad)
        S1.S(j).F_LP = 1 'Gamma coefficient of live load to be used in bearing capacity
        S1.S(j).F_LV = 1 'Gamma coefficient of live load external stability
        S1.S(j).F_ANCH_P = 1 'Load factor for passive anchor resistance
        S1.S(j).F_ANCH_T = 1 'Load factor for anchor tendon tension
        S1.S(j).F_Wall = 1 'Gamma coeffcient of reinforced concrete structural elements
        S1.S(j).F_gDSTAB = 1 'Reduction factor for disturbing moment in dstab (favors safety)
        S1.S(j).F_gSTAB = 1 'Increase of stability moment in dstab (favors safety)
        S1.S(j).F_RES = 1 'Partial factor for earth resistance
        S1.S(j).F_WaterDR = 1 'Factor for water pressure in drive cases
        S1.S(j).F_WaterRES = 1 'Factor for water pressure in resisting cases
        S1.S(j).F_HYDgDST = 1 'Hydrodynamic water load in dstab: disturbing moment
        S1.S(j).F_HYDgSTAB = 1 'Hydrodynamic water load in dstab: stabilizing moment
        S1.S(j).F_DriveEarth = 1 'Load factor for earth/surface pressure in drive cases
        S1.S(j).UseGlobalMultiplierInParatie = False
        S1.S(j).F_LPfavor = 1
        S1.S(j).F_LVfavor = 1
        S1.S(j).UseWallFS = False 'wall: include bearing in the check
        S1.S(j).AllowFSgeoUSER = True 'Usage of geonailfactors
        S1.S(j).IsService = True 'Marking service limit state
        S1.S(j).F_Qskin = 1 '1 Piles
        ' The nail skin factors here (2, and 1.8 with tests) are higher than the 1.54 and 1.39
        ' used by every strength and extreme case.
        S1.S(j).F_QskinNails = 2 '2 Nails
        S1.S(j).F_QskinNailsTests = 1.8
        S1.S(j).F_CnailM = 1 'DSTAB Strength adjustment factor soil nail strength
        S1.S(j).F_FrNailM = 1 'DSTAB Strength adjustment factor soil nail friction
        S1.S(j).F_SuNailM = 1 'DSTAB Strength adjustment factor soil nail shear strength
        S1.S(j).F_PL = 1 'Force factor for line load from pressure
        S1.S(j).F_EksB = 1 'Force factor for traffic load to be used in external stability
        S1.S(j).RcombPiles = 0 'Pile Resistance combination 0...n
        S1.S(j).RcombHelical = 2 'Pile Resistance combination Helical 0...n
        S1.S(j).F_Slope = 1 'Load factor for bearing and sliding tests in Helical pile Rstbite formula
        S1.S(j).F_Bearing = 1 'Load factor for bearing in Helical pile Rstbite formula
        S1.S(j).F_Sliding = 1 'Load factor for sliding in Helical pile Rstite formula
        S1.S(j).F_BearingMSE = 1
        S1.S(j).UseOnlyInSlope = False
        S1.S(j).UseInSlope = True 'Use in Slope stability
        S1.S(j).UseFS_STR_Nails = True 'Use different fs for stuctural nail capacity
        S1.S(j).FS_STR_NAILS = 2

        S1.S(j).UseCustomFS_DriveActive = False
        S1.S(j).FS_DriveActive = 1

        S1.S(j).UseCustomFS_DriveAtRest = False
        S1.S(j).FS_DriveAtRest = 1

        S1.S(j).LinkCaseToSpecificSlopeCase = False
        S1.S(j).SlopeLinkCase = 0
        S1.S(j).HasFSslopeRequirements = True
        S1.S(j).FS_SlopeMinRequired_0General = 1
        S1.S(j).FS_SlopeMinRequired_1Excavate = 1.2
        ' 1 + 1/3 = 1.3333..., stored as 1.333 after rounding to three decimals.
        S1.S(j).FS_SlopeMinRequired_2Temporary = Math.Round(1 + 1 / 3, 3)
        ' 1 / 0.65 = 1.53846..., stored as 1.538 after rounding to three decimals.
        S1.S(j).FS_SlopeMinRequired_3Permanent = Math.Round(1 / 0.65, 3)
        S1.S(j).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(j).FS_SlopeMinRequired_4ExtremeEQK = 1.1

        S1.S(j).DivideRatEnd = False
        ' Facing factors of 1.35, and 1.5 for permanent, are the same in every case.
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).UseFS_STR_SoinNailFacing = True
        S1.S(j).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(j).UseSoilReinf_FS = True

        If S1.S(j).UseSoilReinf_FS Then
            ' 3 / 4 = 0.75. The static and Eq reinforcement factors are the same in every case of
            ' this preset.
            S1.S(j).FS_SteelStrip_Static = 3 / 4
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 0.65
            S1.S(j).FS_SteelGrid_Eq = 0.85
            S1.S(j).FS_Geosynthetics_Static = 0.9
            S1.S(j).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(j).FS_SteelStrip_Static = 1
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 1
            S1.S(j).FS_SteelGrid_Eq = 1
            S1.S(j).FS_Geosynthetics_Static = 1
            S1.S(j).FS_Geosynthetics_Eq = 1
        End If
        S1.S(j).UseCustomGravityWallFactors = False
        S1.S(j).F_gWall_Bearing = 1
        S1.S(j).F_gWall_Sliding = 1
        S1.S(j).F_gBackFill_Bearing = 1
        S1.S(j).F_gBackFill_Sliding = 1

        j = 1
        ' Strength Ia
        S1.S(j).Name = "Strength Ia"
        S1.S(j).Description = "Basic load combination relating to normal use without wind (with min factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
        S1.S(j).F_C = 1 'Gamma coefficient of shear strength of cohesion
        S1.S(j).F_Fr = 1 'Gamma coefficient of internal friction
        S1.S(j).F_Su = 1 'Gamma coefficient of undrained shear strentgh
        S1.S(j).F_EQ = 0 'Gamma factor for active seismic earth pressure (kad)
        S1.S(j).F_LP = 1 'Gamma coefficient of live load to be used in bearing capacity
        ' F_LV is 1 in Service I, 1.75 in Strength Ia and Ib, 1.35 in II and V, 0 in III and IV,
        ' and 0.5 in both extreme cases.
        S1.S(j).F_LV = 1.750 'Gamma coefficient of live load external stability
        S1.S(j).F_ANCH_P = 1.11 'Load factor for passive anchor resistance
        S1.S(j).F_ANCH_T = 1 'Load factor for anchor tendon tension
        S1.S(j).F_Wall = 1 'Gamma coeffcient of reinforced concrete structural elements
        S1.S(j).F_gDSTAB = 1 'Reduction factor for disturbing moment in dstab (favors safety)
        S1.S(j).F_gSTAB = 1 'Increase of stability moment in dstab (favors safety)
        S1.S(j).F_RES = 1.33 'Partial factor for earth resistance 1.1 or 1.25 for hattish
        S1.S(j).F_WaterDR = 1 'Factor for water pressure in drive cases
        S1.S(j).F_WaterRES = 1 'Factor for water pressure in resisting cases
        S1.S(j).F_HYDgDST = 1 'Hydrodynamic water load in dstab: disturbing moment
        S1.S(j).F_HYDgSTAB = 1 'Hydrodynamic water load in dstab: stabilizing moment
        S1.S(j).F_DriveEarth = 1.35 'Load factor for earth/surface pressure in drive cases
        S1.S(j).UseGlobalMultiplierInParatie = True
        ' Strength Ia and Ib differ only in F_LP (1 here, 1.35 in Ib) and F_LPfavor (0.9 here, 1
        ' in Ib). The rest matches Ib, in line with the min/max wording of the two descriptions.
        S1.S(j).F_LPfavor = 0.9
        S1.S(j).F_LVfavor = 0
        S1.S(j).UseWallFS = False 'wall: include bearing in the check
        S1.S(j).AllowFSgeoUSER = True 'Usage of geonailfactors
        S1.S(j).IsService = False 'Marking Limit state
        S1.S(j).F_Qskin = 1 '1 Piles
        S1.S(j).F_QskinNails = 1.54 '2 Nails
        S1.S(j).F_QskinNailsTests = 1.39

        S1.S(j).F_CnailM = 1 'DSTAB Strength adjustment factor soil nail strength
        S1.S(j).F_FrNailM = 1 'DSTAB Strength adjustment factor soil nail friction
        S1.S(j).F_SuNailM = 1 'DSTAB Strength adjustment factor soil nail shear strength
        S1.S(j).F_PL = 1 'Force factor for line load from pressure
        S1.S(j).F_EksB = 1 'Force factor for traffic load to be used in external stability
        S1.S(j).RcombPiles = 0 'Pile Resistance combination 0...n
        S1.S(j).RcombHelical = 2 'Pile Resistance combination Helical 0...n
        S1.S(j).F_Slope = 1 'Load factor for bearing and sliding tests in Helical pile Rstbite formula
        ' F_Bearing is 1.818 in every case except Service I, which uses 1.
        S1.S(j).F_Bearing = 1.818 'Load factor for bearing in Helical pile Rstbite formula
        S1.S(j).F_Sliding = 1 'Load factor for sliding in Helical pile Rstite formula
        ' Same 1 / 0.65 as the permanent slope minimum in Service I, but not rounded here, so it
        ' holds about 1.53846 rather than 1.538.
        S1.S(j).F_BearingMSE = 1 / 0.65
        S1.S(j).UseOnlyInSlope = False
        S1.S(j).UseInSlope = False
        S1.S(j).UseFS_STR_Nails = False 'Use different fs for stuctural nail capacity
        S1.S(j).FS_STR_NAILS = 1

        ' Strength cases use 1.50 for active and 1.35 for at-rest drive pressure. The extreme
        ' cases keep both custom switches on but set both values to 1.
        S1.S(j).UseCustomFS_DriveActive = True
        S1.S(j).FS_DriveActive = 1.50

        S1.S(j).UseCustomFS_DriveAtRest = True
        S1.S(j).FS_DriveAtRest = 1.35

        S1.S(j).LinkCaseToSpecificSlopeCase = False
        S1.S(j).SlopeLinkCase = 0
        S1.S(j).HasFSslopeRequirements = False
        S1.S(j).FS_SlopeMinRequired_0General = 1
        ' The named slope minimums are -1 in every case with HasFSslopeRequirements False; only
        ' the general entry keeps 1.
        S1.S(j).FS_SlopeMinRequired_1Excavate = -1
        S1.S(j).FS_SlopeMinRequired_2Temporary = -1
        S1.S(j).FS_SlopeMinRequired_3Permanent = -1
        S1.S(j).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(j).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(j).DivideRatEnd = False
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).UseFS_STR_SoinNailFacing = True
        S1.S(j).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(j).UseSoilReinf_FS = True

        If S1.S(j).UseSoilReinf_FS Then
            S1.S(j).FS_SteelStrip_Static = 3 / 4
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 0.65
            S1.S(j).FS_SteelGrid_Eq = 0.85
            S1.S(j).FS_Geosynthetics_Static = 0.9
            S1.S(j).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(j).FS_SteelStrip_Static = 1
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 1
            S1.S(j).FS_SteelGrid_Eq = 1
            S1.S(j).FS_Geosynthetics_Static = 1
            S1.S(j).FS_Geosynthetics_Eq = 1
        End If
        S1.S(j).UseCustomGravityWallFactors = True
        S1.S(j).F_gWall_Bearing = 1.25
        S1.S(j).F_gWall_Sliding = 0.9
        S1.S(j).F_gBackFill_Bearing = 1.35
        S1.S(j).F_gBackFill_Sliding = 1

        ' In the non-extended mode UseExtendedAASHTOdefinitions is not set here at all, so it
        ' keeps whatever ResetCases left.
        If UseExtendedDef Then
            S1.S(j).UseExtendedAASHTOdefinitions = True
            ' The second argument is not the case index. Strength Ia and Ib both pass 1, and from
            ' Strength II on it runs one below j: II passes 2 at j = 3, and Extreme II passes 7 at
            ' j = 8. Keep this mapping if cases are inserted or reordered.
            SetAASHTOcaseFactors(S1.S(j), 1, False)

            ' These per-load values come after SetAASHTOcaseFactors, so they are what the case
            ' keeps for these loads, whatever the call assigned. Keep them after the call. FS_WL
            ' and FS_WS are 0 in Strength Ia, Ib, II and IV.
            S1.S(j).FS_WL.SetValues(0, 0)
            S1.S(j).FS_WS.SetValues(0, 0)
            S1.S(j).FS_WA.SetValues(1, 0)
            ' FS_TU takes the pair 1.2, 0.5 in every strength case; all other SetValues calls here
            ' use 0 as the second value.
            S1.S(j).FS_TU.SetValues(1.2, 0.5)
            S1.S(j).FS_TG.SetValues(1, 0)

            S1.S(j).FS_SE.SetValues(1, 0)

            S1.S(j).FS_FR.SetValues(1, 0)
        End If
        j = 2
        'strength Ib
        S1.S(j).Name = "Strength Ib"
        S1.S(j).Description = "Basic load combination relating to normal use without wind (with max factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
        S1.S(j).F_C = 1 'Gamma coefficient of shear strength of cohesion
        S1.S(j).F_Fr = 1 'Gamma coefficient of internal friction
        S1.S(j).F_Su = 1 'Gamma coefficient of undrained shear strentgh
        S1.S(j).F_EQ = 0 'Gamma factor for active seismic earth pressure (kad)
        S1.S(j).F_LP = 1.35 'Gamma coefficient of live load to be used in bearing capacity
        S1.S(j).F_LV = 1.75 'Gamma coefficient of live load external stability
        S1.S(j).F_ANCH_P = 1.11 'Load factor for passive anchor resistance
        S1.S(j).F_ANCH_T = 1 'Load factor for anchor tendon tension
        S1.S(j).F_Wall = 1 'Gamma coeffcient of reinforced concrete structural elements
        S1.S(j).F_gDSTAB = 1 'Reduction factor for disturbing moment in dstab (favors safety)
        S1.S(j).F_gSTAB = 1 'Increase of stability moment in dstab (favors safety)
        S1.S(j).F_RES = 1.33 'Partial factor for earth resistance 1.1 or 1.25 for hattish
        S1.S(j).F_WaterDR = 1 'Factor for water pressure in drive cases
        S1.S(j).F_WaterRES = 1 'Factor for water pressure in resisting cases
        S1.S(j).F_HYDgDST = 1 'Hydrodynamic water load in dstab: disturbing moment
        S1.S(j).F_HYDgSTAB = 1 'Hydrodynamic water load in dstab: stabilizing moment
        S1.S(j).F_DriveEarth = 1.35 'Load factor for earth/surface pressure in drive cases
        S1.S(j).UseGlobalMultiplierInParatie = True
        S1.S(j).F_LPfavor = 1
        S1.S(j).F_LVfavor = 0
        S1.S(j).UseWallFS = False 'wall: include bearing in the check
        S1.S(j).AllowFSgeoUSER = True 'Usage of geonailfactors
        S1.S(j).IsService = False 'Marking Limit state
        S1.S(j).F_Qskin = 1 '1 Piles
        S1.S(j).F_QskinNails = 1.54 '2 Nails
        S1.S(j).F_QskinNailsTests = 1.39

        S1.S(j).F_CnailM = 1 'DSTAB Strength adjustment factor soil nail strength
        S1.S(j).F_FrNailM = 1 'DSTAB Strength adjustment factor soil nail friction
        S1.S(j).F_SuNailM = 1 'DSTAB Strength adjustment factor soil nail shear strength
        S1.S(j).F_PL = 1 'Force factor for line load from pressure
        S1.S(j).F_EksB = 1 'Force factor for traffic load to be used in external stability
        S1.S(j).RcombPiles = 0 'Pile Resistance combination 0...n
        S1.S(j).RcombHelical = 2 'Pile Resistance combination Helical 0...n
        S1.S(j).F_Slope = 1 'Load factor for bearing and sliding tests in Helical pile Rstbite formula
        S1.S(j).F_Bearing = 1.818 'Load factor for bearing in Helical pile Rstbite formula
        S1.S(j).F_Sliding = 1 'Load factor for sliding in Helical pile Rstite formula
        S1.S(j).F_BearingMSE = 1 / 0.65
        S1.S(j).UseOnlyInSlope = False
        S1.S(j).UseInSlope = False
        S1.S(j).UseFS_STR_Nails = False 'Use different fs for stuctural nail capacity
        S1.S(j).FS_STR_NAILS = 1

        S1.S(j).UseCustomFS_DriveActive = True
        S1.S(j).FS_DriveActive = 1.50

        S1.S(j).UseCustomFS_DriveAtRest = True
        S1.S(j).FS_DriveAtRest = 1.35

        S1.S(j).LinkCaseToSpecificSlopeCase = False
        S1.S(j).SlopeLinkCase = 0
        S1.S(j).HasFSslopeRequirements = False
        S1.S(j).FS_SlopeMinRequired_0General = 1
        S1.S(j).FS_SlopeMinRequired_1Excavate = -1
        S1.S(j).FS_SlopeMinRequired_2Temporary = -1
        S1.S(j).FS_SlopeMinRequired_3Permanent = -1
        S1.S(j).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(j).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(j).DivideRatEnd = False
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).UseFS_STR_SoinNailFacing = True
        S1.S(j).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(j).UseSoilReinf_FS = True

        If S1.S(j).UseSoilReinf_FS Then
            S1.S(j).FS_SteelStrip_Static = 3 / 4
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 0.65
            S1.S(j).FS_SteelGrid_Eq = 0.85
            S1.S(j).FS_Geosynthetics_Static = 0.9
            S1.S(j).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(j).FS_SteelStrip_Static = 1
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 1
            S1.S(j).FS_SteelGrid_Eq = 1
            S1.S(j).FS_Geosynthetics_Static = 1
            S1.S(j).FS_Geosynthetics_Eq = 1
        End If

        S1.S(j).UseCustomGravityWallFactors = True
        S1.S(j).F_gWall_Bearing = 1.25
        S1.S(j).F_gWall_Sliding = 0.9
        S1.S(j).F_gBackFill_Bearing = 1.35
        S1.S(j).F_gBackFill_Sliding = 1
        If UseExtendedDef Then
            S1.S(j).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(j), 1, False)

            S1.S(j).FS_WL.SetValues(0, 0)
            S1.S(j).FS_WS.SetValues(0, 0)
            S1.S(j).FS_WA.SetValues(1, 0)
            S1.S(j).FS_TU.SetValues(1.2, 0.5)
            S1.S(j).FS_TG.SetValues(1, 0)

            S1.S(j).FS_SE.SetValues(1, 0)

            S1.S(j).FS_FR.SetValues(1, 0)
        End If

        j = 3
        'strength II
        S1.S(j).Name = "Strength II"
        S1.S(j).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"
        S1.S(j).F_C = 1 'Gamma coefficient of shear strength of cohesion
        S1.S(j).F_Fr = 1 'Gamma coefficient of internal friction
        S1.S(j).F_Su = 1 'Gamma coefficient of undrained shear strentgh
        S1.S(j).F_EQ = 0 'Gamma factor for active seismic earth pressure (kad)
        S1.S(j).F_LP = 1.35 'Gamma coefficient of live load to be used in bearing capacity
        S1.S(j).F_LV = 1.35 'Gamma coefficient of live load external stability
        S1.S(j).F_ANCH_P = 1.11 'Load factor for passive anchor resistance
        S1.S(j).F_ANCH_T = 1 'Load factor for anchor tendon tension
        S1.S(j).F_Wall = 1 'Gamma coeffcient of reinforced concrete structural elements
        S1.S(j).F_gDSTAB = 1 'Reduction factor for disturbing moment in dstab (favors safety)
        S1.S(j).F_gSTAB = 1 'Increase of stability moment in dstab (favors safety)
        S1.S(j).F_RES = 1.33 'Partial factor for earth resistance 1.1 or 1.25 for hattish
        S1.S(j).F_WaterDR = 1 'Factor for water pressure in drive cases
        S1.S(j).F_WaterRES = 1 'Factor for water pressure in resisting cases
        S1.S(j).F_HYDgDST = 1 'Hydrodynamic water load in dstab: disturbing moment
        S1.S(j).F_HYDgSTAB = 1 'Hydrodynamic water load in dstab: stabilizing moment
        S1.S(j).F_DriveEarth = 1.35 'Load factor for earth/surface pressure in drive cases
        S1.S(j).UseGlobalMultiplierInParatie = True
        S1.S(j).F_LPfavor = 1
        S1.S(j).F_LVfavor = 0
        S1.S(j).UseWallFS = False 'wall: include bearing in the check
        S1.S(j).AllowFSgeoUSER = True 'Usage of geonailfactors
        S1.S(j).IsService = False 'Marking Limit state
        S1.S(j).F_Qskin = 1 '1 Piles
        S1.S(j).F_QskinNails = 1.54 '2 Nails
        S1.S(j).F_QskinNailsTests = 1.39

        S1.S(j).F_CnailM = 1 'DSTAB Strength adjustment factor soil nail strength
        S1.S(j).F_FrNailM = 1 'DSTAB Strength adjustment factor soil nail friction
        S1.S(j).F_SuNailM = 1 'DSTAB Strength adjustment factor soil nail shear strength
        S1.S(j).F_PL = 1 'Force factor for line load from pressure
        S1.S(j).F_EksB = 1 'Force factor for traffic load to be used in external stability
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).RcombPiles = 0 'Pile Resistance combination 0...n
        S1.S(j).RcombHelical = 2 'Pile Resistance combination Helical 0...n
        S1.S(j).F_Slope = 1 'Load factor for bearing and sliding tests in Helical pile Rstbite formula
        S1.S(j).F_Bearing = 1.818 'Load factor for bearing in Helical pile Rstbite formula
        S1.S(j).F_Sliding = 1 'Load factor for sliding in Helical pile Rstite formula
        S1.S(j).F_BearingMSE = 1 / 0.65
        S1.S(j).UseOnlyInSlope = False
        S1.S(j).UseInSlope = False
        S1.S(j).UseFS_STR_Nails = False 'Use different fs for stuctural nail capacity
        S1.S(j).FS_STR_NAILS = 1

        S1.S(j).UseCustomFS_DriveActive = True
        S1.S(j).FS_DriveActive = 1.50

        S1.S(j).UseCustomFS_DriveAtRest = True
        S1.S(j).FS_DriveAtRest = 1.35

        S1.S(j).LinkCaseToSpecificSlopeCase = False
        S1.S(j).SlopeLinkCase = 0
        S1.S(j).HasFSslopeRequirements = False
        S1.S(j).FS_SlopeMinRequired_0General = 1
        S1.S(j).FS_SlopeMinRequired_1Excavate = -1
        S1.S(j).FS_SlopeMinRequired_2Temporary = -1
        S1.S(j).FS_SlopeMinRequired_3Permanent = -1
        S1.S(j).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(j).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(j).DivideRatEnd = False
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).UseFS_STR_SoinNailFacing = True
        S1.S(j).FS_STR_SoilNailFacingPermanent = 1.5

        S1.S(j).UseSoilReinf_FS = True

        If S1.S(j).UseSoilReinf_FS Then
            S1.S(j).FS_SteelStrip_Static = 3 / 4
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 0.65
            S1.S(j).FS_SteelGrid_Eq = 0.85
            S1.S(j).FS_Geosynthetics_Static = 0.9
            S1.S(j).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(j).FS_SteelStrip_Static = 1
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 1
            S1.S(j).FS_SteelGrid_Eq = 1
            S1.S(j).FS_Geosynthetics_Static = 1
            S1.S(j).FS_Geosynthetics_Eq = 1
        End If
        S1.S(j).UseCustomGravityWallFactors = True
        S1.S(j).F_gWall_Bearing = 1.25
        S1.S(j).F_gWall_Sliding = 0.9
        S1.S(j).F_gBackFill_Bearing = 1.35
        S1.S(j).F_gBackFill_Sliding = 1
        If UseExtendedDef Then
            S1.S(j).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(j), 2, False)

            S1.S(j).FS_WL.SetValues(0, 0)
            S1.S(j).FS_WS.SetValues(0, 0)
            S1.S(j).FS_WA.SetValues(1, 0)
            S1.S(j).FS_TU.SetValues(1.2, 0.5)
            S1.S(j).FS_TG.SetValues(1, 0)

            S1.S(j).FS_SE.SetValues(1, 0)

            S1.S(j).FS_FR.SetValues(1, 0)
            S1.S(j).Name = "Strength II"
        End If
        j = 4
        ' Strength III
        S1.S(j).Name = "Strength III"
        S1.S(j).Description = " "
        S1.S(j).F_C = 1 'Gamma coefficient of shear strength of cohesion
        S1.S(j).F_Fr = 1 'Gamma coefficient of internal friction
        S1.S(j).F_Su = 1 'Gamma coefficient of undrained shear strentgh
        S1.S(j).F_EQ = 0 'Gamma factor for active seismic earth pressure (kad)
        S1.S(j).F_LP = 1.35 'Gamma coefficient of live load to be used in bearing capacity
        S1.S(j).F_LV = 0 'Gamma coefficient of live load external stability
        S1.S(j).F_ANCH_P = 1.11 'Load factor for passive anchor resistance
        S1.S(j).F_ANCH_T = 1 'Load factor for anchor tendon tension
        S1.S(j).F_Wall = 1 'Gamma coeffcient of reinforced concrete structural elements
        S1.S(j).F_gDSTAB = 1 'Reduction factor for disturbing moment in dstab (favors safety)
        S1.S(j).F_gSTAB = 1 'Increase of stability moment in dstab (favors safety)
        S1.S(j).F_RES = 1.33 'Partial factor for earth resistance 1.1 or 1.25 for hattish
        S1.S(j).F_WaterDR = 1 'Factor for water pressure in drive cases
        S1.S(j).F_WaterRES = 1 'Factor for water pressure in resisting cases
        S1.S(j).F_HYDgDST = 1 'Hydrodynamic water load in dstab: disturbing moment
        S1.S(j).F_HYDgSTAB = 1 'Hydrodynamic water load in dstab: stabilizing moment
        S1.S(j).F_DriveEarth = 1.35 'Load factor for earth/surface pressure in drive cases
        S1.S(j).UseGlobalMultiplierInParatie = True
        S1.S(j).F_LPfavor = 1
        S1.S(j).F_LVfavor = 0
        S1.S(j).UseWallFS = False 'wall: include bearing in the check
        S1.S(j).AllowFSgeoUSER = True 'Usage of geonailfactors
        S1.S(j).IsService = False 'Marking Limit state
        S1.S(j).F_Qskin = 1 '1 Piles
        S1.S(j).F_QskinNails = 1.54 '2 Nails
        S1.S(j).F_QskinNailsTests = 1.39

        S1.S(j).F_CnailM = 1 'DSTAB Strength adjustment factor soil nail strength
        S1.S(j).F_FrNailM = 1 'DSTAB Strength adjustment factor soil nail friction
        S1.S(j).F_SuNailM = 1 'DSTAB Strength adjustment factor soil nail shear strength
        S1.S(j).F_PL = 1 'Force factor for line load from pressure
        S1.S(j).F_EksB = 1 'Force factor for traffic load to be used in external stability
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).RcombPiles = 0 'Pile Resistance combination 0...n
        S1.S(j).RcombHelical = 2 'Pile Resistance combination Helical 0...n
        S1.S(j).F_Slope = 1 'Load factor for bearing and sliding tests in Helical pile Rstbite formula
        S1.S(j).F_Bearing = 1.818 'Load factor for bearing in Helical pile Rstbite formula
        S1.S(j).F_Sliding = 1 'Load factor for sliding in Helical pile Rstite formula
        S1.S(j).F_BearingMSE = 1 / 0.65
        S1.S(j).UseOnlyInSlope = False
        S1.S(j).UseInSlope = False
        S1.S(j).UseFS_STR_Nails = False 'Use different fs for stuctural nail capacity
        S1.S(j).FS_STR_NAILS = 1

        S1.S(j).UseCustomFS_DriveActive = True
        S1.S(j).FS_DriveActive = 1.50

        S1.S(j).UseCustomFS_DriveAtRest = True
        S1.S(j).FS_DriveAtRest = 1.35

        S1.S(j).LinkCaseToSpecificSlopeCase = False
        S1.S(j).SlopeLinkCase = 0
        S1.S(j).HasFSslopeRequirements = False
        S1.S(j).FS_SlopeMinRequired_0General = 1
        S1.S(j).FS_SlopeMinRequired_1Excavate = -1
        S1.S(j).FS_SlopeMinRequired_2Temporary = -1
        S1.S(j).FS_SlopeMinRequired_3Permanent = -1
        S1.S(j).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(j).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(j).DivideRatEnd = False
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).UseFS_STR_SoinNailFacing = True
        S1.S(j).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(j).UseSoilReinf_FS = True

        If S1.S(j).UseSoilReinf_FS Then
            S1.S(j).FS_SteelStrip_Static = 3 / 4
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 0.65
            S1.S(j).FS_SteelGrid_Eq = 0.85
            S1.S(j).FS_Geosynthetics_Static = 0.9
            S1.S(j).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(j).FS_SteelStrip_Static = 1
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 1
            S1.S(j).FS_SteelGrid_Eq = 1
            S1.S(j).FS_Geosynthetics_Static = 1
            S1.S(j).FS_Geosynthetics_Eq = 1
        End If
        S1.S(j).UseCustomGravityWallFactors = True
        S1.S(j).F_gWall_Bearing = 1.25
        S1.S(j).F_gWall_Sliding = 0.9
        S1.S(j).F_gBackFill_Bearing = 1.35
        S1.S(j).F_gBackFill_Sliding = 1
        If UseExtendedDef Then
            S1.S(j).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(j), 3, False)

            S1.S(j).FS_WA.SetValues(1, 0)
            ' Strength III is the only case with FS_WS at 1 while FS_WL stays 0.
            S1.S(j).FS_WS.SetValues(1, 0)
            S1.S(j).FS_WL.SetValues(0, 0)

            S1.S(j).FS_FR.SetValues(1, 0)
            S1.S(j).FS_TU.SetValues(1.2, 0.5)
            S1.S(j).FS_TG.SetValues(1, 0)

            S1.S(j).FS_SE.SetValues(1, 0)

            S1.S(j).Name = "Strength III"
        End If
        j = 5
        'Strength IV
        S1.S(j).Name = "Strength IV"
        S1.S(j).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"
        S1.S(j).F_C = 1 'Gamma coefficient of shear strength of cohesion
        S1.S(j).F_Fr = 1 'Gamma coefficient of internal friction
        S1.S(j).F_Su = 1 'Gamma coefficient of undrained shear strentgh
        S1.S(j).F_EQ = 0 'Gamma factor for active seismic earth pressure (kad)
        S1.S(j).F_LP = 1.35 'Gamma coefficient of live load to be used in bearing capacity
        S1.S(j).F_LV = 0 'Gamma coefficient of live load external stability
        S1.S(j).F_ANCH_P = 1.11 'Load factor for passive anchor resistance
        S1.S(j).F_ANCH_T = 1 'Load factor for anchor tendon tension
        S1.S(j).F_Wall = 1 'Gamma coeffcient of reinforced concrete structural elements
        S1.S(j).F_gDSTAB = 1 'Reduction factor for disturbing moment in dstab (favors safety)
        S1.S(j).F_gSTAB = 1 'Increase of stability moment in dstab (favors safety)
        S1.S(j).F_RES = 1.33 'Partial factor for earth resistance 1.1 or 1.25 for hattish
        S1.S(j).F_WaterDR = 1 'Factor for water pressure in drive cases
        S1.S(j).F_WaterRES = 1 'Factor for water pressure in resisting cases
        S1.S(j).F_HYDgDST = 1 'Hydrodynamic water load in dstab: disturbing moment
        S1.S(j).F_HYDgSTAB = 1 'Hydrodynamic water load in dstab: stabilizing moment
        S1.S(j).F_DriveEarth = 1.35 'Load factor for earth/surface pressure in drive cases
        S1.S(j).UseGlobalMultiplierInParatie = True
        S1.S(j).F_LPfavor = 1
        S1.S(j).F_LVfavor = 0
        S1.S(j).UseWallFS = False 'wall: include bearing in the check
        S1.S(j).AllowFSgeoUSER = True 'Usage of geonailfactors
        S1.S(j).IsService = False 'Marking Limit state
        S1.S(j).F_Qskin = 1 '1 Piles
        S1.S(j).F_QskinNails = 1.54 '2 Nails
        S1.S(j).F_QskinNailsTests = 1.39

        S1.S(j).F_CnailM = 1 'DSTAB Strength adjustment factor soil nail strength
        S1.S(j).F_FrNailM = 1 'DSTAB Strength adjustment factor soil nail friction
        S1.S(j).F_SuNailM = 1 'DSTAB Strength adjustment factor soil nail shear strength
        S1.S(j).F_PL = 1 'Force factor for line load from pressure
        S1.S(j).F_EksB = 1 'Force factor for traffic load to be used in external stability
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).RcombPiles = 0 'Pile Resistance combination 0...n
        S1.S(j).RcombHelical = 2 'Pile Resistance combination Helical 0...n
        S1.S(j).F_Slope = 1 'Load factor for bearing and sliding tests in Helical pile Rstbite formula
        S1.S(j).F_Bearing = 1.818 'Load factor for bearing in Helical pile Rstbite formula
        S1.S(j).F_Sliding = 1 'Load factor for sliding in Helical pile Rstite formula
        S1.S(j).F_BearingMSE = 1 / 0.65
        S1.S(j).UseOnlyInSlope = False
        S1.S(j).UseInSlope = False
        S1.S(j).UseFS_STR_Nails = False 'Use different fs for stuctural nail capacity
        S1.S(j).FS_STR_NAILS = 1

        S1.S(j).UseCustomFS_DriveActive = True
        S1.S(j).FS_DriveActive = 1.50

        S1.S(j).UseCustomFS_DriveAtRest = True
        S1.S(j).FS_DriveAtRest = 1.35

        S1.S(j).LinkCaseToSpecificSlopeCase = False
        S1.S(j).SlopeLinkCase = 0
        S1.S(j).HasFSslopeRequirements = False
        S1.S(j).FS_SlopeMinRequired_0General = 1
        S1.S(j).FS_SlopeMinRequired_1Excavate = -1
        S1.S(j).FS_SlopeMinRequired_2Temporary = -1
        S1.S(j).FS_SlopeMinRequired_3Permanent = -1
        S1.S(j).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(j).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(j).DivideRatEnd = False
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).UseFS_STR_SoinNailFacing = True
        S1.S(j).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(j).UseSoilReinf_FS = True

        If S1.S(j).UseSoilReinf_FS Then
            S1.S(j).FS_SteelStrip_Static = 3 / 4
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 0.65
            S1.S(j).FS_SteelGrid_Eq = 0.85
            S1.S(j).FS_Geosynthetics_Static = 0.9
            S1.S(j).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(j).FS_SteelStrip_Static = 1
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 1
            S1.S(j).FS_SteelGrid_Eq = 1
            S1.S(j).FS_Geosynthetics_Static = 1
            S1.S(j).FS_Geosynthetics_Eq = 1
        End If
        S1.S(j).UseCustomGravityWallFactors = True
        S1.S(j).F_gWall_Bearing = 1.25
        S1.S(j).F_gWall_Sliding = 0.9
        S1.S(j).F_gBackFill_Bearing = 1.35
        S1.S(j).F_gBackFill_Sliding = 1
        If UseExtendedDef Then
            S1.S(j).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(j), 4, False)

            S1.S(j).FS_WA.SetValues(1, 0)
            S1.S(j).FS_WS.SetValues(0, 0)
            S1.S(j).FS_WL.SetValues(0, 0)

            S1.S(j).FS_FR.SetValues(1, 0)
            S1.S(j).FS_TU.SetValues(1.2, 0.5)
            ' Unlike the other strength cases, Strength IV sets FS_TG and FS_SE to 0.
            S1.S(j).FS_TG.SetValues(0, 0)

            S1.S(j).FS_SE.SetValues(0, 0)
        End If
        j = 6

        S1.S(j).Name = "Strength V"
        S1.S(j).Description = "Load combination relating for wind"
        S1.S(j).F_C = 1 'Gamma coefficient of shear strength of cohesion
        S1.S(j).F_Fr = 1 'Gamma coefficient of internal friction
        S1.S(j).F_Su = 1 'Gamma coefficient of undrained shear strentgh
        S1.S(j).F_EQ = 0 'Gamma factor for active seismic earth pressure (kad)
        S1.S(j).F_LP = 1.35 'Gamma coefficient of live load to be used in bearing capacity
        S1.S(j).F_LV = 1.35 'Gamma coefficient of live load external stability
        S1.S(j).F_ANCH_P = 1.11 'Load factor for passive anchor resistance
        S1.S(j).F_ANCH_T = 1 'Load factor for anchor tendon tension
        S1.S(j).F_Wall = 1 'Gamma coeffcient of reinforced concrete structural elements
        S1.S(j).F_gDSTAB = 1 'Reduction factor for disturbing moment in dstab (favors safety)
        S1.S(j).F_gSTAB = 1 'Increase of stability moment in dstab (favors safety)
        S1.S(j).F_RES = 1.33 'Partial factor for earth resistance 1.1 or 1.25 for hattish
        S1.S(j).F_WaterDR = 1 'Factor for water pressure in drive cases
        S1.S(j).F_WaterRES = 1 'Factor for water pressure in resisting cases
        S1.S(j).F_HYDgDST = 1 'Hydrodynamic water load in dstab: disturbing moment
        S1.S(j).F_HYDgSTAB = 1 'Hydrodynamic water load in dstab: stabilizing moment
        S1.S(j).F_DriveEarth = 1.35 'Load factor for earth/surface pressure in drive cases
        S1.S(j).UseGlobalMultiplierInParatie = True
        S1.S(j).F_LPfavor = 1
        S1.S(j).F_LVfavor = 0
        S1.S(j).UseWallFS = False 'wall: include bearing in the check
        S1.S(j).AllowFSgeoUSER = True 'Usage of geonailfactors
        S1.S(j).IsService = False 'Marking Limit state
        S1.S(j).F_Qskin = 1 '1 Piles
        S1.S(j).F_QskinNails = 1.54 '2 Nails
        S1.S(j).F_QskinNailsTests = 1.39

        S1.S(j).F_CnailM = 1 'DSTAB Strength adjustment factor soil nail strength
        S1.S(j).F_FrNailM = 1 'DSTAB Strength adjustment factor soil nail friction
        S1.S(j).F_SuNailM = 1 'DSTAB Strength adjustment factor soil nail shear strength
        S1.S(j).F_PL = 1 'Force factor for line load from pressure
        S1.S(j).F_EksB = 1 'Force factor for traffic load to be used in external stability
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).RcombPiles = 0 'Pile Resistance combination 0...n
        S1.S(j).RcombHelical = 2 'Pile Resistance combination Helical 0...n
        S1.S(j).F_Slope = 1 'Load factor for bearing and sliding tests in Helical pile Rstbite formula
        S1.S(j).F_Bearing = 1.818 'Load factor for bearing in Helical pile Rstbite formula
        S1.S(j).F_Sliding = 1 'Load factor for sliding in Helical pile Rstite formula
        S1.S(j).F_BearingMSE = 1 / 0.65
        S1.S(j).UseOnlyInSlope = False
        S1.S(j).UseInSlope = False
        S1.S(j).UseFS_STR_Nails = False 'Use different fs for stuctural nail capacity
        S1.S(j).FS_STR_NAILS = 1

        S1.S(j).UseCustomFS_DriveActive = True
        S1.S(j).FS_DriveActive = 1.50

        S1.S(j).UseCustomFS_DriveAtRest = True
        S1.S(j).FS_DriveAtRest = 1.35

        S1.S(j).LinkCaseToSpecificSlopeCase = False
        S1.S(j).SlopeLinkCase = 0
        S1.S(j).HasFSslopeRequirements = False
        S1.S(j).FS_SlopeMinRequired_0General = 1
        S1.S(j).FS_SlopeMinRequired_1Excavate = -1
        S1.S(j).FS_SlopeMinRequired_2Temporary = -1
        S1.S(j).FS_SlopeMinRequired_3Permanent = -1
        S1.S(j).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(j).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(j).DivideRatEnd = False
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).UseFS_STR_SoinNailFacing = True
        S1.S(j).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(j).UseSoilReinf_FS = True

        If S1.S(j).UseSoilReinf_FS Then
            S1.S(j).FS_SteelStrip_Static = 3 / 4
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 0.65
            S1.S(j).FS_SteelGrid_Eq = 0.85
            S1.S(j).FS_Geosynthetics_Static = 0.9
            S1.S(j).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(j).FS_SteelStrip_Static = 1
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 1
            S1.S(j).FS_SteelGrid_Eq = 1
            S1.S(j).FS_Geosynthetics_Static = 1
            S1.S(j).FS_Geosynthetics_Eq = 1
        End If
        S1.S(j).UseCustomGravityWallFactors = True
        S1.S(j).F_gWall_Bearing = 1.25
        S1.S(j).F_gWall_Sliding = 0.9
        S1.S(j).F_gBackFill_Bearing = 1.35
        S1.S(j).F_gBackFill_Sliding = 1
        If UseExtendedDef Then
            S1.S(j).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(j), 5, False)

            S1.S(j).FS_WA.SetValues(1, 0)
            S1.S(j).FS_WS.SetValues(1, 0)
            ' Strength V is the only case with both FS_WS and FS_WL at 1.
            S1.S(j).FS_WL.SetValues(1, 0)

            S1.S(j).FS_FR.SetValues(1, 0)
            S1.S(j).FS_TU.SetValues(1.2, 0.5)
            S1.S(j).FS_TG.SetValues(1, 0)

            S1.S(j).FS_SE.SetValues(1, 0)
        End If

        j = 7
        S1.S(j).Name = "Extreme I"
        S1.S(j).Description = "EQK: Load combination including earthquake, load factor gammaEQ might have to be determined for each project."
        S1.S(j).F_C = 1 'Gamma coefficient of shear strength of cohesion
        S1.S(j).F_Fr = 1 'Gamma coefficient of internal friction
        S1.S(j).F_Su = 1 'Gamma coefficient of undrained shear strentgh
        ' F_EQ is 1 only in Extreme I; every service, strength and other extreme case sets it to 0.
        S1.S(j).F_EQ = 1 'Gamma factor for active seismic earth pressure (kad)
        S1.S(j).F_LP = 1 'Gamma coefficient of live load to be used in bearing capacity
        S1.S(j).F_LV = 0.5 'Gamma coefficient of live load external stability
        S1.S(j).F_ANCH_P = 1.11 'Load factor for passive anchor resistance
        S1.S(j).F_ANCH_T = 1 'Load factor for anchor tendon tension
        S1.S(j).F_Wall = 1 'Gamma coeffcient of reinforced concrete structural elements
        S1.S(j).F_gDSTAB = 1 'Reduction factor for disturbing moment in dstab (favors safety)
        S1.S(j).F_gSTAB = 1 'Increase of stability moment in dstab (favors safety)
        S1.S(j).F_RES = 1 'Partial factor for earth resistance
        S1.S(j).F_WaterDR = 1 'Factor for water pressure in drive cases
        S1.S(j).F_WaterRES = 1 'Factor for water pressure in resisting cases
        S1.S(j).F_HYDgDST = 1 'Hydrodynamic water load in dstab: disturbing moment
        S1.S(j).F_HYDgSTAB = 1 'Hydrodynamic water load in dstab: stabilizing moment
        S1.S(j).F_DriveEarth = 1 'Load factor for earth/surface pressure in drive cases
        S1.S(j).UseGlobalMultiplierInParatie = True
        S1.S(j).F_LPfavor = 1
        S1.S(j).F_LVfavor = 0
        S1.S(j).UseWallFS = False 'wall: include bearing in the check
        S1.S(j).AllowFSgeoUSER = True 'Usage of geonailfactors
        S1.S(j).IsService = False 'Marking Limit state
        S1.S(j).F_Qskin = 1 '1 Piles
        S1.S(j).F_QskinNails = 1.54 '2 Nails
        S1.S(j).F_QskinNailsTests = 1.39

        S1.S(j).F_CnailM = 1 'DSTAB Strength adjustment factor soil nail strength
        S1.S(j).F_FrNailM = 1 'DSTAB Strength adjustment factor soil nail friction
        S1.S(j).F_SuNailM = 1 'DSTAB Strength adjustment factor soil nail shear strength
        S1.S(j).F_PL = 1 'Force factor for line load from pressure
        S1.S(j).F_EksB = 1 'Force factor for traffic load to be used in external stability
        S1.S(j).RcombPiles = 0 'Pile Resistance combination 0...n
        S1.S(j).RcombHelical = 2 'Pile Resistance combination Helical 0...n
        S1.S(j).F_Slope = 1 'Load factor for bearing and sliding tests in Helical pile Rstbite formula
        S1.S(j).F_Bearing = 1.818 'Load factor for bearing in Helical pile Rstbite formula
        S1.S(j).F_Sliding = 1 'Load factor for sliding in Helical pile Rstite formula
        S1.S(j).F_BearingMSE = 1 / 0.65
        S1.S(j).UseOnlyInSlope = False
        S1.S(j).UseInSlope = False
        S1.S(j).UseFS_STR_Nails = False 'Use different fs for stuctural nail capacity
        S1.S(j).FS_STR_NAILS = 1

        S1.S(j).UseCustomFS_DriveActive = True
        S1.S(j).FS_DriveActive = 1

        S1.S(j).UseCustomFS_DriveAtRest = True
        S1.S(j).FS_DriveAtRest = 1

        S1.S(j).LinkCaseToSpecificSlopeCase = False
        S1.S(j).SlopeLinkCase = 0
        S1.S(j).HasFSslopeRequirements = False
        S1.S(j).FS_SlopeMinRequired_0General = 1
        S1.S(j).FS_SlopeMinRequired_1Excavate = -1
        S1.S(j).FS_SlopeMinRequired_2Temporary = -1
        S1.S(j).FS_SlopeMinRequired_3Permanent = -1
        S1.S(j).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(j).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(j).DivideRatEnd = False
        S1.S(j).FS_STR_SoilNailFacing = 1.35
        S1.S(j).UseFS_STR_SoinNailFacing = True
        S1.S(j).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(j).UseSoilReinf_FS = True

        If S1.S(j).UseSoilReinf_FS Then
            S1.S(j).FS_SteelStrip_Static = 3 / 4
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 0.65
            S1.S(j).FS_SteelGrid_Eq = 0.85
            S1.S(j).FS_Geosynthetics_Static = 0.9
            S1.S(j).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(j).FS_SteelStrip_Static = 1
            S1.S(j).FS_SteelStrip_Eq = 1
            S1.S(j).FS_SteelGrid_Static = 1
            S1.S(j).FS_SteelGrid_Eq = 1
            S1.S(j).FS_Geosynthetics_Static = 1
            S1.S(j).FS_Geosynthetics_Eq = 1

        End If
        S1.S(j).UseCustomGravityWallFactors = True
        S1.S(j).F_gWall_Bearing = 1.25
        S1.S(j).F_gWall_Sliding = 0.9
        S1.S(j).F_gBackFill_Bearing = 1.35
        S1.S(j).F_gBackFill_Sliding = 1
        If UseExtendedDef Then
            S1.S(j).UseExtendedAASHTOdefinitions = True
            SetAASHTOcaseFactors(S1.S(j), 6, False)

            S1.S(j).FS_WA.SetValues(1, 0)
            S1.S(j).FS_WS.SetValues(0, 0)
            S1.S(j).FS_WL.SetValues(0, 0)

            S1.S(j).FS_FR.SetValues(1, 0)
            S1.S(j).FS_TU.SetValues(0, 0)
            S1.S(j).FS_TG.SetValues(0, 0)

            S1.S(j).FS_SE.SetValues(0, 0)
        End If
        ' Index 8 is only written when ResetCases(8) ran above. Moving this case out of the guard
        ' would address an index the non-extended reset was not asked for.
        If UseExtendedDef Then


            j = 8
            S1.S(j).Name = "Extreme II"
            S1.S(j).Description = "Extreme load other than seismic"
            S1.S(j).F_C = 1 'Gamma coefficient of shear strength of cohesion
            S1.S(j).F_Fr = 1 'Gamma coefficient of internal friction
            S1.S(j).F_Su = 1 'Gamma coefficient of undrained shear strentgh
            S1.S(j).F_EQ = 0 'Gamma factor for active seismic earth pressure (kad)
            S1.S(j).F_LP = 1 'Gamma coefficient of live load to be used in bearing capacity
            S1.S(j).F_LV = 0.5 'Gamma coefficient of live load external stability
            S1.S(j).F_ANCH_P = 1.11 'Load factor for passive anchor resistance
            S1.S(j).F_ANCH_T = 1 'Load factor for anchor tendon tension
            S1.S(j).F_Wall = 1 'Gamma coeffcient of reinforced concrete structural elements
            S1.S(j).F_gDSTAB = 1 'Reduction factor for disturbing moment in dstab (favors safety)
            S1.S(j).F_gSTAB = 1 'Increase of stability moment in dstab (favors safety)
            S1.S(j).F_RES = 1 'Partial factor for earth resistance
            S1.S(j).F_WaterDR = 1 'Factor for water pressure in drive cases
            S1.S(j).F_WaterRES = 1 'Factor for water pressure in resisting cases
            S1.S(j).F_HYDgDST = 1 'Hydrodynamic water load in dstab: disturbing moment
            S1.S(j).F_HYDgSTAB = 1 'Hydrodynamic water load in dstab: stabilizing moment
            S1.S(j).F_DriveEarth = 1 'Load factor for earth/surface pressure in drive cases
            S1.S(j).UseGlobalMultiplierInParatie = True
            S1.S(j).F_LPfavor = 1
            S1.S(j).F_LVfavor = 0
            S1.S(j).UseWallFS = False 'wall: include bearing in the check
            S1.S(j).AllowFSgeoUSER = True 'Usage of geonailfactors
            S1.S(j).IsService = False 'Marking Limit state
            S1.S(j).F_Qskin = 1 '1 Piles
            S1.S(j).F_QskinNails = 1.54 '2 Nails
            S1.S(j).F_QskinNailsTests = 1.39

            S1.S(j).F_CnailM = 1 'DSTAB Strength adjustment factor soil nail strength
            S1.S(j).F_FrNailM = 1 'DSTAB Strength adjustment factor soil nail friction
            S1.S(j).F_SuNailM = 1 'DSTAB Strength adjustment factor soil nail shear strength
            S1.S(j).F_PL = 1 'Force factor for line load from pressure
            S1.S(j).F_EksB = 1 'Force factor for traffic load to be used in external stability
            S1.S(j).RcombPiles = 0 'Pile Resistance combination 0...n
            S1.S(j).RcombHelical = 2 'Pile Resistance combination Helical 0...n
            S1.S(j).F_Slope = 1 'Load factor for bearing and sliding tests in Helical pile Rstbite formula
            S1.S(j).F_Bearing = 1.818 'Load factor for bearing in Helical pile Rstbite formula
            S1.S(j).F_Sliding = 1 'Load factor for sliding in Helical pile Rstite formula
            S1.S(j).F_BearingMSE = 1 / 0.65
            S1.S(j).UseOnlyInSlope = False
            S1.S(j).UseInSlope = False
            S1.S(j).UseFS_STR_Nails = False 'Use different fs for stuctural nail capacity
            S1.S(j).FS_STR_NAILS = 1

            S1.S(j).UseCustomFS_DriveActive = True
            S1.S(j).FS_DriveActive = 1

            S1.S(j).UseCustomFS_DriveAtRest = True
            S1.S(j).FS_DriveAtRest = 1

            S1.S(j).LinkCaseToSpecificSlopeCase = False
            S1.S(j).SlopeLinkCase = 0
            S1.S(j).HasFSslopeRequirements = False
            S1.S(j).FS_SlopeMinRequired_0General = 1
            S1.S(j).FS_SlopeMinRequired_1Excavate = -1
            S1.S(j).FS_SlopeMinRequired_2Temporary = -1
            S1.S(j).FS_SlopeMinRequired_3Permanent = -1
            S1.S(j).FS_SlopeMinRequired_5ExtremeWater = -1
            S1.S(j).FS_SlopeMinRequired_4ExtremeEQK = -1

            S1.S(j).DivideRatEnd = False
            S1.S(j).FS_STR_SoilNailFacing = 1.35
            S1.S(j).UseFS_STR_SoinNailFacing = True
            S1.S(j).FS_STR_SoilNailFacingPermanent = 1.5
            S1.S(j).UseSoilReinf_FS = True

            If S1.S(j).UseSoilReinf_FS Then
                S1.S(j).FS_SteelStrip_Static = 3 / 4
                S1.S(j).FS_SteelStrip_Eq = 1
                S1.S(j).FS_SteelGrid_Static = 0.65
                S1.S(j).FS_SteelGrid_Eq = 0.85
                S1.S(j).FS_Geosynthetics_Static = 0.9
                S1.S(j).FS_Geosynthetics_Eq = 1.2
            Else
                S1.S(j).FS_SteelStrip_Static = 1
                S1.S(j).FS_SteelStrip_Eq = 1
                S1.S(j).FS_SteelGrid_Static = 1
                S1.S(j).FS_SteelGrid_Eq = 1
                S1.S(j).FS_Geosynthetics_Static = 1
                S1.S(j).FS_Geosynthetics_Eq = 1
            End If
            S1.S(j).UseCustomGravityWallFactors = True
            S1.S(j).F_gWall_Bearing = 1.25
            S1.S(j).F_gWall_Sliding = 0.9
            S1.S(j).F_gBackFill_Bearing = 1.35
            S1.S(j).F_gBackFill_Sliding = 1
            If UseExtendedDef Then
                S1.S(j).UseExtendedAASHTOdefinitions = True
                SetAASHTOcaseFactors(S1.S(j), 7, False)

                S1.S(j).FS_WA.SetValues(1, 0)
                S1.S(j).FS_WS.SetValues(0, 0)
                S1.S(j).FS_WL.SetValues(0, 0)

                S1.S(j).FS_FR.SetValues(1, 0)
                S1.S(j).FS_TU.SetValues(0, 0)
                S1.S(j).FS_TG.SetValues(0, 0)

                S1.S(j).FS_SE.SetValues(0, 0)
            End If


        End If
    End Sub

End Module
