' Fills a General_SoilCode with the AS/NZS 1170:2002 set of design cases: after sizing the case
' list and naming the code, it writes cases A to G1 into indices 0 to 7, one block per case, and
' then a closing loop stamps the settings shared by every case. Each block assigns its scalar
' factors first and then calls helpers that set grouped factors, so where a field is written
' twice, as F_EQ is in F, G and G1, the later write is the one kept. The pile resistance tables
' belong to the code object, not to a case, and are sized and set up once inside the G1 block. The
' optional PileRiskMethod changes the code name when it is 0 and is copied into every case by the
' closing loop.
Partial Module MOD_SoilCodes
    ''' <summary>
    ''' PileRiskMethod defaults to 1. Only the value 0 changes the name, and whatever value arrives
    ''' is stored unchanged on each case by the loop at the end.
    ''' </summary>
    Public Sub Set_AS_Standard(ByRef S1 As General_SoilCode, Optional PileRiskMethod As Integer = 1)
        ' Indices 0 to 7 are written below and then read back through S.Count, so the list must
        ' hold at least eight cases after this call, or the first out-of-range index throws.
        S1.ResetCases(7)
        S1.Name = "AS/NZS 1170:2002"
        ' For example, Set_AS_Standard(code, 0) names the code "AS/NZS 1170:2002 (no ARR)", while
        ' the default 1 keeps the bare name.
        If PileRiskMethod = 0 Then S1.Name = S1.Name & " (no ARR)"

        ' These two settings and HasAASHTOdefinitions apply to the whole code object rather than
        ' to any single case.
        S1.HasGeneralCodeMode = True
        S1.GeneralCodeMode = CANADIAN_CASE_3

        S1.HasAASHTOdefs = True

        Dim i As Integer

        ' Every block repeats the same defaults: unit F_C, F_Fr and F_Su, F_gDSTAB 1.1, F_gSTAB
        ' 0.9, F_HYDgDST 1.35, F_HYDgSTAB 0.9, and anchor and wall factors of 1. The blocks differ
        ' mainly in F_LP, F_LV, F_WaterDR, F_DriveEarth, the favour factors and the helper calls
        ' at their ends.
        i = 0
        S1.S(i).Name = "A. 1.35G"
        S1.S(i).Description = " "
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0             'specify factor
        S1.S(i).F_LP = 1.35         'specify factor
        S1.S(i).F_LV = 0      'specify factor
        S1.S(i).F_ANCH_P = 1.0
        S1.S(i).F_ANCH_T = 1.0
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.1       'geotechnical factor resistance
        S1.S(i).F_gSTAB = 0.9        'geotechnical factor resistance

        S1.S(i).F_RES = 1          'get from RES file

        S1.S(i).F_WaterDR = 1.35        'specify factor
        S1.S(i).F_WaterRES = 1    'specify factor

        S1.S(i).F_HYDgDST = 1.35    'specify factor
        S1.S(i).F_HYDgSTAB = 0.9     'specify factor

        S1.S(i).F_DriveEarth = 1.35

        S1.S(i).UseGlobalMultiplierInParatie = True
        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = True
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        ' Copies F_Su after it is set above, so the value here is 1. F_QskinNails then copies
        ' F_Qskin, so these three assignments must keep this order.
        S1.S(i).F_Qskin = S1.S(i).F_Su

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        ' Each block passes the same number here that it gave F_LP: 1.35 for A, 1.2 for B, C, D, G
        ' and G1, 0.9 for E and 1 for F.
        SetAASHTO_PermanentfactorsToValue(S1.S(i), 1.35)
        ' A, B and E pass -1 to this call, C passes 1, F passes 3, and D, G and G1 pass 2.
        S1.S(i).Set_AS_1170_DistributedAndConcentratedFactors(-1)
        ' No other block in this method assigns HasAS1170Factors.
        S1.S(i).HasAS1170Factors = True


        i = 1
        S1.S(i).Name = "B. 1.2G + 1.5Q"
        S1.S(i).Description = " "
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0             'specify factor
        S1.S(i).F_LP = 1.2         'specify factor
        S1.S(i).F_LV = 1.5      'specify factor
        S1.S(i).F_ANCH_P = 1.0
        S1.S(i).F_ANCH_T = 1.0
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.1       'geotechnical factor resistance
        S1.S(i).F_gSTAB = 0.9        'geotechnical factor resistance

        S1.S(i).F_RES = 1          'get from RES file

        S1.S(i).F_WaterDR = 1.2       'specify factor
        S1.S(i).F_WaterRES = 1    'specify factor

        S1.S(i).F_HYDgDST = 1.35    'specify factor
        S1.S(i).F_HYDgSTAB = 0.9     'specify factor

        S1.S(i).F_DriveEarth = 1.35

        S1.S(i).UseGlobalMultiplierInParatie = True
        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = True
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        S1.S(i).F_Qskin = S1.S(i).F_Su

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        SetAASHTO_PermanentfactorsToValue(S1.S(i), 1.2)
        ' Unlike A, which makes no transient call, B passes 1.5, matching its F_LV, with 0 as the
        ' second argument. C differs from B only in passing 0.9 there, in its label and
        ' description, and in giving 1 to the distributed and concentrated factor call.
        SetAASHTO_TransientLoads(S1.S(i), 1.5, 0)
        With S1.S(i).FS_EH
            .SetValues(1.2, 1.0)
        End With
        ' FS_WS and FS_WL are zeroed in B, C, F, G and G1 and set to 1.0, 1.0 only in D and E.
        With S1.S(i).FS_WS
            .SetValues(0, 0)
        End With
        With S1.S(i).FS_WL
            .SetValues(0, 0)
        End With
        S1.S(i).Set_AS_1170_DistributedAndConcentratedFactors(-1)

        i = 2
        ' The labels for C, D, F, G and G1 splice GREEK_PSI into the string, so the displayed name
        ' depends on that constant.
        S1.S(i).Name = "C. 1.2G + 1.5 " & GREEK_PSI & ".l Q"
        S1.S(i).Description = "Long term imposed action"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0             'specify factor
        S1.S(i).F_LP = 1.2         'specify factor
        S1.S(i).F_LV = 1.5      'specify factor
        S1.S(i).F_ANCH_P = 1.0
        S1.S(i).F_ANCH_T = 1.0
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.1       'geotechnical factor resistance
        S1.S(i).F_gSTAB = 0.9        'geotechnical factor resistance

        S1.S(i).F_RES = 1          'get from RES file

        S1.S(i).F_WaterDR = 1.2       'specify factor
        S1.S(i).F_WaterRES = 1    'specify factor

        S1.S(i).F_HYDgDST = 1.35    'specify factor
        S1.S(i).F_HYDgSTAB = 0.9     'specify factor

        S1.S(i).F_DriveEarth = 1.35

        S1.S(i).UseGlobalMultiplierInParatie = True
        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = True
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        S1.S(i).F_Qskin = S1.S(i).F_Su

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        SetAASHTO_PermanentfactorsToValue(S1.S(i), 1.2)
        SetAASHTO_TransientLoads(S1.S(i), 1.5, 0.9)
        With S1.S(i).FS_EH
            .SetValues(1.2, 1.0)
        End With
        With S1.S(i).FS_WS
            .SetValues(0, 0)
        End With
        With S1.S(i).FS_WL
            .SetValues(0, 0)
        End With
        S1.S(i).Set_AS_1170_DistributedAndConcentratedFactors(1)


        i = 3
        S1.S(i).Name = "D. 1.2G + Wu + 1.5 " & GREEK_PSI & ".c Q"
        S1.S(i).Description = "Ultimate wind"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0             'specify factor
        S1.S(i).F_LP = 1.2         'specify factor
        S1.S(i).F_LV = 1      'specify factor
        S1.S(i).F_ANCH_P = 1.0
        S1.S(i).F_ANCH_T = 1.0
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.1       'geotechnical factor resistance
        S1.S(i).F_gSTAB = 0.9        'geotechnical factor resistance

        S1.S(i).F_RES = 1          'get from RES file

        S1.S(i).F_WaterDR = 1.2       'specify factor
        S1.S(i).F_WaterRES = 1    'specify factor

        S1.S(i).F_HYDgDST = 1.35    'specify factor
        S1.S(i).F_HYDgSTAB = 0.9     'specify factor

        S1.S(i).F_DriveEarth = 1.35

        S1.S(i).UseGlobalMultiplierInParatie = True
        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = True
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        S1.S(i).F_Qskin = S1.S(i).F_Su

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        ' From D onward every block sets UseExtendedAASHTOdefinitions to True. A, B and C never
        ' assign it in this method.
        S1.S(i).UseExtendedAASHTOdefinitions = True
        SetAASHTO_PermanentfactorsToValue(S1.S(i), 1.2)
        SetAASHTO_TransientLoads(S1.S(i), 1.5, 0)
        With S1.S(i).FS_EH
            .SetValues(1.2, 1.0)
        End With
        With S1.S(i).FS_WS
            .SetValues(1.0, 1.0)
        End With
        With S1.S(i).FS_WL
            .SetValues(1.0, 1.0)
        End With
        S1.S(i).Set_AS_1170_DistributedAndConcentratedFactors(2)

        i = 4
        S1.S(i).Name = "E. 0.9G + Wu"
        S1.S(i).Description = "Wind reversal"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0             'specify factor
        S1.S(i).F_LP = 0.9         'specify factor
        S1.S(i).F_LV = 0     'specify factor
        S1.S(i).F_ANCH_P = 1.0
        S1.S(i).F_ANCH_T = 1.0
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.1       'geotechnical factor resistance
        S1.S(i).F_gSTAB = 0.9        'geotechnical factor resistance

        S1.S(i).F_RES = 1          'get from RES file

        S1.S(i).F_WaterDR = 1.2       'specify factor
        S1.S(i).F_WaterRES = 1    'specify factor

        S1.S(i).F_HYDgDST = 1.35    'specify factor
        S1.S(i).F_HYDgSTAB = 0.9     'specify factor

        S1.S(i).F_DriveEarth = 1.35

        S1.S(i).UseGlobalMultiplierInParatie = True
        ' E is the only case where both F_LP and F_LPfavor are 0.9. It also passes 0.9 to the
        ' permanent helper and zero to both transient arguments.
        S1.S(i).F_LPfavor = 0.9
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = True
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        S1.S(i).F_Qskin = S1.S(i).F_Su

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        S1.S(i).UseExtendedAASHTOdefinitions = True
        SetAASHTO_PermanentfactorsToValue(S1.S(i), 0.9)
        SetAASHTO_TransientLoads(S1.S(i), 0, 0)
        With S1.S(i).FS_EH
            .SetValues(1.0, 1.0)
        End With
        With S1.S(i).FS_WS
            .SetValues(1.0, 1.0)
        End With
        With S1.S(i).FS_WL
            .SetValues(1.0, 1.0)
        End With
        S1.S(i).Set_AS_1170_DistributedAndConcentratedFactors(-1)

        i = 5
        S1.S(i).Name = "F. G + EQ + " & GREEK_PSI & ".e Q"
        S1.S(i).Description = "Earthquake"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0             'specify factor
        S1.S(i).F_LP = 1         'specify factor
        S1.S(i).F_LV = 1      'specify factor
        S1.S(i).F_ANCH_P = 1.0
        S1.S(i).F_ANCH_T = 1.0
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.1       'geotechnical factor resistance
        S1.S(i).F_gSTAB = 0.9        'geotechnical factor resistance

        S1.S(i).F_RES = 1          'get from RES file

        S1.S(i).F_WaterDR = 1      'specify factor
        S1.S(i).F_WaterRES = 1    'specify factor

        S1.S(i).F_HYDgDST = 1.35    'specify factor
        S1.S(i).F_HYDgSTAB = 0.9     'specify factor

        S1.S(i).F_DriveEarth = 1    'specify factor

        S1.S(i).UseGlobalMultiplierInParatie = True      'use global or C3 or C1 factors?
        S1.S(i).F_LPfavor = 1
        ' F and G1 are the only cases where F_LVfavor is 1. Every other case sets it to 0.
        S1.S(i).F_LVfavor = 1
        S1.S(i).UseWallFS = True
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        S1.S(i).F_Qskin = S1.S(i).F_Su

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        S1.S(i).UseExtendedAASHTOdefinitions = True
        SetAASHTO_PermanentfactorsToValue(S1.S(i), 1)
        SetAASHTO_TransientLoads(S1.S(i), 0.6, 0)
        ' F_EQ was set to 0 at the top of this block. This later write, placed after the AASHTO
        ' helper calls, is the last one, so the case keeps 1.
        S1.S(i).F_EQ = 1
        ' F sets FS_EQ and leaves FS_EH alone, whereas B, C, D, E, G and G1 all assign FS_EH.
        With S1.S(i).FS_EQ
            .SetValues(1.0, 1.0)
        End With
        With S1.S(i).FS_WS
            .SetValues(0, 0)
        End With
        With S1.S(i).FS_WL
            .SetValues(0, 0)
        End With
        S1.S(i).Set_AS_1170_DistributedAndConcentratedFactors(3)

        i = 6
        S1.S(i).Name = "G. 1.2G + Su + " & GREEK_PSI & ".c Q (Heavy Machines)"
        S1.S(i).Description = "Ultimate wind"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0             'specify factor
        S1.S(i).F_LP = 1.2         'specify factor
        S1.S(i).F_LV = 1     'specify factor
        S1.S(i).F_ANCH_P = 1.0
        S1.S(i).F_ANCH_T = 1.0
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.1       'geotechnical factor resistance
        S1.S(i).F_gSTAB = 0.9        'geotechnical factor resistance

        S1.S(i).F_RES = 1          'get from RES file

        S1.S(i).F_WaterDR = 1.2       'specify factor
        S1.S(i).F_WaterRES = 1    'specify factor

        S1.S(i).F_HYDgDST = 1.35    'specify factor
        S1.S(i).F_HYDgSTAB = 0.9     'specify factor

        ' G and G1 use 1.5 here, above the 1.35 of A to E and the 1 of F.
        S1.S(i).F_DriveEarth = 1.5

        S1.S(i).UseGlobalMultiplierInParatie = True      'use global or C3 or C1 factors?
        ' F_LPfavor equals F_LP only here (1.2) and in E (0.9). G1 keeps 1.
        S1.S(i).F_LPfavor = 1.2
        S1.S(i).F_LVfavor = 0
        S1.S(i).UseWallFS = True
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        S1.S(i).F_Qskin = S1.S(i).F_Su

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        S1.S(i).UseExtendedAASHTOdefinitions = True
        SetAASHTO_PermanentfactorsToValue(S1.S(i), 1.2)
        SetAASHTO_TransientLoads(S1.S(i), 1.2, 0)
        S1.S(i).F_EQ = 1
        With S1.S(i).FS_EQ
            .SetValues(1.0, 1.0)
        End With
        With S1.S(i).FS_WS
            .SetValues(0, 0)
        End With
        With S1.S(i).FS_WL
            .SetValues(0, 0)
        End With
        ' G gives FS_ES and FS_EH the same pair 1.5, 1.0. G1 sets that pair in the opposite order
        ' and also writes FS_SNOW, which this block leaves alone.
        With S1.S(i).FS_ES
            .SetValues(1.5, 1.0)
        End With

        With S1.S(i).FS_EH
            .SetValues(1.5, 1.0)
        End With
        S1.S(i).Set_AS_1170_DistributedAndConcentratedFactors(2)

        i = 7
        ' G1 matches G except for its label, F_LPfavor 1, F_LVfavor 1 and FS_SNOW. It also holds
        ' the code-wide pile resistance setup and the explicit FS_AS1170_ factor groups.
        S1.S(i).Name = "G1. 1.2G + Su + " & GREEK_PSI & ".c Q (Typ.)"
        S1.S(i).Description = "Ultimate wind"
        S1.S(i).F_C = 1
        S1.S(i).F_Fr = 1
        S1.S(i).F_Su = 1
        S1.S(i).F_EQ = 0             'specify factor
        S1.S(i).F_LP = 1.2         'specify factor
        S1.S(i).F_LV = 1      'specify factor
        S1.S(i).F_ANCH_P = 1.0
        S1.S(i).F_ANCH_T = 1.0
        S1.S(i).F_Wall = 1
        S1.S(i).F_gDSTAB = 1.1       'geotechnical factor resistance
        S1.S(i).F_gSTAB = 0.9        'geotechnical factor resistance

        S1.S(i).F_RES = 1          'get from RES file

        S1.S(i).F_WaterDR = 1.2       'specify factor
        S1.S(i).F_WaterRES = 1    'specify factor

        S1.S(i).F_HYDgDST = 1.35    'specify factor
        S1.S(i).F_HYDgSTAB = 0.9     'specify factor

        S1.S(i).F_DriveEarth = 1.5

        S1.S(i).UseGlobalMultiplierInParatie = True      'use global or C3 or C1 factors?
        S1.S(i).F_LPfavor = 1
        S1.S(i).F_LVfavor = 1
        S1.S(i).UseWallFS = True
        S1.S(i).AllowFSgeoUSER = True
        S1.S(i).IsService = False

        S1.S(i).F_Qskin = S1.S(i).F_Su

        S1.S(i).F_QskinNails = S1.S(i).F_Qskin

        S1.S(i).F_CnailM = 1
        S1.S(i).F_FrNailM = 1
        S1.S(i).F_SuNailM = 1

        S1.S(i).F_PL = 1
        S1.S(i).F_EksB = 1
        S1.S(i).UseExtendedAASHTOdefinitions = True
        SetAASHTO_PermanentfactorsToValue(S1.S(i), 1.2)
        SetAASHTO_TransientLoads(S1.S(i), 1.2, 0)
        S1.S(i).F_EQ = 1
        With S1.S(i).FS_EQ
            .SetValues(1.0, 1.0)
        End With
        With S1.S(i).FS_WS
            .SetValues(0, 0)
        End With
        With S1.S(i).FS_WL
            .SetValues(0, 0)
        End With
        With S1.S(i).FS_EH
            .SetValues(1.5, 1.0)
        End With
        With S1.S(i).FS_ES
            .SetValues(1.5, 1.0)
        End With
        With S1.S(i).FS_SNOW
            .SetValues(1.0, 0.0)
        End With
        ' This acts on S1, not on S(7), so it runs once per call. The tables are resized before Z
        ' is given S1.PileR and before the AASHTO 2012 setup is given S1.PileR_AASHTO, so resizing
        ' must stay first.
        S1.RedimPileResistanceCases(2, 2)
        ' Z is built with 0 and used only for this one call on S1.PileR. It is not stored anywhere
        ' in this method.
        Dim Z As New PileResistanceFactors(0)
        Z.SetDefaultEC7(S1.PileR)
        SetUpAASHTO_PileResistanceFactors_2012(S1.PileR_AASHTO)

        ' The FS_AS1170_ groups below are set after this call, so their SetValues pairs are the
        ' last writes to those fields for G1.
        S1.S(i).Set_AS_1170_DistributedAndConcentratedFactors(2)
        With S1.S(i).FS_AS1170_Flp_WellDefined
            .SetValues(1.2, 1.0)
        End With
        With S1.S(i).FS_AS1170_Flp_NotWellDefined
            .SetValues(1.5, 1.0)
        End With
        With S1.S(i).FS_AS1170_FPND
            ' Unlike the other groups, this one and FS_SNOW above use 0.0 as the second value.
            .SetValues(1.2, 0.0)
        End With
        With S1.S(i).FS_AS1170_FeU
            .SetValues(1.0, 1.0)
        End With
        With S1.S(i).FS_AS1170_Fe
            .SetValues(1.5, 1.0)
        End With

        ' The loop reuses i and runs to S.Count - 1 instead of a fixed 7, so every entry in the
        ' list receives these shared settings, even one not written above.
        For i = 0 To S1.S.Count - 1

            ' This is the same PileRiskMethod that may have renamed the code, stored unchanged on
            ' each case.
            S1.S(i).RiskBasedMethodForPileCapacity = PileRiskMethod
            S1.S(i).RcombPiles = 0
            S1.S(i).RcombHelical = 0

            S1.S(i).F_Slope = 1.0
            S1.S(i).F_Bearing = 1.0
            S1.S(i).F_BearingMSE = 1
            S1.S(i).F_Sliding = 1.0
            S1.S(i).UseOnlyInSlope = False
            S1.S(i).UseInSlope = True

            S1.S(i).UseFS_STR_Nails = False
            S1.S(i).FS_STR_NAILS = 1
            S1.S(i).UseCustomFS_DriveActive = False
            S1.S(i).FS_DriveActive = 1
            S1.S(i).UseCustomFS_DriveAtRest = False
            S1.S(i).FS_DriveAtRest = 1

            S1.S(i).LinkCaseToSpecificSlopeCase = False
            S1.S(i).SlopeLinkCase = 0

            S1.S(i).HasFSslopeRequirements = True
            S1.S(i).FS_SlopeMinRequired_0General = 1
            ' Only the general slope minimum is 1. The other five minimums in this group all get
            ' -1.
            S1.S(i).FS_SlopeMinRequired_1Excavate = -1
            S1.S(i).FS_SlopeMinRequired_2Temporary = -1
            S1.S(i).FS_SlopeMinRequired_3Permanent = -1
            S1.S(i).FS_SlopeMinRequired_5ExtremeWater = -1
            S1.S(i).FS_SlopeMinRequired_4ExtremeEQK = -1

            S1.S(i).DivideRatEnd = False

            S1.S(i).FS_STR_SoilNailFacing = 1

            S1.S(i).UseFS_STR_SoinNailFacing = True
            S1.S(i).FS_STR_SoilNailFacingPermanent = 1

            ' This runs last for each case, after all of the loop's own assignments, with False as
            ' its second argument.
            Set_MSE_DefaultParameters(S1.S(i), False)

        Next
    End Sub

End Module
