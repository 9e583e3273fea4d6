' Fills a SoilCodeCase with load factors and geotechnical resistance factors chosen by an integer
' case number. Each case-factor method starts the same way: it runs SetAASHTO_OtherLoads with
' zeros and puts FS_WA and FS_FR back to 1. A Select Case then picks values into locals, and
' shared helpers copy those locals into the ValMax/ValMin pairs of whole groups of FS_ fields.
' Later writes replace earlier ones, so the order of helper calls and of direct field writes
' decides the final values. SetCanadianCSA_S6_19_GeotechResistance works apart from the others: it
' sets resistance factors from a level number, and if it runs after the case-factor methods it
' replaces their F_RES.
Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Sets every factor group of S for load case LCASE. Unlisted LCASE values keep
    ''' ApplyPermanentFactorsToTotalStress False and both live factors at 1, so they get the table
    ''' permanent factors, transient factors of 1/1 and the default other-load factors. The choices
    ''' made in the Select Case are applied only after it, in a fixed order: permanent groups, then
    ''' transient groups, then the ASCE7 step, so the ASCE7 helper's writes are the last ones this
    ''' method makes.
    ''' </summary>
    Public Sub SetAASHTOcaseFactors(ByRef S As SoilCodeCase, ByRef LCASE As Integer, Optional ByVal SetAlternativeGroundWaterForASCE7 As Boolean = False)
        ' False unless a case sets it; chooses between one flat permanent factor and the fixed
        ' max/min table.
        Dim ApplyPermanentFactorsToTotalStress As Boolean
        Dim FAC_Perm As Double = 1
        ' Both live factors are passed to SetAASHTO_TransientLoads as (min, max) into parameters
        ' named (f1max, f1min). FAC_Live_EH_Min therefore becomes every transient ValMax and
        ' FAC_Live_EH_Max every ValMin, so case 1 gives FS_LiveLoad 1.75/0.
        Dim FAC_Live_EH_Min As Double = 1
        Dim FAC_Live_EH_Max As Double = 1
        ' Set by cases 35 to 38 and 41 to 61; it triggers SetASCE7_SpecificCaseFactors at the end.
        Dim ApplyASCE7CaseFactors As Boolean
        '<default setup>
        SetAASHTO_OtherLoads(S, 0, 0)
        ' After the zeroing call, FS_WA and FS_FR are put back to 1/1, so these two act at full
        ' value unless a case changes them.
        S.FS_WA.ValMax = 1
        S.FS_WA.ValMin = 1
        S.FS_FR.ValMax = 1
        S.FS_FR.ValMin = 1
        '</default setup>

        Select Case LCASE
            ' Unfactored case: flat permanent factor 1, transient 1/1, and every other-load group
            ' 1/1 through SetAASHTO_OtherLoads(S, 1, 1).
            Case 0
                ApplyPermanentFactorsToTotalStress = True
                FAC_Perm = 1
                FAC_Live_EH_Min = 1
                FAC_Live_EH_Max = 1
                SetAASHTO_OtherLoads(S, 1, 1)
            Case 1
                FAC_Live_EH_Min = 1.75
                FAC_Live_EH_Max = 0
            Case 2
                FAC_Live_EH_Min = 1.35
                FAC_Live_EH_Max = 0
            ' With both live factors 0, every transient group is switched off. Only FS_WS gets a
            ' factor, with ValMax 1.4 and ValMin 0.
            Case 3
                FAC_Live_EH_Min = 0
                FAC_Live_EH_Max = 0
                S.FS_WS.ValMax = 1.4
                S.FS_WS.ValMin = 0
            Case 4
                FAC_Live_EH_Min = 0
                FAC_Live_EH_Max = 0
            Case 5
                FAC_Live_EH_Min = 1.35
                FAC_Live_EH_Max = 0
                S.FS_WS.ValMax = 0.4
                S.FS_WS.ValMin = 0
            ' Leaves both live factors at their initial 1, so all transient groups get 1/1 here,
            ' together with FS_EQ 1/1. Permanent factors come from the table.
            Case 6
                S.FS_EQ.ValMax = 1
                S.FS_EQ.ValMin = 1
            ' Keeps FS_EQ at 0/0. CT, CV, IC and BL get ValMax 1 with ValMin 0, and transient
            ' ValMax is 0.5.
            Case 7
                FAC_Live_EH_Min = 0.5
                FAC_Live_EH_Max = 0
                S.FS_EQ.ValMax = 0
                S.FS_EQ.ValMin = 0
                S.FS_CT.ValMax = 1
                S.FS_CT.ValMin = 0
                S.FS_CV.ValMax = 1
                S.FS_CV.ValMin = 0
                S.FS_IC.ValMax = 1
                S.FS_IC.ValMin = 0
                S.FS_BL.ValMax = 1
                S.FS_BL.ValMin = 0
            ' Cases 8 to 11 use one flat permanent factor (FAC_Perm stays 1) instead of the table.
            ' Each has its own live factor, and cases 8 and 11 also set a wind factor (0.3 and
            ' 0.7).
            Case 8
                ApplyPermanentFactorsToTotalStress = True
                FAC_Live_EH_Min = 1
                FAC_Live_EH_Max = 0
                S.FS_WS.ValMax = 0.3
                S.FS_WS.ValMin = 0
            Case 9
                ApplyPermanentFactorsToTotalStress = True
                FAC_Live_EH_Min = 1.3
                FAC_Live_EH_Max = 0
            Case 10
                ApplyPermanentFactorsToTotalStress = True
                FAC_Live_EH_Min = 0.8
                FAC_Live_EH_Max = 0
            Case 11
                ApplyPermanentFactorsToTotalStress = True
                FAC_Live_EH_Min = 0
                FAC_Live_EH_Max = 0
                S.FS_WS.ValMax = 0.7
                S.FS_WS.ValMin = 0
            ' FAC_Perm 0 zeroes all ten permanent groups through
            ' SetAASHTO_PermanentfactorsToValue, and FS_WA and FS_FR are zeroed as well. Transient
            ' groups keep ValMax 1.5 (0.75 in case 13) with ValMin 0.
            Case 12
                ApplyPermanentFactorsToTotalStress = True
                FAC_Perm = 0
                FAC_Live_EH_Min = 1.5
                FAC_Live_EH_Max = 0
                S.FS_WA.ValMax = 0
                S.FS_WA.ValMin = 0
                S.FS_FR.ValMax = 0
                S.FS_FR.ValMin = 0
            Case 13
                ApplyPermanentFactorsToTotalStress = True
                FAC_Perm = 0
                FAC_Live_EH_Min = 0.75
                FAC_Live_EH_Max = 0
                S.FS_WA.ValMax = 0
                S.FS_WA.ValMin = 0
                S.FS_FR.ValMax = 0
                S.FS_FR.ValMin = 0
            Case 25
                FAC_Live_EH_Min = 1.4
                FAC_Live_EH_Max = 0
            ' Cases 35 to 43 keep the table permanent factors. Further adjustments go to
            ' SetASCE7_SpecificCaseFactors, which receives LCASE and the ground-water option.
            Case 35
                FAC_Live_EH_Min = 1.6
                FAC_Live_EH_Max = 0
                ApplyASCE7CaseFactors = True
            Case 36
                FAC_Live_EH_Min = 1.6
                FAC_Live_EH_Max = 0
                ApplyASCE7CaseFactors = True
            Case 37
                FAC_Live_EH_Min = 1
                FAC_Live_EH_Max = 0
                ApplyASCE7CaseFactors = True
            Case 38
                FAC_Live_EH_Min = 1
                FAC_Live_EH_Max = 0
                ApplyASCE7CaseFactors = True
            Case 41
                S.FS_EQ.ValMax = 1
                S.FS_EQ.ValMin = 1
                FAC_Live_EH_Min = 1
                FAC_Live_EH_Max = 0
                ApplyASCE7CaseFactors = True
            Case 42
                'EQ is just added to a pile load combination, it does not change the factors but the loads
                FAC_Live_EH_Min = 1
                FAC_Live_EH_Max = 0
                S.FS_EQ.ValMax = 1
                S.FS_EQ.ValMin = 1
                ApplyASCE7CaseFactors = True
            Case 43
                FAC_Live_EH_Min = 0.5
                FAC_Live_EH_Max = 0
                S.FS_EQ.ValMax = 0
                S.FS_EQ.ValMin = 0
                ApplyASCE7CaseFactors = True
            ' Every LCASE from 44 to 61 gets the same unfactored setup as case 0, then the ASCE7
            ' step. That step receives the exact LCASE, so it can tell these cases apart.
            Case 44 To 61
                ApplyPermanentFactorsToTotalStress = True
                FAC_Perm = 1
                FAC_Live_EH_Min = 1
                FAC_Live_EH_Max = 1
                ApplyASCE7CaseFactors = True
                SetAASHTO_OtherLoads(S, 1, 1)
            ' Calling SetAASHTO_OtherLoads(S, 0, 0) again undoes the default reset. FS_FR ends at
            ' 0/0, and FS_WA ends with ValMax 0 but ValMin 1, because that helper always writes 1
            ' to FS_WA.ValMin. Transient factors are all 0 and permanent factors come from the
            ' table.
            Case 71
                ApplyPermanentFactorsToTotalStress = False
                FAC_Perm = 1
                FAC_Live_EH_Min = 0
                FAC_Live_EH_Max = 0
                SetAASHTO_OtherLoads(S, 0, 0)
        End Select
        ' Both permanent helpers write the same ten groups, so exactly one of them decides those
        ' groups.
        If ApplyPermanentFactorsToTotalStress Then
            SetAASHTO_PermanentfactorsToValue(S, FAC_Perm)
        Else
            SetAASHTO_PermanentFactorsTable3_4_1_2and3(S)

        End If
        ' Touches only transient groups, which no earlier write in this method touches, so its
        ' position relative to the permanent and other-load writes does not change the outcome.
        SetAASHTO_TransientLoads(S, FAC_Live_EH_Min, FAC_Live_EH_Max)
        ' Runs last, so nothing in this method overwrites what it assigns.
        If ApplyASCE7CaseFactors Then
            SetASCE7_SpecificCaseFactors(S, LCASE, SetAlternativeGroundWaterForASCE7)
        End If

    End Sub

    ''' <summary>
    ''' Writes VAL to both ValMax and ValMin of the ten permanent groups, so the max/min distinction
    ''' vanishes. VAL 0 switches them all off, which cases 12 and 13 rely on.
    ''' </summary>
    Public Sub SetAASHTO_PermanentfactorsToValue(ByRef S As SoilCodeCase, ByRef VAL As Double)
        With S
            .FS_DeadLoad.ValMax = VAL
            .FS_DeadLoad.ValMin = VAL
            .FS_CR.ValMax = VAL
            .FS_CR.ValMin = VAL
            .FS_DW.ValMax = VAL
            .FS_DW.ValMin = VAL
            .FS_DDRAG.ValMax = VAL
            .FS_DDRAG.ValMin = VAL
            .FS_EH.ValMax = VAL
            .FS_EH.ValMin = VAL
            .FS_EL.ValMax = VAL
            .FS_EL.ValMin = VAL
            .FS_ES.ValMax = VAL
            .FS_ES.ValMin = VAL
            .FS_EV.ValMax = VAL
            .FS_EV.ValMin = VAL
            .FS_PS.ValMax = VAL
            .FS_PS.ValMin = VAL
            .FS_SH.ValMax = VAL
            .FS_SH.ValMin = VAL
        End With
    End Sub

    ''' <summary>
    ''' Fixed max/min pairs for the ten permanent groups; for example, FS_DeadLoad becomes 1.25/0.9.
    ''' CR and DDRAG have ValMin 0, while EL, PS and SH are 1 at both ends.
    ''' </summary>
    Public Sub SetAASHTO_PermanentFactorsTable3_4_1_2and3(ByRef s As SoilCodeCase)
        With s
            'Table 3.4.1-2 
            .FS_DeadLoad.ValMax = 1.25
            .FS_DeadLoad.ValMin = 0.9

            .FS_CR.ValMax = 1
            .FS_CR.ValMin = 0
            .FS_DW.ValMax = 1.5
            .FS_DW.ValMin = 0.65
            .FS_DDRAG.ValMax = 1.4
            .FS_DDRAG.ValMin = 0
            .FS_EH.ValMax = 1.5
            .FS_EH.ValMin = 0.9
            .FS_EL.ValMax = 1
            .FS_EL.ValMin = 1
            .FS_ES.ValMax = 1.5
            .FS_ES.ValMin = 0.75
            .FS_EV.ValMax = 1.95
            .FS_EV.ValMin = 0.9
            .FS_PS.ValMax = 1
            .FS_PS.ValMin = 1
            .FS_SH.ValMax = 1
            .FS_SH.ValMin = 1
        End With
    End Sub

    ''' <summary>
    ''' Writes the same ten groups as the other permanent setters, but splits them. For DeadLoad,
    ''' CR, DW, ES and EV, the unfavorable factor goes to ValMax and the favorable one to ValMin.
    ''' FS_DDRAG.ValMin is fixed at 0, FS_EH takes its own pair, and EL, PS and SH are pinned to 1.
    ''' </summary>
    Public Sub SetAASHTO_PermanentFactorsToValueASCE(ByRef s As SoilCodeCase, ByRef FactorUnfavorable As Double, ByRef FactorFavorable As Double, ByRef EHloadMin As Double, ByRef EHloadMAX As Double)
        With s
            .FS_DeadLoad.ValMax = FactorUnfavorable
            .FS_DeadLoad.ValMin = FactorFavorable
            .FS_CR.ValMax = FactorUnfavorable
            .FS_CR.ValMin = FactorFavorable
            .FS_DW.ValMax = FactorUnfavorable
            .FS_DW.ValMin = FactorFavorable
            .FS_DDRAG.ValMax = FactorUnfavorable
            .FS_DDRAG.ValMin = 0
            .FS_EH.ValMax = EHloadMAX
            .FS_EH.ValMin = EHloadMin
            .FS_EL.ValMax = 1
            .FS_EL.ValMin = 1
            .FS_ES.ValMax = FactorUnfavorable
            .FS_ES.ValMin = FactorFavorable
            .FS_EV.ValMax = FactorUnfavorable
            .FS_EV.ValMin = FactorFavorable
            .FS_PS.ValMax = 1
            .FS_PS.ValMin = 1
            .FS_SH.ValMax = 1
            .FS_SH.ValMin = 1
        End With
    End Sub
    ''' <summary>
    ''' Copies f1max into every ValMax and f1min into every ValMin of the transient groups,
    ''' including SNOW and both crane groups. Callers that want different snow or crane factors must
    ''' write them after this call, as the Canadian methods do.
    ''' </summary>
    Public Sub SetAASHTO_TransientLoads(ByRef s As SoilCodeCase, ByRef f1max As Double, ByRef f1min As Double)
        With s
            .FS_LiveLoad.ValMax = f1max
            .FS_LiveLoad.ValMin = f1min
            .FS_IM.ValMax = f1max
            .FS_IM.ValMin = f1min
            .FS_CE.ValMax = f1max
            .FS_CE.ValMin = f1min
            .FS_BR.ValMax = f1max
            .FS_BR.ValMin = f1min
            .FS_PL.ValMax = f1max
            .FS_PL.ValMin = f1min
            .FS_LS.ValMax = f1max
            .FS_LS.ValMin = f1min
            .FS_WT.ValMax = f1max
            .FS_WV.ValMax = f1max

            .FS_FA_T.ValMax = f1max
            .FS_FA_C.ValMax = f1max
            .FS_FA_L.ValMax = f1max
            .FS_FA_B.ValMax = f1max

            .FS_BT_D.ValMax = f1max
            .FS_MR.ValMax = f1max
            .FS_MR_E.ValMax = f1max
            .FS_TH.ValMax = f1max

            .FS_WT.ValMin = f1min
            .FS_WV.ValMin = f1min

            .FS_FA_T.ValMin = f1min
            .FS_FA_C.ValMin = f1min
            .FS_FA_L.ValMin = f1min
            .FS_FA_B.ValMin = f1min

            .FS_BT_D.ValMin = f1min
            .FS_MR.ValMin = f1min
            .FS_MR_E.ValMin = f1min
            .FS_TH.ValMin = f1min

            .FS_SNOW.ValMax = f1max
            .FS_SNOW.ValMin = f1min

            .FS_CRANE_DL.ValMax = f1max
            .FS_CRANE_DL.ValMin = f1min

            .FS_CRANE_LL.ValMax = f1max
            .FS_CRANE_LL.ValMin = f1min
        End With
    End Sub
    ''' <summary>
    ''' The parameter order is min first. FS_TG.ValMax and FS_WA.ValMin are written as 1 whatever is
    ''' passed, so with (0, 0) those two are the only non-zero values left.
    ''' </summary>
    Public Sub SetAASHTO_OtherLoads(ByRef S As SoilCodeCase, ByRef Fmin As Double, ByRef Fmax As Double)
        With S
            .FS_FR.ValMax = Fmax
            .FS_FR.ValMin = Fmin
            .FS_EQ.ValMax = Fmax
            .FS_EQ.ValMin = Fmin

            .FS_IC.ValMax = Fmax
            .FS_IC.ValMin = Fmin
            .FS_CT.ValMax = Fmax
            .FS_CT.ValMin = Fmin
            .FS_CV.ValMax = Fmax
            .FS_CV.ValMin = Fmin
            .FS_TU.ValMax = Fmax
            .FS_TU.ValMin = Fmin
            .FS_TG.ValMax = 1
            .FS_TG.ValMin = Fmin
            .FS_SE.ValMax = Fmax
            .FS_SE.ValMin = Fmin
            .FS_WA.ValMax = Fmax
            .FS_WA.ValMin = 1
            .FS_WL.ValMax = Fmax
            .FS_WL.ValMin = Fmin
            .FS_WS.ValMax = Fmax
            .FS_WS.ValMin = Fmin
            .FS_BL.ValMax = Fmax
            .FS_BL.ValMin = Fmin
        End With

    End Sub

    ''' <summary>
    ''' Builds the case from named locals that all start at 0. Any LCASE not listed (including 1 to
    ''' 13) therefore gets zero dead, live, snow, wind and earthquake factors, while FACDX 1.5 and
    ''' FACDXfavor 0.9 still apply. After the Select Case, it writes the global multipliers, then
    ''' the permanent groups, the transient groups, and finally per-load overrides.
    ''' </summary>
    Public Sub SetCanadianCaseFactors(ByRef S As SoilCodeCase, ByRef LCASE As Integer)
        Dim ApplyPermanentFactorsToTotalStress As Boolean
        Dim FAC_Perm As Double = 1
        Dim FAC_LiveLoad, FAC_DeadLoad, FAC_DeadLoadNONFAV, FAC_SnowLoad, FAC_WindLoad, FAC_EarthquakeLoad, FAC_SelfContainedCraneLiveLoad, FAC_SelfContainedCraneDeadLoad, FAC_TRUCKCRASHES, FACDX, FACDXfavor As Double

        Dim HasSpecialCranes As Boolean 'there are crane loads

        '<default setup>
        SetAASHTO_OtherLoads(S, 0, 0)
        S.FS_WA.ValMax = 1
        S.FS_WA.ValMin = 1
        S.FS_FR.ValMax = 1
        S.FS_FR.ValMin = 1

        FAC_LiveLoad = 0
        FAC_DeadLoad = 0
        FAC_DeadLoadNONFAV = 0
        FAC_SnowLoad = 0
        FAC_WindLoad = 0
        FAC_EarthquakeLoad = 0
        FAC_SelfContainedCraneLiveLoad = 0
        FAC_SelfContainedCraneDeadLoad = 0
        FAC_TRUCKCRASHES = 0
        ' FACDX and FACDXfavor drive the earth and water multipliers and the final FS_EH pair;
        ' case 0 sets both to 1.
        FACDX = 1.5
        FACDXfavor = 0.9 ' Normally 0.9
        Select Case LCASE
            Case 0
                ApplyPermanentFactorsToTotalStress = True
                FAC_Perm = 1
                SetAASHTO_OtherLoads(S, 1, 1)
                FACDX = 1
                FACDXfavor = 1
            Case 14
                FAC_DeadLoad = 1.4
                FAC_DeadLoadNONFAV = 1.4
            Case 15
                FAC_DeadLoad = 1.25
                FAC_DeadLoadNONFAV = 0.9
                FAC_SnowLoad = 1
                FAC_WindLoad = 0.4
            Case 16
                FAC_DeadLoad = 1.25
                FAC_DeadLoadNONFAV = 0.9
                FAC_LiveLoad = 1
                FAC_WindLoad = 0.4
            Case 17
                FAC_DeadLoad = 1.25
                FAC_DeadLoadNONFAV = 0.9
                FAC_LiveLoad = 0.5
                FAC_SnowLoad = 0.5
                FAC_WindLoad = 1.4
            Case 18
                FAC_DeadLoad = 1
                FAC_DeadLoadNONFAV = 1
                FAC_EarthquakeLoad = 1
                FAC_LiveLoad = 0.5
                FAC_SnowLoad = 0.25
            Case 19
                FAC_DeadLoad = 1.25
                FAC_DeadLoadNONFAV = 0.9
                FAC_SelfContainedCraneLiveLoad = 1.5
                FAC_LiveLoad = 1
                FAC_SelfContainedCraneDeadLoad = 0
                FAC_SnowLoad = 1
                FAC_WindLoad = 0.4
                HasSpecialCranes = True
            Case 20
                FAC_DeadLoad = 1.25
                FAC_DeadLoadNONFAV = 0.9
                FAC_SnowLoad = 1
                FAC_WindLoad = 0.4
                FAC_LiveLoad = 1.5
                FAC_SelfContainedCraneLiveLoad = 1
                FAC_SelfContainedCraneDeadLoad = 0
                FAC_SnowLoad = 1
                FAC_WindLoad = 0.4
                HasSpecialCranes = True
            Case 21
                FAC_DeadLoad = 1.25
                FAC_DeadLoadNONFAV = 0.9
                FAC_LiveLoad = 1
                FAC_SelfContainedCraneLiveLoad = 1
                FAC_LiveLoad = 1
                FAC_SelfContainedCraneDeadLoad = 0
                FAC_SnowLoad = 1.5
                HasSpecialCranes = True
            Case 22
                FAC_DeadLoad = 1.25
                FAC_DeadLoadNONFAV = 0.9
                FAC_LiveLoad = 0.5
                FAC_SnowLoad = 0.5
                FAC_WindLoad = 1.4
                FAC_SelfContainedCraneLiveLoad = 1
                FAC_SelfContainedCraneDeadLoad = 0
                HasSpecialCranes = True
            ' Cranes are marked present only so the crane block below runs. There, FS_CT.ValMax
            ' takes FAC_TRUCKCRASHES (1), while both crane factors stay 0.
            Case 23
                FAC_DeadLoad = 1.25
                FAC_DeadLoadNONFAV = 0.9
                FAC_TRUCKCRASHES = 1
                HasSpecialCranes = True
            Case 24
                FAC_DeadLoad = 1
                FAC_DeadLoadNONFAV = 1
                FAC_EarthquakeLoad = 1
                FAC_SelfContainedCraneLiveLoad = 0.5
                FAC_SelfContainedCraneDeadLoad = 1
                FAC_SnowLoad = 0.25
                HasSpecialCranes = True
        End Select

        If ApplyPermanentFactorsToTotalStress Then
            SetAASHTO_PermanentfactorsToValue(S, FAC_Perm)
        End If
        S.F_DriveEarth = FACDX
        S.FS_DriveAtRest = FACDX
        S.FS_DriveActive = FACDX
        ' F_RES stores the reciprocal of the favorable factor: 1 / 0.9 ≈ 1.111 by default, and 1
        ' in case 0.
        S.F_RES = 1 / FACDXfavor
        S.F_WaterDR = FACDX
        ' Dead and live multipliers are copied from the case locals; F_LVfavor is always 0.
        S.F_LP = FAC_DeadLoad
        S.F_LPfavor = FAC_DeadLoadNONFAV
        S.F_LV = FAC_LiveLoad
        S.F_LVfavor = 0
        ' Set False here, while the CSA S6 method sets these flags True.
        S.UseCustomFS_DriveActive = False
        S.UseCustomFS_DriveAtRest = False
        S.UseGlobalMultiplierInParatie = True
        With S ' loads
            ' FS_DeadLoad, FS_DW and FS_DDRAG.ValMax follow FAC_DeadLoad. Case 16, for example,
            ' gives dead load 1.25/0.9 and DDRAG 1.25/0.
            .FS_DeadLoad.ValMax = FAC_DeadLoad
            .FS_DeadLoad.ValMin = FAC_DeadLoadNONFAV
            .FS_CR.ValMax = 1
            .FS_CR.ValMin = 0
            .FS_DW.ValMax = FAC_DeadLoad
            .FS_DW.ValMin = FAC_DeadLoadNONFAV
            .FS_DDRAG.ValMax = FAC_DeadLoad
            .FS_DDRAG.ValMin = 0
            .FS_EH.ValMax = 1.5
            .FS_EH.ValMin = 0.9
            .FS_EL.ValMax = 1
            .FS_EL.ValMin = 1
            .FS_ES.ValMax = 1.5
            .FS_ES.ValMin = 0.9
            .FS_EV.ValMax = 1.5
            .FS_EV.ValMin = 0.9
            .FS_PS.ValMax = 1
            .FS_PS.ValMin = 1
            .FS_SH.ValMax = 1
            .FS_SH.ValMin = 1
        End With
        ' The live factor goes to every transient ValMax with ValMin 0. This also writes
        ' FAC_LiveLoad into FS_SNOW and both crane groups. Snow is replaced just below; the crane
        ' groups are replaced only when cranes are present, so case 16 leaves FS_CRANE_LL.ValMax
        ' at 1.
        SetAASHTO_TransientLoads(S, FAC_LiveLoad, 0)
        S.FS_EQ.ValMax = FAC_EarthquakeLoad
        S.FS_EQ.ValMin = 0
        ' Must follow SetAASHTO_TransientLoads, which wrote the live factor into FS_SNOW.
        S.FS_SNOW.ValMax = FAC_SnowLoad
        S.FS_SNOW.ValMin = 0
        ' The wind factor goes to both FS_WL and FS_WS.
        S.FS_WL.ValMax = FAC_WindLoad
        S.FS_WL.ValMin = 0
        S.FS_WS.ValMax = FAC_WindLoad
        S.FS_WS.ValMin = 0
        'Normal Load Case Load Factors For Wall
        S.FS_EH.ValMax = FACDX
        S.FS_EH.ValMin = FACDXfavor


        ' Only cases 19 to 24 set the flag. This block replaces the crane factors written by the
        ' transient call and sets FS_CT from FAC_TRUCKCRASHES, which is non-zero only in case 23.
        If HasSpecialCranes Then
            S.FS_CRANE_DL.ValMax = FAC_SelfContainedCraneDeadLoad
            S.FS_CRANE_DL.ValMin = 0
            S.FS_CRANE_LL.ValMax = FAC_SelfContainedCraneLiveLoad
            S.FS_CRANE_LL.ValMin = 0
            S.FS_CT.ValMax = FAC_TRUCKCRASHES
            S.FS_CT.ValMin = 0
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as SetCanadianCaseFactors, with extra wall multipliers F1 to F4,
    ''' Fn_sh, FL1, and ice and collision factors. Unlisted LCASE values keep the defaults: zero
    ''' dead, live, snow and wind factors, F3 1.25/0.9, F1 1.35, F2 1.1 and F4 1.5.
    ''' </summary>
    Public Sub SetCanadianCSA_S6_19_CaseFactors(ByRef S As SoilCodeCase, ByRef LCASE As Integer)
        Dim ApplyPermanentFactorsToTotalStress As Boolean
        Dim FAC_Perm As Double = 1
        Dim FAC_LiveLoad, Fac_DeadLoad, Fac_DeadLoadFav, FAC_SnowLoad, FAC_WindLoad, FAC_EarthquakeLoad, FAC_SelfContainedCraneLiveLoad, FAC_SelfContainedCraneDeadLoad, FAC_TRUCKCRASHES, F3, F3FAV As Double

        Dim HasSpecialCranes As Boolean 'there are crane loads

        Dim F1 As Double
        Dim F2 As Double
        Dim Fn_sh As Double
        Dim F4 As Double
        Dim FL1 As Double
        Dim FAC_ICeforces As Double
        Dim FAC_VehicleCollision As Double

        '<default setup>
        SetAASHTO_OtherLoads(S, 0, 0)
        S.FS_WA.ValMax = 1
        S.FS_WA.ValMin = 1
        S.FS_FR.ValMax = 1
        S.FS_FR.ValMin = 1

        FAC_LiveLoad = 0
        Fac_DeadLoad = 0
        Fac_DeadLoadFav = 0
        FAC_SnowLoad = 0
        FAC_WindLoad = 0
        FAC_EarthquakeLoad = 0
        FAC_SelfContainedCraneLiveLoad = 0
        FAC_SelfContainedCraneDeadLoad = 0
        FAC_TRUCKCRASHES = 0
        ' Defaults apply unless a case overrides them. F3/F3FAV drive the at-rest, active and
        ' resistance multipliers and the final FS_EH pair; F1 drives the earth multiplier, F2 the
        ' water multiplier, and F4 FS_DW.ValMax.
        F3 = 1.25
        F3FAV = 0.9
        F1 = 1.35
        F2 = 1.1
        Fn_sh = 0
        F4 = 1.5
        FL1 = 0
        FAC_ICeforces = 0
        FAC_VehicleCollision = 0

        Select Case LCASE
            Case 0
                ApplyPermanentFactorsToTotalStress = True
                FAC_Perm = 1
                SetAASHTO_OtherLoads(S, 1, 1)
                F3 = 1
                F3FAV = 1
                F2 = 1
                F1 = 1.35
            Case 1
                FAC_LiveLoad = 1.7
                Fac_DeadLoad = 1.4
                Fac_DeadLoadFav = 1.4
            Case 2
                FAC_LiveLoad = 1.6
                Fac_DeadLoad = 1.25
                Fac_DeadLoadFav = 0.9
                FAC_SnowLoad = 1
                ' Fn_sh feeds FS_CR.ValMax and both ends of FS_SH. Case 2 gives 1.15; cases that
                ' leave it unset give 0, which makes FS_SH 0/0.
                Fn_sh = 1.15
            Case 3
                FAC_LiveLoad = 1.4
                Fac_DeadLoad = 1.25
                Fac_DeadLoadFav = 0.9
                FAC_WindLoad = 0.45
                Fn_sh = 1
            Case 4
                FAC_LiveLoad = 1.4
                Fac_DeadLoad = 1.25
                Fac_DeadLoadFav = 0.9
                FAC_WindLoad = 1.4
                Fn_sh = 1.25
            ' F4 lowers FS_DW.ValMax to 1.25, and F3FAV 1 makes F_RES exactly 1.
            Case 5
                FAC_LiveLoad = 1.4
                Fac_DeadLoad = 1.25
                F4 = 1.25
                Fac_DeadLoadFav = 0.9
                FAC_WindLoad = 1.4
                Fn_sh = 1.25
                FAC_EarthquakeLoad = 1
                F3FAV = 1
            Case 6
                FAC_LiveLoad = 0
                Fac_DeadLoad = 1.25
                Fac_DeadLoadFav = 0.9
                FAC_WindLoad = 0
                Fn_sh = 0
                ' FL1 becomes both FS_WA.ValMax and FS_IC.ValMax; only this case makes it
                ' non-zero.
                FL1 = 1.3
            Case 7
                FAC_LiveLoad = 0
                Fac_DeadLoad = 1.25
                Fac_DeadLoadFav = 0.9
                FAC_WindLoad = 0
                Fn_sh = 0
                ' Feeds only FS_ICA.ValMax, which no other method here writes.
                FAC_ICeforces = 1.3
            Case 8
                FAC_LiveLoad = 0.5
                Fac_DeadLoad = 1.25
                Fac_DeadLoadFav = 0.9
                FAC_WindLoad = 0
                Fn_sh = 0
                FL1 = 0
                ' Goes to both FS_CT.ValMax and FS_CV.ValMax.
                FAC_VehicleCollision = 1
            Case 9
                FAC_LiveLoad = 0
                Fac_DeadLoad = 1.35
                Fac_DeadLoadFav = 0.9
                FAC_WindLoad = 0
                Fn_sh = 0
                FL1 = 0
                FAC_VehicleCollision = 0
        End Select

        If ApplyPermanentFactorsToTotalStress Then
            SetAASHTO_PermanentfactorsToValue(S, FAC_Perm)
        End If
        S.F_DriveEarth = F1
        S.FS_DriveAtRest = F3
        S.FS_DriveActive = F3
        ' Reciprocal of F3FAV: 1 / 0.9 ≈ 1.111 by default, and 1 in cases 0 and 5.
        S.F_RES = 1 / F3FAV
        S.F_WaterDR = F2
        S.F_LP = Fac_DeadLoad
        S.F_LPfavor = Fac_DeadLoadFav
        S.F_LV = FAC_LiveLoad
        S.F_LVfavor = 0
        ' Set True here, unlike SetCanadianCaseFactors, which sets both flags False.
        S.UseCustomFS_DriveActive = True
        S.UseCustomFS_DriveAtRest = True
        S.UseGlobalMultiplierInParatie = True

        With S ' loads
            .FS_DeadLoad.ValMax = Fac_DeadLoad
            .FS_DeadLoad.ValMin = Fac_DeadLoadFav
            .FS_CR.ValMax = Fn_sh
            .FS_CR.ValMin = 0
            ' FS_DW.ValMax comes from F4 (1.5, or 1.25 in case 5), while its ValMin follows the
            ' favorable dead factor.
            .FS_DW.ValMax = F4
            .FS_DW.ValMin = Fac_DeadLoadFav
            .FS_DDRAG.ValMax = 1.25
            .FS_DDRAG.ValMin = 0
            .FS_EH.ValMax = 1.25
            .FS_EH.ValMin = 0.8
            .FS_EL.ValMax = 1
            .FS_EL.ValMin = 1
            .FS_ES.ValMax = 1.25
            .FS_ES.ValMin = 0.8
            .FS_EV.ValMax = 1.25
            .FS_EV.ValMin = 0.8
            ' FS_PS gets the pair 1.05/0.95 here, whereas the other permanent setters shown use
            ' 1/1 or one flat value.
            .FS_PS.ValMax = 1.05
            .FS_PS.ValMin = 0.95
            .FS_SH.ValMax = Fn_sh
            .FS_SH.ValMin = Fn_sh
        End With
        SetAASHTO_TransientLoads(S, FAC_LiveLoad, 0)
        S.FS_EQ.ValMax = FAC_EarthquakeLoad
        S.FS_EQ.ValMin = 0
        S.FS_SNOW.ValMax = FAC_SnowLoad
        S.FS_SNOW.ValMin = 0

        ' FS_WL is forced to 0 in every case, so wind acts only through FS_WS.
        S.FS_WL.ValMax = 0
        S.FS_WL.ValMin = 0
        S.FS_WS.ValMax = FAC_WindLoad
        S.FS_WS.ValMin = 0
        'Normal Load Case Load Factors For Wall
        S.FS_EH.ValMax = F3
        S.FS_EH.ValMin = F3FAV
        ' Only ValMax is written for WA, IC, ICA, CT and CV. FS_WA.ValMin keeps the 1 from the
        ' default setup, so FS_WA ends at 0/1, or 1.3/1 in case 6.
        S.FS_WA.ValMax = FL1
        S.FS_IC.ValMax = FL1
        S.FS_ICA.ValMax = FAC_ICeforces
        S.FS_CT.ValMax = FAC_VehicleCollision
        S.FS_CV.ValMax = FAC_VehicleCollision

        If HasSpecialCranes Then
            S.FS_CRANE_DL.ValMax = FAC_SelfContainedCraneDeadLoad
            S.FS_CRANE_DL.ValMin = 0
            S.FS_CRANE_LL.ValMax = FAC_SelfContainedCraneLiveLoad
            S.FS_CRANE_LL.ValMin = 0
            S.FS_CT.ValMax = FAC_TRUCKCRASHES
            S.FS_CT.ValMin = 0
        End If
    End Sub

    ''' <summary>
    ''' Fills slope, bearing, sliding, anchor and reinforcement factors for level 0, 1 or 2. Any
    ''' other value leaves those fields as they were but still reaches the seismic step and the
    ''' F_BearingMSE copy. Slope, bearing, sliding and anchor fields store the reciprocal of the
    ''' listed number, while reinforcement factors are stored as given.
    ''' </summary>
    Public Sub SetCanadianCSA_S6_19_GeotechResistance(ByRef s As SoilCodeCase, ByRef DEG_UNDERSTANDING As Integer, Optional AddSeismic As Boolean = False)
        Select Case DEG_UNDERSTANDING
            Case 0
                ' Higher levels list larger numbers, so the stored reciprocals shrink: F_Bearing
                ' is 1 / 0.45 ≈ 2.222, 2.0 and 1.667 for levels 0 to 2.
                s.FS_SlopeMinRequired_0General = 1 / 0.6
                s.FS_SlopeMinRequired_1Excavate = 1 / 0.7
                s.FS_SlopeMinRequired_2Temporary = 1 / 0.7
                s.FS_SlopeMinRequired_3Permanent = 1 / 0.6
                s.FS_SlopeMinRequired_4ExtremeEQK = 1 / 0.8
                s.FS_SlopeMinRequired_5ExtremeWater = 1 / 0.8

                s.F_Bearing = 1 / 0.45
                s.F_Sliding = 1 / 0.7
                s.F_ANCH_P = 1 / 0.35
                s.F_ANCH_T = 1 / 0.35

                s.FS_SteelStrip_Static = 0.65
                s.FS_SteelGrid_Static = 0.55
                s.FS_Geosynthetics_Static = 0.8
                ' Earthquake reinforcement factors are the static ones plus 0.2, so 0.65 becomes
                ' 0.85.
                s.FS_SteelStrip_Eq = s.FS_SteelStrip_Static + 0.2
                s.FS_SteelGrid_Eq = s.FS_SteelGrid_Static + 0.2
                s.FS_Geosynthetics_Eq = s.FS_Geosynthetics_Static + 0.2

                s.UseSoilReinf_FS_GEO = True
                s.FS_SoilReinforcementGeo = 0.8
                s.FS_SoilReinforcementGeo_EQ = 1
                ' Each listed level resets F_RES to 1, replacing what the case-factor methods put
                ' there (1 / F3FAV for CSA S6), so the calling order decides which value survives.
                s.F_RES = 1
            Case 1
                s.FS_SlopeMinRequired_0General = 1 / 0.65
                s.FS_SlopeMinRequired_1Excavate = 1 / 0.75
                s.FS_SlopeMinRequired_2Temporary = 1 / 0.75
                s.FS_SlopeMinRequired_3Permanent = 1 / 0.65
                s.FS_SlopeMinRequired_4ExtremeEQK = 1 / 0.85
                s.FS_SlopeMinRequired_5ExtremeWater = 1 / 0.85

                s.F_Bearing = 1 / 0.5
                s.F_Sliding = 1 / 0.8
                s.F_ANCH_P = 1 / 0.4
                s.F_ANCH_T = 1 / 0.4

                s.FS_SteelStrip_Static = 0.7
                s.FS_Geosynthetics_Static = 0.8
                s.FS_SteelGrid_Static = 0.6
                s.FS_SteelStrip_Eq = s.FS_SteelStrip_Static + 0.2
                s.FS_SteelGrid_Eq = s.FS_SteelGrid_Static + 0.2
                s.FS_Geosynthetics_Eq = s.FS_Geosynthetics_Static + 0.2


                s.UseSoilReinf_FS_GEO = True
                s.FS_SoilReinforcementGeo = 0.85
                s.FS_SoilReinforcementGeo_EQ = 1
                s.F_RES = 1
            Case 2
                s.FS_SlopeMinRequired_0General = 1 / 0.7
                s.FS_SlopeMinRequired_1Excavate = 1 / 0.8
                s.FS_SlopeMinRequired_2Temporary = 1 / 0.8
                s.FS_SlopeMinRequired_3Permanent = 1 / 0.7
                s.FS_SlopeMinRequired_4ExtremeEQK = 1 / 0.9
                s.FS_SlopeMinRequired_5ExtremeWater = 1 / 0.9

                s.F_Bearing = 1 / 0.6
                s.F_Sliding = 1 / 0.95
                s.F_ANCH_P = 1 / 0.5
                s.F_ANCH_T = 1 / 0.5

                s.FS_SteelStrip_Static = 0.65
                s.FS_Geosynthetics_Static = 0.8
                ' Level 2 reuses the strip value for grids, so both are 0.65 and both earthquake
                ' values are 0.85.
                s.FS_SteelGrid_Static = s.FS_SteelStrip_Static
                s.FS_SteelStrip_Eq = s.FS_SteelStrip_Static + 0.2
                s.FS_SteelGrid_Eq = s.FS_SteelGrid_Static + 0.2
                s.FS_Geosynthetics_Eq = s.FS_Geosynthetics_Static + 0.2


                s.UseSoilReinf_FS_GEO = True
                s.FS_SoilReinforcementGeo = 0.9
                s.FS_SoilReinforcementGeo_EQ = 1
                s.F_RES = 1


        End Select
        ' Turns each factor back into its listed number, adds 0.2, caps the sum at 1 and inverts
        ' again. Level 0 bearing goes 0.45 → 0.65, so F_Bearing ≈ 1.538. Level 2 sliding goes 0.95
        ' → 1.15, capped to 1, so F_Sliding is 1.
        If AddSeismic Then
            s.F_Bearing = 1 / Math.Min(1 / s.F_Bearing + 0.2, 1)
            s.F_Sliding = 1 / Math.Min(1 / s.F_Sliding + 0.2, 1)
            s.F_ANCH_P = 1 / Math.Min(1 / s.F_ANCH_P + 0.2, 1)
            s.F_ANCH_T = 1 / Math.Min(1 / s.F_ANCH_T + 0.2, 1)
        End If
        ' Copied after the seismic step, so F_BearingMSE includes the seismic change when
        ' AddSeismic is True.
        s.F_BearingMSE = s.F_Bearing
    End Sub


End Module
