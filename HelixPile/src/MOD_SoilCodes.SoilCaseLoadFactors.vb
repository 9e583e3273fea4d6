' Picks the unfavourable and favourable load factors that a SoilCodeCase gives a numbered load
' type and writes them back through the ByRef arguments MyFS and MyFSfavor. A first pass sets a
' base pair for types 0 to 26. It takes them either from the case's simple F_LP, F_LV and F_EQ
' factors or, in extended mode, from the ValMax and ValMin of a separate factor object for each
' type. Types above AREMA_GROUP_IA then run through later passes in a fixed order, and each pass
' may overwrite the pair, so the last matching block wins. A type that no block matches leaves
' both arguments as the caller passed them.
Imports System.Math
Imports DevExpress.XtraReports.Serialization
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Windows.Forms.DataVisualization

Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Only MyFS and MyFSfavor are assigned; MyLoadType and S are only read. ForceExtendedAASHTO
    ''' selects the factor objects even when the case has UseExtendedAASHTOdefinitions off, and
    ''' ForceExtendBS6349 does the same for the BS 6349 block below. Callers should preload both
    ''' outputs with a usable default, because several paths assign nothing.
    ''' </summary>
    Public Sub SetSoilCaseLoadFactors(ByRef MyLoadType As Integer, ByRef S As SoilCodeCase, ByRef MyFS As Double, ByRef MyFSfavor As Double, Optional ForceExtendedAASHTO As Boolean = False, Optional ForceExtendBS6349 As Boolean = False)

        ' Simple mode applies only when the case does not use extended definitions and the caller
        ' did not force them. If either is True, the Else branch reads the ValMax and ValMin pairs
        ' instead.
        If S.UseExtendedAASHTOdefinitions = False And ForceExtendedAASHTO = False Then
            ' In simple mode the types collapse onto three factor sources: types 0 and 3 to 11
            ' take the F_LP pair, types 1 and 12 to 26 take the F_LV pair, and type 2 takes F_EQ.
            Select Case MyLoadType
                Case 0
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 1
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 2
                    MyFS = S.F_EQ
                    ' Earthquake has no favourable factor in simple mode, so a favourable type 2
                    ' effect is multiplied by zero. In extended mode it uses FS_EQ.ValMin instead.
                    MyFSfavor = 0
                Case 3
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 4
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 5
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 6
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 7
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 8
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 9
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 10
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 11
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 12
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 13
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 14
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                    ' When accidental EC7 factors exist, types 14 and 15 replace the live pair
                    ' with the accidental pair. For example, type 14 then returns
                    ' FS_AccidentalEC7.ValMax as MyFS and its ValMin as MyFSfavor.
                    If S.HasAccidentalEC7 Then
                        MyFS = S.FS_AccidentalEC7.ValMax
                        MyFSfavor = S.FS_AccidentalEC7.ValMin
                    End If
                Case 15
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                    If S.HasAccidentalEC7 Then
                        MyFS = S.FS_AccidentalEC7.ValMax
                        MyFSfavor = S.FS_AccidentalEC7.ValMin
                    End If

                Case 16
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor

                Case 17
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor

                Case 18
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor

                Case 19
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor

                Case 20
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor

                Case 21
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor

                Case 22
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor

                Case 23
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor

                Case 24
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor

                Case 25
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor

                Case 26
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor

                ' A type outside 0 to 26 lands here and leaves the outputs unchanged until the
                ' later passes.
                Case Else

            End Select

        Else

            ' Extended mode gives each of types 0 to 26 its own factor object, with ValMax as the
            ' unfavourable factor and ValMin as the favourable one.
            Select Case MyLoadType
                Case 0
                    MyFS = S.FS_DeadLoad.ValMax
                    MyFSfavor = S.FS_DeadLoad.ValMin
                Case 1
                    MyFS = S.FS_LiveLoad.ValMax
                    MyFSfavor = S.FS_LiveLoad.ValMin
                Case 2
                    MyFS = S.FS_EQ.ValMax
                    MyFSfavor = S.FS_EQ.ValMin
                Case 3
                    MyFS = S.FS_CR.ValMax
                    MyFSfavor = S.FS_CR.ValMin
                Case 4
                    MyFS = S.FS_DW.ValMax
                    MyFSfavor = S.FS_DW.ValMin
                Case 5
                    MyFS = S.FS_DDRAG.ValMax
                    MyFSfavor = S.FS_DDRAG.ValMin
                Case 6
                    MyFS = S.FS_EH.ValMax
                    MyFSfavor = S.FS_EH.ValMin
                Case 7
                    MyFS = S.FS_EL.ValMax
                    MyFSfavor = S.FS_EL.ValMin
                Case 8
                    MyFS = S.FS_ES.ValMax
                    MyFSfavor = S.FS_ES.ValMin
                Case 9
                    MyFS = S.FS_EV.ValMax
                    MyFSfavor = S.FS_EV.ValMin
                Case 10
                    MyFS = S.FS_PS.ValMax
                    MyFSfavor = S.FS_PS.ValMin
                Case 11
                    MyFS = S.FS_SH.ValMax
                    MyFSfavor = S.FS_SH.ValMin
                Case 12
                    MyFS = S.FS_BR.ValMax
                    MyFSfavor = S.FS_BR.ValMin
                Case 13
                    MyFS = S.FS_CE.ValMax
                    MyFSfavor = S.FS_CE.ValMin
                Case 14
                    MyFS = S.FS_CT.ValMax
                    MyFSfavor = S.FS_CT.ValMin
                Case 15
                    MyFS = S.FS_CV.ValMax
                    MyFSfavor = S.FS_CV.ValMin
                Case 16
                    MyFS = S.FS_FR.ValMax
                    MyFSfavor = S.FS_FR.ValMin
                Case 17
                    MyFS = S.FS_IC.ValMax
                    MyFSfavor = S.FS_IC.ValMin
                Case 18
                    MyFS = S.FS_IM.ValMax
                    MyFSfavor = S.FS_IM.ValMin
                Case 19
                    MyFS = S.FS_LS.ValMax
                    MyFSfavor = S.FS_LS.ValMin
                Case 20
                    MyFS = S.FS_PL.ValMax
                    MyFSfavor = S.FS_PL.ValMin
                Case 21
                    MyFS = S.FS_SE.ValMax
                    MyFSfavor = S.FS_SE.ValMin
                Case 22
                    MyFS = S.FS_TG.ValMax
                    MyFSfavor = S.FS_TG.ValMin
                Case 23
                    MyFS = S.FS_TU.ValMax
                    MyFSfavor = S.FS_TU.ValMin
                Case 24
                    MyFS = S.FS_WA.ValMax
                    MyFSfavor = S.FS_WA.ValMin
                Case 25
                    MyFS = S.FS_WL.ValMax
                    MyFSfavor = S.FS_WL.ValMin
                Case 26
                    MyFS = S.FS_WS.ValMax
                    MyFSfavor = S.FS_WS.ValMin
                ' As in the simple branch, types outside 0 to 26 pass through untouched.
                Case Else
            End Select

        End If


        ' Everything below runs only for types above AREMA_GROUP_IA and can overwrite the first
        ' pass. Types at or below that constant keep the base pair.
        If MyLoadType >
                MOD_SoilCodes.AREMA_GROUP_IA Then

            ' Or does not short-circuit, so both flags are evaluated, and either one switches on
            ' the BS 6349 factor set for types 27 to 39.
            If S.HasExtendedBS_6349_definitions Or ForceExtendBS6349 Then

                Select Case MyLoadType
                    Case 27
                        MyFS = S.FS_WT.ValMax
                        MyFSfavor = S.FS_WT.ValMin
                    Case 28
                        MyFS = S.FS_WV.ValMax
                        MyFSfavor = S.FS_WV.ValMin
                    Case 29
                        MyFS = S.FS_FA_T.ValMax
                        MyFSfavor = S.FS_FA_T.ValMin
                    Case 30
                        MyFS = S.FS_FA_C.ValMax
                        MyFSfavor = S.FS_FA_C.ValMin
                    Case 31
                        MyFS = S.FS_FA_L.ValMax
                        MyFSfavor = S.FS_FA_L.ValMin
                    Case 32

                        MyFS = S.FS_FA_B.ValMax
                        MyFSfavor = S.FS_FA_B.ValMin
                    Case 33

                        MyFS = S.FS_BT_D.ValMax
                        MyFSfavor = S.FS_BT_D.ValMin
                    Case 34

                        MyFS = S.FS_MR.ValMax
                        MyFSfavor = S.FS_MR.ValMin
                    Case 35

                        MyFS = S.FS_MR_E.ValMax
                        MyFSfavor = S.FS_MR_E.ValMin
                    Case 36

                        MyFS = S.FS_TH.ValMax
                        MyFSfavor = S.FS_TH.ValMin
                    Case 37

                        MyFS = S.FS_SNOW.ValMax
                        MyFSfavor = S.FS_SNOW.ValMin
                    Case 38

                        MyFS = S.FS_CRANE_LL.ValMax
                        MyFSfavor = S.FS_CRANE_LL.ValMin
                    Case 39

                        MyFS = S.FS_CRANE_DL.ValMax
                        MyFSfavor = S.FS_CRANE_DL.ValMin
                    ' Types 40 and above match nothing here. With BS 6349 on, they keep the
                    ' caller's values unless a later block assigns them.
                    Case Else

                End Select
            Else
                ' Without BS 6349, every type above AREMA_GROUP_IA first falls back to the
                ' live-load pair. The extended or simple pair is chosen by the case's own
                ' UseExtendedAASHTOdefinitions only, not by ForceExtendedAASHTO.
                If S.UseExtendedAASHTOdefinitions Then
                    MyFS = S.FS_LiveLoad.ValMax
                    MyFSfavor = S.FS_LiveLoad.ValMin
                Else
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                End If

                ' Snow and the two crane types keep their own factors even without BS 6349,
                ' overwriting the live-load default set just above.
                Select Case MyLoadType
                    Case 37
                        MyFS = S.FS_SNOW.ValMax
                        MyFSfavor = S.FS_SNOW.ValMin
                    Case 38
                        MyFS = S.FS_CRANE_LL.ValMax
                        MyFSfavor = S.FS_CRANE_LL.ValMin
                    Case 39
                        MyFS = S.FS_CRANE_DL.ValMax
                        MyFSfavor = S.FS_CRANE_DL.ValMin

                    Case 52
                        ' If the case has no flood factor, type 52 or 53 keeps the live-load
                        ' default from above.
                        If S.HasFloodFactor Then
                            MyFS = S.FS_FLOOD_COASTAL.ValMax
                            MyFSfavor = S.FS_FLOOD_COASTAL.ValMin
                        End If
                    Case 53

                        If S.HasFloodFactor Then
                            MyFS = S.FS_FLOOD_NONCOASTAL.ValMax
                            MyFSfavor = S.FS_FLOOD_NONCOASTAL.ValMin
                        End If

                    Case Else
                End Select
            End If

            ' This pass runs whether or not BS 6349 is on, so types 40, 41, 52 and 53 get their
            ' factors on both paths. With BS 6349 off, 52 and 53 were already set the same way
            ' just above.
            Select Case MyLoadType
                Case 40
                    MyFS = S.FS_ICA.ValMax
                    MyFSfavor = S.FS_ICA.ValMin

                Case 41
                    MyFS = S.FS_BL.ValMax
                    MyFSfavor = S.FS_BL.ValMin
                    ' Type 41 behaves like types 14 and 15: the accidental EC7 pair replaces FS_BL
                    ' when it is present.
                    If S.HasAccidentalEC7 Then
                        MyFS = S.FS_AccidentalEC7.ValMax
                        MyFSfavor = S.FS_AccidentalEC7.ValMin
                    End If

                Case 52
                    If S.HasFloodFactor Then
                        MyFS = S.FS_FLOOD_COASTAL.ValMax
                        MyFSfavor = S.FS_FLOOD_COASTAL.ValMin
                    End If
                Case 53

                    If S.HasFloodFactor Then
                        MyFS = S.FS_FLOOD_NONCOASTAL.ValMax
                        MyFSfavor = S.FS_FLOOD_NONCOASTAL.ValMin
                    End If

                Case Else
            End Select

            ' The range bounds are named constants. The Select below matches the two endpoints by
            ' name and the numbers 43 to 50 between them.
            If MyLoadType >= MOD_SoilCodes.ASCE7_22_7_EQ And MyLoadType <= MOD_SoilCodes.ASCE7_22_5A_SLS Then

                ' Each AS 1170 load type maps to its own factor object, again with ValMax as
                ' unfavourable and ValMin as favourable.
                If S.HasAS1170Factors Then

                    Select Case MyLoadType
                        Case MOD_SoilCodes.ASCE7_22_7_EQ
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

                        Case MOD_SoilCodes.ASCE7_22_5A_SLS
                            MyFS = S.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.ValMax
                            MyFSfavor = S.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.ValMin
                        ' A type inside the range that is not listed keeps what the earlier passes
                        ' set, for instance the live-load default when BS 6349 is off.
                        Case Else

                    End Select
                Else
                    ' Without AS 1170 factors, the whole range falls back to the simple live-load
                    ' pair, even for a case using extended definitions. This replaces any extended
                    ' live-load pair set above.
                    MyFSfavor = S.F_LVfavor
                    MyFS = S.F_LV

                End If
            End If

            ' A second range, bounded by two more named constants with 55 to 57 listed between
            ' them, maps to the AS 1170 Flp, FPND, FeU and Fe factor objects.
            If MyLoadType >= MOD_SoilCodes.ASCE7_22_6B_SLS And MyLoadType <= MOD_SoilCodes.ASCE7_22_8_EQ_SLS Then

                If S.HasAS1170Factors Then
                    Select Case MyLoadType
                        ' This Select has no Case Else, so an unlisted type inside the range keeps
                        ' the earlier result.
                        Case MOD_SoilCodes.ASCE7_22_6B_SLS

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
                        Case MOD_SoilCodes.ASCE7_22_8_EQ_SLS

                            MyFS = S.FS_AS1170_Fe.ValMax
                            MyFSfavor = S.FS_AS1170_Fe.ValMin

                    End Select
                Else
                    ' Without AS 1170 factors, this range takes the water factors rather than a
                    ' live-load pair: F_WaterRES as unfavourable and F_WaterDR as favourable.
                    MyFSfavor = S.F_WaterDR
                    MyFS = S.F_WaterRES

                End If
            End If
        End If

    End Sub

End Module
