' Maps an integer load-type code to a row label and a pair of load factors taken from a
' SoilCodeCase, and writes such a pair back into the case. SetSoilCaseLoadFactors is the read
' side. It clears the label, then uses UseExtendedAASHTOdefinitions to choose between the shared
' F_ fields and per-code FS_ fields for codes 0–26. It then runs a chain of later blocks for the
' BS 6349, flood, ice and blast, AS1170 and ASCE7_22 codes, and any later block that matches
' overwrites what earlier ones set. SetValuesToSoilCaseLoadFactors is the write side: it stores
' MyFS into ValMax and MyFSfavor into ValMin of the FS_ field tied to the code. The two share no
' state beyond the SoilCodeCase and the ByRef arguments passed to them.
Partial Module MOD_SoilCodes


    ''' <summary>
    ''' Fills HeaderRowDescribe, MyFS and MyFSfavor for one load code and assigns nothing back into
    ''' S. The factor outputs are ByRef, so a code that no block matches keeps whatever factors the
    ''' caller passed in. Callers should preset them if that matters. The blocks run top to bottom
    ''' with no early return, so the last matching assignment wins. For example, code 40 above
    ''' AREMA_GROUP_IA with the BS 6349 definitions off first receives the live-load pair, which the
    ''' ice-load Select further down then replaces.
    ''' </summary>
    Public Sub SetSoilCaseLoadFactors(ByRef MyLoadType As Integer, ByRef S As SoilCodeCase, ByRef MyFS As Double, ByRef MyFSfavor As Double, ByRef HeaderRowDescribe As String)
        ' Default label, kept for any code that none of the blocks below names.
        HeaderRowDescribe = " "
        ' When False, every code 0–26 maps to one of three shared sources: F_LP/F_LPfavor for
        ' codes 0 and 3–11, F_LV/F_LVfavor for codes 1 and 12–26, or F_EQ with a zero favorable
        ' factor for code 2. Editing F_LP therefore changes ten codes at once.
        If S.UseExtendedAASHTOdefinitions = False Then
            Select Case MyLoadType
                ' These case numbers are the same load-type codes that
                ' SetValuesToSoilCaseLoadFactors uses, so a new code needs matching cases in both
                ' methods.
                Case 0
                    HeaderRowDescribe = "Dead Load"
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 1
                    HeaderRowDescribe = "Live Load"

                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 2
                    HeaderRowDescribe = "Seismic"

                    MyFS = S.F_EQ
                    ' Seismic has no favorable counterpart in this mode, so MyFSfavor is forced to
                    ' zero rather than read from S.
                    MyFSfavor = 0.0#
                Case 3
                    HeaderRowDescribe = "Creep CR"

                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 4
                    HeaderRowDescribe = "DW (wearing surf)"

                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 5
                    HeaderRowDescribe = "DDRAG"

                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 6
                    HeaderRowDescribe = "EH (earth)"

                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 7
                    HeaderRowDescribe = "EL locked-in F"

                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 8
                    HeaderRowDescribe = "ES (earth sur)"

                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 9
                    HeaderRowDescribe = "EV Earth Vert"

                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 10
                    HeaderRowDescribe = "PS (post secondary)"

                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 11
                    HeaderRowDescribe = "SH (shrinkage)"

                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 12
                    HeaderRowDescribe = "BR (braking)"

                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 13
                    HeaderRowDescribe = "CE (veh. centrifugal)"
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 14
                    HeaderRowDescribe = "CT (veh. collision)"
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 15
                    HeaderRowDescribe = "CV (vessel collision)"
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 16
                    HeaderRowDescribe = "FR (Friction load)"
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 17
                    HeaderRowDescribe = "IC (Ice Load)"
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 18
                    HeaderRowDescribe = "IM (veh. dynamic)"
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 19
                    HeaderRowDescribe = "LS (live surch)"
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 20
                    HeaderRowDescribe = "PL (pedestrian)"
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 21
                    HeaderRowDescribe = "SE (F by settlement)"
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 22
                    HeaderRowDescribe = "TG (F temp grad)"
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 23
                    HeaderRowDescribe = "TU (F uniform temp.)"
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 24
                    HeaderRowDescribe = "WA (Water-Stream load)"
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 25
                    HeaderRowDescribe = "WL (Wind on live)"
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 26
                    HeaderRowDescribe = "WL (Wind on structure)"
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                ' Nothing is assigned here, so codes outside 0–26 keep the caller's factors and
                ' the blank label until a later block handles them.
                Case Else


            End Select


        Else
            ' When True, each code 0–26 reads its own FS_ pair, with ValMax going to MyFS and
            ' ValMin to MyFSfavor. This Select has no Case Else, so other codes pass through
            ' untouched, as in the False branch. Labels for codes 0–3 differ from the False
            ' branch; codes 4–26 carry the same text.
            Select Case MyLoadType
                ' With extension
                Case 0
                    HeaderRowDescribe = "DD Dead Load"
                    MyFS = S.FS_DeadLoad.ValMax
                    MyFSfavor = S.FS_DeadLoad.ValMin
                Case 1
                    HeaderRowDescribe = "LL Live Load"
                    MyFS = S.FS_LiveLoad.ValMax
                    MyFSfavor = S.FS_LiveLoad.ValMin
                Case 2
                    HeaderRowDescribe = "EQ"
                    MyFS = S.FS_EQ.ValMax
                    MyFSfavor = S.FS_EQ.ValMin
                Case 3
                    HeaderRowDescribe = "CR Creep"
                    MyFS = S.FS_CR.ValMax
                    MyFSfavor = S.FS_CR.ValMin
                Case 4
                    HeaderRowDescribe = "DW (wearing surf)"
                    MyFS = S.FS_DW.ValMax
                    MyFSfavor = S.FS_DW.ValMin
                Case 5
                    HeaderRowDescribe = "DDRAG"
                    MyFS = S.FS_DDRAG.ValMax
                    MyFSfavor = S.FS_DDRAG.ValMin
                Case 6
                    HeaderRowDescribe = "EH (earth)"
                    MyFS = S.FS_EH.ValMax
                    MyFSfavor = S.FS_EH.ValMin
                Case 7
                    HeaderRowDescribe = "EL locked-in F"
                    MyFS = S.FS_EL.ValMax
                    MyFSfavor = S.FS_EL.ValMin
                Case 8
                    HeaderRowDescribe = "ES (earth sur)"
                    MyFS = S.FS_ES.ValMax
                    MyFSfavor = S.FS_ES.ValMin
                Case 9
                    HeaderRowDescribe = "EV Earth Vert"
                    MyFS = S.FS_EV.ValMax
                    MyFSfavor = S.FS_EV.ValMin
                Case 10
                    HeaderRowDescribe = "PS (post secondary)"
                    MyFS = S.FS_PS.ValMax
                    MyFSfavor = S.FS_PS.ValMin
                Case 11
                    HeaderRowDescribe = "SH (shrinkage)"
                    MyFS = S.FS_SH.ValMax
                    MyFSfavor = S.FS_SH.ValMin
                Case 12
                    HeaderRowDescribe = "BR (braking)"
                    MyFS = S.FS_BR.ValMax
                    MyFSfavor = S.FS_BR.ValMin
                Case 13
                    HeaderRowDescribe = "CE (veh. centrifugal)"
                    MyFS = S.FS_CE.ValMax
                    MyFSfavor = S.FS_CE.ValMin
                Case 14
                    HeaderRowDescribe = "CT (veh. collision)"
                    MyFS = S.FS_CT.ValMax
                    MyFSfavor = S.FS_CT.ValMin
                Case 15
                    HeaderRowDescribe = "CV (vessel collision)"
                    MyFS = S.FS_CV.ValMax
                    MyFSfavor = S.FS_CV.ValMin
                Case 16
                    HeaderRowDescribe = "FR (Friction load)"
                    MyFS = S.FS_FR.ValMax
                    MyFSfavor = S.FS_FR.ValMin
                Case 17
                    HeaderRowDescribe = "IC (Ice Load)"
                    MyFS = S.FS_IC.ValMax
                    MyFSfavor = S.FS_IC.ValMin
                Case 18
                    HeaderRowDescribe = "IM (veh. dynamic)"
                    MyFS = S.FS_IM.ValMax
                    MyFSfavor = S.FS_IM.ValMin
                Case 19
                    HeaderRowDescribe = "LS (live surch)"
                    MyFS = S.FS_LS.ValMax
                    MyFSfavor = S.FS_LS.ValMin
                Case 20
                    HeaderRowDescribe = "PL (pedestrian)"
                    MyFS = S.FS_PL.ValMax
                    MyFSfavor = S.FS_PL.ValMin
                Case 21
                    HeaderRowDescribe = "SE (F by settlement)"
                    MyFS = S.FS_SE.ValMax
                    MyFSfavor = S.FS_SE.ValMin
                Case 22
                    HeaderRowDescribe = "TG (F temp grad)"
                    MyFS = S.FS_TG.ValMax
                    MyFSfavor = S.FS_TG.ValMin
                Case 23
                    HeaderRowDescribe = "TU (F uniform temp.)"
                    MyFS = S.FS_TU.ValMax
                    MyFSfavor = S.FS_TU.ValMin
                Case 24
                    HeaderRowDescribe = "WA (Water-Stream load)"
                    MyFS = S.FS_WA.ValMax
                    MyFSfavor = S.FS_WA.ValMin
                Case 25
                    HeaderRowDescribe = "WL (Wind on live)"
                    MyFS = S.FS_WL.ValMax
                    MyFSfavor = S.FS_WL.ValMin
                Case 26
                    HeaderRowDescribe = "WL (Wind on structure)"
                    ' Code 26 reads FS_WS under a label that repeats the WL letters. The write
                    ' side also stores code 26 into FS_WS, so the pair round-trips.
                    MyFS = S.FS_WS.ValMax
                    MyFSfavor = S.FS_WS.ValMin
            End Select
        End If

        'BS 6349-5 CODE
        If MyLoadType > AREMA_GROUP_IA Then
            'HERE START BS 6349-5 LOAD FACTORS
            If S.HasExtendedBS_6349_definitions = True Then
                ' This is reached only when MyLoadType exceeds AREMA_GROUP_IA, so cases 27–39 act
                ' only for codes above that constant. Each of them reads its own FS_ pair here.
                ' Codes 52 and 53 have no case in this Select, so this branch assigns them no
                ' flood factors.
                Select Case MyLoadType
                    Case 27
                        HeaderRowDescribe = "WT Tidal Lag"
                        MyFS = S.FS_WT.ValMax
                        MyFSfavor = S.FS_WT.ValMin
                    Case 28
                        HeaderRowDescribe = "WV Wave"
                        MyFS = S.FS_WV.ValMax
                        MyFSfavor = S.FS_WV.ValMin
                    Case 29
                        HeaderRowDescribe = "FA_T Apron Traffic"
                        MyFS = S.FS_FA_T.ValMax
                        MyFSfavor = S.FS_FA_T.ValMin
                    Case 30
                        HeaderRowDescribe = "FA_C Apron Cargo"
                        MyFS = S.FS_FA_C.ValMax
                        MyFSfavor = S.FS_FA_C.ValMin
                    Case 31
                        HeaderRowDescribe = "FA_L Apron Liquid Prod."
                        MyFS = S.FS_FA_L.ValMax
                        MyFSfavor = S.FS_FA_L.ValMin
                    Case 32
                        HeaderRowDescribe = "FA_B Berthing Ch."
                        MyFS = S.FS_FA_B.ValMax
                        MyFSfavor = S.FS_FA_B.ValMin
                    Case 33
                        HeaderRowDescribe = "BT_D Berthing Des."
                        MyFS = S.FS_BT_D.ValMax
                        MyFSfavor = S.FS_BT_D.ValMin
                    Case 34
                        HeaderRowDescribe = "MR Mooring Normal&Extreme"
                        MyFS = S.FS_MR.ValMax
                        MyFSfavor = S.FS_MR.ValMin
                    Case 35
                        HeaderRowDescribe = "MR_E Mooring Extreme (Rated on Vessel Cap)"
                        MyFS = S.FS_MR_E.ValMax
                        MyFSfavor = S.FS_MR_E.ValMin
                    Case 36
                        HeaderRowDescribe = "TH Thermal"
                        MyFS = S.FS_TH.ValMax
                        MyFSfavor = S.FS_TH.ValMin
                    Case 37
                        HeaderRowDescribe = "Snow"
                        MyFS = S.FS_SNOW.ValMax
                        MyFSfavor = S.FS_SNOW.ValMin
                    Case 38
                        HeaderRowDescribe = "CR.LL Crane Live"
                        MyFS = S.FS_CRANE_LL.ValMax
                        MyFSfavor = S.FS_CRANE_LL.ValMin
                    Case 39
                        HeaderRowDescribe = "CR.DL Crane Dead"
                        MyFS = S.FS_CRANE_DL.ValMax
                        MyFSfavor = S.FS_CRANE_DL.ValMin
                End Select
            Else 'au 1170.0-2002 Add-1 & 2 Standards
                ' Without the BS 6349 definitions, codes 27–36 have no factors of their own. Every
                ' code entering this branch first receives the live-load pair, and this suffix is
                ' appended to the labels of codes 27–36 that use it.
                Dim my_suffix As String = " (LL)"
                ' The live-load source follows the same switch as code 1: FS_LiveLoad when
                ' extended definitions are on, otherwise F_LV/F_LVfavor. Because it is assigned
                ' before both Selects, it remains the result for codes 27–36, for 52/53 without
                ' flood factors, and for any other code here that a later block does not
                ' overwrite.
                If S.UseExtendedAASHTOdefinitions Then
                    MyFS = S.FS_LiveLoad.ValMax
                    MyFSfavor = S.FS_LiveLoad.ValMin
                Else
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                End If

                Select Case MyLoadType
                    Case 27
                        HeaderRowDescribe = "Tidal Lag" & my_suffix

                    Case 28
                        HeaderRowDescribe = "Wave" & my_suffix

                    Case 29
                        HeaderRowDescribe = "Apron Traffic" & my_suffix

                    Case 30
                        HeaderRowDescribe = "Apron Cargo" & my_suffix

                    Case 31
                        HeaderRowDescribe = "Apron Liquid Prod." & my_suffix

                    Case 32
                        HeaderRowDescribe = "Berthing Ch." & my_suffix

                    Case 33
                        HeaderRowDescribe = "Berthing Des." & my_suffix

                    Case 34
                        HeaderRowDescribe = "Mooring Normal&Extreme" & my_suffix

                    Case 35
                        HeaderRowDescribe = "Mooring Extreme (Rated Vessel Cap)" & my_suffix

                    Case 36
                        HeaderRowDescribe = "TH Thermal" & my_suffix

                    ' Codes 37–39 get nothing in this first Select; the next Select sets their
                    ' label and replaces the live-load pair.
                    Case 37

                    Case 38

                    Case 39

                End Select

                ' Snow and crane codes read their own FS_ pairs with the same labels as the BS
                ' 6349 branch, so their result does not depend on HasExtendedBS_6349_definitions.
                Select Case MyLoadType
                    Case 37
                        HeaderRowDescribe = "Snow"
                        MyFS = S.FS_SNOW.ValMax
                        MyFSfavor = S.FS_SNOW.ValMin
                    Case 38
                        HeaderRowDescribe = "CR.LL Crane Live"
                        MyFS = S.FS_CRANE_LL.ValMax
                        MyFSfavor = S.FS_CRANE_LL.ValMin
                    Case 39
                        MyFS = S.FS_CRANE_DL.ValMax
                        MyFSfavor = S.FS_CRANE_DL.ValMin
                        HeaderRowDescribe = "CR.DL Crane Dead"

                    Case 52
                        HeaderRowDescribe = "FLC Flood coastal"
                        ' Exit Select skips only the factor lines, so with HasFloodFactor False
                        ' the label is still set and the live-load pair from above remains. For
                        ' example, with UseExtendedAASHTOdefinitions False and HasFloodFactor
                        ' False, code 52 (above AREMA_GROUP_IA and outside the later ranges) ends
                        ' with label FLC Flood coastal, MyFS = S.F_LV and MyFSfavor = S.F_LVfavor.
                        If S.HasFloodFactor = False Then Exit Select
                        MyFS = S.FS_FLOOD_COASTAL.ValMax
                        MyFSfavor = S.FS_FLOOD_COASTAL.ValMin
                    Case 53
                        HeaderRowDescribe = "FLNC Flood noncoastal"
                        If S.HasFloodFactor = False Then Exit Select
                        MyFS = S.FS_FLOOD_NONCOASTAL.ValMax
                        MyFSfavor = S.FS_FLOOD_NONCOASTAL.ValMin

                End Select
            End If

        End If

        ' This Select runs for every code whatever the flags, so codes 40 and 41 get their own FS_
        ' pair and label here. It replaces any live-load fallback assigned earlier; only the range
        ' blocks below can still overwrite it.
        Select Case MyLoadType
            Case 40
                HeaderRowDescribe = "ICE Secretion load"
                MyFS = S.FS_ICA.ValMax
                MyFSfavor = S.FS_ICA.ValMin
            Case 41
                HeaderRowDescribe = "Blast Load"
                MyFS = S.FS_BL.ValMax
                MyFSfavor = S.FS_BL.ValMin
        End Select

        ' This inclusive range is bounded by two named constants. The AS1170 cases 42–51 below act
        ' only for codes that also lie inside it.
        If MyLoadType >= ASCE7_22_7_EQ And MyLoadType <= ASCE7_22_5A_SLS Then
            ' Every code in the range takes its label from LoadType.LoadType_Describe, which
            ' replaces any label set by the blocks above.
            HeaderRowDescribe = LoadType.LoadType_Describe(MyLoadType)
            ' With HasAS1170Factors, codes 42–51 read their own FS_AS1170 pairs. A code in the
            ' range with no case keeps the factors from earlier blocks.
            If S.HasAS1170Factors Then
                Select Case MyLoadType
                    Case 42
                        MyFS = S.FS_AS1170_FLOORS_DISTRIBUTED.ValMax
                        MyFSfavor = S.FS_AS1170_FLOORS_DISTRIBUTED.ValMin
                    Case 43
                        MyFS = S.FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.ValMax
                        MyFSfavor = S.FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.ValMin
                    Case 44
                        MyFS = S.FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.ValMax
                        MyFSfavor = S.FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.ValMin
                    Case 45
                        MyFS = S.FS_AS1170_ROOFS_DISTRIBUTED_OTHER.ValMax
                        MyFSfavor = S.FS_AS1170_ROOFS_DISTRIBUTED_OTHER.ValMin
                    Case 46
                        MyFS = S.FS_AS1170_FLOORS_CONCENTRATED.ValMax
                        MyFSfavor = S.FS_AS1170_FLOORS_CONCENTRATED.ValMin
                    Case 47
                        MyFS = S.FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.ValMax
                        MyFSfavor = S.FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.ValMin
                    Case 48
                        MyFS = S.FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.ValMax
                        MyFSfavor = S.FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.ValMin
                    Case 49
                        MyFS = S.FS_AS1170_ROOFS_CONCENTRATED_OTHER.ValMax
                        MyFSfavor = S.FS_AS1170_ROOFS_CONCENTRATED_OTHER.ValMin
                    Case 50
                        MyFS = S.FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.ValMax
                        MyFSfavor = S.FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.ValMin
                    Case 51
                        MyFS = S.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.ValMax
                        MyFSfavor = S.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.ValMin
                End Select
            Else
                'ASCE7_22_5A_SLS (use gravity FS real data)
                MyFSfavor = S.F_LVfavor
                ' Without AS1170 factors, every code in the range takes the simple F_LV/F_LVfavor
                ' pair, not only the code named in the comment above. This holds even when
                ' UseExtendedAASHTOdefinitions is True.
                MyFS = S.F_LV
            End If
        End If

        ' This block comes after all the others, so for codes in this inclusive range its
        ' assignments are the final ones. It leaves the label as set earlier.
        If MyLoadType >= ASCE7_22_6B_SLS And MyLoadType <= ASCE7_22_8_EQ_SLS Then
            ' With HasAS1170Factors, codes 54–58 read their FS_AS1170 pairs. Other codes in the
            ' range keep their earlier factors.
            If S.HasAS1170Factors Then
                Select Case MyLoadType
                    Case 54
                        MyFS = S.FS_AS1170_Flp_WellDefined.ValMax
                        MyFSfavor = S.FS_AS1170_Flp_WellDefined.ValMin
                    Case 55
                        MyFS = S.FS_AS1170_Flp_NotWellDefined.ValMax
                        MyFSfavor = S.FS_AS1170_Flp_NotWellDefined.ValMin
                    Case 56
                        MyFS = S.FS_AS1170_FPND.ValMax
                        MyFSfavor = S.FS_AS1170_FPND.ValMin
                    Case 57
                        MyFS = S.FS_AS1170_FeU.ValMax
                        MyFSfavor = S.FS_AS1170_FeU.ValMin
                    Case 58
                        MyFS = S.FS_AS1170_Fe.ValMax
                        MyFSfavor = S.FS_AS1170_Fe.ValMin
                End Select

            Else
                'ASCE7_22_8_EQ_SLS
                'ASCE7_22_6B_SLS
                MyFSfavor = S.F_WaterDR
                ' Without AS1170 factors, every code in this range takes its pair from the water
                ' fields, with F_WaterDR as the favorable factor and F_WaterRES as the main one.
                MyFS = S.F_WaterRES
            End If
        End If

    End Sub


    ''' <summary>
    ''' Write-side counterpart of SetSoilCaseLoadFactors, using the same code-to-field mapping as
    ''' its ranged branches (for example 26 to FS_WS and 39 to FS_CRANE_DL). It writes only to FS_
    ''' fields, never to F_LP, F_LV, F_EQ or the water fields. A value written for code 0 is
    ''' therefore read back only while UseExtendedAASHTOdefinitions is True; in the simple mode the
    ''' reader returns F_LP instead. ByRef S lets the writes reach the caller's SoilCodeCase whether
    ''' it is a class or a structure. Codes with no case here change nothing.
    ''' </summary>
    Public Sub SetValuesToSoilCaseLoadFactors(ByRef MyLoadType As Integer, ByRef S As SoilCodeCase, ByRef MyFS As Double, ByRef MyFSfavor As Double)
        Select Case MyLoadType
            Case 0
                S.FS_DeadLoad.ValMax = MyFS
                S.FS_DeadLoad.ValMin = MyFSfavor
            Case 1
                S.FS_LiveLoad.ValMax = MyFS
                S.FS_LiveLoad.ValMin = MyFSfavor

            Case 2
                S.FS_EQ.ValMax = MyFS
                S.FS_EQ.ValMin = MyFSfavor

            Case 3
                S.FS_CR.ValMax = MyFS
                S.FS_CR.ValMin = MyFSfavor

            Case 4
                S.FS_DW.ValMax = MyFS
                S.FS_DW.ValMin = MyFSfavor

            Case 5
                S.FS_DDRAG.ValMax = MyFS
                S.FS_DDRAG.ValMin = MyFSfavor

            Case 6
                S.FS_EH.ValMax = MyFS
                S.FS_EH.ValMin = MyFSfavor

            Case 7
                S.FS_EL.ValMax = MyFS
                S.FS_EL.ValMin = MyFSfavor

            Case 8
                S.FS_ES.ValMax = MyFS
                S.FS_ES.ValMin = MyFSfavor

            Case 9
                S.FS_EV.ValMax = MyFS
                S.FS_EV.ValMin = MyFSfavor

            Case 10
                S.FS_PS.ValMax = MyFS
                S.FS_PS.ValMin = MyFSfavor

            Case 11
                S.FS_SH.ValMax = MyFS
                S.FS_SH.ValMin = MyFSfavor

            Case 12
                S.FS_BR.ValMax = MyFS
                S.FS_BR.ValMin = MyFSfavor

            Case 13
                S.FS_CE.ValMax = MyFS
                S.FS_CE.ValMin = MyFSfavor

            Case 14
                S.FS_CT.ValMax = MyFS
                S.FS_CT.ValMin = MyFSfavor

            Case 15
                S.FS_CV.ValMax = MyFS
                S.FS_CV.ValMin = MyFSfavor

            Case 16
                S.FS_FR.ValMax = MyFS
                S.FS_FR.ValMin = MyFSfavor

            Case 17
                S.FS_IC.ValMax = MyFS
                S.FS_IC.ValMin = MyFSfavor

            Case 18
                S.FS_IM.ValMax = MyFS
                S.FS_IM.ValMin = MyFSfavor

            Case 19
                S.FS_LS.ValMax = MyFS
                S.FS_LS.ValMin = MyFSfavor

            Case 20
                S.FS_PL.ValMax = MyFS
                S.FS_PL.ValMin = MyFSfavor

            Case 21
                S.FS_SE.ValMax = MyFS
                S.FS_SE.ValMin = MyFSfavor

            Case 22
                S.FS_TG.ValMax = MyFS
                S.FS_TG.ValMin = MyFSfavor

            Case 23
                S.FS_TU.ValMax = MyFS
                S.FS_TU.ValMin = MyFSfavor

            Case 24
                S.FS_WA.ValMax = MyFS
                S.FS_WA.ValMin = MyFSfavor

            Case 25
                S.FS_WL.ValMax = MyFS
                S.FS_WL.ValMin = MyFSfavor

            Case 26
                S.FS_WS.ValMax = MyFS
                S.FS_WS.ValMin = MyFSfavor

            ' Codes 27–36 are read back only when HasExtendedBS_6349_definitions is set; otherwise
            ' the reader substitutes the live-load pair.
            Case 27
                S.FS_WT.ValMax = MyFS
                S.FS_WT.ValMin = MyFSfavor

            Case 28
                S.FS_WV.ValMax = MyFS
                S.FS_WV.ValMin = MyFSfavor

            Case 29
                S.FS_FA_T.ValMax = MyFS
                S.FS_FA_T.ValMin = MyFSfavor

            Case 30
                S.FS_FA_C.ValMax = MyFS
                S.FS_FA_C.ValMin = MyFSfavor

            Case 31
                S.FS_FA_L.ValMax = MyFS
                S.FS_FA_L.ValMin = MyFSfavor

            Case 32
                S.FS_FA_B.ValMax = MyFS
                S.FS_FA_B.ValMin = MyFSfavor

            Case 33
                S.FS_BT_D.ValMax = MyFS
                S.FS_BT_D.ValMin = MyFSfavor

            Case 34
                S.FS_MR.ValMax = MyFS
                S.FS_MR.ValMin = MyFSfavor

            Case 35
                S.FS_MR_E.ValMax = MyFS
                S.FS_MR_E.ValMin = MyFSfavor

            Case 36
                S.FS_TH.ValMax = MyFS
                S.FS_TH.ValMin = MyFSfavor

            ' Snow and crane pairs are read by both BS 6349 branches, so these writes are read
            ' back regardless of that flag for codes above AREMA_GROUP_IA.
            Case 37
                S.FS_SNOW.ValMax = MyFS
                S.FS_SNOW.ValMin = MyFSfavor

            Case 38
                S.FS_CRANE_LL.ValMax = MyFS
                S.FS_CRANE_LL.ValMin = MyFSfavor

            Case 39
                S.FS_CRANE_DL.ValMax = MyFS
                S.FS_CRANE_DL.ValMin = MyFSfavor

            ' Codes 40 and 41 are read by a Select that runs for every flag combination, so these
            ' writes are read back unless a range block overwrites them.
            Case 40
                S.FS_ICA.ValMax = MyFS
                S.FS_ICA.ValMin = MyFSfavor

            Case 41
                S.FS_BL.ValMax = MyFS
                S.FS_BL.ValMin = MyFSfavor

            ' Codes 42–51 are read back only when HasAS1170Factors is set and the code lies
            ' between ASCE7_22_7_EQ and ASCE7_22_5A_SLS.
            Case 42
                S.FS_AS1170_FLOORS_DISTRIBUTED.ValMax = MyFS
                S.FS_AS1170_FLOORS_DISTRIBUTED.ValMin = MyFSfavor

            Case 43
                S.FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.ValMax = MyFS
                S.FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.ValMin = MyFSfavor

            Case 44
                S.FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.ValMax = MyFS
                S.FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.ValMin = MyFSfavor

            Case 45
                S.FS_AS1170_ROOFS_DISTRIBUTED_OTHER.ValMax = MyFS
                S.FS_AS1170_ROOFS_DISTRIBUTED_OTHER.ValMin = MyFSfavor

            Case 46
                S.FS_AS1170_FLOORS_CONCENTRATED.ValMax = MyFS
                S.FS_AS1170_FLOORS_CONCENTRATED.ValMin = MyFSfavor

            Case 47
                S.FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.ValMax = MyFS
                S.FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.ValMin = MyFSfavor

            Case 48
                S.FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.ValMax = MyFS
                S.FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.ValMin = MyFSfavor

            Case 49
                S.FS_AS1170_ROOFS_CONCENTRATED_OTHER.ValMax = MyFS
                S.FS_AS1170_ROOFS_CONCENTRATED_OTHER.ValMin = MyFSfavor

            Case 50
                S.FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.ValMax = MyFS
                S.FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.ValMin = MyFSfavor
            Case 51
                S.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.ValMax = MyFS
                S.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.ValMin = MyFSfavor

            ' Flood codes store MyFS into both bounds and drop MyFSfavor. For example, writing 1.2
            ' and 0.9 for code 52 leaves ValMax = ValMin = 1.2, so the reader later returns 1.2
            ' for both MyFS and MyFSfavor when it takes the flood pair.
            Case 52
                S.FS_FLOOD_COASTAL.ValMax = MyFS
                S.FS_FLOOD_COASTAL.ValMin = MyFS
            Case 53
                S.FS_FLOOD_NONCOASTAL.ValMax = MyFS
                S.FS_FLOOD_NONCOASTAL.ValMin = MyFS

            ' Codes 54–58 are read back only when HasAS1170Factors is set and the code lies
            ' between ASCE7_22_6B_SLS and ASCE7_22_8_EQ_SLS.
            Case 54
                S.FS_AS1170_Flp_WellDefined.ValMax = MyFS
                S.FS_AS1170_Flp_WellDefined.ValMin = MyFSfavor

            Case 55
                S.FS_AS1170_Flp_NotWellDefined.ValMax = MyFS
                S.FS_AS1170_Flp_NotWellDefined.ValMin = MyFSfavor

            Case 56
                S.FS_AS1170_FPND.ValMax = MyFS
                S.FS_AS1170_FPND.ValMin = MyFSfavor

            Case 57
                S.FS_AS1170_FeU.ValMax = MyFS
                S.FS_AS1170_FeU.ValMin = MyFSfavor

            Case 58
                S.FS_AS1170_Fe.ValMax = MyFS
                S.FS_AS1170_Fe.ValMin = MyFSfavor

        End Select
    End Sub

End Module
