' Checks a steel section under axial force combined with moments about both axes. It returns the
' governing interaction ratio and, through the ByRef MX_DES, the x-axis moment that would bring
' that governing ratio to 1 with the axial force and y-moment held fixed. The sign of Cf chooses
' between a compression-or-zero path and a tension path; in the first, MyS.Type and IsClassNo
' choose which interaction formulas apply. Every ratio divides demands by resistances held on MyB
' (Pa, MaX, MaY), and each result is also written to MyCalc as report text. Where ratios are
' compared, MX_Calc is re-solved only when a new ratio exceeds the one already held.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator


        ''' <summary>
        ''' Every ratio sums absolute demand-over-resistance terms, so the signs of MxED and MyED
        ''' never matter, and Cf's sign only picks the branch; of the ByRef arguments, only MX_DES
        ''' is assigned.
        ''' </summary>
        Public Function CSA_S16_19_StressCheck(ByRef MyS As MOD_SteelBeams.SteelBeam, ByRef MyB As MOD_SteelBeams.Beam_Check, ByRef MxED As Double, ByRef MyED As Double, ByRef Cf As Double, ByRef MyL As MOD_Loads.BeamLoad, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef IsClassNo As Integer, ByRef MyI As ProjectInformation, ByRef MX_DES As Double) As Double
            'This function computes the stress check for combined moment and axial
            'Design clause: CSA S16-19 13.8

            Dim RAT_L As Double
            ' RAT_C is the governing ratio that is returned; as a Double local it starts at 0,
            ' which the tension path relies on when it first compares against it.
            Dim RAT_C As Double
            Dim RAT_1 As Double
            Dim RAT_3 As Double
            ' MX_Calc is the x-moment at which the governing sum reaches exactly 1, clamped so it
            ' never goes negative.
            Dim MX_Calc As Double

            ' kLy_ry and wC are used only by the Type 0/3, class 1-2 formula.
            Dim kLy_ry As Double
            Dim wC As Double
            Dim OutLavelText() As String
            Dim FractionText_PREFIX() As String
            Dim FractionText_INPUTS() As String
            Dim FractionText_OUTPUTS() As String
            Dim FractionText_SUPER() As String
            Dim SimpleText_PREFIX() As String
            Dim SimpleText_INPUTS() As String
            Dim SimpleText_OUTPUTS() As String
            Dim SimpleText_SUPER() As String

            '-----------------------------------static compression,zero axial load-----------------------
            If Cf >= 0 Then
                MyCalc.Add_SimpleText("Compute stress check for compression or zero axial")
                ' RAT_1 is the moment-only sum, computed for every type here and used as the
                ' baseline for the class 1-2 checks; Mx/Mrx = 0.5 and My/Mry = 0.4 give 0.9. A
                ' zero MaX or MaY yields infinity or NaN, not an exception.
                RAT_1 = Math.Abs(MxED / MyB.MaX) + Math.Abs(MyED / MyB.MaY)
                ' Solving RAT_1 = 1 for MxED gives this default; My/Mry = 0.4 gives 0.6 MaX, and
                ' My/Mry of 1 or more clamps it to 0.
                MX_Calc = Math.Max(1.0 - Math.Abs(MyED / MyB.MaY), 0.0) * MyB.MaX
                ReDim OutLavelText(1)

                ' Each array gets one slot; only INPUTS and OUTPUTS are filled, so the prefix and
                ' superscript slots are passed on as Nothing.
                ReDim FractionText_INPUTS(0)
                ReDim FractionText_OUTPUTS(0)
                ReDim FractionText_SUPER(0)
                ReDim FractionText_PREFIX(0)
                ReDim SimpleText_INPUTS(0)
                ReDim SimpleText_OUTPUTS(0)
                ReDim SimpleText_SUPER(0)
                ReDim SimpleText_PREFIX(0)
                ReDim FractionText_INPUTS(0)
                ReDim FractionText_OUTPUTS(0)
                ReDim FractionText_SUPER(0)
                ReDim FractionText_PREFIX(0)
                FractionText_INPUTS(0) = "M"
                FractionText_OUTPUTS(0) = "x"
                ReDim SimpleText_INPUTS(0)
                ReDim SimpleText_OUTPUTS(0)
                ReDim SimpleText_SUPER(0)
                ReDim SimpleText_PREFIX(0)
                SimpleText_INPUTS(0) = "M"
                SimpleText_OUTPUTS(0) = "rx"
                ' The first label is M_x over M_rx with no leading operator; the second adds "+"
                ' with M_y over M_ry, and both feed the single RAT_1 report line.
                OutLavelText(0) = MyCalc.Return_FractionGeneric("", "", FractionText_PREFIX, FractionText_INPUTS, FractionText_OUTPUTS, FractionText_SUPER, SimpleText_PREFIX, SimpleText_INPUTS, SimpleText_OUTPUTS, SimpleText_SUPER)
                FractionText_INPUTS(0) = "M"
                FractionText_OUTPUTS(0) = "y"
                ReDim SimpleText_INPUTS(0)
                ReDim SimpleText_OUTPUTS(0)
                ReDim SimpleText_SUPER(0)
                ReDim SimpleText_PREFIX(0)
                SimpleText_INPUTS(0) = "M"
                SimpleText_OUTPUTS(0) = "ry"
                OutLavelText(1) = MyCalc.Return_FractionGeneric("+", "", FractionText_PREFIX, FractionText_INPUTS, FractionText_OUTPUTS, FractionText_SUPER, SimpleText_PREFIX, SimpleText_INPUTS, SimpleText_OUTPUTS, SimpleText_SUPER)
                MyCalc.Add_GenericEquations("Combined stress check RAT", "1", OutLavelText, Math.Round(RAT_1, 3), " for moments only")

                ' Types 0 and 3 share one formula set, 2 uses two checks with swapped weights, 1
                ' combines the moments as a resultant, and 5, 6 and any other value use the plain
                ' linear sum.
                Select Case MyS.Type
                    Case 0, 3
                        Select Case IsClassNo
                            Case 1, 2 ' --------------------------class 1 and 2---------------------------
                                MyCalc.Add_SimpleText("Class 1-2 section 13.8.2")
                                kLy_ry = MyB.Ly * MyB.Ky * MyI.ConvLD / MyS.rY
                                MyCalc.Add_FractionTwoByOne(GREEK_Lamda, "y", "k", "y", "", "L", "y", "", "r", "y", "", Math.Round(kLy_ry, 3), " slenderness ratio")
                                ' wC rises from 0.6 and is capped at 0.85: kLy_ry = 0.5 gives 0.8,
                                ' and any kLy_ry of 0.625 or more gives 0.85.
                                wC = Math.Min(0.6 + 0.4 * kLy_ry, 0.85)
                                ' Example: Cf/Pa = 0.2, Mx/Mrx = 0.5, My/Mry = 0.1, wC = 0.85 give
                                ' RAT_L = 0.2 + 0.425 + 0.085 = 0.71, above RAT_1 = 0.6.
                                RAT_L = Math.Abs(Cf / MyB.Pa) + 0.85 * Math.Abs(MxED / MyB.MaX) + wC * Math.Abs(MyED / MyB.MaY)
                                MyCalc.Add_TwoParameterAdd(GREEK_BETA, "", "0.6 ", "", "0.4 " & GREEK_Lamda, "y", Math.Round(wC, 3), " not greater than 0.85")
                                MyCalc.Add_ThreeFractionsAddSubtract("rat", "2", "", 0, "C", "f", "", "C", "r", "", "+", 0, "0.85 M", "x", "", "M", "rx", "", "+", 0, GREEK_BETA & " M", "y", "", "M", "ry", "", Math.Round(RAT_L, 3), " ")

                                If RAT_L > RAT_1 Then
                                    ' This solves RAT_L = 1 for Mx, dividing by its 0.85 weight;
                                    ' the example gives (1 - 0.085 - 0.2) / 0.85 = 0.841 MaX.
                                    MX_Calc = Math.Max(1.0 - wC * Math.Abs(MyED / MyB.MaY) - Math.Abs(Cf / MyB.Pa), 0.0) * MyB.MaX / 0.85
                                End If

                                RAT_C = Math.Max(RAT_1, RAT_L)
                                MyCalc.Add_TwoParameterMinComma("rat", "", "rat", "1", "rat", "2", Math.Round(RAT_C, 3), "")

                            Case 3, 4
                                MyCalc.Add_SimpleText("Class 3-4 section 13.8.2")
                                ' The class 3-4 sum contains RAT_1's terms plus Cf/Pa, so it can
                                ' never fall below RAT_1, and it sets RAT_C and MX_Calc without a
                                ' comparison.
                                RAT_C = Math.Abs(Cf / MyB.Pa) + Math.Abs(MxED / MyB.MaX) + Math.Abs(MyED / MyB.MaY)
                                MX_Calc = Math.Max(1.0 - Math.Abs(Cf / MyB.Pa) - Math.Abs(MyED / MyB.MaY), 0.0) * MyB.MaX
                                MyCalc.Add_ThreeFractionsAddSubtract("rat", "", "", 0, "C", "f", "", "C", "r", "", "+", 0, "M", "x", "", "M", "rx", "", "+", 0, "M", "y", "", "M", "ry", "", Math.Round(RAT_C, 3), " ")
                            ' Any other class number leaves RAT_C at 0 and MX_Calc at its RAT_1
                            ' value.
                            Case Else
                        End Select
                    Case 2
                        Select Case IsClassNo
                            Case 1, 2 ' --------------------------class 1 and 2---------------------------
                                MyCalc.Add_SimpleText("Class 1-2 section 13.8.2")
                                ' RAT_L and RAT_3 swap the 0.85 and 0.5 weights between the axes.
                                RAT_L = Math.Abs(Cf / MyB.Pa) + 0.85 * Math.Abs(MxED / MyB.MaX) + 0.5 * Math.Abs(MyED / MyB.MaY)
                                MyCalc.Add_ThreeFractionsAddSubtract("rat", "2", "", 0, "C", "f", "", "C", "r", "", "+", 0, "0.85 M", "x", "", "M", "rx", "", "+", 0, "0.5 M", "y", "", "M", "ry", "", Math.Round(RAT_L, 3), " ")

                                RAT_3 = Math.Abs(Cf / MyB.Pa) + 0.5 * Math.Abs(MxED / MyB.MaX) + 0.85 * Math.Abs(MyED / MyB.MaY)
                                MyCalc.Add_ThreeFractionsAddSubtract("rat", "3", "", 0, "C", "f", "", "C", "r", "", "+", 0, "0.5 M", "x", "", "M", "rx", "", "+", 0, "0.85 M", "y", "", "M", "ry", "", Math.Round(RAT_3, 3), " ")
                                Dim ERx As Double
                                ' ERx is solved from whichever check is larger and divided by that
                                ' check's Mx weight; a tie uses RAT_L.
                                If RAT_L >= RAT_3 Then
                                    ERx = Math.Max(1.0 - 0.5 * Math.Abs(MyED / MyB.MaY) - Math.Abs(Cf / MyB.Pa), 0.0) * MyB.MaX / 0.85
                                Else
                                    ERx = Math.Max(1.0 - 0.85 * Math.Abs(MyED / MyB.MaY) - Math.Abs(Cf / MyB.Pa), 0.0) * MyB.MaX / 0.5
                                End If
                                ' Example: Cf/Pa = 0.2, Mx/Mrx = 0.5, My/Mry = 0.4 give RAT_L =
                                ' 0.825 and RAT_3 = 0.79, so RAT_L_B = 0.825.
                                Dim RAT_L_B As Double = Math.Max(RAT_L, RAT_3)

                                MyCalc.Add_TwoParameterMinComma("rat", "a", "rat", "2", "rat", "3", Math.Round(RAT_L_B, 3), "")
                                ' In that example, RAT_1 = 0.9 exceeds 0.825, so ERx is discarded
                                ' and MX_Calc stays 0.6 MaX.
                                If RAT_L_B > RAT_1 Then
                                    MX_Calc = ERx
                                End If
                                ' RAT_C takes the larger of RAT_1 and RAT_L_B. RAT_1 also
                                ' decides which MX_Calc is kept.
                                RAT_C = Math.Max(RAT_1, RAT_L_B)
                                MyCalc.Add_TwoParameterMinComma("rat", "", "rat", "a", "rat", "1", Math.Round(RAT_C, 3), "")

                            Case 3, 4
                                MyCalc.Add_SimpleText("Class 3-4 section 13.8.2")
                                RAT_C = Math.Abs(Cf / MyB.Pa) + Math.Abs(MxED / MyB.MaX) + Math.Abs(MyED / MyB.MaY)
                                MX_Calc = Math.Max(1.0 - Math.Abs(Cf / MyB.Pa) - Math.Abs(MyED / MyB.MaY), 0.0) * MyB.MaX
                                MyCalc.Add_ThreeFractionsAddSubtract("rat", "", "", 0, "C", "f", "", "C", "r", "", "+", 0, "M", "x", "", "M", "rx", "", "+", 0, "M", "y", "", "M", "ry", "", Math.Round(RAT_C, 3), " ")
                            Case Else
                        End Select
                    Case 1
                        Select Case IsClassNo
                            Case 1, 2 ' --------------------------class 1 and 2---------------------------
                                MyCalc.Add_SimpleText("Class 1-2 pipe section")
                                MyCalc.Add_SimpleEqual("M", "comb", "(Mx+My)^0.5", "")
                                ' Both moments form the resultant sqrt(MxED^2 + MyED^2), which is
                                ' divided by MaX alone, so MaY plays no part in RAT_L.
                                RAT_L = Math.Abs(Cf / MyB.Pa) + 0.85 * Math.Sqrt(MxED ^ 2 + MyED ^ 2) / MyB.MaX
                                If RAT_L > RAT_1 Then
                                    ' This inverts RAT_L = 1: the allowed resultant is (1 - Cf/Pa)
                                    ' MaX / 0.85, with MyED removed by Pythagoras. For Cf/Pa =
                                    ' 0.15, MaX = 100 and MyED = 30, it is sqrt(10000 - 900) =
                                    ' 95.4; the inner Max stops a negative root.
                                    MX_Calc = Math.Sqrt(Math.Max((Math.Max(1.0 - Math.Abs(Cf / MyB.Pa), 0.0) * MyB.MaX / 0.85) ^ 2 - MyED ^ 2, 0.0))
                                End If
                                MyCalc.Add_TwoFractionsAddSubtract("rat", "2", "", 0, "C", "f", "", "C", "r", "", "+", 0, "0.85 M", "comb", "", "M", "rx", "", Math.Round(RAT_L, 3), " ")
                                ' RAT_C takes the larger of RAT_1 and RAT_L.
                                RAT_C = Math.Max(RAT_L, RAT_1)
                                MyCalc.Add_TwoParameterMinComma("rat", "", "rat", "1", "rat", "2", Math.Round(RAT_C, 3), "")
                            Case 3, 4
                                MyCalc.Add_SimpleText("Class 3-4 pipe section")
                                RAT_C = Math.Abs(Cf / MyB.Pa) + Math.Abs(MxED / MyB.MaX) + Math.Abs(MyED / MyB.MaY)
                                MX_Calc = Math.Max(1.0 - Math.Abs(Cf / MyB.Pa) - Math.Abs(MyED / MyB.MaY), 0.0) * MyB.MaX
                                MyCalc.Add_ThreeFractionsAddSubtract("rat", "", "", 0, "C", "f", "", "C", "r", "", "+", 0, "M", "x", "", "M", "rx", "", "+", 0, "M", "y", "", "M", "ry", "", Math.Round(RAT_C, 3), " ")
                            Case Else

                        End Select
                    Case 5, 6
                        ' Types 5 and 6 ignore IsClassNo entirely.
                        MyCalc.Add_SimpleText("Solid section always develops plastic properties")
                        RAT_C = Math.Abs(Cf / MyB.Pa) + Math.Abs(MxED / MyB.MaX) + Math.Abs(MyED / MyB.MaY)
                        MX_Calc = Math.Max(1.0 - Math.Abs(Cf / MyB.Pa) - Math.Abs(MyED / MyB.MaY), 0.0) * MyB.MaX
                        MyCalc.Add_ThreeFractionsAddSubtract("rat", "", "", 0, "C", "f", "", "C", "r", "", "+", 0, "M", "x", "", "M", "rx", "", "+", 0, "M", "y", "", "M", "ry", "", Math.Round(RAT_C, 3), " ")
                    Case Else
                        ' Unlisted types use the same sum but write no heading text.
                        RAT_C = Math.Abs(Cf / MyB.Pa) + Math.Abs(MxED / MyB.MaX) + Math.Abs(MyED / MyB.MaY)
                        MX_Calc = Math.Max(1.0 - Math.Abs(Cf / MyB.Pa) - Math.Abs(MyED / MyB.MaY), 0.0) * MyB.MaX
                        MyCalc.Add_ThreeFractionsAddSubtract("rat", "", "", 0, "C", "f", "", "C", "r", "", "+", 0, "M", "x", "", "M", "rx", "", "+", 0, "M", "y", "", "M", "ry", "", Math.Round(RAT_C, 3), " ")
                End Select
            Else
                ' The flag stays True, and the linear sum below is used, unless the section is
                ' Type 0 with IsClassNo of 2 or less.
                Dim IgnoreHighCompression As Boolean = True
                MyCalc.Add_SimpleText("Compute for tension force")
                If MyS.Type = 0 Then
                    If IsClassNo <= 2 Then
                        IgnoreHighCompression = False
                        ' RAT_1 is reused here with My weighted by 0.6 instead of wC.
                        RAT_1 = Math.Abs(Cf / MyB.Pa) + 0.85 * Math.Abs(MxED / MyB.MaX) + 0.6 * Math.Abs(MyED / MyB.MaY)
                        ' RAT_C is still 0 here, so this runs whenever RAT_1 is positive.
                        If RAT_1 > RAT_C Then
                            MX_Calc = Math.Max(1.0 - 0.6 * Math.Abs(MyED / MyB.MaY) - Math.Abs(Cf / MyB.Pa), 0.0) * MyB.MaX / 0.85
                        End If
                        RAT_C = Math.Max(RAT_1, RAT_C)
                    End If
                End If
                If IgnoreHighCompression Then
                    RAT_C = Math.Abs(Cf / MyB.Pa) + Math.Abs(MxED / MyB.MaX) + Math.Abs(MyED / MyB.MaY)
                    MX_Calc = Math.Max(1.0 - Math.Abs(MyED / MyB.MaY) - Math.Abs(Cf / MyB.Pa), 0.0) * MyB.MaX
                End If

                Dim SX_Calc As Double = MyS.Sxx
                ' SX_Calc switches from Sxx to Zxx for IsClassNo of 2 or less.
                If IsClassNo <= 2 Then SX_Calc = MyS.Zxx
                ' The axial force is turned into an x-moment term, |Cf| SX_Calc / A over |MaX
                ' MyI.ConvLD|. If that term is 0.2, with Mx/Mrx = 0.5 and My/Mry = 0.1, then RAT_L
                ' = 0.8.
                RAT_L = Math.Abs(MxED / MyB.MaX) + Math.Abs(MyED / MyB.MaY) + Math.Abs(Cf) * SX_Calc / Math.Abs(MyB.MaX * MyI.ConvLD * MyS.A)
                If RAT_L > RAT_C Then
                    ' Solving this check for Mx in that example gives (1 - 0.1 - 0.2) MaX = 0.7
                    ' MaX.
                    MX_Calc = Math.Max(1.0 - Math.Abs(MyED / MyB.MaY) - Math.Abs(Cf) * SX_Calc / Math.Abs(MyB.MaX * MyI.ConvLD * MyS.A), 0.0) * MyB.MaX
                End If
                RAT_C = Math.Max(RAT_C, RAT_L)
            End If

            ' MX_DES is written only here, after every branch, so it takes the value left by the
            ' governing check.
            MX_DES = MX_Calc
            Return RAT_C
        End Function

    End Class
End Module
