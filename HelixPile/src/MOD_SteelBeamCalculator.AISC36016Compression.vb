' Computes the design compressive stress of a steel member and writes each step as report rows
' into the XML result. The main function takes the largest of three kL/r ratios and gets a
' critical stress Fcr from the flexural and torsional buckling routine. For sections flagged
' slender it reduces Fcr by an effective-to-gross area ratio, built from effective widths and
' depths found by the E7-3 routine. Pipes take a separate branch with their own area reduction.
' The governing equation label is passed back through the ByRef MyEQ, and the returned stress is
' Fcr multiplied by MyC.Ra.
Imports System.Windows.Forms.DataVisualization.Charting
Imports HelixPile.Mod_Math
Imports MathNet.Numerics

Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' Design compressive stress of a member according to AISC 360-16, Chapter E.
        ''' </summary>
        ''' <param name="MyS">Steel section.</param>
        ''' <param name="MyB">Member check data.</param>
        ''' <param name="MyC">Steel code.</param>
        ''' <param name="MyEQ">Governing equation.</param>
        ''' <param name="MyXML">Calculation report.</param>
        ''' <returns>System.Double.</returns>
        Public Function Fu_Comp_AISC_360_16(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, ByRef MyXML As MyXML_Result) As Double
            Dim Lb = Math.Max(MyB.Lx, MyB.Ly)
            Lb = Math.Max(Lb, MyB.Lb)

            Dim klr As Double
            Dim klrx As Double, klry As Double, klrz As Double
            Dim LamdaFlange As Double, LamdaWeb As Double
            Dim LamdaRFlange As Double, LamdaRWeb As Double
            Dim Fcr As Double

            Dim StrCalc As String
            StrCalc = "Determine kL/r ratios for all directions."
            ' Rows are appended to MyXML.MyRow in calculation order, so the order of the Add calls
            ' below is the order of the report.
            MyXML.MyRow.Add("<row><c><x v='" & StrCalc & "'/></c></row>")

            'Critical
            klrx = MyB.Kx * MyB.Lb * 12 / MyS.rX
            ' Each ratio multiplies a length by 12 before dividing by a radius of gyration. The
            ' strong-axis ratios divide by rX and the weak-axis ratio by rY. klrx uses MyB.Lb
            ' while klrz uses MyB.Lx, both with Kx.
            klry = MyB.Ky * MyB.Ly * 12 / MyS.rY
            klrz = MyB.Kx * MyB.Lx * 12 / MyS.rX
            ' Copies are made because the E3/E4 routine takes these by reference.
            Dim RLx = klrx
            Dim RLy = klry
            Dim RLz = klrz
            Dim FCritical As Double
            MyXML.MyRow.Add("<row><c><x v='for flange k'/><s v='x'/></c><f v='0'><n><x v='L'/><s v='b'/></n><d><x v='r'/><s v='x'/></d></f><c><x v=' = " & Math.Round(klrx, 3) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='for weak axis k'/><s v='y'/></c><f v='0'><n><x v='L'/><s v='y'/></n><d><x v='r'/><s v='y'/></d></f><c><x v=' = " & Math.Round(klry, 3) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='for strong axis k'/><s v='x'/></c><f v='0'><n><x v='L'/><s v='x'/></n><d><x v='r'/><s v='x'/></d></f><c><x v=' = " & Math.Round(klrz, 3) & "'/></c></row>")
            ' The largest of the three ratios governs flexural buckling. FCritical holds this
            ' slenderness, not a stress.
            klr = Math.Max(klrx, klry)
            klr = Math.Max(klr, klrz)
            FCritical = klr
            StrCalc = "Critical kL/r= " & Math.Round(klr, 3)
            MyXML.MyRow.Add("<row><c><x v='" & StrCalc & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & "Examine flexural buckling, Section E3" & "'/></c></row>")

            '*********************************
            '       If compact flanges / Webs
            '********************************
            If MyS.WebIsCompact <= 1 And MyS.FlangeIsCompact <= 1 Then
                'Enter in AISC eq. for Fcr, E3-2 or E3-3
                MyXML.MyRow.Add("<row><c><x v='Compact or noncompact section, limit for flexural buckling kL/r= 4.71'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='F'/><s v='y'/></d></f><c><x v=' = " & Math.Round(4.71 * (MyS.E / MyS.Fy) ^ 0.5, 2) & "'/></c></row>")
                ' Arguments go in the order RLz, RLy, RLx into RLcx, RLcy, RLcz. Inside the
                ' routine only RLcy is read, for the y-axis term of Eq. E4-3. This Fcr stands for
                ' non-slender sections, but the slender and pipe branches below overwrite it.
                Fcr = AISC_360_16_Fcr_E3_E4(FCritical, MyS, MyB, MyEQ, MyXML.MyRow, RLz, RLy, RLx)
            End If

            '----------------------
            If MyS.Type <> 1 Then
                'SLENDER SECTIONS, section E7
                If MyS.WebIsCompact > 1 Or MyS.FlangeIsCompact > 1 Then
                    ' Fcr is first computed on the gross section, then reduced further down by
                    ' Aeff/A.
                    StrCalc = "Section is slender for elements buckling according to section E.7."
                    MyXML.MyRow.Add("<row><c><x v='" & StrCalc & "'/></c></row>")
                    Fcr = AISC_360_16_Fcr_E3_E4(FCritical, MyS, MyB, MyEQ, MyXML.MyRow, RLz, RLy, RLx)

                    'effective width imperfection adjustment factors
                    Dim c1a As Double, c2a As Double

                    ' Section type 2 uses the pair 0.2 and 1.38. Every other type reaching here
                    ' uses 0.22 and 1.49.
                    Select Case MyS.Type
                        Case 2
                            c1a = 0.2
                            c2a = 1.38
                        Case Else
                            c1a = 0.22
                            c2a = 1.49
                    End Select

                    ' For types the routine does not handle (4, 8, 9), the four values stay at
                    ' their initial zero.
                    AISC_360_16_SetLamdasAndLimits(MyS, LamdaWeb, LamdaFlange, LamdaRFlange, LamdaRWeb)

                    ' Type 6 reaches this Select and keeps the unreduced Fcr from the gross
                    ' section.
                    Select Case MyS.Type
                        Case 1, 6
                            'nothing is done for these sections
                        Case Else
                            MyXML.Add_SimpleEqual(GREEK_Lamda, "web", Math.Round(LamdaWeb, 3), " limit")
                            MyXML.Add_SimpleEqual(GREEK_Lamda, "flange", Math.Round(LamdaFlange, 3), " limit")
                            MyXML.Add_SimpleEqual(GREEK_Lamda, "r.web", Math.Round(LamdaRWeb, 3), " limit")
                            MyXML.Add_SimpleEqual(GREEK_Lamda, "r.flange", Math.Round(LamdaRFlange, 3), " limit")

                            'slenderness limits, Eq. E7-2
                            Dim LamdaLimWeb As Double = LamdaRWeb * Math.Sqrt(MyS.Fy / Fcr)
                            ' Example: LamdaRWeb 35.9, Fy 50 and Fcr 40 give a limit of 35.9 ×
                            ' sqrt(1.25), about 40.1.
                            Dim LamdaLimFlange As Double = LamdaRFlange * Math.Sqrt(MyS.Fy / Fcr)
                            MyXML.Add_OneParameterMergeTwoParameterFractionWithExponent(GREEK_Lamda, "lim.web", GREEK_Lamda, "r.web", "", "f", "y", "f", "cr", Math.Round(LamdaLimWeb, 3), " Eq. E7-2", "0.5")
                            MyXML.Add_OneParameterMergeTwoParameterFractionWithExponent(GREEK_Lamda, "lim.flange", GREEK_Lamda, "r.flange", "", "f", "y", "f", "cr", Math.Round(LamdaLimFlange, 3), " Eq. E7-2", "0.5")

                            'effective flange width
                            Dim BfEff As Double = AISC_360_EQ_E7_3(MyS.bf, LamdaFlange, LamdaRFlange, c1a, c2a, Fcr, MyS.Fy, MyXML, "B")

                            ' Flange and web thicknesses default to tf and tw. Type 2 uses the
                            ' single plate thickness tP for both and counts two webs (AlphaW = 2).
                            ' Type 7 counts one flange (AlphaF = 1).
                            Dim tFlange As Double = MyS.tf
                            Dim tWeb As Double = MyS.tw
                            Dim AlphaF As Double = 2
                            Dim AlphaW As Double = 1
                            If MyS.Type = 2 Then
                                tFlange = MyS.tP
                                tWeb = MyS.tP
                                AlphaW = 2
                            End If
                            If MyS.Type = 7 Then
                                AlphaF = 1
                            End If
                            MyXML.Add_SimpleEqual(GREEK_ALPHA, "f", Math.Round(AlphaF, 2), "")
                            MyXML.Add_SimpleEqual(GREEK_ALPHA, "w", Math.Round(AlphaW, 2), "")

                            'effective web depth
                            Dim DInit As Double = MyS.D - AlphaF * tFlange
                            ' DInit removes AlphaF flange thicknesses from the full depth D before
                            ' the web's effective depth is found.
                            Dim DEff As Double = AISC_360_EQ_E7_3(DInit, LamdaWeb, LamdaRWeb, c1a, c2a, Fcr, MyS.Fy, MyXML, "D")

                            'effective area
                            Dim Aeff As Double = AlphaW * DEff * tWeb + AlphaF * BfEff * tFlange
                            MyXML.Add_SimpleEqual("A", "eff", "a.w D.eff tw + a.f Beff tf = " & Math.Round(Aeff, 3), "in2")

                            ' Scaling Fcr by Aeff/A expresses the reduced capacity as a stress on
                            ' the gross area A. Example: Aeff 8 on A 10 turns 40 ksi into 32 ksi.
                            Fcr = Fcr * (Aeff / MyS.A)
                            MyXML.Add_FractionSimple("F", "cr", "A", "eff", "A", "section", Math.Round(Fcr, 3), " ksi")
                    End Select
                End If

            Else
                'Pipe sections
                Dim LamdaR = MyS.D / MyS.tP
                ' These pipe limits are linear in E/Fy, with no square root. E 29000 and Fy 42
                ' give LamdaP of about 75.95 and LamdaR1 of about 310.7.
                Dim LamdaP As Double = 0.11 * MyS.E / MyS.Fy
                Dim LamdaR1 As Double = 0.45 * MyS.E / MyS.Fy

                ' This call overwrites any Fcr from the compact block above and tags MyEQ with
                ' "22".
                Fcr = AISC_360_22_Fcr_E3_E4(FCritical, MyS, MyB, MyEQ, MyXML, RLz, RLy, RLx, "22")

                MyXML.Add_FractionSimple("Lim", "p", "0.11 E", "", "f", "y", Math.Round(LamdaP, 3), " ")
                MyXML.Add_FractionSimple("Lim", "r", "0.45 E", "", "f", "y", Math.Round(LamdaR1, 3), " ")
                MyXML.Add_FractionSimple(GREEK_Lamda, "section", "D", "", "t", "p", Math.Round(LamdaR, 3), " for pipe section")

                Dim Aeff As Double

                ' The D/t ratio selects one of three outcomes: full area up to LamdaP, zero area
                ' above LamdaR1, and Eq. E7-4 in between.
                If LamdaR <= LamdaP Then
                    Aeff = MyS.A
                    MyXML.Add_TwoParameterMultiply("A", "eff", "", "", "A", "", Math.Round(Aeff, 3), "in2 lamda smaller equal to lamda.p")
                ElseIf LamdaR > LamdaR1 Then
                    ' A zero Aeff makes Fcr, and so the returned design stress, zero.
                    Aeff = 0
                    MyXML.Add_SimpleEqual("A", "eff", "0", " lamda larger than Lamda.R set as limit in code")
                Else
                    'Eq. E7-4
                    Aeff = (0.038 * MyS.E / (MyS.Fy * LamdaR) + 2 / 3) * MyS.A
                    ' Example: E 29000, Fy 42 and D/t 100 give 0.038·29000/4200 + 2/3 ≈ 0.262 +
                    ' 0.667, so Aeff ≈ 0.929 A.
                    MyXML.Add_SimpleEqual("A", "eff", "(0.038 E/(Fy " & GREEK_Lamda & ".section) + 2/3) A = " & Math.Round(Aeff, 3), "in2 lamda between lamda.p and lamda.r")
                End If

                ' The pipe reduction uses the same Aeff/A scaling as the slender branch.
                Fcr = Fcr * (Aeff / MyS.A)

                MyXML.Add_FractionSimple("F", "cr", "A", "eff", "A", "section", Math.Round(Fcr, 3), " ksi")
            End If

            MyXML.MyRow.Add("<row><c><x v='Design F'/><s v='u'/><x v='= " & Math.Round(MyC.Ra, 3) & " F'/><s v='cr'/><x v='= " & Math.Round(MyC.Ra * Fcr, 2) & "ksi'/></c></row>")

            ' The returned value is the same product written to the report row above.
            Return Fcr * MyC.Ra

        End Function

        ''' <summary>
        ''' Critical stress Fcr according to Sections E3 and E4 of AISC 360-16.
        ''' </summary>
        ''' <param name="klr">Slenderness kL/r.</param>
        ''' <param name="MyS">Steel section.</param>
        ''' <param name="MyB">Member check data.</param>
        ''' <param name="MyEQ">Governing equation.</param>
        ''' <param name="MyCalc">Calculation rows.</param>
        ''' <param name="RLcx">Slenderness about x.</param>
        ''' <param name="RLcy">Slenderness about y.</param>
        ''' <param name="RLcz">Slenderness for torsion.</param>
        ''' <param name="CodeString">The code string.</param>
        ''' <returns>System.Double.</returns>
        Public Function AISC_360_16_Fcr_E3_E4(ByRef klr As Double,
                            ByRef MyS As SteelBeam,
                            ByRef MyB As Beam_Check,
                            ByRef MyEQ As String,
                            ByRef MyCalc As List(Of String),
                            ByRef RLcx As Double, ByRef RLcy As Double, ByRef RLcz As Double,
                            Optional CodeString As String = "16") As Double

            Dim Fcr As Double
            Dim Title As String

            ' Because 4.71² / π² ≈ 2.25, the test klr ≤ KLrLimit matches the test Fy/Fe ≤ 2.25
            ' used for the torsional stress below. E 29000 and Fy 50 give a limit of about 113.4.
            Dim KLrLimit As Double = 4.71 * (MyS.E / MyS.Fy) ^ 0.5
            'elastic buckling stress, Eq. E3-4
            Dim Fe As Double = Math.PI ^ 2 * MyS.E / klr ^ 2
            ' A zero klr makes Fe infinite in floating point, so Fy/Fe is 0 and Eq. E3-2 returns
            ' Fcr = Fy.
            MyCalc.Add("<row><c><x v='F'/><s v='e'/><x v='=" & GREEK_PI & "'/><e v='2'/></c><f v='0'><n><x v='E'/></n><d><x v='(kL/r)'/><e v='2'/></d></f><c><x v=' = " & Math.Round(Fe, 2) & "ksi, Eq. E3-4'/></c></row>")

            ' Example: klr 100, E 29000 and Fy 50 give Fe ≈ 28.62 ksi and Fy/Fe ≈ 1.747, so Fcr =
            ' 0.658^1.747 × 50 ≈ 24.07 ksi.
            If klr <= KLrLimit Then
                Title = "kL/r smaller than " & Math.Round(KLrLimit, 2) & ", Equation E3-2 applies."
                MyCalc.Add("<row><c><x v='" & Title & "'/></c></row>")
                Fcr = 0.658 ^ (MyS.Fy / Fe) * MyS.Fy
                MyCalc.Add("<row><c><x v='F'/><s v='cr'/><x v='= 0.658'/><e v='(Fy/Fe)'/></c><x v='F'/><s v='y'/><c><x v=' = " & Math.Round(Fcr, 2) & "ksi, Eq. E3-2'/></c></row>")
                MyEQ = "AISC 360-" & CodeString & ": E3-2"
            Else
                Title = "kL/r greater than " & Math.Round(KLrLimit, 2) & ", Equation E3-3 applies."
                MyCalc.Add("<row><c><x v='" & Title & "'/></c></row>")
                Fcr = 0.877 * Fe
                Title = "Fcr= 0.877 Fe= " & Math.Round(Fcr, 2) & "ksi, Eq. E3-3."
                MyCalc.Add("<row><c><x v='" & Title & "'/></c></row>")
                MyEQ = "AISC 360-" & CodeString & ": E3-3"
            End If

            ' Only section types 0, 3, 4 and 7 are checked for torsional buckling. All other types
            ' return the flexural Fcr unchanged.
            Dim Is16Symmetric As Boolean = False

            If MyS.Type = 0 Then
                Is16Symmetric = True
            End If
            If MyS.Type = 3 Then
                Is16Symmetric = True
            End If
            If MyS.Type = 4 Then
                Is16Symmetric = True
            End If
            If MyS.Type = 7 Then
                Is16Symmetric = True
            End If

            Dim FcrT As Double
            Dim Fe2 As Double
            If Is16Symmetric Then

                Title = "Examine torsional-flexural buckling, Section E4"
                MyCalc.Add("<row><c><x v='" & Title & "'/></c></row>")

                ' The torsional length uses Kx with MyB.Lb, scaled by 12 like the flexural ratios.
                Dim Lb As Double = MyB.Kx * MyB.Lb * 12
                ' The shear modulus is taken in proportion to E, so E = 29000 gives 11200.
                Dim B_G As Double = MyS.E * 11200 / 29000

                Select Case MyS.Type
                    Case 0
                        ' For type 0 the torsional term is divided by Ixx + Iyy.
                        Fe2 = (Math.PI ^ 2 * MyS.E * MyS.Cw / Lb ^ 2 + B_G * MyS.J) * (1 / (MyS.Ixx + MyS.Iyy))
                        Title = "Fe2= (" & GREEK_PI & "^2 E Cw/ Lt^2 + G J) /(Ixx+Iyy)" & Math.Round(Fe2, 2) & " ksi Eq. E4-2"
                        MyCalc.Add("<row><c><x v='" & Title & "'/></c></row>")

                    ' FeY comes from the y slenderness passed in. FeZ divides the same torsional
                    ' term by A·rT².
                    Case 3, 4, 7
                        'Flexural buckling about the y-axis
                        Dim FeY As Double = Math.PI ^ 2 * MyS.E / RLcy ^ 2
                        'torsional buckling
                        Dim FeZ As Double = (Math.PI ^ 2 * MyS.E * MyS.Cw / Lb ^ 2 + B_G * MyS.J) * 1 / (MyS.A * MyS.rT ^ 2)

                        Dim Hflex As Double = 1
                        ' With Hflex = 1, the expression reduces to the smaller of FeY and FeZ.
                        ' Example: FeY 30 and FeZ 50 give 40 × (1 − sqrt(1 − 6000/6400)) = 40 ×
                        ' 0.75 = 30.
                        Fe2 = (FeY + FeZ) / (2 * Hflex) * (1 - Math.Sqrt(1 - 4 * FeY * FeZ * Hflex / (FeY + FeZ) ^ 2))

                        Title = "Fe2= (Fey + Fez) / 2Hflex * (1 - Sqrt(1 - 4 * Fey * Fez * Hflex / (Fey + Fez) ^ 2))" & Math.Round(Fe2, 2) & " ksi, Eq. E4-3"
                        MyCalc.Add("<row><c><x v='" & Title & "'/></c></row>")

                End Select
                Title = "Use Fe2 in equations E3-2 or E3-3"
                ' Fe is replaced so that the E3-2/E3-3 switch, chosen here by Fy/Fe, applies
                ' to the torsional stress.
                Fe = Fe2
                Dim MyEQFlex As String = MyEQ
                MyCalc.Add("<row><c><x v='" & Title & "'/></c></row>")

                ' The E3-2 or E3-3 choice for the torsional stress is made on Fy/Fe against 2.25,
                ' with no kL/r involved.
                If MyS.Fy / Fe <= 2.25 Then
                    Title = "Fy/Fe smaller than or equal to 2.25, Equation E3-2 applies."
                    MyCalc.Add("<row><c><x v='" & Title & "'/></c></row>")
                    FcrT = 0.658 ^ (MyS.Fy / Fe) * MyS.Fy
                    MyCalc.Add("<row><c><x v='F'/><s v='cr2T'/><x v='= 0.658'/><e v='(Fy/Fe)'/></c><x v='F'/><s v='y'/><c><x v=' = " & Math.Round(FcrT, 2) & "ksi, Eq. E3-2'/></c></row>")
                    MyEQ = "AISC 360-" & CodeString & ": E3-2"
                Else
                    Title = "Fy/Fe greater than 2.25, Equation E3-3 applies."
                    MyCalc.Add("<row><c><x v='" & Title & "'/></c></row>")
                    FcrT = 0.877 * Fe
                    Title = "Fcr2T= 0.877 Fe= " & Math.Round(FcrT, 2) & "ksi, Eq. E3-3."
                    MyCalc.Add("<row><c><x v='" & Title & "'/></c></row>")
                    MyEQ = "AISC 360-" & CodeString & ": E3-3"
                End If

                ' The lower of the flexural and torsional results governs. MyEQ was already
                ' overwritten by the E4 branch, so the flexural label is restored when the
                ' flexural result governs.
                If FcrT < Fcr Then
                    ' Ties keep the flexural result and its equation label.
                    Fcr = FcrT
                    Title = "Fcr2T controls design."
                    MyCalc.Add("<row><c><x v='" & Title & "'/></c></row>")
                Else
                    MyEQ = MyEQFlex
                End If
            End If
            ' Fcr is the lower of the flexural and, where checked, torsional critical stresses.
            Return Fcr

        End Function

        ''' <summary>
        ''' Effective width of a slender element, AISC 360 Eq. E7-3.
        ''' </summary>
        Public Function AISC_360_EQ_E7_3(ByRef bInit As Double,
                            ByRef Lamda As Double,
                            ByRef LamdaR As Double,
                            ByRef c1 As Double, ByRef c2 As Double, ByRef Fcr As Double, ByRef Fy As Double, ByRef MyXML As MyXML_Result, ByRef NameParam As String) As Double

            ' Despite its name, Aeff holds an effective width or depth in the units of bInit.
            Dim Aeff As Double
            ' The element stays fully effective while Lamda is within LamdaR·sqrt(Fy/Fcr). When
            ' both Lamda and LamdaR are zero, 0 ≤ 0 also keeps the full width.
            If Lamda <= LamdaR * Math.Sqrt(Fy / Fcr) Then
                Aeff = bInit
                MyXML.Add_TwoParameterMultiply(NameParam, "eff", "", "", NameParam, "init", Math.Round(Aeff, 3), " lamda smaller equal to LamdaR")
            Else
                Dim Fel As Double

                ' Example: c1 0.22, c2 1.49, LamdaR 13.49, Lamda 20, Fy 50 and Fcr 40 exceed the
                ' limit of about 15.08. Then Fel ≈ 50.5, sqrt(Fel/Fcr) ≈ 1.124, and the width
                ' becomes b × 0.753 × 1.124 ≈ 0.846 b.
                MyXML.Add_SimpleText("Lamda greater than slenderness limit Lamda.R")

                'elastic local buckling stress
                Fel = (c2 * LamdaR / Lamda) ^ 2 * Fy
                MyXML.Add_SimpleEqual("f", "el", "(c2  LamdaR/Lamda)^ 2  Fy = " & Math.Round(Fel, 3), " ksi")

                'effective width
                Aeff = bInit * (1 - c1 * Math.Sqrt(Fel / Fcr)) * Math.Sqrt(Fel / Fcr)
                MyXML.Add_SimpleEqual(NameParam, "eff", NameParam & ".init (1 - c1 Sqrt(Fel/Fcr)) Sqrt(Fel/Fcr) = " & Math.Round(Aeff, 3), " ksi")

            End If
            ' The caller multiplies this by a thickness and a count of elements to build the
            ' effective area.
            Return Aeff

        End Function

        ''' <summary>
        ''' Sets the slenderness ratios and limits of webs and flanges for compression.
        ''' </summary>
        ''' <param name="MyS">Steel section.</param>
        ''' <param name="LamdaWeb">Web slenderness.</param>
        ''' <param name="LamdaFlange">Flange slenderness.</param>
        ''' <param name="LamdaRFlange">Flange slenderness limit.</param>
        ''' <param name="LamdaRWeb">Web slenderness limit.</param>
        Public Sub AISC_360_16_SetLamdasAndLimits(ByRef MyS As SteelBeam,
                                                  ByRef LamdaWeb As Double, ByRef LamdaFlange As Double,
                                                  ByRef LamdaRFlange As Double, ByRef LamdaRWeb As Double)

            ' Any section type not listed leaves all four ByRef values as the caller passed them.
            Select Case MyS.Type
                Case 0
                    ' Type 0 measures the flange from its half width, bf/2 over tf.
                    LamdaFlange = (MyS.bf * 0.5) / MyS.tf
                    LamdaWeb = MyS.T / MyS.tw
                    LamdaRFlange = 0.56 * (MyS.E / MyS.Fy) ^ 0.5
                    LamdaRWeb = 1.49 * (MyS.E / MyS.Fy) ^ 0.5
                Case 3
                    ' Type 3 measures the full flange width bf over tf.
                    LamdaFlange = MyS.bf / MyS.tf
                    LamdaWeb = MyS.T / MyS.tw
                    LamdaRFlange = 0.56 * (MyS.E / MyS.Fy) ^ 0.5
                    LamdaRWeb = 1.49 * (MyS.E / MyS.Fy) ^ 0.5

                Case 1, 5, 6
                    ' Only type 1 takes D/tP. Types 5 and 6 are fixed at 2, and the flange takes
                    ' the same value.
                    LamdaWeb = MyS.D / MyS.tP
                    If MyS.Type <> 1 Then
                        LamdaWeb = 2
                    End If
                    LamdaFlange = LamdaWeb
                    ' This round-section limit is linear in E/Fy, with no square root.
                    LamdaRFlange = 0.11 * (MyS.E / MyS.Fy)
                    LamdaRWeb = LamdaRFlange
                Case 2
                    ' Type 2 subtracts two plate thicknesses from bf and from D before dividing by
                    ' tP. Web and flange share the 1.4·sqrt(E/Fy) limit.
                    LamdaFlange = (MyS.bf - 2 * MyS.tP) / MyS.tP
                    LamdaWeb = (MyS.D - 2 * MyS.tP) / MyS.tP
                    'Limits
                    LamdaRFlange = 1.4 * (MyS.E / MyS.Fy) ^ 0.5
                    LamdaRWeb = LamdaRFlange
                Case 10
                    ' Type 10 uses the same 1.4 limit as type 2 but subtracts and divides by tf
                    ' and tw separately.
                    LamdaFlange = (MyS.bf - 2 * MyS.tf) / MyS.tf
                    LamdaWeb = (MyS.D - 2 * MyS.tw) / MyS.tw
                    'Limits
                    LamdaRFlange = 1.4 * (MyS.E / MyS.Fy) ^ 0.5
                    LamdaRWeb = LamdaRFlange
                Case 7
                    ' Type 7 divides both bf and D by tf and uses a shared 0.45·sqrt(E/Fy) limit.
                    LamdaFlange = MyS.bf / MyS.tf
                    LamdaWeb = MyS.D / MyS.tf
                    'Limits
                    LamdaRFlange = 0.45 * (MyS.E / MyS.Fy) ^ 0.5
                    LamdaRWeb = LamdaRFlange
                ' These types keep the caller's values. In the compression check those are zeros,
                ' so E7-3 keeps the full width and depth.
                Case 4, 8, 9
                    'no limits set for these sections

            End Select

        End Sub


    End Class

End Module
