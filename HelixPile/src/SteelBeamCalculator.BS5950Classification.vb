' Classifies the elements of a steel cross-section into classes 1 to 4 for the BS5950 checks. Each
' function compares one width-to-thickness ratio of section S against limits scaled by epsilon,
' which comes from the yield strength Fy. Every function follows the same order. It rescales the
' 275 reference stress into unit system MyU, forms epsilon, computes the limits, computes the
' ratio and picks the class. It appends each of those steps to the MyCalc report in that order
' before returning the class. The functions share no state, and although every argument is ByRef,
' none of them is reassigned, so callers' values are left unchanged.
Partial Module MOD_SteelBeamCalculator
Partial Public Class SteelBeamCalculator

#Region "Classification"

    ''' <summary>
    ''' Classifies an I-section web by T/tw against 80, 100 and 120 epsilon and returns 1 to 4.
    ''' Example with Fy = 355 MPa: epsilon = sqrt(275/355) = 0.880, so the limits are 70.4, 88.0 and
    ''' 105.6. A web with T/tw = 75 is above the first limit and at or below the second, which gives
    ''' class 2.
    ''' </summary>
    Private Function BS5950_Classify_WebClass(ByRef S As MOD_SteelBeams.SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Integer
        '
        Dim LIM1_WebClass12 As Double
        Dim LIM2_WebClass23 As Double
        Dim LIM3_WebClass34 As Double
        ' If S.tw is 0 and T is positive, the Double division gives infinity and the web falls
        ' into class 4. If both are 0 the ratio is NaN, every comparison below is false, and the
        ' initial class 1 is returned.
        Dim Q_Webslenderness As Double
        Dim F_275 As Double = 275
        Dim Epsilon As Double
        ' Starts at class 1, which only the final Else leaves unchanged.
        Dim WebClass As Integer = 1
        '
        If MyU <> 2 Then
            ' Rescales 275 by UnitConvert(1).fc over UnitConvert(MyU - 1).fc, so the ratio with Fy
            ' below is formed in the same unit system. When MyU is 2 both indices are 1 and the
            ' ratio would be exactly 1, so skipping it changes nothing. MyU must keep MyU - 1 a
            ' valid index into UnitConvert.
            F_275 = F_275 * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
        End If
        '
        Epsilon = Math.Sqrt(F_275 / Fy)
        '
        Call MyCalc.Add_TwoParameterFractionExtendedWithRoot(Mod_Math.GREEK_Epsilon, "", "275 MPa", "", "", "F", "y", "", Math.Round(Epsilon, 3), " ", Math.Round(F_275, 3), 0.0, 0.0, Math.Round(Fy, 3), 1)
        '
        LIM1_WebClass12 = 80 * Epsilon
        LIM2_WebClass23 = 100 * Epsilon
        LIM3_WebClass34 = 120 * Epsilon
        '
        Call MyCalc.Add_TwoParameterMultiply("Web class 1 limit, LIM", "1", "80", "", Mod_Math.GREEK_Epsilon, "", Math.Round(LIM1_WebClass12, 3), ", Table 11")
        Call MyCalc.Add_TwoParameterMultiply("Web class 2 limit, LIM", "2", "100", "", Mod_Math.GREEK_Epsilon, "", Math.Round(LIM2_WebClass23, 3), ", Table 11")
        Call MyCalc.Add_TwoParameterMultiply("Web class 3 limit, LIM", "3", "120", "", Mod_Math.GREEK_Epsilon, "", Math.Round(LIM3_WebClass34, 3), ", Table 11")

        '
        ' Q to be compared with WebClass
        Q_Webslenderness = S.T / S.tw
        '
        Call MyCalc.Add_TwoParameterFractionExtended("T/tw = C/t =", "", "T", "", "", "t", "w", "", Math.Round(Q_Webslenderness, 3), " ", Math.Round(S.T, MyI.RoundDX), 1.0, 1.0, Math.Round(S.tw, MyI.RoundDX))

        ' Each band is open at its lower limit and closed at its upper one, so a ratio exactly
        ' equal to a limit takes the lower class.
        If Q_Webslenderness > LIM1_WebClass12 And Q_Webslenderness <= LIM2_WebClass23 Then
            WebClass = 2
            Call MyCalc.Add_SimpleText("T/tw between Web class 1 and 2 limits. Web classified as Class 2")
        ElseIf Q_Webslenderness > LIM2_WebClass23 And Q_Webslenderness <= LIM3_WebClass34 Then
            WebClass = 3
            Call MyCalc.Add_SimpleText("T/tw between Web class 2 and 3 limits. Web classified as Class 3")
        ElseIf Q_Webslenderness > LIM3_WebClass34 Then
            WebClass = 4
            Call MyCalc.Add_SimpleText("T/tw greater than Web class 3 limit. Web classified as Class 4")
        Else
            ' Reached for any ratio at or below LIM1, and also for a NaN ratio, leaving the
            ' initial class 1.
            Call MyCalc.Add_SimpleText("T/tw smaller than Web Class 1 limit. Web classified as Class 1")
        End If
        '
        Return WebClass
        '
    End Function
    ''' <summary>
    ''' Classifies a flange by half the flange width over its thickness. The limit set is chosen
    ''' with IsInternalElement taking precedence over IsWelded: internal elements use 28, 32 and 40
    ''' epsilon, welded ones use 8, 9 and 13, and all others use 9, 10 and 15. Example, neither flag
    ''' set, Fy = 355 MPa: the limits are 7.92, 8.80 and 13.2. With bf = 200 and tf = 12 the ratio
    ''' is 100/12 = 8.33, which gives class 2.
    ''' </summary>
    Private Function BS5950_Classify_FlangeClass(ByRef S As MOD_SteelBeams.SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef IsInternalElement As Boolean, ByRef IsWelded As Boolean) As Integer
        '
        Dim LIM1_WebClass12 As Double
        Dim LIM2_WebClass23 As Double
        Dim LIM3_WebClass34 As Double
        ' Uses half of S.bf, so a 200 flange contributes 100 to the ratio. The report prints the
        ' same half width so the shown fraction matches the value tested.
        Dim Q_Flangeslenderness As Double
        Dim F_275 As Double = 275
        Dim Epsilon As Double
        Dim WebClass As Integer = 1
        '
        If MyU <> 2 Then
            F_275 = F_275 * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
        End If
        '
        Epsilon = Math.Sqrt(F_275 / Fy)
        '
        Call MyCalc.Add_TwoParameterFractionExtendedWithRoot(Mod_Math.GREEK_Epsilon, "", "275 MPa", "", "", "F", "y", "", Math.Round(Epsilon, 3), " ", Math.Round(F_275, 3), 0.0, 0.0, Math.Round(Fy, 3), 1)
        '
        If IsInternalElement = True Then
            ' This branch wins even when IsWelded is also True.
            LIM1_WebClass12 = 28 * Epsilon
            LIM2_WebClass23 = 32 * Epsilon
            LIM3_WebClass34 = 40 * Epsilon
        ElseIf IsWelded = True Then
            LIM1_WebClass12 = 8 * Epsilon
            LIM2_WebClass23 = 9 * Epsilon
            LIM3_WebClass34 = 13 * Epsilon
        Else
            ' Used when the element is neither internal nor welded.
            LIM1_WebClass12 = 9 * Epsilon
            LIM2_WebClass23 = 10 * Epsilon
            LIM3_WebClass34 = 15 * Epsilon
        End If
        '
        Call MyCalc.Add_TwoParameterMultiply("Flange class 1 limit, LIM", "1", If(IsInternalElement, "28", If(IsWelded, "8", "9")), "", Mod_Math.GREEK_Epsilon, "", Math.Round(LIM1_WebClass12, 3), ", Table 11")
        Call MyCalc.Add_TwoParameterMultiply("Flange class 2 limit, LIM", "2", If(IsInternalElement, "32", If(IsWelded, "9", "10")), "", Mod_Math.GREEK_Epsilon, "", Math.Round(LIM2_WebClass23, 3), ", Table 11")
        Call MyCalc.Add_TwoParameterMultiply("Flange class 3 limit, LIM", "3", If(IsInternalElement, "40", If(IsWelded, "13", "15")), "", Mod_Math.GREEK_Epsilon, "", Math.Round(LIM3_WebClass34, 3), ", Table 11")

        '
        ' Q to be compared with WebClass
        Q_Flangeslenderness = 0.5 * S.bf / S.tf
        '
        Call MyCalc.Add_TwoParameterFractionExtended("b/T = 0.5 bf/tf", "", "0.5 b", "f", "", "t", "f", "", Math.Round(Q_Flangeslenderness, 3), " ", Math.Round(0.5 * S.bf, MyI.RoundDX), 1.0, 1.0, Math.Round(S.tf, MyI.RoundDX))

        ' Same banding as the web routine: a ratio on a limit takes the lower class, and a ratio
        ' at or below LIM1 keeps the initial class 1.
        If Q_Flangeslenderness > LIM1_WebClass12 And Q_Flangeslenderness <= LIM2_WebClass23 Then
            WebClass = 2
            Call MyCalc.Add_SimpleText("b/T between flange class 1 and 2 limits. Flange classified as Class 2")
        ElseIf Q_Flangeslenderness > LIM2_WebClass23 And Q_Flangeslenderness <= LIM3_WebClass34 Then
            WebClass = 3
            Call MyCalc.Add_SimpleText("b/T between flange class 2 and 3 limits. Flange classified as Class 3")
        ElseIf Q_Flangeslenderness > LIM3_WebClass34 Then
            WebClass = 4
            Call MyCalc.Add_SimpleText("b/T greater than flange class 3 limit. Flange classified as Class 4")
        Else
            Call MyCalc.Add_SimpleText("b/T smaller than flange Class 1 limit. Flange classified as Class 1")
        End If
        '
        Return WebClass
        '
    End Function
    ''' <summary>
    ''' Returns only class 3 or 4, because a single 40 epsilon limit is tested and both branches
    ''' overwrite the initial value. With MyU = 2 and Fy = 275, epsilon is 1 and the limit is 40, so
    ''' a ratio of 45 gives class 4 and 35 gives class 3.
    ''' </summary>
    Private Function BS5950_Classify_ChannelClass(ByRef S As MOD_SteelBeams.SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Integer
        '
        Dim LIM3_WebClass34 As Double
        ' Set to 1 below, but every path through the final If replaces it with 3 or 4.
        Dim WebClass As Integer
        Dim F_275 As Double = 275
        Dim Epsilon As Double
        '
        Dim Q_Flangeslenderness As Double
        Dim Q_Webslenderness As Double
        Dim Q_Pressureslenderness As Double
        '
        WebClass = 1
        If MyU <> 2 Then
            F_275 = F_275 * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
        End If
        '
        Epsilon = Math.Sqrt(F_275 / Fy)
        '
        Call MyCalc.Add_TwoParameterFractionExtendedWithRoot(Mod_Math.GREEK_Epsilon, "", "275 MPa", "", "", "F", "y", "", Math.Round(Epsilon, 3), " ", Math.Round(F_275, 3), 0.0, 0.0, Math.Round(Fy, 3), 1)
        '
        LIM3_WebClass34 = 40 * Epsilon
        '
        Call MyCalc.Add_TwoParameterMultiply("Channel class 3 combined limit, LIM", "3", "40", "", Mod_Math.GREEK_Epsilon, "", Math.Round(LIM3_WebClass34, 3), ", Table 11")

        ' Q to be compared with WebClass
        Q_Flangeslenderness = S.T / S.tw
        '
        Call MyCalc.Add_TwoParameterFractionExtended("b/t", "", "B", "f", "", "t", "f", "", Math.Round(Q_Flangeslenderness, 3), " ", Math.Round(S.bf, MyI.RoundDX), 1.0, 1.0, Math.Round(S.tf, MyI.RoundDX))

        'Web Class
        Q_Webslenderness = S.T / S.tw
        '
        Call MyCalc.Add_TwoParameterFractionExtended("d/t = T/tw", "", "T", "", "", "t", "w", "", Math.Round(Q_Webslenderness, 3), " ", Math.Round(S.T, MyI.RoundDX), 1.0, 1.0, Math.Round(S.tw, MyI.RoundDX))


        'Compound Stress
        Q_Pressureslenderness = (S.T + S.bf) / S.tw
        '
        Call MyCalc.Add_TwoParameterFractionExtended("(b+T)/tw", "", "T", "", "", "t", "w", "", Math.Round(Q_Pressureslenderness, 3), " ", Math.Round(S.T, MyI.RoundDX), 1.0, 1.0, Math.Round(S.tw, MyI.RoundDX))

        '
        If Q_Flangeslenderness > LIM3_WebClass34 Then
            ' Strictly above LIM3 gives class 4; a ratio equal to the limit or below it gives
            ' class 3.
            WebClass = 4
            Call MyCalc.Add_SimpleText("T/tw greater than Web class 3 limit. Web classified as Class 4")
        Else
            WebClass = 3
            Call MyCalc.Add_SimpleText("Section classified as Class 3")
        End If
        '
        Return WebClass
        '
    End Function
    ''' <summary>
    ''' Classifies a circular hollow section in bending by D/tP. Here Epsilon holds 275/Fy without
    ''' the square root, which is epsilon squared, so 40, 50 and 140 are multiplied by epsilon
    ''' squared. The report shows the rooted value. Example, Fy = 355 MPa: epsilon squared = 0.775
    ''' and the limits are 31.0, 38.7 and 108.4. With D = 168.3 and tP = 5 the ratio is 33.7, which
    ''' gives class 2.
    ''' </summary>
    Private Function BS5950_Classify_PipeBending(ByRef S As MOD_SteelBeams.SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Integer
        '
        Dim LIM1_PipeClass12 As Double
        Dim LIM2_PipeClass23 As Double
        Dim LIM3_PipeClass34 As Double
        Dim Q_Flangeslenderness As Double
        Dim F_275 As Double = 275
        Dim Epsilon As Double
        Dim PipeClass As Integer = 1
        '
        If MyU <> 2 Then
            ' Same rescaling of 275 as in the other routines; the factor is 1 when MyU is 2.
            F_275 = F_275 * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
        End If
        '
        Epsilon = F_275 / Fy
        '
        Call MyCalc.Add_TwoParameterFractionExtendedWithRoot(Mod_Math.GREEK_Epsilon, "", "275 MPa", "", "", "F", "y", "", Math.Round(Math.Sqrt(Epsilon), 3), " ", Math.Round(F_275, 3), 0.0, 0.0, Math.Round(Fy, 3), 1)
        '
        LIM1_PipeClass12 = 40 * Epsilon
        LIM2_PipeClass23 = 50 * Epsilon
        LIM3_PipeClass34 = 140 * Epsilon
        '
        Call MyCalc.Add_TwoParameterLastParenthesesPower("Pipe limit class 1 LIM", "1", "40", "", Mod_Math.GREEK_Epsilon, "", "2", Math.Round(LIM1_PipeClass12, 3), "")
        Call MyCalc.Add_TwoParameterLastParenthesesPower("Pipe limit class 2 LIM", "2", "50", "", Mod_Math.GREEK_Epsilon, "", "2", Math.Round(LIM2_PipeClass23, 3), "")
        Call MyCalc.Add_TwoParameterLastParenthesesPower("Pipe limit class 3 LIM", "3", "140", "", Mod_Math.GREEK_Epsilon, "", "2", Math.Round(LIM3_PipeClass34, 3), "")
        '
        ' Q to be compared with WebClass
        Q_Flangeslenderness = S.D / S.tP
        '
        Call MyCalc.Add_TwoParameterFractionExtended("D/tp = C/T", "", "D", "", "", "t", "p", "", Math.Round(Q_Flangeslenderness, MyI.RoundDX), " ", Math.Round(S.D, MyI.RoundDX), 0.0, 0.0, Math.Round(S.tP, MyI.RoundDX))
        '
        If Q_Flangeslenderness > LIM1_PipeClass12 And Q_Flangeslenderness <= LIM2_PipeClass23 Then
            ' Reached when D/tP is above LIM1 and at most LIM2. Equality with a limit falls to the
            ' lower class, and a ratio at or below LIM1 ends in the Else with class 1.
            PipeClass = 2
            Call MyCalc.Add_SimpleText("C/T for pipe between class 1 and 2 limits. Pipe section classified as Class 2")
        ElseIf Q_Flangeslenderness > LIM2_PipeClass23 And Q_Flangeslenderness <= LIM3_PipeClass34 Then
            PipeClass = 3
            Call MyCalc.Add_SimpleText("Pipe C/T between class 2 and 3 limits. Pipe secction classified as Class 3.")
        ElseIf Q_Flangeslenderness > LIM3_PipeClass34 Then
            PipeClass = 4
            Call MyCalc.Add_SimpleText("Pipe C/T greater than class 3 limit. Pipe section classified as Class 4")
        Else
            Call MyCalc.Add_SimpleText("Pipe C/T smaller than class 1 limit. Pipe section classified as Class 1")
        End If
        '
        Return PipeClass
        '
    End Function
    ''' <summary>
    ''' Classifies a circular hollow section in compression against a single limit of 80 epsilon
    ''' squared and returns only 3 or 4. As in the bending routine, Epsilon holds 275/Fy without the
    ''' root. Example, Fy = 355 MPa: 80 × 0.775 = 62.0, so 168.3/5 = 33.7 gives class 3 and
    ''' 168.3/2.5 = 67.3 gives class 4.
    ''' </summary>
    Private Function BS5950_Classify_PipeCompression(ByRef S As MOD_SteelBeams.SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Integer
        '
        Dim LIM3_PipeClass34 As Double
        Dim Q_Flangeslenderness As Double
        Dim F_275 As Double = 275
        Dim Epsilon As Double
        Dim PipeClass As Integer = 1
        '
        If MyU <> 2 Then
            F_275 = F_275 * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
        End If
        '
        Epsilon = F_275 / Fy
        '
        Call MyCalc.Add_TwoParameterFractionExtendedWithRoot(Mod_Math.GREEK_Epsilon, "", "275 MPa", "", "", "F", "y", "", Math.Round(Math.Sqrt(Epsilon), 3), " ", Math.Round(F_275, 3), 0.0, 0.0, Math.Round(Fy, 3), 1)
        '
        LIM3_PipeClass34 = 80 * Epsilon

        ' The "2" power in the printed formula reflects the squared epsilon already in
        ' LIM3_PipeClass34.
        Call MyCalc.Add_TwoParameterLastParenthesesPower("Pipe compression limit class 3 LIM", "3", "80", "", Mod_Math.GREEK_Epsilon, "", "2", Math.Round(LIM3_PipeClass34, 3), "")
        ' Q to be compared with WebClass
        Q_Flangeslenderness = S.D / S.tP
        '
        Call MyCalc.Add_TwoParameterFractionExtended("D/tp", "", "D", "", "", "t", "p", "", Math.Round(Q_Flangeslenderness, MyI.RoundDX), " ", Math.Round(S.D, MyI.RoundDX), 0.0, 0.0, Math.Round(S.tP, MyI.RoundDX))
        '
        If Q_Flangeslenderness > LIM3_PipeClass34 Then
            ' Only a ratio strictly above the limit gives class 4. Any other ratio, including a
            ' NaN one, gives class 3, because the Else overwrites the initial 1.
            PipeClass = 4
            Call MyCalc.Add_SimpleText("Pipe D/t greater than class 3 limit. Pipe section classified as Class 4")
        Else
            PipeClass = 3
            Call MyCalc.Add_SimpleText("Pipe D/t smaller than class 3 limits. Pipe secction classified as Class 3.")
        End If
        '
        Return PipeClass
        '
    End Function
    ''' <summary>
    ''' Classifies a rectangular hollow section web by T/tw. IsColdFormed picks the limits: 56, 70
    ''' and 105 epsilon when cold-formed, or 64, 80 and 120 epsilon otherwise, with the report
    ''' tagged CF or HF to match. Example, Fy = 355 MPa: the cold-formed limits are 49.3, 61.6 and
    ''' 92.4, and the others are 56.3, 70.4 and 105.6. T/tw = 65 therefore gives class 3 when
    ''' cold-formed and class 2 otherwise.
    ''' </summary>
    Private Function BS5950_Classify_RHS_WebClass(ByRef S As MOD_SteelBeams.SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef IsColdFormed As Boolean) As Integer
        '
        Dim LIM1_WebClass12 As Double
        Dim LIM2_WebClass23 As Double
        Dim LIM3_WebClass34 As Double
        Dim Q_Webslenderness As Double
        Dim F_275 As Double = 275
        Dim Epsilon As Double
        Dim WebClass As Integer = 1
        '
        If MyU <> 2 Then
            ' Same unit rescaling of 275; the factor is 1 when MyU is 2.
            F_275 = F_275 * UnitConvert(1).fc / UnitConvert(MyU - 1).fc
        End If
        '
        Epsilon = Math.Sqrt(F_275 / Fy)
        '
        Call MyCalc.Add_TwoParameterFractionExtendedWithRoot(Mod_Math.GREEK_Epsilon, "", "275 MPa", "", "", "F", "y", "", Math.Round(Epsilon, 3), " ", Math.Round(F_275, 3), 0.0, 0.0, Math.Round(Fy, 3), 1)
        '
        If IsColdFormed = True Then
            'From BS5950 - 56, 70, 105 Epsilon for generic square box sections
            LIM1_WebClass12 = 56 * Epsilon
            LIM2_WebClass23 = 70 * Epsilon
            LIM3_WebClass34 = 105 * Epsilon
            '
            Call MyCalc.Add_TwoParameterMultiply("Web class 1 limit, LIM", "1", "56", "", Mod_Math.GREEK_Epsilon, "", Math.Round(LIM1_WebClass12, 3), ", CF Table 11")
            Call MyCalc.Add_TwoParameterMultiply("Web class 2 limit, LIM", "2", "70", "", Mod_Math.GREEK_Epsilon, "", Math.Round(LIM2_WebClass23, 3), ", CF Table 11")
            Call MyCalc.Add_TwoParameterMultiply("Web class 3 limit, LIM", "3", "105", "", Mod_Math.GREEK_Epsilon, "", Math.Round(LIM3_WebClass34, 3), ", CF Table 11")

        Else
            'From BS5950 - 64, 80, 120 Epsilon for generic square box sections
            LIM1_WebClass12 = 64 * Epsilon
            LIM2_WebClass23 = 80 * Epsilon
            LIM3_WebClass34 = 120 * Epsilon
            '
            Call MyCalc.Add_TwoParameterMultiply("Web class 1 limit, LIM", "1", "64", "", Mod_Math.GREEK_Epsilon, "", Math.Round(LIM1_WebClass12, 3), ", HF Table 11")
            Call MyCalc.Add_TwoParameterMultiply("Web class 2 limit, LIM", "2", "80", "", Mod_Math.GREEK_Epsilon, "", Math.Round(LIM2_WebClass23, 3), ", HF Table 11")
            Call MyCalc.Add_TwoParameterMultiply("Web class 3 limit, LIM", "3", "120", "", Mod_Math.GREEK_Epsilon, "", Math.Round(LIM3_WebClass34, 3), ", HF Table 11")
        End If

        '
        ' Q to be compared with WebClass
        Q_Webslenderness = S.T / S.tw
        '
        Call MyCalc.Add_TwoParameterFractionExtended("T/tw", "", "T", "", "", "t", "w", "", Math.Round(Q_Webslenderness, 3), " ", Math.Round(S.T, MyI.RoundDX), 1.0, 1.0, Math.Round(S.tw, MyI.RoundDX))
        '
        If Q_Webslenderness > LIM1_WebClass12 And Q_Webslenderness <= LIM2_WebClass23 Then
            ' On a limit the lower class applies, and a ratio at or below LIM1 keeps the initial
            ' class 1.
            WebClass = 2
            Call MyCalc.Add_SimpleText("T/tw between Web class 1 and 2 limits. Web classified as Class 2")
        ElseIf Q_Webslenderness > LIM2_WebClass23 And Q_Webslenderness <= LIM3_WebClass34 Then
            WebClass = 3
            Call MyCalc.Add_SimpleText("T/tw between Web class 2 and 3 limits. Web classified as Class 3")
        ElseIf Q_Webslenderness > LIM3_WebClass34 Then
            WebClass = 4
            Call MyCalc.Add_SimpleText("T/tw greater than Web class 3 limit. Web classified as Class 4")
        Else
            Call MyCalc.Add_SimpleText("T/tw smaller than Web Class 1 limit. Web classified as Class 1")
        End If
        '
        Return WebClass
        '
    End Function

#End Region

End Class
End Module
