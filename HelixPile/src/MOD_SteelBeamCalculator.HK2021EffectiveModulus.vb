Option Explicit On

Imports HelixPile.Mod_Math
Imports HelixPile.ModMain
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_SteelBeams
Imports HelixPile.MOD_SteelSections

Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator

#Region "PROPERTIES"
#End Region 'PROPERTIES

#Region "FUNCTIONS"

        'HELPER FUNCTIONS
        'CROSS-SECTION CLASS AND PROPERTIES
#Region "CLASSIFICATION AND RELATED PROPERTIES"

        ''' <summary>
        ''' Strong-axis effective modulus of an I-section with equal flanges. Web and flange each
        ''' give a candidate between Sxx and Zxx, and the smallest candidate or Zxx is returned.
        ''' None of the ByRef arguments is reassigned here. IsInternalElement and IsWelded only pick
        ''' the flange limits.
        ''' </summary>
        Private Function HK2021_ZxEff_Isection_Class3(ByRef S As SteelBeam,
                                                      ByRef Fy As Double,
                                                      ByRef MyU As Integer,
                                                      ByRef MyCalc As MyXML_Result,
                                                      ByRef MyI As ProjectInformation,
                                                      ByRef IsInternalElement As Boolean,
                                                      ByRef IsWelded As Boolean) As Double

            ' Candidate moduli from the web check and from the flange check. The final result is
            ' the lower of the two, so the more slender plate governs.
            Dim MU_web As Double 'STRONG AXIS - section modulus MUST be adjusted according to ratio b/T
            Dim MU_flange As Double ''STRONG AXIS - section modulus MUST be adjusted according to ratio b/T

            Dim LIM_web_2 As Double '[mm]
            Dim LIM_web_3 As Double '[mm]
            Dim LIM_fl_2 As Double '[mm]
            Dim LIM_fl_3 As Double '[mm]
            Dim ratio As Double 'temp 
            Dim LIM_Web_Ratio As Double 'temp 
            Dim LIM_Fl_Ratio As Double 'temp 

            ' Reference stress for ε. It stays 275 when MyU is 2 and is otherwise rescaled so that
            ' it matches the units of Fy.
            Dim MU_w As Double = 275
            'change MU accordingly
            If MyU <> 2 Then
                ' The factor is UnitConvert(1).fc over UnitConvert(MyU - 1).fc, so MyU - 1 must be
                ' a valid index of UnitConvert.
                MU_w = MU_w * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            End If

            ' ε = sqrt(275/Fy) in consistent units. For example, Fy = 355 with MyU = 2 gives
            ' sqrt(0.7746) = 0.880, and all limits below scale by it.
            Dim RATIO_KOREN As Double = System.Math.Sqrt(MU_w / Fy)

            ' MyCalc lines are appended in call order, so the order of these calls is the order of
            ' the printed working.
            MyCalc.Add_SimpleText("Effective strong axis plastic section modulus according to Eq. 7.7 for I with equal flanges:")
            ' Rounding here only affects the report; the calculation keeps full precision.
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "275 MPa", "", "",
                            "F", "y", "", System.Math.Round(RATIO_KOREN, 3),
                            " ", System.Math.Round(MU_w, 3), 0, 0, System.Math.Round(Fy, 3), 1)

            ' Web slenderness is taken as S.T over S.tw.
            Dim RATIO_WEB As Double = S.T / S.tw 'b/T
            'effectice class 3 for bending about strong axis b or c=T, T=Tshape or outstanding flange!!! for web "......."

            MyCalc.Add_TwoParameterFractionExtended("T/tw = ", "", "T", "", "", "t", "w", "", System.Math.Round(RATIO_WEB, 3), " ", System.Math.Round(S.T, MyI.RoundDX), 1, 1, System.Math.Round(S.tw, MyI.RoundDX))


            'WEB
            LIM_web_2 = 100 * RATIO_KOREN
            ' With ε = 1 the web limits are 100 and 120; with ε = 0.880 they are 88.0 and 105.6.
            LIM_web_3 = 120 * RATIO_KOREN
            MyCalc.Add_TwoParameterMultiply("Web class 2 limit, " & GREEK_BETA, "2w", "100", "", GREEK_Epsilon, "", System.Math.Round(LIM_web_2, 3), ", Table 7.1")
            MyCalc.Add_TwoParameterMultiply("Web class 3 limit, " & GREEK_BETA, "3w", "120", "", GREEK_Epsilon, "", System.Math.Round(LIM_web_3, 3), ", Table 7.1")

            MyCalc.Add_SimpleText("Notations: S = Elastic moduli, Z= plastic in software")

            ' Web interpolation is quadratic in the inverse slenderness: ((β3/r)^2 - 1) /
            ' ((β3/β2)^2 - 1). With ε = 1 and T/tw = 110: (1.0909^2 - 1) / (1.2^2 - 1) = 0.190 /
            ' 0.44 = 0.432.
            LIM_Web_Ratio = (LIM_web_3 / RATIO_WEB) ^ 2 - 1
            ratio = (LIM_web_3 / LIM_web_2) ^ 2 - 1
            ' The factor is 0 at r = β3, giving Sxx, and 1 at r = β2, giving Zxx. So the 0.432
            ' example gives Sxx + 0.432(Zxx - Sxx).
            MU_web = S.Sxx + (S.Zxx - S.Sxx) * LIM_Web_Ratio / ratio

            'FLANGE
            If IsInternalElement = True Then
                ' The internal case is tested first, so IsWelded is ignored for internal flanges.
                ' Welded outstands get tighter limits (9/13) than rolled ones (10/15).
                LIM_fl_2 = 32 * RATIO_KOREN
                LIM_fl_3 = 40 * RATIO_KOREN
            ElseIf IsWelded = True Then 'outstanding but welded
                LIM_fl_2 = 9 * RATIO_KOREN
                LIM_fl_3 = 13 * RATIO_KOREN
            Else 'outstanding AND ROLLED
                LIM_fl_2 = 10 * RATIO_KOREN
                LIM_fl_3 = 15 * RATIO_KOREN
            End If

            MyCalc.Add_TwoParameterMultiply("Flange class 2 limit " & GREEK_BETA, "2f", "32", "", GREEK_Epsilon, "", System.Math.Round(LIM_fl_2, 3), ", Table 7.1")
            MyCalc.Add_TwoParameterMultiply("Flange class 3 limit " & GREEK_BETA, "3f", "40", "", GREEK_Epsilon, "", System.Math.Round(LIM_fl_3, 3), ", Table 7.1")

            ' RATIO_WEB is reused to hold the flange ratio, taken on half the flange width as an
            ' outstand from the web.
            RATIO_WEB = 0.5 * S.bf / S.tf 'b/T
            MyCalc.Add_TwoParameterFractionExtended("b/T = 0.5 bf/tf", "",
                                                    "0.5 b", "f", "", "t", "f", "", System.Math.Round(RATIO_WEB, 3), " ", System.Math.Round(0.5 * S.bf, MyI.RoundDX), 1, 1, System.Math.Round(S.tf, MyI.RoundDX))

            ' Flange interpolation is linear in the inverse slenderness. For example, a rolled
            ' outstand with ε = 1 and b/T = 12 gives (15/12 - 1) / (15/10 - 1) = 0.25 / 0.5 = 0.5.
            LIM_Fl_Ratio = LIM_fl_3 / RATIO_WEB - 1
            ratio = LIM_fl_3 / LIM_fl_2 - 1
            MU_flange = S.Sxx + (S.Zxx - S.Sxx) * LIM_Fl_Ratio / ratio

            ' A ratio below the class 2 limit gives a factor above 1 and a candidate above Zxx, so
            ' Zxx is included to cap the result.
            Return System.Math.Min(System.Math.Min(MU_web, MU_flange), S.Zxx)
        End Function


        ''' <summary>
        ''' Weak-axis counterpart for I-sections. Only the flange ratio enters, with the same flange
        ''' limits and interpolation as the strong-axis version, but applied to Syy and Zyy.
        ''' </summary>
        Private Function HK2021_ZyEff_Isection_Class3(ByRef S As SteelBeam,
                                                      ByRef Fy As Double,
                                                      ByRef MyU As Integer,
                                                      ByRef MyCalc As MyXML_Result,
                                                      ByRef MyI As ProjectInformation,
                                                      ByRef IsInternalElement As Boolean,
                                                      ByRef IsWelded As Boolean) As Double


            ' There is no web candidate; the flange interpolation alone sets the result.
            Dim MU_flange As Double ''WEAK AXIS - only need for flange, because web for sure classified as class 2 check always

            Dim LIM_fl_2 As Double '[mm]
            Dim LIM_fl_3 As Double '[mm]
            Dim ratio As Double 'temp 
            Dim LIM_Fl_Ratio As Double 'temp 

            Dim MU_w As Double = 275
            'change MU accordingly
            If MyU <> 2 Then
                MU_w = MU_w * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            End If

            Dim RATIO_KOREN As Double = System.Math.Sqrt(MU_w / Fy)


            MyCalc.Add_SimpleText("Effective weak axis plastic section modulus according to Eq. 7.8 for I with equal flanges:")

            MyCalc.Add_SimpleText("Notations: S = Elastic moduli, Z= plastic in software")

            ' Same limit selection as the strong-axis case: internal first, then welded outstand,
            ' otherwise rolled outstand.
            If IsInternalElement = True Then
                LIM_fl_2 = 32 * RATIO_KOREN
                LIM_fl_3 = 40 * RATIO_KOREN
            ElseIf IsWelded = True Then 'outstanding but welded
                LIM_fl_2 = 9 * RATIO_KOREN
                LIM_fl_3 = 13 * RATIO_KOREN
            Else 'outstanding AND ROLLED
                LIM_fl_2 = 10 * RATIO_KOREN
                LIM_fl_3 = 15 * RATIO_KOREN
            End If

            MyCalc.Add_TwoParameterMultiply("Flange class 2 limit " & GREEK_BETA, "2f", "32", "", GREEK_Epsilon, "", System.Math.Round(LIM_fl_2, 3), ", Table 7.1")
            MyCalc.Add_TwoParameterMultiply("Flange class 3 limit " & GREEK_BETA, "3f", "40", "", GREEK_Epsilon, "", System.Math.Round(LIM_fl_3, 3), ", Table 7.1")

            ' Half the flange width over tf, matching the outstand measure used for the strong
            ' axis.
            Dim RATIO_WEB As Double = 0.5 * S.bf / S.tf 'b/T
            MyCalc.Add_TwoParameterFractionExtended("b/T = 0.5 bf/tf", "",
                                                    "0.5 b", "f", "", "t", "f", "", System.Math.Round(RATIO_WEB, 3), " ", System.Math.Round(0.5 * S.bf, MyI.RoundDX), 1, 1, System.Math.Round(S.tf, MyI.RoundDX))

            ' Example: internal limits with ε = 1 and b/T = 36 give (40/36 - 1) / (40/32 - 1) =
            ' 0.111 / 0.25 = 0.444.
            LIM_Fl_Ratio = LIM_fl_3 / RATIO_WEB - 1
            ratio = LIM_fl_3 / LIM_fl_2 - 1
            MU_flange = S.Syy + (S.Zyy - S.Syy) * LIM_Fl_Ratio / ratio

            ' This caps the result at Zyy when the flange is stockier than the class 2 limit.
            Return System.Math.Min(MU_flange, S.Zyy)
        End Function

        ''' <summary>
        ''' Strong-axis effective modulus for RHS. Web and flange candidates are both interpolated
        ''' linearly between Sxx and Zxx, and the smaller one is returned.
        ''' </summary>
        Private Function HK2021_ZxEff_RSSsection_Class3(ByRef S As SteelBeam,
                                                      ByRef Fy As Double,
                                                      ByRef MyU As Integer,
                                                      ByRef MyCalc As MyXML_Result,
                                                      ByRef MyI As ProjectInformation) As Double

            Dim MU_web As Double 'STRONG AXIS - section modulus MUST be adjusted according to ratio b/T
            Dim MU_flange As Double ''STRONG AXIS - section modulus MUST be adjusted according to ratio b/T

            Dim LIM_web_2 As Double '[mm]
            Dim LIM_web_3 As Double '[mm]
            Dim LIM_fl_2 As Double '[mm]
            Dim LIM_fl_3 As Double '[mm]
            Dim ratio As Double 'temp 
            Dim LIM_Web_Ratio As Double 'temp 
            Dim LIM_Fl_Ratio As Double 'temp 

            Dim MU_w As Double = 275
            'change MU accordingly
            If MyU <> 2 Then
                MU_w = MU_w * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            End If

            Dim RATIO_KOREN As Double = System.Math.Sqrt(MU_w / Fy)


            MyCalc.Add_SimpleText("Effective strong axis plastic section modulus according to Eq. 7.10 for RHS:")
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "275 MPa", "", "",
                            "F", "y", "", System.Math.Round(RATIO_KOREN, 3),
                            " ", System.Math.Round(MU_w, 3), 0, 0, System.Math.Round(Fy, 3), 1)

            ' Web ratio is S.T over S.tw, as for I-sections.
            Dim RATIO_WEB As Double = S.T / S.tw 'b/T

            MyCalc.Add_TwoParameterFractionExtended("T/tw = ", "", "T", "", "", "t", "w", "", System.Math.Round(RATIO_WEB, 3), " ", System.Math.Round(S.T, MyI.RoundDX), 1, 1, System.Math.Round(S.tw, MyI.RoundDX))


            'WEB
            LIM_web_2 = 80 * RATIO_KOREN
            ' The class 2 web limit computed here is 80ε, while the class 3 limit is 120ε.
            LIM_web_3 = 120 * RATIO_KOREN
            MyCalc.Add_TwoParameterMultiply("Web class 2 limit, " & GREEK_BETA, "2w", "100", "", GREEK_Epsilon, "", System.Math.Round(LIM_web_2, 3), ", Table 11")
            MyCalc.Add_TwoParameterMultiply("Web class 3 limit, " & GREEK_BETA, "3w", "120", "", GREEK_Epsilon, "", System.Math.Round(LIM_web_3, 3), ", Table 11")

            MyCalc.Add_SimpleText("Notations: S = Elastic moduli, Z= plastic in software")

            ' Linear, not quadratic as in the I-section web. Example with ε = 1 and T/tw = 100:
            ' (120/100 - 1) / (120/80 - 1) = 0.2 / 0.5 = 0.4, giving Sxx + 0.4(Zxx - Sxx).
            LIM_Web_Ratio = LIM_web_3 / RATIO_WEB - 1
            ratio = LIM_web_3 / LIM_web_2 - 1
            MU_web = S.Sxx + (S.Zxx - S.Sxx) * LIM_Web_Ratio / ratio

            'FLANGE
            LIM_fl_2 = 32 * RATIO_KOREN
            ' RHS flanges always use the internal limits 32ε and 40ε; there is no welded or
            ' outstand choice.
            LIM_fl_3 = 40 * RATIO_KOREN

            MyCalc.Add_TwoParameterMultiply("Flange class 2 limit " & GREEK_BETA, "2f", "32", "", GREEK_Epsilon, "", System.Math.Round(LIM_fl_2, 3), ", Table 11")
            MyCalc.Add_TwoParameterMultiply("Flange class 3 limit " & GREEK_BETA, "3f", "40", "", GREEK_Epsilon, "", System.Math.Round(LIM_fl_3, 3), ", Table 11")

            ' The full bf over tf is used here, not half as in I-sections, because the flange
            ' spans between the two webs.
            RATIO_WEB = S.bf / S.tf 'b/T
            MyCalc.Add_TwoParameterFractionExtended("b/T = bf/tf", "",
                                                    "b", "f", "", "t", "f", "", System.Math.Round(RATIO_WEB, 3), " ", System.Math.Round(S.bf, MyI.RoundDX), 1, 1, System.Math.Round(S.tf, MyI.RoundDX))

            LIM_Fl_Ratio = LIM_fl_3 / RATIO_WEB - 1
            ratio = LIM_fl_3 / LIM_fl_2 - 1
            MU_flange = S.Sxx + (S.Zxx - S.Sxx) * LIM_Fl_Ratio / ratio

            ' The result is the smaller of the web and flange candidates only.
            Return System.Math.Min(MU_web, MU_flange)
        End Function

        ''' <summary>
        ''' Weak-axis RHS modulus. Only the flange ratio bf/tf with the 32ε and 40ε limits is used,
        ''' and it is interpolated linearly between Syy and Zyy.
        ''' </summary>
        Private Function HK2021_ZyEff_RSSsection_Class3(ByRef S As SteelBeam,
                                                      ByRef Fy As Double,
                                                      ByRef MyU As Integer,
                                                      ByRef MyCalc As MyXML_Result,
                                                      ByRef MyI As ProjectInformation) As Double


            Dim MU_flange As Double ''WEAK AXIS - only need for flange, because web for sure classified as 2 check always
            Dim LIM_fl_2 As Double '[mm]
            Dim LIM_fl_3 As Double '[mm]
            Dim ratio As Double 'temp 
            Dim LIM_Fl_Ratio As Double 'temp 

            Dim MU_w As Double = 275
            'change MU accordingly
            If MyU <> 2 Then
                MU_w = MU_w * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            End If

            Dim RATIO_KOREN As Double = System.Math.Sqrt(MU_w / Fy)
            MyCalc.Add_SimpleText("Effective weak axis plastic section modulus according to Eq. 7.11 for RHS:")
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "275 MPa", "", "",
                            "F", "y", "", System.Math.Round(RATIO_KOREN, 3),
                            " ", System.Math.Round(MU_w, 3), 0, 0, System.Math.Round(Fy, 3), 1)
            MyCalc.Add_SimpleText("Notations: S = Elastic moduli, Z= plastic in software")

            'FLANGE
            LIM_fl_2 = 32 * RATIO_KOREN
            LIM_fl_3 = 40 * RATIO_KOREN

            MyCalc.Add_TwoParameterMultiply("Flange class 2 limit " & GREEK_BETA, "2f", "32", "", GREEK_Epsilon, "", System.Math.Round(LIM_fl_2, 3), ", Table 11")
            MyCalc.Add_TwoParameterMultiply("Flange class 3 limit " & GREEK_BETA, "3f", "40", "", GREEK_Epsilon, "", System.Math.Round(LIM_fl_3, 3), ", Table 11")

            ' Full flange width over thickness, as in the strong-axis RHS case.
            Dim RATIO_WEB As Double = S.bf / S.tf 'b/T
            MyCalc.Add_TwoParameterFractionExtended("b/T = bf/tf", "",
                                                    "b", "f", "", "t", "f", "", System.Math.Round(RATIO_WEB, 3), " ", System.Math.Round(S.bf, MyI.RoundDX), 1, 1, System.Math.Round(S.tf, MyI.RoundDX))

            LIM_Fl_Ratio = LIM_fl_3 / RATIO_WEB - 1
            ratio = LIM_fl_3 / LIM_fl_2 - 1
            ' At bf/tf = 40ε the result equals Syy; at 32ε it equals Zyy.
            MU_flange = S.Syy + (S.Zyy - S.Syy) * LIM_Fl_Ratio / ratio

            ' This caps the result at Zyy for flanges stockier than the class 2 limit.
            Return System.Math.Min(MU_flange, S.Zyy)
        End Function

        ''' <summary>
        ''' Strong-axis effective modulus for CHS, from a closed formula in m1 = D/tP. The formula
        ''' gives Sxx when sqrt(140/m1)·ε equals 1, and the result is capped at Zxx.
        ''' </summary>
        Private Function HK2021_ZxEff_CHSsection_Class3(ByRef S As SteelBeam,
                                                      ByRef Fy As Double,
                                                      ByRef MyU As Integer,
                                                      ByRef MyCalc As MyXML_Result,
                                                      ByRef MyI As ProjectInformation) As Double

            Dim RATIO_WEB As Double 'b/T
            Dim WebOrShape As Double '[mm]

            Dim MU_w As Double = 275
            'change MU accordingly
            If MyU <> 2 Then
                MU_w = MU_w * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            End If

            Dim RATIO_KOREN As Double = System.Math.Sqrt(MU_w / Fy)
            MyCalc.Add_SimpleText("For class 3 hollow section use Eq. 7.12")
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "275 MPa", "", "",
                "F", "y", "", System.Math.Round(RATIO_KOREN, 3),
                " ", System.Math.Round(MU_w, 3), 0, 0, System.Math.Round(Fy, 3), 1)


            ' m1 is the diameter-to-wall-thickness ratio used in the formula.
            RATIO_WEB = S.D / S.tP 'b3/T

            MyCalc.Add_TwoParameterFraction("m", "1", "D", "", "t", "p", System.Math.Round(RATIO_WEB, 3), "")
            MyCalc.Add_SimpleText("Notations: S = Elastic moduli, Z= plastic in software")
            'Class 3 = 140 / m1
            WebOrShape = S.Sxx + 1.45 * ((140 / RATIO_WEB) ^ 0.5 * RATIO_KOREN - 1) * (S.Zxx - S.Sxx)

            ' The value reported here is before the cap. Example with ε = 1 and m1 = 100:
            ' 1.45(sqrt(1.4) - 1) = 1.45 × 0.183 = 0.266, giving Sxx + 0.266(Zxx - Sxx).
            MyCalc.Add_SimpleEqual("Z", "x.eff", "Sxx + 1.45[(140/m1)^0.5 " & GREEK_Epsilon & "-1](Zxx - Sxx) = " & System.Math.Round(WebOrShape, MyI.RoundDX), MyI.UnitSxx)

            ' Stocky tubes with small m1 push the formula above Zxx, so the minimum brings them
            ' back to the plastic modulus. The capped value is reported again on the next line.
            WebOrShape = Math.Min(WebOrShape, S.Zxx)
            MyCalc.Add_TwoParameterMinComma("Z", "x.eff", "Z", "x.eff", "Z", "xx", System.Math.Round(WebOrShape, MyI.RoundDX), MyI.UnitSxx)

            Return WebOrShape
        End Function
        ''' <summary>
        ''' Weak-axis CHS counterpart, with the same formula and cap applied to Syy and Zyy.
        ''' </summary>
        Private Function HK2021_ZyEff_CHSsection_Class3(ByRef S As SteelBeam,
                                                      ByRef Fy As Double,
                                                      ByRef MyU As Integer,
                                                      ByRef MyCalc As MyXML_Result,
                                                      ByRef MyI As ProjectInformation) As Double

            Dim RATIO_WEB As Double 'b/T
            Dim WebOrShape As Double '[mm]

            Dim MU_w As Double = 275
            'change MU accordingly
            If MyU <> 2 Then
                MU_w = MU_w * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            End If

            Dim RATIO_KOREN As Double = System.Math.Sqrt(MU_w / Fy)
            MyCalc.Add_SimpleText("For class 3 hollow section use Eq. 7.12")
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "275 MPa", "", "",
                "F", "y", "", System.Math.Round(RATIO_KOREN, 3),
                " ", System.Math.Round(MU_w, 3), 0, 0, System.Math.Round(Fy, 3), 1)


            ' For a circular tube m1 is the same as for the strong axis, so with equal Syy/Sxx and
            ' Zyy/Zxx both axes give the same interpolation factor.
            RATIO_WEB = S.D / S.tP 'b3/T

            MyCalc.Add_TwoParameterFraction("m", "1", "D", "", "t", "p", System.Math.Round(RATIO_WEB, 3), "")
            MyCalc.Add_SimpleText("Notations: S = Elastic moduli, Z= plastic in software")
            'Class 3 = 140 / m1
            WebOrShape = S.Syy + 1.45 * ((140 / RATIO_WEB) ^ 0.5 * RATIO_KOREN - 1) * (S.Zyy - S.Syy)

            MyCalc.Add_SimpleEqual("Z", "y.eff", "Syy + 1.45[(140/m1)^0.5 " & GREEK_Epsilon & "-1](Zyy - Syy) = " & System.Math.Round(WebOrShape, MyI.RoundDX), MyI.UnitSxx)

            ' The result is capped at Zyy, just as the strong-axis version is capped at Zxx.
            WebOrShape = Math.Min(WebOrShape, S.Zyy)
            MyCalc.Add_TwoParameterMinComma("Z", "y.eff", "Z", "y.eff", "Z", "yy", System.Math.Round(WebOrShape, MyI.RoundDX), MyI.UnitSxx)

            Return WebOrShape
        End Function
#End Region 'CLASSIFICATION AND CLASS 3 PROPERTIES BASED ON PROPORTIONS


#End Region 'FUNCTIONS

    End Class 'SteelBeamCalculator

End Module
