Imports HelixPile.MODprojectInfo
Imports HelixPile.MODsoils
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_SoilSpringDeepEX
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_VerticalWall
Partial Module MOD_DeepCalculator
    'Sets the Rankine pressures (no spring reductions at this point)
    '(need to modify the spring coeffient and possibly strengths for undrained clay analysis mode 1 (effective stress strengths but variable for distance from wall and initial K stress
    '(need to do a pre-pass to see how effect pressues change from initial stage). In particular, if we are in undrained clay mode, and this is the initial stage,
    '   reset the effectivee stress to agree with the initail stress prior t inserting the wall.
    Public Sub SetUp_SPRpressures(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result,
                                  ByRef Winst As WallInstance, ByRef Soils As List(Of Soil), ByRef MyI As ProjectInformation)


        ' Holds the soil index of the last spring sampled, so the report gets one sample per soil
        ' layer and not one per node.
        Dim MySoilIndexLast As Integer
        'get the adhesion to use for these pressure calcs
        Dim aeSUP As Double = Winst.adhesionPerSu / 100.0

        For I = 0 To MyW.Nd
            ' The total stress SvTL is used only for clay springs under Method2_Su. Every other
            ' case works from SvL.
            Call SoilSpringPressures(MyN, MyW.SvL(I, MyN), MyW.SpLI(I), ST, aeSUP, False, MyXML, MyW.SvTL(I, MyN), MyI)
            Call SoilSpringPressures(MyN, MyW.SvL(I, MyN), MyW.SpLJ(I), ST, aeSUP, False, MyXML, MyW.SvTL(I, MyN), MyI)
            Call SoilSpringPressures(MyN, MyW.SvR(I, MyN), MyW.SpRI(I), ST, aeSUP, False, MyXML, MyW.SvTR(I, MyN), MyI)
            Call SoilSpringPressures(MyN, MyW.SvR(I, MyN), MyW.SpRJ(I), ST, aeSUP, False, MyXML, MyW.SvTR(I, MyN), MyI)
        Next
        If OptRecordXML = True Then
            MyXML.Add_SimpleText("Preliminary Rankine active, at-rest, and passive pressure calculations for stage: " & ST.Name)
            MySoilIndexLast = -1
            For I = 0 To MyW.Nd
                ' Nodes with zero vertical stress on this side get no sample. SoilSpringPressures
                ' would record nothing for them anyway.
                If MyW.SvL(I, MyN) = 0 Then
                Else
                    If (MySoilIndexLast <> MyW.SpLI(I).SoilIndex(MyN)) Or I = MyW.Nd Then
                        MyXML.Add_SimpleText("Sample Rankine pressure calculation on left side at El. " & Math.Round(MyW.RES.EL(I), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpLI(I).SoilIndex(MyN)).Name)
                        Call SoilSpringPressures(MyN, MyW.SvL(I, MyN), MyW.SpLI(I), ST, aeSUP, True, MyXML, MyW.SvTL(I, MyN), MyI) 'calcs rankine total and passive average properties.
                        MySoilIndexLast = MyW.SpLI(I).SoilIndex(MyN)
                    End If
                    ' A J spring in a different soil marks a layer boundary at this node, so both
                    ' springs at that node are sampled.
                    If MyW.SpLJ(I).SoilIndex(MyN) <> MySoilIndexLast Then
                        MyXML.Add_SimpleText("Sample Rankine pressure calculation on left side at El. " & Math.Round(MyW.RES.EL(I), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpLI(I).SoilIndex(MyN)).Name)
                        Call SoilSpringPressures(MyN, MyW.SvL(I, MyN), MyW.SpLI(I), ST, aeSUP, True, MyXML, MyW.SvTL(I, MyN), MyI) 'calcs rankine total and passive average properties.
                        MyXML.Add_SimpleText("Sample Rankine pressure calculation on left side at El. " & Math.Round(MyW.RES.EL(I), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpLJ(I).SoilIndex(MyN)).Name)
                        Call SoilSpringPressures(MyN, MyW.SvL(I, MyN), MyW.SpLJ(I), ST, aeSUP, True, MyXML, MyW.SvTL(I, MyN), MyI) 'calcs rankine total and passive average properties.
                        MySoilIndexLast = MyW.SpLJ(I).SoilIndex(MyN)
                    End If
                End If
            Next
            ' Starting again at -1 means the first loaded node on the right side is always
            ' sampled.
            MySoilIndexLast = -1
            For I = 0 To MyW.Nd
                If MyW.SvR(I, MyN) = 0 Then
                Else
                    ' Same layer-change rule as the left side, applied to the right-side springs.
                    If (MySoilIndexLast <> MyW.SpRI(I).SoilIndex(MyN)) Or I = MyW.Nd Then
                        MyXML.Add_SimpleText("Sample Rankine pressure calculation on right side at El. " & Math.Round(MyW.RES.EL(I), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpRI(I).SoilIndex(MyN)).Name)
                        Call SoilSpringPressures(MyN, MyW.SvR(I, MyN), MyW.SpRI(I), ST, aeSUP, True, MyXML, MyW.SvTR(I, MyN), MyI) 'calcs rankine total and passive average properties.
                        MySoilIndexLast = MyW.SpRI(I).SoilIndex(MyN)
                    End If
                    If MyW.SpRJ(I).SoilIndex(MyN) <> MySoilIndexLast Then
                        MyXML.Add_SimpleText("Sample Rankine pressure calculation on right side at El. " & Math.Round(MyW.RES.EL(I), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpRI(I).SoilIndex(MyN)).Name)
                        Call SoilSpringPressures(MyN, MyW.SvR(I, MyN), MyW.SpRI(I), ST, aeSUP, True, MyXML, MyW.SvTR(I, MyN), MyI) 'calcs rankine total and passive average properties.
                        MyXML.Add_SimpleText("Sample Rankine pressure calculation on right side at El. " & Math.Round(MyW.RES.EL(I), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpRJ(I).SoilIndex(MyN)).Name)
                        Call SoilSpringPressures(MyN, MyW.SvR(I, MyN), MyW.SpRJ(I), ST, aeSUP, True, MyXML, MyW.SvTR(I, MyN), MyI) 'calcs rankine total and passive average properties.
                        MySoilIndexLast = MyW.SpRJ(I).SoilIndex(MyN)
                    End If
                End If
            Next
            MyXML.Add_SimpleText("End of preliminary Rankine active, at-rest, and passive pressure calculations for stage: " & ST.Name)
        End If

        Exit Sub

    End Sub
    'subroutine returns true at-rest, active, and passive prsesures from the soil spring class
    ''modified to zero out the soil spring pressures for deactivated springs
    ''modified for svt in undrained clay analysis (Mode 1) (Case4) for studying vertical profile of behind wall suction or in front of wall suction
    ''modified to allow for rankine or cap k kerasle as chosen by user for developing coeff (not for wall mobulzed coeff.)
    Public Sub SoilSpringPressures(ByVal MyN As Integer, ByVal sv1 As Double, ByRef SPR As SoilSpring, ByRef ST As Stage, ByRef aSuP As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result,
                                    ByVal SVT As Double, ByRef MyI As ProjectInformation)

        ' Returns nothing. It writes Sa, So, Sp and Sv for stage MyN on SPR, and optionally
        ' records the working.
        Dim alpha_KaC As Double
        Dim alpha_KpC As Double
        Dim KA_StressFac As Double      'KA factor (1-sin(phi))/(1+sin(phi))
        Dim KP_StressFac As Double      'Kp factor (1+sin(phi))/(1-sin(phi))
        Dim svEff As Double
        svEff = sv1

        'if this soil spring is deactivated, set all presures to zero and exit the sub
        If SPR.IsActive(MyN) = False Then
            ' A deactivated spring carries no lateral pressure. Sv still takes sv1, so the
            ' vertical stress stays on record.
            SPR.Sp(MyN) = 0.0#
            SPR.Sa(MyN) = 0.0#
            SPR.So(MyN) = 0.0#
            SPR.Sv(MyN) = sv1
            Exit Sub
        End If

        'on initial run definition of C_KaC and , CkpC, spring coeff not yet defined --- if we use slope effect, may need to revisit
        'them after a full run is complete (or better run extra iterations on the Kerisel stage when a wall batter slope is present (MOD-WHERE)
        'see if Kac or KpC is in use.
        alpha_KaC = 0.0#    'coef for kerisel active pressure on wall batter
        alpha_KpC = 0.0#    'coef for kerisel passive pressure on wall batter

        ' With the stage flag off, alpha stays 0, so the (1 + alpha) factor below becomes 1.
        If ST.UseWallKaC = True Then alpha_KaC = aSuP
        If ST.UseWallKpC = True Then alpha_KpC = aSuP

        'set the vertical stress to use for this calc
        If SPR.SoilType(MyN) = SoilType.Clay Then       'Soil type clay
            ' Only Method2_Su changes the stress used. Method1 and none keep svEff = sv1.
            Select Case ST.UndrainedAnalysis   'More complex option chosen here allows initial at-rest undrained pressures to be used.
                Case UndrainedAnalyses.none               'not clay, so let std code handle this
                Case UndrainedAnalyses.Method1_InitialK   ''since SV is total stress, at this point, it is the total suction, so if we revert to the initial stress, use that.
                    If SPR.InitialUndrained(MyN) = True Then    'revert to intial undrained pressures
                        'reverting to the initial undrained distributions
                        'NOTE: TYhis assumes any dewatering also dewateres this soil with (ie., there is no excess pore pressure or suction), as it should.
                    Else
                        'no reversion when a stage is deactivated
                        'NOTE: We use the effective stress to compute passive presure in Method 2, but in Method 1
                        'This permits the passive pressure to exceed the total initila stress.
                    End If
                Case UndrainedAnalyses.Method2_Su      'Use the total stuess and Su
                    ' Under Method2_Su, both Sa and Sp for clay use total stress. So below still
                    ' uses sv1.
                    svEff = SVT
                    'Use the total stress anyways for the active pressures (both drained and undrained).
            End Select
        End If

        ' Fr is in radians (the report converts it with 180/PI). Example: 30 degrees gives sin =
        ' 0.5, so Ka = 0.5 / 1.5 = 0.333 and Kp = 3. At Fr = 0, both are 1.
        KA_StressFac = (1.0# - Math.Sin(SPR.Fr(MyN))) / (1.0# + Math.Sin(SPR.Fr(MyN)))     'theta factor
        KP_StressFac = 1.0# / KA_StressFac                                'thetap coefficient for a pulled base wall

        'record calc to xml
        If OptRecordXML = True And svEff <> 0.0# Then
            If SPR.SoilType(MyN) = SoilType.Clay And ST.UndrainedAnalysis = UndrainedAnalyses.Method2_Su Then
                Call MyXML.Add_SimpleEqual(GREEK_PHI, "u.stage." & MyN, Math.Round(SPR.Fr(MyN) * 180.0# / Math.PI, 2), "deg.")
                Call MyXML.Add_SimpleEqual("Su", "stage." & MyN, Math.Round(SPR.c(MyN), 3), MyI.UnitS & " total stress undrained shear strength.")
                Call MyXML.Add_SimpleEqual(GREEK_Sigma, "v.tot", Math.Round(svEff, 3), MyI.UnitS & " total vertical stress.")
                Call MyXML.Add_TwoParameterFraction("K", "au.h", "1 - sin(" & GREEK_PHI & ")", "", "1 + sin(" & GREEK_PHI & ")", "", Math.Round(KA_StressFac, 3), " Rankine, horizontal ground.")
                Call MyXML.Add_TwoParameterFraction("K", "pu.h", "1", "", "K", "a.h", Math.Round(KP_StressFac, 3), " Rankine, horizontal ground.")
            Else
                Call MyXML.Add_SimpleEqual(GREEK_PHI, "stage." & MyN, Math.Round(SPR.Fr(MyN) * 180.0# / Math.PI, 2), "deg.")
                Call MyXML.Add_SimpleEqual("c", "stage." & MyN, Math.Round(SPR.c(MyN), 3), MyI.UnitS & " either effective cohesion or undrained shear strength.")
                Call MyXML.Add_SimpleEqual(GREEK_Sigma, "v.eff", Math.Round(svEff, 3), MyI.UnitS & " effective vertical stress.")
                Call MyXML.Add_TwoParameterFraction("K", "a.h", "1 - sin(" & GREEK_PHI & ")", "", "1 + sin(" & GREEK_PHI & ")", "", Math.Round(KA_StressFac, 3), " Rankine, horizontal ground.")
                Call MyXML.Add_TwoParameterFraction("K", "p.h", "1", "", "K", "a.h", Math.Round(KP_StressFac, 3), " Rankine, horizontal ground.")
            End If
        End If

        ' The Caquot-Kerisel value replaces only Kp. Ka stays Rankine. This replacement comes
        ' after the coefficient lines above are recorded, so those lines show the Rankine Kp,
        ' while Sp uses the replaced one.
        If ST.Resist_PressureMethod = 1 Then KP_StressFac = Kp_CaquotKerisel(SPR.Fr(MyN), 0, 0, True, True)

        'do the active pressure calc
        SPR.Sa(MyN) = KA_StressFac * svEff - 2.0# * SPR.c(MyN) * (KA_StressFac * (1.0# + alpha_KaC)) ^ 0.5
        ' Cohesion can drive the result negative (c = 30 in the example gives -1.3). Tension is
        ' not kept, so it becomes 0.
        SPR.Sa(MyN) = Math.Max(0.0#, SPR.Sa(MyN))

        'record calc to xml
        Dim coef(4) As String '- holds the coefficients at the start of each entry
        ' These arrays are filled for the active record and then refilled for the passive record.
        Dim pre(4) As String  'may holds primary symbol like sigma or K, so we can merge coef and signma, K
        Dim post(4) As String 'holds the post text (for font changessuper and sub-scripts)
        Dim sub1(4) As String ' holds the sub script
        If OptRecordXML = True And svEff <> 0.0# Then
            ' Each entry pairs a text piece with its subscript. post(4) raises the bracket to the
            ' 0.5 power.
            coef(0) = "K" : sub1(0) = "a.h" : coef(1) = GREEK_Sigma : sub1(1) = "v.eff" : coef(2) = "- 2 c (K" : sub1(2) = "a.h" : coef(3) = " (1+ " & GREEK_ALPHA : sub1(3) = "KaC" : coef(4) = "))" : post(4) = "0.5"
            ' For clay under Method2_Su, the labels switch to total stress and Su to match svEff.
            If SPR.SoilType(MyN) = SoilType.Clay And ST.UndrainedAnalysis = UndrainedAnalyses.Method2_Su Then
                sub1(1) = "v.tot" : coef(2) = "- 2 Su (K"
            End If

            Call MyXML.Add_MergeGeneric(GREEK_Sigma, "h.a.Rankine", pre, coef, sub1, post, Math.Round(SPR.Sa(MyN), 3), MyI.UnitS & " for horizontal ground.")
            Call MyXML.Add_SimpleEqual(GREEK_ALPHA, "KaC", Math.Round(alpha_KaC, 3), " factor for cohesive adhesion on vertical face.")
        End If

        'do the at rest pressure calc
        SPR.Sv(MyN) = sv1

        ' At-rest pressure always uses sv1 with the layer Ko, even when Sa and Sp use total
        ' stress.
        SPR.So(MyN) = Math.Max(0.0#, SPR.Sv(MyN) * SPR.Ko(MyN))        'K*v

        'do the passive pressure calc
        SPR.Sp(MyN) = KP_StressFac * svEff + 2.0# * SPR.c(MyN) * (KP_StressFac * (1.0# + alpha_KpC)) ^ 0.5

        ' Example: Kp = 3, svEff = 100, c = 10, alpha = 0 gives 300 + 2 * 10 * 1.732 = 334.6. The
        ' clamp only acts if svEff or c is negative.
        SPR.Sp(MyN) = Math.Max(0.0#, SPR.Sp(MyN))

        'record calc to xml
        If OptRecordXML = True And svEff <> 0.0# Then
            ' Sets every coef, sub1 and post(4) entry the active record used, so no active text
            ' carries over.
            coef(0) = "K" : sub1(0) = "p.h" : coef(1) = GREEK_Sigma : sub1(1) = "v.eff" : coef(2) = "+ 2 c (K" : sub1(2) = "p.h" : coef(3) = " (1+ " & GREEK_ALPHA : sub1(3) = "KpC" : coef(4) = "))" : post(4) = "0.5"
            If SPR.SoilType(MyN) = SoilType.Clay And ST.UndrainedAnalysis = UndrainedAnalyses.Method2_Su Then
                sub1(1) = "v.tot" : coef(2) = "+ 2 Su (K"
            End If
            Call MyXML.Add_MergeGeneric(GREEK_Sigma, "h.p.Rankine", pre, coef, sub1, post, Math.Round(SPR.Sp(MyN), 3), MyI.UnitS & " for horizontal ground.")
            Call MyXML.Add_SimpleEqual(GREEK_ALPHA, "KpC", Math.Round(alpha_KpC, 3), " factor for cohesive adhesion on vertical face.")
            Call MyXML.Add_SimpleEqual("K", "o", Math.Round(SPR.Ko(MyN), 3), " at-rest lateral pressure coef. from soil layer data.")
            Call MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "o", "K", "o", GREEK_Sigma, "v.Eff", Math.Round(SPR.So(MyN), 3), MyI.UnitS & " at-rest pressures for horizontal ground.")
        End If

    End Sub
    'Subroutine returns true at-rest, active, and passive prsesures from the soil spring class
    ''modified to zero out the soil spring pressures for deactivated springs '(need to add to the XML record
    ''NOTE: this sub does not modify the Sa and So values for the spring in any way.
    ''modified for svt in undrained clay analysis (Mode 1) (Case4) for studying vertical profile of behind wall suction or in front of wall suction
    ''mkodfed to allow for rankine or cap k kerasle as chosen by user for developing coeff (not for wall mobulzed coeff.)
    ''only modifes the Sp and Kp values
    Public Sub SoilSpringPressuresKpBase(ByVal MyN As Integer, ByVal sv1 As Double, ByRef SPR As SoilSpring, ByRef ST As Stage, ByRef aSuP As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result,
                                    ByVal SVT As Double, ByRef MyI As ProjectInformation)
        'Subroutine returns only true passive prsesures from the soil spring class for kpd in the active case for determing kpd (the wall is translating into the soil in the active case so we should use the point anchor passive presure for determing Kpd for the near-field strutural wall deformation)
        'the point diplacement coeffecinet (KpT) will be computed using a passive Kerisel factor in order to keep the breakdown on passive pressure calcs consistent (nomrlaly Kpd<KpT and Kerisel factors allow for a point-displacement passibe soil-spring coefficent lower that a pure rankine case)

        'on initial run definition of C_KaC and , CkpC, spring coeff not yet defined --- if we use slope effect, may need to revisit
        'them after a full run is complete (or better run extra iterations on the Kerisel stage when a wall batter slope is present (MOD-WHERE)
        Dim alpha_KaC As Double
        ' For an active spring this writes only Sp. Sa, So and Sv keep whatever they held before.
        Dim alpha_KpC As Double
        Dim KA_StressFac As Double      'KA factor (1-sin(phi))/(1+sin(phi))
        Dim KP_StressFac As Double      'Kp factor (1+sin(phi))/(1-sin(phi))
        Dim svEff As Double
        svEff = sv1

        'if this soil spring is deactivated, set all presures to zero and exit the sub
        If SPR.IsActive(MyN) = False Then
            ' Deactivation is the one path here that also zeroes Sa and So and sets Sv.
            SPR.Sp(MyN) = 0.0#
            SPR.Sa(MyN) = 0.0#
            SPR.So(MyN) = 0.0#
            SPR.Sv(MyN) = sv1
            Exit Sub
        End If


        alpha_KaC = 0.0#    'coef for kerisel active pressure on wall batter
        alpha_KpC = 0.0#    'coef for kerisel passive pressure on wall batter

        If ST.UseWallKaC = True Then alpha_KaC = aSuP
        If ST.UseWallKpC = True Then alpha_KpC = aSuP

        'set the vertical stress to use for this calc
        If SPR.SoilType(MyN) = SoilType.Clay Then       'Soil type clay
            Select Case ST.UndrainedAnalysis   'More complex option chosen here allows initial at-rest undrained pressures to be used.
                Case UndrainedAnalyses.none      'not clay, so let standard code handle this
                Case UndrainedAnalyses.Method1_InitialK   ''since SV is total stress at this point, remember it is treated as the total suction, so if we revert to the initial stress, we use that.
                    If SPR.InitialUndrained(MyN) = True Then    'revert to intial undrained pressures
                    End If
                ' Total stress is kept for clay under Method2_Su, as in SoilSpringPressures.
                Case UndrainedAnalyses.Method2_Su        'Stay with total vertibal soil stress here because we will come back later and add in the cohesive component [Su Kpd KEPU]
                    svEff = SVT
            End Select
        End If

        ' Same Rankine coefficients as SoilSpringPressures. Ka is needed only to derive Kp.
        KA_StressFac = (1.0# - Math.Sin(SPR.Fr(MyN))) / (1.0# + Math.Sin(SPR.Fr(MyN)))     'theta factor
        KP_StressFac = 1.0# / KA_StressFac                                'theta factor for a pulled base wall

        'record calc to xml
        If OptRecordXML = True And svEff <> 0.0# Then
            If SPR.SoilType(MyN) = SoilType.Clay And ST.UndrainedAnalysis = UndrainedAnalyses.Method2_Su Then
                Call MyXML.Add_SimpleEqual(GREEK_PHI, "u.stage." & MyN, Math.Round(SPR.Fr(MyN) * 180.0# / Math.PI, 2), "deg.")
                Call MyXML.Add_SimpleEqual("Su", "stage." & MyN, Math.Round(SPR.c(MyN), 3), MyI.UnitS & " total stress undrained shear strength.")
                Call MyXML.Add_SimpleEqual(GREEK_Sigma, "v.tot", Math.Round(svEff, 3), MyI.UnitS & " total vertical stress.")
                Call MyXML.Add_TwoParameterFraction("K", "pu.h", "1", "", "K", "a.h", Math.Round(KP_StressFac, 3), " Rankine, horizontal ground.")
            Else
                Call MyXML.Add_SimpleEqual(GREEK_PHI, "stage." & MyN, Math.Round(SPR.Fr(MyN) * 180.0# / Math.PI, 2), "deg.")
                Call MyXML.Add_SimpleEqual("c", "stage." & MyN, Math.Round(SPR.c(MyN), 3), MyI.UnitS & " either effective cohesion or undrained shear strength.")
                Call MyXML.Add_SimpleEqual(GREEK_Sigma, "v.eff", Math.Round(svEff, 3), MyI.UnitS & " effective vertical stress.")
                Call MyXML.Add_TwoParameterFraction("K", "p.h", "1", "", "K", "a.h", Math.Round(KP_StressFac, 3), " Rankine, horizontal ground.")
            End If
        End If

        ' Kp is recorded before this Caquot-Kerisel replacement, as in SoilSpringPressures.
        If ST.Resist_PressureMethod = 1 Then KP_StressFac = Kp_CaquotKerisel(SPR.Fr(MyN), 0, 0, True, True)

        ' Same passive formula as SoilSpringPressures, so the two routines give equal Sp for equal
        ' inputs.
        SPR.Sp(MyN) = KP_StressFac * svEff + 2.0# * SPR.c(MyN) * (KP_StressFac * (1.0# + alpha_KpC)) ^ 0.5

        SPR.Sp(MyN) = Math.Max(0.0#, SPR.Sp(MyN))

        'record calc to xml
        If OptRecordXML = True And svEff <> 0.0# Then
            'record coefficient and variable for active an passive corerections of Sa, Sp
            Dim coef(4) As String '- holds the coefficients at the start of each entry
            ' Local to this block, because only the passive record is built here.
            Dim pre(4) As String  'may holds primary symbol like sigma or K, so we can merge coef and signma, K
            Dim post(4) As String 'holds the post text (for font changessuper and sub-scripts)
            Dim sub1(4) As String ' holds the sub script
            '--- then add the rankike passive part
            coef(0) = "K" : sub1(0) = "p.h" : coef(1) = GREEK_Sigma : sub1(1) = "v.eff" : coef(2) = "+ 2 c (K" : sub1(2) = "p.h" : coef(3) = " (1+ " & GREEK_ALPHA : sub1(3) = "KpC" : coef(4) = "))" : post(4) = "0.5"
            If SPR.SoilType(MyN) = SoilType.Clay And ST.UndrainedAnalysis = UndrainedAnalyses.Method2_Su Then
                sub1(1) = "v.tot" : coef(2) = "+ 2 Su (K"
            End If

            Call MyXML.Add_MergeGeneric(GREEK_Sigma, "h.p.Rankine", pre, coef, sub1, post, Math.Round(SPR.Sp(MyN), 3), MyI.UnitS & " for horizontal ground.")
            Call MyXML.Add_SimpleEqual(GREEK_ALPHA, "KpC", Math.Round(alpha_KpC, 3), " factor for cohesive adhesion on vertical face.")

            ' So is reported as it stands. This routine never writes it for an active spring.
            Call MyXML.Add_SimpleEqual("K", "o", Math.Round(SPR.Ko(MyN), 3), " at-rest lateral pressure coef. from soil layer data.")
            Call MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "o", "K", "o", GREEK_Sigma, "v.Eff", Math.Round(SPR.So(MyN), 3), MyI.UnitS & " at-rest pressures for horizontal ground.")
        End If
    End Sub
    ''' <summary>
    ''' Maps ids 1 to 10 to Base64 text decoded as UTF-8. Ids 1 to 7 are messages and 8 to 10 are
    ''' licence status words.
    ''' </summary>
    Public Function GetFlowToken(ByVal id As Integer) As String
        Dim base64String As String = ""

        Select Case id

            ' Messages
            Case 1 : base64String = "T3RoZXI="
            Case 2 : base64String = "RXhpdA=="
            Case 3 : base64String = "UHJvZ3JhbSBub3QgbGljZW5zZWQuIFByb2dyYW0gd2lsbCBjbG9zZQ0KUGxlYXNlIHZpc2l0IHd3dy5kZWVwZXhjYXZhdGlvbi5jb20gYW5kIHB1cmNoYXNlIGEgbGljZW5zZS4="
            Case 4 : base64String = "VGhlIExpY2Vuc2UgY3JlZGVudGlhbHMgcHJvdmlkZWQgYXJlIGluY29ycmVjdC4gUGxlYXNlIGNoZWNrIGVhY2ggaW5wdXQgYW5kIHRyeSBhZ2Fpbg=="
            Case 5 : base64String = "UGxlYXNlIHNlbGVjdCB0aGUgY29ycmVjdCBmb3JtYXQgb2YgeW91ciBMaWNlbnNpbmcgTWV0aG9k"
            Case 6 : base64String = "IExpY2Vuc2Ugbm90IGZvdW5k"
            Case 7 : base64String = "RXJyb3IgY29ubmVjdGluZyB0byBzZXJ2ZXIu"

            ' Licence Statuses
            Case 8 : base64String = "YWN0aXZl"
            Case 9 : base64String = "ZGlzYWJsZWQ="
            Case 10 : base64String = "T0s="

        End Select

        ' Any id outside 1 to 10 returns an empty string without decoding.
        If base64String = "" Then
            GetFlowToken = ""
            Return GetFlowToken
        End If

        ' FromBase64String throws FormatException on malformed input, so every entry above must
        ' stay valid Base64.
        Dim base64EncodedBytes As Byte() = System.Convert.FromBase64String(base64String)
        GetFlowToken = System.Text.Encoding.UTF8.GetString(base64EncodedBytes)

        Return GetFlowToken

    End Function
    ''' <summary>
    ''' Returns 3 when the cloud service wrapper is created in licence mode 3. Returns -1 when
    ''' creating it throws, after the user has been told. Returns 0 otherwise.
    ''' </summary>
    Public Function GetInitialStructuralCode() As Integer

        ' Local variable(s) to hold information.
        Dim X As Integer

        ' Builds without VersionRelease never try the cloud service.
        If VersionRelease = True Then

            If DXremote.LicenseMode = 3 Then

                Try
                    ' Only the constructor sits in the Try, so any exception it raises leads to
                    ' -1.
                    DXremote.dcloud = New DeepExCloud.CloudServiceWrapper
                    X = 3
                Catch ex As Exception
                    ' Message 7 is used as both the text and the caption suffix, and is also kept
                    ' in tempsMG23.
                    Dim LicenseAuthorisedFormText1 As String = GetFlowToken(7)
                    MsgBox(LicenseAuthorisedFormText1, MsgBoxStyle.OkOnly, MyProgName & ": " & LicenseAuthorisedFormText1)
                    tempsMG23 = LicenseAuthorisedFormText1
                    X = -1
                End Try
            Else
                'not the cloud licence mode, return 0
                X = 0
            End If
        Else
            X = 0
        End If

        Return X

    End Function

End Module
