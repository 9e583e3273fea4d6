' Works out, for each load case of a pile, demand-to-capacity ratios for geotechnical and
' structural axial resistance in compression and tension, and records which case governs each
' check. It also sets the axial structural capacities, sending helical piles and other piles to
' separate capacity routines. The capacity routines write PultSTR, PallSTR and PallSTRtension into
' the shared HelicalPileResults object. CalculateRatiosAndPassLoads then reads those values,
' together with PallGEO and PallGEOtension, for every case index, so the capacities have to be in
' RES before the ratios are computed. Each step is also written to the per-case MyXML_Result log
' so the report shows every intermediate value.
Imports HelixPile.MOD_LoadGroup
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_PileStrFactors
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_SteelCodes
Imports HelixPile.MOD_Concrete
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_Soils
Imports HelixPile.MOD_HelicalPileAnalysisSettings
Imports HelixPile.MOD_ConcreteCode
Imports HelixPile.MOD_CPT
Imports HelixPile.MOD_HPile_DesignCodes
Imports HelixPile.MOD_GeneralHelicalAnalysis
Imports HelixPile.MOD_PileGroups
Imports HelixPile.MOD_EarthquakeLoads
Imports HelixPile.MOD_TimberDesign
Imports HelixPile.MOD_FrictionCapacity
Imports HelixPile.MOD_PileGeoBearingFactors
Imports HelixPile.MOD_LiquefactionTriggering
Imports HelixPile.Mod_Math

Partial Module MOD_PileSettlementAnalysis


    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Runs one pass per index of RES.IsActive. For each case it builds the required
        ''' compression and tension, divides each by its capacity, and keeps the larger ratio for
        ''' each kind of check. It also tracks the maximum ratio across cases and the index that
        ''' produced it. Fx and FxTension are overwritten here from the load group, so any earlier
        ''' values in those arrays are replaced.
        ''' </summary>
        Public Sub CalculateRatiosAndPassLoads(ByRef MyL As LoadGroup, ByRef MyXL() As MyXML_Result, ByRef DS As DesignSection,
                                               ByVal OptConsiderExistingSTRcheck As Boolean, ByRef SP As Helical_Pile,
                                               ByRef RES As HelicalPileResults, ByRef HA As List(Of Helical_Analysis_Settings), ByRef MyTrapLoads As TrapLoadGroup)
            ' The running maxima and their case indices are reset so the search for the governing
            ' case starts from zero. The structural maximum is kept when existing structural
            ' checks are considered, so a ratio found earlier still competes with the axial ratios
            ' found here.
            RES.StressCheckMax = 0
            RES.StressCheckMaxGEO = 0
            If OptConsiderExistingSTRcheck = False Then RES.StressCheckMaxSTR = 0
            RES.StressCheckMaxGEOcomp = 0
            RES.StressCheckMaxGEOtension = 0
            RES.iSTmaxCHK = 0
            RES.iSTmaxGEO = 0
            RES.iSTmaxSTR = 0
            RES.iSTmaxGEOcomp = 0
            RES.iSTmaxGEOtension = 0
            For i = 0 To RES.IsActive.GetUpperBound(0)
                ' The settings index is clamped to the last entry, so a single settings entry
                ' serves every case. For example, with one entry and three cases, i = 2 gives jj =
                ' 0. HA must hold at least one entry.
                Dim jj As Integer = Math.Min(i, HA.Count - 1)
                Dim UseMobAxial As Boolean = HA(jj).UseMobAxialForSTRcheckAxial
                MyXL(i).Add_SimpleText("Calculate stress ratios and final pile capacities")
                ' Compression demand is never negative and tension demand is never positive. For
                ' example, TotalLoadZcomp = -5 gives Fx = 0, and TotalLoadZtension = 8 gives
                ' FxTension = 0.
                RES.Fx(i) = Math.Max(MyL.TotalLoadZcomp(i), 0)  'Required compression (>=0)
                RES.FxTension(i) = Math.Min(MyL.TotalLoadZtension(i), 0) 'Required tension (<=0)

                MyXL(i).Add_SimpleEqual("F", "comp", Math.Round(RES.Fx(i), DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " total applied comp. force")
                MyXL(i).Add_SimpleEqual("F", "tension", Math.Round(RES.FxTension(i), DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " total applied tension force")

                'Add support for distributed axial loads
                If Not MyTrapLoads Is Nothing Then
                    If MyTrapLoads.myLoads.Count > 0 Then
                        ' Distributed axial loads are handled by a separate routine. The two log
                        ' lines after it report Fx and FxTension as they stand once that call
                        ' returns.
                        AddTrapezoidalAxialLoadsToRequiredAxial(i, DS, MyTrapLoads, RES.Fx(i), RES.FxTension(i))
                        MyXL(i).Add_SimpleEqual("F", "comp", Math.Round(RES.Fx(i), DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " total applied comp. force with distributed axial")
                        MyXL(i).Add_SimpleEqual("F", "tension", Math.Round(RES.FxTension(i), DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " total applied tension force with distributed axial")
                    End If
                End If

                ' Pile self-weight is added only when the setting equals 1 and mobilized axial
                ' forces are not used. The same design weight is added to both the compression
                ' demand and the tension demand.
                If HA(jj).IncludePileWeight = 1 Then
                    If UseMobAxial = False Then
                        Dim FpileDownDes As Double = Return_DesignPileWeight(0, DS, 1, MyXL(i), 1, SP)
                        RES.Fx(i) += FpileDownDes
                        MyXL(i).Add_TwoParameterAdd("F", "comp", "F", "comp.ext", "F", "PILE.WEIGHT.DES.COMP", Math.Round(RES.Fx(i), DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " total applied comp. force")
                        RES.FxTension(i) += FpileDownDes
                        MyXL(i).Add_TwoParameterAdd("F", "tension", "F", "tension.ext", "F", "PILE.WEIGHT.DES.COMP", Math.Round(RES.FxTension(i), DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " total applied tension force")
                    End If
                End If

                'Set stress check and mob forcesGEO-axial geotechnical
                If (RES.PallGEO(i) > 0) Then
                    ' Worked example: Fx = 120 and PallGEO = 150 give a ratio of 0.8. A capacity
                    ' of zero or less skips the division and sets the ratio to 100, which marks
                    ' the case as failing.
                    RES.StressCheckGEOcomp(i) = Math.Max(RES.Fx(i), 0) / RES.PallGEO(i)
                    MyXL(i).Add_TwoParameterFractionExtended("Stress check RAT", "GEO.COMP", "F", "comp", "", "R", "GEO.DES.COMP", "", Math.Round(RES.StressCheckGEOcomp(i), 3), " for geo. capacity in compression", Math.Round(RES.Fx(i), DS.ProjectInfo.RoundF), 1, 1, Math.Round(RES.PallGEO(i), DS.ProjectInfo.RoundF))
                Else
                    MyXL(i).Add_SimpleEqual("Stress check RAT", "GEO.COMP", "100", " (set to 100 because compression geotech capacity= 0.")
                    RES.StressCheckGEOcomp(i) = 100
                End If
                If (RES.PallGEOtension(i) > 0) Then
                    ' The tension ratio uses the magnitude of the non-positive tension demand. For
                    ' example, FxTension = -30 and PallGEOtension = 60 give 0.5.
                    RES.StressCheckGEOtension(i) = Math.Abs(Math.Min(RES.FxTension(i), 0)) / RES.PallGEOtension(i)
                    MyXL(i).Add_TwoParameterFractionExtended("Stress check RAT", "GEO.TENSION", "F", "tension", "", "R", "GEO.DES.TENSION", "", Math.Round(RES.StressCheckGEOtension(i), 3), " for geo. capacity in tension", Math.Round(Math.Abs(Math.Min(RES.FxTension(i), 0)), DS.ProjectInfo.RoundF), 1, 1, Math.Round(RES.PallGEOtension(i), DS.ProjectInfo.RoundF))
                Else
                    ' When GeneralType is 2 and there is no positive tension capacity,
                    ' StressCheckGEOtension(i) is left unchanged. Whatever value it already held
                    ' then feeds the maximum on the next line.
                    If SP.GeneralType <> 2 Then
                        MyXL(i).Add_SimpleEqual("Stress check RAT", "GEO.TENSION", "100", " (set to 100 because tension geotechnical capacity= 0.")
                        RES.StressCheckGEOtension(i) = 100
                    End If
                End If
                RES.StressCheckGEO(i) = Math.Max(RES.StressCheckGEOcomp(i), RES.StressCheckGEOtension(i))

                'Stress check RAT-structural STR check (include pile weight if option is enabled)-axial
                If (UseMobAxial = False) Then
                    If (RES.PallSTR(i) > 0) Then
                        'Check to see if SP is a helical pile, with an external RC, and modify Fcheck accordingly. Otherwise, just do the stress check as usual:
                        Dim CheckRegularSTR As Boolean = True
                        Dim NcapPointX As Integer = -1
                        ' For a helical pile (GeneralType 1) with an external RC section of
                        ' positive length, the code looks for the stress point at depth Lexternal.
                        ' A negative index means no point was found, and the regular
                        ' single-section check is used instead.
                        If SP.GeneralType = 1 Then
                            If (HelicalAnchors(SP.Index).HasExternalRC = True And SP.Lexternal > 0) Then
                                NcapPointX = RES.FindPointIndexFromTop(i, SP.Lexternal)
                                If NcapPointX >= 0 Then CheckRegularSTR = False
                            End If
                        End If
                        If CheckRegularSTR = True Then 'Normal structural design
                            RES.StressCheckSTRcomp(i) = Math.Max(RES.Fx(i), 0) / RES.PallSTR(i)
                            MyXL(i).Add_TwoParameterFractionExtended("Stress check RAT", "STR.COMP", "F", "comp", "", "P", "CAP.COMP.STR.DES", "", Math.Round(RES.StressCheckSTRcomp(i), 3), " structural check in compression", Math.Round(Math.Max(RES.Fx(i), 0), DS.ProjectInfo.RoundF), 1, 1, Math.Round(RES.PallSTR(i), DS.ProjectInfo.RoundF))
                        Else
                            MyXL(i).Add_SimpleText("Helical section has an external RC section. Examine capacities at both the RC and regular helical sections:")
                            Dim FbotExtRC As Double = Math.Max(RES.Fx(i), 0)
                            ' Stress point 0 carries the RC section's capacity from the slice
                            ' analysis. If that capacity is zero, the helical structural capacity
                            ' PallSTR takes its place, which avoids dividing by zero.
                            Dim PEcap As Double = RES.StressPoints(i).PYpileRES(0).Pcap 'This is the RC piece only:
                            MyXL(i).Add_SimpleEqual("P", "CAP.COMP.STR.DES(RC)", Math.Round(RES.StressPoints(i).PYpileRES(0).Pcap, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " RC capacity from slice analysis")
                            If PEcap = 0 Then
                                Pecap = RES.PallSTR(i)
                            End If
                            Dim GcheckPE As Double = FbotExtRC / PEcap
                            MyXL(i).Add_TwoParameterFractionExtended("Stress check RAT", "STR.COMP.RC", "F", "comp.top", "", "P", "CAP.COMP.STR.DES(RC)", "", Math.Round(GcheckPE, 3), " structural check in compression", Math.Round(Math.Max(RES.Fx(i), 0), DS.ProjectInfo.RoundF), 1, 1, Math.Round(PEcap, DS.ProjectInfo.RoundF))

                            'Now, examine at bottom of extension piece as well. First, need to find a proxy for the helical capacity as function of depth below extension:
                            Dim FbotHelical As Double = RES.StressPoints(i).PYpileRES(NcapPointX).Paxial
                            If NcapPointX > 0 Then FbotHelical = Math.Max(FbotHelical, RES.StressPoints(i).PYpileRES(NcapPointX - 1).Paxial)

                            MyXL(i).Add_SimpleEqual("F", "x.BOT", Math.Round(FbotHelical, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & "force at end of RC section")
                            MyXL(i).Add_SimpleEqual("P", "CAP.COMP.STR.DES(HEL)", Math.Round(RES.PallSTR(i), DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " helical only capacity")
                            Dim GcheckPH As Double = FbotHelical / RES.PallSTR(i)
                            MyXL(i).Add_TwoParameterFractionExtended("Stress check RAT", "STR.COMP.RC", "F", "comp.top", "", "P", "CAP.COMP.STR.DES(RC)", "", Math.Round(GcheckPH, 3), " structural check in compression", Math.Round(Math.Max(FbotHelical, 0), DS.ProjectInfo.RoundF), 1, 1, Math.Round(RES.PallSTR(i), DS.ProjectInfo.RoundF))

                            ' The governing structural compression ratio is the larger of the
                            ' RC-section check at the top and the helical-section check below the
                            ' extension.
                            RES.StressCheckSTRcomp(i) = Math.Max(GcheckPE, GcheckPH)
                            MyXL(i).Add_TwoParameterMaxComma("Stress check RAT", "STR.COMP", "STR", "1", "STR", "2", Math.Round(RES.StressCheckSTRcomp(i), 3), " max axial structural check")
                        End If

                    Else
                        ' A compression structural capacity of zero or less gives the sentinel
                        ' ratio 100, the same convention used for the geotechnical checks.
                        RES.StressCheckSTRcomp(i) = 100
                        MyXL(i).Add_SimpleEqual("Stress check RAT", "STR.COMP", "100", " (set to 100, since compression structural capacity= 0.")
                    End If
                    If (RES.PallSTRtension(i) > 0) Then
                        RES.StressCheckSTRtension(i) = Math.Abs(Math.Min(RES.FxTension(i), 0)) / RES.PallSTRtension(i)
                        MyXL(i).Add_TwoParameterFractionExtended("Stress check RAT", "STR.TENSION", "F", "tension", "", "P", "CAP.TENSION.STR.DES", "", Math.Round(RES.StressCheckSTRtension(i), 3), " structural check in tension", Math.Round(Math.Max(Math.Abs(RES.FxTension(i)), 0), DS.ProjectInfo.RoundF), 1, 1, Math.Round(RES.PallSTRtension(i), DS.ProjectInfo.RoundF))
                    Else
                        RES.StressCheckSTRtension(i) = 100
                        MyXL(i).Add_SimpleEqual("Stress check RAT", "STR.TENSION", "100", " (set to 100, since design structural capacity= 0.")
                    End If
                    ' When existing structural checks are considered, StressCheckSTR(i) keeps any
                    ' larger value it already held (the log labels this as the lateral or bending
                    ' check). The axial ratio can therefore only raise it. Without the option, the
                    ' axial ratio replaces it outright.
                    If OptConsiderExistingSTRcheck = True Then
                        Dim StrucRat As Double = Math.Max(RES.StressCheckSTRcomp(i), RES.StressCheckSTRtension(i))
                        MyXL(i).Add_TwoParameterMaxComma("RAR", "STR.CRIT.1", "RAT", "STR.TENSION", "RAT", "STR.COMP", Math.Round(StrucRat, 3), " critical axial structural check.")
                        RES.StressCheckSTR(i) = Math.Max(RES.StressCheckSTR(i), StrucRat)
                        MyXL(i).Add_TwoParameterMaxComma("RAR", "STR.CRIT", "RAT", "STR.LATERAL", "RAT", "STR.CRIT1", Math.Round(RES.StressCheckSTR(i), 3), " critical structural check with bending.")
                    Else 'Do not check shaft STR
                        RES.StressCheckSTR(i) = Math.Max(RES.StressCheckSTRcomp(i), RES.StressCheckSTRtension(i))
                        MyXL(i).Add_TwoParameterMaxComma("RAR", "STR.CRIT", "RAT", "STR.TENSION", "RAT", "STR.COMP", Math.Round(RES.StressCheckSTR(i), 3), " critical structural check.")
                    End If
                    ' The comparison uses >=, so on a tie the later case becomes the governing
                    ' structural index. StressCheckMaxSTR may have been kept from before, so a
                    ' case must reach that retained value to take over.
                    If (RES.StressCheckSTR(i) >= RES.StressCheckMaxSTR) Then
                        RES.iSTmaxSTR = i
                        RES.StressCheckMaxSTR = Math.Max(RES.StressCheckMaxSTR, RES.StressCheckSTR(i))
                    End If
                    RES.StressCheck(i) = Math.Max(RES.StressCheck(i), RES.StressCheckSTR(i))
                End If

                ' The geotechnical maxima use >= for the combined and compression ratios, so ties
                ' go to the later case. The tension maximum uses >, so ties go to the earliest
                ' case.
                RES.StressCheckGEO(i) = Math.Max(RES.StressCheckGEOcomp(i), RES.StressCheckGEOtension(i))
                MyXL(i).Add_TwoParameterMaxComma("RAR", "GEO.CRIT", "RAT", "GEO.TENSION", "RAT", "GEO.COMP", Math.Round(RES.StressCheckGEO(i), 3), " critical geotechnical check.")
                If (RES.StressCheckGEO(i) >= RES.StressCheckMaxGEO) Then
                    RES.iSTmaxGEO = i
                    RES.StressCheckMaxGEO = Math.Max(RES.StressCheckMaxGEO, RES.StressCheckGEO(i))
                End If
                If (RES.StressCheckGEOcomp(i) >= RES.StressCheckMaxGEOcomp) Then
                    RES.iSTmaxGEOcomp = i
                    RES.StressCheckMaxGEOcomp = Math.Max(RES.StressCheckGEOcomp(i), RES.StressCheckMaxGEOcomp)
                End If
                If (RES.StressCheckGEOtension(i) > RES.StressCheckMaxGEOtension) Then
                    RES.iSTmaxGEOtension = i
                    RES.StressCheckMaxGEOtension = RES.StressCheckGEOtension(i)
                End If

                'Set final stress check
                If (UseMobAxial = False) Then
                    ' The final ratio is the worse of the geotechnical and structural checks. This
                    ' assignment overwrites the value set in the structural block above.
                    RES.StressCheck(i) = Math.Max(RES.StressCheckGEO(i), RES.StressCheckSTR(i))
                    MyXL(i).Add_TwoParameterMaxComma("RAR", "CRITICAL", "RAT", "GEO.CRIT", "RAT", "STR.CRIT", Math.Round(RES.StressCheck(i), 3), " critical pile check.")
                Else
                    ' With mobilized axial forces, the final ratio here is the geotechnical ratio
                    ' alone. The structural ratios are left as they are in RES.
                    RES.StressCheck(i) = RES.StressCheckGEO(i)
                    MyXL(i).Add_SimpleEqual("RAR", "CRIICAL", Math.Round(RES.StressCheck(i), 3), " set from GEO only for this check.")
                End If
                ' The strict > together with the reset to zero means a run in which every ratio is
                ' 0 leaves iSTmaxCHK at 0. It also means the earliest case wins a tie.
                If (RES.StressCheck(i) > RES.StressCheckMax) Then
                    RES.iSTmaxCHK = i
                    RES.StressCheckMax = Math.Max(RES.StressCheckMax, RES.StressCheck(i))
                End If

            Next i

        End Sub

        ''' <summary>
        ''' Sets the structural capacity for this pile. This is based on the static module for helical piles and all other code sect. for Non Helical piles.
        ''' </summary>
        ''' <param name="DS"></param>
        ''' <param name="SP"></param>
        ''' <param name="HA"></param>
        ''' <param name="MyN"></param>
        ''' <param name="HP"></param>
        ''' <param name="MyXL"></param>
        ''' <param name="RES"></param>
        Public Sub SetAxialStructuralCapacity(ByRef DS As DesignSection, ByRef SP As Helical_Pile, ByRef HA As Helical_Analysis_Settings,
                                          ByRef MyN As Integer, ByRef HP() As Helical_Anchor, ByRef MyXL As MyXML_Result,
                                          ByRef RES As HelicalPileResults, ByRef P3 As Project3D_Deep)

            ' Helical piles use the helical capacity routine. Every other pile uses the
            ' non-helical routine, which is the only one that receives the 3D project P3.
            If SP.IsHelical Then 'HELICAL PILES:
                SetAxialStructuralCapacity_Helical(DS, SP, HA, MyN, HP, MyXL, RES)
            Else 'NON HELICAL PILES:
                SetAxialStructuralCapacity_NH(DS, MyN, MyXL, HA, SP, RES, P3)
            End If

        End Sub

        ''' <summary>
        ''' Sets the structural capacity for this non-helical pile using the Pile Section module.
        ''' </summary>
        ''' <param name="DS"></param>
        ''' <param name="MyN"></param>
        ''' <param name="MyXL"></param>
        ''' <param name="HA"></param>
        ''' <param name="SP"></param>
        ''' <param name="RES"></param>
        Public Sub SetAxialStructuralCapacity_NH(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef MyXL As MyXML_Result,
                                    ByRef HA As Helical_Analysis_Settings, ByRef SP As Helical_Pile, ByRef RES As HelicalPileResults,
                                    ByRef P3 As Project3D_Deep)

            'Normal operation here
            Dim InputDirection As Integer = 1
            ' The compression-side direction follows the sign of Fx(MyN) as it stands when this
            ' runs. A negative value makes the compression-side capacity be computed with
            ' direction -1.
            If RES.Fx(MyN) < 0 Then InputDirection = -1

            'Compression side: Non-helical
            RES.PultSTR(MyN) = AxialCapacityWithPileSTRcode_NH_ULT(SP, InputDirection, ConcreteCodes(DS.ConcCodeIndex), SteelCodes(DS.MySupportSteelCodeULT), DS.ProjectInfo, TimberCodes(1), P3)
            'Tension side: Non-helical
            RES.PultSTRtension(MyN) = AxialCapacityWithPileSTRcode_NH_ULT(SP, -1, ConcreteCodes(DS.ConcCodeIndex), SteelCodes(DS.MySupportSteelCodeULT), DS.ProjectInfo, TimberCodes(1), P3)

            'Pile mobilized axial:
            If (HA.UseMobAxialForSTRcheckAxial = True) Then
                MyXL.Add_SimpleText("Preliminary structural pile capacities will be calculated next:")
                MyXL.Add_SimpleText("Final structural capacities and stress checks to be determined from mobilized axial forces along pile at end.")
            End If

            ' A non-negative PileSTRcode selects capacities from the chosen building code. A
            ' negative value selects the user section's allowable factors instead.
            If HA.PileSTRcode >= 0 Then 'Using the structural capacities stated in the building code
                MyXL.Add_SimpleText("Allowable stress factor selected according to building code: " & PileSTRCodes(HA.PileSTRcode).Decribe)
                RES.PallSTR(MyN) = AxialCapacityWithPileSTRcode_NH(SP, MyN, InputDirection, PileSTRCodes(HA.PileSTRcode), DS.ProjectInfo, MyXL, False, RES, HA, P3)
                MyXL.Add_SimpleEqual("P", "DES.CAP.STR.1", Math.Round(RES.PallSTR(MyN), Project3D.GeneralInfo.RoundF), DS.ProjectInfo.UnitF)
                RES.PallSTRtension(MyN) = AxialCapacityWithPileSTRcode_NH(SP, MyN, -1, PileSTRCodes(HA.PileSTRcode), DS.ProjectInfo, MyXL, False, RES, HA, P3)
            Else
                'Using user section STR factors, FS- Admissible capacities 
                Dim FSwallSTR As Double = 1
                ' The default safety factor is the inverse of the allowable factor: AllSTR = 0.5
                ' gives FSwallSTR = 2. A per-stage tieback factor replaces it only when UseWallFS
                ' is off. For example, FS_TiebackSTR = 0.6 gives about 1.667. UseWallFS is tested
                ' last, so the stage's wall factor takes precedence whenever it is set.
                FSwallSTR = 1 / HA.MyTB.AllSTR
                If DS.Stages(MyN).Use_UserTiebackSTRFS And Not DS.Stages(MyN).UseWallFS Then
                    FSwallSTR = 1 / DS.Stages(MyN).FS_TiebackSTR
                    MyXL.Add_SimpleEqual("Safety factor for structural design FS", "STR", Math.Round(FSwallSTR, 3), " with ultimate codes, based on " & GREEK_ALPHA & "= " & Math.Round(DS.Stages(MyN).FS_TiebackSTR, 3))
                End If
                If DS.Stages(MyN).UseWallFS Then 'All codes are admissible stress
                    FSwallSTR = DS.Stages(MyN).FS_STR_Wall
                    MyXL.Add_SimpleEqual("Safety factor for structural design FS", "STR", Math.Round(FSwallSTR, 3), " used with ultimate codes only")
                End If
                ' The logged design factor is always HA.MyTB.AllSTR, even when a stage override
                ' has changed FSwallSTR.
                Dim alphSTR As Double = HA.MyTB.AllSTR
                ' Design capacities use the design steel and timber code indices from DS, not the
                ' ultimate steel index and timber code 1 used above. Both sides pass True and the
                ' same FSwallSTR, and the tension side again uses direction -1.
                RES.PallSTR(MyN) = AxialCapacityWithPileSTRcode_NH_DES(SP, InputDirection, ConcreteCodes(DS.ConcCodeIndex), SteelCodes(DS.SteelCodeIndex), DS.ProjectInfo, TimberCodes(DS.TimberCodeIndex), True, FSwallSTR, P3)
                MyXL.Add_SimpleEqual(GREEK_ALPHA, "DES.STR", Math.Round(alphSTR, 3), " design stress factor for structural section.")
                RES.PallSTRtension(MyN) = AxialCapacityWithPileSTRcode_NH_DES(SP, -1, ConcreteCodes(DS.ConcCodeIndex), SteelCodes(DS.SteelCodeIndex), DS.ProjectInfo, TimberCodes(DS.TimberCodeIndex), True, FSwallSTR, P3)
            End If

        End Sub


    End Class

End Module
