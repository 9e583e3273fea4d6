' Works out the Eurocode class (1 to 4) of a steel web under combined axial force and biaxial
' bending, and writes each intermediate step as a formatted line into the calculation report. The
' ratio T/tw is compared against three limits: the first two come from the clamped ratio alpha,
' the third from the stress ratio psi built from four edge stresses. Epsilon feeds all three
' limits, so the 235 reference and Fy must be scaled before any limit is computed. Importing
' System.Math lets Max and Min be called unqualified.
Imports System.Math

Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator


#Region "Field 5.6: Classification"


#Region "Field 5.6.2(2): Webs subject to bending and compression"
        ''' <summary>
        ''' Classifies webs subject to bending and compression
        ''' </summary>
        ''' <param name="S">This is the steel section</param>
        ''' <param name="Fy">Yield strength</param>
        ''' <param name="MyU">Unit number : 1: MPa (N/mm2), 2: kN/cm2</param>
        ''' <param name="Ned">Design value of the compression force</param>
        ''' <param name="MyI">This is the main Project Information class</param>
        ''' <param name="L">These are the loads used: Mx and Myy needed</param>
        ''' <param name="MyCalc">This is the class information used to add the report text for Calculations</param>
        ''' <returns>Returns the class of the web [1-4]</returns>
        ''' <remarks>EN1993-1-1:2005 Cl 5.5.2 (EXP. 5.3)</remarks>
        Private Function EC3_Classify_WebClass_CompressionAndBending(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef Ned As Double, ByRef MyI As ProjectInformation, ByRef L As BeamLoad,
                                                                     ByRef MyCalc As MyXML_Result) As Integer


            ' Reference yield strength for epsilon; left at 235 when MyU is 2, otherwise rescaled
            ' below by the ratio of two UnitConvert factors.
            Dim db_ep As Double = 235
            ' Starts at Class 1 so that the final Else branch, which only reports, returns 1.
            Dim Wc As Integer = 1
            Dim epsilon As Double
            Dim mcRatio As Double
            Dim mcLim1 As Double
            Dim mcLim2 As Double
            Dim mcLim3 As Double
            Dim alfa As Double
            Dim psi As Double
            Dim mxxT As Double
            Dim Mc_yy As Double
            Dim unitFactor As Double = 1
            ' Copy of Fy used as the denominator of psi; converted by ConvFY only when MyU is not
            ' 2, whereas alpha applies ConvFY to Fy directly in every case.
            Dim ribnikFy As Double = Fy
            Dim sigx As Double
            Dim sigy1 As Double
            Dim sigy2 As Double
            Dim sigy As Double

            'Classsification Limits Table 5.2

            mcRatio = S.T / S.tw

            With MyCalc
                .Add_TwoParameterFractionExtended("T/tw = C/t =", "", "T", "", "", "t", "w", "", Math.Round(mcRatio, 3), " ", Math.Round(S.T, MyI.RoundDX),
                                                  1, 1, Math.Round(S.tw, MyI.RoundDX))

            End With


            If MyU <> 2 Then

                db_ep = db_ep * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
                unitFactor = MyI.ConvLD
                ribnikFy = Fy * MyI.ConvFY
            End If

            ' The factor applied to Mx and Myy is ConvLD whichever branch was taken above.
            unitFactor = MyI.ConvLD

            ' Fy must be positive here. For example db_ep = 235 and Fy = 355 give sqrt(0.662),
            ' about 0.814.
            epsilon = Math.Sqrt(db_ep / Fy)

            With MyCalc

                .Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "235 MPa", "", "", "F", "y", "", Math.Round(epsilon, 3), " ", Math.Round(db_ep, 3), 0, 0, Math.Round(Fy, 3), 1)

            End With

            ' Fraction of the web depth T in compression: half the section depth plus the extra
            ' depth taken by the axial force spread over tw, minus k, all divided by T. For
            ' example D = 300, k = 30, T = 240 and Ned = 0 give (150 - 30) / 240 = 0.5. T, tw and
            ' Fy must be non-zero.
            alfa = 1 / S.T * (S.D * 0.5 + 0.5 * Ned / (S.tw * Fy * MyI.ConvFY) - S.k)

            With MyCalc
                .Add_TwoParametersFractionTimesParameterMinusFractionMinusParameter(GREEK_ALPHA, "", 0,
                                                                                    "1", "", "", "T", "", "", 0, "0.5 D", "", "", "0.5 N", "ed", "", "t", "w",
                                                                                    "", "f", "y", "",
                                                                                    "-K", "", Math.Round(alfa, 3), " ")
            End With

            ' Clamped to the range 0 to 1; a negative Ned or a large k can push the raw value
            ' below 0, and a large Ned can push it above 1.
            mxxT = Max(Min(alfa, 1), 0)

            With MyCalc
                .Add_SimpleText(GREEK_ALPHA & " between 0 And 1, " & GREEK_ALPHA & " = " & Math.Round(mxxT, 3))

            End With

            With MyCalc
                .Add_SimpleText("Calculate elastic stresses at section edges:")

            End With


            ' Each edge stress adds the axial stress to the two bending stresses with the sign
            ' pattern given in its report label, so the four combinations cover every corner. A,
            ' Sxx and Syy must be non-zero.
            sigx = Ned / S.A + L.Mx * unitFactor / S.Sxx + L.Myy * unitFactor / S.Syy


            With MyCalc
                .Add_ThreeFractionsAddSubtract(GREEK_Sigma, "bot.right", "+", 0, "N", "ed", "", "A", "st", "", "+", "0", "M", "y", "", "W", "el.y",
                                               "", "+", "0", "M", "z", "", "W", "el.z ", "", Math.Round(sigx, 3), MyI.UnitF & "/" & MyI.UnitD & "2")
            End With

            sigy1 = Ned / S.A + L.Mx * unitFactor / S.Sxx - L.Myy * unitFactor / S.Syy

            With MyCalc
                .Add_ThreeFractionsAddSubtract(GREEK_Sigma, "bot.left", "+", 0, "N", "ed", "", "A", "st", "", "+", "0", "M", "y", "", "W", "el.y",
                                               "", "-", "0", "M", "z", "", "W", "el.z ", "", Math.Round(sigy1, 3), MyI.UnitF & "/" & MyI.UnitD & "2")
            End With

            sigy2 = Ned / S.A - L.Mx * unitFactor / S.Sxx + L.Myy * unitFactor / S.Syy

            With MyCalc
                .Add_ThreeFractionsAddSubtract(GREEK_Sigma, "top.right", "+", 0, "N", "ed", "", "A", "st", "", "-", "0", "M", "y", "", "W", "el.y",
                                               "", "+", "0", "M", "z", "", "W", "el.z ", "", Math.Round(sigy2, 3), MyI.UnitF & "/" & MyI.UnitD & "2")
            End With

            sigy = Ned / S.A - L.Mx * unitFactor / S.Sxx - L.Myy * unitFactor / S.Syy

            With MyCalc
                .Add_ThreeFractionsAddSubtract(GREEK_Sigma, "top.left", "+", 0, "N", "ed", "", "A", "st", "", "-", "0", "M", "y", "", "W", "el.y",
                                               "", "-", "0", "M", "z", "", "W", "el.z ", "", Math.Round(sigy, 3), MyI.UnitF & "/" & MyI.UnitD & "2")
            End With

            ' Picks the most negative of the four edge stresses, or 0 when none is negative, so
            ' psi below is never positive.
            Mc_yy = Min(Min(Min(sigy1, sigx), Min(sigy, sigy2)), 0)

            If mxxT > 0.5 Then

                With MyCalc
                    .Add_SimpleText(GREEK_ALPHA & " greater than 0.5 thus classification limits:")
                End With

                ' The 13 alpha - 1 denominator stays above 5.5 in this branch. At alpha = 1 the
                ' limits are 33 epsilon and 38 epsilon; as alpha approaches 0.5 they tend to 72
                ' epsilon and about 82.9 epsilon, close to what the other branch gives at alpha =
                ' 0.5.
                mcLim1 = 396 * epsilon / (13 * mxxT - 1)

                mcLim2 = 456 * epsilon / (13 * mxxT - 1)

                With MyCalc
                    .Add_FractionOneByTwoExtended("Limit Class 1: LIM", "1", "396 " & GREEK_Epsilon, "", "", "13 " & GREEK_ALPHA, "", "", "-1", "", "",
                                                  Math.Round(mcLim1, 3), ", Class 1 webs bending/compression", Math.Round(396 * epsilon, 4), 0, 0, Math.Round(13 * mxxT, 4), 0, -1)
                End With

                With MyCalc
                    .Add_FractionOneByTwoExtended("Limit Class 2: LIM", "2", "456 " & GREEK_Epsilon, "", "", "13 " & GREEK_ALPHA, "", "", "-1", "", "",
                                                  Math.Round(mcLim2, 3), ", Class 2 webs bending/compression", Math.Round(456 * epsilon, 4), 0, 0, Math.Round(13 * mxxT, 4), 0, -1)
                End With


            Else
                With MyCalc
                    .Add_SimpleText(GREEK_ALPHA & " 0.5 or smaller thus classification limits:")
                End With

                ' When alpha is 0, these limits become infinite, so the web stays Class 1 or 2.
                mcLim1 = 36 * epsilon / mxxT

                ' At alpha = 0.5 these give 72 epsilon and 83 epsilon; smaller alpha raises both
                ' limits.
                mcLim2 = 41.5 * epsilon / mxxT

                With MyCalc
                    .Add_TwoParameterFractionExtended("Limit Class 1: LIM", "1", "36 " & GREEK_Epsilon, "", "", GREEK_ALPHA, "", "",
                                                  Math.Round(mcLim1, 3), ", Class 1 webs bending/compression", Math.Round(36 * epsilon, 4), 0, 0, Math.Round(mxxT, 4))
                End With

                With MyCalc
                    .Add_TwoParameterFractionExtended("Limit Class 2: LIM", "2", "41.5 " & GREEK_Epsilon, "", "", GREEK_ALPHA, "", "",
                                                  Math.Round(mcLim2, 3), ", Class 2 webs bending/compression", Math.Round(41.5 * epsilon, 4), 0, 0, Math.Round(mxxT, 4))
                End With

            End If

            ' Ratio of the most negative edge stress to the converted yield strength, so psi is at
            ' or below 0; for example a stress of -100 against 355 gives psi of about -0.282.
            psi = Mc_yy / ribnikFy

            With MyCalc
                .Add_TwoParameterFractionExtended(GREEK_PSI, "", GREEK_Sigma, "max.Tension", "", "f", "y", "", Math.Round(psi, 3), " ", Math.Round(Mc_yy, 3), 0, 0, Math.Round(ribnikFy, 3))
            End With


            ' This formula is used when psi is above -1, so its denominator stays above 0.34. With
            ' psi = 0 it gives 42 epsilon / 0.67 = 62.7 epsilon.
            If psi > -1 Then
                mcLim3 = 42 * epsilon / (0.67 + 0.33 * psi)

                With MyCalc
                    .Add_TwoParameterFraction("Limit Class 3: LIM", "3", "42 " & GREEK_Epsilon, "", "0.67 + 0.33 " & GREEK_PSI, "", Math.Round(mcLim3, 3), ", Class 3 webs/bending compression")
                End With

            Else
                ' Reached when psi is -1 or lower; at psi = -1 this gives 62 epsilon × 2 × 1 = 124
                ' epsilon, just above the 123.5 epsilon that the other formula approaches.
                ' Math.Abs keeps the square root real for the negative psi.
                mcLim3 = 62 * epsilon * (1 - psi) * Math.Sqrt(Math.Abs(psi))

                With MyCalc
                    .Add_ParameterMultiplyParenthesesTwoParametersTimesLastParameterPower("Limit Class 3: LIM", "3", "62 " & GREEK_Epsilon, "", "1", "", GREEK_PSI, "", "|" & GREEK_PSI & "|", "", "0.5", Math.Round(mcLim3, 3), "Class 3 webs/bending compression")
                End With

            End If


            ' The checks run in order, so a ratio above LIM1 but not above LIM2 is Class 2 even if
            ' LIM3 is lower than LIM2, and a ratio above LIM2 reaches Class 4 whenever it also
            ' exceeds LIM3. The non-short-circuit And evaluates both comparisons, which has no
            ' side effects here.
            If mcRatio > mcLim1 And mcRatio <= mcLim2 Then
                Wc = 2
                With MyCalc
                    .Add_SimpleText("T/tw between Web class 1 and 2 limits. Web classified as Class 2")
                End With
            ElseIf mcRatio > mcLim2 And mcRatio <= mcLim3 Then
                Wc = 3
                With MyCalc
                    .Add_SimpleText("T/tw between Web class 2 and 3 limits. Web classified as Class 3")
                End With
            ElseIf mcRatio > mcLim3 Then
                Wc = 4
                With MyCalc
                    .Add_SimpleText("T/tw greater than Web class 3 limit. Web classified as Class 4")
                End With
            Else
                ' Also reached when the ratio equals LIM1 exactly or LIM1 is infinite.
                With MyCalc
                    .Add_SimpleText("T/tw smaller than Web Class 1 limit. Web classified as Class 1")
                End With
            End If

            ' Only the class number is returned; every explanation has already been appended to
            ' MyCalc.
            Return Wc

        End Function
#End Region


#End Region


#Region "Field 6.2: Bending member LTB"


#End Region


    End Class


End Module
