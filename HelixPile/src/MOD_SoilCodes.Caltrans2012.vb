' Loads the default load and resistance factors for the CALTRANS LRFD (2012) code mode into a
' General_SoilCode. It resets the code's case list, marks it as general code mode 4, sizes its
' pile resistance table and fills it with the service defaults from PileResistanceFactors. It then
' writes five cases at indices 0 to 4: one service case, three strength cases and one extreme
' case. Each case sets the same long run of factors and flags in the same order, then calls
' Set_MSE_DefaultParameters, and only after that sets the gravity wall factors.
Option Explicit On
Option Strict On
Imports HelixPile.MOD_SoilCodes

Imports System.ComponentModel

Imports System.Math
Partial Module MOD_SoilCodes
#Region "CALTRANS 2012"
    ''' <summary>
    ''' Every change is made through S1, so the caller's code object ends up holding all five cases.
    ''' The case blocks below write S(0) through S(4), so ResetCases(4) must leave room for indices
    ''' 0 to 4, or the later assignments fail.
    ''' </summary>
    Public Sub Set_Default_CALTRANS_2012(ByRef S1 As General_SoilCode)


        ' C0 is only a helper here: its SetDefaultServiceUSA call fills S1's PileR, and C0 is not
        ' used again.
        Dim C0 As New PileResistanceFactors(0)

        With S1
            ' This comes before the name, mode and case fields are set, so whatever ResetCases
            ' does to the case list happens before any of the values below are written.
            .ResetCases(4)

            ' The mode number 4 is kept together with HasGeneralCodeMode = True, which lets other
            ' code tell which general code this object was loaded with.
            .HasGeneralCodeMode = True
            .GeneralCodeMode = 4
            .Name = "CALTRANS LRFD (2012)"


            ' The table is sized to 2 by 2 before .PileR goes to SetDefaultServiceUSA, so that
            ' call receives the table at its new size.
            .RedimPileResistanceCases(2, 2)
            C0.SetDefaultServiceUSA(.PileR)

        End With

        ' I1 is the case index for each block below. It is set once before each block, so a block
        ' reads and writes only its own case.
        Dim I1 As Integer

        With S1
            ' The factors below are written in terms of AASHTO-style load combinations, and this
            ' flag is set on S1 before any of them.
            .HasAASHTOdefs = True

            ' Case 0 is the only case with IsService = True. It is also the only case whose
            ' unfavourable load factors (F_LP, F_LV) are both 1.
            I1 = 0
            .S(I1).Name = "Service I"
            .S(I1).Description = "Normal operational use with winds up to 55 mph. Combination to be used with slope stability. For soil nailed walls, suggested FS obtained from Table 5.3, FHWA0-IF-03-017"
            .S(I1).F_C = 1
            .S(I1).F_Fr = 1
            .S(I1).F_Su = 1

            .S(I1).F_EQ = 1

            .S(I1).F_LP = 1
            .S(I1).F_LV = 1

            .S(I1).F_ANCH_P = 1
            .S(I1).F_ANCH_T = 1
            .S(I1).F_Wall = 1
            .S(I1).F_gDSTAB = 1
            .S(I1).F_gSTAB = 1
            .S(I1).F_RES = 1
            .S(I1).F_WaterDR = 1
            .S(I1).F_WaterRES = 1

            .S(I1).F_HYDgDST = 1
            .S(I1).F_HYDgSTAB = 1

            .S(I1).F_DriveEarth = 1

            ' Every one of the five cases sets this to False.
            .S(I1).UseGlobalMultiplierInParatie = False

            .S(I1).F_LPfavor = 1
            .S(I1).F_LVfavor = 1


            .S(I1).UseWallFS = False
            .S(I1).AllowFSgeoUSER = True
            ' AllowFSgeoUSER is True in all five cases, while IsService is True here alone.
            .S(I1).IsService = True

            .S(I1).F_Qskin = 1
            ' The nail skin factors differ between service and the other cases. Here they are 2
            ' for the default value and 1.8 when tests are used. The strength and extreme cases
            ' use 1.54 and 1.39, so in each case the value with tests is the lower one.
            .S(I1).F_QskinNails = 2
            .S(I1).F_QskinNailsTests = 1.8


            .S(I1).F_CnailM = 1
            .S(I1).F_FrNailM = 1
            .S(I1).F_SuNailM = 1

            .S(I1).F_PL = 1
            .S(I1).F_EksB = 1
            ' RcombPiles = 0 and RcombHelical = 2 are the same in all five cases.
            .S(I1).RcombPiles = 0
            .S(I1).RcombHelical = 2


            .S(I1).F_Slope = 1
            .S(I1).F_Bearing = 1
            .S(I1).F_Sliding = 1
            .S(I1).F_BearingMSE = 1

            .S(I1).UseOnlyInSlope = False
            ' UseInSlope is True only in this case, and it is the only case that sets real slope
            ' minimum factors of safety below.
            .S(I1).UseInSlope = True
            .S(I1).UseFS_STR_Nails = True
            .S(I1).FS_STR_NAILS = 2
            .S(I1).UseCustomFS_DriveActive = False
            .S(I1).FS_DriveActive = 1

            .S(I1).UseCustomFS_DriveAtRest = False
            .S(I1).FS_DriveAtRest = 1

            .S(I1).LinkCaseToSpecificSlopeCase = False
            .S(I1).SlopeLinkCase = 0
            ' HasFSslopeRequirements = True makes the minima below the ones that apply to this
            ' case. The later cases set it to False and store -1 in the same fields.
            .S(I1).HasFSslopeRequirements = True
            .S(I1).FS_SlopeMinRequired_0General = 1
            .S(I1).FS_SlopeMinRequired_1Excavate = 1.2 'slope FS
            ' Round to three places stores 1.333 here and 1.538 on the next line, not the full
            ' repeating decimals.
            .S(I1).FS_SlopeMinRequired_2Temporary = Round(1.333333333, 3) 'slope FS
            .S(I1).FS_SlopeMinRequired_3Permanent = Round(1.538461538, 3) 'slope FS
            .S(I1).FS_SlopeMinRequired_5ExtremeWater = 1.1 'slope FS
            .S(I1).FS_SlopeMinRequired_4ExtremeEQK = 1.1

            .S(I1).DivideRatEnd = False
            .S(I1).FS_STR_SoilNailFacing = 1.35
            .S(I1).UseFS_STR_SoinNailFacing = True


            .S(I1).FS_STR_SoilNailFacingPermanent = 1.5



            ' Set_MSE_DefaultParameters is called with True in every case, and always before the
            ' gravity wall block, so the four gravity factors and UseCustomGravityWallFactors end
            ' with the values set after it.
            Set_MSE_DefaultParameters(.S(I1), True)

            ' With custom gravity factors off, all four are set to 1 in this case. The strength
            ' and extreme cases turn them on and use 1.25, 0.9, 1.35 and 1.
            .S(I1).UseCustomGravityWallFactors = False
            .S(I1).F_gWall_Bearing = 1D
            .S(I1).F_gWall_Sliding = 1D
            .S(I1).F_gBackFill_Bearing = 1D
            .S(I1).F_gBackFill_Sliding = 1D



            ' Strength Ia takes F_LP = 1 and F_LPfavor = 0.9. Strength Ib, in the next block, is
            ' the same except F_LP = 1.35 and F_LPfavor = 1, so the two cases cover the low and
            ' high ends of the permanent load factor.
            I1 = 1
            .S(I1).Name = "Strength Ia"
            .S(I1).Description = "Basic load combination relating to normal use without wind (with min factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
            .S(I1).F_C = 1
            .S(I1).F_Fr = 1
            .S(I1).F_Su = 1

            .S(I1).F_EQ = 0

            .S(I1).F_LP = 1
            .S(I1).F_LV = 1.75

            .S(I1).F_ANCH_P = 1.11
            .S(I1).F_ANCH_T = 1
            .S(I1).F_Wall = 1
            .S(I1).F_gDSTAB = 1
            .S(I1).F_gSTAB = 1
            .S(I1).F_RES = 1
            .S(I1).F_WaterDR = 1
            .S(I1).F_WaterRES = 1

            .S(I1).F_HYDgDST = 1
            .S(I1).F_HYDgSTAB = 1

            ' F_DriveEarth is 1.35 in every non-service case.
            .S(I1).F_DriveEarth = 1.35

            .S(I1).UseGlobalMultiplierInParatie = False

            ' F_LVfavor = 0 in every non-service case, and 1 in the service case. The favourable
            ' live load term is used only in Service I.
            .S(I1).F_LPfavor = 0.9
            .S(I1).F_LVfavor = 0

            .S(I1).UseWallFS = False
            .S(I1).AllowFSgeoUSER = True
            .S(I1).IsService = False

            .S(I1).F_Qskin = 1

            .S(I1).F_QskinNails = 1.54
            .S(I1).F_QskinNailsTests = 1.39

            .S(I1).F_CnailM = 1
            .S(I1).F_FrNailM = 1
            .S(I1).F_SuNailM = 1

            .S(I1).F_PL = 1
            .S(I1).F_EksB = 1
            .S(I1).RcombPiles = 0
            .S(I1).RcombHelical = 2


            .S(I1).F_Slope = 1
            .S(I1).F_Bearing = 1.818
            .S(I1).F_Sliding = 1
            ' F_BearingMSE is stored at full precision, 1.5384615384615383. This differs from the
            ' 1.538 that Round stores for the permanent slope minimum in Service I.
            .S(I1).F_BearingMSE = 1.5384615384615383

            .S(I1).UseOnlyInSlope = False
            ' UseInSlope = False here keeps this combination out of slope stability work, which
            ' matches its description text.
            .S(I1).UseInSlope = False
            .S(I1).UseFS_STR_Nails = False
            .S(I1).FS_STR_NAILS = 1
            ' The custom active and at-rest drive factors are turned on from this case onward,
            ' with 1.5 and 1.35. In the service case they are off and set to 1.
            .S(I1).UseCustomFS_DriveActive = True
            .S(I1).FS_DriveActive = 1.5

            .S(I1).UseCustomFS_DriveAtRest = True
            .S(I1).FS_DriveAtRest = 1.35


            .S(I1).LinkCaseToSpecificSlopeCase = False
            .S(I1).SlopeLinkCase = 0

            ' The -1 values go with HasFSslopeRequirements = False and mark these minima as not
            ' set for this case. The general minimum alone stays at 1.
            .S(I1).HasFSslopeRequirements = False
            .S(I1).FS_SlopeMinRequired_0General = 1
            .S(I1).FS_SlopeMinRequired_1Excavate = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_2Temporary = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_3Permanent = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_5ExtremeWater = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_4ExtremeEQK = -1

            .S(I1).DivideRatEnd = False
            ' The soil nail facing factors (1.35, and 1.5 for permanent) and their use flag are
            ' the same in all five cases.
            .S(I1).FS_STR_SoilNailFacing = 1.35
            .S(I1).UseFS_STR_SoinNailFacing = True

            .S(I1).FS_STR_SoilNailFacingPermanent = 1.5


            Set_MSE_DefaultParameters(.S(I1), True)

            .S(I1).UseCustomGravityWallFactors = True
            .S(I1).F_gWall_Bearing = 1.25
            .S(I1).F_gWall_Sliding = 0.9
            .S(I1).F_gBackFill_Bearing = 1.35
            .S(I1).F_gBackFill_Sliding = 1D


            ' Strength Ib repeats Strength Ia field for field except F_LP (1.35 instead of 1) and
            ' F_LPfavor (1 instead of 0.9).
            I1 = 2
            .S(I1).Name = "Strength Ib"
            .S(I1).Description = "Basic load combination relating to normal use without wind (with max factors for permanent favorable loads). Combination is not applicable to slope stability analysis."
            .S(I1).F_C = 1
            .S(I1).F_Fr = 1
            .S(I1).F_Su = 1

            .S(I1).F_EQ = 0

            .S(I1).F_LP = 1.35
            .S(I1).F_LV = 1.75

            .S(I1).F_ANCH_P = 1.11
            .S(I1).F_ANCH_T = 1
            .S(I1).F_Wall = 1
            .S(I1).F_gDSTAB = 1
            .S(I1).F_gSTAB = 1
            .S(I1).F_RES = 1
            .S(I1).F_WaterDR = 1
            .S(I1).F_WaterRES = 1

            .S(I1).F_HYDgDST = 1
            .S(I1).F_HYDgSTAB = 1

            .S(I1).F_DriveEarth = 1.35

            .S(I1).UseGlobalMultiplierInParatie = False

            ' F_LPfavor = 1 means favourable permanent loads are not reduced in this case, unlike
            ' the 0.9 in Strength Ia.
            .S(I1).F_LPfavor = 1
            .S(I1).F_LVfavor = 0

            .S(I1).UseWallFS = False
            .S(I1).AllowFSgeoUSER = True
            .S(I1).IsService = False

            .S(I1).F_Qskin = 1
            .S(I1).F_QskinNails = 1.54
            .S(I1).F_QskinNailsTests = 1.39

            .S(I1).F_CnailM = 1
            .S(I1).F_FrNailM = 1
            .S(I1).F_SuNailM = 1

            .S(I1).F_PL = 1
            .S(I1).F_EksB = 1
            .S(I1).RcombPiles = 0
            .S(I1).RcombHelical = 2


            .S(I1).F_Slope = 1
            .S(I1).F_Bearing = 1.818
            .S(I1).F_Sliding = 1
            .S(I1).F_BearingMSE = 1.5384615384615383

            .S(I1).UseOnlyInSlope = False
            .S(I1).UseInSlope = False
            .S(I1).UseFS_STR_Nails = False
            .S(I1).FS_STR_NAILS = 1
            .S(I1).UseCustomFS_DriveActive = True
            .S(I1).FS_DriveActive = 1.5

            .S(I1).UseCustomFS_DriveAtRest = True
            .S(I1).FS_DriveAtRest = 1.35


            .S(I1).LinkCaseToSpecificSlopeCase = False
            .S(I1).SlopeLinkCase = 0


            .S(I1).HasFSslopeRequirements = False
            .S(I1).FS_SlopeMinRequired_0General = 1
            .S(I1).FS_SlopeMinRequired_1Excavate = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_2Temporary = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_3Permanent = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_5ExtremeWater = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_4ExtremeEQK = -1

            .S(I1).DivideRatEnd = False
            .S(I1).FS_STR_SoilNailFacing = 1.35
            .S(I1).UseFS_STR_SoinNailFacing = True

            .S(I1).FS_STR_SoilNailFacingPermanent = 1.5

            Set_MSE_DefaultParameters(.S(I1), True)
            .S(I1).UseCustomGravityWallFactors = True
            .S(I1).F_gWall_Bearing = 1.25
            .S(I1).F_gWall_Sliding = 0.9
            .S(I1).F_gBackFill_Bearing = 1.35
            .S(I1).F_gBackFill_Sliding = 1D


            ' Strength II keeps Strength Ib's permanent factors but lowers the live load factor
            ' F_LV from 1.75 to 1.35.
            I1 = 3
            .S(I1).Name = "Strength II"
            .S(I1).Description = "Load combination relating to the use of bridge by Owner-specified special design vehicles"
            .S(I1).F_C = 1
            .S(I1).F_Fr = 1
            .S(I1).F_Su = 1

            .S(I1).F_EQ = 0

            .S(I1).F_LP = 1.35
            .S(I1).F_LV = 1.35

            .S(I1).F_ANCH_P = 1.11
            .S(I1).F_ANCH_T = 1
            .S(I1).F_Wall = 1
            .S(I1).F_gDSTAB = 1
            .S(I1).F_gSTAB = 1
            .S(I1).F_RES = 1
            .S(I1).F_WaterDR = 1
            .S(I1).F_WaterRES = 1

            .S(I1).F_HYDgDST = 1
            .S(I1).F_HYDgSTAB = 1

            .S(I1).F_DriveEarth = 1.35

            .S(I1).UseGlobalMultiplierInParatie = False

            .S(I1).F_LPfavor = 1
            .S(I1).F_LVfavor = 0

            .S(I1).UseWallFS = False
            .S(I1).AllowFSgeoUSER = True
            .S(I1).IsService = False

            .S(I1).F_Qskin = 1
            .S(I1).F_QskinNails = 1.54
            .S(I1).F_QskinNailsTests = 1.39

            .S(I1).F_CnailM = 1
            .S(I1).F_FrNailM = 1
            .S(I1).F_SuNailM = 1

            .S(I1).F_PL = 1
            .S(I1).F_EksB = 1
            ' FS_STR_SoilNailFacing gets 1.35 here and again in the facing group further down, so
            ' both assignments leave the same value.
            .S(I1).FS_STR_SoilNailFacing = 1.35
            .S(I1).RcombPiles = 0
            .S(I1).RcombHelical = 2


            .S(I1).F_Slope = 1
            .S(I1).F_Bearing = 1.818
            .S(I1).F_Sliding = 1
            .S(I1).F_BearingMSE = 1.5384615384615383

            .S(I1).UseOnlyInSlope = False
            .S(I1).UseInSlope = False
            .S(I1).UseFS_STR_Nails = False
            .S(I1).FS_STR_NAILS = 1
            .S(I1).UseCustomFS_DriveActive = True
            .S(I1).FS_DriveActive = 1.5

            .S(I1).UseCustomFS_DriveAtRest = True
            .S(I1).FS_DriveAtRest = 1.35

            .S(I1).LinkCaseToSpecificSlopeCase = False
            .S(I1).SlopeLinkCase = 0


            .S(I1).HasFSslopeRequirements = False
            .S(I1).FS_SlopeMinRequired_0General = 1
            .S(I1).FS_SlopeMinRequired_1Excavate = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_2Temporary = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_3Permanent = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_5ExtremeWater = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_4ExtremeEQK = -1

            .S(I1).DivideRatEnd = False

            .S(I1).FS_STR_SoilNailFacing = 1.35
            .S(I1).UseFS_STR_SoinNailFacing = True

            .S(I1).FS_STR_SoilNailFacingPermanent = 1.5


            Set_MSE_DefaultParameters(.S(I1), True)
            .S(I1).UseCustomGravityWallFactors = True
            .S(I1).F_gWall_Bearing = 1.25
            .S(I1).F_gWall_Sliding = 0.9
            .S(I1).F_gBackFill_Bearing = 1.35
            .S(I1).F_gBackFill_Sliding = 1D

            I1 = 4
            .S(I1).Name = "Extreme I"
            .S(I1).Description = "EQK: Load combination including earthquake, load factor gammaEQ might have to be determined for each project."
            .S(I1).F_C = 1
            .S(I1).F_Fr = 1
            .S(I1).F_Su = 1

            .S(I1).F_EQ = 1

            .S(I1).F_LP = 1.35
            ' F_LV = 0.5 is the lowest unfavourable live load factor of the five cases.
            .S(I1).F_LV = 0.5

            .S(I1).F_ANCH_P = 1.11
            .S(I1).F_ANCH_T = 1
            .S(I1).F_Wall = 1
            .S(I1).F_gDSTAB = 1
            .S(I1).F_gSTAB = 1
            .S(I1).F_RES = 1
            .S(I1).F_WaterDR = 1
            .S(I1).F_WaterRES = 1

            .S(I1).F_HYDgDST = 1
            .S(I1).F_HYDgSTAB = 1

            .S(I1).F_DriveEarth = 1.35


            .S(I1).UseGlobalMultiplierInParatie = False

            .S(I1).F_LPfavor = 1
            .S(I1).F_LVfavor = 0

            .S(I1).UseWallFS = False
            .S(I1).AllowFSgeoUSER = True
            .S(I1).IsService = False

            .S(I1).F_Qskin = 1
            .S(I1).F_QskinNails = 1.54
            .S(I1).F_QskinNailsTests = 1.39

            .S(I1).F_CnailM = 1
            .S(I1).F_FrNailM = 1
            .S(I1).F_SuNailM = 1

            .S(I1).F_PL = 1
            .S(I1).F_EksB = 1
            .S(I1).RcombPiles = 0
            .S(I1).RcombHelical = 2


            .S(I1).F_Slope = 1
            .S(I1).F_Bearing = 1.818
            .S(I1).F_Sliding = 1
            .S(I1).F_BearingMSE = 1.5384615384615383

            .S(I1).UseOnlyInSlope = False
            .S(I1).UseInSlope = False
            .S(I1).UseFS_STR_Nails = False
            .S(I1).FS_STR_NAILS = 1
            .S(I1).UseCustomFS_DriveActive = True
            .S(I1).FS_DriveActive = 1.5

            .S(I1).UseCustomFS_DriveAtRest = True
            .S(I1).FS_DriveAtRest = 1.35

            .S(I1).LinkCaseToSpecificSlopeCase = False
            .S(I1).SlopeLinkCase = 0


            ' As in the strength cases, the slope minima stay at -1 and UseInSlope is False. The
            ' earthquake slope minimum of 1.1 is therefore set only in Service I.
            .S(I1).HasFSslopeRequirements = False
            .S(I1).FS_SlopeMinRequired_0General = 1
            .S(I1).FS_SlopeMinRequired_1Excavate = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_2Temporary = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_3Permanent = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_5ExtremeWater = -1 'slope FS
            .S(I1).FS_SlopeMinRequired_4ExtremeEQK = -1

            .S(I1).DivideRatEnd = False

            .S(I1).FS_STR_SoilNailFacing = 1.35
            .S(I1).UseFS_STR_SoinNailFacing = True

            .S(I1).FS_STR_SoilNailFacingPermanent = 1.5


            ' This is the last case written. Its gravity wall block matches the other strength
            ' cases, so a change to those defaults has to be made in all four non-service blocks.
            Set_MSE_DefaultParameters(.S(I1), True)
            .S(I1).UseCustomGravityWallFactors = True
            .S(I1).F_gWall_Bearing = 1.25
            .S(I1).F_gWall_Sliding = 0.9
            .S(I1).F_gBackFill_Bearing = 1.35
            .S(I1).F_gBackFill_Sliding = 1D

        End With


    End Sub


#End Region
End Module
