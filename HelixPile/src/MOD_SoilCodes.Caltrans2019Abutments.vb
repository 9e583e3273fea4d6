Partial Module MOD_SoilCodes


  Sub Set_CALTRANS_2019_ABUTMENTS(ByRef S1 As General_SoilCode, Optional ByVal OverWriteName As String = "", Optional ByVal UseExtendedDef As Boolean = True)
    ' Slots 0 through 7 are written below, so the argument here must keep index 7 valid. Adding a
    ' case means raising this value too.
    S1.ResetCases(7)
    ' The flag and the mode value are set as a pair, so code that reads HasGeneralCodeMode finds
    ' GeneralCodeMode already assigned.
    S1.HasGeneralCodeMode = True
    S1.GeneralCodeMode = Caltrans2019_abutments

    S1.Name = "CALTRANS LRFD 8-2019 (ABUTMENTS))"
    ' An empty OverWriteName keeps the default name set above.
    If OverWriteName <> "" Then
      S1.Name = OverWriteName
    End If

    ' These sizes are fixed here and do not follow the case count given to ResetCases. Adding load
    ' cases leaves the pile resistance case layout unchanged.
    S1.RedimPileResistanceCases(2, 2)

    ' This local object is used only to load service defaults into S1.PileR and is not stored.
    Dim PRFactors As New PileResistanceFactors(0)
    PRFactors.SetDefaultServiceUSA(S1.PileR)
    ' S1.PileR_AASHTO is filled separately from S1.PileR. HasAASHTOdefs is raised only after it
    ' has been set up.
    SetUpAASHTO_PileResistanceFactors_9TH_CALTRANS_2019_AMEDMENTS(S1.PileR_AASHTO)
    S1.HasAASHTOdefs = True
    ' Every block sets i and then writes only through S1.S(i). A block copied without updating i
    ' silently overwrites the previous case instead of filling its own slot.
    Dim i As Integer

    'Case Serviceability Limit State I
    i = 0


    S1.S(i).Name = "Service I"
    S1.S(i).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"
    S1.S(i).F_C = 1.0
    S1.S(i).F_Fr = 1.0
    S1.S(i).F_Su = 1.0
    ' F_EQ is 0 in all eight cases, however it is written (0, 0.0 or 0.0 / 1.2).
    S1.S(i).F_EQ = 0.0
    S1.S(i).F_LP = 1.0
    S1.S(i).F_LV = 1.0
    S1.S(i).F_ANCH_P = 1.0
    S1.S(i).F_ANCH_T = 1.0
    S1.S(i).F_Wall = 1.0
    S1.S(i).F_gDSTAB = 1.0
    S1.S(i).F_gSTAB = 1.0
    S1.S(i).F_RES = 1.0
    S1.S(i).F_WaterDR = 1.0
    S1.S(i).F_WaterRES = 1.0
    S1.S(i).F_HYDgDST = 1.0
    S1.S(i).F_HYDgSTAB = 1.0
    S1.S(i).F_DriveEarth = 1.0
    S1.S(i).UseGlobalMultiplierInParatie = False
    S1.S(i).F_LPfavor = 1.0
    S1.S(i).F_LVfavor = 1.0
    S1.S(i).UseWallFS = False
    S1.S(i).AllowFSgeoUSER = True
    ' IsService is True only in this slot. Every other case sets it False.
    S1.S(i).IsService = True
    S1.S(i).F_Qskin = 1.0 'global
    ' The nail skin factors are 2.0 and 1.8 (with tests) only in Service I. All seven other cases
    ' use 1.54 and 1.39, so a change to the non-service pair must be made in seven blocks.
    S1.S(i).F_QskinNails = 2.0 'global codes
    S1.S(i).F_QskinNailsTests = 1.8
    S1.S(i).F_CnailM = 1.0
    S1.S(i).F_FrNailM = 1.0
    S1.S(i).F_SuNailM = 1.0
    S1.S(i).F_PL = 1.0
    S1.S(i).F_EksB = 1.0
    ' Pile resistances are never combined in any case here, while helical resistances always use
    ' sum and average. Every case sets the same pair.
    S1.S(i).RcombPiles = SoilCodeCase.PileRcombinationCodes.DoNotCombine
    S1.S(i).RcombHelical = SoilCodeCase.PileRcombinationCodes.UseSumAndAvgForCase
    S1.S(i).F_Slope = 1.0
    S1.S(i).F_Bearing = 1.0
    S1.S(i).F_Sliding = 1.0
    S1.S(i).F_BearingMSE = 1.0

    S1.S(i).UseOnlyInSlope = False
    ' UseInSlope is True only in Service I, and UseOnlyInSlope is False in all eight cases. So
    ' this is the one case offered to slope analysis, and it still serves the other analyses.
    S1.S(i).UseInSlope = True

    'ADD SOIL NAIL and other factors
    S1.S(i).UseFS_STR_Nails = True
    ' Nail structural FS is on at 2.0 only in Service I. The other cases switch it off and store
    ' 1.0.
    S1.S(i).FS_STR_NAILS = 2.0
    S1.S(i).UseCustomFS_DriveActive = False
    ' Both drive factors stay off at 1.0 here. The strength and construction cases switch them on
    ' with 1.5 for active and 1.35 for at-rest.
    S1.S(i).FS_DriveActive = 1.0
    S1.S(i).UseCustomFS_DriveAtRest = False
    S1.S(i).FS_DriveAtRest = 1.0

    S1.S(i).LinkCaseToSpecificSlopeCase = False
    ' No case links to a specific slope case, so SlopeLinkCase stays 0 throughout.
    S1.S(i).SlopeLinkCase = 0
    ' Only this case carries slope requirements. The strength and construction cases set this
    ' False.
    S1.S(i).HasFSslopeRequirements = True
    ' The general minimum is 1.0 in all eight cases. It is the only slope minimum that the
    ' non-service cases do not set to -1.
    S1.S(i).FS_SlopeMinRequired_0General = 1.0
    'use  FS.B. 22-08 Highway Geotechnical site investigation, https://caltrans.ca.gov/ementity/AASTHO_Manual_1994/chapter3_2.htm, https://dot.ca.gov/-/media/dot-media/programs/engineering/documents/legacy-manuals/hwy-design-manual/1995-highway-design-manual/chap0700/7-03-calcs-60-a11y.pdf
    S1.S(i).FS_SlopeMinRequired_1Excavate = 1.2
    S1.S(i).FS_SlopeMinRequired_2Temporary = Math.Round(1 + 1.0 / 3, 3)
    ' 6.0 / 13 = 0.461538..., so this stores 1.462 after rounding to three places. The line above
    ' stores 1 + 1/3 rounded, which is 1.333.
    S1.S(i).FS_SlopeMinRequired_3Permanent = Math.Round(1 + 6.0 / 13, 3)
    ' Both extreme-event minima are 1.1, below the 1.2 excavation minimum. They are written in
    ' reverse order of their numeric suffixes, which has no effect because these are plain
    ' assignments.
    S1.S(i).FS_SlopeMinRequired_5ExtremeWater = 1.1 'minimum FS to be overriden by slope_MANAGER
    S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = 1.1

    S1.S(i).DivideRatEnd = False
    ' Facing factors are 1.35 temporary and 1.50 permanent, and the flag is on, with identical
    ' values in every case.
    S1.S(i).FS_STR_SoilNailFacing = 1.35
    S1.S(i).UseFS_STR_SoinNailFacing = True
    S1.S(i).FS_STR_SoilNailFacingPermanent = 1.50

    S1.S(i).UseSoilReinf_FS = True
    ' The flag is set True on the line above, so the first set of factors is what gets stored.
    ' Turning the flag to False switches all six reinforcement factors to 1.0.
    If S1.S(i).UseSoilReinf_FS = True Then
      ' For each material the earthquake factor is above the static one: strip 0.75 to 1.0, grid
      ' 0.65 to 0.85, geosynthetics 0.9 to 1.2. All eight cases repeat these six values.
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

    ' The 1.0 values are still written while the flag is off, so the fields hold defined numbers
    ' if the flag is later switched on without new values.
    S1.S(i).UseCustomGravityWallFactors = False
    S1.S(i).F_gWall_Bearing = 1.0
    S1.S(i).F_gWall_Sliding = 1.0
    S1.S(i).F_gBackFill_Bearing = 1.0
    S1.S(i).F_gBackFill_Sliding = 1.0


    'Case Strength Ia
    i = 1


    ' Strength Ia differs from Strength Ib only in the permanent-load pair. The rest of its block
    ' is the template that the later strength and construction cases repeat with small changes.
    S1.S(i).Name = "Strength Ia"
    S1.S(i).Description = "Basic load combination relating to normal use without wind (with min factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
    S1.S(i).F_C = 1.0
    S1.S(i).F_Fr = 1.0
    S1.S(i).F_Su = 1.0
    ' Evaluates to 0. The divisor has no effect while the numerator is 0.
    S1.S(i).F_EQ = 0.0 / 1.2
    S1.S(i).F_LP = 1.0
    ' Live load factor by case: Strength I 1.75, Strength II and Construction I 1.35, Strength
    ' III, Strength V and Construction II 0.
    S1.S(i).F_LV = 1.75
    S1.S(i).F_ANCH_P = 1.11
    S1.S(i).F_ANCH_T = 1.0
    S1.S(i).F_Wall = 1.0
    S1.S(i).F_gDSTAB = 1.0
    S1.S(i).F_gSTAB = 1.0
    S1.S(i).F_RES = 1.33
    S1.S(i).F_WaterDR = 1.0
    S1.S(i).F_WaterRES = 1.0
    S1.S(i).F_HYDgDST = 1.0
    S1.S(i).F_HYDgSTAB = 1.0
    ' F_DriveEarth is 1.35 in all seven non-service cases and 1.0 only in Service I.
    S1.S(i).F_DriveEarth = 1.35
    S1.S(i).UseGlobalMultiplierInParatie = True
    ' Strength Ia takes 0.9 for favorable permanent load and Ib takes 1.0. Together with F_LP (1.0
    ' against 1.35), this is the min and max split named in the two descriptions.
    S1.S(i).F_LPfavor = 0.9
    ' Favorable live load gets 0 in every strength and construction case, against 1.0 in Service
    ' I.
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
    S1.S(i).RcombPiles = SoilCodeCase.PileRcombinationCodes.DoNotCombine
    S1.S(i).RcombHelical = SoilCodeCase.PileRcombinationCodes.UseSumAndAvgForCase
    S1.S(i).F_Slope = 1.0
    ' F_Bearing is 1.818 as a typed constant in each strength and construction case, against 1.0
    ' in Service I.
    S1.S(i).F_Bearing = 1.818
    S1.S(i).F_Sliding = 1.0
    ' Unlike the permanent slope minimum in Service I, this is not rounded and stays 1.461538...
    ' An equality test against 1.462 will not match it.
    S1.S(i).F_BearingMSE = 1 + 6.0 / 13

    S1.S(i).UseOnlyInSlope = False
    S1.S(i).UseInSlope = False

    'ADD SOIL NAIL and other factors
    S1.S(i).UseFS_STR_Nails = False
    S1.S(i).FS_STR_NAILS = 1.0
    ' The custom drive factors are switched on here and in each later case, with the same 1.5 and
    ' 1.35.
    S1.S(i).UseCustomFS_DriveActive = True
    S1.S(i).FS_DriveActive = 1.5
    S1.S(i).UseCustomFS_DriveAtRest = True
    S1.S(i).FS_DriveAtRest = 1.35
    S1.S(i).LinkCaseToSpecificSlopeCase = False
    S1.S(i).SlopeLinkCase = 0
    S1.S(i).HasFSslopeRequirements = False

    ' Even with slope requirements off, the general minimum keeps 1.0, not -1.
    S1.S(i).FS_SlopeMinRequired_0General = 1.0
    ' -1 appears only in cases with HasFSslopeRequirements False. Service I, the only case with
    ' slope requirements, gives positive minima for all six categories.
    S1.S(i).FS_SlopeMinRequired_1Excavate = -1
    S1.S(i).FS_SlopeMinRequired_2Temporary = -1
    S1.S(i).FS_SlopeMinRequired_3Permanent = -1
    S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
    S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

    ' DivideRatEnd is False in all eight cases.
    S1.S(i).DivideRatEnd = False

    S1.S(i).FS_STR_SoilNailFacing = 1.35
    S1.S(i).UseFS_STR_SoinNailFacing = True
    S1.S(i).FS_STR_SoilNailFacingPermanent = 1.50
    ' The flag is set True just above the test, so this case also stores the non-unit
    ' reinforcement factors from the first branch.
    S1.S(i).UseSoilReinf_FS = True

    If S1.S(i).UseSoilReinf_FS = True Then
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

    ' Custom gravity wall factors (1.25, 0.9, 1.35, 1.0) are on in every case except Service I,
    ' which keeps them off at 1.0.
    S1.S(i).UseCustomGravityWallFactors = True
    S1.S(i).F_gWall_Bearing = 1.25
    S1.S(i).F_gWall_Sliding = 0.9
    S1.S(i).F_gBackFill_Bearing = 1.35
    S1.S(i).F_gBackFill_Sliding = 1.0

    ' Extended definitions are written only when UseExtendedDef is True. When it is False,
    ' UseExtendedAASHTOdefinitions and the FS_ pairs keep whatever values they already had.
    If UseExtendedDef = True Then

      ' The flag is raised before SetAASHTOcaseFactors runs, so the case is already marked as
      ' extended when the call and the overrides fill its FS_ pairs.
      S1.S(i).UseExtendedAASHTOdefinitions = True
      ' These overrides come after SetAASHTOcaseFactors, so they win over anything it assigns to
      ' the same fields. Moving the call below them would lose the overrides. Strength Ia and Ib
      ' both pass 1; they differ only in the non-extended factors above.
      SetAASHTOcaseFactors(S1.S(i), 1, False)
      ' In every pair written in these blocks, the second value is 0, except FS_DeadLoad in the
      ' two construction cases.
      S1.S(i).FS_WA.SetValues(1.0, 0.0)
      S1.S(i).FS_WL.SetValues(0, 0)
      S1.S(i).FS_WS.SetValues(0, 0)

      ' Across all five strength cases, TU, PS and CR get 1.0, while TG, SE and FR get 0.
      S1.S(i).FS_TU.SetValues(1.0, 0.0)
      S1.S(i).FS_TG.SetValues(0, 0)
      S1.S(i).FS_SE.SetValues(0, 0)
      S1.S(i).FS_FR.SetValues(0.0, 0.0)
      S1.S(i).FS_PS.SetValues(1.0, 0.0)
      S1.S(i).FS_CR.SetValues(1.0, 0.0)
    End If

    'Case Strenght I - normal use
    i = 2


    ' Apart from F_LP and F_LPfavor, every field in this block matches Strength Ia. A change to a
    ' shared factor has to be made in both blocks, or the two cases drift apart.
    S1.S(i).Name = "Strength Ib"
    S1.S(i).Description = "Basic load combination relating to normal use without wind (with max factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
    S1.S(i).F_C = 1.0
    S1.S(i).F_Fr = 1.0
    S1.S(i).F_Su = 1.0
    S1.S(i).F_EQ = 0
    S1.S(i).F_LP = 1.35
    S1.S(i).F_LV = 1.75
    S1.S(i).F_ANCH_P = 1.11
    S1.S(i).F_ANCH_T = 1.0
    S1.S(i).F_Wall = 1.0
    S1.S(i).F_gDSTAB = 1.0
    S1.S(i).F_gSTAB = 1.0
    S1.S(i).F_RES = 1.33
    S1.S(i).F_WaterDR = 1.0
    S1.S(i).F_WaterRES = 1.0
    S1.S(i).F_HYDgDST = 1.0
    S1.S(i).F_HYDgSTAB = 1.0
    S1.S(i).F_DriveEarth = 1.35
    S1.S(i).UseGlobalMultiplierInParatie = True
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
    S1.S(i).RcombPiles = SoilCodeCase.PileRcombinationCodes.DoNotCombine
    S1.S(i).RcombHelical = SoilCodeCase.PileRcombinationCodes.UseSumAndAvgForCase
    S1.S(i).F_Slope = 1.0
    S1.S(i).F_Bearing = 1.818
    S1.S(i).F_Sliding = 1.0
    S1.S(i).F_BearingMSE = 1 + 6.0 / 13
    S1.S(i).UseOnlyInSlope = False
    S1.S(i).UseInSlope = False

    'ADD SOIL NAIL and other factors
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
    S1.S(i).FS_STR_SoilNailFacingPermanent = 1.50

    S1.S(i).UseSoilReinf_FS = True

    If S1.S(i).UseSoilReinf_FS = True Then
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

    If UseExtendedDef = True Then
      S1.S(i).UseExtendedAASHTOdefinitions = True
      SetAASHTOcaseFactors(S1.S(i), 1, False)
      S1.S(i).FS_WA.SetValues(1.0, 0.0)
      S1.S(i).FS_WL.SetValues(0, 0)
      S1.S(i).FS_WS.SetValues(0, 0)
      S1.S(i).FS_TU.SetValues(1.0, 0.0)
      S1.S(i).FS_TG.SetValues(0, 0)
      S1.S(i).FS_SE.SetValues(0, 0)
      S1.S(i).FS_FR.SetValues(0.0, 0.0)
      S1.S(i).FS_PS.SetValues(1.0, 0.0)
      S1.S(i).FS_CR.SetValues(1.0, 0.0)

    End If

    'Case Strenght II - permit vehicles
    i = 3


    ' Strength II lowers F_LV from 1.75 to 1.35 and otherwise keeps the Strength Ib factors
    ' outside the extended block.
    S1.S(i).Name = "Strength II"
    S1.S(i).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"
    S1.S(i).F_C = 1.0
    S1.S(i).F_Fr = 1.0
    S1.S(i).F_Su = 1.0
    S1.S(i).F_EQ = 0
    S1.S(i).F_LP = 1.35
    S1.S(i).F_LV = 1.35

    S1.S(i).F_ANCH_P = 1.11
    S1.S(i).F_ANCH_T = 1.0
    S1.S(i).F_Wall = 1.0

    S1.S(i).F_gDSTAB = 1.0
    S1.S(i).F_gSTAB = 1.0
    S1.S(i).F_RES = 1.33
    S1.S(i).F_WaterDR = 1.0
    S1.S(i).F_WaterRES = 1.0

    S1.S(i).F_HYDgDST = 1.0
    S1.S(i).F_HYDgSTAB = 1.0
    S1.S(i).F_DriveEarth = 1.35

    S1.S(i).UseGlobalMultiplierInParatie = True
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
    S1.S(i).RcombPiles = SoilCodeCase.PileRcombinationCodes.DoNotCombine
    S1.S(i).RcombHelical = SoilCodeCase.PileRcombinationCodes.UseSumAndAvgForCase
    S1.S(i).F_Slope = 1.0
    S1.S(i).F_Bearing = 1.818
    S1.S(i).F_Sliding = 1.0
    S1.S(i).F_BearingMSE = 1 + 6.0 / 13
    S1.S(i).UseOnlyInSlope = False
    S1.S(i).UseInSlope = False


    'ADD SOIL NAIL and other factors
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
    S1.S(i).FS_STR_SoilNailFacingPermanent = 1.50

    S1.S(i).UseSoilReinf_FS = True

    If S1.S(i).UseSoilReinf_FS = True Then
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

    If UseExtendedDef = True Then
      S1.S(i).UseExtendedAASHTOdefinitions = True

      ' Strength II uses case code 2, which matches its slot index only by coincidence. The slot
      ' numbers and case codes diverge at Strength III.
      SetAASHTOcaseFactors(S1.S(i), 2, False)

      S1.S(i).FS_WA.SetValues(1.0, 0.0)

      S1.S(i).FS_WL.SetValues(0, 0)
      ' Strength II also sets WS to 1.0, while WL stays 0, the same split as Strength III.
      S1.S(i).FS_WS.SetValues(1.0, 0.0)

      S1.S(i).FS_TU.SetValues(1.0, 0.0)
      S1.S(i).FS_TG.SetValues(0, 0)
      S1.S(i).FS_SE.SetValues(0, 0)
      S1.S(i).FS_FR.SetValues(0.0, 0.0)
      S1.S(i).FS_PS.SetValues(1.0, 0.0)
      S1.S(i).FS_CR.SetValues(1.0, 0.0)
      ' The name is written again after SetAASHTOcaseFactors, so the case carries Strength II
      ' whatever that call leaves in Name.
      S1.S(i).Name = "Strength II"
    End If

    'Case STR III (entirely wind)
    i = 4


    ' Outside the extended block, Strength III and Strength V hold the same factors. The cases are
    ' told apart by their names and descriptions, their case codes (3 and 5) and FS_WL.
    S1.S(i).Name = "Strength III"
    ' The description is a single space, not an empty string, so a test for an empty description
    ' does not treat it as blank.
    S1.S(i).Description = " "
    S1.S(i).F_C = 1.0
    S1.S(i).F_Fr = 1.0
    S1.S(i).F_Su = 1.0
    S1.S(i).F_EQ = 0
    S1.S(i).F_LP = 1.35
    S1.S(i).F_LV = 0.0
    S1.S(i).F_ANCH_P = 1.11
    S1.S(i).F_ANCH_T = 1.0
    S1.S(i).F_Wall = 1.0

    S1.S(i).F_gDSTAB = 1.0
    S1.S(i).F_gSTAB = 1.0
    S1.S(i).F_RES = 1.33
    S1.S(i).F_WaterDR = 1.0
    S1.S(i).F_WaterRES = 1.0

    S1.S(i).F_HYDgDST = 1.0
    S1.S(i).F_HYDgSTAB = 1.0
    S1.S(i).F_DriveEarth = 1.35

    S1.S(i).UseGlobalMultiplierInParatie = True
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
    S1.S(i).RcombPiles = SoilCodeCase.PileRcombinationCodes.DoNotCombine
    S1.S(i).RcombHelical = SoilCodeCase.PileRcombinationCodes.UseSumAndAvgForCase
    S1.S(i).F_Slope = 1.0
    S1.S(i).F_Bearing = 1.818
    S1.S(i).F_Sliding = 1.0
    S1.S(i).F_BearingMSE = 1 + 6.0 / 13
    S1.S(i).UseOnlyInSlope = False
    S1.S(i).UseInSlope = False


    'ADD SOIL NAIL and other factors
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
    S1.S(i).FS_STR_SoilNailFacingPermanent = 1.50

    S1.S(i).UseSoilReinf_FS = True

    If S1.S(i).UseSoilReinf_FS = True Then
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

    If UseExtendedDef = True Then
      S1.S(i).UseExtendedAASHTOdefinitions = True

      ' The second argument is not the slot number: slot 4 passes 3 and slot 5 passes 5. Keep the
      ' two numbering schemes apart when adding or reordering cases.
      SetAASHTOcaseFactors(S1.S(i), 3, False)
      S1.S(i).FS_WA.SetValues(1.0, 0.0)
      S1.S(i).FS_WS.SetValues(1.0, 0.0)
      S1.S(i).FS_WL.SetValues(0, 0)
      S1.S(i).FS_TU.SetValues(1.0, 0.0)
      S1.S(i).FS_TG.SetValues(0, 0)
      S1.S(i).FS_SE.SetValues(0, 0)
      S1.S(i).FS_FR.SetValues(0.0, 0.0)
      S1.S(i).FS_PS.SetValues(1.0, 0.0)
      S1.S(i).FS_CR.SetValues(1.0, 0.0)
      ' As in Strength II, the name is written again after the call so that the final value is
      ' Strength III.
      S1.S(i).Name = "Strength III"
    End If


    'Case STR V - general permit vehicle
    i = 5


    ' Strength V uses the same description as Strength II and the same basic factors as Strength
    ' III. Unlike those two blocks, it does not write Name again after the call.
    S1.S(i).Name = "Strength V"
    S1.S(i).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"
    S1.S(i).F_C = 1.0
    S1.S(i).F_Fr = 1.0
    S1.S(i).F_Su = 1.0
    S1.S(i).F_EQ = 0.0
    S1.S(i).F_LP = 1.35
    S1.S(i).F_LV = 0.0
    S1.S(i).F_ANCH_P = 1.11
    S1.S(i).F_ANCH_T = 1.0
    S1.S(i).F_Wall = 1.0

    S1.S(i).F_gDSTAB = 1.0
    S1.S(i).F_gSTAB = 1.0
    S1.S(i).F_RES = 1.33
    S1.S(i).F_WaterDR = 1.0
    S1.S(i).F_WaterRES = 1.0

    S1.S(i).F_HYDgDST = 1.0
    S1.S(i).F_HYDgSTAB = 1.0
    S1.S(i).F_DriveEarth = 1.35

    S1.S(i).UseGlobalMultiplierInParatie = True
    S1.S(i).F_LPfavor = 1.0
    S1.S(i).F_LVfavor = 0.0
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
    S1.S(i).RcombPiles = SoilCodeCase.PileRcombinationCodes.DoNotCombine
    S1.S(i).RcombHelical = SoilCodeCase.PileRcombinationCodes.UseSumAndAvgForCase
    S1.S(i).F_Slope = 1.0
    S1.S(i).F_Bearing = 1.818
    S1.S(i).F_Sliding = 1.0
    S1.S(i).F_BearingMSE = 1 + 6.0 / 13
    S1.S(i).UseOnlyInSlope = False
    S1.S(i).UseInSlope = False


    'ADD SOIL NAIL and other factors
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
    S1.S(i).FS_STR_SoilNailFacingPermanent = 1.50

    S1.S(i).UseSoilReinf_FS = True

    If S1.S(i).UseSoilReinf_FS = True Then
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

    If UseExtendedDef = True Then
      S1.S(i).UseExtendedAASHTOdefinitions = True


      ' Case code 5 is passed here, while slot 4 passes 3. There is no code 4 in this routine.
      SetAASHTOcaseFactors(S1.S(i), 5, False)


      S1.S(i).FS_WA.SetValues(1.0, 0.0)
      ' Strength V sets WS, WL and WA to 1.0. Strength III leaves WL at 0, and Strength Ia and Ib
      ' zero both WS and WL.
      S1.S(i).FS_WS.SetValues(1.0, 0.0)
      S1.S(i).FS_WL.SetValues(1.0, 0.0)
      S1.S(i).FS_TU.SetValues(1.0, 0.0)
      S1.S(i).FS_TG.SetValues(0, 0)
      S1.S(i).FS_SE.SetValues(0, 0)
      S1.S(i).FS_FR.SetValues(0.0, 0.0)
      S1.S(i).FS_PS.SetValues(1.0, 0.0)
      S1.S(i).FS_CR.SetValues(1.0, 0.0)
    End If


    'Case CONSTRUCTION I
    i = 6


    S1.S(i).Name = "Construction I"
    S1.S(i).Description = "Construction"
    S1.S(i).F_C = 1.0
    S1.S(i).F_Fr = 1.0
    S1.S(i).F_Su = 1.0
    S1.S(i).F_EQ = 0.0
    S1.S(i).F_LP = 1.0
    S1.S(i).F_LV = 1.35
    S1.S(i).F_ANCH_P = 1.11
    S1.S(i).F_ANCH_T = 1.0
    S1.S(i).F_Wall = 1.0

    S1.S(i).F_gDSTAB = 1.0
    S1.S(i).F_gSTAB = 1.0
    S1.S(i).F_RES = 1.33
    S1.S(i).F_WaterDR = 1.0
    S1.S(i).F_WaterRES = 1.0

    S1.S(i).F_HYDgDST = 1.0
    S1.S(i).F_HYDgSTAB = 1.0
    S1.S(i).F_DriveEarth = 1.35
    S1.S(i).UseGlobalMultiplierInParatie = True
    S1.S(i).F_LPfavor = 1.0
    S1.S(i).F_LVfavor = 0.0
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
    S1.S(i).RcombPiles = SoilCodeCase.PileRcombinationCodes.DoNotCombine
    S1.S(i).RcombHelical = SoilCodeCase.PileRcombinationCodes.UseSumAndAvgForCase
    S1.S(i).F_Slope = 1.0
    S1.S(i).F_Bearing = 1.818
    S1.S(i).F_Sliding = 1.0
    S1.S(i).F_BearingMSE = 1 + 6.0 / 13
    S1.S(i).UseOnlyInSlope = False
    S1.S(i).UseInSlope = False


    'ADD SOIL NAIL and other factors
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
    S1.S(i).FS_STR_SoilNailFacingPermanent = 1.50

    S1.S(i).UseSoilReinf_FS = True

    If S1.S(i).UseSoilReinf_FS = True Then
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

    If UseExtendedDef = True Then
      S1.S(i).UseExtendedAASHTOdefinitions = True
      ' Unlike the strength cases, construction also overrides DeadLoad, LiveLoad, DDRAG and DW
      ' after the call. The DeadLoad pair 1.25 and 0.9 matches F_gWall_Bearing and F_gWall_Sliding
      ' set above.
      SetAASHTOcaseFactors(S1.S(i), CALTRANS_2019_CONSTRUCTION_I, False)
      ' FS_DeadLoad gets 1.25 and 0.9, the only pair in this routine with a non-zero second value.
      ' Strength cases leave FS_DeadLoad to SetAASHTOcaseFactors.
      S1.S(i).FS_DeadLoad.SetValues(1.25, 0.9)
      S1.S(i).FS_LiveLoad.SetValues(0.0, 0.0)
      S1.S(i).FS_DDRAG.SetValues(0, 0)
      S1.S(i).FS_DW.SetValues(1.5, 0.0)
      ' WA, WS and TU are zeroed here, while every strength case sets them to 1.0. PS and CR keep
      ' 1.0 as in the strength cases.
      S1.S(i).FS_WA.SetValues(0.0, 0.0)
      S1.S(i).FS_WS.SetValues(0.0, 0.0)
      S1.S(i).FS_WL.SetValues(0, 0)
      S1.S(i).FS_TU.SetValues(0.0, 0.0)
      S1.S(i).FS_TG.SetValues(0, 0)
      S1.S(i).FS_SE.SetValues(0, 0)
      S1.S(i).FS_FR.SetValues(0.0, 0.0)
      S1.S(i).FS_PS.SetValues(1.0, 0.0)
      S1.S(i).FS_CR.SetValues(1.0, 0.0)
    End If


    'Case CONSTRUCTION II
    i = 7


    ' Construction II drops live load to 0 and turns UseGlobalMultiplierInParatie off. Its other
    ' basic factors match Construction I.
    S1.S(i).Name = "Construction II"
    S1.S(i).Description = "Construction"
    S1.S(i).F_C = 1.0
    S1.S(i).F_Fr = 1.0
    S1.S(i).F_Su = 1.0
    S1.S(i).F_EQ = 0.0
    S1.S(i).F_LP = 1.0
    S1.S(i).F_LV = 0.0
    S1.S(i).F_ANCH_P = 1.11
    S1.S(i).F_ANCH_T = 1.0
    S1.S(i).F_Wall = 1.0

    S1.S(i).F_gDSTAB = 1.0
    S1.S(i).F_gSTAB = 1.0
    S1.S(i).F_RES = 1.33
    S1.S(i).F_WaterDR = 1.0
    S1.S(i).F_WaterRES = 1.0

    S1.S(i).F_HYDgDST = 1.0
    S1.S(i).F_HYDgSTAB = 1.0
    S1.S(i).F_DriveEarth = 1.35
    S1.S(i).UseGlobalMultiplierInParatie = False
    S1.S(i).F_LPfavor = 1.0
    S1.S(i).F_LVfavor = 0.0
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
    S1.S(i).RcombPiles = SoilCodeCase.PileRcombinationCodes.DoNotCombine
    S1.S(i).RcombHelical = SoilCodeCase.PileRcombinationCodes.UseSumAndAvgForCase
    S1.S(i).F_Slope = 1.0
    S1.S(i).F_Bearing = 1.818
    S1.S(i).F_Sliding = 1.0
    S1.S(i).F_BearingMSE = 1 + 6.0 / 13
    S1.S(i).UseOnlyInSlope = False
    S1.S(i).UseInSlope = False


    'ADD SOIL NAIL and other factors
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
    S1.S(i).FS_STR_SoilNailFacingPermanent = 1.50

    S1.S(i).UseSoilReinf_FS = True

    If S1.S(i).UseSoilReinf_FS = True Then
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

    If UseExtendedDef = True Then
      S1.S(i).UseExtendedAASHTOdefinitions = True

      ' Both construction cases pass the same constant, so they start from the same base factors.
      ' They differ only in the overrides that follow.
      SetAASHTOcaseFactors(S1.S(i), CALTRANS_2019_CONSTRUCTION_I, False)
      S1.S(i).FS_DeadLoad.SetValues(1.25, 0.9)
      S1.S(i).FS_LiveLoad.SetValues(0.0, 0.0)
      S1.S(i).FS_DDRAG.SetValues(0, 0)
      S1.S(i).FS_DW.SetValues(1.5, 0.0)
      S1.S(i).FS_EH.SetValues(0, 0)
      S1.S(i).FS_ES.SetValues(0.0, 0.0)
      S1.S(i).FS_EV.SetValues(0, 0)
      S1.S(i).FS_WA.SetValues(0.0, 0.0)
      S1.S(i).FS_WS.SetValues(0.0, 0.0)
      S1.S(i).FS_WL.SetValues(0.0, 0.0)
      S1.S(i).FS_TU.SetValues(1, 0.0)
      S1.S(i).FS_TG.SetValues(0.0, 0.0)
      S1.S(i).FS_SE.SetValues(0, 0)
      S1.S(i).FS_FR.SetValues(0.0, 0.0)
      S1.S(i).FS_PS.SetValues(1, 0.0)
      S1.S(i).FS_CR.SetValues(1.0, 0.0)
    End If


  End Sub

End Module
