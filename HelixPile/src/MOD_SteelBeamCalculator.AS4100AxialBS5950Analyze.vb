' Computes steel member capacities for two design standards inside the shared SteelBeamCalculator
' class, writing every intermediate value to the XML calculation report as it goes. The AS4100
' functions give the compression capacity about one axis (AS4100_Nc_Axis, which calls
' AS4100_ReturnAb for the section constant) and the moment-reduction factor for lateral buckling
' (AS4100_alpha_s). BS5950_Analyze drives a full BS5950 check. It classifies the section first,
' then works out shear capacities, a shear-reduced yield strength, moment capacities and either a
' tension or a buckling interaction check. The results are stored on the Beam_Check and appended
' to the text summary.
Imports System.Math
Imports HelixPile.Mod_Math

Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator

#Region "AS4100"

        ''' <summary>
        ''' Returns alpha_c times Ns for one axis, following the section 6.3 chain: kf, then
        ''' lambda_n, alpha_a, alpha_b, lambda, eta, xi and alpha_c. MyAxis only labels the report
        ''' lines. Lamda_Section and Lamda_Section_SY are passed straight on to the effective-area
        ''' routine.
        ''' </summary>
        Public Function AS4100_Nc_Axis(ByRef Ns As Double, ByRef Le As Double, ByRef r As Double, ByRef Fy As Double, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef MyAxis As String, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyS As MOD_SteelBeams.SteelBeam, ByRef Lamda_Section As Double, ByRef Lamda_Section_SY As Double) As Double
            'Ns.................. yield force
            'Le..................effective length
            'r................... radius of gyration
            'Fy................. steel yield strength
            Dim Beta_y As Double
            Dim Ke_y As Double
            Dim Ns_y As Double
            Dim Ns_z As Double
            Dim Ae_y As Double
            Dim Y As Double  'number return stabilization factor
            Dim n_y As Double
            Dim Start_lamda_n As Double
            Dim FF As Double
            Dim Nc As Double
            Dim aa As Double

            '0. convert stress to output unit
            FF = Fy
            ' Unit system 2 needs no scaling. Any other system scales Fy by the ratio of that
            ' system's fc entry to entry 1's, so that the 250 MPa reference below is compared in
            ' matching units.
            If MyI.UnitSystem <> 2 Then
                FF = FF * (ModMain.UnitConvert(MyI.UnitSystem - 1).fc / ModMain.UnitConvert(1).fc)
            End If

            '1. calculate aw (slender factor)
            Ae_y = AS4100_Return_Effective_Section_Area(MyS, Lamda_Section, Lamda_Section_SY, MyI) / MyS.A
            aa = Ae_y
            'string add results to xml report
            MyCalc.Add_SimpleEqual("k", "f", CStr(Round(aa, 1)), " section 6.2.2")

            '2. calculate n
            Ke_y = Le * MyI.ConvLD / r * Sqrt(aa) * Sqrt(FF / 250)
            MyCalc.Add_ThreeParameterMerge(GREEK_Lamda, "n." & MyAxis, "(Le." & MyAxis & "/r." & MyAxis & ")", "", "", "", "", _
                                           "k", "f", "0.5", "", "Fy.MPA/250", "", "0.5", "", CStr(Round(Ke_y, 3)), " section 6.2.2")

            '3. calculate 
            Beta_y = 2100 * (Ke_y - 13.5) / (Ke_y ^ 2 - 15.3 * Ke_y + 2050)
            MyCalc.Add_FractionTwoByTwo(GREEK_ALPHA, "a." & MyAxis, "2100 (" & GREEK_Lamda, "n." & MyAxis, "", "-13.5)", "", "", "", GREEK_Lamda, "n." & MyAxis, "2", "+2050 - 15.3 " & GREEK_Lamda, "n." & MyAxis, CStr(Round(Beta_y, 3)), " section 6.2.2")

            '4. calculate b
            Ns_y = AS4100_ReturnAb(MyS, aa, MyI, FF)
            MyCalc.Add_SimpleEqual(GREEK_ALPHA, "b." & MyAxis, CStr(Round(Ns_y, 3)), " from table 6.3.3.A or 6.3.3.B")
            '5. calculate intermediate n , Start_lamda_n 

            Start_lamda_n = Ke_y + Beta_y * Ns_y
            MyCalc.Add_ThreeParameterMerge(GREEK_Lamda, MyAxis, GREEK_Lamda, "n." & MyAxis, "", "+", "", GREEK_ALPHA, "a." & MyAxis, "", "", GREEK_ALPHA, "b." & MyAxis, "", "", CStr(Round(Start_lamda_n, 3)), " 6.2.2")


            '6. calculate n coef
            n_y = 0.00326 * (Start_lamda_n - 13.5)
            MyCalc.Add_TwoParameterSubtract("n", MyAxis, "0.00326 (" & GREEK_Lamda, MyAxis, "13.5)", "", CStr(Round(n_y, 7)), " ")
            '6.5 calculate X
            Y = ((Start_lamda_n / 90) ^ 2 + 1 + n_y) / (2 * (Start_lamda_n / 90) ^ 2)
            MyCalc.Add_FractionTwoByTwo("x", MyAxis, "(" & GREEK_Lamda & "." & MyAxis & "/90)", "", "2", "+ 1 + n", "", "", "2", "", "", "(" & GREEK_Lamda & "." & MyAxis & "/90)", "", "2", CStr(Round(Y, 3)), " ")

            '6.6.2 calculate reduction
            Ns_z = Y * (1 - Sqrt(1 - (90 / (Y * Start_lamda_n)) ^ 2))

            MyCalc.Add_SimpleEqual(GREEK_ALPHA, "c." & MyAxis, "x." & MyAxis & " (1 - [(1 - (90 / (x." & MyAxis & " " & GREEK_Lamda & "." & MyAxis & ")) ^ 2]^0.5)", CStr(Round(Ns_z, 3)) & " reduction factor")

            ' Very stocky members can give a factor above 1, so it is capped here. The capacity
            ' can then never exceed the section capacity Ns.
            Ns_z = Min(Ns_z, 1)
            MyCalc.Add_TwoParameterMinComma(GREEK_ALPHA, "c." & MyAxis, GREEK_ALPHA, "c." & MyAxis, "1", "", CStr(Round(Ns_z, 1)), " not permitted greater than 1")

            '6.2.2(2)
            Nc = Ns_z * Ns
            MyCalc.Add_TwoParameterMultiply(GREEK_PHI & "N", "c." & MyAxis, GREEK_ALPHA, "c." & MyAxis, GREEK_PHI & "N", "s", CStr(Round(Nc, MyI.RoundF)), MyI.UnitF)

            Return Nc

        End Function
        ''' <summary>
        ''' Returns the compression member section constant alpha_b. The outer branch picks the
        ''' table for fully effective sections (kf ≥ 1) or for sections with kf &lt; 1. The inner
        ''' branches pick the value from section Type, welded or cold-formed flags, yield strength
        ''' and flange thickness.
        ''' </summary>
        Public Function AS4100_ReturnAb(ByRef S As MOD_SteelBeams.SteelBeam, ByRef kf As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef FyMPA As Double) As Double

            Dim ret As Double
            ' The default limit is 40 mm expressed in inches (40/25.4). For unit systems above 1
            ' it becomes 0.04 scaled by ConvLD. S.tf must be in the same unit for the comparisons
            ' below.
            Dim LimitBf As Double = 40 / 25.4 ' flange thickness limit
            If MyI.UnitSystem > 1 Then
                LimitBf = MyI.ConvLD * 0.04
            End If

            ' Example for a fully effective section: a welded Type 0 section with FyMPA = 350 and
            ' tf above the limit gets 1, while tf at or below the limit gets 0.5.
            If kf >= 1 Then

                Select Case S.Type
                    Case 2
                        If S.IsWelded Then
                            If FyMPA >= 700 Then
                                ret = -0.5
                            Else
                                ret = 0
                            End If
                        Else
                            If S.IsColdFormed = False Then
                                ret = -1
                            Else
                                ret = -0.5
                            End If
                        End If
                    Case 1
                        If S.IsColdFormed = False Then
                            ret = -1
                        Else
                            ret = -0.5
                        End If


                    ' Type 0 is the wide-flange case, as in BS5950_Classify_Section. Here, and for
                    ' welded Type 2, yield strength of 700 or more drops the value to −0.5
                    ' whatever the flange thickness.
                    Case 0
                        If S.IsWelded Then
                            If FyMPA >= 700 Then
                                ret = -0.5
                            Else
                                If S.tf > LimitBf Then
                                    ret = 1
                                Else
                                    ret = 0.5
                                End If
                            End If
                        Else
                            If S.tf > LimitBf Then
                                ret = 1
                            Else
                                ret = 0
                            End If

                        End If


                    Case 3
                        ret = 0.5

                    Case 7
                        ret = 0
                    ' Types without a case of their own get 0.5 in this table, but 1 in the kf < 1
                    ' table below.
                    Case Else
                        ret = 0.5
                End Select
            Else ' end of case kf>=1  

                ' This table has no yield-strength test. Flange thickness only matters for Type 0
                ' sections that are welded, or that are neither welded nor cold-formed.
                Select Case S.Type
                    Case 1
                        ret = -0.5
                    Case 2
                        If S.IsWelded Then
                            ret = 0
                        Else
                            ret = -0.5

                        End If
                    Case 0

                        If S.IsWelded Then
                            If S.tf <= LimitBf Then
                                ret = 0.5 '
                            Else
                                ret = 1

                            End If
                        Else
                            If S.IsColdFormed Then
                                ret = 1
                            Else
                                If S.tf <= LimitBf Then
                                    ret = 0
                                Else
                                    ret = 1
                                End If
                            End If

                        End If

                    Case Else
                        ret = 1
                End Select
            End If

            Return ret
        End Function

        ''' <summary>
        ''' Returns the slenderness reduction factor alpha_s, capped at 1. It first finds the
        ''' elastic buckling moment Moa from the minor-axis stiffness, the torsion constant and the
        ''' warping constant. Ms must be in the report moment unit.
        ''' </summary>
        Public Function AS4100_alpha_s(ByRef s As MOD_SteelBeams.SteelBeam, ByRef B As MOD_SteelBeams.Beam_Check, ByRef MyI As MODprojectInfo.ProjectInformation _
                                       , ByRef Ms As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, Optional Leff As Double = -1) As Double

            Dim Le As Double
            Dim G As Double
            Dim Iw As Double
            Dim Moa As Double
            Dim R As Double
            Dim R1 As Double
            Dim aa As Double

            ' By default Le is the smaller of Kx·Lx and the braced length Lb. A positive Leff
            ' overrides both, and the −1 default means no override.
            Le = Min(B.Kx * B.Lx, B.Lb) * MyI.ConvLD
            If Leff > 0 Then
                Le = Leff * MyI.ConvLD
            End If

            ' E/2.6 is E/(2(1 + 0.3)), the shear modulus for a Poisson ratio of 0.3. It is
            ' reported before being scaled by ConvFY for the arithmetic that follows.
            G = s.E / 2.6
            MyXML.Add_FractionSimple("G", "", "", "E", "", "", "", "2(1 + v)", "", "", "", _
                                     Round(G, MyI.RoundF), MyI.UnitFy)
            G = G * MyI.ConvFY
            Iw = s.Cw ' for equation bs5950 - 9.5.5.3(2)
            ' The angle (Type 7) and HS (Type 2) sections drop the warping term, leaving m2 = 0.
            ' Moa then rests on GJ alone.
            If s.Type = 7 Then
                MyXML.Add_SimpleEqual("I", "w", "0", " for buckling equation of angle section")
                Iw = 0
            End If
            If s.Type = 2 Then
                Iw = 0
                MyXML.Add_SimpleEqual("I", "w", "0", " for buckling equation of HS section")
            End If
            MyXML.Add_SimpleEqual("M", "s", Round(Ms, MyI.RoundM), MyI.UnitM & " initial axis bending capacity")

            ' m1 and m2 use E·ConvFY and a converted Le. The final division by ConvLD turns Moa
            ' back into the moment unit used for Ms.
            R = PI ^ 2 * s.E * MyI.ConvFY * s.Iyy / Le ^ 2
            MyXML.Add_FractionTwoByOne("m", "1", GREEK_PI, "", "2", "E I", "yy", "", "L", "e", "2", Round(R, 4) _
                                       , " intermediate calc. parameter")
            R1 = PI ^ 2 * s.E * MyI.ConvFY * Iw / Le ^ 2
            MyXML.Add_FractionTwoByOne("m", "2", GREEK_PI, "", "2", "E I", "w", "", "L", "e", "2", Round(R1, 4) _
                                       , " intermediate calc. parameter")

            ' If J and Iw are both zero, Moa is zero and Ms/Moa below divides by zero.
            Moa = Sqrt(R * (G * s.J + R1)) / MyI.ConvLD ' Eq  5.6.1.1(3)
            MyXML.Add_SimpleEqual("M", "oa", "[m1 (G J + m2)]^0.5 = " & Round(Moa, MyI.RoundM), MyI.UnitM + " Eq. 5.6.1.1(3)")
            ' Example: Ms/Moa = 1 gives 0.6·(2 − 1) = 0.6. Ms/Moa = 0 gives 0.6·sqrt(3) ≈ 1.04,
            ' which the next line caps to 1.
            aa = 0.6 * (Sqrt((Ms / Moa) ^ 2 + 3) - Ms / Moa)
            MyXML.Add_SimpleEqual(GREEK_ALPHA, "s", "0.6 [ [(Ms/Moa)^2 +3]^0.5 - Ms/Moa] = " _
                                  & Round(aa, 3), " Eq. 5.6.1.1(2)")

            aa = Min(aa, 1)
            Return aa

        End Function

#End Region

        ''' <summary>
        ''' Runs the BS5950 check for one beam and load case. It fills B with shear and moment
        ''' capacities, the governing axial and moment values and the critical ratio StressCheck,
        ''' where above 1 means overstressed. MyResult gets the text summary and MyCalc gets the
        ''' detailed report.
        ''' </summary>
        Private Sub BS5950_Analyze(ByRef S As MOD_SteelBeams.SteelBeam, ByRef B As MOD_SteelBeams.Beam_Check, ByRef L As MOD_Loads.BeamLoad, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef C As MOD_SteelCodes.Steel_Code, ByRef MyCalc As MOD_XmlResults.MyXML_Result _
                                   , ByRef MyResult As String, ByRef IsWelded As Boolean, ByRef IsColdFormed As Boolean)

            'bs5950 is according to grade of steel which  is designated by yield strength in units of N/mm2 


            Dim FyMPA As Double
            Dim Fy As Double
            Dim E As Double
            Dim SectClass As Integer
            Dim WebClass As Integer
            Dim FlangeClass As Integer


            Dim Vcapx As Double
            Dim Vcapy As Double
            Dim Vnegx As Double
            Dim Vnegy As Double
            Dim Mx As Double
            Dim My As Double
            Dim P As Double
            Dim Pc As Double
            Dim Pc_y As Double
            Dim PT As Double
            Dim Ry As Double
            Dim Rz As Double
            Dim RED As Double
            Dim Zxx As Double
            Dim Zyy As Double
            Dim Mnx As Double
            Dim Mny As Double
            Dim Pa As Double
            Dim Vax As Double
            Dim Vay As Double
            Dim PA1 As Double
            Dim PA2 As Double
            Dim Mbx As Double
            Dim Mby As Double

            FyMPA = S.Fy
            Fy = S.Fy
            E = S.E / 2.6
            MyResult += "Steel section examine according to BS5950" & vbCrLf

            ' Classification must come first. SectClass decides the early exit, the moment
            ' capacity path and the choice between the tension and buckling checks.
            BS5950_Classify_Section(S, L, MyI, WebClass, SectClass, FlangeClass, MyCalc, IsWelded, IsColdFormed)

            MyResult += "Steel section classified as Class " & SectClass & vbCrLf

            ' The method leaves B unchanged for Class 4, so any earlier StressCheck value stays as
            ' it was.
            If SectClass = 4 Then
                MyResult += "Class 4 section cannot be analyzed." & vbCrLf
                MyCalc.Add_SimpleText("Class 4 sections cannot be analyzed.")
                Exit Sub
            End If

            MyCalc.Add_TwoParameterFraction("Shear modulus G", "", "E", "", "2(1+0.3)", "", _
                                            Round(E, MyI.RoundF), MyI.UnitFy)
            'axial force 
            Mx = L.Mx + L.MxDL
            My = L.Myy + L.MyDL
            Mx = Abs(Mx)
            My = Abs(My)
            P = L.P ' -ve in case of tension
            Vax = BS5950_ShearArea_Avx(S, MyCalc, MyI)
            Vay = BS5950_ShearArea_Avy(S, MyCalc, MyI)
            Vcapx = BS5950_Shear_VplRD(Vax, FyMPA, C, MyI, MyCalc, "y")
            Vcapy = BS5950_Shear_VplRD(Vay, FyMPA, C, MyI, MyCalc, "z")

            ' The ratios use the absolute shear against each capacity. The Vx results are labelled
            ' y and the Vy results z, matching the axis names passed to the capacity routine.
            Vnegx = Abs(L.Vx) / Vcapx
            Vnegy = Abs(L.Vy) / Vcapy
            MyCalc.Add_TwoParameterFractionExtended("Shear capacity stress check RAT", "vy", "V", "y.ed", "", "V", "yRD", "", CStr(Round(Vnegx, 3)), " ")

            MyCalc.Add_TwoParameterFractionExtended("Shear capacity stress check RAT", "vz", "V", "z.ed", "", "V", "zRD", "", CStr(Round(Vnegy, 3)), " ")

            B.StressCheckV = Math.Max(Vnegx, Vnegy)
            MyCalc.Add_TwoParameterMaxComma("Shear stress check RAT", "V", "RAT", "vy", "RAT", "vz", CStr(Round(B.StressCheckV, 3)), " ")
            'STEP 3
            Ry = BS5950_ReductionInMomentCap_DueToShear(L.Vx, Vcapx, MyCalc, "y")
            Rz = BS5950_ReductionInMomentCap_DueToShear(L.Vy, Vcapy, MyCalc, "z")
            RED = Math.Max(Ry, Rz)
            If RED > 0 Then
                MyCalc.Add_SimpleEqual("Maximum reduction if yield strength due to shear RED", "max", CStr(Round(RED, 3)), " ")
            End If
            ' STEP 4 
            ' reduced strength
            Fy = Fy * (1 - RED)
            Fy = Math.Max(Fy, 0)

            If RED > 0 Then
                MyCalc.Add_ThreeParameterMerge("Reduced steel strength for bending F", "ym", "F", "y", "", "", "(", "1", "", "", "-", "RED", "max", "", ")", Round(FyMPA, MyI.RoundF), 1, Round(RED, 3), CStr(Round(Fy, MyI.RoundF)), MyI.UnitFy)
            End If

            B.VcapXX = Vcapx
            B.VcapYY = Vcapy
            ' A yield strength reduced to zero marks the member as failed with a ratio of 100 and
            ' skips all later checks. The shear capacities have already been stored above.
            If Fy <= 0 Then
                B.StressCheck = 100
                Exit Sub
            End If


            Zxx = BS5950_ZxxEff(S, FyMPA, MyI.UnitSystem, MyCalc, MyI, SectClass, False, IsWelded _
                                )
            Zyy = BS5950_ZyyEff(S, FyMPA, MyI.UnitSystem, MyCalc, MyI, SectClass, False, IsWelded _
                                )

            Mbx = BS5950_Moment_Mb_XX(S, Fy, C, MyI, SectClass, 1, MyCalc, "c", "", Zxx)
            Mby = BS5950_Moment_Mb_YY(S, Fy, C, MyI, SectClass, 1, MyCalc, "c", "", Zyy)

            ' The squash load uses the unreduced FyMPA, so the shear reduction only affects the
            ' bending terms.
            PT = S.A * FyMPA * MyI.ConvFY
            MyCalc.Add_TwoParameterMultiply("N", "cRD", "A", "st", "F", "y", CStr(Round(PT, MyI.RoundF)), MyI.UnitF & " Eq. 6.10")

            '12c. Moment capacity
            If SectClass <= 2 Then

                ' Mnx and Mny are set only on this path. For Class 3 they remain 0 until the
                ' buckling branch below replaces them with Mbx and Mby.
                BS5950_Moment_Class_1_2_MnyRD_XX(S, Fy, C, MyI, Mbx, Mby, L.P, PT, Mnx, Mny, MyCalc)
            End If

            B.MaX = Mnx
            B.MaY = Mny

            Dim check1 As Double
            Dim check2 As Double
            Dim PA1y As Double
            Dim PA2y As Double
            Dim P1 As Double
            Dim Ar As Double ' section area
            Ar = S.A

            ' P = 0 also takes this path, so pure bending of a Class 1 or 2 section is checked
            ' with the tension interaction.
            If P <= 0 Then

                PT = EC3_Tension_NplRD(S, FyMPA, C, MyI, MyCalc)

                If SectClass <= 2 Then


                    B.StressCheck = BS5950_Combined_Check_Class_1_2(S, P, PT, Abs(Mx), Mnx, Abs(My), Mny, MyCalc, MyI, PA1, PA2)
                    B.Pa = PT
                    B.MaX = PA1
                    B.MaY = PA2
                End If
            End If

            ' Class 3 sections fall into the buckling branch even under tension, because they
            ' skipped the Class 1–2 combined check above.
            If P <= 0 AndAlso SectClass <> 3 Then
                B.Pa = PT
            Else
                Dim bDbcurve As Integer ' buckling curve 
                Dim bDbcurve_yy As Integer
                Dim W As Double
                bDbcurve = BS5950_ReturnBucklingCurve(S, FyMPA, False, MyI, MyCalc, IsWelded, IsColdFormed)
                bDbcurve_yy = BS5950_ReturnBucklingCurve(S, FyMPA, True, MyI, MyCalc, IsWelded, IsColdFormed)
                ' PT becomes the governing compression resistance. Pc and Pc_y are returned
                ' through ByRef for the second interaction check.
                PT = BS5950_Pc_Force(S, Ar, FyMPA, SectClass, bDbcurve, bDbcurve_yy, MyI, MyCalc, B, Pc_y, Pc)

                ' The buckling interaction uses the buckling moments instead of the axial-reduced
                ' plastic capacities.
                Mnx = Mbx
                Mny = Mby
                B.StressCheck = BS5950_CombinedCheck_General_1(P, PT, 1, Abs(Mx), Mnx, 1, Abs(My), Mny, MyCalc, MyI, check1, check2, Pa, Fy, S.Sxx, S.Syy)
                W = B.StressCheck

                B.Pa = Pa
                B.MaX = check1
                B.MaY = check2

                ' The extra lateral-torsional check runs only for section types 0, 3, 2 and 10. It
                ' uses Lb as the effective length and a fixed factor of 0.95 on Mcrx.
                If S.Type = 0 Or S.Type = 3 Or S.Type = 2 Or S.Type = 10 Then
                    Dim Leff As Double
                    Leff = B.Lb
                    Dim fi As Double = 0.95
                    Dim Mcrx As Double
                    Mcrx = BS5950_Mbx_Buckling(S, SectClass, Fy, Leff, Zxx, MyI)

                    W = BS5950_CombinedCheck_General_2(P, Pc, Abs(Mx), fi, Mcrx, 1, Abs(My), Mny, MyCalc, MyI, PA1y, PA2y, P1, Fy, S.Sxx, S.Syy)
                    ' B's axial and moment breakdown is replaced only when the second check
                    ' governs. This keeps the reported values consistent with the larger ratio.
                    If W > B.StressCheck Then
                        B.Pa = P1
                        B.MaX = PA1y
                        B.MaY = PA2y
                    End If


                End If

                ' For other section types W still equals the first check's ratio, so this max
                ' leaves StressCheck unchanged.
                B.StressCheck = Math.Max(B.StressCheck, W)
            End If

            MyResult += "Strong axis moment capacity Mc.x= " & Round(B.MaX, MyI.RoundM) & MyI.UnitM & vbCrLf
            MyResult += "Weax axis moment capacity Mc.y= " & Round(B.MaY, MyI.RoundM) & MyI.UnitM & vbCrLf
            MyResult += "Stress check= " & Round(B.StressCheck, 3) & vbCrLf

            Dim msg As String = ", section is adequate."
            ' Exactly 1 still counts as adequate.
            If B.StressCheck > 1 Then
                msg = ", N.G. section is overstressed!"
            End If

            MyResult += "Critical stress check RAT= " & Round(B.StressCheck, 3) & msg & vbCrLf

            MyCalc.Add_SimpleEqual("Critical combined stress check RAT", "", CStr(Round(B.StressCheck, 3)), msg)

        End Sub


        ''' <summary>
        ''' Sets SectionClass, and for some types also WebClass and FlangeClass, by dispatching on
        ''' S.Type to the matching BS5950 table. Where parts are classified separately, the worst
        ''' class governs. Any type not listed leaves SectionClass as it came in; from
        ''' BS5950_Analyze that is the new local's 0, which takes the Class 1–2 path.
        ''' </summary>
        Private Sub BS5950_Classify_Section(ByRef S As MOD_SteelBeams.SteelBeam, ByRef MyL As MOD_Loads.BeamLoad, ByRef MyI As MODprojectInfo.ProjectInformation _
                                  , ByRef WebClass As Integer, ByRef SectionClass As Integer, ByRef FlangeClass As Integer, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef IsWelded As Boolean, ByRef IsColdFormed As Boolean)


            Dim FyMPA As Double
            Dim P As Double

            FyMPA = S.Fy

            P = MyL.P

            Select Case S.Type
                Case 0 'wide flange section
                    WebClass = BS5950_Classify_WebClass(S, FyMPA, MyI.UnitSystem, MyCalc, MyI)
                    FlangeClass = BS5950_Classify_FlangeClass(S, FyMPA, MyI.UnitSystem, MyCalc, MyI, False, IsWelded)
                    SectionClass = Math.Max(FlangeClass, WebClass)
                Case 3
                    'Table 3.3
                    SectionClass = BS5950_Classify_ChannelClass(S, FyMPA, MyI.UnitSystem, MyCalc, MyI)
                Case 2, 10
                    'Table 3.4
                    FlangeClass = BS5950_Classify_RHS_FlangeClass(S, FyMPA, MyI.UnitSystem, MyCalc, MyI, IsColdFormed)
                    WebClass = BS5950_Classify_RHS_WebClass(S, FyMPA, MyI.UnitSystem, MyCalc, MyI, IsColdFormed)
                    SectionClass = Math.Max(FlangeClass, WebClass)

                Case 1
                    ' A pipe with no axial load is classified for bending only. Any axial load,
                    ' including tension, also applies the compression limits, and the worse of the
                    ' two classes is kept.
                    If P = 0 Then
                        SectionClass = BS5950_Classify_PipeBending(S, FyMPA, MyI.UnitSystem, MyCalc, MyI)
                    Else
                        SectionClass = BS5950_Classify_PipeCompression(S, FyMPA, MyI.UnitSystem, MyCalc, MyI)
                        Dim SectionB As Integer
                        SectionB = BS5950_Classify_PipeBending(S, FyMPA, MyI.UnitSystem, MyCalc, MyI)
                        SectionClass = Math.Max(SectionClass, SectionB)
                    End If


            End Select

        End Sub



    End Class
End Module
