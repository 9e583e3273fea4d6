' Fills a passed-in General_SoilCode with preset design cases for several codes: a British EC7 set
' with two DA1 combinations and an accidental case, a PAS 8810:2016 set, and AREMA group sets in a
' factored form and an ASD form. Each procedure follows the same order. It first calls ResetCases,
' then sets the code name and general code mode, sizes the pile resistance tables and loads their
' defaults, and then writes each case slot. The EC7 and PAS procedures assign every factor inline
' and finish each case with Set_MSE_DefaultParameters. The AREMA procedures hand each slot to
' SetAREMAcombonSet. Results reach the caller only through the modified S1; nothing is returned.
Option Explicit On
Imports System.Windows.Forms.DataVisualization
Imports System.ComponentModel

Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Builds three slots. S(0) and S(1) are DA1 combinations 1 and 2, and S(2) is the accidental
    ''' case. Every factor is written explicitly for each slot, so a case holds exactly what is
    ''' assigned here plus whatever Set_MSE_DefaultParameters adds at its end.
    ''' </summary>
    Public Sub Set_BS_EC7_Standard_AndAccidental(ByRef S1 As General_SoilCode)
        Dim x As Integer


        ' Must run before any S1.S write. Its argument matches the highest slot index filled
        ' below, so keep the two in step when adding or removing a case block.
        S1.ResetCases(2)
        S1.Name = "BSEN 1997-1 (DA1-DA1C2)"
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = 0

        Dim I As Integer
        I = 0
        S1.S(0).Name = "DA-1, Comb. 1: A1 + M1 + R1"
        S1.S(0).Description = "STR case 1 for Eurocode 7, 1997)"
        ' Combination 1 leaves the strength factors C, Fr and Su at 1.0 and puts the factoring on
        ' actions instead: F_LP is 1.35 and F_LV is 1.5, and water driving and driving earth are
        ' also 1.35.
        S1.S(0).F_C = 1.0#
        S1.S(0).F_Fr = 1.0#
        S1.S(0).F_Su = 1.0#
        S1.S(0).F_EQ = 0.0#
        S1.S(0).F_LP = 1.35
        S1.S(0).F_LV = 1.5
        S1.S(0).F_ANCH_P = 1.1
        S1.S(0).F_ANCH_T = 1.1
        S1.S(0).F_Wall = 1.0#
        S1.S(0).F_gDSTAB = 1.1
        S1.S(0).F_gSTAB = 0.9
        S1.S(0).F_RES = 1.0#
        S1.S(0).F_WaterDR = 1.35
        S1.S(0).F_WaterRES = 1.0#
        S1.S(0).F_HYDgDST = 1.35
        S1.S(0).F_HYDgSTAB = 0.9
        S1.S(0).F_DriveEarth = 1.35
        S1.S(0).UseGlobalMultiplierInParatie = True
        S1.S(0).F_LPfavor = 1.0#
        S1.S(0).F_LVfavor = 0.0#
        S1.S(0).UseWallFS = True
        S1.S(0).AllowFSgeoUSER = True
        S1.S(0).IsService = False
        ' F_Qskin is copied from F_Su rather than typed, so it follows the 1.0 above. F_QskinNails
        ' then copies F_Qskin, so both lines must stay after F_Su and in this order.
        S1.S(0).F_Qskin = S1.S(0).F_Su
        S1.S(0).F_QskinNails = S1.S(0).F_Qskin

        S1.S(I).F_CnailM = 1.0#
        S1.S(I).F_FrNailM = 1.0#
        S1.S(I).F_SuNailM = 1.0#
        S1.S(I).F_PL = 1.0#
        S1.S(I).F_EksB = 1.0#
        ' Sizes the pile resistance tables before PR0 loads the EC7 defaults into S1.PileR, so the
        ' defaults are written into tables of the size set here.
        S1.RedimPileResistanceCases(2, 2)

        Dim PR0 As New PileResistanceFactors(0)
        PR0.SetDefaultEC7(S1.PileR)

        ' Case 0 uses resistance combination 0 for driven and helical piles, while the other two
        ' cases in this procedure use 3.
        S1.S(0).RcombPiles = 0
        S1.S(0).RcombHelical = 0

        S1.S(0).F_Slope = 1.0#
        S1.S(0).F_Bearing = 1.0#
        S1.S(0).F_BearingMSE = 1.0#
        S1.S(0).F_Sliding = 1.0#
        S1.S(0).UseOnlyInSlope = False
        S1.S(0).UseInSlope = True
        S1.S(I).UseFS_STR_Nails = False
        S1.S(I).FS_STR_NAILS = 1.0
        S1.S(I).UseCustomFS_DriveActive = False
        S1.S(I).FS_DriveActive = 1.0#
        S1.S(I).UseCustomFS_DriveAtRest = False
        S1.S(I).FS_DriveAtRest = 1.0#
        S1.S(I).LinkCaseToSpecificSlopeCase = False
        S1.S(I).SlopeLinkCase = 0
        S1.S(I).HasFSslopeRequirements = True
        'No global slope per default, should be given by user!
        S1.S(I).FS_SlopeMinRequired_0General = 1.0#
        ' In every EC7 and PAS case here, only the general slope minimum gets a positive value
        ' (1.0), and the five categorised minima are all set to -1.0.
        S1.S(I).FS_SlopeMinRequired_1Excavate = -1.0#
        S1.S(I).FS_SlopeMinRequired_2Temporary = -1.0#
        S1.S(I).FS_SlopeMinRequired_3Permanent = -1.0#
        S1.S(I).FS_SlopeMinRequired_5ExtremeWater = -1.0#
        S1.S(I).FS_SlopeMinRequired_4ExtremeEQK = -1.0#

        S1.S(I).DivideRatEnd = False
        ' Both DA1 cases use 1.35 for this facing factor and 1.5 for the permanent one; the
        ' accidental case lowers both to 1.1.
        S1.S(I).FS_STR_SoilNailFacing = 1.35
        S1.S(I).UseFS_STR_SoinNailFacing = True
        S1.S(I).FS_STR_SoilNailFacingPermanent = 1.5

        ' Runs after all inline assignments of the case, and every call in this file passes False
        ' as the second argument.
        Call Set_MSE_DefaultParameters(S1.S(I), False)
        Dim II As Integer   'Comb 2
        II = 1
        ' Combination 2 moves the factoring onto strength: F_C and F_Fr become 1.25 and F_Su 1.4,
        ' while F_LP drops to 1.0, F_LV to 1.3 and water driving to 1.0.
        S1.S(II).Name = "DA-1, Comb. 2: A2 + M2 + R1"
        S1.S(II).F_C = 1.25
        S1.S(II).F_Fr = 1.25
        S1.S(II).F_Su = 1.4
        S1.S(II).F_EQ = 0.0#
        S1.S(II).F_LP = 1.0#
        S1.S(II).F_LV = 1.3
        S1.S(II).F_ANCH_P = 1.1
        S1.S(II).F_ANCH_T = 1.1
        S1.S(II).F_Wall = 1.0#
        S1.S(II).F_gDSTAB = 1.1
        S1.S(II).F_gSTAB = 0.9
        S1.S(II).F_RES = 1.0#
        S1.S(II).F_WaterDR = 1.0#
        S1.S(II).F_WaterRES = 1.0#
        S1.S(II).F_HYDgDST = 1.35
        S1.S(II).F_HYDgSTAB = 0.9
        S1.S(II).F_DriveEarth = 1.0#
        ' Unlike case 0, both the global multiplier and the user geotechnical FS are switched off
        ' here, and they stay off in the accidental case.
        S1.S(II).UseGlobalMultiplierInParatie = False
        S1.S(II).F_LPfavor = 1.0#
        S1.S(II).F_LVfavor = 0.0#
        S1.S(II).UseWallFS = True
        S1.S(II).AllowFSgeoUSER = False
        S1.S(II).IsService = False
        ' Typed as 1.4, equal to F_Su. F_QskinNails copies it below, giving 1.4 for nails as well,
        ' while the nail factors on friction and cohesion (1.35 and 1.7) differ from F_Fr and F_C.
        S1.S(II).F_Qskin = 1.4
        S1.S(II).F_FrNailM = 1.35
        S1.S(II).F_CnailM = 1.7
        S1.S(II).F_SuNailM = 1.4
        S1.S(II).F_PL = 1.0#
        S1.S(II).F_EksB = 1.0#
        S1.S(II).F_QskinNails = S1.S(II).F_Qskin

        S1.S(II).RcombPiles = 3
        S1.S(II).RcombHelical = 3

        S1.S(II).F_Slope = 1.0#
        S1.S(II).F_Bearing = 1.0#
        S1.S(II).F_BearingMSE = 1.0#
        S1.S(II).F_Sliding = 1.0#
        S1.S(II).UseOnlyInSlope = False
        S1.S(II).UseInSlope = True
        S1.S(II).UseFS_STR_Nails = False
        S1.S(II).FS_STR_NAILS = 1.0
        S1.S(II).UseCustomFS_DriveActive = False
        S1.S(II).FS_DriveActive = 1.0#
        S1.S(II).UseCustomFS_DriveAtRest = False
        S1.S(II).FS_DriveAtRest = 1.0#
        S1.S(II).LinkCaseToSpecificSlopeCase = False
        S1.S(II).SlopeLinkCase = 0
        S1.S(II).HasFSslopeRequirements = True
        'No global slope per default, should be given by user!
        S1.S(II).FS_SlopeMinRequired_0General = 1.0#
        S1.S(II).FS_SlopeMinRequired_1Excavate = -1.0#
        S1.S(II).FS_SlopeMinRequired_2Temporary = -1.0#
        S1.S(II).FS_SlopeMinRequired_3Permanent = -1.0#
        S1.S(II).FS_SlopeMinRequired_5ExtremeWater = -1.0#
        S1.S(II).FS_SlopeMinRequired_4ExtremeEQK = -1.0#

        S1.S(II).DivideRatEnd = False
        S1.S(II).FS_STR_SoilNailFacing = 1.35
        S1.S(II).UseFS_STR_SoinNailFacing = True
        S1.S(II).FS_STR_SoilNailFacingPermanent = 1.5

        Call Set_MSE_DefaultParameters(S1.S(II), False)

        Dim NDef As Integer   'Comb Default, must be put in soil table for concordace
        NDef = 2
        ' Milder strength factors than combination 2, with 1.12 on C and Fr and 1.18 on Su. All
        ' action factors are 1.0, and hydraulic destabilising falls from 1.35 to 1.0.
        S1.S(NDef).Name = "Accidental: A2+M3+R1"
        S1.S(NDef).F_C = 1.12
        S1.S(NDef).F_Fr = 1.12
        S1.S(NDef).F_Su = 1.18
        S1.S(NDef).F_EQ = 0.0#
        S1.S(NDef).F_LP = 1.0#
        S1.S(NDef).F_LV = 1.0#
        S1.S(NDef).F_ANCH_P = 1.1
        S1.S(NDef).F_ANCH_T = 1.1
        S1.S(NDef).F_Wall = 1.0#
        S1.S(NDef).F_gDSTAB = 1.1
        S1.S(NDef).F_gSTAB = 0.9
        S1.S(NDef).F_RES = 1.0#
        S1.S(NDef).F_WaterDR = 1.0#
        S1.S(NDef).F_WaterRES = 1.0#
        S1.S(NDef).F_HYDgDST = 1.0#
        S1.S(NDef).F_HYDgSTAB = 0.9
        S1.S(NDef).F_DriveEarth = 1.0#
        S1.S(NDef).UseGlobalMultiplierInParatie = False
        S1.S(NDef).F_LPfavor = 1.0#
        S1.S(NDef).F_LVfavor = 0.0#
        S1.S(NDef).UseWallFS = True
        S1.S(NDef).AllowFSgeoUSER = False
        S1.S(NDef).IsService = False
        S1.S(NDef).F_Qskin = 1.18
        S1.S(NDef).F_FrNailM = 1.12
        S1.S(NDef).F_CnailM = 1.12
        S1.S(NDef).F_SuNailM = 1.18
        S1.S(NDef).F_PL = 1.0#
        S1.S(NDef).F_EksB = 1.0#
        ' Picks up the 1.18 just set on F_Qskin, so skin and nails share one factor in this case.
        S1.S(NDef).F_QskinNails = S1.S(NDef).F_Qskin

        S1.S(NDef).RcombPiles = 3
        S1.S(NDef).RcombHelical = 3

        S1.S(NDef).F_Slope = 1.0#
        S1.S(NDef).F_Bearing = 1.0#
        ' Here F_BearingMSE copies F_Bearing (1.0) rather than being typed as in the DA1 cases, so
        ' changing F_Bearing above also changes it.
        S1.S(NDef).F_BearingMSE = S1.S(NDef).F_Bearing
        S1.S(NDef).F_Sliding = 1.0#
        S1.S(NDef).UseOnlyInSlope = False
        S1.S(NDef).UseInSlope = True
        S1.S(NDef).UseFS_STR_Nails = False
        S1.S(NDef).FS_STR_NAILS = 1.0
        S1.S(NDef).UseCustomFS_DriveActive = False
        S1.S(NDef).FS_DriveActive = 1.0#
        S1.S(NDef).UseCustomFS_DriveAtRest = False
        S1.S(NDef).FS_DriveAtRest = 1.0#
        S1.S(NDef).LinkCaseToSpecificSlopeCase = False
        S1.S(NDef).SlopeLinkCase = 0
        S1.S(NDef).HasFSslopeRequirements = True
        'No global slope per default, should be given by user!
        S1.S(NDef).FS_SlopeMinRequired_0General = 1.0#
        S1.S(NDef).FS_SlopeMinRequired_1Excavate = -1.0#
        S1.S(NDef).FS_SlopeMinRequired_2Temporary = -1.0#
        S1.S(NDef).FS_SlopeMinRequired_3Permanent = -1.0#
        S1.S(NDef).FS_SlopeMinRequired_5ExtremeWater = -1.0#
        S1.S(NDef).FS_SlopeMinRequired_4ExtremeEQK = -1.0#

        S1.S(NDef).DivideRatEnd = False
        S1.S(NDef).FS_STR_SoilNailFacing = 1.1
        S1.S(NDef).UseFS_STR_SoinNailFacing = True
        S1.S(NDef).FS_STR_SoilNailFacingPermanent = 1.1

        Call Set_MSE_DefaultParameters(S1.S(NDef), False)

    End Sub
    ''' <summary>
    ''' Same three-slot layout as the EC7 procedure. S(0) and S(1) repeat the DA1 combination values
    ''' written there, and S(2) is an uplift case. Each slot also gets HasAccidentalEC7 set,
    ''' together with an AASHTO_LoadFactor whose ValMax is 1.0 and ValMin is 0.0.
    ''' </summary>
    Public Sub Set_PAS8810_2016_Standard(ByRef S1 As General_SoilCode)
        Dim x As Integer

        S1.ResetCases(2)
        S1.Name = "PAS 8810:2016"
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = 0

        Dim I As Integer
        I = 0
        S1.S(I).Name = "DA 1-1"
        S1.S(I).Description = "STR case 1 for Eurocode 7, 1997)"
        S1.S(I).F_C = 1.0#
        S1.S(I).F_Fr = 1.0#
        S1.S(I).F_Su = 1.0#
        S1.S(I).F_EQ = 0.0#
        S1.S(I).F_LP = 1.35
        S1.S(I).F_LV = 1.5
        S1.S(I).F_ANCH_P = 1.1
        S1.S(I).F_ANCH_T = 1.1
        S1.S(I).F_Wall = 1.0#
        S1.S(I).F_gDSTAB = 1.1
        S1.S(I).F_gSTAB = 0.9
        S1.S(I).F_RES = 1.0#
        S1.S(I).F_WaterDR = 1.35
        S1.S(I).F_WaterRES = 1.0#
        S1.S(I).F_HYDgDST = 1.35
        S1.S(I).F_HYDgSTAB = 0.9
        S1.S(I).F_DriveEarth = 1.35
        S1.S(I).UseGlobalMultiplierInParatie = True
        S1.S(I).F_LPfavor = 1.0#
        S1.S(I).F_LVfavor = 0.0#
        S1.S(I).UseWallFS = True
        S1.S(I).AllowFSgeoUSER = True
        S1.S(I).IsService = False
        S1.S(I).F_Qskin = S1.S(I).F_Su
        S1.S(I).F_QskinNails = S1.S(I).F_Qskin

        S1.S(I).F_CnailM = 1.0#
        S1.S(I).F_FrNailM = 1.0#
        S1.S(I).F_SuNailM = 1.0#
        S1.S(I).F_PL = 1.0#
        S1.S(I).F_EksB = 1.0#
        ' Same order as in the EC7 procedure: the tables are sized first, then PR0 loads the EC7
        ' pile defaults into them.
        S1.RedimPileResistanceCases(2, 2)

        Dim PR0 As New PileResistanceFactors(0)
        PR0.SetDefaultEC7(S1.PileR)

        S1.S(I).RcombPiles = 0
        S1.S(I).RcombHelical = 0

        S1.S(I).F_Slope = 1.0#
        S1.S(I).F_Bearing = 1.0#
        S1.S(I).F_BearingMSE = 1.0#
        S1.S(I).F_Sliding = 1.0#
        S1.S(I).UseOnlyInSlope = False
        S1.S(I).UseInSlope = True
        S1.S(I).UseFS_STR_Nails = False
        S1.S(I).FS_STR_NAILS = 1.0
        S1.S(I).UseCustomFS_DriveActive = False
        S1.S(I).FS_DriveActive = 1.0#
        S1.S(I).UseCustomFS_DriveAtRest = False
        S1.S(I).FS_DriveAtRest = 1.0#
        S1.S(I).LinkCaseToSpecificSlopeCase = False
        S1.S(I).SlopeLinkCase = 0
        S1.S(I).HasFSslopeRequirements = True
        'No global slope per default, should be given by user!
        S1.S(I).FS_SlopeMinRequired_0General = 1.0#
        S1.S(I).FS_SlopeMinRequired_1Excavate = -1.0#
        S1.S(I).FS_SlopeMinRequired_2Temporary = -1.0#
        S1.S(I).FS_SlopeMinRequired_3Permanent = -1.0#
        S1.S(I).FS_SlopeMinRequired_5ExtremeWater = -1.0#
        S1.S(I).FS_SlopeMinRequired_4ExtremeEQK = -1.0#

        S1.S(I).DivideRatEnd = False
        S1.S(I).FS_STR_SoilNailFacing = 1.35
        S1.S(I).UseFS_STR_SoinNailFacing = True
        S1.S(I).FS_STR_SoilNailFacingPermanent = 1.5

        Call Set_MSE_DefaultParameters(S1.S(I), False)

        ' For S(0) and S(1) these accidental fields are written after Set_MSE_DefaultParameters;
        ' for the UPL case they are written before that call.
        S1.S(I).HasAccidentalEC7 = True
        ' A new AASHTO_LoadFactor is created for each case, so the three slots do not share one
        ' instance.
        S1.S(I).FS_AccidentalEC7 = New AASHTO_LoadFactor With {.ValMax = 1.0#, .ValMin = 0.0#}

        Dim II As Integer   'Comb 2
        II = 1
        S1.S(II).Name = "DA-1:2"
        S1.S(II).F_C = 1.25
        S1.S(II).F_Fr = 1.25
        S1.S(II).F_Su = 1.4
        S1.S(II).F_EQ = 0.0#
        S1.S(II).F_LP = 1.0#
        S1.S(II).F_LV = 1.3
        S1.S(II).F_ANCH_P = 1.1
        S1.S(II).F_ANCH_T = 1.1
        S1.S(II).F_Wall = 1.0#
        S1.S(II).F_gDSTAB = 1.1
        S1.S(II).F_gSTAB = 0.9
        S1.S(II).F_RES = 1.0#
        S1.S(II).F_WaterDR = 1.0#
        S1.S(II).F_WaterRES = 1.0#
        S1.S(II).F_HYDgDST = 1.35
        S1.S(II).F_HYDgSTAB = 0.9
        S1.S(II).F_DriveEarth = 1.0#
        S1.S(II).UseGlobalMultiplierInParatie = False
        S1.S(II).F_LPfavor = 1.0#
        S1.S(II).F_LVfavor = 0.0#
        S1.S(II).UseWallFS = True
        S1.S(II).AllowFSgeoUSER = False
        S1.S(II).IsService = False
        S1.S(II).F_Qskin = 1.4
        S1.S(II).F_FrNailM = 1.35
        S1.S(II).F_CnailM = 1.7
        S1.S(II).F_SuNailM = 1.4
        S1.S(II).F_PL = 1.0#
        S1.S(II).F_EksB = 1.0#
        S1.S(II).F_QskinNails = S1.S(II).F_Qskin

        S1.S(II).RcombPiles = 3
        S1.S(II).RcombHelical = 3

        S1.S(II).F_Slope = 1.0#
        S1.S(II).F_Bearing = 1.0#
        S1.S(II).F_BearingMSE = 1.0#
        S1.S(II).F_Sliding = 1.0#
        S1.S(II).UseOnlyInSlope = False
        S1.S(II).UseInSlope = True
        S1.S(II).UseFS_STR_Nails = False
        S1.S(II).FS_STR_NAILS = 1.0
        S1.S(II).UseCustomFS_DriveActive = False
        S1.S(II).FS_DriveActive = 1.0#
        S1.S(II).UseCustomFS_DriveAtRest = False
        S1.S(II).FS_DriveAtRest = 1.0#
        S1.S(II).LinkCaseToSpecificSlopeCase = False
        S1.S(II).SlopeLinkCase = 0
        S1.S(II).HasFSslopeRequirements = True
        'No global slope per default, should be given by user!
        S1.S(II).FS_SlopeMinRequired_0General = 1.0#
        S1.S(II).FS_SlopeMinRequired_1Excavate = -1.0#
        S1.S(II).FS_SlopeMinRequired_2Temporary = -1.0#
        S1.S(II).FS_SlopeMinRequired_3Permanent = -1.0#
        S1.S(II).FS_SlopeMinRequired_5ExtremeWater = -1.0#
        S1.S(II).FS_SlopeMinRequired_4ExtremeEQK = -1.0#

        S1.S(II).DivideRatEnd = False
        S1.S(II).FS_STR_SoilNailFacing = 1.35
        S1.S(II).UseFS_STR_SoinNailFacing = True
        S1.S(II).FS_STR_SoilNailFacingPermanent = 1.5

        Call Set_MSE_DefaultParameters(S1.S(II), False)

        S1.S(II).HasAccidentalEC7 = True
        S1.S(II).FS_AccidentalEC7 = New AASHTO_LoadFactor With {.ValMax = 1.0#, .ValMin = 0.0#}

        Dim NDef As Integer   'Comb Default, must be put in soil table for concordace
        NDef = 2
        ' Repeats every factor assigned in DA-1:2 except F_LPfavor, which is 0.9 here instead of
        ' 1.0. As in DA-1:2, no Description is set.
        S1.S(NDef).Name = "UPL"
        S1.S(NDef).F_C = 1.25
        S1.S(NDef).F_Fr = 1.25
        S1.S(NDef).F_Su = 1.4
        S1.S(NDef).F_EQ = 0.0#
        S1.S(NDef).F_LP = 1.0#
        S1.S(NDef).F_LV = 1.3
        S1.S(NDef).F_ANCH_P = 1.1
        S1.S(NDef).F_ANCH_T = 1.1
        S1.S(NDef).F_Wall = 1.0#
        S1.S(NDef).F_gDSTAB = 1.1
        S1.S(NDef).F_gSTAB = 0.9
        S1.S(NDef).F_RES = 1.0#
        S1.S(NDef).F_WaterDR = 1.0#
        S1.S(NDef).F_WaterRES = 1.0#
        S1.S(NDef).F_HYDgDST = 1.35
        S1.S(NDef).F_HYDgSTAB = 0.9
        S1.S(NDef).F_DriveEarth = 1.0#
        S1.S(NDef).UseGlobalMultiplierInParatie = False
        S1.S(NDef).F_LPfavor = 0.9
        S1.S(NDef).F_LVfavor = 0.0#
        S1.S(NDef).UseWallFS = True
        S1.S(NDef).AllowFSgeoUSER = False
        S1.S(NDef).IsService = False
        S1.S(NDef).F_Qskin = 1.4
        S1.S(NDef).F_FrNailM = 1.35
        S1.S(NDef).F_CnailM = 1.7
        S1.S(NDef).F_SuNailM = 1.4
        S1.S(NDef).F_PL = 1.0#
        S1.S(NDef).F_EksB = 1.0#
        S1.S(NDef).F_QskinNails = S1.S(NDef).F_Qskin

        S1.S(NDef).RcombPiles = 3
        S1.S(NDef).RcombHelical = 3

        S1.S(NDef).F_Slope = 1.0#
        S1.S(NDef).F_Bearing = 1.0#
        S1.S(NDef).F_BearingMSE = 1.0#
        S1.S(NDef).F_Sliding = 1.0#
        S1.S(NDef).UseOnlyInSlope = False
        S1.S(NDef).UseInSlope = True
        S1.S(NDef).UseFS_STR_Nails = False
        S1.S(NDef).FS_STR_NAILS = 1.0
        S1.S(NDef).UseCustomFS_DriveActive = False
        S1.S(NDef).FS_DriveActive = 1.0#
        S1.S(NDef).UseCustomFS_DriveAtRest = False
        S1.S(NDef).FS_DriveAtRest = 1.0#
        S1.S(NDef).LinkCaseToSpecificSlopeCase = False
        S1.S(NDef).SlopeLinkCase = 0
        S1.S(NDef).HasFSslopeRequirements = True
        'No global slope per default, should be given by user!
        S1.S(NDef).FS_SlopeMinRequired_0General = 1.0#
        S1.S(NDef).FS_SlopeMinRequired_1Excavate = -1.0#
        S1.S(NDef).FS_SlopeMinRequired_2Temporary = -1.0#
        S1.S(NDef).FS_SlopeMinRequired_3Permanent = -1.0#
        S1.S(NDef).FS_SlopeMinRequired_5ExtremeWater = -1.0#
        S1.S(NDef).FS_SlopeMinRequired_4ExtremeEQK = -1.0#

        S1.S(NDef).DivideRatEnd = False
        S1.S(NDef).FS_STR_SoilNailFacing = 1.35
        S1.S(NDef).UseFS_STR_SoinNailFacing = True
        S1.S(NDef).FS_STR_SoilNailFacingPermanent = 1.5
        S1.S(NDef).HasAccidentalEC7 = True
        S1.S(NDef).FS_AccidentalEC7 = New AASHTO_LoadFactor With {.ValMax = 1.0#, .ValMin = 0.0#}

        Call Set_MSE_DefaultParameters(S1.S(NDef), False)

    End Sub

    ''' <summary>
    ''' Builds ten groups, I, IA and II to IX, into S(0) to S(9). The per-case content comes
    ''' entirely from SetAREMAcombonSet. The pile tables get USA service defaults in S1.PileR and
    ''' SetUpAASHTO_PileResistanceFactors_9TH values in S1.PileR_AASHTO.
    ''' </summary>
    Public Sub Set_AREMA_2020_Combs(ByRef S1 As General_SoilCode, Optional ByVal OverWriteName As String = "")
        ' The argument 9 matches S(9), the last slot written below.
        S1.ResetCases(9)
        S1.HasGeneralCodeMode = True
        ' Uses the constant CANADIAN_CASE_3_CRANE as it stands; the ASD variant uses
        ' CANADIAN_CASE_2_CRANE instead.
        S1.GeneralCodeMode = CANADIAN_CASE_3_CRANE
        S1.Name = "AREMA 2021"
        ' The default empty OverWriteName keeps the built-in name, and any other text replaces it.
        If OverWriteName <> "" Then S1.Name = OverWriteName

        S1.RedimPileResistanceCases(2, 2)

        Dim PR0 As New PileResistanceFactors(0)
        PR0.SetDefaultServiceUSA(S1.PileR)
        SetUpAASHTO_PileResistanceFactors_9TH(S1.PileR_AASHTO)

        ' Set only after both S1.PileR and S1.PileR_AASHTO have been loaded above.
        S1.HasAASHTOdefs = True

        Dim I As Integer

        '---->>>>CASE 0
        I = 0

        I = 0
        SetAREMAcombonSet(S1.S(I), AREMA_GROUP_I)
        I = 1
        SetAREMAcombonSet(S1.S(I), AREMA_GROUP_IA)
        I = 2
        SetAREMAcombonSet(S1.S(I), AREMA_GROUP_II)
        I = 3
        SetAREMAcombonSet(S1.S(I), AREMA_GROUP_III)
        I = 4
        SetAREMAcombonSet(S1.S(I), AREMA_GROUP_IV)
        I = 5
        SetAREMAcombonSet(S1.S(I), AREMA_GROUP_V)
        I = 6
        SetAREMAcombonSet(S1.S(I), AREMA_GROUP_VI)
        I = 7
        SetAREMAcombonSet(S1.S(I), AREMA_GROUP_VII)
        I = 8
        SetAREMAcombonSet(S1.S(I), AREMA_GROUP_VIII)
        I = 9
        SetAREMAcombonSet(S1.S(I), AREMA_GROUP_IX)

    End Sub
    ''' <summary>
    ''' ASD variant with nine groups in S(0) to S(8). Instead of naming each group, it loops over
    ''' the ASD group constants and uses the same table setup as the factored version.
    ''' </summary>
    Public Sub Set_AREMA_2020_Combs_ASD(ByRef S1 As General_SoilCode, Optional ByVal OverWriteName As String = "")
        S1.ResetCases(8)
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = CANADIAN_CASE_2_CRANE
        S1.Name = "AREMA 2021 (ASD)"
        If OverWriteName <> "" Then S1.Name = OverWriteName

        S1.RedimPileResistanceCases(2, 2)

        Dim PR0 As New PileResistanceFactors(0)
        PR0.SetDefaultServiceUSA(S1.PileR)
        SetUpAASHTO_PileResistanceFactors_9TH(S1.PileR_AASHTO)

        S1.HasAASHTOdefs = True

        Dim I As Integer
        Dim N1 As Integer

        ' N1 starts at -1 and is incremented before use, so the first constant in the loop fills
        ' S(0), the second S(1), and so on. The slot index is independent of the constant values
        ' themselves.
        N1 = -1

        ' Visits every integer from AREMA_GROUP_I_ASD to AREMA_GROUP_IX_ASD. The number of values
        ' in that range has to fit the slots left by ResetCases(8), and any constant lying between
        ' the two bounds is passed on as a group.
        For I = AREMA_GROUP_I_ASD To AREMA_GROUP_IX_ASD
            N1 = N1 + 1
            SetAREMAcombonSet(S1.S(N1), I)
        Next I

    End Sub


End Module
