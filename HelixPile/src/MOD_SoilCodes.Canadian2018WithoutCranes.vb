' Fills a General_SoilCode with six load and resistance cases: one unfactored service case at
' index 0, four factored combinations described as without cranes, and a fifth seismic one. The
' routine first resets the case list, names the code, and sizes and fills the pile resistance
' tables through helper calls. It then writes each case S(0) to S(5) field by field. The service
' case starts from SetAASHTOcaseFactors, and each factored case ends with SetCanadianCaseFactors
' for its own constant. Because an assignment made after a helper call replaces what that call
' wrote, where each helper sits in a block decides which values win. A closing loop applies three
' shared settings to every case up to the last index written.
Partial Module MOD_SoilCodes


    ''' <summary>
    ''' Works on S1 in place through its members, so the caller sees every change on the same
    ''' object. GeneralCodeMode is set to the fourth Canadian case constant, not the first.
    ''' </summary>
    Public Sub Set_Canadian_2018_WithoutCranes(ByRef S1 As General_SoilCode, Optional ByVal OverWriteName As String = "") 'Ottawa
        Dim i As Integer
        Dim j As Integer
        ' The code below writes S(0) through S(5), so after this call S must accept index 5; the
        ' closing loop relies on the same range.
        S1.ResetCases(5)
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = CANADIAN_CASE_4
        S1.Name = "Canadian NR24-28-2018"
        S1.HasAASHTOdefs = True
        ' The default name is assigned first, so a non-empty OverWriteName only replaces it; the
        ' empty default argument keeps the code name.
        If OverWriteName <> "" Then
            S1.Name = OverWriteName
        End If

        ' Sizing happens before the two setups that fill S1.PileR and S1.PileR_AASHTO.
        S1.RedimPileResistanceCases(2, 2)
        ' DA is only a helper for calling SetDefaultServiceUSA on S1.PileR; it is not stored on S1
        ' and goes out of scope when the sub ends.
        Dim DA As New PileResistanceFactors(0)
        DA.SetDefaultServiceUSA(S1.PileR)
        SetUpCanadian_NBCC_PileResistanceFactors_2005(S1.PileR_AASHTO)
        S1.HasAASHTOdefs = True

        ' Case 0 is the service case: nearly every load and material factor is 1 and IsService is
        ' True.
        i = 0
        S1.S(i).Name = "Service"
        S1.S(i).Description = "Service case"
        ' SetAASHTOcaseFactors runs before the explicit assignments, so any field it sets that is
        ' also listed below ends with the value written here, not the helper's.
        SetAASHTOcaseFactors(S1.S(i), AASHTO_LoadCases_Enum.Service, False)
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 1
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
        ' UseGlobalMultiplierInParatie is False in all six cases.
        S1.S(i).UseGlobalMultiplierInParatie = False

        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 1
        S1.S(i).UseWallFS = False

        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = True

        ' Nail skin factors stay above 1 even in service, at 2.0 without tests and 1.8 with tests;
        ' the factored cases use 1.54 and 1.39.
        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 2.0
        S1.S(i).F_QskinNailsTests = 1.8

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        ' RcombPiles 0 and RcombHelical 2 repeat unchanged in all six cases, factored ones
        ' included.
        S1.S(i).RcombPiles = 0 'Service
        S1.S(i).RcombHelical = 2 'Service

        'Geotechnical FS
        S1.S(i).F_Slope = 1.0
        S1.S(i).F_Bearing = 1.0
        S1.S(i).F_Sliding = 1

        ' Copies the bearing value as it stands now; a later change to F_Bearing does not update
        ' F_BearingMSE. Here both are 1.0, and in cases 1 to 5 both are 1.818.
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(i).UseOnlyInSlope = False
        ' Only the service case enables UseInSlope; cases 1 to 5 set it False.
        S1.S(i).UseInSlope = True 'changed in 16.0.3.34 (slope and pile proof...)
        ' The structural nail FS of 2.0 applies only here; the factored cases switch the flag off
        ' and leave the value at 1.
        S1.S(i).UseFS_STR_Nails = True
        S1.S(i).FS_STR_NAILS = 2.0

        ' Custom drive FS is off in service, with both values at 1; cases 1 to 5 turn it on with
        ' 1.5 active and 1.35 at rest.
        S1.S(i).UseCustomFS_DriveActive = False
        S1.S(i).FS_DriveActive = 1

        S1.S(i).UseCustomFS_DriveAtRest = False
        S1.S(i).FS_DriveAtRest = 1

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0
        ' Only the service case carries slope FS minima; cases 1 to 5 set HasFSslopeRequirements
        ' False.
        S1.S(i).HasFSslopeRequirements = True

        S1.S(i).FS_SlopeMinRequired_0General = 1.0
        S1.S(i).FS_SlopeMinRequired_1Excavate = 1.2
        ' Math.Round to 3 places stores 1.333 here and 1.538 on the next line.
        S1.S(i).FS_SlopeMinRequired_2Temporary = Math.Round(1.3333333333333333, 3) 'was 1.35 in version 7.0.4.26
        S1.S(i).FS_SlopeMinRequired_3Permanent = Math.Round(1.5384615384615383, 3) 'was 1.5 in version 7.0.4.26
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = 1.1
        S1.S(i).DivideRatEnd = False
        '-------------------- Soil nail
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        ' Soil nail facing FS of 1.35, and 1.5 permanent, with the flag on, is the same in all six
        ' cases.
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5
        '-------------------- MSE
        Set_MSE_DefaultParameters(S1.S(i), True)
'-----------------------------------------------------------
        S1.S(i).UseCustomGravityWallFactors = False
        ' These gravity wall and backfill factors are written after Set_MSE_DefaultParameters, so
        ' they win for any field that call also sets. In service they are all 1, with custom
        ' factors off.
        S1.S(i).F_gWall_Bearing = 1
        S1.S(i).F_gWall_Sliding = 1
        S1.S(i).F_gBackFill_Bearing = 1
        S1.S(i).F_gBackFill_Sliding = 1

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        i = 1 'Combination 1
        ' Unlike cases 2 to 5, case 1 assigns no F_EQ, F_LP or F_LV, so those three keep whatever
        ' ResetCases or SetCanadianCaseFactors leaves in them.
        S1.S(i).Name = "Case 1"
        S1.S(i).Description = "Without cranes"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_ANCH_P = 1
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1
        S1.S(i).F_gSTAB = 1
        ' F_RES is 1.33 in cases 1 to 3 and 1.0 in cases 4 and 5, where F_EQ is 1.
        S1.S(i).F_RES = 1.33
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

        ' F_DriveEarth is 1.35 in every factored case against 1 in service.
        S1.S(i).F_DriveEarth = 1.35
        S1.S(i).UseGlobalMultiplierInParatie = False

        ' Case 1 is the only case with F_LPfavor 0.9; cases 2 to 5 use 1. F_LVfavor is 0.0 in
        ' every factored case.
        S1.S(i).F_LPfavor = 0.9
        S1.S(i).F_LVfavor = 0.0 'STATICKA ANALIZA!!! trenje na dolje je favorab so 0.9
        S1.S(i).UseWallFS = False

        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).RcombPiles = 0 'Service
        S1.S(i).RcombHelical = 2 'Service

        'Geotechnical FS
        S1.S(i).F_Slope = 1.0 'does not need to be defined...
        ' The same 1.818 bearing factor is used in all five factored cases and is copied into
        ' F_BearingMSE on the next line.
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False

        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1


        ' Turning the custom flags on lets 1.5 active and 1.35 at rest apply, where the service
        ' case left both flags off at 1.
        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5

        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False

        S1.S(i).FS_SlopeMinRequired_0General = 1.0

        ' With HasFSslopeRequirements False, each category minimum is -1.0 and only the general
        ' minimum keeps 1.0; cases 2 to 5 repeat this pattern.
        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(i).DivideRatEnd = False
        '-------------------- Soil nail
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5
        '-------------------- MSE
        Set_MSE_DefaultParameters(S1.S(i), True)
        ' Custom gravity wall factors are on in every factored case: 1.25 wall bearing, 0.9 wall
        ' sliding, 1.35 backfill bearing and 1.0 backfill sliding.
        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35
        S1.S(i).F_gBackFill_Sliding = 1.0 '1.0 or 0.9?

        ' Runs last in the block, so any field it also sets takes its value, not the one assigned
        ' above. Each factored case passes its own constant, numbered to match its index 1 to 5.
        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_1) 'Canadian 2018

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 2
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        i = 2 'Combination 2
        S1.S(i).Name = "Case 2"
        S1.S(i).Description = "Without cranes"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        ' Case 2 is the first block to set load factors explicitly: no seismic load, F_LP 1.35 and
        ' F_LV 1.75, which is the highest F_LV of the six cases.
        S1.S(i).F_EQ = 0
        S1.S(i).F_LP = 1.35
        S1.S(i).F_LV = 1.75
        ' F_ANCH_P is 1.11 in cases 2 to 5 and 1 in cases 0 and 1.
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


        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False

        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).RcombPiles = 0 'Service
        S1.S(i).RcombHelical = 2 'Service

        'Geotechnical FS
        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1


        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5

        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False

        S1.S(i).FS_SlopeMinRequired_0General = 1.0

        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(i).DivideRatEnd = False
        '-------------------- Soil nail
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5
        '-------------------- MSE
        Set_MSE_DefaultParameters(S1.S(i), True)
        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35
        S1.S(i).F_gBackFill_Sliding = 1.0 '1.0 or 0.9?

        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_2) 'Canadian 2018

        i = 3 'Combination 3
        S1.S(i).Name = "Case 3"
        S1.S(i).Description = "Without cranes"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0
        S1.S(i).F_LP = 1.35
        ' Case 3 matches case 2 except for F_LV, which is 1.35 here against 1.75, and the constant
        ' passed to SetCanadianCaseFactors.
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

        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 0.0
        S1.S(i).UseWallFS = False

        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False
        S1.S(i).F_Qskin = 1.0
        S1.S(i).F_QskinNails = 1.54
        S1.S(i).F_QskinNailsTests = 1.39

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0
        S1.S(i).FS_STR_SoilNailFacing = 1.35

        S1.S(i).RcombPiles = 0 'Service
        S1.S(i).RcombHelical = 2 'Service

        'Geotechnical FS
        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1


        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5

        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False

        S1.S(i).FS_SlopeMinRequired_0General = 1.0

        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(i).DivideRatEnd = False
        '-------------------- Soil nail
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5
        '-------------------- MSE
        Set_MSE_DefaultParameters(S1.S(i), True)
        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35
        S1.S(i).F_gBackFill_Sliding = 1.0 '1.0 or 0.9?

        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_3) 'Canadian 2018


        i = 4 'Combination 4
        S1.S(i).Name = "Case 4"
        S1.S(i).Description = "Without cranes"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        ' Case 4 brings in seismic load with F_EQ 1.0, drops F_LV to 0.5 and sets F_RES to 1.0;
        ' case 5 repeats these values exactly.
        S1.S(i).F_EQ = 1.0
        S1.S(i).F_LP = 1.35
        S1.S(i).F_LV = 0.5
        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1
        S1.S(i).F_gSTAB = 1
        S1.S(i).F_RES = 1.0
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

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

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).RcombPiles = 0 'Service
        S1.S(i).RcombHelical = 2 'Service

        'Geotechnical FS
        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1


        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5

        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False

        S1.S(i).FS_SlopeMinRequired_0General = 1.0

        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(i).DivideRatEnd = False
        '-------------------- Soil nail
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5
        '-------------------- MSE
        Set_MSE_DefaultParameters(S1.S(i), True)
        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35
        S1.S(i).F_gBackFill_Sliding = 1.0 '1.0 or 0.9?

        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_4) 'Canadian 2018

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''' EQK
        i += 1
        ' i is incremented here rather than set, which gives 5. The closing loop uses this final i
        ' as its upper bound, so a case added by another increment is covered automatically.
        S1.S(i).Name = "Case 5 (EQ)"
        ' The explicit factors match case 4 one for one; only the name, the description and the
        ' constant given to SetCanadianCaseFactors differ.
        S1.S(i).Description = "Without cranes Seismic"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 1.0
        S1.S(i).F_LP = 1.35
        S1.S(i).F_LV = 0.5
        S1.S(i).F_ANCH_P = 1.11
        S1.S(i).F_ANCH_T = 1
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1
        S1.S(i).F_gSTAB = 1
        S1.S(i).F_RES = 1.0
        S1.S(i).F_WaterDR = 1
        S1.S(i).F_WaterRES = 1
        S1.S(i).F_HYDgDST = 1
        S1.S(i).F_HYDgSTAB = 1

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

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1.0
        S1.S(i).F_EksB = 1.0

        S1.S(i).RcombPiles = 0 'Service
        S1.S(i).RcombHelical = 2 'Service


        'Geotechnical FS
        S1.S(i).F_Slope = 1
        S1.S(i).F_Bearing = 1.818
        S1.S(i).F_Sliding = 1
        S1.S(i).F_BearingMSE = S1.S(i).F_Bearing
        S1.S(i).UseOnlyInSlope = False
        S1.S(i).UseInSlope = False
        S1.S(i).UseFS_STR_Nails = False
        S1.S(i).FS_STR_NAILS = 1


        S1.S(i).UseCustomFS_DriveActive = True
        S1.S(i).FS_DriveActive = 1.5

        S1.S(i).UseCustomFS_DriveAtRest = True
        S1.S(i).FS_DriveAtRest = 1.35

        S1.S(i).LinkCaseToSpecificSlopeCase = False
        S1.S(i).SlopeLinkCase = 0

        S1.S(i).HasFSslopeRequirements = False

        S1.S(i).FS_SlopeMinRequired_0General = 1.0

        S1.S(i).FS_SlopeMinRequired_1Excavate = -1.0
        S1.S(i).FS_SlopeMinRequired_2Temporary = -1.0
        S1.S(i).FS_SlopeMinRequired_3Permanent = -1.0
        S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1.0
        S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1.0
        S1.S(i).DivideRatEnd = False
        '-------------------- Soil nail
        S1.S(i).FS_STR_SoilNailFacing = 1.35
        S1.S(i).UseFS_STR_SoinNailFacing = True
        S1.S(i).FS_STR_SoilNailFacingPermanent = 1.5
        '-------------------- MSE
        Set_MSE_DefaultParameters(S1.S(i), True)
        S1.S(i).UseCustomGravityWallFactors = True
        S1.S(i).F_gWall_Bearing = 1.25
        S1.S(i).F_gWall_Sliding = 0.9
        S1.S(i).F_gBackFill_Bearing = 1.35
        S1.S(i).F_gBackFill_Sliding = 1.0 '1.0 or 0.9?


        SetCanadianCaseFactors(S1.S(i), CANADIAN_CASE_5) 'Canadian 2018


        ' j runs from 0 to the last index written, 5, so these settings reach the service case and
        ' all five factored cases. They come after every per-case helper call, so no helper can
        ' replace them.
        For j = 0 To i
            S1.S(j).UseExtendedAASHTOdefinitions = True
            S1.S(j).HasAdditionalPHIforNonRedundantPiles = False
            S1.S(j).PHI_NON_REDUNDANT_PILES = 1.0
        Next j
    End Sub
End Module
