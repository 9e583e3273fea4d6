' These routines classify BS 5950-1 steel sections and work out class 3 effective plastic moduli,
' writing each working step into the MyCalc log as they go. Each routine first forms Epsilon =
' Sqrt(275 / Fy) from a 275 reference strength, which is rescaled when the unit index is not 2.
' The flange classifier compares bf/tf with Epsilon-scaled limits and returns a class from 1 to 4.
' The two dispatchers take a class that has already been worked out and, for class 3, pass on to
' section-specific routines. Those routines interpolate between the elastic modulus (S) and
' plastic modulus (Z) according to where each slenderness ratio falls between its class 2 and
' class 3 limits.
Imports System.Math
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
        ''' <summary>
        ''' Returns the flange class (1 to 4) of a hollow rectangular section. It picks cold-formed
        ''' or hot-finished limits, tightens the class 1 and 2 limits using the web ratio D/tw, and
        ''' then tests bf/tf against them.
        ''' </summary>
        Private Function BS5950_Classify_RHS_FlangeClass(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, IsColdFormed As Boolean) As Integer
            Dim FlangeClass1_limit As Double
            Dim FlangeClass2_limit As Double
            Dim FlangeClass3_limit As Double
            Dim FlangeClass1_limit2 As Double
            Dim FlangeClass2_limit2 As Double
            Dim fx As Double

            ' The result starts as class 1 and stays 1 unless a later branch raises it. That
            ' covers bf/tf at or below the class 1 limit, and also a NaN ratio (for example 0/0),
            ' because every comparison with NaN is false.
            BS5950_Classify_RHS_FlangeClass = 1
            Dim epvsi As Double = 275  'table 11 in BS5950:1
            ' When MyU is 2 the 275 reference is used as it is. For any other index it is scaled
            ' by the ratio of the fc factors of UnitConvert entries 1 and MyU - 1 before it is
            ' divided by Fy.
            If MyU <> 2 Then
                epvsi = epvsi * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            End If

            ' Worked example: with MyU = 2 and Fy = 355, Epsilon = Sqrt(275/355) = 0.880. Fy must
            ' be positive, or Epsilon becomes infinite or NaN.
            Dim Epsilon As Double = Sqrt(epvsi / Fy)

            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "275 MPa", "", "", "F", "y", "", Round(Epsilon, 3), " ", Round(epvsi, 3), 0, 0, Round(Fy, 3), 1)

            If IsColdFormed Then

                ' Cold-formed branch: the flat limits are 26, 28 and 35 times Epsilon.
                FlangeClass1_limit = 26 * Epsilon
                FlangeClass2_limit = 28 * Epsilon
                FlangeClass3_limit = 35 * Epsilon


                MyCalc.Add_TwoParameterMultiply("Flange class 1 limit, LIM", "1", "26", "", GREEK_Epsilon, "", Round(FlangeClass1_limit, 3), ", Table 11")
                MyCalc.Add_TwoParameterMultiply("Flange class 2 limit, LIM", "2", "28", "", GREEK_Epsilon, "", Round(FlangeClass2_limit, 3), ", Table 11")
                MyCalc.Add_TwoParameterMultiply("Flange class 3 limit, LIM", "3", "35", "", GREEK_Epsilon, "", Round(FlangeClass3_limit, 3), ", Table 11")

                ' These second limits shrink as the web gets more slender (larger D/tw). They only
                ' ever lower the class 1 and 2 limits, through the checks below. The class 3 limit
                ' is never adjusted.
                FlangeClass1_limit2 = 72 * Epsilon - S.D / S.tw
                FlangeClass2_limit2 = 54 * Epsilon - 0.5 * S.D / S.tw


                MyCalc.Add_TwoParameterMultiply("Flange class 1 limit, LIM", "1", "28", "", GREEK_Epsilon, "", Round(FlangeClass1_limit, 3), ", Table 11")
                MyCalc.Add_TwoParameterMultiply("Flange class 2 limit, LIM", "2", "32", "", GREEK_Epsilon, "", Round(FlangeClass2_limit, 3), ", Table 11")
                MyCalc.Add_TwoParameterMultiply("Flange class 3 limit, LIM", "3", "40", "", GREEK_Epsilon, "", Round(FlangeClass3_limit, 3), ", Table 11")


                ' Keeps the smaller of the flat limit and the web-dependent limit, and logs the
                ' reduced value only when it actually wins.
                If FlangeClass1_limit > FlangeClass1_limit2 Then
                    FlangeClass1_limit = FlangeClass1_limit2
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("Flange class 1 limited to, LIM", "1", "72" & GREEK_Epsilon, "", "-", "D", "", "t", "w", Round(FlangeClass1_limit, 3), ", Table 11")
                End If

                If FlangeClass2_limit > FlangeClass2_limit2 Then
                    FlangeClass2_limit = FlangeClass2_limit2
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("Flange class 2 limited to, LIM", "2", "54" & GREEK_Epsilon, "", "-", "0.5 D", "", "t", "w", Round(FlangeClass2_limit, 3), ", Table 11")
                End If
            Else
                ' Hot-finished branch: the flat limits are 28, 32 and 40 times Epsilon, and the
                ' web-dependent limits are 80ε − D/tw and 62ε − 0.5 D/tw.
                FlangeClass1_limit = 28 * Epsilon
                FlangeClass2_limit = 32 * Epsilon
                FlangeClass3_limit = 40 * Epsilon


                FlangeClass1_limit2 = 80 * Epsilon - S.D / S.tw
                FlangeClass2_limit2 = 62 * Epsilon - 0.5 * S.D / S.tw

                MyCalc.Add_TwoParameterMultiply("Flange class 1 limit, LIM", "1", "28", "", GREEK_Epsilon, "", Round(FlangeClass1_limit, 3), ", Table 11")
                MyCalc.Add_TwoParameterMultiply("Flange class 2 limit, LIM", "2", "32", "", GREEK_Epsilon, "", Round(FlangeClass2_limit, 3), ", Table 11")
                MyCalc.Add_TwoParameterMultiply("Flange class 3 limit, LIM", "3", "40", "", GREEK_Epsilon, "", Round(FlangeClass3_limit, 3), ", Table 11")


                ' Same capping rule as in the cold-formed branch: the class 1 and class 2 limits
                ' are each lowered independently, so the class 2 limit can end up below the class
                ' 1 limit.
                If FlangeClass1_limit > FlangeClass1_limit2 Then
                    FlangeClass1_limit = FlangeClass1_limit2
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("Flange class 1 limited to, LIM", "1", "80" & GREEK_Epsilon, "", "-", "D", "", "t", "w", Round(FlangeClass1_limit, 3), ", Table 11")
                End If

                If FlangeClass2_limit > FlangeClass2_limit2 Then
                    FlangeClass2_limit = FlangeClass2_limit2
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("Flange class 2 limited to, LIM", "2", "62" & GREEK_Epsilon, "", "-", "0.5 D", "", "t", "w", Round(FlangeClass2_limit, 3), ", Table 11")
                End If
            End If

            ' The flange slenderness here is the full width bf over tf, not a half-width outstand.
            fx = S.bf / S.tf

            MyCalc.Add_TwoParameterFractionExtended("b/tf", "", "B", "", "", "t", "f", "", Round(fx, 3), " ", Round(S.bf, MyI.RoundDX), 1, 1, Round(S.tf, MyI.RoundDX))

            ' The tests run in order, so a ratio above a limit falls through to the next band.
            ' Worked example: Fy = 355, hot-finished, D/tw = 20 gives limits 24.64, 28.16 and
            ' 35.21 (the caps 50.41 and 44.57 do not bite), so bf/tf = 30 returns class 3.
            If fx > FlangeClass1_limit And fx <= FlangeClass2_limit Then
                BS5950_Classify_RHS_FlangeClass = 2
                MyCalc.Add_SimpleText("T/tw between Web class 1 and 2 limits. Web classified as Class 2")
            ElseIf fx > FlangeClass2_limit And fx <= FlangeClass3_limit Then
                BS5950_Classify_RHS_FlangeClass = 3
                MyCalc.Add_SimpleText("T/tw between Web class 2 and 3 limits. Web classified as Class 3")
            ElseIf fx > FlangeClass3_limit Then
                BS5950_Classify_RHS_FlangeClass = 4
                MyCalc.Add_SimpleText("T/tw greater than Web class 3 limit. Web classified as Class 4")
            Else
                MyCalc.Add_SimpleText("T/tw smaller than Web Class 1 limit. Web classified as Class 1")
            End If

        End Function

        ''' <summary>
        ''' Returns the strong-axis modulus to use for the given class. Classes 1 and 2 get Zxx,
        ''' class 4 gets 0, and class 3 is routed by section type. Any other class, or a class 3
        ''' section type not listed, leaves the default result of 0.
        ''' </summary>
        Private Function BS5950_ZxxEff(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef SectionClass As Integer, IsInternalElement As Boolean, IsWelded As Boolean) As Double
            If SectionClass = 3 Then
                Select Case S.Type
                    Case SectionType.I_Section
                        ' The unit index passed down is MyI.UnitSystem, not this method's MyU
                        ' argument.
                        BS5950_ZxxEff = BS5950_ZxEff_Isection_Class3(S, Fy, MyI.UnitSystem, MyCalc, MyI, IsInternalElement, IsWelded)
                    Case SectionType.Rectangular
                        ' Rectangular class 3 sections use Sxx directly, with no interpolation and
                        ' nothing written to the log.
                        BS5950_ZxxEff = S.Sxx
                    Case SectionType.Square
                        BS5950_ZxxEff = BS5950_ZxEff_RSSsection_Class3(S, Fy, MyI.UnitSystem, MyCalc, MyI)
                    Case SectionType.CircularHollow
                        BS5950_ZxxEff = BS5950_ZxEff_CHSsection_Class3(S, Fy, MyI.UnitSystem, MyCalc, MyI)
                End Select
            ElseIf SectionClass < 3 Then
                BS5950_ZxxEff = S.Zxx
            ElseIf SectionClass = 4 Then
                BS5950_ZxxEff = 0
            End If
        End Function


        ''' <summary>
        ''' Weak-axis counterpart of BS5950_ZxxEff, with the same class rules and type dispatch,
        ''' returning Syy, Zyy or 0.
        ''' </summary>
        Private Function BS5950_ZyyEff(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef SectionClass As Integer, ByRef IsInternalElement As Boolean, ByRef IsWelded As Boolean) As Double
            If SectionClass = 3 Then
                Select Case S.Type
                    Case SectionType.I_Section
                        BS5950_ZyyEff = BS5950_ZyEff_Isection_Class3(S, Fy, MyI.UnitSystem, MyCalc, MyI, IsInternalElement, IsWelded)
                    Case SectionType.Rectangular
                        BS5950_ZyyEff = S.Syy
                    Case SectionType.Square
                        BS5950_ZyyEff = BS5950_ZyEff_RSSsection_Class3(S, Fy, MyI.UnitSystem, MyCalc, MyI)
                    Case SectionType.CircularHollow
                        BS5950_ZyyEff = BS5950_ZyEff_CHSsection_Class3(S, Fy, MyI.UnitSystem, MyCalc, MyI)
                End Select
            ElseIf SectionClass < 3 Then
                BS5950_ZyyEff = S.Zyy
            ElseIf SectionClass = 4 Then
                BS5950_ZyyEff = 0
            End If
        End Function


        ''' <summary>
        ''' Class 3 strong-axis modulus for an I-section. It interpolates once from the web ratio
        ''' T/tw and once from the flange outstand ratio, then takes the smaller of the two, capped
        ''' at Zxx.
        ''' </summary>
        Private Function BS5950_ZxEff_Isection_Class3(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef IsInternalElement As Boolean, ByRef IsWelded As Boolean) As Double
            Dim epvsi As Double = 275  'table 11 in BS5950:1
            Dim K1, K2 As Double
            Dim LimitClass2, Ratio As Double
            Dim brackets_A, brackets_B As Double

            If MyU <> 2 Then
                epvsi = epvsi * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            End If

            Dim Epsilon As Double = Sqrt(epvsi / Fy)

            MyCalc.Add_SimpleText("Effective strong axis plastic section modulus according tto 3.5.6.2 for I with equal flanges:")
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "275 MPa", "", "", "F", "y", "", Round(Epsilon, 3), " ", Round(epvsi, 3), 0, 0, Round(Fy, 3), 1)


            ' Web slenderness is T over tw, and tw must be non-zero.
            Ratio = S.T / S.tw
            MyCalc.Add_TwoParameterFractionExtended("T/tw = ", "", "T", "", "", "t", "w", "", Round(Ratio, 3), " ", Round(S.T, MyI.RoundDX), 1, 1, Round(S.tw, MyI.RoundDX))

            'first of all, classify the web
            LimitClass2 = 100 * Epsilon
            ' Web limits are 100ε (class 2) and 120ε (class 3). K1 holds the class 3 limit for
            ' both the web and the flange steps.
            K1 = 120 * Epsilon
            MyCalc.Add_TwoParameterMultiply("Web class 2 limit, " & GREEK_BETA, "2w", "100", "", GREEK_Epsilon, "", Round(LimitClass2, 3), ", Table 11")
            MyCalc.Add_TwoParameterMultiply("Web class 3 limit, " & GREEK_BETA, "3w", "120", "", GREEK_Epsilon, "", Round(K1, 3), ", Table 11")
            MyCalc.Add_SimpleText("Notations: S = Elastic moduli, Z= plastic in software")

            ' The web uses a squared interpolation. brackets_B is always 1.2² − 1 = 0.44, whatever
            ' Epsilon is. Worked example: T/tw = 110ε gives brackets_A = (120/110)² − 1 = 0.190,
            ' so the modulus is Sxx + 0.432 (Zxx − Sxx). At 120ε it equals Sxx, and at 100ε it
            ' equals Zxx.
            brackets_A = (K1 / Ratio) ^ 2 - 1  'BS5950-1 Section 3.5.6.2
            brackets_B = (K1 / LimitClass2) ^ 2 - 1   'BS5950-1 Section 3.5.6.2
            ' The function name is used as a local here to hold the web result until the final
            ' Min.
            BS5950_ZxEff_Isection_Class3 = S.Sxx + (S.Zxx - S.Sxx) * brackets_A / brackets_B

            'then classify the flange
            If IsInternalElement Then
                ' Flange limits depend on the element type: internal 32ε/40ε, welded outstand
                ' 9ε/13ε, otherwise 10ε/15ε. Internal takes priority over the welded flag.
                LimitClass2 = 32 * Epsilon
                K1 = 40 * Epsilon
            ElseIf IsWelded Then
                LimitClass2 = 9 * Epsilon
                K1 = 13 * Epsilon
            Else
                LimitClass2 = 10 * Epsilon
                K1 = 15 * Epsilon
            End If

            MyCalc.Add_TwoParameterMultiply("Flange class 2 limit " & GREEK_BETA, "2f", "32", "", GREEK_Epsilon, "", Round(LimitClass2, 3), ", Table 11")
            MyCalc.Add_TwoParameterMultiply("Flange class 3 limit " & GREEK_BETA, "3f", "40", "", GREEK_Epsilon, "", Round(K1, 3), ", Table 11")

            ' The flange ratio uses the half-width 0.5 bf over tf, for an outstand from a central
            ' web.
            Ratio = 0.5 * S.bf / S.tf
            MyCalc.Add_TwoParameterFractionExtended("b/T = 0.5 bf/tf", "", "0.5 b", "f", "", "t", "w", "", Round(Ratio, 3), " ", Round(S.T, MyI.RoundDX), 1, 1, Round(S.tw, MyI.RoundDX))

            ' The flange interpolation is linear, not squared. With internal limits, brackets_B is
            ' 40/32 − 1 = 0.25.
            brackets_A = (K1 / Ratio) - 1  'BS5950-1 Section 3.5.6.2
            brackets_B = (K1 / LimitClass2) - 1   'BS5950-1 Section 3.5.6.2
            ' brackets_B is reused to hold the flange-based modulus, so its bracket value is gone
            ' after this line.
            brackets_B = S.Sxx + (S.Zxx - S.Sxx) * brackets_A / brackets_B


            ' Zxx caps the result when a ratio is below its class 2 limit, where the interpolation
            ' would go past Zxx. Nothing stops the lower end from falling below Sxx when a ratio
            ' exceeds K1.
            Return Min(Min(BS5950_ZxEff_Isection_Class3, brackets_B), S.Zxx)

        End Function

        ''' <summary>
        ''' Class 3 weak-axis modulus for an I-section. Only the flange outstand ratio is checked,
        ''' interpolating linearly between Syy and Zyy.
        ''' </summary>
        Private Function BS5950_ZyEff_Isection_Class3(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef IsInternalElement As Boolean, ByRef IsWelded As Boolean) As Double
            Dim epvsi As Double = 275  'table 11 in BS5950:1
            Dim K1, K2 As Double
            Dim LimitClass2, Ratio As Double
            Dim A1, A2 As Double

            If MyU <> 2 Then
                epvsi = epvsi * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            End If

            Dim Epsilon As Double = Sqrt(epvsi / Fy)

            MyCalc.Add_SimpleText("Effective weak axis plastic section modulus according to 3.5.6.2 for I with equal flanges:")
            MyCalc.Add_SimpleText("Notations: S = Elastic moduli, Z= plastic in software")
            'then classify the flange
            If IsInternalElement Then
                ' Uses the same three flange limit pairs as the strong-axis routine, chosen with
                ' the same priority.
                LimitClass2 = 32 * Epsilon
                K1 = 40 * Epsilon
            ElseIf IsWelded Then
                LimitClass2 = 9 * Epsilon
                K1 = 13 * Epsilon
            Else
                LimitClass2 = 10 * Epsilon
                K1 = 15 * Epsilon
            End If

            MyCalc.Add_TwoParameterMultiply("Flange class 2 limit " & GREEK_BETA, "2f", "32", "", GREEK_Epsilon, "", Round(LimitClass2, 3), ", Table 11")
            MyCalc.Add_TwoParameterMultiply("Flange class 3 limit " & GREEK_BETA, "3f", "40", "", GREEK_Epsilon, "", Round(K1, 3), ", Table 11")

            ' bf/tf is halved here too, so the ratio describes one outstand.
            Ratio = 0.5 * S.bf / S.tf
            MyCalc.Add_TwoParameterFractionExtended("b/T = 0.5 bf/tf", "", "0.5 b", "f", "", "t", "w", "", Round(Ratio, 3), " ", Round(S.T, MyI.RoundDX), 1, 1, Round(S.tw, MyI.RoundDX))

            ' Worked example: with Fy = 275 (so ε = 1) and a welded outstand, A1 = 13/9 − 1 =
            ' 0.444. A ratio of 11 gives A2 = 13/11 − 1 = 0.182, so the modulus is Syy + 0.409
            ' (Zyy − Syy).
            A2 = K1 / Ratio - 1  'BS5950-1 Section 3.5.6.2
            A1 = K1 / LimitClass2 - 1   'BS5950-1 Section 3.5.6.2

            ' Capped at Zyy for flanges stockier than the class 2 limit. There is no floor at Syy.
            Return Min(S.Syy + (S.Zyy - S.Syy) * A2 / A1, S.Zyy)

        End Function

        ''' <summary>
        ''' Class 3 strong-axis modulus for a square or rectangular hollow section, taken as the
        ''' smaller of a web-based and a flange-based linear interpolation between Sxx and Zxx.
        ''' </summary>
        Private Function BS5950_ZxEff_RSSsection_Class3(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim epvsi As Double = 275  'table 11 in BS5950:1
            Dim LimitClass2, brackets_A, LimitClass3, brackets_B, Ratio As Double
            Dim FlangeZx As Double

            If MyU <> 2 Then
                epvsi = epvsi * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            End If

            Dim Epsilon As Double = Sqrt(epvsi / Fy)

            MyCalc.Add_SimpleText("Effective strong axis plastic section modulus according tto 3.5.6.3 for RHS:")
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "275 MPa", "", "", "F", "y", "", Round(Epsilon, 3), " ", Round(epvsi, 3), 0, 0, Round(Fy, 3), 1)


            ' The web ratio is T over tw, the same as in the I-section routine, but the
            ' interpolation that follows is linear.
            Ratio = S.T / S.tw
            MyCalc.Add_TwoParameterFractionExtended("T/tw = ", "", "T", "", "", "t", "w", "", Round(Ratio, 3), " ", Round(S.T, MyI.RoundDX), 1, 1, Round(S.tw, MyI.RoundDX))

            'first of all, classify the web
            LimitClass2 = 80 * Epsilon
            ' Web limits are 80ε and 120ε, so brackets_B below is always 120/80 − 1 = 0.5.
            LimitClass3 = 120 * Epsilon
            MyCalc.Add_TwoParameterMultiply("Web class 2 limit, " & GREEK_BETA, "2w", "80", "", GREEK_Epsilon, "", Round(LimitClass2, 3), ", Table 11")
            MyCalc.Add_TwoParameterMultiply("Web class 3 limit, " & GREEK_BETA, "3w", "120", "", GREEK_Epsilon, "", Round(LimitClass3, 3), ", Table 11")
            MyCalc.Add_SimpleText("Notations: S = Elastic moduli, Z= plastic in software")

            ' Worked example: ε = 1 and T/tw = 100 gives brackets_A = 0.2, so the weight on (Zxx −
            ' Sxx) is 0.2/0.5 = 0.4.
            brackets_A = LimitClass3 / Ratio - 1  'BS5950-1 Section 3.5.6.3
            brackets_B = LimitClass3 / LimitClass2 - 1  'BS5950-1 Section 3.5.6.3

            ' The function name holds the web result until the final comparison.
            BS5950_ZxEff_RSSsection_Class3 = S.Sxx + (S.Zxx - S.Sxx) * brackets_A / brackets_B


            'then classify the flange
            LimitClass2 = 32 * Epsilon
            ' Flange limits are fixed at 32ε and 40ε, with no internal or welded choice, giving
            ' brackets_B = 0.25.
            LimitClass3 = 40 * Epsilon

            MyCalc.Add_TwoParameterMultiply("Flange class 2 limit " & GREEK_BETA, "2f", "32", "", GREEK_Epsilon, "", Round(LimitClass2, 3), ", Table 11")
            MyCalc.Add_TwoParameterMultiply("Flange class 3 limit " & GREEK_BETA, "3f", "40", "", GREEK_Epsilon, "", Round(LimitClass3, 3), ", Table 11")

            ' The full width bf over tf is used here, not half of it, because a hollow-section
            ' flange is supported at both edges.
            Ratio = S.bf / S.tf
            MyCalc.Add_TwoParameterFractionExtended("b/T = bf/tf", "", "b", "f", "", "t", "w", "", Round(Ratio, 3), " ", Round(S.T, MyI.RoundDX), 1, 1, Round(S.tw, MyI.RoundDX))


            ' Example continued: bf/tf = 36 gives 40/36 − 1 = 0.111, so the flange weight is
            ' 0.111/0.25 = 0.444, which is larger than the web's 0.4.
            brackets_A = LimitClass3 / Ratio - 1  'BS5950-1 Section 3.5.6.2
            brackets_B = LimitClass3 / LimitClass2 - 1  'BS5950-1 Section 3.5.6.2

            FlangeZx = S.Sxx + (S.Zxx - S.Sxx) * brackets_A / brackets_B

            ' Returns the smaller of the two interpolated moduli, which is the web value of 0.4 in
            ' the example. No Zxx cap is applied here, unlike in the I-section routine.
            Return Min(BS5950_ZxEff_RSSsection_Class3, FlangeZx)

        End Function
    End Class

End Module
