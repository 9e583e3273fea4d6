' Computes the nominal flexural resistance of a symmetric box section about one axis and writes
' each step of the derivation to the report object as it goes. A single function runs in a fixed
' order. Web slenderness sets Rpc, and for slender webs it also sets a replacement moment. Flange
' slenderness sets Rf, and the closed-box torsional constant gives the limiting lengths Lp and Lr.
' The unbraced length then picks the plateau or the interpolated formula. Helper functions supply
' the effective width, Fyr and Rb, and the moment stays in kip-inches until a final division by 12
' returns kip-feet.
Partial Module MOD_SteelBeamCalculator


    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' Returns Mn in kip-feet for the axis chosen by IsXaxis. In this body IsCompactFlex is the
        ''' only argument assigned directly, and only to True when the web is compact; otherwise it
        ''' keeps the caller's value. Lamda_Rweb, Lamda_Rflange and Fcr are passed through to the
        ''' helper calls.
        ''' </summary>
        Public Function AASHTO_9TH_BOX_Mnx_Mny(ByRef S As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef IsXaxis As Boolean, ByRef IsCompactFlex As Boolean, ByRef Lamda_Rweb As Double, _
 ByRef Lamda_Rflange As Double, ByRef Fcr As Double) As Double

            'AASHTO box section manual
            'CHAPTER 6, pdf page 654
            'Last Revised: 3/15/2023
            'section 6.9.4.2.1 pg. 6-117
            'Properties: S_xx, Z_xx, S_yy, Z_yy


            'In page 666 subgroup 7. AASHTO defines different sections and their bracket formula  i.e. w.
            'Web design of box section

            'd is taken as d=D and also for bottom and top flanges of a box
            Dim d As Double
            Dim d_Dashed As Double
            ' Mp starts as Fy times the elastic modulus, reported as Myce. The slender-web branch
            ' overwrites it, and whatever value it ends with drives Lp and both Mn formulas.
            Dim Mp As Double
            ' Fy times the plastic modulus, reported as Mpe; it is read only by the noncompact web
            ' interpolation.
            Dim Myfcth As Double
            Dim Rh_Web As Double
            Dim Rpc As Double
            Dim Rf As Double
            Dim lamdaW As Double
            Dim lamdaPW1 As Double
            Dim lamdaPW2 As Double
            Dim lamda As Double
            Dim Lamda_pf As Double
            Dim Lamda_rf As Double
            Dim Kfc As Double
            Dim Kfc_LamdaRange As Double
            Dim Lb As Double
            Dim Lp As Double
            Dim Lr As Double
            Dim Rb As Double
            Dim Mn As Double
            Dim Fyr As Double
            Dim bu1 As Double
            Dim bu2 As Double
            Dim J As Double
            Dim Ao As Double
            Dim Bo As Double
            Dim H_Dashed As Double
            Dim bf_b As Double
            Dim tP_Flange As Double
            Dim tP_Web As Double
            Dim b0 As Double
            ' bu is reused: a 0-to-1 slenderness ratio in the noncompact branch, and an effective
            ' area b0 tP in the slender branch.
            Dim bu As Double
            Dim kc As Double
            Dim Val1 As Double
            Dim Rf_Reduction As Double
            Dim PassK As Double
            Dim Prime_lamda As Double

            If IsXaxis Then
                MyXML.Add_SimpleText("Examine strong axis for box section")
                ' Half the depth is taken because the section is symmetric. For D = 10 in and tP =
                ' 0.25 in, d = 5 and lamdaW becomes 2 d / tP = 40.
                d = S.D / 2
                MyXML.Add_TwoParameterMultiply("D", "ce", "0.5", "", "D", "", System.Math.Round(d, 3), " in for symmetrical section")
            Else
                MyXML.Add_SimpleText("Examine weak axis for box section")
                d = S.bf / 2
                MyXML.Add_TwoParameterMultiply("D", "ce", "0.5", "", "b", "f", System.Math.Round(d, 3), " in for symmetrical section")
            End If
            ' d_Dashed copies d, so the Dce/Dcpe ratio in lamdaPW1 is 1 and the compact limit
            ' reduces to 3.1 sqrt(E/Fy).
            d_Dashed = d

            MyXML.Add_SimpleEqual("D", "cpe", System.Math.Round(d, 3), "in same as Dce (depth in compression for plastic moment)")


            'Slenderness Ratio for Webs, Eq. 6.12.2.2.2c-2
            lamdaW = 2 * d / S.tP
            MyXML.Add_TwoParameterFraction(Mod_Math.GREEK_Lamda, "w", "2 D", "ce", "t", "", System.Math.Round(lamdaW, 3), ", Eq. 6.12.2.2.2c-2")
            'define compact

            lamdaPW1 = 3.1 * (d / d_Dashed) * System.Math.Sqrt(S.E / S.Fy)
            ' With E = 29000 ksi and Fy = 50 ksi, sqrt(E/Fy) = 24.08, so lamdaPW1 = 74.66 and
            ' lamdaPW2 below is 110.78.
            MyXML.Add_OneParameterMergeTwoParameterFraction(Mod_Math.GREEK_Lamda, "pw", "3.1 Dce/Dcpe", "", "", "E", "s", "f", "y", System.Math.Round(lamdaPW1, 3), ", Eq. 6.12.2.2.2c-3", "0.5")

            If IsXaxis Then
                Mp = S.Fy * S.Sxx
                Myfcth = S.Fy * S.Zxx
                MyXML.Add_TwoParameterMultiply("M", "yce", "S", "xx", "f", "y", System.Math.Round(Mp, 3), "k-in")
                MyXML.Add_TwoParameterMultiply("M", "pe", "Z", "xx", "f", "y", System.Math.Round(Myfcth, 3), "k-in")
            Else
                Mp = S.Fy * S.Syy
                Myfcth = S.Fy * S.Zyy
                MyXML.Add_TwoParameterMultiply("M", "yce", "S", "yy", "f", "y", System.Math.Round(Mp, 3), "k-in")
                MyXML.Add_TwoParameterMultiply("M", "pe", "Z", "yy", "f", "y", System.Math.Round(Myfcth, 3), "k-in")
            End If

            ' Three-way web classification: at or below lamdaPW1 is compact, at or below lamdaPW2
            ' is noncompact, and above that is slender; equality falls into the less severe class.
            If lamdaW <= lamdaPW1 Then
                IsCompactFlex = True
                MyXML.Add_SimpleText("Section is classified as compact for flexure.")
                If IsXaxis Then
                    ' Rpc is Z over S, so Rpc times Mp equals Fy Z and a compact web lets Mn reach
                    ' the plastic moment.
                    Rpc = S.Zxx / S.Sxx
                    MyXML.Add_FractionSimple("R", "pc", "", "Z", "xx", "", "", "S", "xx", "", "", System.Math.Round(Rpc, 3), ", Eq. 6.12.2.2.2c-4")
                Else
                    Rpc = S.Zyy / S.Syy
                    MyXML.Add_FractionSimple("R", "pc", "", "Z", "yy", "", "", "S", "yy", "", "", System.Math.Round(Rpc, 3), ", Eq. 6.12.2.2.2c-4")
                End If

            Else
                lamdaPW2 = 4.6 * System.Math.Sqrt(S.E / S.Fy)
                MyXML.Add_OneParameterMergeTwoParameterFraction(Mod_Math.GREEK_Lamda, "pw", "4.6", "", "", "E", "s", "f", "y", System.Math.Round(lamdaPW2, 3), ", Eq. 6.12.2.2.2c-6", "0.5")
                If lamdaW <= lamdaPW2 Then
                    MyXML.Add_SimpleText("Section is classified as non-compact")
                    Rh_Web = 1
                    MyXML.Add_SimpleEqual("R", "h", System.Math.Round(Rh_Web, 3), " hybrid factor=1, 6.10.1.10.1 for symmetrical sections")

                    ' With Rh = 1, Val1 is 1 - S/Z, the relative gap between the elastic and
                    ' plastic moments.
                    Val1 = 1 - Rh_Web * Mp / Myfcth
                    MyXML.Add_OneParameterMergeTwoParameterFraction("val", "1", "1", "", "-", "Rf M", "yce", "M", "pe", System.Math.Round(Val1, 3), " intermediate parameter")
                    bu = (lamdaW - lamdaPW1) / (lamdaPW2 - lamdaPW1)
                    MyXML.Add_FractionTwoByTwo("val", "2", Mod_Math.GREEK_Lamda, "w", "", "-" & Mod_Math.GREEK_Lamda, "pw", "", Mod_Math.GREEK_Lamda, "rw", "", "-" & Mod_Math.GREEK_Lamda, "pw", "", System.Math.Round(bu, 3), " interim parameter")

                    ' m is 1 minus the product of (1 - Rh Myce/Mpe), the val1 shown in the report,
                    ' and val2. Example: lamdaW = 90 with the limits above gives val2 =
                    ' 15.34/36.14 = 0.424.
                    Prime_lamda = 1 - Val1 * bu
                    MyXML.Add_TwoParameterMultiply("m", "", "1 - val", "1", " val", "2", System.Math.Round(Prime_lamda, 3), " from Eq. 6.12.2.2.c-7")
                    ' Capping m at 1 keeps Rpc at or below Mpe/Myce, the compact value.
                    Prime_lamda = System.Math.Min(Prime_lamda, 1)

                    MyXML.Add_TwoParameterMinComma("m", "", "m", "", "1", "", System.Math.Round(Prime_lamda, 3), "")
                    ' At lamdaW = lamdaPW1 (val2 = 0) this gives the compact Z/S. At lamdaPW2
                    ' (val2 = 1), m is Myce/Mpe and Rpc becomes exactly 1, so Rpc is continuous
                    ' across both limits.
                    Rpc = Prime_lamda * Myfcth / Mp
                    MyXML.Add_FractionSimple("R", "pc", "", "m M", "pe", "", "", "M", "yce", "", "", System.Math.Round(Rpc, 3), ", Eq. 6.12.2.2.c-7")
                Else
                    'AASHTO will copy the same webs calculation of Mu
                    MyXML.Add_SimpleText("Calculate effective width factors for flange with Table 6.9.4.2.2b-1, Rpc set to 1")

                    ' The slender branch treats the compression plate as thickness tP with a clear
                    ' width of the plate dimension minus 3 tP: bf for the strong axis, D for the
                    ' weak axis. This is the same width used for lamda further down.
                    bu1 = S.tP
                    If IsXaxis Then
                        bu2 = S.bf - 3 * S.tP
                    Else
                        bu2 = S.D - 3 * S.tP
                    End If

                    ' Cold-formed and hot-rolled sections differ only in kc. The three constants
                    ' are reported as c1, c2 and c3 and handed to the effective-width helper.
                    If S.IsColdFormed Then
                        kc = 0.22
                        Kfc = 1.38
                        Kfc_LamdaRange = 0
                    Else
                        kc = 0.2
                        Kfc = 1.38
                        Kfc_LamdaRange = 0
                    End If
                    MyXML.Add_SimpleEqual("c", "1", System.Math.Round(kc, 3), " ")
                    MyXML.Add_SimpleEqual("c", "2", System.Math.Round(Kfc, 3), " ")
                    MyXML.Add_SimpleEqual("c", "3", System.Math.Round(Kfc_LamdaRange, 3), " ")
                    ' The strong axis passes Lamda_Rweb and the weak axis passes Lamda_Rflange.
                    ' Both share Fcr, which is later passed to the Rb helper as well.
                    If IsXaxis Then
                        'For web (y direction)
                        'Plated elements or projecting elements of rectangular HSS under uniform compression
                        b0 = AASHTO_9TH_be(bu2, bu1, Lamda_Rweb, S.Fy, Fcr, kc, Kfc, Kfc_LamdaRange, MyXML)


                    Else
                        b0 = AASHTO_9TH_be(bu2, bu1, Lamda_Rflange, S.Fy, Fcr, kc, Kfc, Kfc_LamdaRange, MyXML)

                    End If

                    ' Rpc is fixed at 1 here, so web slenderness enters Mn only through the
                    ' rebuilt Mp below. Bo and both plate thicknesses all equal tP.
                    Rpc = 1
                    Bo = S.tP
                    tP_Flange = S.tP
                    tP_Web = S.tP

                    'For width

                    If IsXaxis Then
                        'Ap is cross-sectional area of the pressure flange in Iw and Sxx should be web values
                        b0 = System.Math.Max(b0, 0)
                        ' b0 was clamped at zero just above, so bu cannot go negative. Ao here is
                        ' two plates of depth D and thickness tw; it feeds only RadicalSqrt and is
                        ' reassigned later for J.
                        Ao = 2 * S.D * S.tw
                        bu = b0 * S.tP
                        PassK = 4 * S.tP * S.tP
                        bf_b = S.bf * S.tP
                        H_Dashed = S.D
                    Else
                        'Ap is cross-sectional area of the pressure flange in Iy and Sxx should be flange value, switch b0 and bu
                        'Plated elements or projecting elements of rectangular HSS under uniform compression
                        b0 = System.Math.Max(b0, 0)
                        ' Weak-axis mirror of the block above: bf and D trade places, and the
                        ' plate thickness is tP instead of tw.
                        Ao = 2 * S.bf * S.tP
                        bu = b0 * S.tP
                        PassK = 4 * S.tP * S.tP
                        bf_b = S.D * S.tP
                        H_Dashed = S.bf
                    End If


                    'Direction with maximum slenderness ratio
                    'Determine d for Two 6.11.1.2 with tension and compression
                    Dim RadicalSqrt As Double

                    'Eq 6.12.2.2.2c-12
                    RadicalSqrt = bf_b + Ao + PassK - bu
                    ' d is rebuilt from the plate areas by taking the positive square root,
                    ' dividing by 8 tP and subtracting tP; it replaces the half-depth set at the
                    ' top. A negative radicand gives NaN, which carries through Mp into Mn.
                    d = (RadicalSqrt + System.Math.Sqrt(RadicalSqrt ^ 2 + 2 * bu * PassK - 2 * (PassK ^ 2))) / (8 * S.tP) - S.tP

                    'cross section composed of two rectangles with different thickness
                    'Different t for Two 6.11.1.2 tension and compression

                    'Eq 6.12.2.2.2-11
                    Dim TotalThickne As Double
                    TotalThickne = d + S.tP

                    ' Mp is overwritten with Fy times this sum. For slender webs, the Myce used in
                    ' Lp and in both Mn formulas therefore comes from here rather than from Fy S.
                    Mp = S.Fy * (bu / TotalThickne * (d * Bo / 2 + Bo ^ 2 / 3) + bf_b * (H_Dashed + tP_Flange / 2) + tP_Web * (H_Dashed ^ 2 + Bo ^ 2 - 7 * TotalThickne ^ 2 / 3 + 3 * TotalThickne * Bo - 3 * d ^ 3 / (3 * (TotalThickne))))


                End If


            End If

            ' This default is replaced in every branch of the flange classification below.
            Rf = 1
            MyXML.Add_SimpleText("Classify hollow structural section for compact/noncompact status, Table 6.9.4.2.1, pg. 6-117")
            'WebLamda = b/tb=2d/t

            If IsXaxis Then
                ' With bf = 10 in and tP = 0.25 in, lamda = 9.25 / 0.25 = 37.
                lamda = (S.bf - 3 * S.tP) / S.tP
                MyXML.Add_FractionTwoByOne(Mod_Math.GREEK_Lamda, "f", "b", "f", "", "- 3 t", "p", "", "t", "p", "", System.Math.Round(lamda, 3), " simplified approach assuming round corners")
            Else
                lamda = (S.D - 3 * S.tP) / S.tP
                MyXML.Add_FractionTwoByOne(Mod_Math.GREEK_Lamda, "f", "D", "", "", "- 3 t", "p", "", "t", "p", "", System.Math.Round(lamda, 3), " simplified approach assuming round corners")
            End If


            'Lamda definitions for cold-formed and hot rolled HSS
            If S.IsColdFormed Then
                ' Cold-formed sections get the lower limit. For Fy = 50 ksi, hot rolled gives 1.4
                ' times 24.08 = 33.72, and Lamda_rf below is 1.56 times that, or 52.60.
                Lamda_pf = 1.28 * System.Math.Sqrt(S.E / S.Fy)
                MyXML.Add_SimpleText(Mod_Math.GREEK_Lamda & "rf= 1.28 (E/Fy)^0.5 =  " & System.Math.Round(Lamda_pf, 3) & " for cold formed HSS")
            Else
                Lamda_pf = 1.4 * System.Math.Sqrt(S.E / S.Fy)
                MyXML.Add_SimpleText(Mod_Math.GREEK_Lamda & "rf= 1.4 (E/Fy)^0.5 =  " & System.Math.Round(Lamda_pf, 3) & " for hot rolled HSS")
            End If
            Lamda_rf = 1.56 * Lamda_pf

            ' Rf falls linearly from 1 at Lamda_pf to 0.85 at Lamda_rf and is continuous at both
            ' ends. For lamda = 37 with the limits above, val_rf = 3.28/18.88 = 0.174, so Rf = 1 -
            ' 0.026 = 0.974.
            If (lamda < Lamda_pf) Then
                Rf = 1
                MyXML.Add_SimpleEqual("R", "f", "1", " for compact sections 6.12.2.2.2c-11")
            ElseIf (lamda > Lamda_rf) Then
                Rf = 0.85
                MyXML.Add_SimpleEqual("R", "f", "0.85", " for slender sections 6.12.2.2.2c-16")
            Else
                MyXML.Add_TwoParameterMultiply(Mod_Math.GREEK_Lamda, "rf", "1.56", "", Mod_Math.GREEK_Lamda, "pf", System.Math.Round(Lamda_rf, 3), ", Eq. 6.12.2.2.2c-13")
                Rf = 1 - 0.15 * (lamda - Lamda_pf) / (Lamda_rf - Lamda_pf)
                Rf_Reduction = 0.15 * (lamda - Lamda_pf) / (Lamda_rf - Lamda_pf)
                Rf = System.Math.Min(Rf, 1)
                MyXML.Add_FractionTwoByTwo("val", "rf", Mod_Math.GREEK_Lamda, "f", "", "-" & Mod_Math.GREEK_Lamda, "pf", "", Mod_Math.GREEK_Lamda, "rf", "", "-" & Mod_Math.GREEK_Lamda, "pf", "", System.Math.Round(Rf_Reduction, 3), ", part of Eq. 6.12.2.2.2c-14")
                MyXML.Add_TwoParameterSubtract("R", "f", "1", "", "val", "rf", System.Math.Round(Rf, 3), " but equal or smaller than 1, Eq. 6.12.2.2.2c-14")
            End If
            '********Rpc FOR HSS (SECTIONS 6.12.2.2.2a and 6.12.2.2.2b)

            Lb = MyB.Lb * MyB.Kx * MyI.ConvLD
            ' Lb above is the member length scaled by MyB.Kx and MyI.ConvLD, so it can be compared
            ' with Lp and Lr in inches. Fyr sets the stress reached at Lr.
            Fyr = AASHTO_9TH_fyr(S, MyXML)

            'Torsional constant of the closed box, Eq. 6.12.2.2.2e-3
            Dim BF_Dash As Double
            Dim D_Dash As Double
            Dim SumB_t As Double

            ' Ao is reassigned here as the area enclosed by the wall midlines, so the value from
            ' the slender-web branch no longer applies.
            Ao = (S.bf - S.tP) * (S.D - S.tP)
            MyXML.Add_SimpleEqual("A", "o", "(bf - tP)(D - tP) =" & System.Math.Round(Ao, 3), "in2")
            BF_Dash = S.bf - S.tP
            D_Dash = S.D - S.tP
            ' The sum counts two walls of each midline width over tP. For a 10 x 10 x 0.25 in box,
            ' Ao = 95.06, the sum is 156, and J = 4 times 95.06 squared over 156 = 231.7 in4.
            SumB_t = 2 * (BF_Dash / S.tP + D_Dash / S.tP)
            J = 4 * Ao ^ 2 / SumB_t
            MyXML.Add_SimpleEqual("J", "", "4 Ao^2/Sum(bm/t) = " & System.Math.Round(J, 2), "in4, Eq. 6.12.2.2.2e-3")

            If IsXaxis Then
                ' Strong-axis bending uses rY and weak-axis bending uses rX, the radius about the
                ' other axis. Because Mp sits in the denominator, a rebuilt, larger Myce shortens
                ' Lp.
                Lp = 0.1 * S.E * S.rY * System.Math.Sqrt(J * S.A) / Mp
                MyXML.Add_SimpleEqual("L", "p", "0.1 E rY [J A]^0.5 / Myce = " & System.Math.Round(Lp, 3), "in, Eq. 6.12.2.2.2e-4")
                Lr = 0.6 * S.E * S.rY * System.Math.Sqrt(J * S.A) / (Fyr * S.Sxx)
                MyXML.Add_SimpleEqual("L", "r", "0.6 E rY [J A]^0.5 / (Fyr Sxx) = " & System.Math.Round(Lr, 3), "in, Eq. 6.12.2.2.2e-5")
            Else
                Lp = 0.1 * S.E * S.rX * System.Math.Sqrt(J * S.A) / Mp
                MyXML.Add_SimpleEqual("L", "p", "0.1 E rX [J A]^0.5 / Myce = " & System.Math.Round(Lp, 3), "in, Eq. 6.12.2.2.2e-4")
                Lr = 0.6 * S.E * S.rX * System.Math.Sqrt(J * S.A) / (Fyr * S.Syy)
                MyXML.Add_SimpleEqual("L", "r", "0.6 E rX [J A]^0.5 / (Fyr Syy) = " & System.Math.Round(Lr, 3), "in, Eq. 6.12.2.2.2e-5")
            End If

            'Rb factor
            Rb = AASHTO_9TH_Rb(S, IsXaxis, Fcr, MyXML, Lamda_Rweb, Lamda_Rflange)

            ' Up to Lp the plateau moment applies with no Cb; beyond Lp, a single interpolated
            ' formula covers every longer length.
            If (Lb <= Lp) Then
                Mn = Rf * Rb * Rpc * Mp
                MyXML.Add_SimpleText("Lb smaller equal to Lp then:")
                MyXML.Add_ThreeParameterMultiply("M", "n", "Rb R", "f", "R", "pc", "M", "yce", System.Math.Round(Mn, 3), " k-in, Eq. 6.12.2.2.2e-1")
            Else
                'Lp<Lb<=Lr (Inelastic)
                MyXML.Add_SimpleText("Lb  is greater than Lp then:")
                Dim Add_Sxce As Double
                Dim LB_minus_LP As Double
                Dim LR_minus_LP As Double
                Dim my_minus_Fyr_Sxce As Double

                If IsXaxis Then
                    Add_Sxce = S.Sxx
                    MyXML.Add_SimpleEqual("S", "xce", "Sxx=" & System.Math.Round(Add_Sxce, 3), "in3")
                Else
                    Add_Sxce = S.Syy
                    MyXML.Add_SimpleEqual("S", "xce", "Syy=" & System.Math.Round(Add_Sxce, 3), "in3")
                End If
                ' LB_minus_LP is the 0-to-1 position of Lb between Lp and Lr. LR_minus_LP holds
                ' val1, the plateau moment Rpc Rf Mp, not a length difference.
                LB_minus_LP = (Lb - Lp) / (Lr - Lp)
                my_minus_Fyr_Sxce = Rpc * Rf * Mp - Fyr * Add_Sxce
                LR_minus_LP = Rpc * Rf * Mp
                MyXML.Add_ThreeParameterMultiply("val", "1", "R", "pc", "R", "f", "M", "yce", System.Math.Round(LR_minus_LP, 3), "k-in partial parameter")
                MyXML.Add_SimpleEqual("val", "2", "Rpc Rf Myce - Fyr Sxce = " & System.Math.Round(my_minus_Fyr_Sxce, 3), "k-in, partial parameter")
                MyXML.Add_FractionTwoByTwo("val", "3", "L", "b", "", "L", "p", "", "L", "r", "", "L", "p", "", System.Math.Round(LB_minus_LP, 3), " partial parameter")

                ' The moment falls linearly from the plateau toward Fyr Sxce and is scaled by Cb
                ' and Rb, then capped at the plateau so that Cb > 1 cannot exceed it. Example:
                ' plateau 1000, Fyr Sxce 700, val3 0.5, Cb = Rb = 1 gives 850.
                Mn = System.Math.Min(MyB.Cb * Rb * (Rpc * Rf * Mp - (Rpc * Rf * Mp - Fyr * Add_Sxce) * (Lb - Lp) / (Lr - Lp)), Rb * Rf * Rpc * Mp)
                MyXML.Add_SimpleEqual("M", "n", "Cb Rb (val1 - val2 val3)= " & System.Math.Round(Mn, 3), " k-in, Eq. 6.12.2.2.2e-2")
            End If


            ' Converts kip-inches to kip-feet, so the example 850 k-in becomes 70.83 k-ft.
            Mn = Mn * (1 / 12)

            If IsXaxis Then
                MyXML.Add_SimpleEqual("M", "nx", System.Math.Round(Mn, 3), " k-ft")
            Else
                MyXML.Add_SimpleEqual("M", "ny", System.Math.Round(Mn, 3), " k-ft")
            End If
            Return Mn
        End Function

    End Class

End Module
