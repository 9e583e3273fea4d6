' Computes nominal flexural resistances of steel members for a design report. Each routine returns
' a capacity and adds every intermediate formula and value to the shared MyXML_Result, so the
' report follows the calculation step by step. The lateral torsional buckling routine compares the
' unbraced length with Lp and Lr to pick a compact, inelastic or elastic branch, and it calls the
' yield-stress routine for Fyr when Lr is needed. The pipe routine rates the wall slenderness D/tP
' against three limits and computes one moment about the x or y axis. Both moment routines work in
' k-in and convert to k-ft only at the end.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' Returns the compression flange stress at the onset of yielding. It takes the smaller of
        ''' two candidate stresses and floors the result at half of Fy, adding a report row after
        ''' each step.
        ''' </summary>
        Public Function AASHTO_9TH_fyr(ByRef S As SteelBeam, ByRef MyXML As MyXML_Result) As Double
            'Study AASHTO 6.16.10.4 and B6.6
            Dim F_yr1 As Double = 0.7 * S.Fy
            Dim F_yr2 As Double = 1 * S.Fy * S.Sxx / S.Sxx + S.Fy
            Dim F_yr_min As Double = 0.5 * S.Fy
            MyXML.Add_SimpleText("Calcule compression flange stress at onset of nominal yielding, pg. 6-361")
            MyXML.Add_TwoParameterMultiply("F", "yr1", "0.7", "", "f", "yc", Math.Round(F_yr1, 3), " ksi")
            MyXML.Add_FractionTwoByOneMergeParameter("F", "yr2", "Rh", "", "", "fy S", "xt", "", "S", "xc", "", "+", "F", "yw", Math.Round(F_yr2, 3), " ksi")
            MyXML.Add_TwoParameterMultiply("F", "yr.min", "0.5", "", "f", "y", Math.Round(F_yr_min, 3), " ksi")

            ' Example: with Fy = 50 ksi, F_yr1 = 35 and the floor is 25. If the smaller candidate
            ' fell below 25, the Max two steps later raises the result to 25.
            Dim R As Double
            R = Math.Min(F_yr1, F_yr2)
            MyXML.Add_TwoParameterMinComma("F", "yr", "F", "yr1", "F", "yr2", Math.Round(R, 3), " ksi")
            R = Math.Max(R, F_yr_min)
            MyXML.Add_TwoParameterMaxComma("F", "yr", "F", "yr", "F", "yr.min", Math.Round(R, 3), "ksi")

            Return R
        End Function
        ''' <summary>
        ''' Returns the lateral torsional buckling resistance in k-ft. The caller supplies Rpc,
        ''' which scales the yield moment in every branch. IsCompactLTB is only ever set to True
        ''' here, so the caller's starting value stands whenever the section is not compact.
        ''' </summary>
        Public Function AASHTO_9TH_H_Mnx_LTB(ByRef S As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation, ByRef Rpc As Double, ByRef MyXML As MyXML_Result, ByRef IsCompactLTB As Boolean) As Double
            MyXML.Add_SimpleText("Examine lateral torsional buckling resistance with section A6.3.3")
            ' Example: rT = 2 in, E = 29000 ksi and Fy = 50 ksi give Lp = 2 × sqrt(580) ≈ 48.2 in,
            ' the longest unbraced length still treated as compact.
            Dim Lp = S.rT * Math.Sqrt(S.E / S.Fy)
            ' The report row is built here as literal markup with a fraction under the root, and
            ' the rounded Lp is spliced into the attribute text.
            MyXML.MyRow.Add("<row><c><x v='L'/><s v='p'/><x v='= rt '/></c><f v='1'><n><x v='E'/><s v='s'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Math.Round(Lp, 3) & " in, Eq. A6.3.3-4'/></c></row>")
            ' The member length is multiplied by Kx and by MyI.ConvLD before it is compared with
            ' Lp and, later, with Lr.
            Dim Lb = MyB.Lb * MyB.Kx * MyI.ConvLD
            MyXML.Add_TwoParameterMultiply("L", "b", "K", "x", "L", "bi", Math.Round(Lb, 3), "in")
            Dim Myc = S.Fy * S.Sxx
            MyXML.Add_TwoParameterMultiply("M", "yc", "S", "xx", "f", "y", Math.Round(Myc, 3), " k-in, yield moment for compression flange")
            '------------------------------------------------------------------------
            Dim R As Double

            ' There are three regimes. Lb up to Lp is compact, Lb up to Lr is inelastic, and Lb
            ' beyond Lr is elastic. Lr is computed only when Lb exceeds Lp.
            If Lb <= Lp Then
                MyXML.Add_SimpleText("Section is compact")
                IsCompactLTB = True
                R = Rpc * Myc
                MyXML.Add_TwoParameterMultiply("M", "nc.LTB", "R", "pc", "M", "yc", Math.Round(R, 3), "k-in, Eq. A6.3.3-1")
            Else
                'PART I: compute torsional constant------------------------------------

                Dim J = S.D * S.tw ^ 3 / 3 + S.bf * S.tf ^ 3 / 3 * (1 - 0.63 * S.tf / S.bf) + S.bf * S.tf ^ 3 / 3 * (1 - 0.63 * S.tf / S.bf)
                MyXML.Add_SimpleEqual("J", "", "D tw ^3/3 + (bf.c tf.c ^3/3)(1 - 0.63 tf.c/ bf.c) + (bf.t tf.t^ 3/3)(1 - 0.63 tf.t/bf.t)", " Eq. A6.3.3-9")
                MyXML.Add_SimpleEqual("J", "", Math.Round(J, 2), "in4, St. Venant torsional constant, Eq. A6.3.3-9")

                'PART II: compute LTB strengths----------------------------------------

                Dim hc = S.D - S.tf
                ' Fyr feeds both Lr and the inelastic reduction. This call adds its own rows to
                ' the report here, between J and Lr.
                Dim Fyr = AASHTO_9TH_fyr(S, MyXML)
                Dim val1 = Math.Sqrt(1 + 6.76 * ((Fyr * S.Sxx * hc / (S.E * J)) ^ 2))
                MyXML.Add_SimpleEqual("val", "1", "[(1 + 6.76 * (Fyr Sxx h / (E J))^2)]^0.5", Math.Round(val1, 3))
                Dim Lr = 1.95 * S.rT * (S.E / Fyr) * Math.Sqrt(J / (S.Sxx * hc)) * Math.Sqrt((1 + val1))
                MyXML.Add_SimpleEqual("L", "r", "1.95 rT (E/Fyr) * (J/ (Sxx h))^0.5 [1 + val1]^0.5", Math.Round(Lr, 3) & " in, Eq. A6.3.3-5")
                'If the unsupported length of the compression flange, Lb, does not exceed the limiting unbraced length, Lr, the nominal flexural resistance, Mn, shall be determined as follows:

                If Lb <= Lr Then
                    ' A Cb below 1 is raised to 1. Example: Cb = 1, Fyr Sxx/(Rpc Myc) = 0.7 and Lb
                    ' midway between Lp and Lr give 1 − 0.3 × 0.5 = 0.85, so the resistance is
                    ' 0.85 Rpc Myc. At Lb = Lp the factor equals the raised Cb.
                    Dim Cb1 = Math.Max(MyB.Cb, 1) * (1 - (1 - Fyr * S.Sxx / (Rpc * Myc)) * (Lb - Lp) / (Lr - Lp))
                    MyXML.Add_SimpleEqual("val", "2", "Cb (1 - (1 - Fyr Sxx /(Rpc Myc)) (Lb - Lp) / (Lr - Lp))=", Math.Round(Cb1, 3) & " part Eq. A6.3.3-2")
                    ' The factor is capped at 1, so this branch never returns more than Rpc Myc.
                    Cb1 = Math.Min(Cb1, 1)
                    MyXML.Add_SimpleEqual("But one or smaller, val", "2", Math.Round(Cb1, 3), " ")
                    R = Cb1 * Rpc * Myc
                    MyXML.Add_TwoParameterMultiply("M", "nc.LTB", "val", "2", "Rpc M", "yc", Math.Round(R, 3), "k-in, Eq. A6.3.3-2")

                Else
                    Dim hc2 = S.D / 2 - S.tf
                    Dim r_twisting As Double
                    r_twisting = S.bf / Math.Sqrt(12 * (1 + hc2 * S.tw / (3 * S.bf * S.tf)))
                    MyXML.Add_SimpleEqual("r", "t", "bf / [12 (1 + Dc tw / (3 bf tf))]^0.5=" & Math.Round(r_twisting, 3), " in, Eq. A6.3.3-10")

                    ' This is the elastic critical stress, with Cb again floored at 1. The
                    ' square-root term grows with J and Lb/rT, which partly offsets the drop from
                    ' dividing by (Lb/rT)^2.
                    Dim fcr1 = Math.Max(MyB.Cb, 1) * Math.PI ^ 2 * S.E / (Lb / S.rT) ^ 2 * Math.Sqrt(1 + 0.078 * J * (Lb / S.rT) ^ 2 / (S.Sxx * hc))
                    MyXML.Add_SimpleEqual("F", "cr", "[Cb " & GREEK_PI & "^2  E/(Lb /rT) ^ 2] (1 + 0.078 J (Lb / rT)^2 / (Sxx h))", ", Eq. A6.3.3-8")
                    MyXML.Add_SimpleEqual("F", "cr", Math.Round(fcr1, 3), "ksi")
                    R = fcr1 * S.Sxx
                    MyXML.Add_TwoParameterMultiply("M", "nc.LTB", "F", "cr", "S", "xc", Math.Round(R, 3), "k-in, Eq. A6.3.3-3")
                    Dim MnMax = Rpc * Myc
                    MyXML.Add_TwoParameterMultiply("M", "nc.max", "R", "pc", "M", "yc", Math.Round(MnMax, 3), "k-in, Eq. A6.3.3-3")
                    ' The cap keeps the elastic branch within the same Rpc Myc limit as the other
                    ' two branches.
                    R = Math.Min(R, MnMax)
                    MyXML.Add_SimpleEqual("M", "nc.LTB", Math.Round(R, 3), "k-in")
                End If

            End If
            ' All three branches meet here. R is converted from k-in to k-ft with the shared
            ' factor, and this converted value is what the method returns.
            R *= kip_in_2_kip_ft
            MyXML.Add_SimpleEqual("M", "nc.LTB", Math.Round(R, 3), "k-ft")

            Return R
        End Function
        ''' <summary>
        ''' Returns the nominal moment of a round tube in k-ft, about the x axis when IsXaxis is
        ''' True and about the y axis otherwise. Only the chosen axis is computed, so the other
        ''' moment stays 0. IsCompactFlex is only ever set to True here.
        ''' </summary>
        Public Function AASHTO_9TH_PIPE_HSS_Mnx_Mny(ByRef s As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef IsXaxis As Boolean, ByRef IsCompactFlex As Boolean) As Double
            'Study AASHTO 6.12.2.2.2
            'B4: Width-thickness ratios for webs and flange elements of common structural steel cross sections

            Dim RNxx As Double
            Dim RNyy As Double
            Dim Lamda2 As Double
            Dim Lamda3 As Double
            ' Example: E = 29000 ksi and Fy = 42 ksi give 310.7 for this limit, 48.3 for Lamda2
            ' and 214.0 for Lamda3. These values are used in the cases below.
            Dim Lamda_RF As Double = 0.45 * s.E / s.Fy
            Dim Lamda As Double = s.D / s.tP
            MyXML.Add_FractionSimple(GREEK_Lamda, "1", "", "D", "", "", "", "t", "p", "", "", Math.Round(Lamda, 3), " ")
            MyXML.Add_FractionSimple(GREEK_Lamda, "rf", "", "0.45 E", "s", "", "", "f", "y", "", "", Math.Round(Lamda_RF, 3), " ")
            ' A wall more slender than this limit skips every later row. Both moments are set to 0
            ' and control jumps straight to the end label.
            If Lamda > Lamda_RF Then
                MyXML.Add_SimpleText("D/tp excees " & GREEK_Lamda & ".rf, strength set to zero because not permitted by code")
                RNxx = 0 : RNyy = 0
                GoTo Get_out
            End If
            Lamda2 = 0.07 * s.E / s.Fy
            MyXML.Add_FractionSimple(GREEK_Lamda, "2", "", "0.07 E", "s", "", "", "f", "y", "", "", Math.Round(Lamda2, 3), " ")

            ' Example with the limits above: D/tP = 40 is at most 48.3, so the plastic modulus
            ' times Fy is used.
            If Lamda <= Lamda2 Then
                IsCompactFlex = True
                MyXML.Add_SimpleText(GREEK_Lamda & ".1 smaller equal to " & GREEK_Lamda & ".2 treat as compact section.")
                If IsXaxis Then
                    RNxx = s.Zxx * s.Fy
                    MyXML.Add_TwoParameterMultiply("M", "nx", "Z", "xx", "f", "y", Math.Round(RNxx, 3), "k-in, Eq. 6.12.2.2.3-1")
                Else
                    RNyy = s.Zyy * s.Fy
                    MyXML.Add_TwoParameterMultiply("M", "ny", "Z", "yy", "f", "y", Math.Round(RNyy, 3), "k-in, Eq. 6.12.2.2.3-1")
                End If
            Else
                Lamda3 = 0.31 * s.E / s.Fy
                MyXML.Add_FractionSimple(GREEK_Lamda, "3", "", "0.31 E", "s", "", "", "f", "y", "", "", Math.Round(Lamda3, 3), " ")
                If IsXaxis Then
                    ' Example: D/tP = 100 gives 0.021 × 29000/100 + 42 = 48.09 ksi times Sxx. D/tP
                    ' = 250 exceeds 214.0, so it uses Fcr = 0.33 × 29000/250 = 38.28 ksi times
                    ' Sxx.
                    If Lamda <= Lamda3 Then
                        'D / tP smaller than Lamda 3
                        RNxx = (0.021 * s.E / Lamda + s.Fy) * s.Sxx
                        MyXML.Add_SimpleEqual("M", "nx", "(0.021 E/" & GREEK_Lamda & "1 + fy) Sxx = " & Math.Round(RNxx, 3), "k-in, Eq. 6.12.2.2.3-2")
                    Else
                        'D / tP larger than Lamda 3
                        Dim Fcr = 0.33 * s.E / Lamda
                        MyXML.Add_FractionSimple("F", "cr", "", "0.33 E", "s", "", "", GREEK_Lamda, "1", "", "", Math.Round(Fcr, 3), "ksi, Eq. 6.12.2.2.3-4")
                        RNxx = Fcr * s.Sxx
                        MyXML.Add_TwoParameterMultiply("M", "nx", "S", "xx", "f", "y", Math.Round(RNxx, 3), "k-in, Eq. 6.12.2.2.3-2")
                    End If
                Else
                    '------NY Axis---------
                    If Lamda <= Lamda3 Then
                        'D / tP smaller than Lamda3
                        RNyy = (0.021 * s.E / Lamda + s.Fy) * s.Syy
                        MyXML.Add_SimpleEqual("M", "ny", "(0.021 E/" & GREEK_Lamda & "1 + fy) Syy = " & Math.Round(RNyy, 3), "k-in, Eq. 6.12.2.2.3-3")
                    Else
                        'D / tP larger than Lamda 3
                        Dim Fcr = 0.33 * s.E / Lamda
                        MyXML.Add_FractionSimple("F", "cr", "", "0.33 E", "s", "", "", GREEK_Lamda, "1", "", "", Math.Round(Fcr, 3), "ksi, Eq. 6.12.2.2.3-2")
                        RNyy = Fcr * s.Syy
                        MyXML.Add_TwoParameterMultiply("M", "ny", "S", "yy", "f", "y", Math.Round(RNyy, 3), "k-in, Eq. 6.12.2.2.3-2")
                    End If
                End If
            End If

            ' Both moments are converted even though only one is non-zero; the moment for the
            ' unused axis stays 0.
            RNxx *= kip_in_2_kip_ft
            RNyy *= kip_in_2_kip_ft

            If IsXaxis Then
                MyXML.Add_SimpleEqual("M", "nx", Math.Round(RNxx, 3), "k-ft")
                Return RNxx
            Else
                MyXML.Add_SimpleEqual("M", "ny", Math.Round(RNyy, 3), "k-ft")
                Return RNyy
            End If
' This label is reached only from the slenderness check. It matches Get_out because Visual Basic
' labels ignore case. The function then ends without a Return, so it yields the Double default of
' 0.
Get_Out:

        End Function

    End Class

End Module
