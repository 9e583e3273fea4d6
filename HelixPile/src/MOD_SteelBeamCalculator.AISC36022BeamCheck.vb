' Runs a steel member check to AISC 360-22 and writes each step twice: as XML rows added to
' MyXML.MyRow for the formatted report, and as plain text collected in FinalResult and handed back
' through MyResult. AISC_360_22_BeamCheck first computes the acting axial and bending stresses and
' the section's compactness classes. It then picks a compression or tension capacity and the
' bending capacities, and ends with a combined stress ratio. Fu_Comp_AISC_360_22 supplies the
' compression design stress, using slenderness from all three buckling directions and an
' effective-area reduction for slender plates or pipes. The two composite helpers return a plate
' or pipe slenderness ratio and its compact-compression limit.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
        Public Sub AISC_360_22_BeamCheck(ByRef MyS As SteelBeam, ByRef MyC As Steel_Code, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)
            Dim Pa, Fbx, fby As Double
            Dim EQ As String
            Dim res, FinalResult As String


            ' Axial stress is signed: a positive P is later treated as compression and a negative
            ' one as tension, and P = 0 falls into the compression branch.
            Pa = MyL.P / MyS.A
            ' Moments are summed as absolute values, so live and dead moments of opposite sign
            ' never cancel. The factor 12 turns k-ft into k-in, giving ksi. For example, Myy = 4,
            ' MyDL = 2 and Syy = 6 give fby = 6 × 12 / 6 = 12 ksi.
            fby = (Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL)) * 12 / (MyS.Syy)
            ' Strong-axis counterpart of fby: Mx = 10, MxDL = 5 and Sxx = 15 give fbx = 15 × 12 /
            ' 15 = 12 ksi.
            Fbx = (Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL)) * 12 / (MyS.Sxx)
            ' Report values are rounded with the per-quantity precisions and unit labels held in
            ' the project information. Only the displayed text is rounded, never Pa, Fbx or fby
            ' themselves.
            res = "Axial stress: fa= P/A = " & Math.Round(MyL.P, MyI.RoundF) & "/" & Math.Round(MyS.A, MyI.RoundA) & "= " & Math.Round(Pa, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            ' Each report line becomes the v attribute of an x element in a single-quoted XML row.
            MyXML.MyRow.Add("<row><c><x v='" & res & "'/></c></row>")
            res = "Bending stress in X-X: fbx= |Mxx + MxxDL|/Sxx = |" & Math.Round(Math.Abs(MyL.Mx), MyI.RoundM) & "+" & Math.Round(Math.Abs(MyL.MxDL), MyI.RoundM) & "| x 12 in/ft /" & Math.Round(MyS.Sxx, MyI.RoundSX) & MyI.UnitSxx & "= " & Math.Round(Fbx, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyXML.MyRow.Add("<row><c><x v='" & res & "'/></c></row>")
            res = "Bending stress in Y-Y: fby |Myy + MyyDL|/Syy = |" & Math.Round(Math.Abs(MyL.Myy), MyI.RoundM) & "+" & Math.Round(Math.Abs(MyL.MyDL), MyI.RoundM) & "| x 12 in/ft /" & Math.Round(MyS.Syy, MyI.RoundSX) & MyI.UnitSxx & "= " & Math.Round(fby, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyXML.MyRow.Add("<row><c><x v='" & res & "'/></c></row>")

            ' The section description gets one line per type code (0, 1, 2) plus a custom flag.
            ' Other type codes add only the description.
            res = "SECTION: " & MyS.DES & vbCrLf
            If MyS.Type = 0 Then res = res & "Section is W or I beam" & vbCrLf
            If MyS.Type = 1 Then res = res & "Section is pipe" & vbCrLf
            If MyS.Type = 2 Then res = res & "Section is hollow" & vbCrLf
            If MyS.IsCustom Then res = res & "Section is custom" & vbCrLf
            MyXML.MyRow.Add("<row><c><x v='" & res & "'/></c></row>")

            'add section property file:
            res = res & MyS.Section & vbCrLf
            ' The section property text is added to res only after its XML row is written, so it
            ' appears in the plain-text result but not in the XML report.
            FinalResult = FinalResult & res & vbCrLf

            ' Dead load moments are rounded to a fixed two decimals in k-ft, not to the project's
            ' moment precision.
            res = "Dead Load Moments: MxDL= " & Math.Round(MyL.MxDL, 2) & " k-ft, MyDL= " & Math.Round(MyL.MyDL, 2) & " k-ft"
            MyXML.MyRow.Add("<row><c><x v='" & res & "'/></c></row>")
            FinalResult = FinalResult & res & vbCrLf

            ' Check_KLR contributes its text straight to FinalResult, before any classification
            ' lines.
            res = Check_KLR(MyS, MyL, MyB)
            FinalResult = FinalResult & res

            ' Fills the four compactness codes on MyS, which every later step reads. The Select
            ' blocks show the coding 0 = compact, 1 = noncompact and 2 = slender.
            AISC_36_16_IsCompact(MyS, MyS.WebIsCompact, MyS.WebIsCompactB, MyS.FlangeIsCompact, MyS.FlangeIsCompactB, MyXML.MyRow, -1)

            ' Types 0 and 3 and custom sections report web and flange classes separately for
            ' compression and flexure. Type 1 reports a single pipe class from the web code. Other
            ' types add no classification text.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Then
                Select Case MyS.WebIsCompact
                    Case 0
                        res = "Section has compact web in compression"
                    Case 1
                        res = "Section has noncompact web in compression"
                    Case 2
                        res = "Section has slender web in compression"
                End Select
                FinalResult = FinalResult & res & vbCrLf

                Select Case MyS.WebIsCompactB
                    Case 0
                        res = "Section has compact web in flexure"
                    Case 1
                        res = "Section has noncompact web in flexure"
                    Case 2
                        res = "Section has slender web in flexure"
                End Select
                FinalResult = FinalResult & res & vbCrLf

                Select Case MyS.FlangeIsCompact
                    Case 0
                        res = "Section has compact flange in compression"
                    Case 1
                        res = "Section has noncompact flange in compression"
                    Case 2
                        res = "Section has slender flange in compression"
                End Select
                FinalResult = FinalResult & res & vbCrLf

                Select Case MyS.FlangeIsCompactB
                    Case 0
                        res = "Section has compact flange in flexure"
                    Case 1
                        res = "Section has noncompact flange in flexure"
                    Case 2
                        res = "Section has slender flange in flexure"
                End Select
                FinalResult = FinalResult & res & vbCrLf

            End If
            If MyS.Type = 1 Then
                Select Case MyS.WebIsCompact
                    Case 0
                        res = "Pipe is compact"
                    Case 1
                        res = "Pipe is noncompact"
                    Case 2
                        res = "Pipe is slender"
                End Select
                FinalResult = FinalResult & res & vbCrLf
            End If

            ' Stresses are written to the text result with their sign removed and a fixed ksi
            ' label. The sign of Pa decides only the wording.
            If Pa >= 0 Then
                FinalResult = FinalResult & "Axial Compression Stress, fa= " & Math.Round(Math.Abs(Pa), 2) & " ksi" & vbCrLf
            Else
                FinalResult = FinalResult & "Axial Tensile Stress, fa= " & Math.Round(Math.Abs(Pa), 2) & " ksi" & vbCrLf
            End If
            FinalResult = FinalResult & "Bending Stress in X-X, fbx= " & Math.Round(Math.Abs(Fbx), 2) & " ksi" & vbCrLf
            FinalResult = FinalResult & "Bending Stress in Y-Y, fby= " & Math.Round(Math.Abs(fby), 2) & " ksi" & vbCrLf

            'axial case:
            Dim FaCrit As Double
            ' Non-composite members get a design stress first and derive the force as Fa × A.
            ' Composite members get a force and derive Fa = Pa / A, so both fields hold matching
            ' values on either path.
            If Pa >= 0 Then 'compression:
                If MyS.IsComposite = False Then
                    MyB.Fa = Fu_Comp_AISC_360_22(MyS, MyB, MyC, EQ, MyXML)
                    MyB.Pa = MyB.Fa * MyS.A
                Else
                    MyB.Pa = AISC_360_22_Pe_Composite(MyS, MyB, MyI, MyXML, MyC, MyS.WebIsCompact)
                    MyB.Fa = MyB.Pa / MyS.A
                End If
                FinalResult = FinalResult & "Ult. Compression Cap. f Pn= " & Math.Round(MyB.Pa, 2) & " k, Eq. " & EQ & vbCrLf
                MyXML.MyRow.Add("<row><c><x v='" & GREEK_PHI & "P'/><s v='n'/><x v='= F'/><s v='u'/><x v='A'/><s v='st'/><x v='= " & Math.Round(MyB.Pa, 2) & " k'/></c></row>")
            Else 'this is tension
                ' Tension uses the 360-10 routine, and its stress is multiplied by the gross area
                ' A.
                MyB.Fa = Fu_Tens_AISC_360_10(MyS, MyXML.MyRow, MyC)
                MyB.Pa = MyB.Fa * MyS.A
                FinalResult = FinalResult & "All. Tension Cap f Pn= " & Math.Round(MyB.Pa, 2) & " k" & vbCrLf
            End If

            'bending case:
            If MyS.IsComposite = False Then
                MyB.MaX = MuX_AISC_360_22(MyS, MyB, MyC, EQ, MyXML)
                FinalResult = FinalResult & "Ult. Bending Cap. fMnx= " & Math.Round(MyB.MaX, 2) & " k-ft, Eq. " & EQ & vbCrLf
                MyB.MaY = MuY_AISC_360_22(MyS, MyB, MyC, EQ, MyXML)
                FinalResult = FinalResult & "Ult. Bending Cap. fMny= " & Math.Round(MyB.MaY, 2) & " k-ft, Eq. " & EQ & vbCrLf

            Else
                If MyS.IsEncased Then
                    MyB.MaX = AISC_360_Mnuxx_CompositeFilled(MyS, MyS.FlangeIsCompactB, MyI, MyXML, MyC)
                    MyB.MaY = AISC_360_Mnuxx_CompositeFilled(MyS, MyS.WebIsCompactB, MyI, MyXML, MyC)
                Else
                    MyB.MaX = MuX_AISC_360_22(MyS, MyB, MyC, EQ, MyXML)
                    FinalResult = FinalResult & "Ult. Bending Cap. fMnx= " & Math.Round(MyB.MaX, 2) & " k-ft, Eq. " & EQ & vbCrLf
                    MyB.MaY = MuY_AISC_360_22(MyS, MyB, MyC, EQ, MyXML)
                    FinalResult = FinalResult & "Ult. Bending Cap. fMny= " & Math.Round(MyB.MaY, 2) & " k-ft, Eq. " & EQ & vbCrLf

                End If
            End If
            ' The combined ratio is rounded to three decimals before the adequacy test, so 1.0004
            ' becomes 1.0 and the section is reported adequate. Moments are passed in k-ft as
            ' absolute sums, matching the stress lines above.
            MyB.StressCheck = Math.Round(Check_SteelBeam_AISC_360_16(MyS, MyB, MyC, EQ, MyL.P, Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL), Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL), MyXML, FaCrit), 3)
            MyB.MaX = FaCrit
            ' A ratio of exactly 1 counts as adequate, and only values above 1 fail.
            If MyB.StressCheck > 1 Then
                res = ">1.0 Section not adequate."
            Else
                res = "<=1.0 Section adequate."
            End If
            ' EQ holds whatever equation label the last call that set it left behind.
            FinalResult = FinalResult & "Combined Stress Check= " & MyB.StressCheck & " " & res & " Eq. " & EQ & vbCrLf
            MyResult = FinalResult
        End Sub


        ''' <summary>
        ''' Returns the compression design stress in ksi, which is Ra times a critical stress from
        ''' flexural buckling. The critical stress is reduced by A_eff / A when the section has
        ''' slender elements or is a pipe with D/t above the compact limit. MyEQ receives the
        ''' equation label from the buckling routine.
        ''' </summary>
        Public Function Fu_Comp_AISC_360_22(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, ByRef MyXML As MyXML_Result) As Double
            Dim KLr_crit, KLr_x, KLr_y, KLr_z As Double
            Dim res As String

            res = "Determine kL/r ratios for all directions."
            MyXML.MyRow.Add("<row><c><x v='" & res & "'/></c></row>")
            ' KLr_crit starts as the flange ratio Kx·Lb/rX, KLr_y as Ky·Ly/rY and KLr_z as
            ' Kx·Lx/rX. The 12 converts lengths in feet to inches, matching r in inches.
            KLr_crit = MyB.Kx * MyB.Lb * 12 / MyS.rX
            KLr_y = MyB.Ky * MyB.Ly * 12 / MyS.rY
            KLr_z = MyB.Kx * MyB.Lx * 12 / MyS.rX
            Dim Klr_Flange As Double
            Dim Klr_web As Double
            Dim KL_r As Double
            ' The three ratios are kept under separate names before KLr_crit is overwritten by the
            ' maximum, so the buckling routine gets both the individual values and the governing
            ' one.
            KL_r = KLr_crit
            Klr_web = KLr_y
            Klr_Flange = KLr_z
            MyXML.MyRow.Add("<row><c><x v='for flange k'/><s v='x'/></c><f v='0'><n><x v='L'/><s v='b'/></n><d><x v='r'/><s v='x'/></d></f><c><x v=' = " & Math.Round(KLr_crit, 3) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='for weak axis k'/><s v='y'/></c><f v='0'><n><x v='L'/><s v='y'/></n><d><x v='r'/><s v='y'/></d></f><c><x v=' = " & Math.Round(KLr_y, 3) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='for strong axis k'/><s v='x'/></c><f v='0'><n><x v='L'/><s v='x'/></n><d><x v='r'/><s v='x'/></d></f><c><x v=' = " & Math.Round(KLr_z, 3) & "'/></c></row>")
            ' The governing slenderness is the largest of the three. For example, 60, 85 and 70
            ' give 85.
            KLr_crit = Math.Max(KLr_crit, KLr_y)
            KLr_crit = Math.Max(KLr_crit, KLr_z)
            Dim KL_R_crit As Double = KLr_crit
            res = "Critical kL/r= " & Math.Round(KLr_crit, 3)
            MyXML.MyRow.Add("<row><c><x v='" & res & "'/></c></row>")
            res = "Examine flexural buckling, Section E3"
            MyXML.MyRow.Add("<row><c><x v='" & res & "'/></c></row>")

            '========================================
            'E3-2 and E3-3 check
            '========================================
            Dim Fcr_E As Double 'in ksi
            Dim Lamda_P As Double 'in -
            Dim Lamda_R As Double 'in -
            Dim Lamda_Pr As Double
            Dim lamda_Rr As Double
            ' Only sections whose web and flange compression codes are both compact or noncompact
            ' get the plain flexural-buckling stress here.
            If MyS.WebIsCompact <= 1 And MyS.FlangeIsCompact <= 1 Then 'flexural buckling possible
                ' The 4.71·√(E/Fy) limit is only displayed. With E = 29000 and Fy = 50 it shows
                ' about 113.04.
                MyXML.MyRow.Add("<row><c><x v='Compact or noncompact section, limit for flexural buckling kL/r= 4.71'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='F'/><s v='y'/></d></f><c><x v=' = " & Math.Round(4.71 * Math.Sqrt(MyS.E / MyS.Fy), 2) & "'/></c></row>")
                Fcr_E = AISC_360_22_Fcr_E3_E4(KL_R_crit, MyS, MyB, MyEQ, MyXML, Klr_Flange, Klr_web, KL_r, "22") 'out ksi
            End If

            ' Non-pipe sections with any slender compression element recompute Fcr and then reduce
            ' it by an effective area. Pipes always go through the Q reduction in the Else branch.
            If MyS.Type <> 1 Then
                'Elements are slender
                If MyS.WebIsCompact > 1 Or MyS.FlangeIsCompact > 1 Then
                    Dim C1, C2 As Double

                    res = "Section is slender for elements buckling according to section E.7."
                    MyXML.MyRow.Add("<row><c><x v='" & res & "'/></c></row>")

                    Fcr_E = AISC_360_22_Fcr_E3_E4(KL_R_crit, MyS, MyB, MyEQ, MyXML, Klr_Flange, Klr_web, KL_r, "22")

                    'get factors c1 and c2
                    Select Case MyS.Type
                        ' Hollow sections (type 2) use c1 = 0.2 and c2 = 1.38. Every other type
                        ' uses 0.22 and 1.49.
                        Case 2
                            C1 = 0.2
                            C2 = 1.38

                        Case Else
                            C1 = 0.22
                            C2 = 1.49
                    End Select

                    MyXML.Add_SimpleEqual("c", "1", Math.Round(C1, 3), " ")
                    MyXML.Add_SimpleEqual("c", "2", Math.Round(C2, 3), " ")

                    'get lamda coefficients:

                    AISC_360_16_SetLamdasAndLimits(MyS, Lamda_P, Lamda_R, lamda_Rr, Lamda_Pr)
                    ' Type 6 skips the effective-area step, so its Fcr stays the unreduced value
                    ' from the buckling routine.
                    Select Case MyS.Type
                        Case 1, 6
                        Case Else
                            MyXML.Add_SimpleEqual(GREEK_Lamda, "web", Math.Round(Lamda_P, 3), " limit")
                            MyXML.Add_SimpleEqual(GREEK_Lamda, "flange", Math.Round(Lamda_R, 3), " limit")
                            MyXML.Add_SimpleEqual(GREEK_Lamda, "r.web", Math.Round(Lamda_Pr, 3), " limit")
                            MyXML.Add_SimpleEqual(GREEK_Lamda, "r.flange", Math.Round(lamda_Rr, 3), " limit")

                            ' The limits scale the slenderness limits by √(Fy/Fcr). With Fy = 50
                            ' and Fcr = 32, λr × 1.25 is where local buckling begins to reduce the
                            ' width.
                            Dim LamdaLim_Web As Double = Lamda_Pr * Math.Sqrt(MyS.Fy / Fcr_E)
                            MyXML.Add_OneParameterMergeTwoParameterFractionWithExponent(GREEK_Lamda, "lim.web", GREEK_Lamda, "r.web", "", "f", "y", "f", "cr", Math.Round(LamdaLim_Web, 3), " Eq. E7-2", "0.5")
                            Dim LamdaLim_Flange As Double = lamda_Rr * Math.Sqrt(MyS.Fy / Fcr_E)
                            MyXML.Add_OneParameterMergeTwoParameterFractionWithExponent(GREEK_Lamda, "lim.flange", GREEK_Lamda, "r.flange", "", "f", "y", "f", "cr", Math.Round(LamdaLim_Flange, 3), " Eq. E7-2", "0.5")

                            'Flange Yielding 
                            Dim Mu As Double
                            ' The returned value serves as the effective flange width: it is
                            ' multiplied by tf when building A_eff, from the full width bf and the
                            ' flange limits.
                            Mu = AISC_360_EQ_E7_3(MyS.bf, Lamda_R, lamda_Rr, C1, C2, Fcr_E, MyS.Fy, MyXML, "B")
                            Dim tf, tw, AlphaF, AlphaW As Double
                            tf = MyS.tf
                            tw = MyS.tw
                            AlphaF = 2
                            AlphaW = 1
                            If MyS.Type = 2 Then 'for hollow section
                                tf = MyS.tP
                                tw = MyS.tP
                                AlphaW = 2
                            End If
                            If MyS.Type = 7 Then 'for T 
                                AlphaF = 1
                            End If
                            MyXML.Add_SimpleEqual(GREEK_ALPHA, "f", Math.Round(AlphaF, 2), "")
                            MyXML.Add_SimpleEqual(GREEK_ALPHA, "w", Math.Round(AlphaW, 2), "")

                            'Web Yielding
                            Dim D As Double = MyS.D - AlphaF * tf

                            Dim Mu_w As Double
                            Mu_w = AISC_360_EQ_E7_3(D, Lamda_P, Lamda_Pr, C1, C2, Fcr_E, MyS.Fy, MyXML, "D")
                            Dim A_eff As Double
                            ' A_eff adds the effective web and flange strips. Two 5 in flanges at
                            ' 0.5 in plus one 10 in web at 0.3 in give 5 + 3 = 8 in².
                            A_eff = (AlphaW * Mu_w * tw + AlphaF * Mu * tf)
                            MyXML.Add_SimpleEqual("A", "eff", "a.w D.eff tw + a.f Beff tf = " & Math.Round(A_eff, 3), "in2")
                            ' The critical stress is scaled by the area ratio. A_eff = 8 with A =
                            ' 10 leaves 80% of Fcr.
                            Fcr_E *= A_eff / MyS.A
                            MyXML.Add_FractionSimple("F", "cr", "A", "eff", "A", "section", Math.Round(Fcr_E, 3), " ksi")
                    End Select
                End If

            Else
                'pipe section
                Dim Lamda As Double
                Dim Q As Double

                'table B4.1:
                'compact limit for pipe is 0.11 E/Fy 
                'and lamda r= 0.45 for pipe
                Lamda = MyS.D / MyS.tP
                Dim LamdaLim As Double = 0.11 * MyS.E / MyS.Fy
                Dim LamdaLimR As Double = 0.45 * MyS.E / MyS.Fy

                Fcr_E = AISC_360_22_Fcr_E3_E4(KL_R_crit, MyS, MyB, MyEQ, MyXML, Klr_Flange, Klr_web, KL_r, "22")
                MyXML.Add_FractionSimple("Lim", "p", "0.11 E", "", "f", "y", Math.Round(LamdaLim, 3), " ")
                MyXML.Add_FractionSimple("Lim", "r", "0.45 E", "", "f", "y", Math.Round(LamdaLimR, 3), " ")
                MyXML.Add_FractionSimple(GREEK_Lamda, "section", "D", "", "t", "p", Math.Round(Lamda, 3), " for pipe section")
                ' Three cases. At or below the compact limit, the full area counts. Above the
                ' upper limit, A_eff is set to 0 and so Fcr becomes 0. In between, for example D/t
                ' = 100 gives (1102 / 5000 + 2/3) × A ≈ 0.887 A.
                If Lamda <= LamdaLim Then
                    Q = MyS.A
                    MyXML.Add_TwoParameterMultiply("A", "eff", "", "", "A", "", Math.Round(Q, 3), "in2 lamda smaller equal to lamda.p")
                ElseIf Lamda > LamdaLimR Then
                    Q = 0
                    MyXML.Add_SimpleEqual("A", "eff", "0", " lamda larger than Lamda.R set as limit in code")
                Else
                    'lamda between lamda_P and lamda_R
                    Q = (0.038 * MyS.E / (MyS.Fy * Lamda) + 2 / 3) * MyS.A
                    MyXML.Add_SimpleEqual("A", "eff", "(0.038 E/(Fy " & GREEK_Lamda & ".section) + 2/3) A = " & Math.Round(Q, 3), "in2 lamda between lamda.p and lamda.r")
                End If
                Fcr_E *= Q / MyS.A
                MyXML.Add_FractionSimple("F", "cr", "A", "eff", "A", "section", Math.Round(Fcr_E, 3), " ksi")

            End If

            ' Ra is the code's resistance factor taken from Steel_Code. Fcr = 40 ksi with Ra = 0.9
            ' gives a design stress of 36 ksi.
            MyXML.MyRow.Add("<row><c><x v='Design F'/><s v='u'/><x v='= " & Math.Round(MyC.Ra, 3) & " F'/><s v='cr'/><x v='= " & Math.Round(MyC.Ra * Fcr_E, 2) & "ksi'/></c></row>")
            Fu_Comp_AISC_360_22 = Fcr_E * MyC.Ra
        End Function

        ''' <summary>
        ''' Returns a plate or pipe slenderness for composite members. Type 2 uses clear width over
        ''' thickness, with the web depth reduced by both flange thicknesses and the flange width by
        ''' both web thicknesses. For example, D = 10, tf = 0.5 and tw = 0.5 give 9 / 0.5 = 18.
        ''' Every other type returns D/tP.
        ''' </summary>
        Public Function AISC_360_22_LamdaComposite(ByRef MyS As SteelBeam, ByVal LookAtWeb As Boolean, ByRef MyXML As MyXML_Result) As Double
            Dim Lamda As Double
            Select Case MyS.Type
                Case 2
                    If LookAtWeb Then
                        Lamda = (MyS.D - 2 * MyS.tf) / MyS.tw
                        MyXML.Add_FractionTwoByOne(GREEK_Lamda, "web.comp", "D", "", "", "-2 t", "f", "", "t", "w", "", Math.Round(Lamda, 3), " for HS section ")
                    Else
                        Lamda = (MyS.bf - 2 * MyS.tw) / MyS.tf
                        MyXML.Add_FractionTwoByOne(GREEK_Lamda, "flange.comp", "B", "f", "", "-2 t", "w", "", "t", "f", "", Math.Round(Lamda, 3), " for HS section ")
                    End If
                Case Else
                    Lamda = MyS.D / MyS.tP
                    MyXML.Add_FractionSimple(GREEK_Lamda, "pipe.comp", "D", "", "t", "p", Math.Round(Lamda, 3), " for pipe section ")
            End Select
            Return Lamda
        End Function
        ''' <summary>
        ''' Compact limit for a composite compression element. Type 2 uses 2.26·√(E/Fy), about 54.4
        ''' for E = 29000 and Fy = 50. Every other type uses 0.15·E/Fy, which is 87 for the same
        ''' steel.
        ''' </summary>
        Public Function AISC_360_22_Composite_LamdaP_Compression(ByRef MyS As SteelBeam, ByRef MyXML As MyXML_Result) As Double
            Dim LamdaP As Double
            Select Case MyS.Type
                Case 2
                    LamdaP = 2.26 * Math.Sqrt(MyS.E / MyS.Fy)
                    MyXML.Add_OneParameterMergeTwoParameterFractionWithExponent(GREEK_Lamda, "p.comp", "2.26", "", "", "E", "", "f", "y", Math.Round(LamdaP, 3), " ", "0.5")
                Case Else
                    LamdaP = 0.15 * MyS.E / MyS.Fy
                    MyXML.Add_OneParameterMergeTwoParameterFraction(GREEK_Lamda, "p.comp", "0.15", "", "", "E", "", "f", "y", Math.Round(LamdaP, 3), " ")
            End Select
            Return LamdaP
        End Function

    End Class
End Module
