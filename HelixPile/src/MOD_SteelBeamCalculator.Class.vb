' Computes the weak-axis design bending capacity Mdy of a steel section and writes each step of
' the working to an XML calculation report. The function first derives epsilon from a 250 MPa
' reference stress. It then splits on section type. For I, rectangular, solid and
' uniform-thickness sections, it compares a slenderness ratio with 67 epsilon. A slender web has
' its share of the section moduli removed; otherwise a class factor is applied with a 1.2 elastic
' cap. All other types use the full plastic or elastic modulus directly. Report values are rounded
' only for display, while the unrounded values are carried forward.
Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' Returns Mdy in the project's moment units. Apart from epsilon, MyFy is used only in the
        ''' low-shear branch, and every other capacity formula uses MyFyM. The report text treats
        ''' section classes 1 and 2 as plastic or compact, 3 as non-compact and anything higher as
        ''' slender.
        ''' </summary>
        Private Function IS800_Moment_Mdy(ByRef S As MOD_SteelBeams.SteelBeam, ByRef MyFy As Double, ByRef MyFyM As Double, ByRef C As MOD_SteelCodes.Steel_Code, ByRef MyI As MODprojectInfo.ProjectInformation,
                                          ByRef MySectionClass As Integer, ByRef MyFlangeClass As Integer, ByRef GammaM0 As Double, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef Naxial As Double, ByRef Vd As Double, ByRef Vu As Double, ByRef MyB As MOD_SteelBeams.Beam_Check) As Double

            Dim My_Moment As Double = -1.0
            ' Multiplying stress by a section modulus and by ConvFY times ConvDX gives a moment in
            ' the project's moment unit, so every capacity formula below applies this factor.
            Dim ConversionFactor As Double = MyI.ConvFY * MyI.ConvDX

            Dim Naxial_Temp As Double

            Naxial_Temp = S.A * MyFy * MyI.ConvFY / GammaM0

            Dim e_Value As Double
            Dim EPS As Double = 250.0

            ' The 250 is taken as already in unit system 2's stress units. For any other system it
            ' is rescaled by the ratio of the UnitConvert fc factors, indexed by UnitSystem minus
            ' 1, so that EPS and MyFy share units and epsilon stays dimensionless.
            If MyI.UnitSystem <> 2 Then EPS = EPS * UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc

            ' For example, MyFy of 250 in system 2 gives epsilon 1 and a limit of 67, while MyFy
            ' of 350 gives epsilon of about 0.845 and a limit of about 56.6.
            e_Value = Math.Sqrt(EPS / MyFy)

            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "250 MPa", "", "", "f", "y", "", Math.Round(e_Value, 3), " ", Math.Round(EPS, 3), 0, 0, Math.Round(MyFy, 3), 1)


            Dim m As Double
            Dim LongEDGE As Double

            MyCalc.Add_SimpleText("Determine Mdy for weak axis:")

            Select Case S.Type

                Case MOD_SteelBeams.MySteelBeamType.I_symmetric, MOD_SteelBeams.MySteelBeamType.Rectangular, MOD_SteelBeams.MySteelBeamType.Solid, MOD_SteelBeams.MySteelBeamType.UniformThickness

                    ' The depth-to-web-thickness ratio is the value tested against 67 epsilon.
                    ' Uniform-thickness sections replace it with flange width over flange
                    ' thickness.
                    LongEDGE = S.T / S.tw

                    If S.Type = MOD_SteelBeams.MySteelBeamType.UniformThickness Then

                        LongEDGE = S.bf / S.tf
                        MyCalc.Add_FractionSimple("m", "1", "", "B", "f", "", "", "t", "f", "", "", Math.Round(LongEDGE, 3), " Section 8.2.1")

                    Else

                        MyCalc.Add_FractionSimple("m", "1", "", "d", "", "", "", "t", "w", "", "", Math.Round(LongEDGE, 3), " Section 8.2.1")

                    End If

                    m = 67 * e_Value

                    MyCalc.Add_TwoParameterMultiply("Limit", "v", "67", "", GREEK_Epsilon, "", Math.Round(m, 3), " limit for webs buckling under shear")

                    ' Above the limit, the web is modelled as a T by tw rectangle and its moduli
                    ' are subtracted from the whole-section values, so only the flanges carry
                    ' weak-axis bending.
                    If LongEDGE > m Then

                        MyCalc.Add_SimpleText("Web is succeptible to web buckling under shear before buckling, Section 8.2.1.1:")
                        MyCalc.Add_SimpleText("Adjust properties by ignoring web for bending per 8.2.1.1 a")

                        Dim W_Zxx As Double = RectZxx(S.T, S.tw)
                        Dim W_Sxx As Double = RectSxx(S.T, S.tw)
                        Dim W_Ixx As Double = RectIxx(S.T, S.tw)

                        MyCalc.Add_SimpleEqual("Web Z", "pyw", Math.Round(W_Zxx, MyI.RoundDX), MyI.UnitSxx)
                        MyCalc.Add_SimpleEqual("Web Z", "eyw", Math.Round(W_Sxx, MyI.RoundDX), MyI.UnitSxx)
                        MyCalc.Add_SimpleEqual("Web I", "xyw", Math.Round(W_Ixx, MyI.RoundIX), MyI.UnitI)

                        If S.Type = MOD_SteelBeams.MySteelBeamType.UniformThickness Then

                            ' A box section has two webs, so the web plastic modulus and inertia
                            ' are doubled before being subtracted.
                            W_Zxx = 2.0 * W_Zxx
                            W_Ixx = 2.0 * W_Ixx

                            MyCalc.Add_SimpleText("Times 2 for two webs for box section:")
                            MyCalc.Add_SimpleEqual("Web Z", "pyw", Math.Round(W_Zxx, MyI.RoundDX), MyI.UnitSxx)
                            MyCalc.Add_SimpleEqual("Web I", "yw", Math.Round(W_Ixx, MyI.RoundIX), MyI.UnitI)

                        End If

                        Dim Zc As Double = S.Zyy - W_Zxx
                        ' The elastic modulus of the remaining flanges is their inertia divided by
                        ' the extreme-fibre distance, taken here as half the flange width bf.
                        Dim I_flange As Double = (S.Iyy - W_Ixx) / (0.5 * S.bf)

                        MyCalc.Add_TwoParameterSubtract("Z", "py.r", "Z", "yy", "Z", "pyw", Math.Round(Zc, MyI.RoundDX), MyI.UnitSxx)
                        MyCalc.Add_FractionTwoByOne("Z", "ey.r", "I", "yy", "", "- I", "yw", "", "0.5 D", "", "", Math.Round(I_flange, MyI.RoundDX), MyI.UnitSxx)

                        ' Plastic and compact sections use the reduced plastic modulus; all other
                        ' classes use the reduced elastic modulus.
                        If MySectionClass <= 2 Then

                            My_Moment = Zc * MyFyM * ConversionFactor / GammaM0

                            MyCalc.Add_FractionTwoByOneExtended("M", "dy", "Z", "py.r", "", "f", "yM", "", GREEK_GAMMA, "M0", "", Math.Round(My_Moment, MyI.RoundM), MyI.UnitM & " ", Math.Round(Zc, MyI.RoundSX), 1, 1, Math.Round(MyFyM, MyI.RoundF), 1, Math.Round(GammaM0, 3))

                        Else

                            My_Moment = I_flange * MyFyM * ConversionFactor / GammaM0

                            MyCalc.Add_FractionTwoByOneExtended("M", "dy", "Z", "ey.r", "", "f", "yM", "", GREEK_GAMMA, "M0", "", Math.Round(My_Moment, MyI.RoundM), MyI.UnitM & " ", Math.Round(I_flange, MyI.RoundSX), 1, 1, Math.Round(MyFyM, MyI.RoundF), 1, Math.Round(GammaM0, 3))

                        End If

                    Else

                        MyCalc.Add_SimpleText("Web is not succeptible to web buckling under shear before buckling.")

                        If Vu <= 0.6 * Vd Then

                            MyCalc.Add_SimpleText("Section 8.2.1.2 Vu does not exceed 0.6 Vd")

                            Dim beta As Double

                            ' beta scales the plastic modulus. With class 3, beta equals Syy/Zyy,
                            ' so beta times Zyy is simply Syy. Slender sections get beta 0, which
                            ' makes the moment zero.
                            If MySectionClass <= 2 Then

                                beta = 1.0
                                MyCalc.Add_SimpleEqual("b", "d", "1", " for plastic and compact sections")

                            ElseIf MySectionClass = 3 Then

                                beta = S.Syy / S.Zyy
                                MyCalc.Add_FractionSimple("b", "d", "", "Z", "ey", "", "", "Z", "py", "", "", Math.Round(beta, 3), " for non-compact sections")

                            Else

                                beta = 0.0
                                MyCalc.Add_SimpleEqual("b", "d", "0", " for slender sections")

                            End If

                            My_Moment = beta * S.Zyy * MyFy * ConversionFactor / GammaM0

                            MyCalc.Add_FractionTwoByOne("M", "dy", "bd Z", "py", "", "f", "y", "", GREEK_GAMMA, "M0", "", Math.Round(My_Moment, MyI.RoundM), MyI.UnitM)

                            ' This caps the moment at 1.2 times the elastic capacity. For example,
                            ' with Zyy 150, Syy 100 and beta 1, the cap is 150 versus 120, so 120
                            ' governs. For class 3, Syy is always below 1.2 Syy, so the cap never
                            ' governs.
                            Dim My_Moment_2 As Double = 1.2 * S.Syy * MyFy * ConversionFactor / GammaM0

                            My_Moment = Math.Min(My_Moment, My_Moment_2)

                            MyCalc.Add_TwoParameterMinComma("M", "dy", "M", "dy", "1.2 M", "ely", Math.Round(My_Moment, MyI.RoundM), MyI.UnitM & " smaller than 1.2 elastic section capacity")

                        Else

                            ' Same beta and cap logic as the low-shear branch, but every capacity
                            ' uses MyFyM instead of MyFy.
                            MyCalc.Add_SimpleText("Section 8.4 Vu exceeds 0.6 Vd use reduced yield strength for shear")

                            Dim beta As Double

                            If MySectionClass <= 2 Then

                                beta = 1.0
                                MyCalc.Add_SimpleEqual("b", "d", "1", " for plastic and compact sections")

                            ElseIf MySectionClass = 3 Then

                                beta = S.Syy / S.Zyy
                                MyCalc.Add_FractionSimple("b", "d", "", "Z", "ey", "", "", "Z", "py", "", "", Math.Round(beta, 3), " for non-compact sections")

                            Else

                                beta = 0.0
                                MyCalc.Add_SimpleEqual("b", "d", "0", " for slender sections")

                            End If

                            My_Moment = beta * S.Zyy * MyFyM * ConversionFactor / GammaM0

                            MyCalc.Add_FractionTwoByOne("M", "dy", "bd Z", "py", "", "f", "yM", "", GREEK_GAMMA, "M0", "", Math.Round(My_Moment, MyI.RoundM), MyI.UnitM)

                            Dim My_Moment_2 As Double = 1.2 * S.Syy * MyFyM * ConversionFactor / GammaM0

                            My_Moment = Math.Min(My_Moment, My_Moment_2)

                            MyCalc.Add_TwoParameterMinComma("M", "dy", "M", "dy", "1.2 M", "elyM", Math.Round(My_Moment, MyI.RoundM), MyI.UnitM & " smaller than 1.2 elastic section capacity")

                        End If

                    End If


                ' Remaining section types skip the slenderness test and the 1.2 cap. Class 1 or 2
                ' uses Zyy, and every other class uses Syy.
                Case Else

                    MyCalc.Add_SimpleText("Section does not have flanges succeptible to lateral torsional buckling")

                    If MySectionClass <= 2 Then

                        My_Moment = S.Zyy * MyFyM * ConversionFactor / GammaM0

                        MyCalc.Add_FractionTwoByOne("M", "dy", "Z", "py", "", "f", "ym", "", GREEK_GAMMA, "m0", "", Math.Round(My_Moment, MyI.RoundM), MyI.UnitM & " Class 1 or 2")

                    Else

                        My_Moment = S.Syy * MyFyM * ConversionFactor / GammaM0

                        MyCalc.Add_FractionTwoByOne("M", "dy", "Z", "ey", "", "f", "ym", "", GREEK_GAMMA, "m0", "", Math.Round(My_Moment, MyI.RoundM), MyI.UnitM & " Class 3")

                    End If

            End Select

            ' Every branch above assigns My_Moment, so the initial -1 is always overwritten. The
            ' value is returned unrounded.
            Return (My_Moment)

        End Function

    End Class

End Module
