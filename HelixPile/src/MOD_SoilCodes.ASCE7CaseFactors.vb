' Overwrites the load and resistance factor fields of a SoilCodeCase for one numbered ASCE 7 load
' case, then applies the pile group factors that every case shares. The Select Case on LCASE sets
' factor pairs through SetValues on the case's FS_ members, and in some branches calls the shared
' helpers SetAASHTO_PermanentFactorsToValueASCE and SetAASHTO_TransientLoads first, so later lines
' in the same branch can override what those helpers set. Fields a branch does not assign keep
' whatever the caller left in s, so the result depends on the state s had before the call. The
' closing group-factor step reads IsService, which only case 61 sets here.
Partial Module MOD_SoilCodes


    ''' <summary>
    ''' s is passed ByRef so that, if SoilCodeCase is a structure, the assignments reach the
    ''' caller's copy. LCASE is also ByRef but is only read. SetAlternativeGroundWater only has an
    ''' effect in the branches that test it: cases 35 to 43 and case 61.
    ''' </summary>
    Public Sub SetASCE7_SpecificCaseFactors(ByRef s As SoilCodeCase, ByRef LCASE As Integer, SetAlternativeGroundWater As Boolean)

        'select case load cases

        Select Case LCASE
            Case 35
                '7-A-1-a-1  'STRENGTH-I-a:  (1.4D,1.4E,1.5LS)
                s.FS_WL.SetValues(0, 0)
                s.FS_WS.SetValues(0, 0)
                s.FS_IC.SetValues(0.2, 0)
                s.FS_SNOW.SetValues(0.3, 0)
                s.FS_EH.SetValues(1.6, 0.9)
                s.FS_DeadLoad.SetValues(1.2, 0.9)
                ' When true, the water factors F_WaterDR and F_WaterRES and both FS_WA values are
                ' forced to 1. This replaces any FS_WA pair set earlier in the same branch.
                If SetAlternativeGroundWater = True Then
                    s.F_WaterDR = 1
                    s.F_WaterRES = 1
                    s.FS_WA.SetValues(1, 1)
                End If

            ' Unlike case 35, this branch does not assign FS_IC, so the ice factor keeps whatever
            ' value s already held.
            Case 36
                '7-A-1-a-1   'STRENGTH-I-b:  (1.4D,1.4E,1.95W,1.95LS)
                s.FS_WL.SetValues(0.5, 0)
                s.FS_WS.SetValues(0.5, 0)
                s.FS_EH.SetValues(1.6, 0.9)
                s.FS_DeadLoad.SetValues(1.2, 0.9)
                s.FS_SNOW.SetValues(1, 0)
                If SetAlternativeGroundWater = True Then
                    s.F_WaterDR = 1
                    s.F_WaterRES = 1
                    s.FS_WA.SetValues(1, 1)
                End If

            Case 37

                '7-A-1-a-2   'STRENGTH-II:  (1.1D,1.1E,1.5FF, 0.4WV)
                SetAASHTO_PermanentFactorsToValueASCE(s, 1.2, 0.9, 0.9, 1.6)
                ' FS_DeadLoad.ValMax is read before FS_DeadLoad.SetValues further down this
                ' branch, so FS_WA takes the dead-load value left by the helper call above, not
                ' the 1.2 set later. If the alternative ground water flag is on, FS_WA is then
                ' overwritten with (1, 1).
                s.FS_WA.SetValues(s.FS_DeadLoad.ValMax, 1)
                s.FS_WL.SetValues(1, 0)
                s.FS_WS.SetValues(1, 0)
                s.FS_IC.SetValues(1, 0)
                s.FS_SNOW.SetValues(0.3, 0)
                s.FS_EH.SetValues(1.6, 0.9)
                ' This resets the dead load pair after the helper call, so the value the helper
                ' gave FS_DeadLoad only survives in FS_WA.
                s.FS_DeadLoad.SetValues(1.2, 0.9)
                If SetAlternativeGroundWater = True Then
                    s.F_WaterDR = 1
                    s.F_WaterRES = 1
                    s.FS_WA.SetValues(1, 1)
                End If
                ' Setting HasFloodFactor marks the coastal and noncoastal flood pairs as active
                ' for this case. Cases 37 to 40 give them 2 and 1.
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(2, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(1, 0)

            ' Same steps as case 37, except the helper is called with 0.9 as its first value and
            ' the dead load is reset to (0.9, 0.9). In this branch, FS_WA copies the dead load
            ' maximum left by the helper.
            Case 38

                '7-A-1-a-2   'STRENGTH-IV-a:  (1.1D, 1.1E, 0.4WV)
                SetAASHTO_PermanentFactorsToValueASCE(s, 0.9, 0.9, 0.9, 1.6)
                s.FS_WA.SetValues(s.FS_DeadLoad.ValMax, 1)
                s.FS_WL.SetValues(1, 0)
                s.FS_WS.SetValues(1, 0)
                s.FS_IC.SetValues(1, 0)
                s.FS_SNOW.SetValues(1, 0)
                s.FS_EH.SetValues(1.6, 0.9)
                s.FS_DeadLoad.SetValues(0.9, 0.9)
                If SetAlternativeGroundWater = True Then
                    s.F_WaterDR = 1
                    s.F_WaterRES = 1
                    s.FS_WA.SetValues(1, 1)
                End If

                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(2, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(1, 0)

            ' Here the flood factors are set before the wind and snow pairs. The order does not
            ' matter because each SetValues targets a different field.
            Case 39
                '7-A-1-a-2   'STRENGTH-IV-b:  (1.1D, 1.1E, 0.4WV, 1.95W, 1.95LS)
                SetAASHTO_PermanentFactorsToValueASCE(s, 1.2, 0.9, 0.9, 1.6)
                s.FS_WA.SetValues(s.FS_DeadLoad.ValMax, 1)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(2, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(1, 0)
                s.FS_WL.SetValues(1, 0)
                s.FS_WS.SetValues(1, 0)
                s.FS_SNOW.SetValues(0.3, 0)
                s.FS_EH.SetValues(1.6, 0.9)
                s.FS_DeadLoad.SetValues(1.2, 0.9)
                If SetAlternativeGroundWater = True Then
                    s.F_WaterDR = 1
                    s.F_WaterRES = 1
                    s.FS_WA.SetValues(1, 1)
                End If

            ' This branch does not assign FS_IC, so ice keeps its prior value, as in case 36.
            Case 40
                '7-A-1-a-2   'STRENGTH-V-a:  (1.1D, 1.1E,0.4WV,0.7W) 
                SetAASHTO_PermanentFactorsToValueASCE(s, 0.9, 0.9, 0.9, 1.6)
                s.FS_WA.SetValues(s.FS_DeadLoad.ValMax, 1)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(2, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(1, 0)
                s.FS_WL.SetValues(1, 0)
                s.FS_WS.SetValues(1, 0)
                s.FS_SNOW.SetValues(0.3, 0)
                s.FS_EH.SetValues(1.6, 0.9)
                s.FS_DeadLoad.SetValues(0.9, 0.9)
                If SetAlternativeGroundWater = True Then
                    s.F_WaterDR = 1
                    s.F_WaterRES = 1
                    s.FS_WA.SetValues(1, 1)
                End If

            Case 41
                '7-A-1-a-2   'STRENGTH-V-b:  (1.1D, 1.1E, 0.4WV, 0.7W, 1.95LS)
                SetAASHTO_PermanentFactorsToValueASCE(s, 1.2, 0.9, 0.9, 1.6)
                s.FS_WL.SetValues(0, 0)
                s.FS_WS.SetValues(0, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_SNOW.SetValues(0.15, 0)
                s.FS_EH.SetValues(1.6, 0.9)
                s.FS_DeadLoad.SetValues(1.2, 0.9)
                ' Cases 41 and 42 set both the FS_EQ pair and the scalar F_EQ to 1, so the
                ' earthquake load is active in these strength cases.
                s.FS_EQ.SetValues(1, 0)
                s.F_EQ = 1
                If SetAlternativeGroundWater = True Then
                    s.F_WaterDR = 1
                    s.F_WaterRES = 1
                    s.FS_WA.SetValues(1, 1)
                End If
            ' This branch differs from case 41 mainly by the ice factor of 0.2, the snow factor of
            ' 0.3 and the dead load pair of (0.9, 0.9).
            Case 42
                ' 7-A-1-a-3   'EXTREME-I-a:  (1.25D, 1.25E, 0.5LL,0.4WV)
                SetAASHTO_PermanentFactorsToValueASCE(s, 1.2, 0.9, 0.9, 1.6)
                s.FS_WL.SetValues(0, 0)
                s.FS_WS.SetValues(0, 0)
                s.FS_IC.SetValues(0.2, 0)
                s.FS_SNOW.SetValues(0.3, 0)
                s.FS_EH.SetValues(1.6, 0.9)
                s.FS_DeadLoad.SetValues(0.9, 0.9)
                s.FS_EQ.SetValues(1, 0)
                s.F_EQ = 1
                If SetAlternativeGroundWater = True Then
                    s.F_WaterDR = 1
                    s.F_WaterRES = 1
                    s.FS_WA.SetValues(1, 1)
                End If
            Case 43
                ' 7-A-1-a-3   'EXTREME-I-b:  (1.25D, 1.25E, 0.5LL,0.4WV, 1.95W)
                SetAASHTO_PermanentFactorsToValueASCE(s, 1.2, 0.9, 0.9, 1.6)
                ' The helper is called before the individual wind, ice and snow pairs, so any of
                ' those fields it sets are replaced by the explicit values that follow.
                SetAASHTO_TransientLoads(s, 0.5, 0)
                s.FS_WL.SetValues(0, 0)
                s.FS_WS.SetValues(0, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_SNOW.SetValues(0.15, 0)
                s.FS_CT.SetValues(1, 0)
                s.FS_CV.SetValues(1, 0)
                s.FS_EH.SetValues(1.6, 0.9)
                ' FS_DriveActive is a single value, not a pair. Only cases 43 and 61 assign it, so
                ' every other case keeps the caller's value.
                s.FS_DriveActive = 1.6
                s.FS_DeadLoad.SetValues(1.2, 0.9)
                If SetAlternativeGroundWater = True Then
                    s.F_WaterDR = 1
                    s.F_WaterRES = 1
                    s.FS_WA.SetValues(1, 1)
                End If

            Case 44
                '7-A-1-b-1   'SERVICE-I: (1-0.0D, 1-0.3E, 1-0SNOW,1-0.3WL, 1-0.3WS, 1-0IC, 1-0OT, 1-0CT, 1-0CV, 1-0WV, 0.8EQ,) 
                'min factors ==> 1-0.0            
                SetAASHTO_TransientLoads(s, 0, 0)
                s.FS_EQ.SetValues(0, 0)
                s.FS_SNOW.SetValues(0, 0)
                s.FS_WL.SetValues(0, 0)
                s.FS_WS.SetValues(0, 0)
                s.FS_IC.SetValues(0, 0)
                ' FS_SNOW was already zeroed above. Assigning it again to (0, 0) leaves the result
                ' unchanged.
                s.FS_SNOW.SetValues(0, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(0, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
                ' Rounding to three decimals gives F_RES = 1.667. The same value comes from
                ' Math.Round(5 / 3, 3) in cases 53 and 55.
                s.F_RES = Math.Round((1.66666666666667), 3)
                ' Only the ValMin side of FS_EH receives the resistance value. ValMax keeps
                ' whatever was set before.
                s.FS_EH.ValMin = s.F_RES
            Case 45
                '7-B  Waterfront Structures (Seismic)

                '1, e, LS-1, LS-2, W, Lu) 

                SetAASHTO_TransientLoads(s, 0, 0)
                s.FS_EQ.SetValues(0, 0)
                s.FS_SNOW.SetValues(0, 0)
                s.FS_WL.SetValues(0, 0)
                s.FS_WS.SetValues(0, 0)
                ' Cases 45 and 47 do not set F_RES or FS_EH.ValMin. Those fields keep the caller's
                ' values for these two cases.
                s.FS_IC.SetValues(0.7, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(0, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
            Case 46
                '7-B Waterfront Structures (Seismic)

                '1, e, LS-1, LS-2, W, Lu) 

                SetAASHTO_TransientLoads(s, 1, 0)
                s.FS_EQ.SetValues(0, 0)
                s.FS_SNOW.SetValues(0, 0)
                s.FS_WL.SetValues(0, 0)
                s.FS_WS.SetValues(0, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(0, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
                s.F_RES = Math.Round((1.66666666666667), 3)
                s.FS_EH.ValMin = s.F_RES
            Case 47
                '7-B  Waterfront Structures (Seismic)

                '1, e, LS-1, LS-2, W, Lu) 

                SetAASHTO_TransientLoads(s, 1, 0)
                s.FS_EQ.SetValues(0, 0)
                s.FS_SNOW.SetValues(0, 0)
                s.FS_WL.SetValues(0, 0)
                s.FS_WS.SetValues(0, 0)
                s.FS_IC.SetValues(0.7, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(0, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
            Case 48
                '7-B  Waterfront Structures (Seismic)

                '1, e, LS-1, LS-2, W, Lu) 

                SetAASHTO_TransientLoads(s, 0.7, 0)
                s.FS_EQ.SetValues(0, 0)
                s.FS_SNOW.SetValues(0.7, 0)
                s.FS_WL.SetValues(0, 0)
                s.FS_WS.SetValues(0, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(0, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
                s.F_RES = Math.Round((1.66666666666667), 3)
                s.FS_EH.ValMin = s.F_RES
            Case 49
                ' Case 49 puts 0.7 on snow, wind and ice together. It does not set F_RES, so the
                ' FS_EH.ValMin of s is left as it was.
                SetAASHTO_TransientLoads(s, 0, 0)
                s.FS_EQ.SetValues(0, 0)
                s.FS_SNOW.SetValues(0.7, 0)
                s.FS_WL.SetValues(0.7, 0)
                s.FS_WS.SetValues(0.7, 0)
                s.FS_IC.SetValues(0.7, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(0, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
            Case 50
                ' 7-A-1-a-3   'EXTREME-I-b:  (1.25D, 1.25E, 0.5LL,0.4WV, 1.95W)
                SetAASHTO_TransientLoads(s, 0.75, 0)
                s.FS_EQ.SetValues(0, 0)
                ' The product is written inline: 0.7 × 0.75 = 0.525, the same number case 59 uses
                ' for FS_EQ.
                s.FS_SNOW.SetValues(0.7 * 0.75, 0)
                s.FS_WL.SetValues(0, 0)
                s.FS_WS.SetValues(0, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(0, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
                s.F_RES = Math.Round((1.66666666666667), 3)
                s.FS_EH.ValMin = s.F_RES
            ' Cases 51 and 52 share their wind values of 0.6. Case 52 adds WV = 1 and active flood
            ' factors but leaves F_RES alone.
            Case 51
                ' 7-A-1-a-3   'EXTREME-I-b:  (1.25D, 1.25E, 0.5LL,0.4WV, 1.95W)
                SetAASHTO_TransientLoads(s, 0, 0)
                s.FS_EQ.SetValues(0, 0)
                s.FS_SNOW.SetValues(0, 0)
                s.FS_WL.SetValues(0.6, 0)
                s.FS_WS.SetValues(0.6, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(0, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
                s.F_RES = Math.Round((1.66666666666667), 3)
                s.FS_EH.ValMin = s.F_RES
            Case 52
                ' 7-A-1-a-3   'EXTREME-I-b:  (1.25D, 1.25E, 0.5LL,0.4WV, 1.95W)
                SetAASHTO_TransientLoads(s, 0, 0)
                s.FS_EQ.SetValues(0, 0)
                s.FS_SNOW.SetValues(0, 0)
                s.FS_WL.SetValues(0.6, 0)
                s.FS_WS.SetValues(0.6, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(1, 0)
                s.HasFloodFactor = True
                ' The coastal factor of 1.5 is twice the noncoastal 0.75. The same pair appears in
                ' cases 54 and 56.
                s.FS_FLOOD_COASTAL.SetValues(1.5, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0.75, 0)

            Case 53
                SetAASHTO_TransientLoads(s, 0.75, 0)
                s.FS_EQ.SetValues(0, 0)
                s.FS_SNOW.SetValues(0.7 * 0.75, 0)
                ' 0.6 × 0.75 = 0.45 for both wind pairs, and snow is 0.525 as in case 50.
                s.FS_WL.SetValues(0.6 * 0.75, 0)
                s.FS_WS.SetValues(0.6 * 0.75, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(0, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
                ' 5 / 3 rounded to three places is 1.667, which matches the literal used in the
                ' other service branches.
                s.F_RES = Math.Round((5 / 3), 3)
                s.FS_EH.ValMin = s.F_RES

            Case 54
                ' 7-A-1-a-3   'EXTREME-I-b:  (1.25D, 1.25E, 0.5LL,0.4WV, 1.95W)
                SetAASHTO_TransientLoads(s, 0.75, 0)
                s.FS_EQ.SetValues(0, 0)
                s.FS_SNOW.SetValues(0.7 * 0.75, 0)
                s.FS_WL.SetValues(0.6 * 0.75, 0)
                s.FS_WS.SetValues(0.6 * 0.75, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(0, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
                ' The flood fields were zeroed just above and are set again here, so the final
                ' values are coastal 1.5 and noncoastal 0.75 with HasFloodFactor true.
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(1.5, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0.75, 0)
            Case 55
                'scour service limit state
                SetAASHTO_TransientLoads(s, 0, 0)
                ' Cases 55, 56, 57 and 60 set dead load and EV to the equal pair (0.6, 0.6). Both
                ' sides of each pair therefore carry 0.6, whichever slot a caller reads.
                s.FS_DeadLoad.SetValues(0.6, 0.6)
                s.FS_EV.SetValues(0.6, 0.6)
                s.FS_EQ.SetValues(0, 0)
                s.FS_SNOW.SetValues(0, 0)
                s.FS_WL.SetValues(0.6, 0)
                s.FS_WS.SetValues(0.6, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(1, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
                s.F_RES = Math.Round((5 / 3), 3)
                s.FS_EH.ValMin = s.F_RES

            ' Same as case 55 except the flood factors are active at 1.5 and 0.75 and F_RES is not
            ' assigned.
            Case 56
                SetAASHTO_TransientLoads(s, 0, 0)
                s.FS_DeadLoad.SetValues(0.6, 0.6)
                s.FS_EV.SetValues(0.6, 0.6)
                s.FS_EQ.SetValues(0, 0)
                s.FS_SNOW.SetValues(0, 0)
                s.FS_WL.SetValues(0.6, 0)
                s.FS_WS.SetValues(0.6, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(1, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(1.5, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0.75, 0)


            ' Same as case 56 with wind and ice at 0.7 and flood factors zero.
            Case 57
                SetAASHTO_TransientLoads(s, 0, 0)
                s.FS_DeadLoad.SetValues(0.6, 0.6)
                s.FS_EV.SetValues(0.6, 0.6)
                s.FS_EQ.SetValues(0, 0)
                s.FS_SNOW.SetValues(0, 0)
                s.FS_WL.SetValues(0.7, 0)
                s.FS_WS.SetValues(0.7, 0)
                s.FS_IC.SetValues(0.7, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(1, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
            Case 58
                SetAASHTO_TransientLoads(s, 0, 0)
                s.FS_EQ.SetValues(0.7, 0)
                ' F_EQ copies FS_EQ.ValMax right after the pair is set, so a change to the FS_EQ
                ' arguments here also changes F_EQ. Cases 59 and 60 follow the same pattern.
                s.F_EQ = s.FS_EQ.ValMax
                s.FS_SNOW.SetValues(0, 0)
                s.FS_WL.SetValues(0, 0)
                s.FS_WS.SetValues(0, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(0, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
            Case 59
                SetAASHTO_TransientLoads(s, 0.75, 0)
                ' The 0.525 here equals 0.7 × 0.75, mirroring the scaled snow factor in cases 50,
                ' 53 and 54.
                s.FS_EQ.SetValues(0.525, 0)
                s.F_EQ = s.FS_EQ.ValMax
                s.FS_SNOW.SetValues(0.1, 0)
                s.FS_WL.SetValues(0, 0)
                s.FS_WS.SetValues(0, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(0, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
            Case 60
                SetAASHTO_TransientLoads(s, 0, 0)
                s.FS_EQ.SetValues(0.7, 0)
                s.F_EQ = s.FS_EQ.ValMax
                ' This branch combines the 0.7 earthquake pair of case 58 with the reduced dead
                ' load and EV pairs of case 55.
                s.FS_DeadLoad.SetValues(0.6, 0.6)
                s.FS_EV.SetValues(0.6, 0.6)
                s.FS_SNOW.SetValues(0, 0)
                s.FS_WL.SetValues(0, 0)
                s.FS_WS.SetValues(0, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_CT.SetValues(0, 0)
                s.FS_CV.SetValues(0, 0)
                s.FS_WV.SetValues(1, 0)
                s.HasFloodFactor = True
                s.FS_FLOOD_COASTAL.SetValues(0, 0)
                s.FS_FLOOD_NONCOASTAL.SetValues(0, 0)
            Case 61

                ' This is the only branch that sets IsService, and it sets it to False. That keeps
                ' F_HYDgDST at 1.5 after End Select, while every other case inherits IsService
                ' from the caller.
                s.IsService = False
                SetAASHTO_PermanentFactorsToValueASCE(s, 1.2, 0.9, 0.9, 1.6)
                ' The helper calls and the overrides that follow match case 43 step for step. The
                ' two branches differ only by the IsService assignment above.
                SetAASHTO_TransientLoads(s, 0.5, 0)

                s.FS_WL.SetValues(0, 0)
                s.FS_WS.SetValues(0, 0)
                s.FS_IC.SetValues(0, 0)
                s.FS_SNOW.SetValues(0.15, 0)
                s.FS_CT.SetValues(1, 0)
                s.FS_CV.SetValues(1, 0)
                s.FS_EH.SetValues(1.6, 0.9)
                s.FS_DriveActive = 1.6
                s.FS_DeadLoad.SetValues(1.2, 0.9)
                If SetAlternativeGroundWater = True Then
                    s.F_WaterDR = 1
                    s.F_WaterRES = 1
                    s.FS_WA.SetValues(1, 1)
                End If

        End Select 'LCASE
        'add alternative group factors
        ' 7-A-1-e. Group Load Factors for Piles
        s.F_HYDgDST = 1.5   'factor on H to consider group effect   C10.7.3.3.2
        ' F_HYDgDST and F_HYDgSTAB are set after End Select, so they run for every LCASE,
        ' including values with no branch.
        s.F_HYDgSTAB = 1

        ' In a single-line If, every statement after the colons is part of the Then clause. All
        ' four group factors are reset to 1 only when IsService is true. Otherwise F_HYDgDST stays
        ' 1.5, and F_gSTAB and F_gDSTAB keep their prior values.
        If s.IsService = True Then s.F_HYDgDST = 1 : s.F_HYDgSTAB = 1 : s.F_gSTAB = 1 : s.F_gDSTAB = 1

    End Sub

End Module
