' Builds an ASCE/SEI 7-22 preset inside a soil code by overwriting S1 in place. It resets the case
' list and tags S1 with the general code mode and a name. It then fills two pile resistance
' tables: service defaults into PileR, and the set from SetUpAASHTO_PileResistanceFactors_9TH into
' PileR_AASHTO. Next it writes case 0 as the service case and cases 1 to 8 as factored
' combinations. Each of those blocks assigns the same base factors and then calls
' SetAASHTOcaseFactors with a selector, so any value that call writes wins over the block's own. A
' positive water override, applied last, rewrites the water factors of every case.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Imports MathNet.Numerics
Imports Microsoft.Office.Interop.Word
Imports Newtonsoft.Json.Linq
Partial Module MOD_SoilCodes
    ''' <summary>
    ''' Fills a soil code with one service case and eight factored combinations. S1 is passed ByRef
    ''' and its case list is rebuilt from scratch. An empty OverWriteName keeps the default name,
    ''' UseExtendedDef affects only case 1.a, and a WaterFactorOverride of zero or below is ignored.
    ''' </summary>
    Public Sub Set_ASCE7_22_FACTOREDCOMBS(ByRef S1 As General_SoilCode, Optional ByVal OverWriteName As String = "",
            Optional ByVal UseExtendedDef As Boolean = False, Optional ByVal WaterFactorOverride As Double = -1)
        ' Indices 0 to 8 are filled below, so the reset must leave at least nine cases in S1.S.
        S1.ResetCases(8)
        ' The flag and the mode are set before any case is written, so they hold their values
        ' throughout the case blocks.
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = GeneralSoilCodeModes.USA_CODE_ASSE_7_22
        S1.Name = "ASCE/SEI 7-22"
        ' The test is a plain string comparison. A name of only spaces is not equal to "" and
        ' still replaces the default. A Nothing argument compares equal to "" in Visual Basic, so
        ' it keeps "ASCE/SEI 7-22".
        If OverWriteName <> "" Then S1.Name = OverWriteName




        ' The resistance case arrays are sized before PileR and PileR_AASHTO are filled on the
        ' next lines. That order must be kept.
        S1.RedimPileResistanceCases(2, 2)
        ' HasAASHTOdefs is raised here, before either resistance table is filled, and raised again
        ' after the AASHTO table is set up. It reads True from this point to the end of the
        ' routine.
        S1.HasAASHTOdefs = True
        Dim R2 As New PileResistanceFactors(0)
        ' R2 is used only to write the service defaults into S1.PileR.
        R2.SetDefaultServiceUSA(S1.PileR)

        ' PileR receives the service defaults and PileR_AASHTO receives this set. The case blocks
        ' below write only fields of S1.S entries and never touch either table.
        SetUpAASHTO_PileResistanceFactors_9TH(S1.PileR_AASHTO)

        S1.HasAASHTOdefs = True

        Dim I As Integer = 0
        S1.S(I).Name = "Service"
        S1.S(I).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"

        ' The strength inputs F_C, F_Fr and F_Su are 1 in all nine cases. F_EQ is 0 in all nine,
        ' the earthquake-named cases 6 and 7 included.
        S1.S(I).F_C = 1
        S1.S(I).F_Fr = 1
        S1.S(I).F_Su = 1
        S1.S(I).F_EQ = 0

        ' Both load factors are 1 in service. In the strength cases they become 1.4/0, 1.2/1 or
        ' 0.9/0.
        S1.S(I).F_LP = 1
        S1.S(I).F_LV = 1

        S1.S(I).F_ANCH_P = 1
        S1.S(I).F_ANCH_T = 1

        S1.S(I).F_Wall = 1

        ' F_gDSTAB and F_gSTAB stay at 1 in every case. Among these three factors, only F_RES
        ' changes between service and strength.
        S1.S(I).F_gDSTAB = 1
        S1.S(I).F_gSTAB = 1
        S1.S(I).F_RES = 1

        ' In service both water factors are written directly as 1. The strength cases instead copy
        ' the driving water factor from F_LP.
        S1.S(I).F_WaterDR = 1
        S1.S(I).F_WaterRES = 1

        S1.S(I).F_HYDgDST = 1
        S1.S(I).F_HYDgSTAB = 1

        ' Earth driving stays at 1 here, against 1.6 in every strength case. FS_DriveActive and
        ' FS_DriveAtRest below are also set to 1 directly, not copied.
        S1.S(I).F_DriveEarth = 1

        S1.S(I).UseGlobalMultiplierInParatie = False
        ' F_LVfavor is 1 only in service. Every strength case writes 0.
        S1.S(I).F_LPfavor = 1
        S1.S(I).F_LVfavor = 1
        ' UseWallFS is False and AllowFSgeoUSER is True in every case, so neither differs between
        ' service and strength.
        S1.S(I).UseWallFS = False
        S1.S(I).AllowFSgeoUSER = True
        ' Only case 0 is flagged as service. All other cases set IsService to False.
        S1.S(I).IsService = True

        S1.S(I).F_Qskin = 1
        ' Nail skin factors are 2, or 1.8 with tests, in service. The strength cases use 1.54 and
        ' 1.39.
        S1.S(I).F_QskinNails = 2
        S1.S(I).F_QskinNailsTests = 1.8
        ' The nail material factors F_CnailM, F_FrNailM and F_SuNailM are 1 in all nine cases.
        ' Only the nail skin factors differ.
        S1.S(I).F_CnailM = 1
        S1.S(I).F_FrNailM = 1
        S1.S(I).F_SuNailM = 1

        S1.S(I).F_PL = 1
        S1.S(I).F_EksB = 1
        ' RcombPiles is 0 in every case written by this routine.
        S1.S(I).RcombPiles = 0
        S1.S(I).RcombHelical = 2

        ' In service, F_Slope, F_Bearing, F_Sliding and F_BearingMSE are all 1. The strength cases
        ' raise only F_Bearing to 1.818 and F_BearingMSE to 1/0.65.
        S1.S(I).F_Slope = 1

        S1.S(I).F_Bearing = 1
        S1.S(I).F_Sliding = 1

        S1.S(I).F_BearingMSE = 1

        ' UseOnlyInSlope is False in every case. UseInSlope set to True here is what lets the
        ' service case take part in slope work.
        S1.S(I).UseOnlyInSlope = False
        S1.S(I).UseInSlope = True
        S1.S(I).UseFS_STR_Nails = True

        ' Only the service case turns on the nail structural factor, at 2. The strength cases set
        ' it off and use 1.
        S1.S(I).FS_STR_NAILS = 2

        ' The custom flags are off, and the drive values are plain 1s. In the strength cases the
        ' same fields are instead copied from F_DriveEarth.
        S1.S(I).UseCustomFS_DriveActive = False
        S1.S(I).FS_DriveActive = 1
        S1.S(I).UseCustomFS_DriveAtRest = False
        S1.S(I).FS_DriveAtRest = 1

        ' No case is linked to a specific slope case. SlopeLinkCase is 0 throughout.
        S1.S(I).LinkCaseToSpecificSlopeCase = False
        S1.S(I).SlopeLinkCase = 0

        ' The required minimums written here are 1 for General, 1.2 for Excavate, 1.333 and 1.538
        ' for Temporary and Permanent, and 1.1 for both extreme cases.
        S1.S(I).HasFSslopeRequirements = True
        S1.S(I).FS_SlopeMinRequired_0General = 1
        S1.S(I).FS_SlopeMinRequired_1Excavate = 1.2
        ' Rounding to three places stores 1/0.75 as 1.333. The next line stores 1/0.65 as 1.538.
        S1.S(I).FS_SlopeMinRequired_2Temporary = Math.Round(1 / 0.75, 3)
        S1.S(I).FS_SlopeMinRequired_3Permanent = Math.Round(1 / 0.65, 3)
        ' ExtremeWater (suffix 5) is written before ExtremeEQK (suffix 4). Both receive 1.1, so
        ' the order does not change the result.
        S1.S(I).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(I).FS_SlopeMinRequired_4ExtremeEQK = 1.1

        ' DivideRatEnd is False in all nine cases.
        S1.S(I).DivideRatEnd = False
        ' The facing factor is 1.35, with 1.5 for the permanent variant. The use flag is on only
        ' in the service case.
        S1.S(I).FS_STR_SoilNailFacing = 1.35
        S1.S(I).UseFS_STR_SoinNailFacing = True
        S1.S(I).FS_STR_SoilNailFacingPermanent = 1.5


        ' The reinforcement factors are the same in every case, service included. Only the static
        ' and earthquake values differ from each other.
        S1.S(I).UseSoilReinf_FS = True
        ' UseSoilReinf_FS is set to True on the line above, so as written only this first branch
        ' runs in each case.
        If S1.S(I).UseSoilReinf_FS = True Then
            S1.S(I).FS_SteelStrip_Static = 0.75
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 0.65
            S1.S(I).FS_SteelGrid_Eq = 0.85

            S1.S(I).FS_Geosynthetics_Static = 0.9
            S1.S(I).FS_Geosynthetics_Eq = 1.2
        Else
            ' These all-1 values are reached only if the preceding UseSoilReinf_FS assignment is
            ' changed to False.
            S1.S(I).FS_SteelStrip_Static = 1
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 1
            S1.S(I).FS_SteelGrid_Eq = 1

            S1.S(I).FS_Geosynthetics_Static = 1
            S1.S(I).FS_Geosynthetics_Eq = 1

        End If

        ' The gravity wall and backfill factors are 1 with the custom flag off in every case. No
        ' combination changes them here.
        S1.S(I).UseCustomGravityWallFactors = False
        S1.S(I).F_gWall_Bearing = 1
        S1.S(I).F_gWall_Sliding = 1
        S1.S(I).F_gBackFill_Bearing = 1
        S1.S(I).F_gBackFill_Sliding = 1


        ' Cases 1 to 8 repeat one block of assignments. They differ mainly in F_LP, F_LV,
        ' RcombHelical, the names, the dead and earth load ranges set only in 1.a, and the factor
        ' set passed to SetAASHTOcaseFactors. A change to a shared factor must be repeated in
        ' every block.
        I = 1 '1.a
        ' F_LP 1.4 and F_LV 0 follow the 1.4D term in the name. F_DriveEarth 1.6 follows the 1.6H
        ' term.
        S1.S(I).Name = "1.a 1.4D + 1.6H + 1.4F"
        ' The description is "Section 2.3" for 1.a to 5.a, "Section 2.3.6" for 6 and 7, and
        ' "Section 2.5-1" for case 8.
        S1.S(I).Description = "Section 2.3"

        ' The strength and earthquake inputs repeat the service values exactly. The strength cases
        ' differ first at the load factors.
        S1.S(I).F_C = 1
        S1.S(I).F_Fr = 1
        S1.S(I).F_Su = 1
        S1.S(I).F_EQ = 0

        S1.S(I).F_LP = 1.4
        S1.S(I).F_LV = 0

        S1.S(I).F_ANCH_P = 1
        S1.S(I).F_ANCH_T = 1

        S1.S(I).F_Wall = 1

        ' As in service, the destabilising and stabilising factors stay at 1. The strength change
        ' in this group is carried only by F_RES.
        S1.S(I).F_gDSTAB = 1
        S1.S(I).F_gSTAB = 1
        ' 1.1111111111111112 is 1/0.9 in double precision. Dividing a resistance by it gives the
        ' same result as multiplying by 0.9, and every strength case uses this same value.
        S1.S(I).F_RES = 1.1111111111111112

        ' F_WaterRES stays at 1 in every case. Only the driving water factor follows the
        ' combination.
        S1.S(I).F_WaterRES = 1

        ' Both hydraulic factors are 1 in all nine cases.
        S1.S(I).F_HYDgDST = 1
        S1.S(I).F_HYDgSTAB = 1

        S1.S(I).F_DriveEarth = 1.6
        ' The water driving factor is tied to F_LP, so water pressure gets the same factor as dead
        ' load. That is 1.4 here, 1.2 in cases 2.a to 4.a and 6, and 0.9 in 5.a, 7 and 8. This
        ' line must stay after the F_LP assignment, or it copies the previous case's value.
        S1.S(I).F_WaterDR = S1.S(I).F_LP

        S1.S(I).UseGlobalMultiplierInParatie = False
        ' The favourable factor for permanent load is 0.9 in every strength case, against 1 in
        ' service.
        S1.S(I).F_LPfavor = 0.9
        ' With F_LVfavor at 0, this case and every later one give favourable variable load a
        ' factor of 0, while service gives it 1.
        S1.S(I).F_LVfavor = 0

        S1.S(I).UseWallFS = False
        ' Service and strength cases share this flag value. IsService on the next line is the
        ' field that separates them.
        S1.S(I).AllowFSgeoUSER = True
        S1.S(I).IsService = False

        ' F_Qskin is 1 in all nine cases. Only the nail skin values change from service.
        S1.S(I).F_Qskin = 1
        S1.S(I).F_QskinNails = 1.54
        S1.S(I).F_QskinNailsTests = 1.39

        S1.S(I).F_CnailM = 1
        S1.S(I).F_FrNailM = 1
        S1.S(I).F_SuNailM = 1

        ' F_PL and F_EksB are 1 in every case.
        S1.S(I).F_PL = 1
        S1.S(I).F_EksB = 1
        S1.S(I).RcombPiles = 0
        ' RcombHelical is 1 in this case and 2 in the service case and every later case.
        S1.S(I).RcombHelical = 1

        S1.S(I).F_Slope = 1

        ' 1.818 is the bearing factor in every strength case, against 1 in service.
        S1.S(I).F_Bearing = 1.818
        ' Sliding is 1 in every case, so no combination changes it here.
        S1.S(I).F_Sliding = 1

        ' This is left unrounded, so 1/0.65 is stored as about 1.53846, unlike the rounded 1.538
        ' in the service slope minimums.
        S1.S(I).F_BearingMSE = 1 / 0.65

        S1.S(I).UseOnlyInSlope = False
        ' The strength cases are kept out of slope analysis, while the service case sets
        ' UseInSlope to True.
        S1.S(I).UseInSlope = False
        S1.S(I).UseFS_STR_Nails = False
        S1.S(I).FS_STR_NAILS = 1

        S1.S(I).UseCustomFS_DriveActive = False
        ' The Double value of F_DriveEarth (1.6) is copied at this point, and later changes to
        ' F_DriveEarth do not carry over. Keep these two lines after F_DriveEarth is set. The copy
        ' is used because UseCustomFS_DriveActive and UseCustomFS_DriveAtRest are False.
        S1.S(I).FS_DriveActive = S1.S(I).F_DriveEarth
        S1.S(I).UseCustomFS_DriveAtRest = False
        S1.S(I).FS_DriveAtRest = S1.S(I).F_DriveEarth

        ' The slope link stays off here, as in service, so SlopeLinkCase 0 is only a placeholder
        ' value.
        S1.S(I).LinkCaseToSpecificSlopeCase = False
        S1.S(I).SlopeLinkCase = 0

        ' Every strength case sets HasFSslopeRequirements to False and writes -1 into the slope
        ' minimums. Only the service case supplies minimum slope factors.
        S1.S(I).HasFSslopeRequirements = False
        ' General keeps the value 1 even in the strength cases. Only the other five minimums are
        ' set to -1.
        S1.S(I).FS_SlopeMinRequired_0General = 1
        S1.S(I).FS_SlopeMinRequired_1Excavate = -1
        S1.S(I).FS_SlopeMinRequired_2Temporary = -1
        S1.S(I).FS_SlopeMinRequired_3Permanent = -1
        S1.S(I).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(I).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(I).DivideRatEnd = False
        ' The facing factors keep their service values, 1.35 and 1.5, while the use flag is off.
        ' Turning the flag on in a strength case would therefore pick up these same numbers.
        S1.S(I).FS_STR_SoilNailFacing = 1.35
        S1.S(I).UseFS_STR_SoinNailFacing = False
        S1.S(I).FS_STR_SoilNailFacingPermanent = 1.5

        ' These load ranges are set only in case 1.a. ValMax 1.4 matches the 1.4D in its name and
        ' F_LP, and EH's 1.6 matches F_DriveEarth. Other cases do not set these ranges here.
        S1.S(I).FS_DeadLoad.ValMax = 1.4
        S1.S(I).FS_DeadLoad.ValMin = 1
        S1.S(I).FS_DW.ValMax = 1.4
        S1.S(I).FS_DW.ValMin = 1
        S1.S(I).FS_EH.ValMax = 1.6
        S1.S(I).FS_EH.ValMin = 1

        S1.S(I).UseSoilReinf_FS = True
        If S1.S(I).UseSoilReinf_FS = True Then
            S1.S(I).FS_SteelStrip_Static = 0.75
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 0.65
            S1.S(I).FS_SteelGrid_Eq = 0.85

            S1.S(I).FS_Geosynthetics_Static = 0.9
            S1.S(I).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(I).FS_SteelStrip_Static = 1
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 1
            S1.S(I).FS_SteelGrid_Eq = 1

            S1.S(I).FS_Geosynthetics_Static = 1
            S1.S(I).FS_Geosynthetics_Eq = 1

        End If

        ' These gravity wall lines match the service block value for value.
        S1.S(I).UseCustomGravityWallFactors = False
        S1.S(I).F_gWall_Bearing = 1
        S1.S(I).F_gWall_Sliding = 1
        S1.S(I).F_gBackFill_Bearing = 1
        S1.S(I).F_gBackFill_Sliding = 1

        ' Only case 1.a depends on UseExtendedDef. Cases 2 to 8 turn on
        ' UseExtendedAASHTOdefinitions and call SetAASHTOcaseFactors unconditionally.
        If UseExtendedDef = True Then
            ' When UseExtendedDef is False, nothing in this block assigns
            ' UseExtendedAASHTOdefinitions. The case then keeps whatever value it already held.
            ' This call passes the literal 1 as its selector, where every later case passes a
            ' named constant.
            S1.S(I).UseExtendedAASHTOdefinitions = True
            ' This call comes after the case's own factors are assigned. Any factor it sets
            ' therefore replaces the value written above for this case.
            SetAASHTOcaseFactors(S1.S(I), 1, False)
        End If
        ' The flood line runs after the optional SetAASHTOcaseFactors call. HasFloodFactor and
        ' both flood pairs therefore end at True and (0, 0) for 1.a, whatever that call wrote.
        S1.S(I).HasFloodFactor = True : S1.S(I).FS_FLOOD_COASTAL.SetValues(0, 0) : S1.S(I).FS_FLOOD_NONCOASTAL.SetValues(0, 0)


        I = 2 '2.a
        ' Cases 2.a to 4.a and 6 use F_LP 1.2 with F_LV 1, and cases 5.a, 7 and 8 use F_LP 0.9
        ' with F_LV 0.
        S1.S(I).Name = "2.a 1.2D + 1.6L + 1.6H + 1.2F"
        S1.S(I).Description = "Section 2.3"

        ' From here on, the block repeats 1.a's base assignments except for the load factors,
        ' RcombHelical and the dead, DW and EH load ranges, which this block does not write.
        S1.S(I).F_C = 1
        S1.S(I).F_Fr = 1
        S1.S(I).F_Su = 1
        S1.S(I).F_EQ = 0

        S1.S(I).F_LP = 1.2
        S1.S(I).F_LV = 1

        S1.S(I).F_ANCH_P = 1
        S1.S(I).F_ANCH_T = 1

        S1.S(I).F_Wall = 1

        S1.S(I).F_gDSTAB = 1
        S1.S(I).F_gSTAB = 1
        S1.S(I).F_RES = 1.1111111111111112

        ' As in 1.a, only the driving water factor depends on the combination. F_WaterRES stays at
        ' 1.
        S1.S(I).F_WaterRES = 1

        S1.S(I).F_HYDgDST = 1
        S1.S(I).F_HYDgSTAB = 1

        S1.S(I).F_DriveEarth = 1.6
        ' Traced for this case: F_LP is 1.2 two lines earlier, so F_WaterDR becomes 1.2.
        S1.S(I).F_WaterDR = S1.S(I).F_LP

        S1.S(I).UseGlobalMultiplierInParatie = False
        S1.S(I).F_LPfavor = 0.9
        S1.S(I).F_LVfavor = 0

        S1.S(I).UseWallFS = False
        S1.S(I).AllowFSgeoUSER = True
        S1.S(I).IsService = False

        ' The nail skin values 1.54 and 1.39 repeat 1.a's and are shared by every strength case.
        S1.S(I).F_Qskin = 1
        S1.S(I).F_QskinNails = 1.54
        S1.S(I).F_QskinNailsTests = 1.39

        S1.S(I).F_CnailM = 1
        S1.S(I).F_FrNailM = 1
        S1.S(I).F_SuNailM = 1

        S1.S(I).F_PL = 1
        S1.S(I).F_EksB = 1
        S1.S(I).RcombPiles = 0
        S1.S(I).RcombHelical = 2

        ' F_Slope stays at 1. The only bearing changes are the 1.818 and 1/0.65 written next.
        S1.S(I).F_Slope = 1

        S1.S(I).F_Bearing = 1.818
        S1.S(I).F_Sliding = 1

        S1.S(I).F_BearingMSE = 1 / 0.65

        S1.S(I).UseOnlyInSlope = False
        S1.S(I).UseInSlope = False
        S1.S(I).UseFS_STR_Nails = False
        S1.S(I).FS_STR_NAILS = 1

        S1.S(I).UseCustomFS_DriveActive = False
        S1.S(I).FS_DriveActive = S1.S(I).F_DriveEarth
        S1.S(I).UseCustomFS_DriveAtRest = False
        S1.S(I).FS_DriveAtRest = S1.S(I).F_DriveEarth

        ' Slope linking and slope minimums repeat 1.a: link off, General 1, the rest -1.
        S1.S(I).LinkCaseToSpecificSlopeCase = False
        S1.S(I).SlopeLinkCase = 0

        S1.S(I).HasFSslopeRequirements = False
        S1.S(I).FS_SlopeMinRequired_0General = 1
        S1.S(I).FS_SlopeMinRequired_1Excavate = -1
        S1.S(I).FS_SlopeMinRequired_2Temporary = -1
        S1.S(I).FS_SlopeMinRequired_3Permanent = -1
        S1.S(I).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(I).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(I).DivideRatEnd = False
        S1.S(I).FS_STR_SoilNailFacing = 1.35
        S1.S(I).UseFS_STR_SoinNailFacing = False
        S1.S(I).FS_STR_SoilNailFacingPermanent = 1.5


        ' The reinforcement block is the same as in service and 1.a.
        S1.S(I).UseSoilReinf_FS = True
        If S1.S(I).UseSoilReinf_FS = True Then
            S1.S(I).FS_SteelStrip_Static = 0.75
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 0.65
            S1.S(I).FS_SteelGrid_Eq = 0.85

            S1.S(I).FS_Geosynthetics_Static = 0.9
            S1.S(I).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(I).FS_SteelStrip_Static = 1
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 1
            S1.S(I).FS_SteelGrid_Eq = 1

            S1.S(I).FS_Geosynthetics_Static = 1
            S1.S(I).FS_Geosynthetics_Eq = 1

        End If

        S1.S(I).UseCustomGravityWallFactors = False
        S1.S(I).F_gWall_Bearing = 1
        S1.S(I).F_gWall_Sliding = 1
        S1.S(I).F_gBackFill_Bearing = 1
        S1.S(I).F_gBackFill_Sliding = 1


        ' From this case on, the extended flag is set without any condition, before each selector
        ' call.
        S1.S(I).UseExtendedAASHTOdefinitions = True
        ' The selector constant picks the factor set that belongs to this combination. Each later
        ' case passes its own constant, so copying a block means changing this argument too.
        SetAASHTOcaseFactors(S1.S(I), ASCE7_22_2A, False)
        ' As in 1.a, the flood pairs are zeroed after the selector call. Any flood value that call
        ' writes is replaced by (0, 0).
        S1.S(I).HasFloodFactor = True : S1.S(I).FS_FLOOD_COASTAL.SetValues(0, 0) : S1.S(I).FS_FLOOD_NONCOASTAL.SetValues(0, 0)


        I = 3 '3.a
        ' The name text and every base factor match 2.a exactly. Within this block, 3.a differs
        ' from 2.a only in its name prefix and in the ASCE7_22_3A selector.
        S1.S(I).Name = "3.a 1.2D + 1.6L + 1.6H + 1.2F"
        S1.S(I).Description = "Section 2.3"

        S1.S(I).F_C = 1
        S1.S(I).F_Fr = 1
        S1.S(I).F_Su = 1
        S1.S(I).F_EQ = 0

        S1.S(I).F_LP = 1.2
        S1.S(I).F_LV = 1

        S1.S(I).F_ANCH_P = 1
        S1.S(I).F_ANCH_T = 1

        S1.S(I).F_Wall = 1

        S1.S(I).F_gDSTAB = 1
        S1.S(I).F_gSTAB = 1
        ' The resistance factor repeats the strength value 1.1111111111111112 used in 1.a and 2.a.
        S1.S(I).F_RES = 1.1111111111111112

        S1.S(I).F_WaterRES = 1

        S1.S(I).F_HYDgDST = 1
        S1.S(I).F_HYDgSTAB = 1

        S1.S(I).F_DriveEarth = 1.6
        S1.S(I).F_WaterDR = S1.S(I).F_LP

        S1.S(I).UseGlobalMultiplierInParatie = False
        S1.S(I).F_LPfavor = 0.9
        S1.S(I).F_LVfavor = 0

        S1.S(I).UseWallFS = False
        S1.S(I).AllowFSgeoUSER = True
        S1.S(I).IsService = False

        S1.S(I).F_Qskin = 1
        S1.S(I).F_QskinNails = 1.54
        S1.S(I).F_QskinNailsTests = 1.39

        S1.S(I).F_CnailM = 1
        S1.S(I).F_FrNailM = 1
        S1.S(I).F_SuNailM = 1

        S1.S(I).F_PL = 1
        S1.S(I).F_EksB = 1
        S1.S(I).RcombPiles = 0
        S1.S(I).RcombHelical = 2

        ' Slope and bearing values are identical to 2.a.
        S1.S(I).F_Slope = 1

        S1.S(I).F_Bearing = 1.818
        S1.S(I).F_Sliding = 1

        S1.S(I).F_BearingMSE = 1 / 0.65

        S1.S(I).UseOnlyInSlope = False
        S1.S(I).UseInSlope = False
        S1.S(I).UseFS_STR_Nails = False
        S1.S(I).FS_STR_NAILS = 1

        S1.S(I).UseCustomFS_DriveActive = False
        S1.S(I).FS_DriveActive = S1.S(I).F_DriveEarth
        S1.S(I).UseCustomFS_DriveAtRest = False
        S1.S(I).FS_DriveAtRest = S1.S(I).F_DriveEarth

        S1.S(I).LinkCaseToSpecificSlopeCase = False
        S1.S(I).SlopeLinkCase = 0

        S1.S(I).HasFSslopeRequirements = False
        S1.S(I).FS_SlopeMinRequired_0General = 1
        S1.S(I).FS_SlopeMinRequired_1Excavate = -1
        S1.S(I).FS_SlopeMinRequired_2Temporary = -1
        S1.S(I).FS_SlopeMinRequired_3Permanent = -1
        S1.S(I).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(I).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(I).DivideRatEnd = False
        S1.S(I).FS_STR_SoilNailFacing = 1.35
        S1.S(I).UseFS_STR_SoinNailFacing = False
        S1.S(I).FS_STR_SoilNailFacingPermanent = 1.5


        S1.S(I).UseSoilReinf_FS = True
        If S1.S(I).UseSoilReinf_FS = True Then
            S1.S(I).FS_SteelStrip_Static = 0.75
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 0.65
            S1.S(I).FS_SteelGrid_Eq = 0.85

            S1.S(I).FS_Geosynthetics_Static = 0.9
            S1.S(I).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(I).FS_SteelStrip_Static = 1
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 1
            S1.S(I).FS_SteelGrid_Eq = 1

            S1.S(I).FS_Geosynthetics_Static = 1
            S1.S(I).FS_Geosynthetics_Eq = 1

        End If

        S1.S(I).UseCustomGravityWallFactors = False
        S1.S(I).F_gWall_Bearing = 1
        S1.S(I).F_gWall_Sliding = 1
        S1.S(I).F_gBackFill_Bearing = 1
        S1.S(I).F_gBackFill_Sliding = 1

        S1.S(I).UseExtendedAASHTOdefinitions = True
        ' This is the only selector in the routine given ASCE7_22_3A. Any difference between the
        ' 2.a and 3.a results comes from it.
        SetAASHTOcaseFactors(S1.S(I), ASCE7_22_3A, False)
        ' The flood pairs are zeroed after the call, as in 1.a and 2.a.
        S1.S(I).HasFloodFactor = True : S1.S(I).FS_FLOOD_COASTAL.SetValues(0, 0) : S1.S(I).FS_FLOOD_NONCOASTAL.SetValues(0, 0)


        I = 4  '4.a
        ' The name carries W and Fa terms, yet the base factors written below are the same as
        ' 2.a's, with F_LP 1.2, F_LV 1 and F_DriveEarth 1.6. Anything specific to this combination
        ' comes from ASCE7_22_4A.
        S1.S(I).Name = "4.a 1.2D + W + L + (Fa or 2Fa)"
        S1.S(I).Description = "Section 2.3"

        S1.S(I).F_C = 1
        S1.S(I).F_Fr = 1
        S1.S(I).F_Su = 1
        S1.S(I).F_EQ = 0

        S1.S(I).F_LP = 1.2
        S1.S(I).F_LV = 1

        S1.S(I).F_ANCH_P = 1
        S1.S(I).F_ANCH_T = 1

        S1.S(I).F_Wall = 1

        S1.S(I).F_gDSTAB = 1
        S1.S(I).F_gSTAB = 1
        S1.S(I).F_RES = 1.1111111111111112

        S1.S(I).F_WaterRES = 1

        S1.S(I).F_HYDgDST = 1
        S1.S(I).F_HYDgSTAB = 1

        S1.S(I).F_DriveEarth = 1.6
        ' With F_LP 1.2, F_WaterDR is set to 1.2 here, the same as in 2.a and 3.a.
        S1.S(I).F_WaterDR = S1.S(I).F_LP

        S1.S(I).UseGlobalMultiplierInParatie = False
        S1.S(I).F_LPfavor = 0.9
        S1.S(I).F_LVfavor = 0

        S1.S(I).UseWallFS = False
        S1.S(I).AllowFSgeoUSER = True
        S1.S(I).IsService = False

        S1.S(I).F_Qskin = 1
        S1.S(I).F_QskinNails = 1.54
        S1.S(I).F_QskinNailsTests = 1.39

        S1.S(I).F_CnailM = 1
        S1.S(I).F_FrNailM = 1
        S1.S(I).F_SuNailM = 1

        S1.S(I).F_PL = 1
        S1.S(I).F_EksB = 1
        S1.S(I).RcombPiles = 0
        S1.S(I).RcombHelical = 2

        S1.S(I).F_Slope = 1

        S1.S(I).F_Bearing = 1.818
        S1.S(I).F_Sliding = 1

        ' F_BearingMSE is again the unrounded 1/0.65, about 1.53846.
        S1.S(I).F_BearingMSE = 1 / 0.65

        S1.S(I).UseOnlyInSlope = False
        S1.S(I).UseInSlope = False
        S1.S(I).UseFS_STR_Nails = False
        S1.S(I).FS_STR_NAILS = 1

        S1.S(I).UseCustomFS_DriveActive = False
        S1.S(I).FS_DriveActive = S1.S(I).F_DriveEarth
        S1.S(I).UseCustomFS_DriveAtRest = False
        S1.S(I).FS_DriveAtRest = S1.S(I).F_DriveEarth

        S1.S(I).LinkCaseToSpecificSlopeCase = False
        S1.S(I).SlopeLinkCase = 0

        S1.S(I).HasFSslopeRequirements = False
        S1.S(I).FS_SlopeMinRequired_0General = 1
        S1.S(I).FS_SlopeMinRequired_1Excavate = -1
        S1.S(I).FS_SlopeMinRequired_2Temporary = -1
        S1.S(I).FS_SlopeMinRequired_3Permanent = -1
        S1.S(I).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(I).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(I).DivideRatEnd = False
        S1.S(I).FS_STR_SoilNailFacing = 1.35
        S1.S(I).UseFS_STR_SoinNailFacing = False
        S1.S(I).FS_STR_SoilNailFacingPermanent = 1.5


        S1.S(I).UseSoilReinf_FS = True
        If S1.S(I).UseSoilReinf_FS = True Then
            S1.S(I).FS_SteelStrip_Static = 0.75
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 0.65
            S1.S(I).FS_SteelGrid_Eq = 0.85

            S1.S(I).FS_Geosynthetics_Static = 0.9
            S1.S(I).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(I).FS_SteelStrip_Static = 1
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 1
            S1.S(I).FS_SteelGrid_Eq = 1

            S1.S(I).FS_Geosynthetics_Static = 1
            S1.S(I).FS_Geosynthetics_Eq = 1

        End If

        S1.S(I).UseCustomGravityWallFactors = False
        S1.S(I).F_gWall_Bearing = 1
        S1.S(I).F_gWall_Sliding = 1
        S1.S(I).F_gBackFill_Bearing = 1
        ' The gravity wall values match every other case.
        S1.S(I).F_gBackFill_Sliding = 1

        S1.S(I).UseExtendedAASHTOdefinitions = True
        ' This block does not write HasFloodFactor or the flood pairs. They keep whatever values
        ' they hold when this call returns, unlike cases 1.a to 3.a, 6 and 7.
        SetAASHTOcaseFactors(S1.S(I), ASCE7_22_4A, False)


        ' This is the first case with the lower permanent load factor. Its base assignments are
        ' repeated unchanged in cases 7 and 8.
        I = 5 '5.a
        S1.S(I).Name = "5.a 0.9D + W + (Fa or 2Fa)"
        S1.S(I).Description = "Section 2.3"

        S1.S(I).F_C = 1
        S1.S(I).F_Fr = 1
        S1.S(I).F_Su = 1
        S1.S(I).F_EQ = 0

        ' F_LP 0.9 and F_LV 0 give this case the same load factors as cases 7 and 8.
        S1.S(I).F_LP = 0.9
        S1.S(I).F_LV = 0

        S1.S(I).F_ANCH_P = 1
        S1.S(I).F_ANCH_T = 1

        S1.S(I).F_Wall = 1

        S1.S(I).F_gDSTAB = 1
        S1.S(I).F_gSTAB = 1
        S1.S(I).F_RES = 1.1111111111111112

        S1.S(I).F_WaterRES = 1

        S1.S(I).F_HYDgDST = 1
        S1.S(I).F_HYDgSTAB = 1

        S1.S(I).F_DriveEarth = 1.6
        ' Traced for this case: F_LP is 0.9, so F_WaterDR becomes 0.9, below the 1.2 used in 2.a
        ' to 4.a.
        S1.S(I).F_WaterDR = S1.S(I).F_LP

        S1.S(I).UseGlobalMultiplierInParatie = False
        ' With F_LP also at 0.9, the unfavourable and favourable permanent factors are equal here.
        ' The same holds in cases 7 and 8.
        S1.S(I).F_LPfavor = 0.9
        S1.S(I).F_LVfavor = 0

        S1.S(I).UseWallFS = False
        S1.S(I).AllowFSgeoUSER = True
        S1.S(I).IsService = False

        S1.S(I).F_Qskin = 1
        S1.S(I).F_QskinNails = 1.54
        S1.S(I).F_QskinNailsTests = 1.39

        S1.S(I).F_CnailM = 1
        S1.S(I).F_FrNailM = 1
        S1.S(I).F_SuNailM = 1

        S1.S(I).F_PL = 1
        S1.S(I).F_EksB = 1
        S1.S(I).RcombPiles = 0
        S1.S(I).RcombHelical = 2

        S1.S(I).F_Slope = 1

        S1.S(I).F_Bearing = 1.818
        S1.S(I).F_Sliding = 1

        S1.S(I).F_BearingMSE = 1 / 0.65

        S1.S(I).UseOnlyInSlope = False
        S1.S(I).UseInSlope = False
        S1.S(I).UseFS_STR_Nails = False
        S1.S(I).FS_STR_NAILS = 1

        S1.S(I).UseCustomFS_DriveActive = False
        S1.S(I).FS_DriveActive = S1.S(I).F_DriveEarth
        ' F_DriveEarth stays at 1.6 even in this 0.9D case, so both drive values copied here are
        ' 1.6.
        S1.S(I).UseCustomFS_DriveAtRest = False
        S1.S(I).FS_DriveAtRest = S1.S(I).F_DriveEarth

        S1.S(I).LinkCaseToSpecificSlopeCase = False
        S1.S(I).SlopeLinkCase = 0

        S1.S(I).HasFSslopeRequirements = False
        S1.S(I).FS_SlopeMinRequired_0General = 1
        S1.S(I).FS_SlopeMinRequired_1Excavate = -1
        S1.S(I).FS_SlopeMinRequired_2Temporary = -1
        S1.S(I).FS_SlopeMinRequired_3Permanent = -1
        S1.S(I).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(I).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(I).DivideRatEnd = False
        S1.S(I).FS_STR_SoilNailFacing = 1.35
        S1.S(I).UseFS_STR_SoinNailFacing = False
        S1.S(I).FS_STR_SoilNailFacingPermanent = 1.5


        S1.S(I).UseSoilReinf_FS = True
        If S1.S(I).UseSoilReinf_FS = True Then
            S1.S(I).FS_SteelStrip_Static = 0.75
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 0.65
            S1.S(I).FS_SteelGrid_Eq = 0.85

            S1.S(I).FS_Geosynthetics_Static = 0.9
            S1.S(I).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(I).FS_SteelStrip_Static = 1
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 1
            S1.S(I).FS_SteelGrid_Eq = 1

            S1.S(I).FS_Geosynthetics_Static = 1
            S1.S(I).FS_Geosynthetics_Eq = 1

        End If

        S1.S(I).UseCustomGravityWallFactors = False
        S1.S(I).F_gWall_Bearing = 1
        S1.S(I).F_gWall_Sliding = 1
        S1.S(I).F_gBackFill_Bearing = 1
        S1.S(I).F_gBackFill_Sliding = 1

        S1.S(I).UseExtendedAASHTOdefinitions = True
        ' As in 4.a, no flood line follows this call, so the flood fields keep whatever values
        ' they hold after it.
        SetAASHTOcaseFactors(S1.S(I), ASCE7_22_5A, False)


        I = 6 '' Section 2.3.6
        ' The name has an Eq term, but this block writes F_EQ as 0 like every other case. Any
        ' earthquake-specific value for this combination can only come from the ASCE7_22_6_EQ call
        ' below.
        S1.S(I).Name = "6 1.2D + Eq + 1.6H + L + 0.15s"
        S1.S(I).Description = "Section 2.3.6"

        S1.S(I).F_C = 1
        S1.S(I).F_Fr = 1
        S1.S(I).F_Su = 1
        ' F_EQ is 0 here, as in all nine cases.
        S1.S(I).F_EQ = 0

        S1.S(I).F_LP = 1.2
        S1.S(I).F_LV = 1

        S1.S(I).F_ANCH_P = 1
        S1.S(I).F_ANCH_T = 1

        S1.S(I).F_Wall = 1

        S1.S(I).F_gDSTAB = 1
        S1.S(I).F_gSTAB = 1
        S1.S(I).F_RES = 1.1111111111111112

        S1.S(I).F_WaterRES = 1

        S1.S(I).F_HYDgDST = 1
        S1.S(I).F_HYDgSTAB = 1

        S1.S(I).F_DriveEarth = 1.6
        ' F_LP is 1.2 in this case, so F_WaterDR becomes 1.2, the same as in 2.a.
        S1.S(I).F_WaterDR = S1.S(I).F_LP

        S1.S(I).UseGlobalMultiplierInParatie = False
        S1.S(I).F_LPfavor = 0.9
        S1.S(I).F_LVfavor = 0

        S1.S(I).UseWallFS = False
        S1.S(I).AllowFSgeoUSER = True
        S1.S(I).IsService = False

        S1.S(I).F_Qskin = 1
        S1.S(I).F_QskinNails = 1.54
        S1.S(I).F_QskinNailsTests = 1.39

        S1.S(I).F_CnailM = 1
        S1.S(I).F_FrNailM = 1
        S1.S(I).F_SuNailM = 1

        S1.S(I).F_PL = 1
        S1.S(I).F_EksB = 1
        S1.S(I).RcombPiles = 0
        S1.S(I).RcombHelical = 2

        S1.S(I).F_Slope = 1

        S1.S(I).F_Bearing = 1.818
        S1.S(I).F_Sliding = 1

        S1.S(I).F_BearingMSE = 1 / 0.65

        S1.S(I).UseOnlyInSlope = False
        ' The case stays out of slope analysis, like every other combination.
        S1.S(I).UseInSlope = False
        S1.S(I).UseFS_STR_Nails = False
        S1.S(I).FS_STR_NAILS = 1

        S1.S(I).UseCustomFS_DriveActive = False
        S1.S(I).FS_DriveActive = S1.S(I).F_DriveEarth
        S1.S(I).UseCustomFS_DriveAtRest = False
        S1.S(I).FS_DriveAtRest = S1.S(I).F_DriveEarth

        S1.S(I).LinkCaseToSpecificSlopeCase = False
        S1.S(I).SlopeLinkCase = 0

        S1.S(I).HasFSslopeRequirements = False
        S1.S(I).FS_SlopeMinRequired_0General = 1
        S1.S(I).FS_SlopeMinRequired_1Excavate = -1
        S1.S(I).FS_SlopeMinRequired_2Temporary = -1
        S1.S(I).FS_SlopeMinRequired_3Permanent = -1
        S1.S(I).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(I).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(I).DivideRatEnd = False
        S1.S(I).FS_STR_SoilNailFacing = 1.35
        S1.S(I).UseFS_STR_SoinNailFacing = False
        S1.S(I).FS_STR_SoilNailFacingPermanent = 1.5


        S1.S(I).UseSoilReinf_FS = True
        If S1.S(I).UseSoilReinf_FS = True Then
            S1.S(I).FS_SteelStrip_Static = 0.75
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 0.65
            S1.S(I).FS_SteelGrid_Eq = 0.85

            S1.S(I).FS_Geosynthetics_Static = 0.9
            S1.S(I).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(I).FS_SteelStrip_Static = 1
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 1
            S1.S(I).FS_SteelGrid_Eq = 1

            S1.S(I).FS_Geosynthetics_Static = 1
            S1.S(I).FS_Geosynthetics_Eq = 1

        End If

        S1.S(I).UseCustomGravityWallFactors = False
        S1.S(I).F_gWall_Bearing = 1
        S1.S(I).F_gWall_Sliding = 1
        S1.S(I).F_gBackFill_Bearing = 1
        S1.S(I).F_gBackFill_Sliding = 1

        S1.S(I).UseExtendedAASHTOdefinitions = True
        ' ASCE7_22_6_EQ selects the factor set for this case. The preceding base assignments match
        ' 2.a's field for field.
        SetAASHTOcaseFactors(S1.S(I), ASCE7_22_6_EQ, False)
        ' The flood pairs are zeroed after the call, as in the other cases that write a flood
        ' line.
        S1.S(I).HasFloodFactor = True : S1.S(I).FS_FLOOD_COASTAL.SetValues(0, 0) : S1.S(I).FS_FLOOD_NONCOASTAL.SetValues(0, 0)


        I = 7  '7
        ' Except for the name and the description text, the base assignments match 5.a, with F_LP
        ' 0.9, F_LV 0 and F_DriveEarth 1.6. Only the ASCE7_22_7_EQ selector and the flood line set
        ' this case apart from 5.a.
        S1.S(I).Name = "7. 0.9D + Eq + 1.6H"
        S1.S(I).Description = "Section 2.3.6"

        S1.S(I).F_C = 1
        S1.S(I).F_Fr = 1
        S1.S(I).F_Su = 1
        S1.S(I).F_EQ = 0

        S1.S(I).F_LP = 0.9
        S1.S(I).F_LV = 0

        S1.S(I).F_ANCH_P = 1
        S1.S(I).F_ANCH_T = 1

        S1.S(I).F_Wall = 1

        S1.S(I).F_gDSTAB = 1
        S1.S(I).F_gSTAB = 1
        S1.S(I).F_RES = 1.1111111111111112

        S1.S(I).F_WaterRES = 1

        S1.S(I).F_HYDgDST = 1
        S1.S(I).F_HYDgSTAB = 1

        ' The 1.6 here matches the 1.6H in the name. It is also copied into both drive values
        ' further down.
        S1.S(I).F_DriveEarth = 1.6
        S1.S(I).F_WaterDR = S1.S(I).F_LP

        S1.S(I).UseGlobalMultiplierInParatie = False
        S1.S(I).F_LPfavor = 0.9
        S1.S(I).F_LVfavor = 0

        S1.S(I).UseWallFS = False
        S1.S(I).AllowFSgeoUSER = True
        S1.S(I).IsService = False

        S1.S(I).F_Qskin = 1
        S1.S(I).F_QskinNails = 1.54
        S1.S(I).F_QskinNailsTests = 1.39

        S1.S(I).F_CnailM = 1
        S1.S(I).F_FrNailM = 1
        S1.S(I).F_SuNailM = 1

        S1.S(I).F_PL = 1
        S1.S(I).F_EksB = 1
        S1.S(I).RcombPiles = 0
        S1.S(I).RcombHelical = 2

        S1.S(I).F_Slope = 1

        S1.S(I).F_Bearing = 1.818
        S1.S(I).F_Sliding = 1

        S1.S(I).F_BearingMSE = 1 / 0.65

        S1.S(I).UseOnlyInSlope = False
        S1.S(I).UseInSlope = False
        S1.S(I).UseFS_STR_Nails = False
        S1.S(I).FS_STR_NAILS = 1

        S1.S(I).UseCustomFS_DriveActive = False
        S1.S(I).FS_DriveActive = S1.S(I).F_DriveEarth
        S1.S(I).UseCustomFS_DriveAtRest = False
        S1.S(I).FS_DriveAtRest = S1.S(I).F_DriveEarth

        S1.S(I).LinkCaseToSpecificSlopeCase = False
        S1.S(I).SlopeLinkCase = 0

        S1.S(I).HasFSslopeRequirements = False
        S1.S(I).FS_SlopeMinRequired_0General = 1
        S1.S(I).FS_SlopeMinRequired_1Excavate = -1
        S1.S(I).FS_SlopeMinRequired_2Temporary = -1
        S1.S(I).FS_SlopeMinRequired_3Permanent = -1
        S1.S(I).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(I).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(I).DivideRatEnd = False
        S1.S(I).FS_STR_SoilNailFacing = 1.35
        S1.S(I).UseFS_STR_SoinNailFacing = False
        S1.S(I).FS_STR_SoilNailFacingPermanent = 1.5


        S1.S(I).UseSoilReinf_FS = True
        If S1.S(I).UseSoilReinf_FS = True Then
            S1.S(I).FS_SteelStrip_Static = 0.75
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 0.65
            S1.S(I).FS_SteelGrid_Eq = 0.85

            S1.S(I).FS_Geosynthetics_Static = 0.9
            S1.S(I).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(I).FS_SteelStrip_Static = 1
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 1
            S1.S(I).FS_SteelGrid_Eq = 1

            S1.S(I).FS_Geosynthetics_Static = 1
            S1.S(I).FS_Geosynthetics_Eq = 1

        End If

        S1.S(I).UseCustomGravityWallFactors = False
        S1.S(I).F_gWall_Bearing = 1
        S1.S(I).F_gWall_Sliding = 1
        S1.S(I).F_gBackFill_Bearing = 1
        S1.S(I).F_gBackFill_Sliding = 1

        S1.S(I).UseExtendedAASHTOdefinitions = True
        ' This call is the only source of values specific to case 7 beyond its name and
        ' description.
        SetAASHTOcaseFactors(S1.S(I), ASCE7_22_7_EQ, False)
        ' Because this line follows the call, case 7 ends with zeroed flood pairs, unlike 5.a.
        S1.S(I).HasFloodFactor = True : S1.S(I).FS_FLOOD_COASTAL.SetValues(0, 0) : S1.S(I).FS_FLOOD_NONCOASTAL.SetValues(0, 0)


        I = 8  '8. Extraordinary (2.5-1)
        ' Unlike every other case name, this one carries no leading case number.
        S1.S(I).Name = "Extraordinary (2.5-1)"
        S1.S(I).Description = "Section 2.5-1"

        S1.S(I).F_C = 1
        S1.S(I).F_Fr = 1
        S1.S(I).F_Su = 1
        S1.S(I).F_EQ = 0

        ' The load factors match 5.a and 7, so F_WaterDR below becomes 0.9 in this case as well.
        S1.S(I).F_LP = 0.9
        S1.S(I).F_LV = 0

        S1.S(I).F_ANCH_P = 1
        S1.S(I).F_ANCH_T = 1

        S1.S(I).F_Wall = 1

        S1.S(I).F_gDSTAB = 1
        S1.S(I).F_gSTAB = 1
        S1.S(I).F_RES = 1.1111111111111112

        S1.S(I).F_WaterRES = 1

        S1.S(I).F_HYDgDST = 1
        S1.S(I).F_HYDgSTAB = 1

        S1.S(I).F_DriveEarth = 1.6
        S1.S(I).F_WaterDR = S1.S(I).F_LP

        S1.S(I).UseGlobalMultiplierInParatie = False
        S1.S(I).F_LPfavor = 0.9
        S1.S(I).F_LVfavor = 0

        S1.S(I).UseWallFS = False
        S1.S(I).AllowFSgeoUSER = True
        S1.S(I).IsService = False

        S1.S(I).F_Qskin = 1
        S1.S(I).F_QskinNails = 1.54
        S1.S(I).F_QskinNailsTests = 1.39

        S1.S(I).F_CnailM = 1
        S1.S(I).F_FrNailM = 1
        S1.S(I).F_SuNailM = 1

        S1.S(I).F_PL = 1
        S1.S(I).F_EksB = 1
        S1.S(I).RcombPiles = 0
        ' RcombHelical is 2 here, as in service and every case after 1.a.
        S1.S(I).RcombHelical = 2

        S1.S(I).F_Slope = 1

        S1.S(I).F_Bearing = 1.818
        S1.S(I).F_Sliding = 1

        S1.S(I).F_BearingMSE = 1 / 0.65

        S1.S(I).UseOnlyInSlope = False
        S1.S(I).UseInSlope = False
        S1.S(I).UseFS_STR_Nails = False
        S1.S(I).FS_STR_NAILS = 1

        S1.S(I).UseCustomFS_DriveActive = False
        S1.S(I).FS_DriveActive = S1.S(I).F_DriveEarth
        S1.S(I).UseCustomFS_DriveAtRest = False
        S1.S(I).FS_DriveAtRest = S1.S(I).F_DriveEarth

        S1.S(I).LinkCaseToSpecificSlopeCase = False
        S1.S(I).SlopeLinkCase = 0

        S1.S(I).HasFSslopeRequirements = False
        S1.S(I).FS_SlopeMinRequired_0General = 1
        S1.S(I).FS_SlopeMinRequired_1Excavate = -1
        S1.S(I).FS_SlopeMinRequired_2Temporary = -1
        S1.S(I).FS_SlopeMinRequired_3Permanent = -1
        S1.S(I).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(I).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(I).DivideRatEnd = False
        S1.S(I).FS_STR_SoilNailFacing = 1.35
        S1.S(I).UseFS_STR_SoinNailFacing = False
        S1.S(I).FS_STR_SoilNailFacingPermanent = 1.5


        S1.S(I).UseSoilReinf_FS = True
        If S1.S(I).UseSoilReinf_FS = True Then
            S1.S(I).FS_SteelStrip_Static = 0.75
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 0.65
            S1.S(I).FS_SteelGrid_Eq = 0.85

            S1.S(I).FS_Geosynthetics_Static = 0.9
            S1.S(I).FS_Geosynthetics_Eq = 1.2
        Else
            S1.S(I).FS_SteelStrip_Static = 1
            S1.S(I).FS_SteelStrip_Eq = 1

            S1.S(I).FS_SteelGrid_Static = 1
            S1.S(I).FS_SteelGrid_Eq = 1

            S1.S(I).FS_Geosynthetics_Static = 1
            S1.S(I).FS_Geosynthetics_Eq = 1

        End If

        S1.S(I).UseCustomGravityWallFactors = False
        S1.S(I).F_gWall_Bearing = 1
        S1.S(I).F_gWall_Sliding = 1
        S1.S(I).F_gBackFill_Bearing = 1
        S1.S(I).F_gBackFill_Sliding = 1

        ' This is the last case block. As with 4.a and 5.a, no flood line follows its selector
        ' call.
        S1.S(I).UseExtendedAASHTOdefinitions = True
        ' The selector ASCE7_22_Extraordinary is passed only here. Any factor it sets replaces the
        ' base values written above for case 8.
        SetAASHTOcaseFactors(S1.S(I), ASCE7_22_Extraordinary, False)


        ' The override runs last on purpose, after every case has set F_WaterDR from its own F_LP.
        ' A value of zero or below, including the default -1, leaves each case's own water factor
        ' untouched. A positive value replaces F_WaterDR in all cases, the service case included,
        ' and sets FS_WA to the same value.
        If WaterFactorOverride > 0 Then
            ' The loop bound comes from S1.S.Count, so it covers every case the reset created, not
            ' just the nine filled above. It reuses I, which is safe because no case block
            ' follows.
            For I = 0 To S1.S.Count - 1
                ' The override is applied per case, and both statements on the line run for each
                ' I. Worked example with WaterFactorOverride = 1.3: service goes from 1 to 1.3,
                ' 1.a from 1.4 to 1.3, 2.a from 1.2 to 1.3, and 5.a from 0.9 to 1.3. The second
                ' argument to FS_WA.SetValues is always 1.
                S1.S(I).F_WaterDR = WaterFactorOverride : S1.S(I).FS_WA.SetValues(WaterFactorOverride, 1)
            Next
        End If


    End Sub

End Module
