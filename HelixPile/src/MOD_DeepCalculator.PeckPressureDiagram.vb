Option Explicit On
Option Infer On
Imports HelixPile.Mod_Math
Imports System.Math
Partial Module MOD_DeepCalculator
#Region "PECK PRESSURE DIAGRAM"

    'PECK METHOD (Terzaghi and Peck, 1967, empirical method based on investigations of soils prior to 1967)
    'Built upon relationship between normal stresses against the support system and its deflection
    'Forces from 10PeckPressure (p)/mClay *(1-1.6c/Gh + GammH)

    '« DEFLECTION DECREASES
    '% OF EXCAVATED HEIGHT BEFORE REINFORCEMENT IS INSTALLED >>»


    '------------------------------------------------------------------------------------------
    '   Output variables pPeck excavation class
    '   OUTPUT: Peck's pressures [b,Pa]
    '------------------------------------------------------------------------------------------
    Public Function Ppeck(ByRef MyS As MOD_SoilSpringDeepEX.SoilSpring, ByVal MyN As Integer, ByVal gH1 As Double, ByVal Hcur As Double, ByVal H As Double, ByVal DK As Double, ByRef mClay As Double,
                              ByRef Use50PerCentLimitModification As Boolean,
                              ByRef tempECHO As String, ByRef MySpaceS As String, ByRef Mangle As Double, ByRef AlphaSur As Double,
                              ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result,
                              ByRef MyI As MODprojectInfo.ProjectInformation,
                              ByRef gHTOT As Double, ByRef OptSoftClayMethod As Integer) As Double

        pPeck = 0

        ' With zero excavation height the function returns 0 without echo or report output. This
        ' guard also keeps the 0.25 H divisors below from being zero.
        If H <> 0 Then
            'Variables
            'gH = effective unit weight of soil times excavated height
            'gHTOT form of pressure formulation on clays only uniquely
            Dim gH As Double, gHeff As Double
            Dim p1 As Double
            Dim Kcoulomb As Double

            ' Both parts start at zero, so a layer with no cohesive or no frictional component
            ' contributes nothing from that part to the sum.
            Dim pC As Double = 0
            Dim pF As Double = 0
            Dim mClayEff As Double = mClay
            Dim p As Double
            Dim BUG_Limit_Pressure As Double


            If OptRecordXML Then
                ' The ratio m is reported only for level ground, the same case in which it
                ' multiplies the frictional pressure.
                If Mangle <> 1.0 And AlphaSur = 0 Then
                    MyXML.Add_SimpleText("Ratio of active wedge force above excavation to Rankine active with horizontal ground.")
                    MyXML.Add_SimpleEqual("m", "ang", Math.Round(Mangle, 3), " ")
                End If
            End If

            ' IMPORTANT: GH ten it means by definition gH = Unit Weight*excavated height
            'Select case depending on analyst OPTION
            'p = Peck's pressures based on effective unit weight of soil time excavated height
            'b = US Units (english)
            'Pa = SI Units (metric)

            Select Case OptSoftClayMethod
                Case 0
                    gH = gH1
                    gHeff = gH
                    If OptRecordXML Then
                    End If
                Case 1
                    'Use total gamma H
                    gH = gHTOT
                    gHeff = gHTOT
                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Total gamma h formulation specified for Peck pressures on clays.")
                        MyXML.Add_SimpleText("For stiff clays effective gamma h is used")
                    End If
                ' In this mode the stability ratio uses total gH, while the soft clay pressure is
                ' built on effective gH1. Modes 0 and 1 use a single value for both.
                Case 2
                    '1st Method on soft clays using total gamma h
                    ' 2nd Method on soft clays using effective gamma h
                    '1st part Soft Clay p=Gh(1-1.4 x 4 (c or Su)/Gh)+ DK
                    '2nd part For stiff clays: surcharge pressure (Ppk)=mClay(H sine (45 + f/2)), where mClay from Table
                    ' For soft clays: surcharge pressure (Ppk)=Gh, and earth press
                    gH = gHTOT
                    'Soft clay effective stress
                    gHeff = gH1
                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Total gamma h formulation specified for Peck pressures on clays.")
                        MyXML.Add_SimpleText("For stiff clays effective gamma h is used")
                        MyXML.Add_SimpleText("For soft clays effective gamma h is used in 1st part")
                    End If
            End Select

            ' CLAY
            If MyS.c(MyN) > 0 And MyS.Fr(MyN) = 0 Then
                ' The clay diagrams apply only when friction is exactly zero. Any friction sends
                ' the layer to the frictional path, where cohesion reduces pressure. If c and
                ' friction are both zero, pC and pF stay 0 and the result is 0.
                tempECHO = tempECHO & MySpaceS & "* Peck solution with c' or Su = " & Math.Round(MyS.c(MyN), 3) & ", Friction= " & Math.Round(MyS.Fr(MyN) * 180 / PI, 3) & " deg" & vbNewLine


                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("Peck solution with effective cohesion or undrained shear strength, c", MyN, Math.Round(MyS.c(MyN), 3), MyI.UnitS)
                    MyXML.Add_SimpleEqual("" & Mod_Math.GREEK_GAMMA & " H", "", Math.Round(gH, 3), MyI.UnitS & " according to Peck is based on effective vertical stress at point.")
                End If

                '=========================================================================================================================
                '
                'Ratio should be gamma H ratio to c
                p1 = gH / MyS.c(MyN)
                'Also see Ref. (e), p.250.

                If OptRecordXML Then
                    Select Case OptSoftClayMethod
                        Case 0
                            MyXML.Add_TwoParameterFraction("rat", "stiff.clay", "" & Mod_Math.GREEK_GAMMA & " H", "exc.", "c or Su", "", Math.Round(p1, 3), " using gamma H as effective stress at excavation level.")
                        Case 1, 2
                            MyXML.Add_TwoParameterFraction("rat", "stiff.clay", "" & Mod_Math.GREEK_GAMMA & " H", "exc.", "c or Su", "", Math.Round(p1, 3), " using gamma H as total stress at excavation level.")
                    End Select
                End If

                'Stiff clays
                If p1 <= 4 Then
                    ' The stiff clay peak always uses the effective gH1, whatever
                    ' OptSoftClayMethod is. With mClay = 0.3 and gH1 = 100, p = 30.
                    p = mClayEff * gH1
                    If OptRecordXML Then
                        MyXML.Add_SimpleText("ratio is smaller equal than 4, thus stiff clay apparent earth pressure diagram applies:")
                        MyXML.Add_TwoParameterMultiply("Maximum apparent earth pressure p", "a.1", "m", "stiff.clays", "" & Mod_Math.GREEK_GAMMA & " H", "exc.", Math.Round(p, 3), MyI.UnitS, Math.Round(mClayEff, 3), Math.Round(gH, 3))
                    End If

                    tempECHO = tempECHO & MySpaceS & "* Stiff clay solution max pressure pA1 = mClay x gH = " & Math.Round(mClayEff, 3) & " x " & Math.Round(gH, 3) & "= " & Math.Round(p, 3) & MyI.UnitS & vbNewLine

                    ' Depth calculations ( Lateral pressure at EP = p) Eq.19 page 309
                    'note EP is effective pressure at work point, this one ralso includes water pressure (see larson)
                    If Hcur < (0.25 * H) Then
                        ' Top quarter ramps linearly from 0 at the surface to p at 0.25 H. With H
                        ' = 10 and p = 30 the slope is 12, so Hcur = 1 gives 12. Hcur is taken as
                        ' depth below the top, between 0 and H.
                        BUG_Limit_Pressure = p / (0.25 * H)
                        pC = BUG_Limit_Pressure * Hcur

                        If OptRecordXML Then
                            MyXML.Add_SimpleText("Point falls within 25% of top excavation height, thus apparent pressure:")
                            MyXML.Add_FractionTwoByOne("p", "c1", "p", "a.1", "", "H", "cur", "", "0.25 H", "exc.", "", Math.Round(pC, 3), MyI.UnitS)
                            MyXML.Add_SimpleEqual("H", "cur", Math.Round(Hcur, 3), MyI.UnitL)
                        End If

                    ElseIf Hcur > (0.75 * H) Then
                        If OptRecordXML Then
                            MyXML.Add_SimpleText("Point falls within 25% of bottom excavation height, thus apparent pressure:")
                        End If

                        ' Bottom quarter uses the same slope as the top, falling from p at 0.75 H
                        ' to 0 at H. With H = 10, p = 30 and Hcur = 9: 30 - 12 x (9 - 7.5) = 12.
                        BUG_Limit_Pressure = p / (0.25 * H)

                        pC = p - (BUG_Limit_Pressure * (Hcur - (0.75 * H)))


                        If OptRecordXML Then
                            MyXML.Add_OneParameterMergeTwoParameterFraction("p", "c1", "p", "a.1", "-", "(Hcur - 0.75 Hexc) p", "a.1", "0.25 H", "exc.", Math.Round(pC, 3), MyI.UnitS)
                            MyXML.Add_SimpleEqual("H", "cur", Math.Round(Hcur, 3), MyI.UnitL)
                        End If

                        'Limit pressure reduction to 50% of original value per Bug Clough
                        If Use50PerCentLimitModification = True Then
                            'Per Bug Clough .50
                            If Hcur >= (0.875 * H) Then
                                ' Between 0.875 H and the base the pressure holds at half of p
                                ' and never drops below it. With H = 10, p = 30 and Hcur = 9:
                                ' 0.5 x 30 = 15, not the 12 the plain taper gives.
                                pC = 0.5 * p
                                If OptRecordXML Then
                                    MyXML.Add_SimpleText("50% minimum apparent earth pressure modification applied.")
                                    MyXML.Add_SimpleEqual("p", "c1", Math.Round(pC, 3), MyI.UnitS)
                                End If
                            End If
                        End If

                    Else
                        ' Between 25% and 75% of the height the full peak pressure p applies
                        ' unchanged.
                        pC = p
                        If OptRecordXML Then
                            MyXML.Add_SimpleEqual("Point falls within 25 to 75% of Hexc, thus apparent pressure p", "c1", Math.Round(pC, 3), MyI.UnitS)
                        End If
                    End If

                    ' Slope Angle
                    pC = Mangle * pC

                    ' Mangle = 1 means no slope or bench effect. In that case the multiplication
                    ' leaves pC unchanged and nothing is reported.
                    If Mangle <> 1.0 And OptRecordXML Then
                        MyXML.Add_SimpleText("Ground surface is sloped or benched, increase apparent pressure:")
                        MyXML.Add_TwoParameterMultiply("p", "c1", "(1 + sin(" & Math.Round(AlphaSur * 180 / PI, 2) & "deg))", "", "p", "c1", Math.Round(pC, 3), MyI.UnitS)
                    End If

                Else
                    'Unit Weight of Clay = gH(1-1.4 x 4 x (c or Su)/gH)+ DK
                    p = gHeff * (1.0 - 1.6 * MyS.c(MyN) / gH + DK)
                    '
                    tempECHO = tempECHO & MySpaceS & "* Soft clay solution, max pressure pA1 = gH (1-0.4 x 4 x (c or Su)/gH +DK = " & vbNewLine

                    If OptRecordXML Then
                        MyXML.Add_ThreeParameterMerge("p", "a.1", "" & GREEK_GAMMA & " H", "exc.", "", "-", "", "0.4 x 4 x c", "", "", "+", GREEK_DELTA_CAP & "K " & GREEK_GAMMA & " H", "", "", "", Math.Round(p, 3), MyI.UnitS)
                    End If

                    ' The soft clay diagram ramps over the top quarter only and then stays at p
                    ' down to the base, with no bottom taper. The factor 1.6 is 0.4 x 4. With
                    ' gHeff = gH = 200, c = 40 and DK = 0: p = 200 x (1 - 0.32) = 136.
                    If Hcur < (0.25 * H) Then
                        BUG_Limit_Pressure = p / (0.25 * H)
                        pC = BUG_Limit_Pressure * Hcur

                        If OptRecordXML Then
                            MyXML.Add_SimpleText("Point falls within 25% of top excavation height, thus apparent pressure:")
                            MyXML.Add_FractionTwoByOne("p", "c1", "p", "a.1", "", "H", "cur", "", "0.25 H", "exc.", "", Math.Round(pC, 3), MyI.UnitS)
                            MyXML.Add_SimpleEqual("H", "cur", Math.Round(Hcur, 3), MyI.UnitL)
                        End If

                        'Point falls below 25% of Hexc, Lateral pressure at EP = p   Eq.19 page 309
                    Else
                        pC = p
                        If OptRecordXML Then
                            MyXML.Add_SimpleEqual("Point falls below 25% of Hexc, thus apparent pressure p", "c1", Math.Round(pC, 3), MyI.UnitS)
                        End If
                    End If
                    '=================================================================================================
                    ' Slope Angle
                    pC = Mangle * pC

                    If Mangle <> 1.0 And OptRecordXML Then
                        MyXML.Add_SimpleText("Ground surface is sloped, increase apparent pressure:")
                        MyXML.Add_TwoParameterMultiply("p", "c", "(1 + sin(" & Math.Round(AlphaSur * 180 / PI, 2) & "deg))", "", "p", "c1", Math.Round(pC, 3), MyI.UnitS)
                    End If

                End If
            End If
            '===================================================
            'End of clay condition

            'Limit pressure
            pC = Math.Max(pC, 0)
            '==================================
            If pC > 0 Then
                ' The cohesive value is echoed here before the frictional step can replace it with
                ' a negative term.
                tempECHO = tempECHO & MySpaceS & "* Cohesive pressure: pC = " & Math.Round(pC, 3) & MyI.UnitS & vbNewLine

                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("Apparent pressure at point due to cohesive component p", "c", Math.Round(pC, 3), MyI.UnitS)
                End If
            End If

            If MyS.Fr(MyN) > 0 Then
                'Friction pressure = 0.65 gammaH Ka
                'verticle pressure for Soils with cohesion =ghKa-2c(Ka)^0.5

                If OptRecordXML Then
                    MyXML.Add_SimpleText("Effective friction angle greater than 0, consider frictional component in Peck apparent pressures:")
                End If
                '=========================================
                If AlphaSur <> 0 Then
                    If OptRecordXML Then
                        ' Coulomb Ka is taken for a vertical wall back (PI / 2), ground inclined
                        ' at AlphaSur and zero wall friction. Only this call receives MyXML, so
                        ' the Ka steps appear in the report only when recording.
                        Kcoulomb = Coulomb_Ka(MyS.Fr(MyN), PI / 2, AlphaSur, 0.0, True, True, MyXML)
                    Else
                        Kcoulomb = Coulomb_Ka(MyS.Fr(MyN), PI / 2, AlphaSur, 0.0, True, True)
                    End If
                Else
                    ' On level ground Rankine Ka is used. Friction is held in radians. At 30 deg,
                    ' sin = 0.5, so Ka = 0.5 / 1.5 = 1/3.
                    Kcoulomb = (1.0 - Sin(MyS.Fr(MyN))) / (1.0 + Sin(MyS.Fr(MyN)))

                    If OptRecordXML Then
                        MyXML.Add_SimpleEqual("Effective friction angle " & Mod_Math.GREEK_PHI, MyN, Math.Round(MyS.Fr(MyN) * 180 / PI, 2), "degrees")
                        MyXML.Add_TwoParameterFraction("K", "a.Rankine", "1- sin(" & Mod_Math.GREEK_PHI & ")", "", "1+ sin(" & Mod_Math.GREEK_PHI & ")", "", Math.Round(Kcoulomb, 3), " ")
                    End If
                End If

            End If
            '==========================================================================
            'Ka is Coulomb coefficient including Equation

            ' Lateral pressure at EP = p =0.65 kA gammaH (Peck, 1969) at working point of wall
            '==========================================================================

            If MyS.Fr(MyN) > 0 Then
                ' Frictional pressure is uniform over the wall height and always uses the
                ' effective gH1. With Ka = 1/3 and gH1 = 120, pF = 26.
                pF = 0.65 * Kcoulomb * gH1
                tempECHO = tempECHO & MySpaceS & "* frictional pressure = 0.65 * kA.rankine * gH.eff = " & Math.Round(pF, 3) & MyI.UnitS & vbNewLine

                If OptRecordXML Then
                    MyXML.Add_SimpleEqual("" & Mod_Math.GREEK_GAMMA & " H", "", Math.Round(gH1, 3), MyI.UnitS & " according to Peck is based on effective vertical stress at point.")
                    MyXML.Add_TwoParameterMultiply("p", Mod_Math.GREEK_PHI, "0.65 K", "a", "" & Mod_Math.GREEK_GAMMA & " H", "", Math.Round(pF, 3), MyI.UnitS & " Peck pressure due to friction angle.")
                End If

                ' On sloped ground the Coulomb Ka already includes AlphaSur, so the bench ratio
                ' Mangle scales pF only when the surface is level. Clay pressures, by contrast,
                ' are scaled by Mangle whatever AlphaSur is.
                If Mangle <> 1.0 And AlphaSur = 0 Then
                    'added 1.1.08 multiple
                    'mangle is ratio of wedge + Rankine*area/Rankine*area
                    'wedgeForce/Rankine force
                    pF = Mangle * pF

                    If OptRecordXML Then
                        MyXML.Add_TwoParameterMultiply("p", "f1", "m", "ang", "p", "f1", Math.Round(pF, 3), MyI.UnitS & " to account for irregular bench cut.")

                    End If
                End If
            End If

            'Soil have both a cohesive and frictional component for Peck Diagram, cohesion part is negative
            If MyS.Fr(MyN) > 0 And MyS.c(MyN) > 0 Then
                ' Because the clay branch needs zero friction, pC is still 0 when this runs and is
                ' replaced by a negative cohesion term. With a bench the active coefficient is
                ' divided by Mangle, so Mangle must not be zero here.
                If Mangle <> 1.0 And AlphaSur = 0 Then
                    '-2Kc sqrt(ka1/ka) page 319
                    pC = -2 * MyS.c(MyN) * Sqrt(Kcoulomb / Mangle)

                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Soil have both a cohesive and a frictional component for Peck diagram, cohesion component is negative:")
                        MyXML.Add_SimpleEqual("c", MyN, Math.Round(MyS.c(MyN), 3), MyI.UnitS)
                        MyXML.Add_TwoParameterFraction("K", "a1", "K", "a", "m", "Ang", Math.Round(Kcoulomb / Mangle, 3), " ")
                        MyXML.Add_ThreeParameterMerge("p", "c.1", "-2", "", "", "", "", "c", "", "", "", "K", "a1", "0.5", "", Math.Round(pC, 3), MyI.UnitS)
                    End If

                Else
                    '-2Kc sqrt(ka)
                    pC = -2 * MyS.c(MyN) * Sqrt(Kcoulomb)

                    If OptRecordXML Then
                        MyXML.Add_SimpleText("Soil have both a cohesive and a frictional component for Peck diagram, cohesion component is negative:")
                        MyXML.Add_SimpleEqual("c", MyN, Math.Round(MyS.c(MyN), 3), MyI.UnitS)
                        MyXML.Add_ThreeParameterMerge("p", "c.1", "-2", "", "", "", "", "c", "", "", "", "K", "a", "0.5", "", Math.Round(pC, 3), MyI.UnitS)
                    End If
                End If
            End If

            If pC > 0 Then
                tempECHO = tempECHO & MySpaceS & "* Cohesive pressure: pC = " & Math.Round(pC, 3) & MyI.UnitS & vbNewLine
            End If

            If pF > 0 Then
                tempECHO = tempECHO & MySpaceS & "* Frictional pressure: pF = " & Math.Round(pF, 3) & MyI.UnitS & vbNewLine
            End If

            'pPeck, no tension condition null
            If pF > 0 And MyS.c(MyN) > 0 Then
                ' Both branches clamp at zero, so the result is never negative (no tension). With
                ' pF = 26 and pC = -11.55 the Peck pressure is 14.45.
                pPeck = Math.Max(pF + pC, 0)
            Else
                pPeck = pF + pC
                pPeck = Math.Max(pPeck, 0)
            End If

            If OptRecordXML Then
                MyXML.Add_TwoParameterAdd("Peck pressure at point P", "peck", "p", Mod_Math.GREEK_PHI, "p", "c", Math.Round(pPeck, 3), MyI.UnitS & " but greater than zero.")
            End If

            tempECHO = tempECHO & MySpaceS & "* Peck pressure: P = " & Math.Round(pPeck, 3) & MyI.UnitS & vbNewLine
        End If

        Return pPeck

    End Function

#End Region

End Module
