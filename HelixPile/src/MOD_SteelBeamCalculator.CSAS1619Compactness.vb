Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator


        ''' <summary>
        ''' Both ByRef class outputs start at 0 and stay 0 for any Type that no branch below
        ''' handles, so such a section returns 0. lamdaC3Max and lamdaCRIT belong to the caller and
        ''' may carry values from earlier calls. For the web comparison to treat the pair as empty,
        ''' the caller must seed lamdaC3Max below zero.
        ''' </summary>
        Function CSA_S16_19_IsCompact(ByRef MyS As SteelBeam, ByRef WebIsCompact As Integer, ByRef FlangeIsCompact As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef Mxx As Double, ByRef Myy As Double, ByRef P As Double, ByRef MyC As Steel_Code, ByRef lamdaC3Max As Double, ByRef lamdaCRIT As Double) As Integer
            Dim lamda As Double
            Dim lamda1 As Double
            Dim lamda2 As Double
            Dim lamda3 As Double
            Dim multiplier As Double
            FlangeIsCompact = 0
            WebIsCompact = 0
            Dim FCRIT = MyS.Fy

            ' FCRIT is the yield stress used in every limit. For any UnitSystem other than 2 it is
            ' rescaled by the ratio of the two UnitConvert fc factors, so the fixed numerators
            ' below serve all unit systems.
            If MyI.UnitSystem <> 2 Then
                FCRIT = FCRIT * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            End If
            Dim txt As String

            ' Custom sections take the I/channel flange rules whatever their Type, but they get a
            ' web check only if Type is also 0 or 3. A custom Type 1, 9 or 2 is classified again
            ' by a later branch, which overwrites FlangeIsCompact.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Then
                txt = "Classify section flange for compact/noncompact status, Table 2 for I or Channel Section"
                MyCalc.Add_SimpleText(txt)
                ' I-shapes count half the flange width, and channels (Type 3) count the full
                ' width. Example: bf 200 and tf 10 give 0.5*200/10 = 10 for an I-shape and 20 for
                ' a channel.
                multiplier = 0.5
                If MyS.Type = 3 Then
                    multiplier = 1
                End If
                lamda = multiplier * MyS.bf / MyS.tf
                If MyS.Type = 3 Then
                    MyCalc.Add_TwoParameterFraction(GREEK_Lamda, "f", "b", "f", "t", "f", Math.Round(lamda, 3), " channel flange slenderness ratio")
                Else
                    MyCalc.Add_TwoParameterFraction(GREEK_Lamda, "f", multiplier & " b", "f", "t", "f", Math.Round(lamda, 3), " flange slenderness ratio")
                End If
                txt = "Classify section flange for compression and bending, Table 2"
                MyCalc.Add_SimpleText(txt)

                ' These limits fall with the square root of yield stress. For FCRIT 350 the square
                ' root is 18.708, giving limits of 7.75, 9.09 and 10.69, so the I-shape flange
                ' with slenderness 10 above is Class 3.
                lamda1 = 145 / Math.Sqrt(FCRIT)
                lamda2 = 170 / Math.Sqrt(FCRIT)
                lamda3 = 200 / Math.Sqrt(FCRIT)
                MyCalc.Add_FractionSimple(GREEK_Lamda, "f1", "", "145", "", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda1, 3), " Class 1 flange slenderness limit")
                MyCalc.Add_FractionSimple(GREEK_Lamda, "f2", "", "170", "", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda2, 3), " Class 2 flange slenderness limit")
                MyCalc.Add_FractionSimple(GREEK_Lamda, "f3", "", "200", "", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda3, 3), " Class 3 flange slenderness limit")

                ' Bands are tested in rising order, and a ratio exactly equal to a limit stays in
                ' the lower class.
                If lamda <= lamda1 Then
                    FlangeIsCompact = 1
                    txt = GREEK_Lamda & " smaller than " & GREEK_Lamda & "f1 flanges in compression/bending classified as Class 1"
                ElseIf lamda > lamda1 And lamda <= lamda2 Then
                    FlangeIsCompact = 2
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "f1 and smaller than " & GREEK_Lamda & "f2 flanges Class 2"
                ElseIf lamda > lamda2 And lamda <= lamda3 Then
                    FlangeIsCompact = 3
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "f2 and smaller than " & GREEK_Lamda & "f3 flanges Class 3"
                Else
                    FlangeIsCompact = 4
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "f3 flanges in compression/bending classified as Class 4"

                    ' A Class 4 flange overwrites the caller's pair outright, with no comparison.
                    ' A Class 4 web found later in the same call then compares against this pair.
                    lamdaC3Max = lamda3
                    lamdaCRIT = lamda

                End If
                MyCalc.Add_SimpleText(txt)
            End If

            If MyS.Type = 0 Or MyS.Type = 3 Then

                ' rat1 and rat2 only choose which set of web limits applies; they do not enter the
                ' limits themselves.
                Dim rat1 = Myy / MyS.Syy
                Dim rat2 = 0.9 * Mxx / MyS.Sxx
                MyCalc.Add_FractionSimple("rat", "1", "", "M", "yy", "", "", "S", "yy", "", "", Math.Round(rat1, 3), " weak axis ratio not unit consistent")
                MyCalc.Add_FractionSimple("rat", "2", "", "-.9 M", "xx", "", "", "S", "xx", "", "", Math.Round(rat2, 3), " weak axis ratio not unit consistent")

                ' mC6 is A times Fy times ConvFY. C_f clamps a negative P to zero, so only a
                ' positive P reduces the web limits.
                Dim mC6 = MyS.A * MyS.Fy * MyI.ConvFY
                Dim C_f = Math.Max(P, 0)

                ' Weak-axis-only bending skips the rat1/rat2 test. Compression of at least
                ' 0.4*Ra*mC6 jumps to the fixed 525 limits at label 2000, and anything smaller
                ' uses the biaxial coefficients here. When both moments are zero, rat1 and rat2
                ' are both 0, so the principal-axis branch below is taken.
                If Mxx = 0 And Myy <> 0 Then
                    MyCalc.Add_SimpleText("Mxx is zero and Myy is not")
                    Dim M As Double = 0.4 * MyC.Ra * mC6
                    MyCalc.Add_TwoParameterMultiply("m", "", "0.4" & GREEK_PHI, "", "C", "y", Math.Round(M, MyI.RoundF), MyI.UnitF)
                    If C_f >= M Then
                        MyCalc.Add_SimpleText("Cf equal than greater than m, therefore:")
                        GoTo 2000
                    Else
                        MyCalc.Add_SimpleText("Cf smaller m, therefore:")
                        MyCalc.Add_SimpleText("Rat.1 is greater than rat.2 following equations apply for web slenderness (biaxial bending):")

                        ' Every reduction factor is clamped at 0. Once compression is high enough,
                        ' the limit becomes 0 and any positive web slenderness falls through to
                        ' Class 4.
                        Dim r1 As Double = Math.Max(1 - (1.31 * (C_f) / (MyC.Ra * mC6)), 0)
                        MyCalc.Add_OneParameterMergeTwoParameterFraction("rr", "1", "1", "", "-", "1.31 C", "f", GREEK_PHI & "C", "y", Math.Round(r1, 3), "")
                        lamda1 = 1100 * (r1) / Math.Sqrt(FCRIT)
                        MyCalc.Add_FractionSimple(GREEK_Lamda, "w1", "", "1100 rr", "1", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda1, 3), " Class 1 web slenderness limit")
                        Dim r2 As Double = Math.Max(1 - (1.73 * (C_f) / (MyC.Ra * mC6)), 0)
                        MyCalc.Add_OneParameterMergeTwoParameterFraction("rr", "3", "1", "", "-", "1.73 C", "f", GREEK_PHI & "C", "y", Math.Round(r2, 3), "")
                        lamda2 = 1700 * (r2) / Math.Sqrt(FCRIT)
                        MyCalc.Add_FractionSimple(GREEK_Lamda, "w2", "", "1700 rr", "2", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda2, 3), " Class 2 web slenderness limit")

                        Dim r3 As Double = Math.Max(1 - (0.65 * (C_f) / (MyC.Ra * mC6)), 0)
                        MyCalc.Add_OneParameterMergeTwoParameterFraction("rr", "3", "1", "", "-", "0.65 C", "f", GREEK_PHI & "C", "y", Math.Round(r3, 3), "")
                        lamda3 = 1900 * (r3) / Math.Sqrt(FCRIT)
                        MyCalc.Add_FractionSimple(GREEK_Lamda, "w3", "", "1900 rr", "3", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda3, 3), " Class 3 web slenderness limit")
                        ' This jump skips the block at label 2000, so its fixed 525 limits do not
                        ' overwrite the limits just computed.
                        GoTo 3000
                    End If
                End If

                ' Principal-axis limits. Example with FCRIT 350 and C_f/(Ra*mC6) = 0.2: the
                ' factors 0.922, 0.878 and 0.87 give limits of 54.21, 79.78 and 88.36.
                If rat1 <= rat2 Then
                    MyCalc.Add_SimpleText("Rat.1 is smaller equal to rat.2 following equations apply for web slenderness (principal axis bending):")
                    Dim r1 As Double = Math.Max(1 - (0.39 * (C_f) / (MyC.Ra * mC6)), 0)
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("rr", "1", "1", "", "-", "0.39 C", "f", GREEK_PHI & "C", "y", Math.Round(r1, 3), "")
                    lamda1 = 1100 * (r1) / Math.Sqrt(FCRIT)
                    MyCalc.Add_FractionSimple(GREEK_Lamda, "w1", "", "1100 rr", "1", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda1, 3), " Class 1 web slenderness limit")
                    Dim r2 As Double = Math.Max(1 - (0.61 * (C_f) / (MyC.Ra * mC6)), 0)
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("rr", "3", "1", "", "-", "0.61 C", "f", GREEK_PHI & "C", "y", Math.Round(r2, 3), "")
                    lamda2 = 1700 * (r2) / Math.Sqrt(FCRIT)
                    MyCalc.Add_FractionSimple(GREEK_Lamda, "w2", "", "1700 rr", "2", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda2, 3), " Class 2 web slenderness limit")
                    Dim r3 As Double = Math.Max(1 - (0.65 * (C_f) / (MyC.Ra * mC6)), 0)
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("rr", "3", "1", "", "-", "0.65 C", "f", GREEK_PHI & "C", "y", Math.Round(r3, 3), "")
                    lamda3 = 1900 * (r3) / Math.Sqrt(FCRIT)
                    MyCalc.Add_FractionSimple(GREEK_Lamda, "w3", "", "1900 rr", "3", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda3, 3), " Class 3 web slenderness limit")
                    ' Same reason as the jump above: without it, control would fall into the
                    ' biaxial block and replace lamda1 and lamda2.
                    GoTo 3000
                End If
2000:           MyCalc.Add_SimpleText("Rat.1 is greater than rat.2 following equations apply for web slenderness (biaxial bending):")
                ' Control reaches here by falling through when rat1 exceeds rat2, or by the jump
                ' for heavy weak-axis compression. The Class 1 and Class 2 limits are equal, so
                ' the Class 2 band is empty and a web can only be Class 1, 3 or 4. Only the Class
                ' 3 limit shrinks with compression.
                lamda1 = 525 / Math.Sqrt(FCRIT)
                lamda2 = 525 / Math.Sqrt(FCRIT)

                MyCalc.Add_FractionSimple(GREEK_Lamda, "w1", "", "525", "", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda1, 3), " Class 1 web slenderness limit")
                MyCalc.Add_FractionSimple(GREEK_Lamda, "w2", "", "525", "", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda2, 3), " Class 2 web slenderness limit")

                Dim r4 As Double = Math.Max(1 - (0.65 * (C_f) / (MyC.Ra * mC6)), 0)
                MyCalc.Add_OneParameterMergeTwoParameterFraction("rr", "1", "1", "", "-", "0.65 C", "f", GREEK_PHI & "C", "y", Math.Round(r4, 3), "")

                lamda3 = 1900 * (r4) / Math.Sqrt(FCRIT)
                MyCalc.Add_FractionSimple(GREEK_Lamda, "w3", "", "1900 rr", "1", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda3, 3), " Class 3 web slenderness limit")

3000:           lamda = MyS.T / MyS.tw
                MyCalc.Add_FractionSimple(GREEK_Lamda, "w", "", "T", "", "", "", "t", "w", "", "", Math.Round(lamda, 3), " web slenderness")

                ' Every web path arrives here with lamda1 to lamda3 already set. Web slenderness
                ' T/tw is banded exactly the way the flange ratio is.
                If lamda <= lamda1 Then
                    WebIsCompact = 1
                    txt = GREEK_Lamda & " smaller than " & GREEK_Lamda & "w1 webs in compression/bending classified as Class 1"
                ElseIf lamda > lamda1 And lamda <= lamda2 Then
                    WebIsCompact = 2
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "w1 and smaller than " & GREEK_Lamda & "w2 Class 2"
                ElseIf lamda > lamda2 And lamda <= lamda3 Then
                    WebIsCompact = 3
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "w2 and smaller than " & GREEK_Lamda & "w3 Class 3"
                Else
                    WebIsCompact = 4
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "w3 webs in compression/bending classified as Class 4"
                    ' A negative lamdaC3Max means nothing has been recorded yet, so the caller
                    ' must seed it below zero. Otherwise the stored pair is replaced only when
                    ' this web's limit-to-slenderness ratio is larger, and then both values are
                    ' replaced together.
                    If lamdaC3Max < 0 Then
                        lamdaCRIT = lamda
                        ' lamda3 comes from a factor clamped at 0, so it is not negative and this
                        ' Max simply yields lamda3.
                        lamdaC3Max = Math.Max(lamdaC3Max, lamda3)
                    Else
                        If lamda3 / lamda > lamdaC3Max / lamdaCRIT Then
                            lamdaCRIT = lamda
                            lamdaC3Max = lamda3
                        End If
                    End If
                End If
            End If

            ' Pipes use a single diameter-to-thickness ratio, and their limits fall with yield
            ' stress itself rather than its square root. For FCRIT 350 the limits are 37.14, 51.43
            ' and 188.57.
            If MyS.Type = 1 Or MyS.Type = 9 Then
                txt = "Classify section flange for compact/noncompact status, Table 2 for pipe Section"
                MyCalc.Add_SimpleText(txt)
                lamda = MyS.D / MyS.tP
                MyCalc.Add_TwoParameterFraction(GREEK_Lamda, "r", "b", "f", "t", "p", Math.Round(lamda, 3), "  slenderness ratio")
                lamda1 = 13000 / FCRIT
                lamda2 = 18000 / FCRIT
                lamda3 = 66000 / FCRIT

                MyCalc.Add_FractionSimple(GREEK_Lamda, "r1", "", "13000", "", "", "", "f", "yMPa", "", "", Math.Round(lamda1, 3), " Class 1 flange slenderness limit")
                MyCalc.Add_FractionSimple(GREEK_Lamda, "r2", "", "18000", "", "", "", "f", "yMPa", "", "", Math.Round(lamda2, 3), " Class 2 flange slenderness limit")
                MyCalc.Add_FractionSimple(GREEK_Lamda, "r3", "", "66000", "", "", "", "f", "yMPa", "", "", Math.Round(lamda3, 3), " Class 3 flange slenderness limit")

                If lamda <= lamda1 Then
                    FlangeIsCompact = 1
                    txt = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r1 compression/bending classified as Class 1"
                ElseIf lamda > lamda1 And lamda <= lamda2 Then
                    FlangeIsCompact = 2
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "r1 and smaller than " & GREEK_Lamda & "r2 Class 2"
                ElseIf lamda > lamda2 And lamda <= lamda3 Then
                    FlangeIsCompact = 3
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "r2 and smaller than " & GREEK_Lamda & "r3 flanges Class 3"
                Else
                    FlangeIsCompact = 4
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "r3  compression/bending classified as Class 4"
                    ' As with I-shape flanges, Class 4 overwrites the caller's pair here with no
                    ' comparison.
                    lamdaC3Max = lamda3
                    lamdaCRIT = lamda
                End If
                MyCalc.Add_SimpleText(txt)
                ' A pipe has no separate web, so the single result is copied to both outputs and
                ' the return value equals it.
                WebIsCompact = FlangeIsCompact
            End If

            If MyS.Type = 2 Then
                txt = "Classify section flange for compact/noncompact status, Table 2 for Box Section"
                MyCalc.Add_SimpleText(txt)
                ' Box flanges use the full width bf/tf. The Class 1 and Class 2 limits are both
                ' 525/sqrt(FCRIT), which leaves the Class 2 band empty. For FCRIT 350 the limits
                ' are 28.06, 28.06 and 35.81.
                lamda = MyS.bf / MyS.tf
                MyCalc.Add_TwoParameterFraction(GREEK_Lamda, "f", "b", "f", "t", "f", Math.Round(lamda, 3), " channel flange slenderness ratio")
                lamda1 = 525 / Math.Sqrt(FCRIT)
                lamda2 = 525 / Math.Sqrt(FCRIT)
                lamda3 = 670 / Math.Sqrt(FCRIT)

                MyCalc.Add_FractionSimple(GREEK_Lamda, "f1", "", "525", "", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda1, 3), " Class 1 flange slenderness limit")
                MyCalc.Add_FractionSimple(GREEK_Lamda, "f2", "", "525", "", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda2, 3), " Class 2 flange slenderness limit")
                MyCalc.Add_FractionSimple(GREEK_Lamda, "f3", "", "670", "", "", "", "f", "yMPa", "0.5", "", Math.Round(lamda3, 3), " Class 3 flange slenderness limit")

                If lamda <= lamda1 Then
                    FlangeIsCompact = 1
                    txt = GREEK_Lamda & " smaller than " & GREEK_Lamda & "f1 flanges in compression/bending classified as Class 1"
                ElseIf lamda > lamda1 And lamda <= lamda2 Then
                    FlangeIsCompact = 2
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "f1 and smaller than " & GREEK_Lamda & "f2 flanges Class 2"
                ElseIf lamda > lamda2 And lamda <= lamda3 Then
                    FlangeIsCompact = 3
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "f2 and smaller than " & GREEK_Lamda & "f3 flanges Class 3"
                Else
                    FlangeIsCompact = 4
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "f3 flanges in compression/bending classified as Class 4"
                    ' The same unconditional overwrite applies as for the other flange branches. A
                    ' Class 4 box web checked next compares against this pair.
                    lamdaC3Max = lamda3
                    lamdaCRIT = lamda
                End If
                MyCalc.Add_SimpleText(txt)
                txt = "Classify section web for compact/noncompact status, Table 2 for Box Section"
                MyCalc.Add_SimpleText(txt)
                ' The box web is banded against the same three limits computed for the flange, not
                ' against limits of its own.
                lamda = MyS.T / MyS.tw
                MyCalc.Add_FractionSimple(GREEK_Lamda, "w", "", "T", "", "", "", "t", "w", "", "", Math.Round(lamda, 3), " web slenderness")
                If lamda <= lamda1 Then
                    WebIsCompact = 1
                    txt = GREEK_Lamda & " smaller than " & GREEK_Lamda & "f1 web in compression/bending classified as Class 1"
                ElseIf lamda > lamda1 And lamda <= lamda2 Then
                    WebIsCompact = 2
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "f1 and smaller than " & GREEK_Lamda & "f2 web Class 2"
                ElseIf lamda > lamda2 And lamda <= lamda3 Then
                    WebIsCompact = 3
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "f2 and smaller than " & GREEK_Lamda & "f3 flanges Class 3"
                Else
                    WebIsCompact = 4
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "f3 web in compression/bending classified as Class 4"
                    If lamdaC3Max < 0 Then
                        lamdaCRIT = lamda
                        lamdaC3Max = Math.Max(lamdaC3Max, lamda3)
                    Else
                        ' Unlike the I-shape web branch, a replacement here keeps the larger of
                        ' the stored and new limits. lamdaCRIT can therefore change while
                        ' lamdaC3Max keeps an earlier, larger value.
                        If lamda3 / lamda > lamdaC3Max / lamdaCRIT Then
                            lamdaCRIT = lamda
                            lamdaC3Max = Math.Max(lamdaC3Max, lamda3)
                        End If
                    End If
                End If

                MyCalc.Add_SimpleText(txt)
            End If
            ' The section is classed by its most slender part. For example, a Class 2 flange with
            ' a Class 3 web returns 3, and 0 is returned only when neither output was set.
            Return Math.Max(WebIsCompact, FlangeIsCompact)
        End Function

    End Class
End Module
