' Computes nominal flexural resistances of steel beams about the strong and weak axes under the
' 9th-edition AASHTO rules. Each step is written as a row of the XML calculation report. The two
' dispatchers pick a routine by the numeric section type, pass the shared SteelBeam, Beam_Check,
' project and report objects through, and return moments in k-ft. The routines here work in k-in
' and divide by 12 just before returning. Compactness flags and slenderness values travel back to
' the caller through ByRef parameters.
Imports HelixPile.MOD_SteelBeams
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MODprojectInfo
Partial Module MOD_SteelBeamCalculator
    Partial Class SteelBeamCalculator
#Region "9th AASHTO 2020-2024 Beam_Check"

        ''' <summary>
        ''' Strong-axis dispatcher returning k-ft. A section type not listed in the Select Case
        ''' leaves Mnx at its default 0 and returns that. Rpc is used only by the W/H and WT
        ''' branches, and the last three ByRef arguments are only forwarded to the box routine.
        ''' </summary>
        Public Function AASHTO_9TH_Mnx(ByRef S As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation,
                                       ByRef MyXML As MyXML_Result, ByRef Rpc As Double,
                                       ByRef IsCompactFlex As Boolean, ByRef Lamda_Rweb As Double, ByRef Lamda_Rflange As Double, ByRef Fcr As Double) As Double
            Dim Mnx As Double
            Select Case S.Type
                Case 1 'Round Pipes or Squared Pipes/HSS
                    Mnx = AASHTO_9TH_PIPE_HSS_Mnx_Mny(S, MyB, MyI, MyXML, True, IsCompactFlex)
                Case 5, 6 'rectange hollow tubes or rectangular/square bars
                    Mnx = AASHTO_9TH_RECT_BARS_Mnx(S, MyB, MyI, MyXML, True)
                Case 3 'channels
                    Mnx = AASHTO_9TH_Channel_Mnx(S, MyB, MyI, MyXML)
                Case 0 'W or H
                    Dim IsCompactLTB As Boolean
                    ' For W/H shapes the governing capacity is the lesser of the local-buckling
                    ' and lateral-torsional results. IsCompactFlex comes from the local check and
                    ' is then forced False when the LTB check reports noncompact, so it stays True
                    ' only if both checks allow it.
                    MyXML.Add_SimpleText("Examine local buckling:")
                    Mnx = AASHTO_9TH_H_Mnx(S, MyB, MyI, MyXML, Rpc, IsCompactFlex)
                    Dim Mnx_LTB As Double = AASHTO_9TH_H_Mnx_LTB(S, MyB, MyI, Rpc, MyXML, IsCompactLTB)
                    Mnx = Math.Min(Mnx, Mnx_LTB)
                    If Not IsCompactLTB Then
                        IsCompactFlex = False
                    End If
                    MyXML.Add_TwoParameterMinComma("M", "nx", "M", "nx.loc", "M", "nx.LTB", Math.Round(Mnx, 3), "k-ft")
                Case 10 'WTs
                    Dim IsCompactLTB As Boolean
                    ' Same sequence as the W/H branch; only the report label of the local term
                    ' differs.
                    MyXML.Add_SimpleText("Examine local buckling:")
                    Mnx = AASHTO_9TH_H_Mnx(S, MyB, MyI, MyXML, Rpc, IsCompactFlex)
                    Dim Mnx_LTB As Double = AASHTO_9TH_H_Mnx_LTB(S, MyB, MyI, Rpc, MyXML, IsCompactLTB)
                    Mnx = Math.Min(Mnx, Mnx_LTB)
                    If Not IsCompactLTB Then
                        IsCompactFlex = False
                    End If
                    MyXML.Add_TwoParameterMinComma("M", "nx", "2 M", "nx.loc", "M", "nx.LTB", Math.Round(Mnx, 3), "k-ft")
                Case 2 'Cajons or boxes
                    Mnx = AASHTO_9TH_BOX_Mnx_Mny(S, MyB, MyI, MyXML, True, IsCompactFlex, Lamda_Rweb, Lamda_Rflange, Fcr)
            End Select
            Return Mnx
        End Function
        ''' <summary>
        ''' Weak-axis dispatcher. Channels, W/H and WT shapes all share AASHTO_9TH_H_Mny, which
        ''' switches on Type 3 for the channel slenderness and cap. Unlisted types return 0.
        ''' </summary>
        Public Function AASHTO_9TH_Mny(ByRef S As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation,
                                       ByRef MyXML As MyXML_Result, ByRef Rpc As Double,
                                       ByRef IsCompactFlexY As Boolean, ByRef Lamda_Rweb As Double, ByRef Lamda_Rflange As Double, ByRef Fcr As Double) As Double
            Dim Mny As Double
            Select Case S.Type
                Case 1 'Round Pipes or Squared Pipes/HSS
                    Mny = AASHTO_9TH_PIPE_HSS_Mnx_Mny(S, MyB, MyI, MyXML, False, IsCompactFlexY)
                Case 5, 6 'rectange hollow tubes or rectangular/square bars
                    Mny = AASHTO_9TH_RECT_BARS_Mnx(S, MyB, MyI, MyXML, False)
                Case 3 'channels
                    Mny = AASHTO_9TH_H_Mny(S, MyB, MyI, MyXML, Rpc, IsCompactFlexY)
                Case 0 'W or H
                    Mny = AASHTO_9TH_H_Mny(S, MyB, MyI, MyXML, Rpc, IsCompactFlexY)
                Case 10 'WT
                    Mny = AASHTO_9TH_H_Mny(S, MyB, MyI, MyXML, Rpc, IsCompactFlexY)
                Case 2 'Cajons or boxes
                    Mny = AASHTO_9TH_BOX_Mnx_Mny(S, MyB, MyI, MyXML, False, IsCompactFlexY, Lamda_Rweb, Lamda_Rflange, Fcr)
            End Select
            Return Mny
        End Function
        ''' <summary>
        ''' Weak-axis resistance of I, H and channel shapes from flange slenderness alone, kept in
        ''' k-in until the final division by 12. IsCompactFlexY is only written True on the compact
        ''' branch; on the other branches it keeps whatever value the caller passed in.
        ''' </summary>
        Public Function AASHTO_9TH_H_Mny(ByRef s As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation,
                                         ByRef MyXML As MyXML_Result, ByRef Rpc As Double,
                                         ByRef IsCompactFlexY As Boolean) As Double
            MyXML.Add_SimpleText("Examine local buckling resistance Articles 6.12.2.2.1")
            Dim Mny As Double
            Dim Lamda_f As Double
            If s.Type = 3 Then  'c section
                Lamda_f = s.bf / s.tf
                MyXML.Add_TwoParameterFraction(Mod_Math.GREEK_Lamda, "f", "b", "f", "t", "f",
                                                   Math.Round(Lamda_f, 3), " for channels")
            Else
                Lamda_f = s.bf / (2 * s.tf)
                MyXML.Add_TwoParameterFraction(Mod_Math.GREEK_Lamda, "f", "b", "f", "2 t", "f",
                                                   Math.Round(Lamda_f, 3), " for I sections")
            End If
            ' Example with E = 29000 ksi and Fy = 50 ksi: sqrt(E/Fy) = 24.083, so Lamda_p = 9.152
            ' and Lamda_nc = 19.989.
            Dim Lamda_p As Double = 0.38 * (s.E / s.Fy) ^ 0.5
            MyXML.Add_SimpleText("I-H section weak axis bending")
            Dim Lamda_nc As Double = 0.83 * (s.E / s.Fy) ^ 0.5
            MyXML.MyRow.Add("<row><c><x v='" & Mod_Math.GREEK_Lamda & "'/><s v='rf'/><x v='= 0.83 '/></c>" &
                                                "<f v='1'><n><x v='E'/><s v='s'/></n><d><x v='f'/><s v='y'/></d></f>" &
                                                "<c><x v=' = " & Math.Round(Lamda_nc, 3) & "'/></c></row>")
            MyXML.Add_FractionSimple(Mod_Math.GREEK_Lamda, "f", "", "b", "f", "", "", "2 t", "f", "", "", Math.Round(Lamda_f, 3), " Eq. 6.12.2.2.1-3")
            MyXML.MyRow.Add("<row><c><x v='" & Mod_Math.GREEK_Lamda & "'/><s v='pf'/><x v='= 0.38 '/></c>" &
                                                "<f v='1'><n><x v='E'/><s v='s'/></n><d><x v='f'/><s v='y'/></d></f>" &
                                                "<c><x v=' = " & Math.Round(Lamda_p, 3) & "'/></c></row>")
            If Lamda_f <= Lamda_p Then 'compact section
                IsCompactFlexY = True
                MyXML.Add_SimpleText("Compact section for flexure")
                Mny = s.Fy * s.Zyy
                MyXML.Add_TwoParameterMultiply("M", "n.yy", "Z", "yy", "f", "y", Math.Round(Mny, 3), "k-in Eq. 6.12.2.2.1-1")
            ElseIf Lamda_f > Lamda_p And Lamda_f <= Lamda_nc Then 'noncompact section
                MyXML.Add_SimpleText("Noncompact section for flexure (rolled section)")
                ' val1 is the relative drop from plastic to elastic modulus. val2 is the position
                ' of Lamda_f across the noncompact band, whose width 0.45 sqrt(E/Fy) is the gap
                ' between the 0.83 and 0.38 factors. Mny therefore falls linearly from Fy Zyy at
                ' Lamda_p to Fy Syy at Lamda_nc. Example: bf = 10 and tf = 0.5 give Lamda_f = 10
                ' and val2 = 0.848/10.837 = 0.078. With Syy/Zyy = 0.65, val1 = 0.35 and Mny =
                ' 0.973 Fy Zyy.
                Dim val1 As Double = 1 - s.Syy / s.Zyy
                Dim val2 As Double = (Lamda_f - Lamda_p) / (0.45 * (s.E / s.Fy) ^ 0.5)
                Mny = (1 - val1 * val2) * s.Fy * s.Zyy
                MyXML.Add_OneParameterMergeTwoParameterFraction("val", "1", "1", "", "-", "S", "yy", "Z", "yy", Math.Round(val1, 3), " intermediate parameter")
                MyXML.Add_FractionTwoByOne("val", "2", Mod_Math.GREEK_Lamda, "f", "", "-" & Mod_Math.GREEK_Lamda, "pf", "", "0.45 (E/fy)", "", "0.5", Math.Round(val2, 3), " intermediate parameter")
                MyXML.Add_ThreeParameterMerge("M", "n.yy", "(1 - val1 val2)", "", "", "", "", "f", "y", "", "", "Z", "yy", "", "", Math.Round(Mny, 3), "k-in, Eq. 6.12.2.2.1-2")
            Else 'slender section
                MyXML.Add_SimpleText("Slender section for flexure, equations not included in AASHTO")
                ' A slender flange gives zero, and because the cap below is a minimum, the
                ' returned Mny stays 0.
                Mny = 0
            End If
            ' The cap applies on every branch: 1.6 Syy Fy for channels and 1.5 Syy Fy for other
            ' shapes. For a compact section whose Zyy/Syy exceeds the factor, the cap governs over
            ' Fy Zyy.
            If s.Type = 3 Then 'c section
                Dim Mny_limit As Double = 1.6 * s.Syy * s.Fy
                MyXML.Add_TwoParameterMultiply("M", "nymax", "1.6 S", "yy", "f", "y", Math.Round(Mny_limit, 3), "k-in for channel sections")
                Mny = Math.Min(Mny, Mny_limit)
                MyXML.Add_TwoParameterMinComma("M", "ny", "M", "ny", "M", "n.ymax", Math.Round(Mny, 3), "k-in limit for channel sections")
            Else
                Dim Mny_limit As Double = 1.5 * s.Syy * s.Fy
                MyXML.Add_TwoParameterMultiply("M", "nymax", "1.5 S", "yy", "f", "y", Math.Round(Mny_limit, 3), "k-in for H sections")
                Mny = Math.Min(Mny, Mny_limit)
                MyXML.Add_TwoParameterMinComma("M", "ny", "M", "ny", "M", "n.ymax", Math.Round(Mny, 3), "k-in limit for H sections")
            End If
            ' Converts k-in to k-ft for the caller.
            Mny = Mny * (1 / 12)
            MyXML.Add_SimpleEqual("M", "ny", Math.Round(Mny, 3), "k-ft")
            Return Mny
        End Function

        '*local buckling
        Public Function AASHTO_9TH_H_MnxLocal(ByRef s As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation,
                                              ByRef MyXML As MyXML_Result, ByRef Rpc As Double) As Double
            ' Strong-axis local flange buckling check, computed in k-in and converted to k-ft at
            ' the end. Rpc scales the elastic moment in the noncompact branch and divides val1, so
            ' it must be nonzero.
            MyXML.Add_SimpleText("Examine local buckling resistance Articles 6.12 and A6.3.2")
            Dim Mnx As Double
            Dim Lamdap As Double = 0.38 * (s.E / s.Fy) ^ 0.5 'Article 6.12.2.2.1
            Dim k As Double
            ' Welded or custom sections get Kc = 4/sqrt(D/tw). Example: D = 40 and tw = 0.5 give
            ' D/tw = 80 and Kc = 0.447. Rolled shapes use a fixed 0.76. Kc enters only the
            ' noncompact limit Lamdar.
            If s.IsWelded Or s.IsCustom Then  'so far only sections are welded or custom are bult-up beams
                MyXML.Add_SimpleText("Welded-Built I-H section weak axis bending")
                k = 4 / (s.D / s.tw) ^ 0.5
                MyXML.Add_SimpleEqual("K", "c", "4 (tw/D)^0.5= " & Math.Round(k, 4), ", built sections Eq. A6.3.2-6")
            Else
                k = 0.76
                MyXML.Add_SimpleEqual("K", "c", "0.76", " for rolled sections")
            End If
            Dim Fyr As Double = AASHTO_9TH_fyr(s, MyXML)
            ' The Fyr from AASHTO_9TH_fyr feeds both Lamdar and val1, so the slenderness limit and
            ' the moment interpolation use the same stress.
            Dim Lamdar As Double = 0.95 * (s.E * k / Fyr) ^ 0.5
            MyXML.MyRow.Add("<row><c><x v='" & Mod_Math.GREEK_Lamda & "'/><s v='rf'/><x v='= 0.95 '/></c>" &
                                                "<f v='1'><n><x v='Kc E'/><s v='s'/></n><d><x v='f'/><s v='yr'/></d></f>" &
                                                "<c><x v=' = " & Math.Round(Lamdar, 3) & ", Eq. A6.3.2-5'/></c></row>")
            Dim LamdaF As Double
            'flange
            If s.Type = 3 Then  'c section
                LamdaF = s.bf / s.tf
                MyXML.Add_FractionSimple(Mod_Math.GREEK_Lamda, "f", "", "b", "f", "", "", "t", "f", "", "", Math.Round(LamdaF, 3), " Eq. 6.12.2.2.1-3")
            Else
                LamdaF = s.bf / (2 * s.tf)
                MyXML.Add_FractionSimple(Mod_Math.GREEK_Lamda, "f", "", "b", "f", "", "", "2 t", "f", "", "", Math.Round(LamdaF, 3), " Eq. 6.12.2.2.1-3")
            End If
            MyXML.MyRow.Add("<row><c><x v='" & Mod_Math.GREEK_Lamda & "'/><s v='pf'/><x v='= 0.38 '/></c>" &
                                                "<f v='1'><n><x v='E'/><s v='s'/></n><d><x v='f'/><s v='y'/></d></f>" &
                                                "<c><x v=' = " & Math.Round(Lamdap, 3) & "'/></c></row>")
            If LamdaF <= Lamdap Then 'compact section
                MyXML.Add_SimpleText("Compact section for flexure")
                Mnx = s.Fy * s.Zxx
                MyXML.Add_TwoParameterMultiply("M", "nc.loc", "Z", "xx", "f", "y", Math.Round(Mnx, 3), "k-in Eq. 6.12.2.2.1-1")
            ElseIf LamdaF > Lamdap And LamdaF <= Lamdar Then 'non-compact section
                ' Because My = Fy Sxx, val1 reduces to 1 - Fyr/(Rpc Fy). Mnx then runs linearly
                ' from Rpc My at Lamdap (val2 = 0) down to Fyr Sxx at Lamdar (val2 = 1).
                Dim My As Double = s.Fy * s.Sxx
                MyXML.Add_TwoParameterMultiply("M", "yc", "S", "xx", "f", "y", Math.Round(My, 3), "k-in, Elastic moment capacity for compression flange")
                Dim val1 As Double = 1 - Fyr * s.Sxx / (Rpc * My)
                MyXML.Add_OneParameterMergeTwoParameterFraction("val", "1", "1", "", "-", "Fyr S", "xx", "Rpc M", "yc", Math.Round(val1, 3), " intermediate parameter")
                Dim val2 As Double
                val2 = (LamdaF - Lamdap) / (Lamdar - Lamdap)
                MyXML.Add_FractionTwoByOne("val", "2", Mod_Math.GREEK_Lamda, "f", "", "-" & Mod_Math.GREEK_Lamda, "pf", "", Mod_Math.GREEK_Lamda & "rf - " & Mod_Math.GREEK_Lamda, "pf", "", Math.Round(val2, 3), " intermediate parameter")
                Mnx = (1 - val1 * val2) * Rpc * My
                MyXML.Add_ThreeParameterMerge("M", "nc.loc", "(1 - val1 val2)", "", "", "", "", "f", "y", "", "", "Z", "yy", "", "", Math.Round(Mnx, 3), "k-in, Eq. A6.3.2-2")
            Else 'Slender ignore
                MyXML.Add_SimpleText("Slender section for flexure, equations not included in AASHTO")
                ' Slender flanges return 0.
                Mnx = 0
            End If
            Mnx = Mnx * (1 / 12)
            MyXML.Add_SimpleEqual("M", "nc.loc", Math.Round(Mnx, 3), "k-ft")
            Return Mnx
        End Function

        ''' <summary>
        ''' Channel strong-axis resistance governed by lateral-torsional buckling. Lp, rts, ho and c
        ''' are built first, then Lr. The branch is chosen by comparing the effective length with
        ''' Lr, and the result is capped at Mp and returned in k-ft.
        ''' </summary>
        Public Function AASHTO_9TH_Channel_Mnx(ByRef s As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation,
                                       ByRef MyXML As MyXML_Result) As Double
            '*************************capacity for lateral torsional buckling********************************************************
            Dim Mnx As Double
            ' The effective unbraced length is the member Lb scaled by Kx and the project's ConvLD
            ' factor. It is compared directly against Lp and Lr below.
            Dim Lb As Double = MyB.Lb * MyB.Kx * MyI.ConvLD
            Dim Lp As Double = 1.76 * s.rY * (s.E / s.Fy) ^ 0.5
            MyXML.MyRow.Add("<row><c><x v='L'/><s v='rp'/><x v='= 1.76 ry '/></c>" &
                                                "<f v='1'><n><x v='Kc E'/><s v='s'/></n><d><x v='f'/><s v='yr'/></d></f>" &
                                                "<c><x v=' = " & Math.Round(Lp, 3) & ", Eq. 6.12.2.2.5-7'/></c></row>")

            ' val2 holds rts, which is reused as the radius in both Lr and the elastic Fcr.
            Dim val2 As Double = ((s.Iyy * s.Cw) ^ 0.5 / s.Sxx) ^ 0.5
            Dim Lr As Double
            MyXML.Add_SimpleEqual("r", "ts", "((Iyy Cw)^0.5/Sxx)^0.5 = " & Math.Round(val2, 3), "in, Eq. 6.12.2.2.5-9")
            ' ho is depth minus one flange thickness, the distance between flange mid-thicknesses
            ' when both flanges are tf thick.
            Dim ho As Double = s.D - s.tf
            MyXML.Add_TwoParameterSubtract("h", "o", "D", "", "t", "f", Math.Round(ho, 3), "in")
            ' c depends on the ratio Iyy/Cw, so Cw must be nonzero.
            Dim c As Double = 0.5 * ho * (s.Iyy / s.Cw) ^ 0.5
            MyXML.MyRow.Add("<row><c><x v='c'/><x v='= 0.5 ho '/></c>" &
                                "<f v='1'><n><x v='I'/><s v='yy'/></n><d><x v='C'/><s v='w'/></d></f>" &
                                "<c><x v=' = " & Math.Round(c, 3) & ", Eq. 6.12.2.2.5-5'/></c></row>")

            Dim Mp As Double
            #Region "Capacity for lateral torsional buckling"
            Dim val1 As Double
            Mp = s.Fy * s.Zxx
            val1 = 1 + 6.76 * (0.7 * s.Fy * s.Sxx * ho / (s.E * s.J * c)) ^ 2
            MyXML.Add_SimpleEqual("val", "1", "1 + 6.76 (0.7 Fy Sxx ho /(E J c))^2", "= " & Math.Round(val1, 3))
            MyXML.Add_TwoParameterMultiply("M", "p", "f", "y", "Z", "xx", Math.Round(Mp, 3), "k-in")
            ' val1 is at least 1, so its square root and Lr are finite.
            Lr = 1.95 * val2 * (s.E / (0.7 * s.Fy)) * (s.J / (s.Sxx * ho)) ^ 0.5 * (1 + (val1) ^ 0.5) ^ 0.5
            MyXML.Add_SimpleEqual("L", "r", "1.95 rts (E/(0.7 Fy)) (J/(Sxx ho))^0.5 * ((1 + (val1)^0.5))^0,5 =", Math.Round(Lr, 3) & "in, Eq. 6.12.2.2.5-8")
            ' For Lb up to Lr the moment interpolates linearly from Mp at Lp to 0.7 Fy Sxx at Lr,
            ' then is scaled by Cb. There is no separate Lb <= Lp branch: a short Lb pushes the
            ' interpolation above Mp, and the Min at the end brings it back. Example: Lp = 60, Lr
            ' = 180 and Lb = 120 sit halfway, giving Cb (Mp + 0.7 Fy Sxx)/2.
            If Lb <= Lr Then
                Mnx = MyB.Cb * (Mp - (Mp - 0.7 * s.Fy * s.Sxx) * (Lb - Lp) / (Lr - Lp))
                MyXML.Add_SimpleEqual("M", "nx", "Cb (Mp - (Mp - 0.7 Fy Sxx) (Lb - Lp)/(Lr - Lp)) = " & Math.Round(Mnx, 3), "k-in, Eq. 6.12.2.2.5-2")
            Else
                ' Beyond Lr the elastic buckling stress is used; 9.869604401089358 is pi squared,
                ' matching the report text.
                Dim Fcr As Double = MyB.Cb * 9.869604401089358 * s.E / (Lb / val2) ^ 2 * (1 + 0.078 * (s.J * c / (s.Sxx * ho)) * (Lb / val2) ^ 2) ^ 0.5
                MyXML.Add_SimpleEqual("F", "cr", "(Cb " & Mod_Math.GREEK_PI & "^2 E/(Lb /rts)^ 2) [1 + 0.078 (J c/(Sxx ho)) (Lb / rts)^ 2]^0.5= " & Math.Round(Fcr, 3), "ksi, Eq. 6.12.2.2.5-4")
                Mnx = Fcr * s.Sxx
                MyXML.Add_TwoParameterMultiply("M", "nx", "F", "cr", "S", "xx", Math.Round(Mnx, 3), "k-in, Eq. 6.12.2.2.5-3")
            End If
            #End Region
            ' Capping at the plastic moment bounds both the Cb amplification and the Lb below Lp
            ' case.
            Mnx = Math.Min(Mnx, Mp)
            MyXML.Add_TwoParameterMinComma("M", "nx", "M", "nx", "M", "p", Math.Round(Mnx, 3), "k-in")
            Mnx = Mnx * (1 / 12)
            MyXML.Add_SimpleEqual("M", "nx", Math.Round(Mnx, 3), "k-ft")
            Return Mnx
        End Function

#End Region
    End Class
End Module
