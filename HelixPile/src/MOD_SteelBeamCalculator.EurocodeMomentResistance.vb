Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
        ''' <summary>
        ''' Returns Mc,Rd about the strong axis for the given section class and writes the step to
        ''' the report under the ".y" subscript.
        ''' </summary>
        Private Function EC3_Moment_Mcrd_XX(ByRef S As SteelBeam, ByRef MyFy As Double,
                                            ByRef C As Steel_Code,
                                            ByRef MyI As ProjectInformation,
                                            ByRef MySectionClass As Integer,
                                            ByRef GammaM0 As Double,
                                            ByRef MyCalc As MyXML_Result,
                                            ByRef subscr As String, subcr2 As String) As Double
            'Cross sectional bending resistance – 6.2.5
            'Cross-sections, which satisfy Class 3 limits, but whose cross-sectional area is
            'comprised of more than 20% in compression on either side of the weak axis, as
            'determined by using the full geometric properties shall be checked by satisfying:
            'Meds ≤ Mc,rd       (6.12)
            'The design moment resistance corresponding to the attainment of  the proportional limit stress (elastic limit, without exceeding fabrication tolerances),
            'in the extreme fibre:
            'Mature of resistance          Section classification
            '                           Class 1 or 2           Class 3           Class 4
            'Cross-section              Mcrd = Wply·fy/γM0   Mcrd = Wel.min·fy/γM0   Mcrd = Weff.min·fy/γM0
            'Class 1, 2 or 3  Mc.rd = MplRD (see 6.2.5(2))   Mc.rd = MelRd   Mc.rd = MeffRd
            'Class 4           fy = (6.14)   Mc.rd = Meff.Rd (see 6.2.9)

            Dim MomentCapacity As Double
            ' ConvFY and ConvDX together bring modulus times stress into the project moment unit.
            ' Both come from the project settings, so changing either one rescales every reported
            ' capacity.
            Dim convFY As Double = MyI.ConvFY * MyI.ConvDX

            ' Class 1 and 2, and any value below 1, use the plastic modulus Zxx. Class 3 uses the
            ' elastic modulus Sxx.
            If MySectionClass <= 2 Then
                MomentCapacity = S.Zxx * MyFy * convFY / GammaM0
                'Write to Results
                MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".y" & subcr2, "W", "pl.y", "", "F", "y", "", GREEK_GAMMA, "M0", "", Math.Round(MomentCapacity, MyI.RoundM), MyI.UnitM & " Eq. 6.13", Math.Round(S.Zxx, MyI.RoundSX), 1.0, 1.0, Math.Round(MyFy, MyI.RoundF), 1.0, Math.Round(GammaM0, 3))
            ElseIf MySectionClass = 3 Then
                MomentCapacity = S.Sxx * MyFy * convFY / GammaM0
                'Write to Results
                MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".y" & subcr2, "W", "el.y", "", "F", "y", "", GREEK_GAMMA, "M0", "", Math.Round(MomentCapacity, MyI.RoundM), MyI.UnitM & " Eq. 6.13", Math.Round(S.Sxx, MyI.RoundSX), 1.0, 1.0, Math.Round(MyFy, MyI.RoundF), 1.0, Math.Round(GammaM0, 3))
            Else
                'go to eff section
                MomentCapacity = 0
                ' Class 4 capacity is not computed here. Zero is returned and reported, so callers
                ' must read zero as no bending resistance determined.
                MyCalc.Add_SimpleEqual("M", subscr & ".y" & subcr2, Math.Round(MomentCapacity, MyI.RoundM), MyI.UnitM & " Class 4.")
            End If
            Return MomentCapacity

        End Function
        ''' <summary>
        ''' Weak-axis counterpart of the strong-axis check, using Zyy and Syy and reporting under
        ''' ".z". The same Class 4 zero rule applies.
        ''' </summary>
        Private Function EC3_Moment_Mcrd_YY(ByRef S As SteelBeam, ByRef MyFy As Double,
                                            ByRef C As Steel_Code,
                                            ByRef MyI As ProjectInformation,
                                            ByRef MySectionClass As Integer,
                                            ByRef GammaM0 As Double,
                                            ByRef MyCalc As MyXML_Result,
                                            ByRef subscr As String, ByRef subcr2 As String) As Double
            'Cross sectional bending resistance – 6.2.5
            'Cross-sections, which satisfy Class 3 limits, but whose cross-sectional area is
            'comprised of more than 20% in compression on either side of the weak axis, as
            'determined by using the full geometric properties shall be checked by satisfying:
            'Meds ≤ Mc,rd       (6.12)
            'The design moment resistance corresponding to the attainment of  the proportional limit stress (elastic limit, without exceeding fabrication tolerances),
            'in the extreme fibre:
            'Mature of resistance          Section classification
            '                           Class 1 or 2           Class 3           Class 4
            'Cross-section              Mcrd = Wply·fy/γM0   Mcrd = Wel.min·fy/γM0   Mcrd = Weff.min·fy/γM0
            'Class 1, 2 or 3  Mc.rd = MplRD (see 6.2.5(2))   Mc.rd = MelRd   Mc.rd = MeffRd
            'Class 4           fy = (6.14)   Mc.rd = Meff.Rd (see 6.2.9)

            Dim MomentCapacity As Double
            Dim convFY As Double = MyI.ConvFY * MyI.ConvDX

            If MySectionClass <= 2 Then
                MomentCapacity = S.Zyy * MyFy * convFY / GammaM0
                'Write to Results
                MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".z" & subcr2, "W", "pl.z", "", "F", "y", "", GREEK_GAMMA, "M0", "", Math.Round(MomentCapacity, MyI.RoundM), MyI.UnitM & " Eq. 6.13", Math.Round(S.Zyy, MyI.RoundSX), 1.0, 1.0, Math.Round(MyFy, MyI.RoundF), 1.0, Math.Round(GammaM0, 3))
            ElseIf MySectionClass = 3 Then
                MomentCapacity = S.Syy * MyFy * convFY / GammaM0
                'Write to Results
                MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".z" & subcr2, "W", "el.z", "", "F", "y", "", GREEK_GAMMA, "M0", "", Math.Round(MomentCapacity, MyI.RoundM), MyI.UnitM & " Eq. 6.13", Math.Round(S.Syy, MyI.RoundSX), 1.0, 1.0, Math.Round(MyFy, MyI.RoundF), 1.0, Math.Round(GammaM0, 3))
            Else
                'go to eff section
                MomentCapacity = 0
                MyCalc.Add_SimpleEqual("M", subscr & ".z" & subcr2, Math.Round(MomentCapacity, MyI.RoundM), MyI.UnitM & " Class 4.")
            End If
            Return MomentCapacity

        End Function
        ''' <summary>
        ''' Fills MnyRD and MnzRD through ByRef arguments as the plastic moments reduced for axial
        ''' force, branching by shape type. Results are meaningful only for Class 1 or 2 sections.
        ''' </summary>
        Public Sub EC3_Moment_Class_1_2_MnyRD_XX(ByRef S As SteelBeam, ByRef MyFy As Double,
                                                   ByRef C As Steel_Code,
                                                   ByRef MyI As ProjectInformation,
                                                   ByRef MplyRD As Double,
                                                   ByRef MplzRD As Double,
                                                   ByRef Ned As Double, ByRef NplRD As Double,
                                                   ByRef MnyRD As Double, ByRef MnzRD As Double,
                                                   ByRef MyCalc As MyXML_Result)

            'Class 1 or 2
            'At every cross-section, the following criterion should be satisfied:
            'MEd ≤ Mc,Rd                    (6.43)
            'The moment utilization is calculated according  to equation (6.44b)
            'M_rat = M_ed / M_c,rd                       (6.44b)
            'Mc,Rd = MplRd
            'Mpl,yd = Wply · fyd         (6.13)
            'Mpl,zd = Wplz · fyd
            'NEd / Npl,Rd ≤ LIM1 For all cross-sections
            ' the following additional validation 
            'for I- or H-sections, having a rectangular solid web and equal flanges with local buckling Class 2, the reduced plastic resistance
            'moment is obtained as follows:
            'For strong axis y-y:
            '   the plastic design resistance (MNy,Rd) must be reduce according to 6.33(I-section) or 6.43(H-section)
            'For I - or H - section : with b_f / h < 0.5, the plastic design resistance moment about the weak axis (Mpl,z,Rd) should
            'be calculated according to the following criterion, 6.38, but
            '#ALPHa <= 0.5
            'MnzRD <= Mplzrd

            MnyRD = 0.0
            ' Both outputs start at zero, so an early exit or a shape type not listed below
            ' returns zero reduced resistance.
            MnzRD = 0.0

            'Report
            MyCalc.Add_SimpleText("Examine resisting moment for class 1-2 section: ")

            'check moment if NplRD > 0
            If NplRD <= 0 Then
                ' Without a positive plastic axial resistance no ratio can be formed, so both
                ' moments stay at zero and the check ends here.
                MyCalc.Add_SimpleEqual("Moment capacity check skipped because axial capacity N", "plRD", 0, MyI.UnitF)
                Exit Sub
            End If

            ' Nrat is taken as a magnitude, so a negative Ned gives the same ratio as a positive
            ' one of equal size. NplRD is already known to be positive here, so the division
            ' cannot be by zero.
            Dim Nrat As Double = Math.Abs(Ned / NplRD)
            MyCalc.Add_TwoParameterFraction("N", "rat", "N", "ed", "N", "cRD", Math.Round(Nrat, 3), "")

            ' Only the shape types listed below set the outputs. Any other type leaves both at
            ' zero.
            Select Case S.Type
                Case ShapeType.Channel_

                    MyCalc.Add_SimpleText("Warning: Channel section (double, EC3 has no standard recommendations)")
                    MyCalc.Add_SimpleText("Approximating with equations for beams, since double braced channels are always used in the program:")

                    ' Nlimit1 = 0.25 NplRD, e.g. 250 for NplRD = 1000. Nlimit2 = 0.5 T tw fy, e.g.
                    ' 0.5 x 200 x 8 x 355 = 284000 before ConvFY. ConvFY alone is used here
                    ' because the result is a force, not a moment.
                    Dim Nlimit1 As Double = 0.25 * NplRD
                    Dim Nlimit2 As Double = 0.5 * S.T * S.tw * MyFy * MyI.ConvFY
                    MyCalc.Add_TwoParameterMultiply("Axial N", "LIM1", "0.25", "", "N", "plRD", Math.Round(Nlimit1, MyI.RoundF), MyI.UnitF & " Eq. 6.33")
                    MyCalc.Add_ThreeParameterMultiply("Axial N", "LIM2", "0.5 T", "", "t", "w", "F", "y", Math.Round(0.5 * S.T, MyI.RoundDX), Math.Round(S.tw, MyI.RoundDX), Math.Round(MyFy, MyI.RoundF), Math.Round(Nlimit2, MyI.RoundF), MyI.UnitF & " Eq. 6.34")


                    ' ALPHAw is the web share of the gross area. For example, A = 5000 with bf =
                    ' 150 and tf = 10 gives (5000 - 3000) / 5000 = 0.4. It is capped at 0.5 below,
                    ' and the report line for the cap is only written when the cap applies.
                    Dim ALPHAw = (S.A - 2.0 * S.bf * S.tf) / S.A
                    MyCalc.Add_TwoParameterFraction(GREEK_ALPHA, "w", "A - 2 bf tf", "", "A", "", Math.Round(ALPHAw, 3), " but smaller than 0.5.")
                    If ALPHAw > 0.5 Then
                        ALPHAw = Math.Min(ALPHAw, 0.5)
                        MyCalc.Add_SimpleEqual(GREEK_ALPHA, "w", "0.5", "")
                    End If

                    ' No reduction is made only when Ned is within both limits. Exceeding either
                    ' one triggers Eq. 6.36.
                    If Math.Abs(Ned) <= Nlimit1 And Math.Abs(Ned) <= Nlimit2 Then
                        'Nothing to do with Nrd
                        MyCalc.Add_SimpleText("Design axial force Ned smaller than Nlimit1 and Nlimit2, no reduction required in strong axis:")
                        MnyRD = MplyRD
                        MyCalc.Add_TwoParameterMultiply("M", "nyRD", "", "", "M", "plyRD", Math.Round(MnyRD, MyI.RoundF), MyI.UnitM)
                    Else
                        'reduce Mply accroding to 6.43
                        MyCalc.Add_SimpleText("Design axial force Ned greater than Nlimit1 or Nlimit2, reduction required in strong axis Eq. 6.36:")
                        ' Eq. 6.36 can exceed MplyRD for small Nrat. For example, Nrat = 0.1 and
                        ' ALPHAw = 0.4 give 0.9 / 0.8 = 1.125 MplyRD, which the check below caps.
                        ' With Nrat = 0.4 the result is 0.6 / 0.8 = 0.75 MplyRD.
                        MnyRD = MplyRD * (1.0 - Nrat) / (1.0 - 0.5 * ALPHAw)
                        MyCalc.Add_OneParameterMergeTwoParameterFraction("M", "nyRD", "M", "plyRD", "", "1 - N", "rat", "1 - 0.5" & GREEK_ALPHA, "w", Math.Round(MnyRD, MyI.RoundF), MyI.UnitM & " Eq. 6.36")

                        If MplyRD < MnyRD Then
                            MnyRD = Math.Min(MnyRD, MplyRD)
                            MyCalc.Add_SimpleEqual("But must be smaller than MplyRD, thus M", "nyRD", Math.Round(MnyRD, MyI.RoundF), MyI.UnitM)
                        End If
                    End If

                    'Check weak axis 6.37 or 6.38
                    Dim Nlimit3 As Double = S.T * S.tw * MyFy * MyI.ConvFY
                    ' Nlimit3 is the full T tw fy web term, twice the web term of Nlimit2. Below
                    ' it the weak axis keeps its full plastic moment.
                    MyCalc.Add_ThreeParameterMultiply("Weak axis Axial N", "LIM3", "T", "", "t", "w", "F", "y", Math.Round(S.T, MyI.RoundDX), Math.Round(S.tw, MyI.RoundDX), Math.Round(MyFy, MyI.RoundF), Math.Round(Nlimit3, MyI.RoundF), MyI.UnitF)
                    If Math.Abs(Ned) <= Nlimit3 Then
                        'no reduction required in weak axis
                        MnzRD = MplzRD
                        MyCalc.Add_SimpleText("Design axial force Ned smaller than Nlimit3 no reduction required in weak axis:")
                        MyCalc.Add_TwoParameterMultiply("M", "nzRD", "", "", "M", "plzRD", Math.Round(MnzRD, MyI.RoundF), MyI.UnitM)
                    Else
                        ' With Nrat no greater than ALPHAw the axial force is taken as carried
                        ' within the web, so Eq. 6.37 leaves MplzRD unreduced.
                        If Nrat <= ALPHAw Then
                            MyCalc.Add_SimpleEqual("N", "rat", Math.Round(Nrat, 3), " smaller than " & GREEK_ALPHA & "w, therefore 6.37 applies:")
                            MnzRD = MplzRD
                            MyCalc.Add_TwoParameterMultiply("M", "nzRD", "", "", "M", "plzRD", Math.Round(MnzRD, MyI.RoundF), MyI.UnitM & " Eq. 6.37")

                        Else
                            MyCalc.Add_SimpleEqual("N", "rat", Math.Round(Nrat, 3), " greater than " & GREEK_ALPHA & "w, therefore 6.38 applies:")
                            ' Eq. 6.38 applies only once Nrat exceeds ALPHAw. For example, Nrat =
                            ' 0.6 and ALPHAw = 0.4 give ((0.6 - 0.4) / 0.6)^2 = 0.111, so MnzRD =
                            ' 0.889 MplzRD.
                            MnzRD = MplzRD * (1.0 - ((Nrat - ALPHAw) / (1.0 - ALPHAw)) ^ 2)
                            ' When Nrat is above 1 the squared term exceeds 1 and the moment would
                            ' turn negative, so it is floored at zero.
                            MnzRD = Math.Max(MnzRD, 0.0)
                            MyCalc.Add_OneParameterMergeOneParamMergeTwoParameterFraction("M", "nzRD", "M", "plzRD", "1", "", "-", "", "Nrat - " & GREEK_ALPHA, "w", "1 - " & GREEK_ALPHA, "w", "2", Math.Round(MnzRD, MyI.RoundF), MyI.UnitM & " Eq. 6.38, but greater than 0")
                        End If
                    End If
                Case ShapeType.I, ShapeType.W
                    'have no rect web with equal flanges
                    Dim Nlimit1 As Double = 0.25 * NplRD
                    Dim Nlimit2 As Double = 0.5 * S.T * S.tw * MyFy * MyI.ConvFY
                    MyCalc.Add_TwoParameterMultiply("Axial N", "LIM1", "0.25", "", "N", "plRD", Math.Round(Nlimit1, MyI.RoundF), MyI.UnitF & " Eq. 6.33")
                    MyCalc.Add_ThreeParameterMultiply("Axial N", "LIM2", "0.5 T", "", "t", "w", "F", "y", Math.Round(0.5 * S.T, MyI.RoundDX), Math.Round(S.tw, MyI.RoundDX), Math.Round(MyFy, MyI.RoundF), Math.Round(Nlimit2, MyI.RoundF), MyI.UnitF & " Eq. 6.34")


                    Dim ALPHAw = (S.A - 2.0 * S.bf * S.tf) / S.A
                    MyCalc.Add_TwoParameterFraction(GREEK_ALPHA, "w", "A - 2 bf tf", "", "A", "", Math.Round(ALPHAw, 3), " but smaller than 0.5.")
                    If ALPHAw > 0.5 Then
                        ALPHAw = Math.Min(ALPHAw, 0.5)
                        MyCalc.Add_SimpleEqual(GREEK_ALPHA, "w", "0.5", "")
                    End If

                    If Math.Abs(Ned) <= Nlimit1 And Math.Abs(Ned) <= Nlimit2 Then
                        'Nothing to do with Nrd
                        MyCalc.Add_SimpleText("Design axial force Ned smaller than Nlimit1 and Nlimit2, no reduction required in strong axis:")
                        MnyRD = MplyRD
                        MyCalc.Add_TwoParameterMultiply("M", "nyRD", "", "", "M", "plyRD", Math.Round(MnyRD, MyI.RoundF), MyI.UnitM)
                    Else
                        'reduce Mply accroding to 6.43
                        MyCalc.Add_SimpleText("Design axial force Ned greater than Nlimit1 or Nlimit2, reduction required in strong axis Eq. 6.36:")
                        MnyRD = MplyRD * (1.0 - Nrat) / (1.0 - 0.5 * ALPHAw)
                        MyCalc.Add_OneParameterMergeTwoParameterFraction("M", "nyRD", "M", "plyRD", "", "1 - N", "rat", "1 - 0.5" & GREEK_ALPHA, "w", Math.Round(MnyRD, MyI.RoundF), MyI.UnitM & " Eq. 6.36")

                        If MplyRD < MnyRD Then
                            MnyRD = Math.Min(MnyRD, MplyRD)
                            MyCalc.Add_SimpleEqual("But must be smaller than MplyRD, thus M", "nyRD", Math.Round(MnyRD, MyI.RoundF), MyI.UnitM)
                        End If
                    End If

                    'Check weak axis 6.37 or 6.38
                    Dim Nlimit3 As Double = S.T * S.tw * MyFy * MyI.ConvFY
                    MyCalc.Add_ThreeParameterMultiply("Weak axis Axial N", "LIM3", "T", "", "t", "w", "F", "y", Math.Round(S.T, MyI.RoundDX), Math.Round(S.tw, MyI.RoundDX), Math.Round(MyFy, MyI.RoundF), Math.Round(Nlimit3, MyI.RoundF), MyI.UnitF)
                    If Math.Abs(Ned) <= Nlimit3 Then
                        'no reduction required in weak axis
                        MnzRD = MplzRD
                        MyCalc.Add_SimpleText("Design axial force Ned smaller than Nlimit3 no reduction required in weak axis:")
                        MyCalc.Add_TwoParameterMultiply("M", "nzRD", "", "", "M", "plzRD", Math.Round(MnzRD, MyI.RoundF), MyI.UnitM)
                    Else
                        If Nrat <= ALPHAw Then
                            MyCalc.Add_SimpleEqual("N", "rat", Math.Round(Nrat, 3), " smaller than " & GREEK_ALPHA & "w, therefore 6.37 applies:")
                            MnzRD = MplzRD
                            MyCalc.Add_TwoParameterMultiply("M", "nzRD", "", "", "M", "plzRD", Math.Round(MnzRD, MyI.RoundF), MyI.UnitM & " Eq. 6.37")

                        Else
                            MyCalc.Add_SimpleEqual("N", "rat", Math.Round(Nrat, 3), " greater than " & GREEK_ALPHA & "w, therefore 6.38 applies:")
                            MnzRD = MplzRD * (1.0 - ((Nrat - ALPHAw) / (1.0 - ALPHAw)) ^ 2)
                            MnzRD = Math.Max(MnzRD, 0.0)
                            MyCalc.Add_OneParameterMergeOneParamMergeTwoParameterFraction("M", "nzRD", "M", "plzRD", "1", "", "-", "", "Nrat - " & GREEK_ALPHA, "w", "1 - " & GREEK_ALPHA, "w", "2", Math.Round(MnzRD, MyI.RoundF), MyI.UnitM & " Eq. 6.38, but greater than 0")
                        End If
                    End If

                ' Welded sections always apply the reduction, with no axial limit test. The web
                ' and flange fractions are built from tP and D and capped at 0.5 each.
                Case ShapeType.WLD
                    'Class 1 or 2 unistrust
                    'For I - or H - section : with ALPHAw <= 0.5, So the plastic design resistance moment about the
                    'strong axis of the bending (Mpl,y,Rd  should be calculated using equations (6.39) and
                    '(6.40)
                    '               (6.39)
                    'MnyRD <= MplyRD from 6.43
                    '               (6.40)
                    Dim ALPHAw = (S.A - 2.0 * S.bf * S.tP) / S.A
                    ALPHAw = Math.Min(ALPHAw, 0.5)
                    MyCalc.Add_TwoParameterFraction("Web " & GREEK_ALPHA, "w", "A - 2 bf tf", "", "A", "", Math.Round(ALPHAw, 3), " but smaller than 0.5.")

                    Dim ALPHAf = (S.A - 2.0 * S.D * S.tP) / S.A
                    ALPHAf = Math.Min(ALPHAf, 0.5)
                    MyCalc.Add_TwoParameterFraction("Flange " & GREEK_ALPHA, "F", "A - 2 D tp", "", "A", "", Math.Round(ALPHAf, 3), " but smaller than 0.5.")

                    ' For example, Nrat = 0.3 and ALPHAw = 0.5 give 0.7 / 0.75 = 0.933 MplyRD. The
                    ' report line is written before the clamp that follows, so it shows the
                    ' unclamped value.
                    MnyRD = MplyRD * (1.0 - Nrat) / (1.0 - 0.5 * ALPHAw)
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("M", "nyRD", "M", "plyRD", "", "1 - N", "rat", "1 - 0.5" & GREEK_ALPHA, "w", Math.Round(MnyRD, MyI.RoundM), MyI.UnitM & " Eq. 6.39")
                    ' The result is clamped to the range 0 to MplyRD. That keeps small Nrat from
                    ' raising the moment and Nrat above 1 from making it negative.
                    MnyRD = Math.Min(MnyRD, MplyRD)
                    MnyRD = Math.Max(MnyRD, 0.0)

                    'Check weak axis
                    MnzRD = MplzRD * (1.0 - Nrat) / (1.0 - 0.5 * ALPHAf)
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("M", "nzRD", "M", "plzRD", "", "1 - N", "rat", "1 - 0.5" & GREEK_ALPHA, "f", Math.Round(MnzRD, MyI.RoundM), MyI.UnitM & " Eq. 6.40")
                    ' The weak axis is clamped in the same way, to the range 0 to MplzRD.
                    MnzRD = Math.Min(MnzRD, MplzRD)
                    MnzRD = Math.Max(MnzRD, 0.0)

                Case ShapeType.SHS, ShapeType.CHS

                    'Class 1 or 2
                    'Hollow Sections
                    'The plastic reduction should be verified according to equation (6.41)
                    'MN,Rd = Mpl,Rd · (1- Nrat) ^ 1.7      (6.41)
                    'Note that the general equation for EC3 bending - axial interaction for
                    'hollow sections is more conservative compared with that of eq(6.41), see Figures
                    '6.10 and 6.11 from the " Ref. 4.3 - COMMENTARY AND WORKED EXAMPLES TO EN 1993
                    '1 - 1 ""Eurocode 3 : Design of Steel Structures""
                    'Class 1 or 2 equation
                    Dim ALPHAw = (S.A - 2.0 * S.D * S.tP) / S.A
                    ' Hollow sections use Eq. 6.41 for both axes, with no axial limit test. Nrat =
                    ' 0.5 gives 0.5^1.7 = 0.308, so MnyRD = 0.692 MplyRD. The result is floored at
                    ' zero once Nrat reaches 1.
                    MnyRD = Math.Max(MplyRD * (1.0 - Nrat ^ 1.7), 0.0)

                    MyCalc.Add_ThreeParameterMerge("M", "nyRD", "M", "plyRD", "", "", "(", "1", "", "", "-", "N", "rat", "1.7", ")", Math.Round(MplyRD, MyI.RoundM), 1.0, Math.Round(Nrat ^ 1.7, 3), Math.Round(MnyRD, MyI.RoundM), MyI.UnitM & " refer to corrections.")

                    'Check weak axis
                    MnzRD = Math.Max(MplzRD * (1.0 - Nrat ^ 1.7), 0.0)
                    MyCalc.Add_ThreeParameterMerge("M", "nzRD", "M", "plzRD", "", "", "(", "1", "", "", "-", "N", "rat", "1.7", ")", Math.Round(MplzRD, MyI.RoundM), 1.0, Math.Round(Nrat ^ 1.7, 3), Math.Round(MnzRD, MyI.RoundM), MyI.UnitM & " refer to corrections.")

            End Select

        End Sub
    End Class

End Module
