' Fills a General_SoilCode with the CAN CSA S6:19 setup. That covers a name carrying the
' degree-of-understanding suffix, three consequence factors, the pile resistance tables and eleven
' factor cases in S1.S. Index 0 is the fatigue case, index 1 the service case, and indices 2 to 10
' are ULS combinations 1 to 9. The ULS cases share one set of explicit values and differ through
' the number passed to SetCanadianCSA_S6_19_CaseFactors. Each block assigns fields and calls
' helper presets in a fixed order, so a later call wins where it writes the same field. Two
' closing loops then copy DEG_UNDERSTANDING into every case and apply geotechnical resistance to
' the ULS cases only.
Option Strict Off
Option Explicit On
Imports HelixPile.Dx_Everything
Imports OpenTK
Imports Clipper2Lib
Imports DeepEx2
Imports DeepEx2.MOD_BaseUserInterface
Imports MathNet.Numerics

Partial Module MOD_SoilCodes

    ''' <summary>
    ''' The blocks below index S1.S directly up to 10, so S1.S must hold at least eleven entries
    ''' once ResetCases has run. DEG_UNDERSTANDING picks the name suffix, becomes RcombPiles and
    ''' RcombHelical of every case, and is passed to the geotechnical resistance helper. Neither
    ''' ByRef parameter is assigned here. OverWriteName replaces the whole name only when it is
    ''' non-empty.
    ''' </summary>
    Public Sub Set_Canadian_CSA_S6_19(ByRef S1 As General_SoilCode, ByRef DEG_UNDERSTANDING As Integer, Optional OverWriteName As String = "")

        ' JJ drives the two closing loops. II is the index of the case being filled; after the
        ' last block it holds 10, and those loops use it as their upper bound.
        Dim JJ As Integer
        Dim II As Integer

        ' Runs before any field is set, so the explicit assignments that follow override whatever
        ' the reset writes wherever they touch the same field.
        S1.ResetCases(AASHTO_2010_ServiceIII)

        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = CANADIAN_CASE_1_CRANE

        S1.Name = "CAN CSA S6:19"
        ' A new list replaces any factors S1 already had, so the list order is Typical, High, Low.
        ' Taking Typical at 1.0, High is 10% lower and Low is 15% higher.
        S1.ConsequenceFactors = New List(Of ConsequenceFactor)
        S1.ConsequenceFactors.Add(New ConsequenceFactor With {.Name = "Typical", .PhiFactor = 1.0})
        S1.ConsequenceFactors.Add(New ConsequenceFactor With {.Name = "High", .PhiFactor = 0.9})
        S1.ConsequenceFactors.Add(New ConsequenceFactor With {.Name = "Low (needs approval to use)", .PhiFactor = 1.15})

        ' Only 0, 1 and 2 add a suffix; any other value leaves the name unchanged. That unchecked
        ' value still reaches RcombPiles, RcombHelical and the resistance helper at the end.
        Select Case DEG_UNDERSTANDING
            Case 0
                S1.Name += " LOW UND."
            Case 1
                S1.Name += " TYP UND."
            Case 2
                S1.Name += " HIGH UND."
        End Select


        S1.HasAASHTOdefs = False
        ' This is tested after the suffix is added, so a non-empty override replaces the full
        ' name, suffix included. An empty string keeps the built name.
        If OverWriteName <> "" Then S1.Name = OverWriteName

        S1.RedimPileResistanceCases(2, 2)

        ' A temporary PileResistanceFactors object is created only so its
        ' SetDefaultServiceCSA_S16_19 method can fill S1.PileR. The object itself is not stored
        ' anywhere.
        Call New PileResistanceFactors(0).SetDefaultServiceCSA_S16_19(S1.PileR, 0)


        ' S1.PileR_AASHTO is filled by a separate routine, so the two resistance tables on S1 are
        ' set up independently of each other.
        SetUpCanadian_NBCC_PileResistanceFactors_2005(S1.PileR_AASHTO)
        S1.HasAASHTOdefs = False


        ' Case 0 is the fatigue combination. SetAASHTOcaseFactors runs first in this block, so
        ' every explicit value written after it overrides the preset where they overlap.
        II = 0

        S1.S(II).Name = "FLS 1" '0
        S1.S(II).Description = "Fatigue Combination 1"
        SetAASHTOcaseFactors(S1.S(II), 8, False)
        ' F_EQ is assigned twice on this line. The statements run left to right, so the case keeps
        ' the later 1.0, not the 0.
        S1.S(II).F_EQ = 0 : S1.S(II).F_C = 1.0 : S1.S(II).F_Fr = 1 : S1.S(II).F_Su = 1 : S1.S(II).F_EQ = 1.0
        S1.S(II).F_LP = 1.0
        S1.S(II).F_LV = 1.0
        S1.S(II).F_ANCH_P = 1.0
        S1.S(II).F_ANCH_T = 1.0
        S1.S(II).F_Wall = 1.0
        S1.S(II).F_gDSTAB = 1.0 : S1.S(II).F_gSTAB = 1
        S1.S(II).F_RES = 1
        S1.S(II).F_WaterDR = 1.0 : S1.S(II).F_WaterRES = 1.0
        S1.S(II).F_HYDgDST = 1 : S1.S(II).F_HYDgSTAB = 1.0

        S1.S(II).F_DriveEarth = 1

        ' The flags from here to AllowFSgeoUSER have the same values in all eleven cases. Only the
        ' factor values around them change between service and ULS.
        S1.S(II).UseGlobalMultiplierInParatie = False
        S1.S(II).F_LPfavor = 1.0
        S1.S(II).F_LVfavor = 1.0
        S1.S(II).UseWallFS = False
        S1.S(II).AllowFSgeoUSER = True

        S1.S(II).IsService = True
        S1.S(II).F_Qskin = 1
        ' These are the service values for nail skin resistance: 2 by default and 1.8 with tests.
        ' Every ULS case uses 1.54 and 1.39 instead.
        S1.S(II).F_QskinNails = 2
        S1.S(II).F_QskinNailsTests = 1.8
        S1.S(II).F_CnailM = 1.0
        S1.S(II).F_FrNailM = 1.0
        S1.S(II).F_SuNailM = 1.0
        S1.S(II).F_PL = 1.0
        S1.S(II).F_EksB = 1
        ' These Rcomb values do not last. The loop after the final case copies DEG_UNDERSTANDING
        ' into RcombPiles and RcombHelical of every case.
        S1.S(II).RcombPiles = 0
        S1.S(II).RcombHelical = 2
        S1.S(II).F_Slope = 1.0
        S1.S(II).F_Bearing = 1
        S1.S(II).F_Sliding = 1.0


        ' This copies F_Bearing as it was just set, giving 1 in the service cases and 1.818 in the
        ' ULS cases. A later change to F_Bearing is not carried over.
        S1.S(II).F_BearingMSE = S1.S(II).F_Bearing

        S1.S(II).UseOnlyInSlope = False
        S1.S(II).UseInSlope = True

        ' Structural nail checking is on in the service cases with a factor of 2.0. The ULS cases
        ' turn it off and leave the factor at 1.0.
        S1.S(II).UseFS_STR_Nails = True
        S1.S(II).FS_STR_NAILS = 2.0

        ' Neither custom drive factor is used in the service cases, so both stay at 1. The ULS
        ' cases enable them with 1.5 for active and 1.35 for at-rest.
        S1.S(II).UseCustomFS_DriveActive = False
        S1.S(II).FS_DriveActive = 1

        S1.S(II).UseCustomFS_DriveAtRest = False
        S1.S(II).FS_DriveAtRest = 1

        S1.S(II).LinkCaseToSpecificSlopeCase = False
        S1.S(II).SlopeLinkCase = 0

        ' Slope minimums apply only in the service cases. Two are computed and rounded to three
        ' places: 4 / 3 = 1.3333... gives 1.333, and 1 / 0.65 = 1.53846... gives 1.538.
        S1.S(II).HasFSslopeRequirements = True
        S1.S(II).FS_SlopeMinRequired_0General = 1.0
        S1.S(II).FS_SlopeMinRequired_1Excavate = 1.2
        S1.S(II).FS_SlopeMinRequired_2Temporary = Math.Round(4 / 3, 3)
        S1.S(II).FS_SlopeMinRequired_3Permanent = Math.Round(1 / 0.65, 3)
        S1.S(II).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(II).FS_SlopeMinRequired_4ExtremeEQK = 1.1

        S1.S(II).DivideRatEnd = False
        ' The soil nail facing factors are the same in every case: 1.35, and 1.5 for the permanent
        ' field, with the use flag on.
        S1.S(II).FS_STR_SoilNailFacing = 1.35
        S1.S(II).UseFS_STR_SoinNailFacing = True
        S1.S(II).FS_STR_SoilNailFacingPermanent = 1.5

        ' This runs after F_BearingMSE is copied. Any field it writes therefore ends with its
        ' value rather than with the assignments above.
        Set_MSE_DefaultParameters(S1.S(II), True)

        ' The service cases leave the gravity wall factors off and at 1. The ULS cases switch them
        ' on with 1.25, 0.9, 1.35 and 1.0.
        S1.S(II).UseCustomGravityWallFactors = False
        S1.S(II).F_gWall_Bearing = 1.0
        S1.S(II).F_gWall_Sliding = 1.0
        S1.S(II).F_gBackFill_Bearing = 1
        S1.S(II).F_gBackFill_Sliding = 1.0


        ' Case 1 is built field for field like case 0, including the SetAASHTOcaseFactors preset.
        ' The only value that differs is F_LV, which is 0.9 here and 1.0 in the fatigue case.
        II = 1
        S1.S(II).Name = "SLS 1" '1
        S1.S(II).Description = "Service Combination 1"
        SetAASHTOcaseFactors(S1.S(II), 8, False)
        S1.S(II).F_EQ = 0 : S1.S(II).F_C = 1.0 : S1.S(II).F_Fr = 1 : S1.S(II).F_Su = 1 : S1.S(II).F_EQ = 1.0
        S1.S(II).F_LP = 1.0
        S1.S(II).F_LV = 0.9
        S1.S(II).F_ANCH_P = 1.0
        S1.S(II).F_ANCH_T = 1.0
        S1.S(II).F_Wall = 1.0
        S1.S(II).F_gDSTAB = 1.0 : S1.S(II).F_gSTAB = 1
        S1.S(II).F_RES = 1
        S1.S(II).F_WaterDR = 1.0 : S1.S(II).F_WaterRES = 1.0
        S1.S(II).F_HYDgDST = 1 : S1.S(II).F_HYDgSTAB = 1.0

        S1.S(II).F_DriveEarth = 1

        S1.S(II).UseGlobalMultiplierInParatie = False
        S1.S(II).F_LPfavor = 1.0
        S1.S(II).F_LVfavor = 1.0
        S1.S(II).UseWallFS = False
        S1.S(II).AllowFSgeoUSER = True

        S1.S(II).IsService = True
        S1.S(II).F_Qskin = 1
        S1.S(II).F_QskinNails = 2
        S1.S(II).F_QskinNailsTests = 1.8
        S1.S(II).F_CnailM = 1.0
        S1.S(II).F_FrNailM = 1.0
        S1.S(II).F_SuNailM = 1.0
        S1.S(II).F_PL = 1.0
        S1.S(II).F_EksB = 1
        S1.S(II).RcombPiles = 0
        S1.S(II).RcombHelical = 2
        S1.S(II).F_Slope = 1.0
        S1.S(II).F_Bearing = 1
        S1.S(II).F_Sliding = 1.0


        S1.S(II).F_BearingMSE = S1.S(II).F_Bearing

        S1.S(II).UseOnlyInSlope = False
        S1.S(II).UseInSlope = True

        S1.S(II).UseFS_STR_Nails = True
        S1.S(II).FS_STR_NAILS = 2.0

        S1.S(II).UseCustomFS_DriveActive = False
        S1.S(II).FS_DriveActive = 1

        S1.S(II).UseCustomFS_DriveAtRest = False
        S1.S(II).FS_DriveAtRest = 1

        S1.S(II).LinkCaseToSpecificSlopeCase = False
        S1.S(II).SlopeLinkCase = 0

        S1.S(II).HasFSslopeRequirements = True
        S1.S(II).FS_SlopeMinRequired_0General = 1.0
        S1.S(II).FS_SlopeMinRequired_1Excavate = 1.2
        S1.S(II).FS_SlopeMinRequired_2Temporary = Math.Round(4 / 3, 3)
        S1.S(II).FS_SlopeMinRequired_3Permanent = Math.Round(1 / 0.65, 3)
        S1.S(II).FS_SlopeMinRequired_5ExtremeWater = 1.1
        S1.S(II).FS_SlopeMinRequired_4ExtremeEQK = 1.1

        S1.S(II).DivideRatEnd = False
        S1.S(II).FS_STR_SoilNailFacing = 1.35
        S1.S(II).UseFS_STR_SoinNailFacing = True
        S1.S(II).FS_STR_SoilNailFacingPermanent = 1.5

        Set_MSE_DefaultParameters(S1.S(II), True)

        S1.S(II).UseCustomGravityWallFactors = False
        S1.S(II).F_gWall_Bearing = 1.0
        S1.S(II).F_gWall_Sliding = 1.0
        S1.S(II).F_gBackFill_Bearing = 1
        S1.S(II).F_gBackFill_Sliding = 1.0


        ' Cases 2 to 10 are ULS combinations 1 to 9. They skip SetAASHTOcaseFactors and end with
        ' SetCanadianCSA_S6_19_CaseFactors instead, which is called last with the combination
        ' number. Any field it writes keeps that call's value.
        II = 2 '2
        S1.S(II).Name = "ULS 1"
        S1.S(II).Description = "ULS Combination 1"
        ' F_LP and F_EQ are assigned in the service cases but not in any ULS block. Here they keep
        ' what the reset or the closing case-factor call leaves.
        S1.S(II).F_C = 1.0 : S1.S(II).F_Fr = 1 : S1.S(II).F_Su = 1

        S1.S(II).F_ANCH_P = 1.0
        S1.S(II).F_ANCH_T = 1.0
        S1.S(II).F_Wall = 1.0
        S1.S(II).F_gDSTAB = 1.0 : S1.S(II).F_gSTAB = 1
        ' The ULS values are F_RES 1.33 and F_DriveEarth 1.35, where both service cases use 1.
        S1.S(II).F_RES = 1.33
        S1.S(II).F_WaterDR = 1.0 : S1.S(II).F_WaterRES = 1.0
        S1.S(II).F_HYDgDST = 1 : S1.S(II).F_HYDgSTAB = 1.0

        S1.S(II).F_DriveEarth = 1.35

        S1.S(II).UseGlobalMultiplierInParatie = False
        ' Both favour factors are 1.0 in the service cases. In the ULS cases F_LPfavor drops to
        ' 0.9 and F_LVfavor to 0, while F_LV rises to 1.7.
        S1.S(II).F_LV = 1.7 : S1.S(II).F_LPfavor = 0.9 : S1.S(II).F_LVfavor = 0
        S1.S(II).UseWallFS = False
        S1.S(II).AllowFSgeoUSER = True

        ' This flag, together with the 1.54 and 1.39 nail factors and F_Bearing 1.818 below,
        ' separates these nine cases from the two service cases.
        S1.S(II).IsService = False
        S1.S(II).F_Qskin = 1
        S1.S(II).F_QskinNails = 1.54
        S1.S(II).F_QskinNailsTests = 1.39
        S1.S(II).F_CnailM = 1.0 : S1.S(II).F_FrNailM = 1.0 : S1.S(II).F_SuNailM = 1.0
        S1.S(II).F_PL = 1.0
        S1.S(II).F_EksB = 1
        S1.S(II).RcombPiles = 0
        S1.S(II).RcombHelical = 2

        S1.S(II).F_Slope = 1.0
        S1.S(II).F_Bearing = 1.818
        S1.S(II).F_Sliding = 1.0


        S1.S(II).F_BearingMSE = S1.S(II).F_Bearing


        S1.S(II).UseOnlyInSlope = False
        ' Both slope flags are False in every ULS case, whereas the service cases set UseInSlope
        ' True.
        S1.S(II).UseInSlope = False

        S1.S(II).UseFS_STR_Nails = False

        S1.S(II).FS_STR_NAILS = 1.0


        ' These are the only cases where the custom drive factors are enabled: 1.5 for active and
        ' 1.35 for at-rest.
        S1.S(II).UseCustomFS_DriveActive = True
        S1.S(II).FS_DriveActive = 1.5


        S1.S(II).UseCustomFS_DriveAtRest = True
        S1.S(II).FS_DriveAtRest = 1.35

        S1.S(II).LinkCaseToSpecificSlopeCase = False
        S1.S(II).SlopeLinkCase = 0
        ' With the requirements flag off, the specific slope minimums below are held at -1. Only
        ' the general entry keeps 1.0.
        S1.S(II).HasFSslopeRequirements = False

        S1.S(II).FS_SlopeMinRequired_0General = 1.0
        S1.S(II).FS_SlopeMinRequired_1Excavate = -1
        S1.S(II).FS_SlopeMinRequired_2Temporary = -1
        S1.S(II).FS_SlopeMinRequired_3Permanent = -1
        S1.S(II).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(II).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(II).DivideRatEnd = False
        S1.S(II).FS_STR_SoilNailFacing = 1.35
        S1.S(II).UseFS_STR_SoinNailFacing = True
        S1.S(II).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(II), True)

        ' The custom gravity wall factors are enabled here, unlike the all-1 values of the service
        ' cases.
        S1.S(II).UseCustomGravityWallFactors = True
        S1.S(II).F_gWall_Bearing = 1.25
        S1.S(II).F_gWall_Sliding = 0.9
        S1.S(II).F_gBackFill_Bearing = 1.35
        S1.S(II).F_gBackFill_Sliding = 1.0
        ' The number passed is the combination number (1 to 9), not the array index, which is one
        ' higher.
        SetCanadianCSA_S6_19_CaseFactors(S1.S(II), 1)


        ' ULS 2 repeats ULS 1 value for value. Only the number passed to the case-factor call at
        ' the end differs.
        II = 3
        S1.S(II).Name = "ULS 2"
        S1.S(II).Description = "ULS Combination 2"
        S1.S(II).F_C = 1.0 : S1.S(II).F_Fr = 1 : S1.S(II).F_Su = 1

        S1.S(II).F_ANCH_P = 1.0
        S1.S(II).F_ANCH_T = 1.0
        S1.S(II).F_Wall = 1
        S1.S(II).F_gDSTAB = 1.0 : S1.S(II).F_gSTAB = 1
        S1.S(II).F_RES = 1.33
        S1.S(II).F_WaterDR = 1.0 : S1.S(II).F_WaterRES = 1.0
        S1.S(II).F_HYDgDST = 1 : S1.S(II).F_HYDgSTAB = 1.0

        S1.S(II).F_DriveEarth = 1.35

        S1.S(II).UseGlobalMultiplierInParatie = False
        S1.S(II).F_LV = 1.7 : S1.S(II).F_LPfavor = 0.9 : S1.S(II).F_LVfavor = 0
        S1.S(II).UseWallFS = False
        S1.S(II).AllowFSgeoUSER = True

        S1.S(II).IsService = False
        S1.S(II).F_Qskin = 1
        S1.S(II).F_QskinNails = 1.54
        S1.S(II).F_QskinNailsTests = 1.39
        S1.S(II).F_CnailM = 1.0 : S1.S(II).F_FrNailM = 1.0 : S1.S(II).F_SuNailM = 1.0
        S1.S(II).F_PL = 1.0
        S1.S(II).F_EksB = 1
        S1.S(II).RcombPiles = 0
        S1.S(II).RcombHelical = 2

        S1.S(II).F_Slope = 1.0
        S1.S(II).F_Bearing = 1.818
        S1.S(II).F_Sliding = 1.0


        S1.S(II).F_BearingMSE = S1.S(II).F_Bearing


        S1.S(II).UseOnlyInSlope = False
        S1.S(II).UseInSlope = False

        S1.S(II).UseFS_STR_Nails = False

        S1.S(II).FS_STR_NAILS = 1.0


        S1.S(II).UseCustomFS_DriveActive = True
        S1.S(II).FS_DriveActive = 1.5


        S1.S(II).UseCustomFS_DriveAtRest = True
        S1.S(II).FS_DriveAtRest = 1.35

        S1.S(II).LinkCaseToSpecificSlopeCase = False
        S1.S(II).SlopeLinkCase = 0
        S1.S(II).HasFSslopeRequirements = False

        S1.S(II).FS_SlopeMinRequired_0General = 1.0
        S1.S(II).FS_SlopeMinRequired_1Excavate = -1
        S1.S(II).FS_SlopeMinRequired_2Temporary = -1
        S1.S(II).FS_SlopeMinRequired_3Permanent = -1
        S1.S(II).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(II).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(II).DivideRatEnd = False
        S1.S(II).FS_STR_SoilNailFacing = 1.35
        S1.S(II).UseFS_STR_SoinNailFacing = True
        S1.S(II).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(II), True)

        S1.S(II).UseCustomGravityWallFactors = True
        S1.S(II).F_gWall_Bearing = 1.25
        S1.S(II).F_gWall_Sliding = 0.9
        S1.S(II).F_gBackFill_Bearing = 1.35
        S1.S(II).F_gBackFill_Sliding = 1.0
        SetCanadianCSA_S6_19_CaseFactors(S1.S(II), 2)

        ' This is the last block with a literal index. ULS 3 sits at index 4, and the blocks after
        ' it advance II by one.
        II = 4
        S1.S(II).Name = "ULS 3"
        S1.S(II).Description = "ULS Combination 3"
        S1.S(II).F_C = 1.0 : S1.S(II).F_Fr = 1 : S1.S(II).F_Su = 1

        S1.S(II).F_ANCH_P = 1.0
        S1.S(II).F_ANCH_T = 1.0
        S1.S(II).F_Wall = 1.0
        S1.S(II).F_gDSTAB = 1.0 : S1.S(II).F_gSTAB = 1
        S1.S(II).F_RES = 1.33
        S1.S(II).F_WaterDR = 1.0 : S1.S(II).F_WaterRES = 1.0
        S1.S(II).F_HYDgDST = 1 : S1.S(II).F_HYDgSTAB = 1.0

        S1.S(II).F_DriveEarth = 1.35

        S1.S(II).UseGlobalMultiplierInParatie = False
        S1.S(II).F_LV = 1.7 : S1.S(II).F_LPfavor = 0.9 : S1.S(II).F_LVfavor = 0
        S1.S(II).UseWallFS = False
        S1.S(II).AllowFSgeoUSER = True

        S1.S(II).IsService = False
        S1.S(II).F_Qskin = 1
        S1.S(II).F_QskinNails = 1.54
        S1.S(II).F_QskinNailsTests = 1.39
        S1.S(II).F_CnailM = 1.0 : S1.S(II).F_FrNailM = 1.0 : S1.S(II).F_SuNailM = 1.0
        S1.S(II).F_PL = 1.0
        S1.S(II).F_EksB = 1
        S1.S(II).RcombPiles = 0
        S1.S(II).RcombHelical = 2

        S1.S(II).F_Slope = 1.0
        S1.S(II).F_Bearing = 1.818
        S1.S(II).F_Sliding = 1.0


        S1.S(II).F_BearingMSE = S1.S(II).F_Bearing


        S1.S(II).UseOnlyInSlope = False
        S1.S(II).UseInSlope = False

        S1.S(II).UseFS_STR_Nails = False

        S1.S(II).FS_STR_NAILS = 1.0


        S1.S(II).UseCustomFS_DriveActive = True
        S1.S(II).FS_DriveActive = 1.5


        S1.S(II).UseCustomFS_DriveAtRest = True
        S1.S(II).FS_DriveAtRest = 1.35

        S1.S(II).LinkCaseToSpecificSlopeCase = False
        S1.S(II).SlopeLinkCase = 0
        S1.S(II).HasFSslopeRequirements = False

        S1.S(II).FS_SlopeMinRequired_0General = 1.0
        S1.S(II).FS_SlopeMinRequired_1Excavate = -1
        S1.S(II).FS_SlopeMinRequired_2Temporary = -1
        S1.S(II).FS_SlopeMinRequired_3Permanent = -1
        S1.S(II).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(II).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(II).DivideRatEnd = False
        S1.S(II).FS_STR_SoilNailFacing = 1.35
        S1.S(II).UseFS_STR_SoinNailFacing = True
        S1.S(II).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(II), True)

        S1.S(II).UseCustomGravityWallFactors = True
        S1.S(II).F_gWall_Bearing = 1.25
        S1.S(II).F_gWall_Sliding = 0.9
        S1.S(II).F_gBackFill_Bearing = 1.35
        S1.S(II).F_gBackFill_Sliding = 1.0
        SetCanadianCSA_S6_19_CaseFactors(S1.S(II), 3)


        ' From here the index comes from II += 1. Inserting or removing a block shifts every later
        ' index, including the fixed S1.S(6) used at the end.
        II += 1
        S1.S(II).Name = "ULS 4"
        S1.S(II).Description = "ULS Combination 4"
        S1.S(II).F_C = 1.0 : S1.S(II).F_Fr = 1 : S1.S(II).F_Su = 1

        S1.S(II).F_ANCH_P = 1.0
        S1.S(II).F_ANCH_T = 1.0
        S1.S(II).F_Wall = 1.0
        S1.S(II).F_gDSTAB = 1.0 : S1.S(II).F_gSTAB = 1
        S1.S(II).F_RES = 1.33
        S1.S(II).F_WaterDR = 1.0 : S1.S(II).F_WaterRES = 1.0
        S1.S(II).F_HYDgDST = 1 : S1.S(II).F_HYDgSTAB = 1.0

        S1.S(II).F_DriveEarth = 1.35

        S1.S(II).UseGlobalMultiplierInParatie = False
        S1.S(II).F_LV = 1.7 : S1.S(II).F_LPfavor = 0.9 : S1.S(II).F_LVfavor = 0
        S1.S(II).UseWallFS = False
        S1.S(II).AllowFSgeoUSER = True

        S1.S(II).IsService = False
        S1.S(II).F_Qskin = 1
        S1.S(II).F_QskinNails = 1.54
        S1.S(II).F_QskinNailsTests = 1.39
        S1.S(II).F_CnailM = 1.0 : S1.S(II).F_FrNailM = 1.0 : S1.S(II).F_SuNailM = 1.0
        S1.S(II).F_PL = 1.0
        S1.S(II).F_EksB = 1
        S1.S(II).RcombPiles = 0
        S1.S(II).RcombHelical = 2

        S1.S(II).F_Slope = 1.0
        S1.S(II).F_Bearing = 1.818
        S1.S(II).F_Sliding = 1.0


        S1.S(II).F_BearingMSE = S1.S(II).F_Bearing


        S1.S(II).UseOnlyInSlope = False
        S1.S(II).UseInSlope = False

        S1.S(II).UseFS_STR_Nails = False

        S1.S(II).FS_STR_NAILS = 1.0


        S1.S(II).UseCustomFS_DriveActive = True
        S1.S(II).FS_DriveActive = 1.5


        S1.S(II).UseCustomFS_DriveAtRest = True
        S1.S(II).FS_DriveAtRest = 1.35

        S1.S(II).LinkCaseToSpecificSlopeCase = False
        S1.S(II).SlopeLinkCase = 0
        S1.S(II).HasFSslopeRequirements = False

        S1.S(II).FS_SlopeMinRequired_0General = 1.0
        S1.S(II).FS_SlopeMinRequired_1Excavate = -1
        S1.S(II).FS_SlopeMinRequired_2Temporary = -1
        S1.S(II).FS_SlopeMinRequired_3Permanent = -1
        S1.S(II).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(II).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(II).DivideRatEnd = False
        S1.S(II).FS_STR_SoilNailFacing = 1.35
        S1.S(II).UseFS_STR_SoinNailFacing = True
        S1.S(II).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(II), True)

        S1.S(II).UseCustomGravityWallFactors = True
        S1.S(II).F_gWall_Bearing = 1.25
        S1.S(II).F_gWall_Sliding = 0.9
        S1.S(II).F_gBackFill_Bearing = 1.35
        S1.S(II).F_gBackFill_Sliding = 1.0
        SetCanadianCSA_S6_19_CaseFactors(S1.S(II), 4)


        ' ULS 5 lands at index 6, the case that receives the extra geotechnical resistance call
        ' with True after the loops.
        II += 1
        S1.S(II).Name = "ULS 5"
        S1.S(II).Description = "ULS Combination 5"
        S1.S(II).F_C = 1.0 : S1.S(II).F_Fr = 1 : S1.S(II).F_Su = 1

        S1.S(II).F_ANCH_P = 1.0
        S1.S(II).F_ANCH_T = 1.0
        S1.S(II).F_Wall = 1.0
        S1.S(II).F_gDSTAB = 1.0 : S1.S(II).F_gSTAB = 1
        S1.S(II).F_RES = 1.33
        S1.S(II).F_WaterDR = 1.0 : S1.S(II).F_WaterRES = 1.0
        S1.S(II).F_HYDgDST = 1 : S1.S(II).F_HYDgSTAB = 1.0

        S1.S(II).F_DriveEarth = 1.35

        S1.S(II).UseGlobalMultiplierInParatie = False
        S1.S(II).F_LV = 1.7 : S1.S(II).F_LPfavor = 0.9 : S1.S(II).F_LVfavor = 0
        S1.S(II).UseWallFS = False
        S1.S(II).AllowFSgeoUSER = True

        S1.S(II).IsService = False
        S1.S(II).F_Qskin = 1
        S1.S(II).F_QskinNails = 1.54
        S1.S(II).F_QskinNailsTests = 1.39
        S1.S(II).F_CnailM = 1.0 : S1.S(II).F_FrNailM = 1.0 : S1.S(II).F_SuNailM = 1.0
        S1.S(II).F_PL = 1.0
        S1.S(II).F_EksB = 1
        S1.S(II).RcombPiles = 0
        S1.S(II).RcombHelical = 2

        S1.S(II).F_Slope = 1.0
        S1.S(II).F_Bearing = 1.818
        S1.S(II).F_Sliding = 1.0


        S1.S(II).F_BearingMSE = S1.S(II).F_Bearing


        S1.S(II).UseOnlyInSlope = False
        S1.S(II).UseInSlope = False

        S1.S(II).UseFS_STR_Nails = False

        S1.S(II).FS_STR_NAILS = 1.0


        S1.S(II).UseCustomFS_DriveActive = True
        S1.S(II).FS_DriveActive = 1.5


        S1.S(II).UseCustomFS_DriveAtRest = True
        S1.S(II).FS_DriveAtRest = 1.35

        S1.S(II).LinkCaseToSpecificSlopeCase = False
        S1.S(II).SlopeLinkCase = 0
        S1.S(II).HasFSslopeRequirements = False

        S1.S(II).FS_SlopeMinRequired_0General = 1.0
        S1.S(II).FS_SlopeMinRequired_1Excavate = -1
        S1.S(II).FS_SlopeMinRequired_2Temporary = -1
        S1.S(II).FS_SlopeMinRequired_3Permanent = -1
        S1.S(II).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(II).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(II).DivideRatEnd = False
        S1.S(II).FS_STR_SoilNailFacing = 1.35
        S1.S(II).UseFS_STR_SoinNailFacing = True
        S1.S(II).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(II), True)

        S1.S(II).UseCustomGravityWallFactors = True
        S1.S(II).F_gWall_Bearing = 1.25
        S1.S(II).F_gWall_Sliding = 0.9
        S1.S(II).F_gBackFill_Bearing = 1.35
        S1.S(II).F_gBackFill_Sliding = 1.0
        ' Passing 5 keeps the case-factor number matched to the name "ULS 5", even though the
        ' array index is 6.
        SetCanadianCSA_S6_19_CaseFactors(S1.S(II), 5)

        II += 1
        S1.S(II).Name = "ULS 6"
        S1.S(II).Description = "ULS Combination 6"
        S1.S(II).F_C = 1.0 : S1.S(II).F_Fr = 1 : S1.S(II).F_Su = 1

        S1.S(II).F_ANCH_P = 1.0
        S1.S(II).F_ANCH_T = 1.0
        S1.S(II).F_Wall = 1.0
        S1.S(II).F_gDSTAB = 1.0 : S1.S(II).F_gSTAB = 1
        S1.S(II).F_RES = 1.33
        S1.S(II).F_WaterDR = 1.0 : S1.S(II).F_WaterRES = 1.0
        S1.S(II).F_HYDgDST = 1 : S1.S(II).F_HYDgSTAB = 1.0

        S1.S(II).F_DriveEarth = 1.35

        S1.S(II).UseGlobalMultiplierInParatie = False
        S1.S(II).F_LV = 1.7 : S1.S(II).F_LPfavor = 0.9 : S1.S(II).F_LVfavor = 0
        S1.S(II).UseWallFS = False
        S1.S(II).AllowFSgeoUSER = True

        S1.S(II).IsService = False
        S1.S(II).F_Qskin = 1
        S1.S(II).F_QskinNails = 1.54
        S1.S(II).F_QskinNailsTests = 1.39
        S1.S(II).F_CnailM = 1.0 : S1.S(II).F_FrNailM = 1.0 : S1.S(II).F_SuNailM = 1.0
        S1.S(II).F_PL = 1.0
        S1.S(II).F_EksB = 1
        S1.S(II).RcombPiles = 0
        S1.S(II).RcombHelical = 2

        S1.S(II).F_Slope = 1.0
        S1.S(II).F_Bearing = 1.818
        S1.S(II).F_Sliding = 1.0


        S1.S(II).F_BearingMSE = S1.S(II).F_Bearing


        S1.S(II).UseOnlyInSlope = False
        S1.S(II).UseInSlope = False

        S1.S(II).UseFS_STR_Nails = False

        S1.S(II).FS_STR_NAILS = 1.0


        S1.S(II).UseCustomFS_DriveActive = True
        S1.S(II).FS_DriveActive = 1.5


        S1.S(II).UseCustomFS_DriveAtRest = True
        S1.S(II).FS_DriveAtRest = 1.35

        S1.S(II).LinkCaseToSpecificSlopeCase = False
        S1.S(II).SlopeLinkCase = 0
        S1.S(II).HasFSslopeRequirements = False

        S1.S(II).FS_SlopeMinRequired_0General = 1.0
        S1.S(II).FS_SlopeMinRequired_1Excavate = -1
        S1.S(II).FS_SlopeMinRequired_2Temporary = -1
        S1.S(II).FS_SlopeMinRequired_3Permanent = -1
        S1.S(II).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(II).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(II).DivideRatEnd = False
        S1.S(II).FS_STR_SoilNailFacing = 1.35
        S1.S(II).UseFS_STR_SoinNailFacing = True
        S1.S(II).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(II), True)

        S1.S(II).UseCustomGravityWallFactors = True
        S1.S(II).F_gWall_Bearing = 1.25
        S1.S(II).F_gWall_Sliding = 0.9
        S1.S(II).F_gBackFill_Bearing = 1.35
        S1.S(II).F_gBackFill_Sliding = 1.0
        SetCanadianCSA_S6_19_CaseFactors(S1.S(II), 6)


        II += 1
        S1.S(II).Name = "ULS 7"
        S1.S(II).Description = "ULS Combination 7"
        S1.S(II).F_C = 1.0 : S1.S(II).F_Fr = 1 : S1.S(II).F_Su = 1

        S1.S(II).F_ANCH_P = 1.0
        S1.S(II).F_ANCH_T = 1.0
        S1.S(II).F_Wall = 1.0
        S1.S(II).F_gDSTAB = 1.0 : S1.S(II).F_gSTAB = 1
        S1.S(II).F_RES = 1.33
        S1.S(II).F_WaterDR = 1.0 : S1.S(II).F_WaterRES = 1.0
        S1.S(II).F_HYDgDST = 1 : S1.S(II).F_HYDgSTAB = 1.0

        S1.S(II).F_DriveEarth = 1.35

        S1.S(II).UseGlobalMultiplierInParatie = False
        S1.S(II).F_LV = 1.7 : S1.S(II).F_LPfavor = 0.9 : S1.S(II).F_LVfavor = 0
        S1.S(II).UseWallFS = False
        S1.S(II).AllowFSgeoUSER = True

        S1.S(II).IsService = False
        S1.S(II).F_Qskin = 1
        S1.S(II).F_QskinNails = 1.54
        S1.S(II).F_QskinNailsTests = 1.39
        S1.S(II).F_CnailM = 1.0 : S1.S(II).F_FrNailM = 1.0 : S1.S(II).F_SuNailM = 1.0
        S1.S(II).F_PL = 1.0
        S1.S(II).F_EksB = 1
        S1.S(II).RcombPiles = 0
        S1.S(II).RcombHelical = 2

        S1.S(II).F_Slope = 1.0
        S1.S(II).F_Bearing = 1.818
        S1.S(II).F_Sliding = 1.0


        S1.S(II).F_BearingMSE = S1.S(II).F_Bearing


        S1.S(II).UseOnlyInSlope = False
        S1.S(II).UseInSlope = False

        S1.S(II).UseFS_STR_Nails = False

        S1.S(II).FS_STR_NAILS = 1.0


        S1.S(II).UseCustomFS_DriveActive = True
        S1.S(II).FS_DriveActive = 1.5


        S1.S(II).UseCustomFS_DriveAtRest = True
        S1.S(II).FS_DriveAtRest = 1.35

        S1.S(II).LinkCaseToSpecificSlopeCase = False
        S1.S(II).SlopeLinkCase = 0
        S1.S(II).HasFSslopeRequirements = False

        S1.S(II).FS_SlopeMinRequired_0General = 1.0
        S1.S(II).FS_SlopeMinRequired_1Excavate = -1
        S1.S(II).FS_SlopeMinRequired_2Temporary = -1
        S1.S(II).FS_SlopeMinRequired_3Permanent = -1
        S1.S(II).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(II).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(II).DivideRatEnd = False
        S1.S(II).FS_STR_SoilNailFacing = 1.35
        S1.S(II).UseFS_STR_SoinNailFacing = True
        S1.S(II).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(II), True)

        S1.S(II).UseCustomGravityWallFactors = True
        S1.S(II).F_gWall_Bearing = 1.25
        S1.S(II).F_gWall_Sliding = 0.9
        S1.S(II).F_gBackFill_Bearing = 1.35
        S1.S(II).F_gBackFill_Sliding = 1.0
        SetCanadianCSA_S6_19_CaseFactors(S1.S(II), 7)

        II += 1
        S1.S(II).Name = "ULS 8"
        S1.S(II).Description = "ULS Combination 8"
        S1.S(II).F_C = 1.0 : S1.S(II).F_Fr = 1 : S1.S(II).F_Su = 1

        S1.S(II).F_ANCH_P = 1.0
        S1.S(II).F_ANCH_T = 1.0
        S1.S(II).F_Wall = 1.0
        S1.S(II).F_gDSTAB = 1.0 : S1.S(II).F_gSTAB = 1
        S1.S(II).F_RES = 1.33
        S1.S(II).F_WaterDR = 1.0 : S1.S(II).F_WaterRES = 1.0
        S1.S(II).F_HYDgDST = 1 : S1.S(II).F_HYDgSTAB = 1.0

        S1.S(II).F_DriveEarth = 1.35

        S1.S(II).UseGlobalMultiplierInParatie = False
        S1.S(II).F_LV = 1.7 : S1.S(II).F_LPfavor = 0.9 : S1.S(II).F_LVfavor = 0
        S1.S(II).UseWallFS = False
        S1.S(II).AllowFSgeoUSER = True

        S1.S(II).IsService = False
        S1.S(II).F_Qskin = 1
        S1.S(II).F_QskinNails = 1.54
        S1.S(II).F_QskinNailsTests = 1.39
        S1.S(II).F_CnailM = 1.0 : S1.S(II).F_FrNailM = 1.0 : S1.S(II).F_SuNailM = 1.0
        S1.S(II).F_PL = 1.0
        S1.S(II).F_EksB = 1
        S1.S(II).RcombPiles = 0
        ' This is the only ULS block with RcombHelical 1 rather than 2. The closing loop still
        ' replaces it with DEG_UNDERSTANDING like every other case.
        S1.S(II).RcombHelical = 1

        S1.S(II).F_Slope = 1.0
        S1.S(II).F_Bearing = 1.818
        S1.S(II).F_Sliding = 1.0


        S1.S(II).F_BearingMSE = S1.S(II).F_Bearing


        S1.S(II).UseOnlyInSlope = False
        S1.S(II).UseInSlope = False

        S1.S(II).UseFS_STR_Nails = False

        S1.S(II).FS_STR_NAILS = 1.0


        S1.S(II).UseCustomFS_DriveActive = True
        S1.S(II).FS_DriveActive = 1.5


        S1.S(II).UseCustomFS_DriveAtRest = True
        S1.S(II).FS_DriveAtRest = 1.35

        S1.S(II).LinkCaseToSpecificSlopeCase = False
        S1.S(II).SlopeLinkCase = 0
        S1.S(II).HasFSslopeRequirements = False

        S1.S(II).FS_SlopeMinRequired_0General = 1.0
        S1.S(II).FS_SlopeMinRequired_1Excavate = -1
        S1.S(II).FS_SlopeMinRequired_2Temporary = -1
        S1.S(II).FS_SlopeMinRequired_3Permanent = -1
        S1.S(II).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(II).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(II).DivideRatEnd = False
        S1.S(II).FS_STR_SoilNailFacing = 1.35
        S1.S(II).UseFS_STR_SoinNailFacing = True
        S1.S(II).FS_STR_SoilNailFacingPermanent = 1.5

        Set_MSE_DefaultParameters(S1.S(II), True)

        S1.S(II).UseCustomGravityWallFactors = True
        S1.S(II).F_gWall_Bearing = 1.25
        S1.S(II).F_gWall_Sliding = 0.9
        S1.S(II).F_gBackFill_Bearing = 1.35
        S1.S(II).F_gBackFill_Sliding = 1.0
        SetCanadianCSA_S6_19_CaseFactors(S1.S(II), 8)

        ' ULS 9 goes to index 10. II stays 10 from here on and sets the bound of both closing
        ' loops.
        II += 1
        S1.S(II).Name = "ULS 9"
        S1.S(II).Description = "ULS Combination 9"
        S1.S(II).F_C = 1.0 : S1.S(II).F_Fr = 1 : S1.S(II).F_Su = 1

        S1.S(II).F_ANCH_P = 1.0
        S1.S(II).F_ANCH_T = 1.0
        S1.S(II).F_Wall = 1.0
        S1.S(II).F_gDSTAB = 1.0 : S1.S(II).F_gSTAB = 1
        S1.S(II).F_RES = 1.33
        S1.S(II).F_WaterDR = 1.0 : S1.S(II).F_WaterRES = 1.0
        S1.S(II).F_HYDgDST = 1 : S1.S(II).F_HYDgSTAB = 1.0

        S1.S(II).F_DriveEarth = 1.35

        S1.S(II).UseGlobalMultiplierInParatie = False
        S1.S(II).F_LV = 1.7 : S1.S(II).F_LPfavor = 0.9 : S1.S(II).F_LVfavor = 0
        S1.S(II).UseWallFS = False
        S1.S(II).AllowFSgeoUSER = True

        S1.S(II).IsService = False
        S1.S(II).F_Qskin = 1
        S1.S(II).F_QskinNails = 1.54
        S1.S(II).F_QskinNailsTests = 1.39
        S1.S(II).F_CnailM = 1.0 : S1.S(II).F_FrNailM = 1.0 : S1.S(II).F_SuNailM = 1.0
        S1.S(II).F_PL = 1.0
        S1.S(II).F_EksB = 1
        S1.S(II).RcombPiles = 0
        S1.S(II).RcombHelical = 2

        S1.S(II).F_Slope = 1.0
        S1.S(II).F_Bearing = 1.818
        S1.S(II).F_Sliding = 1.0

        S1.S(II).F_BearingMSE = S1.S(II).F_Bearing

        S1.S(II).UseOnlyInSlope = False
        S1.S(II).UseInSlope = False

        S1.S(II).UseFS_STR_Nails = False

        S1.S(II).FS_STR_NAILS = 1.0


        S1.S(II).UseCustomFS_DriveActive = True
        S1.S(II).FS_DriveActive = 1.5


        S1.S(II).UseCustomFS_DriveAtRest = True
        S1.S(II).FS_DriveAtRest = 1.35

        S1.S(II).LinkCaseToSpecificSlopeCase = False
        S1.S(II).SlopeLinkCase = 0
        S1.S(II).HasFSslopeRequirements = False

        S1.S(II).FS_SlopeMinRequired_0General = 1.0
        S1.S(II).FS_SlopeMinRequired_1Excavate = -1
        S1.S(II).FS_SlopeMinRequired_2Temporary = -1
        S1.S(II).FS_SlopeMinRequired_3Permanent = -1
        S1.S(II).FS_SlopeMinRequired_5ExtremeWater = -1
        S1.S(II).FS_SlopeMinRequired_4ExtremeEQK = -1

        S1.S(II).DivideRatEnd = False
        S1.S(II).FS_STR_SoilNailFacing = 1.35
        S1.S(II).UseFS_STR_SoinNailFacing = True
        S1.S(II).FS_STR_SoilNailFacingPermanent = 1.5
        Set_MSE_DefaultParameters(S1.S(II), True)

        S1.S(II).UseCustomGravityWallFactors = True
        S1.S(II).F_gWall_Bearing = 1.25
        S1.S(II).F_gWall_Sliding = 0.9
        S1.S(II).F_gBackFill_Bearing = 1.35
        S1.S(II).F_gBackFill_Sliding = 1.0
        ' This is the last case-factor call. The numbers 1 to 9 passed across the ULS blocks match
        ' the combination numbers in the names.
        SetCanadianCSA_S6_19_CaseFactors(S1.S(II), 9)


        ' HasAASHTOdefs was set False twice above and turns True only after every case is filled.
        S1.HasAASHTOdefs = True

        ' This loop covers all eleven cases, 0 through 10, so the service cases also get the
        ' extended definitions and the non-redundant pile factor of 1.
        For JJ = 0 To II
            S1.S(JJ).UseExtendedAASHTOdefinitions = True
            S1.S(JJ).HasAdditionalPHIforNonRedundantPiles = False
            S1.S(JJ).PHI_NON_REDUNDANT_PILES = 1
            ' This overrides the per-case Rcomb values set in each block. For example,
            ' DEG_UNDERSTANDING = 1 gives RcombPiles = 1 and RcombHelical = 1 in every case,
            ' including the 1 set in ULS 8.
            S1.S(JJ).RcombPiles = DEG_UNDERSTANDING
            S1.S(JJ).RcombHelical = DEG_UNDERSTANDING

        Next JJ

        ' The loop starts at 2 so that the fatigue and service cases (indices 0 and 1) get no
        ' geotechnical resistance call. Every ULS case gets one with False.
        For JJ = 2 To II
            SetCanadianCSA_S6_19_GeotechResistance(S1.S(JJ), DEG_UNDERSTANDING, False)
        Next JJ

        ' Index 6 is ULS 5, which was already handled with False in the loop. This call runs
        ' afterwards with True, so its writes are the ones that remain for that case.
        SetCanadianCSA_S6_19_GeotechResistance(S1.S(6), DEG_UNDERSTANDING, True)


    End Sub

End Module
