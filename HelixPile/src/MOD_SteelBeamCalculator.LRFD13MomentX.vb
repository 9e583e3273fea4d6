' Computes the factored major-axis (X-X) bending strength of a steel beam, following the LRFD
' 13th-edition chapter F equations named in its printed text, and returns it in kip-ft. A single
' function first works out the plastic and yield moments, then sorts flange and web into compact,
' non-compact or slender. It then branches by section type: I-shapes, channels, rectangular tubes
' and custom sections take the F2, F3, F4 and F5 paths, round tubes take F8, and
' triangular-labelled HSS take F7. Each step is appended as a markup row to the caller's list, and
' the governing equation label is written back through a ByRef string. Every path ends at the
' SectionOutput label, which applies MyC.RbX and converts kip-in to kip-ft.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
        ''' <summary>
        ''' Returns MyC.RbX times the nominal moment Mn divided by 12, so the result is in kip-ft
        ''' while all internal moments are kip-in. MyS supplies the section properties, Fy and E.
        ''' MyB supplies the unbraced length Lb, treated as feet, and Cb. MyEQ is overwritten with
        ''' the label of the governing equation, and MyCalc receives one row per printed step, so it
        ''' must be an existing list. If MyS is not custom and its Type matches none of the
        ''' branches, Mn keeps its default of zero and the function returns zero.
        ''' </summary>
        Public Function MuX_LRFD_13(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, ByRef MyCalc As List(Of String)) As Double

            'COHP Code has been implemented for steel I and channel beams, HSS Rectangular sections, and circluar hollow sections.

            Dim Mp As Double 'in kip-in 
            ' Yield moment Sxx·Fy in kip-in. It serves as Myc in the F4 equations and as the lower
            ' bound or cap in the F7 flange and web checks.
            Dim My As Double 'in kip-in
            Dim Mn As Double 'in kip-in
            ' Lp and Lr are scaled to feet before they are compared with MyB.Lb. Each branch
            ' recomputes them with its own formula, so a value from one branch is never reused by
            ' another.
            Dim Lp As Double
            Dim Lr As Double
            ' Fr holds a critical stress in ksi, printed as Fcr. The F2, F4 and F5 branches each
            ' reassign it before use.
            Dim Fr As Double 'kip/in2 critical stress
            Dim Fl As Double 'kip/in2, 0.7Fy
            ' Ag is not an area here. It holds rts in inches from Eq. F2-7 and is used as the
            ' radius in the F2 Lr and Fcr formulas.
            Dim Ag As Double
            ' Mn2 and Mn3 hold competing limit-state strengths in kip-in. Each is merged into Mn
            ' with Math.Min, so a later check can lower Mn but never raise it.
            Dim Mn2 As Double
            Dim Mn3 As Double
            Dim Rpc As Double
            Dim k2 As Double
            ' Visual Basic names are case-insensitive, so this rt and the Rt written in the F4
            ' branch are the same variable.
            Dim rt As Double
            Dim alphaw As Double
            Dim kc As Double
            Dim rpg As Double
            Dim lamdaf As Double 'flange slenderness ratio
            Dim lamdaw As Double 'web slenderness ratio
            Dim lamdarw1 As Double
            Dim lamdapw1 As Double
            Dim lamdarf1 As Double
            Dim lamdapf1 As Double
            Dim lamdaps As Double
            Dim lamdarP As Double
            Dim lamdarG As Double
            Dim lamdap As Double
            Dim lamdar As Double
            ' My1 keeps the triangular branch's plastic moment Fy·Zxx, the upper end of its F7-2
            ' and F7-5 interpolations.
            Dim My1 As Double

            ' Shared status codes: 0 compact, 1 non-compact, 2 slender. The If blocks below test
            ' these in order, so whichever blocks run must see the codes set here first.
            Dim myFlangeStatus As Integer = 0
            Dim myWebStatus As Integer = 0

            ' Mp and My are computed before any branch because almost every path reads them; with
            ' Zxx and Sxx in in^3 and Fy in ksi, both come out in kip-in.
            Mp = MyS.Zxx * MyS.Fy
            My = MyS.Sxx * MyS.Fy

            'reference manual look at section F1 pg 16 for I-shaped and channels.

            Dim myTxt As String = "Plastic moment capacity in X-X Mp.x= Zxx x Fy= " & Math.Round(Mp, 2) & "k-in"
            ' Rows use a small markup: x is plain text, s a subscript, e a superscript, and f a
            ' fraction with n as numerator and d as denominator. Values are joined into the
            ' attribute text with Math.Round applied only for display, so the stored doubles are
            ' never rounded.
            Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
            myTxt = "Yield moment capacity in X-X My.x= Sxx x Fy= " & Math.Round(My, 2) & "k-in"
            Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

            ' Because the conditions are joined with Or, any custom section enters this branch
            ' whatever its Type, in addition to I-shapes, channels and rectangular tubes.
            If MyS.Type = enumSectionType.IShape Or MyS.Type = enumSectionType.CShape Or MyS.IsCustom = True Or MyS.Type = enumSectionType.RectanglarTube Then 'I shaped sections, channels and rectangular tubes

                ' c_type scales bf/tf: 0.5 gives bf/(2 tf) for I-shapes and tubes, while channels
                ' keep the full bf/tf. Example: bf=8 and tf=0.5 give lamdaf=8 for an I-shape and
                ' 16 for a channel.
                Dim c_type As Double = 0.5

                If MyS.Type = enumSectionType.CShape Then c_type = 1.0
                lamdaf = c_type * MyS.bf / MyS.tf
                ' Both flange limits scale with sqrt(E/Fy). With E=29000 and Fy=50 that root is
                ' 24.08, so the limits are 9.15 and 24.08, and lamdaf=8 classifies as compact.
                lamdapf1 = 0.38 * Math.Pow(MyS.E / MyS.Fy, 0.5)
                lamdarf1 = 1.0 * Math.Pow(MyS.E / MyS.Fy, 0.5)

                myTxt = Mod_Math.GREEK_Lamda & "f= " & Math.Round(c_type, 3) & "bf/tf= " & Math.Round(lamdaf, 2)
                MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                myTxt = Mod_Math.GREEK_Lamda & "p= 0.38(E/Fy)^0.5= " & Math.Round(lamdapf1, 2)
                MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                myTxt = Mod_Math.GREEK_Lamda & "r= 1.0(E/Fy)^0.5= " & Math.Round(lamdarf1, 2)
                MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                ' Boundary values fall into the milder class: lamdaf equal to lamdapf1 stays
                ' compact, and lamdaf equal to lamdarf1 is non-compact rather than slender.
                If lamdaf > lamdapf1 And lamdaf <= lamdarf1 Then
                    myFlangeStatus = 1
                    myTxt = "Flange is non-compact, " & Mod_Math.GREEK_Lamda & "f, between " & Mod_Math.GREEK_Lamda & "p and " & Mod_Math.GREEK_Lamda & "r"
                ElseIf lamdaf > lamdarf1 Then
                    myFlangeStatus = 2 'slender flange
                    myTxt = "Flange is slender, " & Mod_Math.GREEK_Lamda & "f, greater than " & Mod_Math.GREEK_Lamda & "r"
                Else
                    myFlangeStatus = 0
                    myTxt = "Flange is compact, " & Mod_Math.GREEK_Lamda & "f, smaller equal than " & Mod_Math.GREEK_Lamda & "p"
                End If

                MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                ' Web slenderness is MyS.T over tw. With sqrt(E/Fy)=24.08 the two boundaries are
                ' 90.55 and 137.3, so T/tw=110 is non-compact and T/tw=200 is slender.
                lamdaw = MyS.T / MyS.tw
                ' lamdarw1 receives the 3.76 factor, the compact/non-compact boundary, and
                ' lamdapw1 the 5.7 factor, the non-compact/slender boundary. The web tests and the
                ' F4-9b interpolation use them in exactly that sense.
                lamdarw1 = 3.76 * Math.Sqrt(MyS.E / MyS.Fy)
                lamdapw1 = 5.7 * Math.Sqrt(MyS.E / MyS.Fy)

                ' As for the flange, a ratio equal to a boundary lands in the milder class.
                If lamdaw > lamdarw1 And lamdaw <= lamdapw1 Then
                    myWebStatus = 1
                    myTxt = "Web is non-compact."
                ElseIf lamdaw > lamdapw1 Then
                    myWebStatus = 2
                    myTxt = "Web is slender."
                Else
                    myWebStatus = 0
                    myTxt = "Web is compact."
                End If

                MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                ' ho, the distance between flange centroids, is depth minus one flange thickness.
                ' The F2 and F4 Lr and Fcr formulas share it, and the channel c factor uses it.
                Dim ho As Double = MyS.D - MyS.tf
                ' myFlangeStatus is never negative, so this block runs for every compact web. Its
                ' lateral-torsional result stays in Mn as the starting value that the F3 block
                ' below compares against.
                If myWebStatus = 0 And myFlangeStatus >= 0 Then
                    'F2 Applies doubly symmetric compact
                    Call MyCalc.Add("<row><c><x v='" & "Section F2 applies: Doubly symmetric compact I-Shaped members and channels with compact webs." & "'/></c></row>")
                    Call MyCalc.Add("<row><c><x v='" & "Examine lateral torsional buckling." & "'/></c></row>")
                    'pp. 16.1-32 section F2 Doubly symmetric compact I-shaped members and channels bent about their major axis
                    Lp = 1.76 * MyS.rY * Math.Sqrt(MyS.E / MyS.Fy)
                    ' Lp was computed in inches and is now converted to feet to match Lb. Example:
                    ' ry=2 in with sqrt(E/Fy)=24.08 gives 84.8 in, or 7.06 ft.
                    Lp *= 1 / 12
                    Call MyCalc.Add("<row><c><x v='" & "L" & "'/><s v='" & "p" & "'/><x v='" & "= 1.76 r" & "'/><s v='" & "y" & "'/></c><f v='1'><n><x v='" & "E" & "'/><s v='" & "steel" & "'/></n><d><x v='" & "F" & "'/><s v='" & "y" & "'/></d></f><c><x v='" & " = " & Math.Round(Lp, 2) & "ft" & "'/></c></row>")

                    ' When Lb is within Lp, Mn becomes Mp. For a compact flange the jump then
                    ' skips every later check. A non-compact or slender flange falls through, so
                    ' Lr is still computed and the two Lb tests below leave Mn at Mp unless Lr is
                    ' below Lb.
                    If MyB.Lb <= Lp Then
                        Mn = Mp
                        MyEQ = "LRFD 13th: F2-1"
                        Call MyCalc.Add("<row><c><x v='" & "Lb is smaller than Lp, lateral torsional buckling is not applicable." & "'/></c></row>") 'pg 4-145 line 21
                        myTxt = "Mnx= Mpx= " & Math.Round(Mn, 2) & "k-in"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                        If myFlangeStatus = 0 Then GoTo SectionOutput
                    End If

                    ' Ag = sqrt(sqrt(Iyy Cw)/Sxx), which is rts obtained from rts^2 = sqrt(Iyy
                    ' Cw)/Sxx. The printed row shows rts^2 by squaring Ag back. A zero Cw makes Ag
                    ' zero, and the Fcr formula below then divides by it.
                    Ag = Math.Sqrt(Math.Sqrt(MyS.Iyy * MyS.Cw) / MyS.Sxx)
                    myTxt = "rts= (Iyy x Cw)^0.25/Sxx^0.5=" & Math.Round(Ag, 3) & ", Eq. F2-7"
                    Call MyCalc.Add("<row><c><x v='" & "r" & "'/><s v='" & "ts" & "'/><e v='" & "2" & "'/><x v='" & "=" & "'/></c><f v='2'><n><x v='" & "(I" & "'/><s v='" & "yy" & "'/><x v='" & " C" & "'/><s v='" & "w" & "'/><x v='" & ")" & "'/></n><d><x v='" & "S" & "'/><s v='" & "xx" & "'/></d></f><c><x v='" & " = " & Math.Round((Ag) ^ 2, 2) & ", Eq. F2-7" & "'/></c></row>")
                    Call MyCalc.Add("<row><c><x v='" & "r" & "'/><s v='" & "ts" & "'/><x v='" & "= " & Math.Round(Ag, 2) & "'/></c></row>")

                    ' coc is the c factor: 1 for every type except channels, where it is 0.5 ho
                    ' sqrt(Iyy/Cw). It enters Lr and Fcr inside J·c, so a larger c raises Lr.
                    Dim coc As Double = 1.0
                    If MyS.Type = enumSectionType.CShape Then
                        coc = ho * 0.5 * Math.Sqrt(MyS.Iyy / MyS.Cw)
                        myTxt = "Co= 0.5 Ho (Iyy/Cw)^0.5, Eq. F2-8B"
                        Call MyCalc.Add("<row><c><x v='" & "c" & "'/><x v='" & "= 0.5 h" & "'/><s v='" & "o" & "'/></c><f v='1'><n><x v='" & "I" & "'/><s v='" & "xx" & "'/></n><d><x v='" & "C" & "'/><s v='" & "w" & "'/></d></f><c><x v='" & " = " & Math.Round(coc, 2) & ", Eq. F2-8b" & "'/></c></row>")
                    Else
                        myTxt = "c= 1, Eq. F2-8A"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    End If

                    ' k2 is built in two steps to form the bracketed factor of F2-6. The first
                    ' step is 1 + 6.76(0.7 Fy Sxx ho/(E J c))^2, and the second is sqrt(1 +
                    ' sqrt(first)). Lr is then taken in inches and scaled to feet like Lp.
                    k2 = (1 + 6.76 * (0.7 * MyS.Fy * MyS.Sxx * ho / (MyS.E * MyS.J * coc)) ^ 2)
                    k2 = Math.Sqrt(1 + Math.Sqrt(k2))
                    Lr = 1.95 * Ag * (MyS.E / (0.7 * MyS.Fy)) * Math.Sqrt(MyS.J * coc / (MyS.Sxx * ho)) * k2
                    Lr *= 1 / 12
                    Call MyCalc.Add("<row><c><x v='" & "L" & "'/><s v='" & "r" & "'/><x v='" & "= 1.95 r" & "'/><s v='" & "ts" & "'/></c><f v='0'><n><x v='" & "E" & "'/><s v='" & "steel" & "'/></n><d><x v='" & "0.7 F" & "'/><s v='" & "y" & "'/></d></f><f v='1'><n><x v='" & "        J c" & "'/></n><d><x v='" & "S" & "'/><s v='" & "xx" & "'/><x v='" & "h" & "'/><s v='" & "o" & "'/></d></f><c><x v='" & "[1+(1+6.76" & "'/></c><f v='0'><n><x v='" & "0.7 F" & "'/><s v='" & "y" & "'/><x v='" & "S" & "'/><s v='" & "xx" & "'/><x v='" & "h" & "'/><s v='" & "o" & "'/></n><d><x v='" & "E" & "'/><s v='" & "steel" & "'/><x v='" & "J c" & "'/></d></f><c><e v='" & "2" & "'/><x v='" & ")" & "'/><e v='" & "0.5" & "'/></c><c><x v='" & "]" & "'/><e v='" & "0.5" & "'/></c><c><x v='" & " = " & Math.Round(Lr, 2) & "ft, Eq. F2-6" & "'/></c></row>")

                    ' Interpolation example: take Mp=1000 k-in, 0.7 Fy Sxx=630 k-in (Fy=50,
                    ' Sxx=18), Lp=7 ft, Lr=19 ft and Lb=10 ft. The fraction is 3/12=0.25, so Mn =
                    ' Cb(1000 - 370×0.25) = 907.5·Cb k-in.
                    If MyB.Lb > Lp And MyB.Lb <= Lr Then
                        myTxt = "Lb is greater than Lp and smaller than Lr, Eq. F2-1 applies."
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                        Mn = MyB.Cb * (Mp - (Mp - 0.7 * MyS.Fy * MyS.Sxx) * ((MyB.Lb - Lp) / (Lr - Lp)))
                        Call MyCalc.Add("<row><c><x v='" & "M" & "'/><s v='" & "n" & "'/><x v='" & "= Cb [M" & "'/><s v='" & "p" & "'/><x v='" & " - (M" & "'/><s v='" & "p" & "'/><x v='" & " - 0.7 F" & "'/><s v='" & "y" & "'/><x v='" & "S" & "'/><s v='" & "xx" & "'/><x v='" & ")" & "'/></c><f v='0'><n><x v='" & "L" & "'/><s v='" & "b" & "'/><x v='" & " - L" & "'/><s v='" & "p" & "'/></n><d><x v='" & "L" & "'/><s v='" & "r" & "'/><x v='" & "- L" & "'/><s v='" & "p" & "'/></d></f><c><x v='" & "]= " & Math.Round(Mn, 2) & "k-in, Eq. F2-2" & "'/></c></row>")
                        MyEQ = "LRFD 13th: F2-2,  Lp<Lb<=Lr"
                    ElseIf MyB.Lb > Lr Then
                        myTxt = "Lb is greater than Lr, Eq. F2-4 applies."
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                        ' Lb is in feet, so Lb*12 restores inches before the division by rts in
                        ' inches. Fr is therefore in ksi, and Fr·Sxx gives kip-in.
                        Fr = MyB.Cb * Math.PI ^ 2 * MyS.E / (MyB.Lb * 12 / Ag) ^ 2 * Math.Sqrt(1 + 0.078 * MyS.J * coc / (MyS.Sxx * ho) * (MyB.Lb * 12 / Ag) ^ 2)
                        Call MyCalc.Add("<row><c><x v='" & "F" & "'/><s v='" & "cr" & "'/><x v='" & "=" & "'/></c><f v='0'><n><x v='" & "C" & "'/><s v='" & "b" & "'/><x v='" & "" & GREEK_PI & "'/><e v='" & "2" & "'/><x v='" & "E" & "'/></n><d><x v='" & "(L" & "'/><s v='" & "b" & "'/><x v='" & "/r" & "'/><s v='" & "ts" & "'/><x v='" & ")" & "'/><e v='" & "2" & "'/></d></f><c><x v='" & "[1 + 0.078" & "'/></c><f v='0'><n><x v='" & "J c" & "'/></n><d><x v='" & "S" & "'/><s v='" & "xx" & "'/><x v='" & "h" & "'/><s v='" & "o" & "'/></d></f><c><x v='" & "(" & "'/></c><f v='0'><n><x v='" & "L" & "'/><s v='" & "b" & "'/></n><d><x v='" & "r" & "'/><s v='" & "ts" & "'/></d></f><c><x v='" & ")" & "'/><e v='" & "2" & "'/></c><c><x v='" & "]" & "'/><e v='" & "0.5" & "'/></c><c><x v='" & " = " & Math.Round(Fr, 2) & "ksi, Eq. F2-4" & "'/></c></row>")
                        Mn = Fr * MyS.Sxx 'Eq. F2-3 page 4-146
                        Call MyCalc.Add("<row><c><x v='" & "M" & "'/><s v='" & "n" & "'/><x v='" & "= F" & "'/><s v='" & "cr" & "'/><x v='" & "S" & "'/><s v='" & "xx" & "'/></c><c><x v='" & "= " & Math.Round(Mn, 2) & "k-in, Eq. F2-3" & "'/></c></row>")
                        MyEQ = "LRFD 13th: F2-4, Lb>Lr"
                    End If
                    ' A Cb above 1 can lift either result above Mp, so Mn is capped here. With
                    ' Cb=1.2, the 907.5 example becomes 1089 k-in and is reduced to 1000.
                    Mn = Math.Min(Mn, Mp)
                    Call MyCalc.Add("<row><c><x v='" & "However M" & "'/><s v='" & "nx" & "'/><x v='" & " must be  smaller than M" & "'/><s v='" & "p" & "'/><x v='" & ", thus " & "'/><x v='" & " M" & "'/><s v='" & "nx" & "'/></c><c><x v='" & "= " & Math.Round(Mn, 2) & "k-in" & "'/></c></row>")
                End If

                ' Runs after the F2 block for the same compact web, so Mn already holds the
                ' lateral-torsional result. This block adds the flange local buckling limit and
                ' then jumps straight to output.
                If myWebStatus = 0 And myFlangeStatus >= 1 Then
                    Call MyCalc.Add("<row><c><x v='" & "Examine compression flange local buckling per section F3 for compact web and non-compact or slender flanges." & "'/></c></row>")
                    ' lamdaf still holds the c_type ratio used to classify the flange.
                    myTxt = Mod_Math.GREEK_Lamda & "= bf/(2 tf)= " & Math.Round(lamdaf, 2)
                    Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    myTxt = "<x v='" & Mod_Math.GREEK_Lamda & "= '/></c><f v='0'><n><x v='" & "b" & "'/><s v='" & "f" & "'/></n><d><x v='" & "2 t" & "'/><s v='" & "f" & "'/></d></f><c><x v='" & " = " & Math.Round(lamdaf, 3) & "'/>"
                    Call MyCalc.Add("<row><c>" & myTxt & "</c></row>")

                    Select Case myFlangeStatus
                        ' Linear interpolation on flange slenderness, from Mp at lamdapf1 down to
                        ' 0.7 Fy Sxx at lamdarf1. Example: lamdaf=16 with limits 9.15 and 24.08
                        ' gives a fraction of 0.459, so Mn2 = Mp - 0.459(Mp - 0.7 Fy Sxx).
                        Case 1
                            'non-compact flange
                            Mn2 = (Mp - (Mp - 0.7 * MyS.Fy * MyS.Sxx) * ((lamdaf - lamdapf1) / (lamdarf1 - lamdapf1)))
                            Call MyCalc.Add("<row><c><x v='" & "Non-compact flange, EQ. F3-1 applies." & "'/></c></row>")
                            myTxt = "Mn2=  (Mpx - (Mpx - 0.7 Fy Sxx)  (" & Mod_Math.GREEK_Lamda & " - " & Mod_Math.GREEK_Lamda & "p/(" & Mod_Math.GREEK_Lamda & "r - " & Mod_Math.GREEK_Lamda & "p)= " & Math.Round(Mn2, 2) & "k-in,  EQ. F3-1"
                            Call MyCalc.Add("<row><c><x v='" & "M" & "'/><s v='" & "n2" & "'/><x v='" & "= [M" & "'/><s v='" & "p" & "'/><x v='" & " - (M" & "'/><s v='" & "p" & "'/><x v='" & " - 0.7 F" & "'/><s v='" & "y" & "'/><x v='" & "S" & "'/><s v='" & "xx" & "'/><x v='" & ")" & "'/></c><f v='0'><n><x v='" & Mod_Math.GREEK_Lamda & "'/><x v='" & " - " & Mod_Math.GREEK_Lamda & "'/><s v='" & "p" & "'/></n><d><x v='" & Mod_Math.GREEK_Lamda & "'/><s v='" & "r" & "'/><x v='" & "- " & Mod_Math.GREEK_Lamda & "'/><s v='" & "p" & "'/></d></f><c><x v='" & "]= " & Math.Round(Mn2, 2) & "k-in, Eq. F3-1" & "'/></c></row>")
                            MyEQ = "LRFD 13th: F3-1"
                        Case 2
                            Call MyCalc.Add("<row><c><x v='" & "Flange is slender, EQ. F3-2 applies." & "'/></c></row>")
                            ' kc depends on web T/tw and is then bounded to the range 0.36 to
                            ' 0.76. Example: T/tw=50 gives 4/7.07=0.566, which stays as is, while
                            ' T/tw=200 gives 0.283, which is raised to 0.36.
                            kc = 4 / Math.Sqrt(MyS.T / MyS.tw) 'eq. F3-3, pp. 16.1-35
                            Call MyCalc.Add("<row><c><x v='" & "k" & "'/><s v='" & "c" & "'/><x v='" & "= " & "'/></c><f v='0'><n><x v='" & "4" & "'/></n><d><x v='" & "(h" & "'/><x v='" & "t" & "'/><s v='" & "w" & "'/><x v='" & ")" & "'/><e v='" & "0.5" & "'/></d></f><c><x v='" & "= " & Math.Round(kc, 3) & ", but greater than 0.36 and smaller than 0.76" & "'/></c></row>")
                            kc = Math.Max(kc, 0.36)
                            kc = Math.Min(kc, 0.76)
                            Call MyCalc.Add("<row><c><x v='" & "k" & "'/><s v='" & "c" & "'/></c><c><x v='" & "= " & Math.Round(kc, 3) & "'/></c></row>")
                            ' Mn2 falls with the square of lamdaf, so doubling the ratio quarters
                            ' this limit.
                            Mn2 = 0.9 * MyS.E * kc * MyS.Sxx / lamdaf ^ 2 ' eq. F3-2, pp. 16.1-35
                            Call MyCalc.Add("<row><c><x v='" & "M" & "'/><s v='" & "n2" & "'/><x v='" & "=" & "'/></c><f v='0'><n><x v='" & "0.9 E " & "'/><x v='" & "k" & "'/><s v='" & "c" & "'/><x v='" & "S" & "'/><s v='" & "xx" & "'/></n><d><x v='" & Mod_Math.GREEK_Lamda & "'/><e v='" & "2" & "'/></d></f><c><x v='" & "= " & Math.Round(Mn2, 2) & "k-in, Eq. F3-2" & "'/></c></row>")
                            MyEQ = "LRFD 13th: F3-2"
                    End Select

                    ' For a non-compact flange, Mn2 does not include Cb, and this minimum with the
                    ' F2 result sets the final value.
                    Mn = Math.Min(Mn, Mn2)
                    Call MyCalc.Add("<row><c><x v='" & "However M" & "'/><s v='" & "nx" & "'/><x v='" & " must be  smaller than M" & "'/><s v='" & "p" & "'/><x v='" & ", thus " & "'/><x v='" & " M" & "'/><s v='" & "nx" & "'/></c><c><x v='" & "= " & Math.Round(Mn, 2) & "k-in" & "'/></c></row>")
                    MyEQ = MyEQ & ", Lateral torsional also examined according to F2"

                    ' The jump skips the F4 and F5 blocks as well as the round and triangular HSS
                    ' blocks. This matters for a custom section whose Type is one of those, since
                    ' Mn from here is final.
                    GoTo SectionOutput
                End If

                ' Non-compact web path (F4). Mn is set from scratch in this block, because the F2
                ' block ran only for compact webs.
                If myWebStatus = 1 And myFlangeStatus >= 0 Then

                    Call MyCalc.Add("<row><c><x v='" & "Non-compact webs, examine compression flange yielding according to section F4" & "'/></c></row>")
                    'My is typically Sxx * Fyf
                    If MyS.T / MyS.tw > lamdarw1 Then
                        ' Example: Mp/My=1.12, lamdaw=110 and limits 90.55 and 137.3 give a
                        ' fraction of 0.416. Then Rpc = 1.12 - 0.12×0.416 = 1.07.
                        Rpc = (Mp / My) - (Mp / My - 1) * (lamdaw - lamdarw1) / (lamdapw1 - lamdarw1)
                        myTxt = "Rpc = [Mp / Myc - (Mp / Myc - 1) * (" & Mod_Math.GREEK_Lamda & "- " & Mod_Math.GREEK_Lamda & "pw)/(" & Mod_Math.GREEK_Lamda & "rw - " & Mod_Math.GREEK_Lamda & "pw)]= " & Math.Round(Rpc, 3) & " Eq. F4-9b"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                        Call MyCalc.Add("<row><c><x v='" & "R" & "'/><s v='" & "pc" & "'/><x v='" & "=" & "'/></c><f v='0'><n><x v='" & "M" & "'/><s v='" & "p" & "'/></n><d><x v='" & "M" & "'/><s v='" & "yc" & "'/></d></f><c><x v='" & "-(" & "'/></c><f v='0'><n><x v='" & "M" & "'/><s v='" & "p" & "'/></n><d><x v='" & "M" & "'/><s v='" & "yc" & "'/></d></f><c><x v='" & "-1)(" & "'/></c><f v='0'><n><x v='" & Mod_Math.GREEK_Lamda & "'/><x v='" & " - " & Mod_Math.GREEK_Lamda & "'/><s v='" & "p" & "'/></n><d><x v='" & Mod_Math.GREEK_Lamda & "'/><s v='" & "r" & "'/><x v='" & "- " & Mod_Math.GREEK_Lamda & "'/><s v='" & "p" & "'/></d></f><c><x v='" & ")= " & Math.Round(Rpc, 2) & " Eq. F4-9b" & "'/></c></row>")

                        ' The cap keeps Rpc at or below Mp/My, so Rpc·Fy·Sxx below cannot exceed
                        ' Mp.
                        Rpc = (Math.Min(Rpc, Mp / My))
                        myTxt = "Rpc must be smaller than Mp/Myc= " & Math.Round(Mp / My, 3) & ", Rpc= " & Math.Round(Rpc, 3)
                        Call MyCalc.Add("<row><c><x v='" & "R" & "'/><s v='" & "pc" & "'/><x v='" & " must be smaller than " & "'/></c><f v='0'><n><x v='" & "M" & "'/><s v='" & "p" & "'/></n><d><x v='" & "M" & "'/><s v='" & "yc" & "'/></d></f><c><x v='" & ")= " & Math.Round(Rpc, 2) & " Eq. F4-9b" & "'/></c></row>")
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                    Else
                        Rpc = Mp / My
                        myTxt = "Rpc= Mp/My.x = " & Math.Round(Rpc, 3) & " EQ. F4-9a for hc/tw smaller than " & Mod_Math.GREEK_Lamda & "pweb"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                        Call MyCalc.Add("<row><c><x v='" & "R" & "'/><s v='" & "pc" & "'/><x v='" & "= " & "'/></c><f v='0'><n><x v='" & "M" & "'/><s v='" & "p" & "'/></n><d><x v='" & "M" & "'/><s v='" & "yc" & "'/></d></f><c><x v='" & "= " & Math.Round(Rpc, 2) & " Eq. F4-9a" & "'/></c></row>")
                    End If

                    ' F4-1 compression flange yielding. When Rpc equals Mp/My, this product is
                    ' exactly Mp.
                    Mn = Rpc * MyS.Fy * MyS.Sxx
                    MyEQ = "LRFD 13th: F4-1"
                    myTxt = "Mnx= Rpc x Fy x Sxx= " & Math.Round(Mn, 2) & "k-in, Eq. F4-1"
                    Call MyCalc.Add("<row><c><x v='" & "M" & "'/><s v='" & "n" & "'/><x v='" & "= R" & "'/><s v='" & "pc" & "'/></c><x v='" & " F" & "'/><s v='" & "y" & "'/><x v='" & " S" & "'/><s v='" & "xx" & "'/><c><x v='" & "= " & Math.Round(Mn, 2) & "k-in, Eq. F4-1" & "'/></c></row>")

                    myTxt = "Examine lateral torsional buckling"
                    Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                    ' FL is fixed at 0.7 Fy; it ends both the F4-2 and F4-12 interpolations and
                    ' enters the F4-8 Lr formula.
                    Fl = 0.7 * MyS.Fy
                    myTxt = "FL= 0.7 Fy= " & Math.Round(Fl, 2) & "ksi, EQ. F4-6a"
                    Call MyCalc.Add("<row><c><x v='" & "F" & "'/><s v='" & "L" & "'/><x v='" & "= 0.7" & "'/></c><x v='" & " F" & "'/><s v='" & "y" & "'/><c><x v='" & "= " & Math.Round(Fl, 2) & "ksi, Eq. F4-6a" & "'/></c></row>") 'page 16.1-30

                    'ASSUMING SYMMETRICAL STEEL SECTION
                    alphaw = MyS.T * MyS.tw / (0.5 * (MyS.A - MyS.T * MyS.tw)) 'alpha- factor
                    ' The alphaw just computed is web area T·tw over half of the rest of the gross
                    ' area. Example: T=20, tw=0.3 and A=10 give 6/2=3. The section properties must
                    ' satisfy A > T·tw or the ratio turns negative or infinite.
                    myTxt = Mod_Math.GREEK_ALPHA & "w= T x tw /(0.5(A - T x tw))= " & Math.Round(alphaw, 3) & " approximated."
                    Call MyCalc.Add("<row><c><x v='" & Mod_Math.GREEK_ALPHA & "'/><s v='" & "w" & "'/><x v='" & "= " & "'/></c><f v='0'><n><x v='" & "T x t" & "'/><s v='" & "w" & "'/></n><d><x v='" & "0.5 (A - T x t" & "'/><s v='" & "w" & "'/><x v='" & ")" & "'/></d></f><c><x v='" & "= " & Math.Round(alphaw, 3) & " approximated." & "'/></c></row>") 'page 16.1-55

                    ' Example: alphaw=3 gives rt = bf/sqrt(18), so bf=8 yields 1.89 in.
                    Rt = MyS.bf / Math.Sqrt(12 * (1 + alphaw / 6))
                    Call MyCalc.Add("<row><c><x v='" & "R" & "'/><s v='" & "t" & "'/><x v='" & "= " & "'/></c><f v='0'><n><x v='" & "b" & "'/><s v='" & "f" & "'/></n><d><x v='" & "[12 (1 + " & Mod_Math.GREEK_ALPHA & "'/><s v='" & "w" & "'/><x v='" & "/6)]" & "'/><e v='" & "0.5" & "'/></d></f><c><x v='" & "= " & Math.Round(Rt, 3) & "in, Eq.pg. 16.1-52 " & "'/></c></row>") 'page 16.1-52

                    ' The F4 Lp uses rt and the factor 1.1 instead of ry and 1.76, then is
                    ' converted to feet like the F2 value.
                    Lp = 1.1 * Rt * Math.Sqrt(MyS.E / MyS.Fy)
                    Lp *= 1 / 12
                    Call MyCalc.Add("<row><c><x v='" & "L" & "'/><s v='" & "p" & "'/><x v='" & "= 1.1 R" & "'/><s v='" & "t" & "'/></c><f v='1'><n><x v='" & "E" & "'/><s v='" & "steel" & "'/></n><d><x v='" & "F" & "'/><s v='" & "y" & "'/></d></f><c><x v='" & "= " & Math.Round(Lp, 3) & "ft, Eq. F4-7" & "'/></c></row>") 'pg 16.1-32

                    ' Same two-step k2 as in F2-6, but with FL in place of 0.7 Fy and without the
                    ' c factor.
                    k2 = 1 + 6.76 * (Fl * MyS.Sxx * ho / (MyS.E * MyS.J)) ^ 2
                    k2 = Math.Sqrt(1 + Math.Sqrt(k2))
                    Lr = 1.95 * Rt * (MyS.E / Fl) * Math.Sqrt(MyS.J / (MyS.Sxx * ho)) * k2
                    Lr *= 1 / 12
                    Call MyCalc.Add("<row><c><x v='" & "L" & "'/><s v='" & "r" & "'/><x v='" & "= 1.95 R" & "'/><s v='" & "t" & "'/></c><f v='0'><n><x v='" & "E" & "'/><s v='" & "steel" & "'/></n><d><x v='" & "0.7 F" & "'/><s v='" & "L" & "'/></d></f><f v='1'><n><x v='" & "          J" & "'/></n><d><x v='" & "S" & "'/><s v='" & "xx" & "'/><x v='" & "h" & "'/><s v='" & "o" & "'/></d></f><c><x v='" & "[1+(1+6.76(" & "'/></c><f v='0'><n><x v='" & "F" & "'/><s v='" & "L" & "'/><x v='" & " S" & "'/><s v='" & "xx" & "'/><x v='" & "h" & "'/><s v='" & "o" & "'/></n><d><x v='" & "E" & "'/><s v='" & "steel" & "'/><x v='" & "J" & "'/></d></f><c><x v='" & ")" & "'/><e v='" & "2" & "'/></c><c><x v='" & ")" & "'/><e v='" & "0.5" & "'/></c><c><x v='" & "]" & "'/><e v='" & "0.5" & "'/></c><c><x v='" & "= " & Math.Round(Lr, 3) & "ft" & ", Eq. F4-8" & "'/></c></row>") 'page 16.1-32

                    If MyB.Lb > Lp And MyB.Lb <= Lr Then
                        myTxt = "Case b) Lb greater than Lp, and smaller than Lr, Eq. F4-2 applies"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                        ' Interpolates from Rpc·My down to FL·Sxx, times Cb. MyEQ is relabelled
                        ' only when Mn2 governs, and the minimum keeps the F4-1 yield value as a
                        ' ceiling even when Cb pushes Mn2 above it.
                        Mn2 = MyB.Cb * (Rpc * My - (Rpc * My - Fl * MyS.Sxx) * (MyB.Lb - Lp) / (Lr - Lp)) 'eq. F4-2, pg. 16.1-30
                        myTxt = "Mn2= Cb (Rpc x Myc - (Rpc x Myc - FL x Sxx) x (Lb - Lp)/(Lr - Lp))= " & Math.Round(Mn2, 2) & "ksi, Eq. F4-2"
                        Call MyCalc.Add("<row><c><x v='" & "M" & "'/><s v='" & "n2" & "'/><x v='" & "= Cb [R" & "'/><s v='" & "pc" & "'/><x v='" & "M" & "'/><s v='" & "yc" & "'/><x v='" & " - (R" & "'/><s v='" & "pc" & "'/><x v='" & " M" & "'/><s v='" & "yc" & "'/><x v='" & " - F" & "'/><s v='" & "L" & "'/><x v='" & "S" & "'/><s v='" & "xx" & "'/><x v='" & ")" & "'/></c><f v='0'><n><x v='" & "L" & "'/><s v='" & "b" & "'/><x v='" & " - L" & "'/><s v='" & "p" & "'/></n><d><x v='" & "L" & "'/><s v='" & "r" & "'/><x v='" & "- L" & "'/><s v='" & "p" & "'/></d></f><c><x v='" & "]= " & Math.Round(Mn2, 2) & "k-in, Eq. F4-2" & "'/></c></row>")
                        If Mn2 < Mn Then MyEQ = "LRFD 13th: EQ. F4-2"
                        Mn = Math.Min(Mn2, Mn)
                        myTxt = "Mnx= minimum from Mn EQ. F4-4 (same as F4-1) and Mn2 = " & Math.Round(Mn, 2) & "ksi "
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    ElseIf MyB.Lb > Lr Then
                        myTxt = "Case c) Lb greater than Lr, Eq. F4-4 applies"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                        ' Same form as F2-4 with rt in place of rts and no c factor. Lb*12
                        ' converts feet to inches again.
                        Fr = MyB.Cb * Math.PI ^ 2 * MyS.E / (MyB.Lb * 12 / Rt) ^ 2 * Math.Sqrt(1 + 0.078 * MyS.J / (MyS.Sxx * ho) * (MyB.Lb * 12 / Rt) ^ 2)
                        Call MyCalc.Add("<row><c><x v='" & "F" & "'/><s v='" & "cr" & "'/><x v='" & "=" & "'/></c><f v='0'><n><x v='" & "C" & "'/><s v='" & "b" & "'/><x v='" & "" & GREEK_PI & "'/><e v='" & "2" & "'/><x v='" & "E" & "'/></n><d><x v='" & "(L" & "'/><s v='" & "b" & "'/><x v='" & "/r" & "'/><s v='" & "t" & "'/><x v='" & ")" & "'/><e v='" & "2" & "'/></d></f><c><x v='" & "[1 + 0.078" & "'/></c><f v='0'><n><x v='" & "J" & "'/></n><d><x v='" & "S" & "'/><s v='" & "xx" & "'/><x v='" & "h" & "'/><s v='" & "o" & "'/></d></f><c><x v='" & "(" & "'/></c><f v='0'><n><x v='" & "L" & "'/><s v='" & "b" & "'/></n><d><x v='" & "r" & "'/><s v='" & "t" & "'/></d></f><c><x v='" & ")" & "'/><e v='" & "2" & "'/></c><c><x v='" & "]" & "'/><e v='" & "0.5" & "'/></c><c><x v='" & " = " & Math.Round(Fr, 2) & "ksi, Eq. F4-5" & "'/></c></row>")
                        Mn2 = Fr * MyS.Sxx
                        Call MyCalc.Add("<row><c><x v='" & "M" & "'/><s v='" & "n2" & "'/><x v='" & "= F" & "'/><s v='" & "cr" & "'/><x v='" & "S" & "'/><s v='" & "xx" & "'/></c><c><x v='" & "= " & Math.Round(Mn2, 2) & "k-in, Eq. F4-4" & "'/></c></row>")
                        If Mn2 < Mn Then MyEQ = "LRFD 13th: EQ. F4-4"
                        Mn = Math.Min(Mn2, Mn)
                        myTxt = "Mnx= minimum from Mn EQ. F4-4 (same as F4-1) and Mn2 = " & Math.Round(Mn, 2) & "ksi "
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    End If

                    'find local buckling section in pg. 4-150
                    myTxt = "Examine compression flange local buckling"
                    Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                    ' Flange local buckling is applied after lateral buckling and can only lower
                    ' Mn. A compact flange leaves Mn unchanged.
                    If myFlangeStatus = 1 Then
                        myTxt = "Flange is non-compact, examine equation F4-12"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                        ' Interpolates on lamdaf from Rpc·My at lamdapf1 to FL·Sxx at lamdarf1,
                        ' the same shape as F3-1 but starting from Rpc·My instead of Mp.
                        Mn3 = Rpc * My - (Rpc * My - Fl * MyS.Sxx) * (lamdaf - lamdapf1) / (lamdarf1 - lamdapf1) 'App. EQ. F4-12, pg. 16.1-31
                        Call MyCalc.Add("<row><c><x v='" & "M" & "'/><s v='" & "n3" & "'/><x v='" & "= R" & "'/><s v='" & "pc" & "'/><x v='" & "M" & "'/><s v='" & "yc" & "'/><x v='" & " - (R" & "'/><s v='" & "pc" & "'/><x v='" & " M" & "'/><s v='" & "yc" & "'/><x v='" & " - F" & "'/><s v='" & "L" & "'/><x v='" & "S" & "'/><s v='" & "xx" & "'/><x v='" & ")" & "'/></c><f v='0'><n><x v='" & Mod_Math.GREEK_Lamda & "'/><x v='" & " - " & Mod_Math.GREEK_Lamda & "'/><s v='" & "p" & "'/></n><d><x v='" & Mod_Math.GREEK_Lamda & "'/><s v='" & "r" & "'/><x v='" & "- " & Mod_Math.GREEK_Lamda & "'/><s v='" & "p" & "'/></d></f><c><x v='" & "= " & Math.Round(Mn3, 2) & "k-in, Eq. F4-12" & "'/></c></row>")
                        If Mn3 < Mn Then MyEQ = "LRFD 13th: EQ. F4-12"
                        Mn = Math.Min(Mn, Mn3)
                        myTxt = "Mnx= minimum from Mn and Mn3 = " & Math.Round(Mn, 2) & "k-in"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    ElseIf myFlangeStatus = 2 Then
                        myTxt = "Compression flange local for slender flange, examine Eq. F4-13"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                        ' Same kc formula as in F3, here bounded to the range 0.35 to 0.76 before
                        ' entering Mn3.
                        kc = 4 / Math.Sqrt(MyS.T / MyS.tw)
                        myTxt = "Kc = 4/ (T/tw)^0.5= " & Math.Round(kc, 3) & ", but must be greater than 0.35 and smaller than 0.76"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                        kc = Math.Max(kc, 0.35)
                        kc = Math.Min(kc, 0.76)
                        myTxt = "Kc = " & Math.Round(kc, 3)
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                        Mn3 = 0.9 * MyS.E * MyS.Sxx * kc / (lamdaf) ^ 2  'App. EQ. F4-13, pg. 16.1-31
                        myTxt = "Mn3= 0.9 E Sxx Kc/" & Mod_Math.GREEK_Lamda & "^2= " & Math.Round(Mn3, 2) & "k-in, Eq. F4-13"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                        If Mn3 < Mn Then MyEQ = "LRFD 13th: EQ. F4-13"
                        Mn = Math.Min(Mn, Mn3)
                        myTxt = "Mnx= minimum from Mn and Mn3 = " & Math.Round(Mn, 2) & "k-in"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    Else
                        myTxt = "Compression flange local buckling does not apply for compact flanges."
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    End If
                End If

                ' Slender web path (F5). Mn is again set from scratch, starting from compression
                ' flange yielding reduced by rpg.
                If myWebStatus >= 2 And myFlangeStatus >= 0 Then
                    Call MyCalc.Add("<row><c><x v='" & "Section has slender web sections, examine loading according to Section F5" & "'/></c></row>")
                    Call MyCalc.Add("<row><c><x v='" & "Examine compression flange yielding first." & "'/></c></row>")
                    ' rt is computed before alphaw is capped at 10, so rt uses the uncapped alphaw
                    ' while rpg below uses the capped one.
                    alphaw = MyS.T * MyS.tw / (0.5 * (MyS.A - MyS.T * MyS.tw)) 'alpha- factor
                    rt = MyS.bf / Math.Sqrt(12 * (1 + alphaw / 6))

                    myTxt = Mod_Math.GREEK_ALPHA & "w= T x tw /(0.5(A - T x tw))= " & Math.Round(alphaw, 3) & " approximated."
                    Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    alphaw = Math.Min(alphaw, 10)
                    myTxt = Mod_Math.GREEK_ALPHA & "w must be smaller than 10, " & Mod_Math.GREEK_ALPHA & "w= " & Math.Round(alphaw, 3)
                    Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    myTxt = "Rt= bf/[12 (1 + " & Mod_Math.GREEK_ALPHA & "w/6)]^0.5 = " & Math.Round(rt, 3) & "in Eq. pg.16.1-52"
                    Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                    ' rpg lowers strength as T/tw exceeds the 5.7 limit. Example: alphaw=3 gives
                    ' 3/2100=0.001429, and T/tw=200 against 137.3 gives 62.7, so rpg = 1 - 0.0896
                    ' = 0.910.
                    rpg = 1 - (alphaw / (1200 + 300 * alphaw)) * (MyS.T / MyS.tw - 5.7 * Math.Sqrt(MyS.E / MyS.Fy))
                    myTxt = "rpg= 1 - " & Mod_Math.GREEK_ALPHA & "W/(1200 + 300 " & Mod_Math.GREEK_ALPHA & "W) (T/tw - 5.7 (E/Fy)^0.5)= " & Math.Round(rpg, 3) & ",Eq. F5-6"
                    Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                    ' F5-1 flange yielding is the starting Mn that the lateral and flange checks
                    ' below may lower.
                    Mn = rpg * MyS.Fy * MyS.Sxx
                    MyEQ = "LRFD 13th: F5-1"
                    myTxt = "Mn= rpg x Fy x Sxx = " & Math.Round(Mn, 2) & "k-in, Eq. F5-1"
                    Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                    myTxt = "Examine lateral torsional buckling."
                    Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                    'pg. 16.1-31 highlighted
                    Lp = 1.1 * rt * Math.Sqrt(MyS.E / MyS.Fy) / 12
                    myTxt = "Lp= 1.1 Rt (E/Fy)^0.5= " & Math.Round(Lp, 3) & "ft, Eq. F4-7"
                    Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                    ' Lr is needed, and therefore computed, only when Lb exceeds Lp. Otherwise Mn
                    ' stays at the F5-1 value for lateral buckling.
                    If MyB.Lb > Lp Then
                        ' Lr has no J term here. Example: rt=1.89 in and sqrt(29000/35)=28.78 give
                        ' π×1.89×28.78 = 170.9 in, or 14.2 ft.
                        Lr = Math.PI * rt * Math.Sqrt(MyS.E / (0.7 * MyS.Fy)) / 12
                        myTxt = "Lr= " & GREEK_PI & " Rt [E/(0.7 Fy)]^0.5] = " & Math.Round(Lr, 3) & "ft"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                        If MyB.Lb > Lp And MyB.Lb <= Lr Then
                            myTxt = "Lb between Lp and Lr, Eq. F5-3 applies."
                            Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                            ' Fcr drops linearly from Cb·Fy at Lp to 0.7 Cb·Fy at Lr and is then
                            ' capped at Fy, so a large Cb cannot raise it past yield.
                            Fr = MyB.Cb * (MyS.Fy - 0.3 * MyS.Fy * (MyB.Lb - Lp) / (Lr - Lp))
                            myTxt = "Fcr= Cb (Fy - 0.3Fy (Lb-Lp)/(Lr-Lp))= " & Math.Round(Fr, 2) & "ksi, Eq. F5-3"
                            Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                            Fr = Math.Min(Fr, MyS.Fy)
                            myTxt = "Fcr must be smaller than Fy, Fcr= " & Math.Round(Fr, 2) & "ksi"
                            Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                            Mn2 = rpg * Fr * MyS.Sxx
                            myTxt = "Mn2= rpg Fcr Sxx = " & Math.Round(Mn2, 2) & "k-in, Eq. F5-2"
                            Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                            If Mn2 < Mn Then MyEQ = "LRFD 13th: F5-2, F5-3"
                        ElseIf MyB.Lb > Lr Then
                            myTxt = "Lb is greater than Lr Eq. F5-4 applies."
                            Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                            Fr = MyB.Cb * Math.PI ^ 2 * MyS.E / (MyB.Lb * 12 / rt) ^ 2
                            myTxt = "Fcr= Cb " & GREEK_PI & "^2 E/(Lb/Rt)^2 = " & Math.Round(Fr, 2) & "k-in, Eq. F5-4"
                            Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                            Fr = Math.Min(Fr, MyS.Fy)
                            myTxt = "Fcr must be smaller than Fy, Fcr= " & Math.Round(Fr, 2) & "ksi"
                            Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                            Mn2 = rpg * Fr * MyS.Sxx
                            myTxt = "Mn2= rpg Fcr Sxx = " & Math.Round(Mn2, 2) & "k-in, Eq. F5-2"
                            Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                            If Mn2 < Mn Then MyEQ = "LRFD 13th: F5-2, F5-4"
                        End If
                        ' The smaller of flange yielding and lateral buckling is kept in Mn.
                        Mn = Math.Min(Mn2, Mn)
                        myTxt = "Mnx set as smaller of Mn and Mn2, Mnx= " & Math.Round(Mn, 2) & "k-in"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    Else
                        myTxt = "Lateral torsional buckling does not apply for Lb<Lp"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    End If

                    ' Flange local buckling for slender-web sections. alphaw, rt and rpg are
                    ' recomputed with the same formulas and order as above, so they hold the same
                    ' values.
                    If myFlangeStatus > 0 Then
                        Dim kc_int As Double

                        myTxt = Mod_Math.GREEK_ALPHA & "Examine compression flange yielding for non-compact or slender flanges."
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                        alphaw = MyS.T * MyS.tw / (0.5 * (MyS.A - MyS.T * MyS.tw)) 'alpha- factor
                        rt = MyS.bf / Math.Sqrt(12 * (1 + alphaw / 6))
                        alphaw = Math.Min(alphaw, 10)
                        rpg = 1 - (alphaw / (1200 + 300 * alphaw)) * (MyS.T / MyS.tw - 5.7 * Math.Sqrt(MyS.E / MyS.Fy))

                        ' kc_int is bounded to the range 0.35 to 0.76, as in the F4 slender-flange
                        ' case.
                        kc_int = 4 / Math.Sqrt(MyS.T / MyS.tw)
                        myTxt = "Kc= 4/(T/tw)^0.5= " & Math.Round(kc_int, 3)
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                        kc_int = Math.Max(kc_int, 0.35)
                        kc_int = Math.Min(kc_int, 0.76)
                        myTxt = "Kc must be between 0.35 and 0.76, Kc= " & Math.Round(kc_int, 3)
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                        Select Case myFlangeStatus
                            Case 1
                                ' Fcr drops linearly from Fy at lamdapf1 to 0.7 Fy at lamdarf1.
                                Fr = MyS.Fy - 0.3 * MyS.Fy * (lamdaf - lamdapf1) / (lamdarf1 - lamdapf1)
                                myTxt = "Fcr= Fy - 0.3 Fy(" & Mod_Math.GREEK_Lamda & "f - " & Mod_Math.GREEK_Lamda & "p)/(" & Mod_Math.GREEK_Lamda & "r - " & Mod_Math.GREEK_Lamda & "p)=" & Math.Round(Fr, 2) & "ksi, Eq. F5-8"
                                Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                                Mn3 = rpg * Fr * MyS.Sxx
                                myTxt = "Mn3= rpg x Fcr x Sxx= " & Math.Round(Mn3, 2) & "k-in, Eq. F5-8"
                                Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                                If Mn3 < Mn Then MyEQ = "LRFD 13th: F5-7, F5-8"
                            Case 2
                                ' Uses 0.5 bf/tf directly instead of lamdaf. The two are equal
                                ' except for channels, where lamdaf holds the full bf/tf.
                                Fr = 0.9 * MyS.E * kc_int / (0.5 * MyS.bf / MyS.tf) ^ 2
                                myTxt = "Fcr= 0.9 E Kc/(0.5 bf/tf)^2 =" & Math.Round(Fr, 2) & "ksi, Eq. F5-9"
                                Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                                Mn3 = rpg * Fr * MyS.Sxx
                                myTxt = "Mn3= rpg x Fcr x Sxx= " & Math.Round(Mn3, 2) & "k-in, Eq. F5-8"
                                Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                                If Mn3 < Mn Then MyEQ = "LRFD 13th: F5-7, F5-9"
                        End Select

                        ' This block runs only for status 1 or 2, and both cases assign Mn3, so
                        ' the minimum always compares a value set here.
                        Mn = Math.Min(Mn, Mn3)
                        myTxt = "Mnx set as smaller of Mn and Mn3, Mnx= " & Math.Round(Mn, 2) & "k-in"
                        Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    End If
                End If

            End If
            ' This check also runs after the first branch when a custom section has this Type,
            ' unless that branch jumped to output. It then overwrites Mn and MyEQ.
            If MyS.Type = enumSectionType.CirclularTube Then 'HSS round sections and pipe sections that have substantial higher slenderness values.

                myTxt = "Examine steel pipe section, according to Section F8"
                Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                ' Round-tube limits are linear in E/Fy rather than in its square root. With
                ' E/Fy=580 they are 40.6, 179.8 and 261.
                lamdaf = MyS.D / MyS.tP
                lamdaps = 0.07 * MyS.E / MyS.Fy
                lamdarP = 0.31 * MyS.E / MyS.Fy
                lamdarG = 0.45 * MyS.E / MyS.Fy 'Table B4.1, this is for hollow inelastic buckling limit.

                myTxt = Mod_Math.GREEK_Lamda & "= D/tp= " & Math.Round(lamdaf, 3)
                Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                myTxt = Mod_Math.GREEK_Lamda & "p= 0.07 E/Fy= " & Math.Round(lamdaps, 3)
                Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                myTxt = Mod_Math.GREEK_Lamda & "r= 0.31 E/Fy= " & Math.Round(lamdarP, 3)
                Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                myTxt = "Max. permitted " & Mod_Math.GREEK_Lamda & "r= 0.45 E/Fy= " & Math.Round(lamdarG, 3)
                Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")

                ' Beyond the 0.45 E/Fy limit, strength is set to zero and the remaining pipe cases
                ' are skipped.
                If lamdaf > lamdarG Then
                    Mn = 0
                    MyEQ = "LRFD 13th: Pipe Section Lamda>limit Lamda Pg. 16.1-56"
                    myTxt = Mod_Math.GREEK_Lamda & " is greater than permissible limit 0.45 E/Fy= " & Math.Round(lamdarG, 3) & "moment strength set to zero."
                    Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    GoTo SectionOutput
                End If

                ' Example: D/tP=30 is under 40.6, so Mn = Fy·Zxx, the plastic moment.
                If lamdaf <= lamdaps Then
                    Mn = MyS.Fy * MyS.Zxx
                    MyEQ = "LRFD 13th: Mnx Lamda < LamdaP Eq 8.1 pg 16.1-56"
                    myTxt = Mod_Math.GREEK_Lamda & " smaller than " & Mod_Math.GREEK_Lamda & "p, Eq. F8-1 applies pg. 16.1-56"
                    Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    Call MyCalc.Add("<row><c><x v='" & "M" & "'/><s v='" & "n.xx" & "'/><x v='" & "= F" & "'/><s v='" & "y" & "'/><x v='" & "Z" & "'/><s v='" & "xx" & "'/></c><c><x v='" & "= " & Math.Round(Mn, 2) & "k-in, Eq. F8.1 pg. 16.1-56" & "'/></c></row>")
                ElseIf lamdaf > lamdaps And lamdaf <= lamdarP Then
                    ' Example: D/tP=100 gives 0.021×29000/100 = 6.09, so Mn = (6.09 + 50)·Sxx.
                    Mn = (0.021 * MyS.E / (MyS.D / MyS.tP) + MyS.Fy) * MyS.Sxx
                    MyEQ = "LRFD 13th: Mnx LamdaP < Lamda < LamdaR Eq F8-2 pg 16.1-56"
                    myTxt = Mod_Math.GREEK_Lamda & " smaller than " & Mod_Math.GREEK_Lamda & "r, but greater than " & Mod_Math.GREEK_Lamda & "p, Eq. F8.2 applies pg. 16.1-56"
                    Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    Call MyCalc.Add("<row><c><x v='" & "M" & "'/><s v='" & "n.xx" & "'/><x v='" & "= (" & "'/></c><f v='0'><n><x v='" & "0.021 E" & "'/></n><d><x v='" & "D/t" & "'/><s v='" & "p" & "'/></d></f><c><x v='" & "+ F" & "'/><s v='" & "y" & "'/><x v='" & ") S" & "'/><s v='" & "xx" & "'/><x v='" & "= " & Math.Round(Mn, 3) & "k-in, Eq. F8-2" & "'/></c></row>")
                ElseIf lamdaf > lamdarP And lamdaf <= lamdarG Then
                    ' For the slender range, strength is elastic local buckling, which falls in
                    ' inverse proportion to D/tP.
                    Mn = 0.33 * MyS.E * MyS.Sxx / (MyS.D / MyS.tP)
                    MyEQ = "LRFD 13th: Mnx Lamda > LamdaR Eq F8-3, F8-4 pg 16.1-56"
                    myTxt = Mod_Math.GREEK_Lamda & " greater than " & Mod_Math.GREEK_Lamda & "r, Eq. F8-4 applies pg. 16.1-56"
                    Call MyCalc.Add("<row><c><x v='" & myTxt & "'/></c></row>")
                    MyEQ = "LRFD 13th: Mnx, " & Mod_Math.GREEK_Lamda & "greater than Limit maximum " & Mod_Math.GREEK_Lamda & " Eq F8-3, F8-4 pg 16.1-56"
                    Call MyCalc.Add("<row><c><x v='" & "M" & "'/><s v='" & "n.xx" & "'/><x v='" & "= 0.33" & "'/></c><f v='0'><n><x v='" & "E S" & "'/><s v='" & "xx" & "'/></n><d><x v='" & "D/t" & "'/><s v='" & "p" & "'/></d></f><c><x v='" & "= " & Math.Round(Mn, 3) & "k-in, Eq. F8-4" & "'/></c></row>")
                End If

            End If

            ' Starts from the plastic moment Fy·Zxx. The flange and web checks below can lower it,
            ' and a slender web sets it to zero.
            If MyS.Type = enumSectionType.TrangularHSS Then
                Mn = MyS.Fy * MyS.Zxx
                My1 = Mn
                MyEQ = "LRFD 13th: EQ. F7-1"

                ' Here lamdaf holds a clear width bf - 2 tw in inches, not a ratio. lamdaw then
                ' holds the width-to-thickness ratio used by the flange test.
                lamdaf = MyS.bf - 2 * MyS.tw
                ' With E/Fy=580 the flange limits are 26.97 and 33.71. The three If arms cover
                ' every numeric ratio, so myFlangeStatus is reassigned here.
                lamdap = 1.12 * Math.Sqrt(MyS.E / MyS.Fy)
                lamdar = 1.4 * Math.Sqrt(MyS.E / MyS.Fy)
                lamdaw = lamdaf / MyS.tf
                If lamdaw <= lamdap Then
                    myFlangeStatus = 0
                ElseIf lamdaw > lamdap And lamdaw <= lamdar Then
                    myFlangeStatus = 1
                ElseIf lamdaw > lamdar Then
                    myFlangeStatus = 2
                End If

                Select Case myFlangeStatus
                    Case 1
                        ' Example: lamdaw=30 gives 3.57×30×0.04152 - 4 = 0.447, so Mn3 = My1 -
                        ' 0.447(My1 - Fy·Sxx). The next line keeps Mn3 at or below My1.
                        Mn3 = My1 - (My1 - MyS.Fy * MyS.Sxx) * (3.57 * lamdaw * Math.Sqrt(MyS.Fy / MyS.E) - 4) 'Eq. F7-2
                        Mn3 = Math.Min(My1, Mn3)
                        If Mn3 < Mn Then
                            MyEQ = "LRFD 13th: EQ. F7-2"
                        End If
                        Mn = Math.Min(Mn3, Mn)

                    Case 2
                        Dim bfe As Double
                        Dim Ie As Double
                        Dim Sc As Double
                        ' Example: tf=0.25 and lamdaw=45 give 1.92×0.25×24.08×(1 - 0.2033) = 9.21
                        ' in, which is capped at the clear width of 11.25 in.
                        bfe = 1.92 * MyS.tf * Math.Sqrt(MyS.E / MyS.Fy) * (1 - (0.38 / lamdaw) * Math.Sqrt(MyS.E / MyS.Fy)) 'effective flange width
                        bfe = Math.Min(bfe, lamdaf)
                        ' Ie is the inertia about mid-depth of two strips of the ineffective width
                        ' lamdaf - bfe and thickness tf centred at the flange mid-thickness.
                        Ie = 2 * ((lamdaf - bfe) * MyS.tf ^ 3 / 12 + (lamdaf - bfe) * MyS.tf * (0.5 * MyS.D - 0.5 * MyS.tf) ^ 2) 'Equivalent I used in Eq. F7-3
                        ' Ie removes the ineffective strip width, lamdaf - bfe, from each flange,
                        ' counting both its own inertia and its offset from mid-depth. Sc is the
                        ' reduced modulus taken at half depth, so Fy·Sc is then capped at My.
                        Sc = (MyS.Ixx - Ie) / (MyS.D / 2)
                        'Eq. F7-3
                        Mn3 = MyS.Fy * Sc
                        Mn3 = Math.Min(Mn3, My)
                        If Mn3 < Mn Then
                            MyEQ = "LRFD 13th: EQ. F7-3, F7-4"
                        End If
                        Mn = Math.Min(Mn3, Mn)
                    Case 0

                End Select

                ' lamdaw is reused here for the web ratio (D - 2 tf)/tw, replacing the flange
                ' ratio.
                lamdaw = MyS.D - 2 * MyS.tf
                lamdaw = lamdaw / MyS.tw
                ' With E/Fy=580 the web limits are 58.3 and 137.3.
                lamdap = 2.42 * Math.Sqrt(MyS.E / MyS.Fy)
                lamdar = 5.7 * Math.Sqrt(MyS.E / MyS.Fy)

                If lamdaw <= lamdap Then
                    myWebStatus = 0
                ElseIf lamdaw > lamdap And lamdaw <= lamdar Then
                    myWebStatus = 1
                ElseIf lamdaw > lamdar Then
                    myWebStatus = 2
                End If

                Select Case myWebStatus
                    Case 0
                        ' A compact web adds no limit, so Mn keeps the flange result.
                        GoTo SectionOutput
                    ' Example: lamdaw=100 gives 0.305×100×0.04152 - 0.738 = 0.528, so Mn3 = My1 -
                    ' 0.528(My1 - My). Mn changes only when Mn3 is lower.
                    Case 1
                        'Eq. F7-5
                        Mn3 = My1 - (My1 - My) * (0.305 * lamdaw * Math.Sqrt(MyS.Fy / MyS.E) - 0.738)
                        Mn3 = Math.Min(Mn3, My1)

                        If Mn3 < Mn Then
                            MyEQ = "LRFD 13th: F7-5 web local buckling"
                            Mn = Mn3
                        End If
                    ' A slender web overrides any flange result with zero strength.
                    Case 2
                        'Do not use this section under moment loading.
                        Mn = 0
                        MyEQ = "LRFD 13th: HSS slender web, zero moment capacity"
                End Select
            End If


' Every branch and jump ends here, so this row is always the last added to MyCalc.
SectionOutput:
            ' Prints RbX times Mn over 12. Example: RbX=0.9 and Mn=907.5 k-in give 68.06 k-ft, the
            ' same value the Return passes back.
            MyCalc.Add("<row><c><x v='" & Mod_Math.GREEK_PHI & "M" & "'/><s v='" & "n.x" & "'/><x v='" & "= " & MyC.RbX & " x " & Math.Round(Mn, 2) & "k-in/12 in/ft" & "'/></c><c><x v='" & "= " & Math.Round(MyC.RbX * Mn / 12, 2) & "k-ft" & "'/></c></row>")
            'RETURN THE MN VAUE IN FT-KIP
            Return MyC.RbX * Mn / 12.0
        End Function
    End Class
End Module
