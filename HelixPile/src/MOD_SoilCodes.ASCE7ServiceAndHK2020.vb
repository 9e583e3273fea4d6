' Fills a General_SoilCode object in place with preset factor cases for three design regimes. The
' first is an ASCE 7-22 allowable-stress service set with one case per load combination. The other
' two are Hong Kong sets, each holding an SLS case plus one factored case that uses either global
' or partial factors. Each sub first resizes the case list with ResetCases, then sets code-level
' flags and sizes and fills the pile resistance tables, and only then writes the fields of each
' case. Within a case, later assignments and helper calls override earlier ones, so the order of
' statements decides the final values.
Option Strict Off
Option Explicit On

Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Builds the ASCE 7-22 service cases into S1. A non-empty OverWriteName replaces the default
    ''' name. The case count comes from ResetCases(CANADIAN_CASE_4). Names are picked by each case's
    ''' offset from ASCE7_22_1A_SLS, and offsets 0 to 17 each get a distinct label. A case past
    ''' offset 17 keeps whatever name ResetCases gave it but still receives every factor below.
    ''' </summary>
    Public Sub Set_ASCE7_22_SLSCOMBS(ByRef S1 As General_SoilCode, Optional OverWriteName As String = "", Optional UseExtendedDef As Boolean = False, Optional WaterFactorOverride As Double = -1)

        ' Must run before the loop, because the loop bound is S1.S.Count and the loop indexes
        ' S1.S(J) directly.
        S1.ResetCases(CANADIAN_CASE_4)
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = MOD_SoilCodes.AASHTO_2010_ServiceIII

        S1.Name = "ASCE/SEI 7-22 ASD"
        If OverWriteName <> "" Then S1.Name = OverWriteName

        ' The pile resistance tables are sized here so that SetDefaultServiceUSA has S1.PileR
        ' ready to write into.
        S1.RedimPileResistanceCases(2, 2) ''' for both pile and helical

        S1.HasAASHTOdefs = True
        Dim PS As PileResistanceFactors = New PileResistanceFactors(0) ''' anything is overwritten by following sub anyway 
        ' Writes the US service defaults into S1.PileR; PS itself is only the helper that does the
        ' writing.
        PS.SetDefaultServiceUSA(S1.PileR)

        ' The AASHTO pile factors go into the separate table S1.PileR_AASHTO, so S1.PileR keeps
        ' the service defaults set just above.
        MOD_SoilCodes.SetUpAASHTO_PileResistanceFactors_9TH(S1.PileR_AASHTO)
        S1.HasAASHTOdefs = True

        Dim J As Integer = 0
        Dim MCODE As Integer = 0


        For J = 0 To S1.S.Count - 1 Step +1
            ' The combination code is the base constant plus the loop index. For example, J = 4
            ' gives ASCE7_22_1A_SLS + 4, which is named "3.a D + H + L + 0.75S". The same sum is
            ' passed to SetAASHTOcaseFactors at the end of the loop body.
            MCODE = ASCE7_22_1A_SLS + J

            Select Case MCODE

                Case ASCE7_22_1A_SLS
                    S1.S(J).Name = "1.a D + H"

                Case ASCE7_22_1A_SLS + 1
                    S1.S(J).Name = "1.b D + H + 0.7Di"

                Case ASCE7_22_1A_SLS + 2
                    S1.S(J).Name = "2.a D + H + L"


                Case ASCE7_22_1A_SLS + 3
                    S1.S(J).Name = "2.b D + H + L + 0.7Di"


                Case ASCE7_22_1A_SLS + 4
                    S1.S(J).Name = "3.a D + H + L + 0.75S"


                Case ASCE7_22_1A_SLS + 5
                    S1.S(J).Name = "3.b D + H + 0.7(Wi+Di+S)"


                Case ASCE7_22_1A_SLS + 6
                    S1.S(J).Name = "4.a D + H + 0.75L + 0.75x0.7S"


                Case ASCE7_22_1A_SLS + 7
                    S1.S(J).Name = "5.a D + H + 0.6(W or Wt)"


                Case ASCE7_22_1A_SLS + 8
                    S1.S(J).Name = "5.b D+H+0.6W+1.5FaC+0.75FaNC"

                Case ASCE7_22_1A_SLS + 9
                    S1.S(J).Name = "6.a D+H+0.75[L+0.6(W or Wt)+S]"


                Case ASCE7_22_1A_SLS + 10
                    S1.S(J).Name = "6.b D+H+0.75[L+0.6W+S]+1.5FaC+0.75FaNC"

                Case ASCE7_22_1A_SLS + 11
                    S1.S(J).Name = "7.a 0.6D + H + 0.6(W or Wt)"

                Case ASCE7_22_1A_SLS + 12
                    S1.S(J).Name = "7.b 0.6D+H+0.6W+1.5FaC+0.75FaNC"

                Case ASCE7_22_1A_SLS + 13
                    S1.S(J).Name = "7.c 0.6D + H + 0.7W + 0.7Di"


                Case ASCE7_22_1A_SLS + 14
                    S1.S(J).Name = "8. D + 0.7EQ"


                Case ASCE7_22_1A_SLS + 15
                    S1.S(J).Name = "9. D + 0.525EQ + 0.75L + 0.1S"


                Case ASCE7_22_1A_SLS + 16
                    S1.S(J).Name = "10. 0.6D + 0.7EQ"

                Case ASCE7_22_1A_SLS + 17
                    S1.S(J).Name = "Extraordinary 1.2D + Ak + 0.5L + 0.15s"


            End Select

            ' Every case gets the same description; only Name tells the combinations apart.
            S1.S(J).Description = "ASCE 7-22 ASD"

            '''force known properties
            With S1.S(J)
                ' Most multipliers are set to 1 so that service loads and strengths enter
                ' unfactored. F_EQ is the one set to 0 in this block.
                .F_C = 1
                .F_Fr = 1
                .F_Su = 1 'DRAINED
                .F_EQ = 0
                .F_LP = 1
                .F_LV = 1
                .F_ANCH_P = 1
                .F_ANCH_T = 1
                .F_Wall = 1
                .F_gDSTAB = 1
                .F_gSTAB = 1
                .F_RES = 1
                .F_WaterDR = 1 ''' for overwrite in XMLBYFS
                .F_WaterRES = 1
                .F_HYDgDST = 1 ''' use the force unit for bearing...it reasonable fits with static water pressure 1.5 partial factor
                .F_HYDgSTAB = 1 ' so this factor reduces impact
                '''
                .F_DriveEarth = 1

                '''
                .UseGlobalMultiplierInParatie = False

                .F_LPfavor = 1
                .F_LVfavor = 1

                '''
                .UseWallFS = False
                .AllowFSgeoUSER = True
                ' Marks every ASCE case as a service case; the Hong Kong SLS cases below set this
                ' to False.
                .IsService = True

                .F_Qskin = 1
                ' Nails are the exception to the unit factors, at 2 in general and 1.8 where nail
                ' tests apply.
                .F_QskinNails = 2
                .F_QskinNailsTests = 1.8
                .F_CnailM = 1
                .F_FrNailM = 1
                .F_SuNailM = 1

                .F_PL = 1
                .F_EksB = 1

                .RcombPiles = 0 ''actions
                .RcombHelical = 2 ''torque

                .F_Slope = 1
                .F_Bearing = 1 ' default static and eq
                .F_Sliding = 1

                .F_BearingMSE = 1

                .UseOnlyInSlope = False
                .UseInSlope = True

                .UseFS_STR_Nails = True
                .FS_STR_NAILS = 2

                '''
                .UseCustomFS_DriveActive = False
                .FS_DriveActive = 1

                .UseCustomFS_DriveAtRest = False
                .FS_DriveAtRest = 1

                '''''stablility requirements
                .LinkCaseToSpecificSlopeCase = False
                .SlopeLinkCase = 0

                ' The flag is off, so the minimum slope factors that follow are stored but not
                ' switched on here.
                .HasFSslopeRequirements = False
                .FS_SlopeMinRequired_0General = 1
                .FS_SlopeMinRequired_1Excavate = 1.2
                ' Both values are derived from a resistance reduction. For temporary slopes
                ' 1/(1-0.25) = 1.3333, rounded to 1.333; for permanent slopes 1/(1-0.35) =
                ' 1.53846, rounded to 1.538.
                .FS_SlopeMinRequired_2Temporary = Math.Round(1 / (1 - 0.25), 3)
                .FS_SlopeMinRequired_3Permanent = Math.Round(1 / (1 - 0.35), 3)

                .FS_SlopeMinRequired_5ExtremeWater = 1.1
                .FS_SlopeMinRequired_4ExtremeEQK = 1.1
                .DivideRatEnd = False

                .FS_STR_SoilNailFacing = 1.35
                .UseFS_STR_SoinNailFacing = True
                .FS_STR_SoilNailFacingPermanent = 1.5

                .UseSoilReinf_FS = True
                ' UseSoilReinf_FS is set True on the line before, so only the first branch runs
                ' here. It gives strip 0.75/1, grid 0.65/0.85 and geosynthetics 0.9/1.2 for
                ' static/earthquake.
                If .UseSoilReinf_FS = True Then

                    .FS_SteelStrip_Static = 0.75
                    .FS_SteelStrip_Eq = 1

                    .FS_SteelGrid_Static = 0.65
                    .FS_SteelGrid_Eq = 0.85

                    .FS_Geosynthetics_Static = 0.9
                    .FS_Geosynthetics_Eq = 1.2
                Else
                    .FS_SteelStrip_Static = 1
                    .FS_SteelStrip_Eq = 1

                    .FS_SteelGrid_Static = 1
                    .FS_SteelGrid_Eq = 1

                    .FS_Geosynthetics_Static = 1
                    .FS_Geosynthetics_Eq = 1
                End If

                ' Both values of the FS_WA pair are set to 1.
                .FS_WA.SetValues(1, 1)

                .UseCustomGravityWallFactors = False
                .F_gWall_Bearing = 1
                .F_gWall_Sliding = 1


                .F_gBackFill_Bearing = 1
                .F_gBackFill_Sliding = 1

                .UseExtendedAASHTOdefinitions = True
                ' Runs last for each case, with the same code as MCODE, so anything it writes
                ' takes precedence over the fixed values assigned above in this block.
                SetAASHTOcaseFactors(S1.S(J), ASCE7_22_1A_SLS + J, False)

            End With

        Next


    End Sub

    ''' <summary>
    ''' Builds two Hong Kong global-factor cases after ResetCases(1): index 0 is the SLS case and
    ''' index 1 is the global-factor case. Pile resistance tables get the EC7 defaults through PS.
    ''' The code mode is 0, so no AASHTO or service mode is borrowed.
    ''' </summary>
    Public Sub Set_Default_HK2020_GFM_Combs(ByRef S1 As General_SoilCode)

        Dim PS As PileResistanceFactors = New PileResistanceFactors(0)

        S1.ResetCases(1)
        S1.Name = "HK 2023 - GFM"
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = 0

        S1.RedimPileResistanceCases(2, 2) ''' for both pile and helical
        ' S1.PileR must already be sized by RedimPileResistanceCases before the EC7 defaults are
        ' written into it.
        PS.SetDefaultEC7(S1.PileR)

        Dim J As Integer = 0

        J = 0
        With S1.S(J)

            .Name = "SLS"
            .Description = "Service"
            .F_C = 1
            .F_Fr = 1
            .F_Su = 1 'DRAINED
            .F_EQ = 1
            .F_LP = 1
            .F_LPfavor = 1
            .F_LV = 1
            .F_ANCH_P = 1
            .F_ANCH_T = 1
            ' The GFM SLS case carries a wall factor of 1.4, whereas the PFM SLS case below uses
            ' 1.
            .F_Wall = 1.4
            .F_gDSTAB = 1
            .F_gSTAB = 1
            .F_RES = 1
            .F_WaterDR = 1 ''' for overwrite in XMLBYFS
            .F_WaterRES = 1
            .F_HYDgDST = 1 ''' use the force unit for bearing...it reasonable fits with static water pressure 1.5 partial factor
            .F_HYDgSTAB = 1 ' so this factor reduces impact
            '''
            .F_DriveEarth = 1

            '''
            .UseGlobalMultiplierInParatie = True

            '''
            .UseWallFS = True
            '''''

            .AllowFSgeoUSER = True
            ' The case is named SLS but IsService is False, unlike the ASCE cases.
            .IsService = False

            ' F_Qskin copies F_Su and F_QskinNails then copies F_Qskin, so F_Su must be assigned
            ' first. Here all three end at 1.
            .F_Qskin = .F_Su ''' no changes
            .F_QskinNails = .F_Qskin
            .F_CnailM = 1
            .F_FrNailM = 1
            .F_SuNailM = 1

            .F_PL = 1
            .F_EksB = 1

            .RcombPiles = 0
            .RcombHelical = 0

            .F_Slope = 1
            .F_Bearing = 1 ' default
            .F_Sliding = 1

            .UseOnlyInSlope = False
            .UseInSlope = True

            .UseFS_STR_Nails = False
            .FS_STR_NAILS = 1

            '''
            .UseCustomFS_DriveActive = False
            .FS_DriveActive = 1

            .UseCustomFS_DriveAtRest = False
            .FS_DriveAtRest = 1

            '''''stablility requirements
            .LinkCaseToSpecificSlopeCase = False
            .SlopeLinkCase = 0

            ' Copies F_Bearing, which is assigned earlier in this block, so the value is 1.
            .F_BearingMSE = .F_Bearing

            ' Only the general minimum gets a positive value (1); the excavation, temporary,
            ' permanent and extreme categories are given -1.
            .HasFSslopeRequirements = True

            .FS_SlopeMinRequired_0General = 1

            .FS_SlopeMinRequired_1Excavate = -1
            .FS_SlopeMinRequired_2Temporary = -1
            .FS_SlopeMinRequired_3Permanent = -1

            .FS_SlopeMinRequired_5ExtremeWater = -1
            .FS_SlopeMinRequired_4ExtremeEQK = -1
            .DivideRatEnd = False

            .FS_STR_SoilNailFacing = 1
            .UseFS_STR_SoinNailFacing = False
            .FS_STR_SoilNailFacingPermanent = 1
            ' Called after the slope and facing settings, so anything it writes to this case
            ' overrides them.
            Set_MSE_DefaultParameters(S1.S(J), False)

            .HasExtendedBS_6349_definitions = False


            ' The upper bound of each of these FS_ range objects is set to 1.
            .FS_WV.ValMax = 1
            .FS_WT.ValMax = 1

            .FS_FA_T.ValMax = 1
            .FS_FA_C.ValMax = 1
            .FS_FA_L.ValMax = 1
            .FS_FA_B.ValMax = 1

            .FS_BT_D.ValMax = 1
            .FS_MR.ValMax = 1
            .FS_MR_E.ValMax = 1
            .FS_TH.ValMax = 1

        End With

        J = 1
        With S1.S(J)


            .Name = "GFS (Global Factors)"
            .Description = "Global factors of safety"
            .F_C = 1
            .F_Fr = 1
            .F_Su = 1 'DRAINED
            .F_EQ = 1
            .F_LP = 1
            .F_LPfavor = 1
            .F_LV = 1
            .F_ANCH_P = 1
            .F_ANCH_T = 1
            .F_Wall = 1
            .F_gDSTAB = 1
            .F_gSTAB = 1
            ' Resistance and destabilising hydraulic factors are 1.5 here; these are the values
            ' that set this case apart from the SLS one.
            .F_RES = 1.5
            .F_WaterDR = 1 ''' for overwrite in XMLBYFS
            .F_WaterRES = 1
            .F_HYDgDST = 1.5 ''' use the force unit for bearing...it reasonable fits with static water pressure 1.5 partial factor
            .F_HYDgSTAB = 1 ' so this factor reduces impact
            '''
            .F_DriveEarth = 1

            '''
            .UseGlobalMultiplierInParatie = True

            '''
            .UseWallFS = False
            ' UseWallFS is switched off, yet F_Wall is still stored as 1.4.
            .F_Wall = 1.4
            '''''
            .AllowFSgeoUSER = True
            ' A later assignment in this block sets DivideRatEnd back to False, so the case ends
            ' with False.
            .DivideRatEnd = True
            .IsService = False

            .F_Qskin = .F_Su ''' no changes
            .F_QskinNails = .F_Qskin
            .F_CnailM = 1
            .F_FrNailM = 1
            .F_SuNailM = 1

            .F_PL = 1
            .F_EksB = 1

            ' Custom gravity-wall factors are switched on, but all four of them are 1.
            .UseCustomGravityWallFactors = True

            .F_gWall_Sliding = 1
            .F_gBackFill_Sliding = 1

            .F_gWall_Bearing = 1
            .F_gBackFill_Bearing = 1

            .RcombPiles = 0
            .RcombHelical = 0

            .F_Slope = 1
            .F_Bearing = 1 ' default
            .F_Sliding = 1

            .UseOnlyInSlope = False
            .UseInSlope = True

            .UseFS_STR_Nails = False
            .FS_STR_NAILS = 1

            '''
            .UseCustomFS_DriveActive = False
            .FS_DriveActive = 1

            .UseCustomFS_DriveAtRest = False
            .FS_DriveAtRest = 1

            '''''stablility requirements
            .LinkCaseToSpecificSlopeCase = False
            .SlopeLinkCase = 0
            .F_BearingMSE = .F_Bearing
            .HasFSslopeRequirements = True

            .FS_SlopeMinRequired_0General = 1

            .FS_SlopeMinRequired_1Excavate = -1
            .FS_SlopeMinRequired_2Temporary = -1
            .FS_SlopeMinRequired_3Permanent = -1

            .FS_SlopeMinRequired_5ExtremeWater = -1
            .FS_SlopeMinRequired_4ExtremeEQK = -1
            .DivideRatEnd = False

            .FS_STR_SoilNailFacing = 1
            .UseFS_STR_SoinNailFacing = False
            .FS_STR_SoilNailFacingPermanent = 1
            Set_MSE_DefaultParameters(S1.S(J), False)
            ' These lines come after Set_MSE_DefaultParameters. They replace the -1 and 1 written
            ' above with final minimums: general 1.4, extreme earthquake 1.1 and extreme water
            ' 1.4.
            .HasFSslopeRequirements = True

            .FS_SlopeMinRequired_0General = 1.4
            .FS_SlopeMinRequired_4ExtremeEQK = 1.1
            .FS_SlopeMinRequired_5ExtremeWater = 1.4

            ' Extended definitions are switched on only for the factored case; the SLS case keeps
            ' them False.
            .HasExtendedBS_6349_definitions = True

            .FS_WV.ValMax = 1
            .FS_WT.ValMax = 1

            .FS_FA_T.ValMax = 1
            .FS_FA_C.ValMax = 1
            .FS_FA_L.ValMax = 1
            .FS_FA_B.ValMax = 1

            .FS_BT_D.ValMax = 1
            .FS_MR.ValMax = 1
            .FS_MR_E.ValMax = 1
            .FS_TH.ValMax = 1


        End With


    End Sub

    ''' <summary>
    ''' Same layout as the GFM sub: case 0 is an SLS case and case 1 is the factored case. Case 1
    ''' factors the soil side instead of using global factors: friction 1.25, F_Su 2, F_LV 1.3 and
    ''' destabilising hydraulic 1.5. Slope minimums stay at 1 for general and -1 elsewhere.
    ''' </summary>
    Public Sub Set_Default_HK2020_PFM_Combs(ByRef S1 As General_SoilCode)

        Dim PS As PileResistanceFactors = New PileResistanceFactors(0)

        S1.ResetCases(1)
        S1.Name = "HK 2023 - PFM"
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = 0

        S1.RedimPileResistanceCases(2, 2) ''' for both pile and helical
        PS.SetDefaultEC7(S1.PileR)

        Dim J As Integer = 0

        J = 0
        With S1.S(J)


            .Name = "SLS"
            .Description = "Service"
            .F_C = 1
            .F_Fr = 1
            .F_Su = 1 'DRAINED
            .F_EQ = 1
            .F_LP = 1
            .F_LPfavor = 1
            .F_LV = 1
            .F_ANCH_P = 1
            .F_ANCH_T = 1
            ' Unlike the GFM SLS case, the wall factor here is 1.
            .F_Wall = 1
            .F_gDSTAB = 1
            .F_gSTAB = 1
            .F_RES = 1
            .F_WaterDR = 1 ''' for overwrite in XMLBYFS
            .F_WaterRES = 1
            .F_HYDgDST = 1 ''' use the force unit for bearing...it reasonable fits with static water pressure 1.5 partial factor
            .F_HYDgSTAB = 1 ' so this factor reduces impact
            '''
            .F_DriveEarth = 1

            '''
            .UseGlobalMultiplierInParatie = True

            '''
            .UseWallFS = True
            '''''

            .AllowFSgeoUSER = True
            .IsService = False

            .F_Qskin = .F_Su ''' no changes
            .F_QskinNails = .F_Qskin
            .F_CnailM = 1
            .F_FrNailM = 1
            .F_SuNailM = 1

            .F_PL = 1
            .F_EksB = 1

            .RcombPiles = 0
            .RcombHelical = 0

            .F_Slope = 1
            .F_Bearing = 1 ' default
            .F_Sliding = 1

            .UseOnlyInSlope = False
            .UseInSlope = True

            .UseFS_STR_Nails = False
            .FS_STR_NAILS = 1

            '''
            .UseCustomFS_DriveActive = False
            .FS_DriveActive = 1

            .UseCustomFS_DriveAtRest = False
            .FS_DriveAtRest = 1

            '''''stablility requirements
            .LinkCaseToSpecificSlopeCase = False
            .SlopeLinkCase = 0

            .F_BearingMSE = .F_Bearing

            .HasFSslopeRequirements = True

            .FS_SlopeMinRequired_0General = 1

            .FS_SlopeMinRequired_1Excavate = -1
            .FS_SlopeMinRequired_2Temporary = -1
            .FS_SlopeMinRequired_3Permanent = -1

            .FS_SlopeMinRequired_5ExtremeWater = -1
            .FS_SlopeMinRequired_4ExtremeEQK = -1
            .DivideRatEnd = False

            .FS_STR_SoilNailFacing = 1
            .UseFS_STR_SoinNailFacing = False
            .FS_STR_SoilNailFacingPermanent = 1
            Set_MSE_DefaultParameters(S1.S(J), False)

            .HasExtendedBS_6349_definitions = False


            .FS_WV.ValMax = 1
            .FS_WT.ValMax = 1

            .FS_FA_T.ValMax = 1
            .FS_FA_C.ValMax = 1
            .FS_FA_L.ValMax = 1
            .FS_FA_B.ValMax = 1

            .FS_BT_D.ValMax = 1
            .FS_MR.ValMax = 1
            .FS_MR_E.ValMax = 1
            .FS_TH.ValMax = 1

        End With

        J = 1
        With S1.S(J)


            .Name = "HK (Partial Factors)"
            .Description = "Partial factors of safety"
            .F_C = 1
            .F_Fr = 1.25
            ' Because F_Qskin and F_QskinNails copy F_Su further down, both end at 2 in this case.
            .F_Su = 2 'DRAINED
            .F_EQ = 1
            .F_LP = 1
            .F_LPfavor = 1
            .F_LV = 1.3
            .F_ANCH_P = 1
            .F_ANCH_T = 1
            .F_Wall = 1
            .F_gDSTAB = 1
            .F_gSTAB = 1
            .F_RES = 1
            .F_WaterDR = 1 ''' for overwrite in XMLBYFS
            .F_WaterRES = 1
            .F_HYDgDST = 1.5 ''' use the force unit for bearing...it reasonable fits with static water pressure 1.5 partial factor
            .F_HYDgSTAB = 1 ' so this factor reduces impact
            '''
            .F_DriveEarth = 1

            '''
            .UseGlobalMultiplierInParatie = True

            '''
            .UseWallFS = False
            .F_Wall = 1
            '''''
            .AllowFSgeoUSER = True
            ' DivideRatEnd is assigned False here and again further down, so the case ends with
            ' False.
            .DivideRatEnd = False
            .IsService = False

            .F_Qskin = .F_Su ''' no changes
            .F_QskinNails = .F_Qskin
            .F_CnailM = 1
            .F_FrNailM = 1
            .F_SuNailM = 1

            .F_PL = 1
            .F_EksB = 1

            .UseCustomGravityWallFactors = True

            .F_gWall_Sliding = 1
            .F_gBackFill_Sliding = 1

            .F_gWall_Bearing = 1
            .F_gBackFill_Bearing = 1

            .RcombPiles = 0
            .RcombHelical = 0

            .F_Slope = 1
            .F_Bearing = 1 ' default
            .F_Sliding = 1

            .UseOnlyInSlope = False
            .UseInSlope = True

            .UseFS_STR_Nails = False
            .FS_STR_NAILS = 1

            '''
            .UseCustomFS_DriveActive = False
            .FS_DriveActive = 1

            .UseCustomFS_DriveAtRest = False
            .FS_DriveAtRest = 1

            '''''stablility requirements
            .LinkCaseToSpecificSlopeCase = False
            .SlopeLinkCase = 0
            .F_BearingMSE = .F_Bearing
            .HasFSslopeRequirements = True

            ' No minimums are raised after Set_MSE_DefaultParameters in this case, so the general
            ' minimum stays 1 and the other categories stay -1.
            .FS_SlopeMinRequired_0General = 1

            .FS_SlopeMinRequired_1Excavate = -1
            .FS_SlopeMinRequired_2Temporary = -1
            .FS_SlopeMinRequired_3Permanent = -1

            .FS_SlopeMinRequired_5ExtremeWater = -1
            .FS_SlopeMinRequired_4ExtremeEQK = -1
            .DivideRatEnd = False

            .FS_STR_SoilNailFacing = 1
            .UseFS_STR_SoinNailFacing = False
            .FS_STR_SoilNailFacingPermanent = 1
            ' Runs after the slope and facing settings, so its values take precedence over them in
            ' this case.
            Set_MSE_DefaultParameters(S1.S(J), False)
            .HasExtendedBS_6349_definitions = True


            .FS_WV.ValMax = 1
            .FS_WT.ValMax = 1

            .FS_FA_T.ValMax = 1
            .FS_FA_C.ValMax = 1
            .FS_FA_L.ValMax = 1
            .FS_FA_B.ValMax = 1

            .FS_BT_D.ValMax = 1
            .FS_MR.ValMax = 1
            .FS_MR_E.ValMax = 1
            .FS_TH.ValMax = 1


        End With


    End Sub

End Module
