' Works out the design bending resistance Mdz of a steel beam section and writes each step of the
' working into the XML report as it goes. It first builds epsilon from a 250 reference stress. It
' then gets a section capacity, which depends on the section type, on whether the web is slender
' under shear, on the ratio Vu/Vd and on the section class. For I, H, girder and channel sections
' it then calls the EC3 lateral torsional buckling routine and keeps the smaller value. Every
' strength term is multiplied by the unit factor W so that the result comes out in the project's
' moment unit.
Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

        ''' <summary>
        '''Get Moment resistances; main summary
        ''' </summary>
        ''' <param name="S">Steel beam section</param>
        ''' <param name="MyFy">[MPa] steel flange yield strength</param>
        ''' <param name="MyFyM">[MPa] steel member yield strength</param>
        ''' <param name="C">Steel design code</param>
        ''' <param name="MyI">Project Information</param>
        ''' <param name="MySectionClass">Section class 1, 2, 3 or 4</param>
        ''' <param name="MyFlangeClass">Flange class 2 or 3</param>
        ''' <param name="GammaM0">Yield strength reduction factor</param>
        ''' <param name="MyCalc">xml report</param>
        ''' <param name="Naxial">[kN] Axial forces in combination with bending</param>
        ''' <param name="Vd">[kN] Shear design</param>
        ''' <param name="Vu">[kN] Shear factored</param>
        ''' <param name="MyB">Beam analysis object holding and reporting results</param>
        ''' <returns>[kNm] Moment resistance for beam along width</returns>
        Private Function IS800_Moment_Mdz(ByRef S As SteelBeam, ByRef MyFy As Double,
                              ByRef MyFyM As Double, ByRef C As Steel_Code, ByRef MyI As ProjectInformation,
                              ByRef MySectionClass As Integer, ByRef MyFlangeClass As Integer,
                              ByRef GammaM0 As Double, ByRef MyCalc As MyXML_Result, ByRef Naxial As Double,
                              ByRef Vd As Double, ByRef Vu As Double, ByRef MyB As Beam_Check) As Double
            '*******************************************************
            'check local and global buckling capacity
            '*******************************************************
            Dim Mdz As Double = -1, W As Double
            'check local buckling capacity

            '----------------------------------------------------------
            '[1] Calculate Mdz with lateral Local Section BUT NO BUCKLING
            '----------------------------------------------------------
            W = MyI.ConvFY * MyI.ConvDX
            Dim fd As Double = S.A * MyFy * MyI.ConvFY / GammaM0

            'local epsilon ----------------------
            Dim FY As Double = 250
            ' The reference 250 is rescaled for every unit system except 2, using the ratio of the
            ' SI stress factor to the project's stress factor. This puts FY in the same stress
            ' unit as MyFy, so the ratio under the root has no units. The project unit system
            ' index is one higher than the UnitConvert index.
            If Not MyI.UnitSystem = 2 Then
                FY *= UnitConvert(eUnitSystem.uSI).fc / UnitConvert(MyI.UnitSystem - 1).fc
            End If
            ' Example in SI: MyFy = 250 gives epsilon = 1, and MyFy = 350 gives sqrt(250/350) =
            ' 0.845. A higher yield strength gives a smaller epsilon and so a tighter slenderness
            ' limit.
            Dim epsilon As Double = Math.Sqrt(FY / MyFy)
            'Section 4 IS code 800-2007

            'Add Fy to report
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "= SQRT( 250 MPa / ", "250 MPa", "", "",
                                                    "f", "y", "", Math.Round(epsilon, 3), " ", Math.Round(FY, 3), 0, 0, Math.Round(MyFy, 3),
                                                    1)

            'IS800 Table 2
            'Strength of beams under bending
            Dim ratio As Double

            ' Welded box sections take part in the web shear check here, but they are left out of
            ' the lateral buckling check further down.
            Select Case S.Type
                Case SectionType.Welded_consatnt_thinkness_Girder, SectionType.Welded_Box_Fabricated, SectionType.Rolled_I_H_Shape, SectionType.UNP_Channel_Section
                    'clase Ibeams CH 8.2.1.1 Shear buckling reduction
                    Dim facteur As Double = 67
                    Dim limit As Double
                    ' Web slenderness is taken as S.T divided by the web thickness. It is then
                    ' compared against 67 epsilon, as the report line shows.
                    ratio = S.T / S.tw
                    MyCalc.Add_FractionSimple("m", "1", "", "d", "", "", "", "t", "w", "", "", Math.Round(ratio, 3), " Section 8.2.1")
                    ' Example: with epsilon = 0.845 the limit is 67 × 0.845 = 56.6. A web with a
                    ' ratio of 60 would be treated as slender and ignored in bending.
                    limit = facteur * epsilon
                    MyCalc.Add_TwoParameterMultiply("Limit", "v", facteur.ToString, "", GREEK_Epsilon, "", Math.Round(limit, 3), " limit for webs buckling under shear")
                    If ratio > limit Then
                        MyCalc.Add_SimpleText("Web is succeptible to web buckling under shear before buckling, Section 8.2.1.1:")
                        MyCalc.Add_SimpleText("Adjust properties by ignoring web for bending per 8.2.1.1 a")

                        'calculate web properties
                        Dim Zw As Double = RectZxx(S.tw, S.T)
                        ' The web's plastic modulus, elastic modulus and second moment of area are
                        ' taken as those of a rectangle of thickness tw and depth S.T.
                        Dim Sw As Double = RectSxx(S.tw, S.T)
                        'web moment of inertia
                        Dim Xw As Double = RectIxx(S.tw, S.T)
                        MyCalc.Add_SimpleEqual("Web Z", "pxw", Math.Round(Zw, MyI.RoundDX), MyI.UnitSxx)
                        MyCalc.Add_SimpleEqual("Web Z", "exw", Math.Round(Sw, MyI.RoundDX), MyI.UnitSxx)
                        MyCalc.Add_SimpleEqual("Web I", "xxw", Math.Round(Xw, MyI.RoundIX), MyI.UnitI)
                        ' A box has two webs, so the web modulus and inertia are doubled here.
                        ' This has to happen before they are subtracted from the full section
                        ' values below.
                        If S.Type = SectionType.Welded_Box_Fabricated Then
                            Zw *= 2
                            Xw *= 2
                            MyCalc.Add_SimpleText("Times 2 for two webs for box section:")
                            MyCalc.Add_SimpleEqual("Web Z", "pyw", Math.Round(Zw, MyI.RoundDX), MyI.UnitSxx)
                            MyCalc.Add_SimpleEqual("Web I", "xw", Math.Round(Xw, MyI.RoundIX), MyI.UnitI)
                        End If

                        'change factors for section
                        Dim Zxxf As Double = S.Zxx - Zw
                        ' Removing the web inertia and dividing by half the overall depth D gives
                        ' the elastic modulus of the flanges alone about mid-depth.
                        Dim Sxxf As Double = (S.Ixx - Xw) / (0.5 * S.D)
                        MyCalc.Add_TwoParameterSubtract("Z", "pz.r", "Z", "zz", "Z", "pzw", Math.Round(Zxxf, MyI.RoundDX), MyI.UnitSxx)
                        MyCalc.Add_FractionTwoByOne("Z", "ez.r", "I", "xx", "", "- I", "xw", "", "0.5 D", "", "", Math.Round(Sxxf, MyI.RoundDX), MyI.UnitSxx)

                        'when results are required only by For Class 1 and CLass 2, plastic, thn recalculate
                        If MySectionClass <= 2 Then
                            ' Plastic and compact sections (class 1 or 2) use the reduced plastic
                            ' modulus with the member yield strength MyFyM.
                            Mdz = Zxxf * MyFyM * W / GammaM0
                            MyCalc.Add_FractionTwoByOneExtended("M", "dz", "Z", "py.r", "", "f", "yM", "", GREEK_GAMMA, "M0", "", Math.Round(Mdz, MyI.RoundM), MyI.UnitM & " ", Math.Round(Zxxf, MyI.RoundSX), 1, 1, Math.Round(MyFyM, MyI.RoundF), 1, Math.Round(GammaM0, 3))
                        Else
                            ' Class 3 and class 4 both fall here and use the reduced elastic
                            ' modulus.
                            Mdz = Sxxf * MyFyM * W / GammaM0
                            MyCalc.Add_FractionTwoByOneExtended("M", "dz", "Z", "ez.r", "", "f", "yM", "", GREEK_GAMMA, "M0", "", Math.Round(Mdz, MyI.RoundM), MyI.UnitM & " ", Math.Round(Sxxf, MyI.RoundSX), 1, 1, Math.Round(MyFyM, MyI.RoundF), 1, Math.Round(GammaM0, 3))
                        End If

                    Else  'ratio <= limit:  no buckling
                        MyCalc.Add_SimpleText("Web is not succeptible to web buckling under shear before buckling.")
                        ' When shear is at most 0.6 Vd, the flange yield strength MyFy is used.
                        ' The branch below, for higher shear, uses MyFyM instead. Apart from that
                        ' the two branches are the same.
                        If Vu <= 0.6 * Vd Then
                            MyCalc.Add_SimpleText("Section 8.2.1.2 Vu does not exceed 0.6 Vd")
                            Dim ShearReduction As Double
                            If MySectionClass <= 2 Then
                                ShearReduction = 1
                                MyCalc.Add_SimpleEqual("b", "d", "1", " for plastic and compact sections")
                            ElseIf MySectionClass = 3 Then
                                ' For non-compact sections, multiplying by Sxx/Zxx turns the
                                ' plastic modulus into the elastic one. Example: Sxx/Zxx = 0.88
                                ' gives 0.88 Zxx fy / gamma = Sxx fy / gamma.
                                ShearReduction = S.Sxx / S.Zxx
                                MyCalc.Add_FractionSimple("b", "d", "", "Z", "ez", "", "", "Z", "pz", "", "", Math.Round(ShearReduction, 3), " for non-compact sections")
                            Else
                                ' For a slender section the factor is zero. Mdz then becomes 0,
                                ' and the minimum below keeps it at 0.
                                ShearReduction = 0
                                MyCalc.Add_SimpleEqual("b", "d", "0", " for slender sections")
                            End If
                            Mdz = ShearReduction * S.Zxx * MyFy * W / GammaM0
                            MyCalc.Add_FractionTwoByOne("M", "dz", "bd Z", "pz", "", "f", "y", "", GREEK_GAMMA, "M0", "", Math.Round(Mdz, MyI.RoundM), MyI.UnitM)
                            ' The cap is 1.2 times the elastic capacity. Example: for a class 1
                            ' section with Zxx = 1.25 Sxx, the plastic value 1.25 Sxx fy/gamma is
                            ' above 1.2 Sxx fy/gamma, so the cap governs.
                            Dim MdzElastic As Double = 1.2 * S.Sxx * MyFy * W / GammaM0
                            Mdz = Math.Min(Mdz, MdzElastic)
                            MyCalc.Add_TwoParameterMinComma("M", "dz", "M", "dz", "1.2 M", "elz", Math.Round(Mdz, MyI.RoundM), MyI.UnitM & " smaller than 1.2 elastic section capacity")
                        Else
                            MyCalc.Add_SimpleText("Section 8.4 Vu exceeds 0.6 Vd use reduced yield strength for shear")
                            Dim ShearReduction As Double
                            If MySectionClass <= 2 Then
                                ShearReduction = 1
                                MyCalc.Add_SimpleEqual("b", "d", "1", " for plastic and compact sections")
                            ElseIf MySectionClass = 3 Then
                                ShearReduction = S.Sxx / S.Zxx
                                MyCalc.Add_FractionSimple("b", "d", "", "Z", "ez", "", "", "Z", "pz", "", "", Math.Round(ShearReduction, 3), " for non-compact sections")
                            Else
                                ShearReduction = 0
                                MyCalc.Add_SimpleEqual("b", "d", "0", " for slender sections")
                            End If
                            ' This is the same formula as the low-shear branch, but it uses MyFyM,
                            ' and MyFyM is also used in the 1.2 elastic cap.
                            Mdz = ShearReduction * S.Zxx * MyFyM * W / GammaM0
                            MyCalc.Add_FractionTwoByOne("M", "dz", "bd Z", "pz", "", "f", "yM", "", GREEK_GAMMA, "M0", "", Math.Round(Mdz, MyI.RoundM), MyI.UnitM)
                            Dim MdzElastic As Double = 1.2 * S.Sxx * MyFyM * W / GammaM0
                            Mdz = Math.Min(Mdz, MdzElastic)
                            MyCalc.Add_TwoParameterMinComma("M", "dz", "M", "dz", "1.2 M", "elzM", Math.Round(Mdz, MyI.RoundM), MyI.UnitM & " smaller than 1.2 elastic section capacity")
                        End If
                    End If
                ' Every other section type gets only a section capacity here, with no web or shear
                ' adjustment. It also skips the lateral buckling step below.
                Case Else
                    MyCalc.Add_SimpleText("Section does not have flanges succeptible to lateral torsional buckling")
                    If MySectionClass <= 2 Then
                        ' Class 1 and 2 use the plastic modulus. All other classes, class 4
                        ' included, use the elastic modulus in the Else branch.
                        Mdz = S.Zxx * MyFyM * W / GammaM0
                        MyCalc.Add_FractionTwoByOne("M", "dz", "Z", "pz", "", "f", "ym", "", GREEK_GAMMA, "m0", "", Math.Round(Mdz, MyI.RoundM), MyI.UnitM & " Class 1 or 2")
                    Else
                        Mdz = S.Sxx * MyFyM * W / GammaM0
                        MyCalc.Add_FractionTwoByOne("M", "dz", "Z", "ez", "", "f", "ym", "", GREEK_GAMMA, "m0", "", Math.Round(Mdz, MyI.RoundM), MyI.UnitM & " Class 3")
                    End If
            End Select


            '----------------------------------------------------------
            '[2] Calculate Mdz with lateral Buckling
            '----------------------------------------------------------
            Dim MdzLTB As Double
            ' Only girders, rolled I/H shapes and channels are checked for lateral torsional
            ' buckling. Box sections and all other types keep the section value found above.
            Select Case S.Type
                Case SectionType.Welded_consatnt_thinkness_Girder, SectionType.Rolled_I_H_Shape, SectionType.UNP_Channel_Section
                    '----------------------------------------------------------
                    'find lateral length
                    MyCalc.Add_SimpleText("Examine section 8.2.2 for lateral torsional buckling:")
                    MyCalc.Add_SimpleText("Equations are matching EC3:")
                    ' The EC3 routine gets GammaM1 from the design code, not GammaM0. Its return
                    ' value is the buckling resistance that is compared below. MdzLTB is passed to
                    ' it as a by-reference argument but is not read again in this function.
                    Dim xLTb As Double = EC3_LateralTorsionalBucklign_MbRd(S, MyFy, MyB, MySectionClass, MyI, C.GammaM1, MdzLTB, MyCalc)

                    MyCalc.Add_SimpleEqual("M", "dyLT", Math.Round(xLTb, MyI.RoundM), MyI.UnitM)
                    ' The design resistance is the smaller of the section capacity and the lateral
                    ' buckling resistance.
                    Mdz = Math.Min(Mdz, xLTb)
                    MyCalc.Add_TwoParameterMinComma("M", "dz", "M", "dz", "M", "dzLT", Math.Round(Mdz, MyI.RoundM), MyI.UnitM & " critical strength")
            End Select

            ' Every branch above assigns Mdz, so the starting value of -1 is never returned. The
            ' result is in the project's moment unit, through W.
            Return Mdz
            '*******************************************************
            'end of main summary
            '*******************************************************
        End Function


    End Class

End Module
