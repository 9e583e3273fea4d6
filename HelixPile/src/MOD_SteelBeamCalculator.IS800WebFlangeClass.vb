' Classifies the web and the compression flange of an IS 800 section into Classes 1 to 4. Each
' ratio of width to thickness is compared with three limits scaled by epsilon, where epsilon is
' the square root of a reference yield stress divided by Fy. The three functions share no fields.
' Each one reads the section, Fy and the unit index MyU, appends every formula and value to MyCalc
' in the order it works them out, and returns the class as an integer. The caller combines the web
' and flange results.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator

#Region "IS 800"

        ''' <summary>
        ''' Classifies the web for pure bending by comparing the clear web depth over web thickness
        ''' with 84, 105 and 126 times epsilon, and reports each step to MyCalc.
        ''' </summary>
        Private Function IS800_Classify_WebClass_Bending(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Integer

            Dim epsilon As Double, c_t As Double
            Dim c_t_limit1 As Double, c_t_limit2 As Double, c_t_limit3 As Double

            Dim PhiY As Double = 250.0#
            Dim [myClass] As Integer = 1

            ' When MyU is 2 the 250 reference is used as it stands. Otherwise it is rescaled by
            ' the ratio of two UnitConvert factors, so that it is in the same units as Fy and
            ' epsilon stays dimensionless.
            If MyU <> 2 Then PhiY = PhiY * UnitConvert(1).fc / UnitConvert(MyU - 1).fc

            ' With Fy = 250 in the base units, epsilon = 1. With Fy = 350, epsilon = sqrt(250/350)
            ' = 0.845, so every limit below shrinks by that factor.
            epsilon = Math.Sqrt(PhiY / Fy)

            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "250 MPa", "", "", "F", "y", "", Math.Round(epsilon, 3), " ", Math.Round(PhiY, 3), 0.0#, 0.0#, Math.Round(Fy, 3), 1)

            ' With epsilon = 1 the limits are 84, 105 and 126. A web with T/tw = 90 then falls
            ' between the first two and is Class 2.
            c_t_limit1 = 84.0 * epsilon
            c_t_limit2 = 105.0 * epsilon
            c_t_limit3 = 126.0 * epsilon

            MyCalc.Add_TwoParameterMultiply("Web in bending class 1 limit, LIM", "1", "84", "", GREEK_Epsilon, "", Math.Round(c_t_limit1, 3), ", Table 2.")
            MyCalc.Add_TwoParameterMultiply("Web in bending class 2 limit, LIM", "2", "105", "", GREEK_Epsilon, "", Math.Round(c_t_limit2, 3), ", Table 2.")
            MyCalc.Add_TwoParameterMultiply("Web in bending class 3 limit, LIM", "3", "126", "", GREEK_Epsilon, "", Math.Round(c_t_limit3, 3), ", Table 2.")

            ' Uses T, not the full depth D, as the web depth. A zero tw gives an infinite ratio,
            ' which the last ElseIf sends to Class 4.
            c_t = S.T / S.tw

            MyCalc.Add_TwoParameterFractionExtended("T/tw = C/t =", "", "T", "", "", "t", "w", "", Math.Round(c_t, 3), " ", Math.Round(S.T, MyI.RoundDX), 1.0#, 1.0#, Math.Round(S.tw, MyI.RoundDX))

            ' Each band is open below and closed above. A ratio exactly equal to a limit takes the
            ' lower class, so T/tw = 105 with epsilon = 1 is Class 2.
            If c_t > c_t_limit1 And c_t <= c_t_limit2 Then

                ' Is eligible for Class 2 with some stress redistribution

                [myClass] = 2
                MyCalc.Add_SimpleText("T/tw between Web class 1 and 2 limits. Web for bending classified as Class 2")

            ElseIf c_t > c_t_limit2 And c_t <= c_t_limit3 Then

                ' Is eligible for Class 3 with some buckling

                [myClass] = 3
                MyCalc.Add_SimpleText("T/tw between Web class 2 and 3 limits. Web for bending classified as Class 3")

            ElseIf c_t > c_t_limit3 Then

                [myClass] = 4
                MyCalc.Add_SimpleText("T/tw greater than Web class 3 limit. Web for bending classified as Class 4")

            Else

                ' Reached for ratios at or below the Class 1 limit. A NaN ratio also lands here,
                ' because every comparison with NaN is false.
                MyCalc.Add_SimpleText("T/tw smaller than Web Class 1 limit. Web for bending classified as Class 1")

            End If

            Return [myClass]

        End Function

        ''' <summary>
        ''' Classifies the web under axial force plus bending. It borrows the EC3 alpha and psi
        ''' limits, builds them from the corner stresses and from the plastic neutral axis position,
        ''' then applies the same banding as the bending check.
        ''' </summary>
        Private Function IS800_Classify_WebClass_CompressionAndBending(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef Ned As Double,
                                                                       ByRef MyI As ProjectInformation, ByRef L As BeamLoad, ByRef MyCalc As MyXML_Result) As Integer

            Dim epsilon As Double
            Dim c_t_limit1 As Double, c_t_limit2 As Double, c_t_limit3 As Double
            Dim c_t As Double, m_alpha As Double, m_psi As Double, np As Double
            Dim sigmaT As Double, sigmaC As Double, sigmaX1 As Double, sigmaX2 As Double

            ' The reference is 235 here, not 250, because the EC3 limits are used. It gets the
            ' same unit rescale as the other checks.
            Dim PhiY As Double = 235.0#
            Dim [myClass] As Integer = 1
            Dim LjD As Double = 1.0#
            ' PhiY0 is Fy expressed in the units of the corner stresses, and it divides the
            ' tension stress to form psi. When MyU is 2 it is Fy unchanged.
            Dim PhiY0 As Double = Fy

            MyCalc.Add_SimpleText("IS does not directly offer limits for compression and bending. Use EC3 classification as codes are similar.")

            c_t = S.T / S.tw

            MyCalc.Add_TwoParameterFractionExtended("T/tw = C/t =", "", "T", "", "", "t", "w", "", Math.Round(c_t, 3), " ", Math.Round(S.T, MyI.RoundDX), 1.0#, 1.0#, Math.Round(S.tw, MyI.RoundDX))

            If MyU <> 2 Then
                PhiY = PhiY * UnitConvert(1).fc / UnitConvert(MyU - 1).fc : LjD = MyI.ConvLD
                PhiY0 = Fy * MyI.ConvFY
            End If

            ' From this point LjD is MyI.ConvLD whatever MyU is. It scales Mx and Myy into the
            ' units of the section moduli in the corner stresses.
            LjD = MyI.ConvLD
            epsilon = Math.Sqrt(PhiY / Fy)

            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "235 MPa", "", "", "F", "y", "", Math.Round(epsilon, 3), " ", Math.Round(PhiY, 3), 0.0#, 0.0#, Math.Round(Fy, 3), 1)


            ' For parts of the section subject to compression (N+Mz), alpha limits apply

            m_alpha = (1.0# / S.T * (S.D * 0.5 + 0.5 * Ned / (S.tw * Fy * MyI.ConvFY) - S.k))

            ' The report shows alpha before it is clamped. The next line limits it to 0..1, and
            ' the clamped value is reported again afterwards.
            MyCalc.Add_TwoParametersFractionTimesParameterMinusFractionMinusParameter(GREEK_ALPHA, "", 0, "1", "", "", "T", "", "", 0, "0.5 D", "", "", "0.5 N", "ed", "", "t", "w", "", "f", "y", "", "-K", "", Math.Round(m_alpha, 3), " ")
            ' Example: D = 300, T = 250, k = 25 and Ned = 0 give alpha = (150 - 25)/250 = 0.5,
            ' which is the mid-depth position for pure bending.
            m_alpha = Math.Max(Math.Min(m_alpha, 1.0#), 0.0#)

            MyCalc.Add_SimpleText(GREEK_ALPHA & " between 0 and 1, " & GREEK_ALPHA & "= " & Math.Round(m_alpha, 3))

            ' Calculate classification limits

            MyCalc.Add_SimpleText("Calculate elastic stresses at section edges:")

            ' These are the four corner stresses from axial force plus bending about both axes.
            ' The smallest, capped at zero, is treated as tension.
            sigmaT = (Ned / S.A + L.Mx * LjD / S.Sxx + L.Myy * LjD / S.Syy)
            ' The four stresses differ only in the signs on Mx and Myy. Each one is reported with
            ' a corner label.
            MyCalc.Add_ThreeFractionsAddSubtract(GREEK_Sigma, "bot.right", "+", 0, "N", "ed", "", "A", "st", "", "+", "0", "M", "y", "", "W", "el.y", "", "+", "0", "M", "z", "", "W", "el.z ", "", Math.Round(sigmaT, 3), MyI.UnitF + "/" + MyI.UnitD + "2")

            sigmaC = (Ned / S.A + L.Mx * LjD / S.Sxx - L.Myy * LjD / S.Syy)
            MyCalc.Add_ThreeFractionsAddSubtract(GREEK_Sigma, "bot.left", "+", 0, "N", "ed", "", "A", "st", "", "+", "0", "M", "y", "", "W", "el.y", "", "-", "0", "M", "z", "", "W", "el.z ", "", Math.Round(sigmaC, 3), MyI.UnitF + "/" + MyI.UnitD + "2")

            sigmaX1 = (Ned / S.A - L.Mx * LjD / S.Sxx + L.Myy * LjD / S.Syy)
            MyCalc.Add_ThreeFractionsAddSubtract(GREEK_Sigma, "top.right", "+", 0, "N", "ed", "", "A", "st", "", "-", "0", "M", "y", "", "W", "el.y", "", "+", "0", "M", "z", "", "W", "el.z ", "", Math.Round(sigmaX1, 3), MyI.UnitF + "/" + MyI.UnitD + "2")

            sigmaX2 = (Ned / S.A - L.Mx * LjD / S.Sxx - L.Myy * LjD / S.Syy)
            MyCalc.Add_ThreeFractionsAddSubtract(GREEK_Sigma, "top.left", "+", 0, "N", "ed", "", "A", "st", "", "-", "0", "M", "y", "", "W", "el.y", "", "-", "0", "M", "z", "", "W", "el.z ", "", Math.Round(sigmaX2, 3), MyI.UnitF + "/" + MyI.UnitD + "2")

            ' calculate stress ratio
            np = Math.Min(Math.Min(Math.Min(sigmaC, sigmaT), Math.Min(sigmaX2, sigmaX1)), 0.0#)

            ' The two forms meet at alpha = 0.5: 396/(13*0.5 - 1) = 72 and 36/0.5 = 72 (times
            ' epsilon). So the limit changes continuously across the branch.
            If m_alpha > 0.5 Then

                MyCalc.Add_SimpleText(GREEK_ALPHA + " greater than 0.5 thus classification limits:")

                ' With alpha = 1, meaning a fully compressed web, the limits fall to 396/12 = 33
                ' and 456/12 = 38 times epsilon.
                c_t_limit1 = 396.0# * epsilon / (13.0# * m_alpha - 1.0#)
                c_t_limit2 = 456.0# * epsilon / (13.0# * m_alpha - 1.0#)

                MyCalc.Add_FractionOneByTwoExtended("Limit Class 1: LIM", "1", "396 " + GREEK_Epsilon, "", "", "13 " + GREEK_ALPHA, "", "", "-1", "", "", Math.Round(c_t_limit1, 3), ", Class 1 webs bending/compression",
                                                    Math.Round(396.0# * epsilon, 4), 0.0#, 0.0#, Math.Round(13.0# * m_alpha, 4), 0.0#, -1.0#)
                MyCalc.Add_FractionOneByTwoExtended("Limit Class 2: LIM", "2", "456 " + GREEK_Epsilon, "", "", "13 " + GREEK_ALPHA, "", "", "-1", "", "", Math.Round(c_t_limit2, 3), ", Class 2 webs bending/compression",
                                                    Math.Round(456.0# * epsilon, 4), 0.0#, 0.0#, Math.Round(13.0# * m_alpha, 4), 0.0#, -1.0#)
            Else
                MyCalc.Add_SimpleText(GREEK_ALPHA + " 0.5 or smaller thus classification limits:")

                ' As alpha falls below 0.5 the limits grow. Alpha = 0.25 gives 144 and 166 times
                ' epsilon.
                c_t_limit1 = 36.0# * epsilon / m_alpha
                c_t_limit2 = 41.5 * epsilon / m_alpha

                MyCalc.Add_FractionOneByTwoExtended("Limit Class 1: LIM", "1", "36 " + GREEK_Epsilon, "", "", GREEK_ALPHA, "", "", "", "", "", Math.Round(c_t_limit1, 3), ", Class 1 webs bending/compression",
                                    Math.Round(36.0# * epsilon, 4), 0.0#, 0.0#, Math.Round(m_alpha, 4), 0.0#, 0.0#)
                MyCalc.Add_FractionOneByTwoExtended("Limit Class 2: LIM", "2", "41.5 " + GREEK_Epsilon, "", "", GREEK_ALPHA, "", "", "", "", "", Math.Round(c_t_limit2, 3), ", Class 2 webs bending/compression",
                                    Math.Round(41.5 * epsilon, 4), 0.0#, 0.0#, Math.Round(m_alpha, 4), 0.0#, 0.0#)
            End If

            ' The most negative corner stress is capped at zero, so np, and with it psi, is never
            ' positive. A section with no tension anywhere gets psi = 0.
            m_psi = np / PhiY0

            'If limits need to be increased to identify class 3
            MyCalc.Add_TwoParameterFractionExtended(GREEK_PSI, "", GREEK_Sigma, "max.Tension", "", "f", "y", "", Math.Round(m_psi, 3), " ", Math.Round(np, 3), 0.0#, 0.0#, Math.Round(PhiY0, 3))

            ' This uses the 42 epsilon form while psi is above -1, and the 62 epsilon form for psi
            ' of -1 or below. With epsilon = 1 and psi = -0.5 the first form gives 42 / 0.505 = 83.2.
            If m_psi > -1.0# Then
                ' At psi = 0 this gives 42/0.67 = 62.7 times epsilon.
                c_t_limit3 = 42.0# * epsilon / (0.67 + 0.33 * m_psi)
                MyCalc.Add_TwoParameterFraction("Limit Class 3: LIM", "3", "42 " + GREEK_Epsilon, "", "0.67 + 0.33 " + GREEK_PSI, "", Math.Round(c_t_limit3, 3), ", Class 3 webs/bending compression")
            Else
                ' At psi = -1 this gives 62*2*1 = 124 times epsilon. At psi = -2 it gives
                ' 62*3*1.414 = 263 times epsilon.
                c_t_limit3 = 62.0# * epsilon * (1 - m_psi) * Math.Sqrt(Math.Abs(m_psi))
                MyCalc.Add_ParameterMultiplyParenthesesTwoParametersTimesLastParameterPower("Limit Class 3: LIM", "3", "62 " + GREEK_Epsilon, "", "1", "", GREEK_PSI, "", "|" + GREEK_PSI + "|", "", "0.5", Math.Round(c_t_limit3, 3), "Class 3 webs/bending compression")
            End If

            ' classify web
            If c_t > c_t_limit1 And c_t <= c_t_limit2 Then

                ' Is eligible for Class 2 with some stress redistribution

                [myClass] = 2
                ' The band edges work as in the bending check. A ratio equal to a limit takes the
                ' lower class.
                MyCalc.Add_SimpleText("T/tw between Web class 1 and 2 limits. Web classified as Class 2")

            ElseIf c_t > c_t_limit2 And c_t <= c_t_limit3 Then

                ' Is eligible for Class 3 with some buckling

                [myClass] = 3
                MyCalc.Add_SimpleText("T/tw between Web class 2 and 3 limits. Web classified as Class 3")

            ElseIf c_t > c_t_limit3 Then

                [myClass] = 4
                MyCalc.Add_SimpleText("T/tw greater than Web class 3 limit. Web classified as Class 4")

            Else

                MyCalc.Add_SimpleText("T/tw smaller than Web Class 1 limit. Web classified as Class 1")

            End If

            Return [myClass]

        End Function

        ''' <summary>
        ''' Classifies the compression flange outstand. The limits depend on whether the section is
        ''' welded, and the outstand width depends on whether the profile is a channel.
        ''' </summary>
        Private Function IS800_Classify_FlangeClass_Compression(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result) As Integer

            Dim epsilon As Double
            Dim c_t As Double
            Dim c_t_limit1 As Double, c_t_limit2 As Double, c_t_limit3 As Double

            Dim PhiY As Double = 250.0 ' For channels and I sections
            Dim [myClass] As Integer = 1

            MyCalc.Add_SimpleText("Classify flange section for compression:")

            ' Uses the same 250 reference and the same unit rescale as the bending web check, so
            ' epsilon is equal for both when they are given the same Fy and MyU.
            If MyU <> 2 Then PhiY = PhiY * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            epsilon = Math.Sqrt(PhiY / Fy)

            ' First determine flange limits for chosen steel grade
            If S.IsWelded Then

                ' The welded limits are lower than the rolled limits at every class, so the same
                ' flange can classify one class worse when welded.
                c_t_limit1 = 8.4 * epsilon
                c_t_limit2 = 9.4 * epsilon
                c_t_limit3 = 13.6 * epsilon

                MyCalc.Add_TwoParameterMultiply("Flange limit class 1 LIM", "1F", "8.4", "", GREEK_Epsilon, "", Math.Round(c_t_limit1, 3), "")
                MyCalc.Add_TwoParameterMultiply("Flange limit class 2 LIM", "2F", "9.4", "", GREEK_Epsilon, "", Math.Round(c_t_limit2, 3), "")
                MyCalc.Add_TwoParameterMultiply("Flange limit class 3 LIM", "3F", "13.6", "", GREEK_Epsilon, "", Math.Round(c_t_limit3, 3), "")

            Else

                c_t_limit1 = 9.4 * epsilon
                c_t_limit2 = 10.5 * epsilon
                c_t_limit3 = 15.7 * epsilon

                MyCalc.Add_TwoParameterMultiply("Flange limit class 1 LIM", "1F", "9.4", "", GREEK_Epsilon, "", Math.Round(c_t_limit1, 3), "")
                MyCalc.Add_TwoParameterMultiply("Flange limit class 2 LIM", "2F", "10.5", "", GREEK_Epsilon, "", Math.Round(c_t_limit2, 3), "")
                MyCalc.Add_TwoParameterMultiply("Flange limit class 3 LIM", "3F", "15.7", "", GREEK_Epsilon, "", Math.Round(c_t_limit3, 3), "")

            End If
            'Then determine flange slenderness (compression only)

            If S.Type = MOD_VELRETRA.MyProfileType.UNP Then
                ' A channel's flange runs one way from the web, so the full bf is used, less the
                ' root zone (k - tf) and the whole tw.
                c_t = (S.bf - (S.k - S.tf) - S.tw) / S.tf
                MyCalc.Add_SimpleText("Channel flange C/T= (bf - (k-tf) - tw)/tf = " & Math.Round(c_t, 3))
            Else
                ' Example: bf = 200, k = 30, tf = 15 and tw = 10 give (100 - 15 - 5)/15 = 5.33.
                ' That is below 9.4 with epsilon = 1, so a rolled flange is Class 1.
                c_t = (0.5 * S.bf - (S.k - S.tf) - 0.5 * S.tw) / S.tf
                MyCalc.Add_SimpleText("H Section flange C/T= (0.5 bf - (k-tf) - 0.5 tw)/tf = " & Math.Round(c_t, 3))
            End If


            'Classify
            If c_t > c_t_limit1 And c_t <= c_t_limit2 Then

                ' Is eligible for Class 2 with some stress redistribution

                [myClass] = 2
                MyCalc.Add_SimpleText("Flange C/T between class 1 and 2 limits. Flange classified for compression as Class 2")

            ElseIf c_t > c_t_limit2 And c_t <= c_t_limit3 Then

                ' Is eligible for Class 3 with some buckling

                [myClass] = 3
                MyCalc.Add_SimpleText("Flange C/T between class 2 and 3 limits. Flange classified for compression as Class 3")

            ElseIf c_t > c_t_limit3 Then

                ' Class 4 is reached only when the ratio exceeds the Class 3 limit. Equality stays
                ' at Class 3.
                [myClass] = 4
                MyCalc.Add_SimpleText("Flange C/T greater than class 3 limit. Flange classified for compression as Class 4")

            Else

                MyCalc.Add_SimpleText("Flange C/T smaller than class 1 limit. Flange classified for compression as Class 1")

            End If

            ' Only the integer class is returned. The working is left in MyCalc.
            Return [myClass]

        End Function

#End Region

    End Class
End Module
