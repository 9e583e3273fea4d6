' Computes the factored major-axis (X-X) bending strength of a steel member under AISC 360-16
' Chapter F. It returns that strength in k-ft, writes the governing equation label into MyEQ, and
' appends one display row per step to MyCalc. MyS.Type selects the path. Type 0, Type 3 or a
' custom section gets its flange and web classified and then goes through Sections F2 to F5. Types
' 1 and 9 use the round-pipe rules of F8, and Type 2 uses the HSS rules of F7. Each path keeps a
' running Mn and lowers it with every further limit state, then jumps to or falls through to the
' FIN label, which applies MyC.RbX and converts to k-ft. Any other Type leaves Mn at its default
' of 0.
Imports HelixPile.Mod_Math

Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator

        'This function calculates nominal strength of the major axis bending for steel beam 
        ''' <summary>
        '''This function calculates nominal strength of the major axis bending for steel beam 
        ''' </summary>
        Public Function MuX_AISC_360_16(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, ByRef MyCalc As List(Of String)) As Double

            ' Mn is the running nominal moment in k-in and starts at the Double default of 0. Mn2
            ' and Mn3 hold competing limit-state moments that are folded into Mn with Math.Min, so
            ' the lowest one governs.
            Dim Mn As Double
            Dim Mn2 As Double
            Dim Mn3 As Double
            Dim Mp As Double
            Dim My As Double
            Dim Lp As Double
            Dim Lr As Double
            Dim Fcr As Double
            Dim Rpc As Double
            Dim FL As Double
            Dim Alpha_w As Double
            Dim rt As Double
            Dim Kc As Double

            Dim X1 As Double
            ' FlangeNumber and WebNumber encode the classification: 0 is compact, 1 is non-compact
            ' and 2 is slender. The later If blocks choose the code section from these two codes.
            Dim FlangeNumber As Integer = 0
            Dim lamdaF As Double
            Dim lamdap As Double
            Dim lamdar As Double
            Dim lamdapw As Double
            Dim lamdarw As Double
            Dim WebNumber As Integer = 0

            Dim m As String
            Dim hc As Double
            Dim Rpg As Double
            Dim ts As Double
            Dim Lamdaft As Double

            ' Both moments are in k-in, as the report rows state. Mp is the ceiling the later
            ' branches clamp to, and My feeds the Rpc ratio and the F7 slender-flange cap.
            Mp = MyS.Zxx * MyS.Fy
            My = MyS.Sxx * MyS.Fy

            m = "Plastic moment capacity in X-X Mp.x= Zxx x Fy= " & Math.Round(Mp, 2) & "k-in"
            ' Each report line is appended as a row of markup. Plain text sits in the v attribute
            ' of an x element, and the value is concatenated in without escaping, so the text must
            ' not contain an apostrophe.
            MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

            m = "Yield moment capacity in X-X My.x= Sxx x Fy= " & Math.Round(My, 2) & "k-in"
            MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Then 'I sections, channels singly symmetric, double channels, tubular
                'STEP 1: Examine type of compression flange, slender, non-compact, or compact
                Dim lambdafFactor As Double
                ' Type 3 takes the full bf/tf and every other section takes half of it. With bf =
                ' 10 and tf = 0.5, lamdaF is 10 with the 0.5 factor and 20 with factor 1.
                If MyS.Type <> 3 Then
                    lambdafFactor = 0.5 'lambdaf, factor, 0.5 for I, chanel singly symmetric
                Else
                    lambdafFactor = 1 'lambdaf, factor, 1 for double chanel
                End If

                lamdaF = lambdafFactor * MyS.bf / MyS.tf
                ' With E = 29000 ksi and Fy = 50 ksi, sqrt(E/Fy) is about 24.08, which gives
                ' lamdap ≈ 9.15 and lamdar ≈ 24.08.
                lamdap = 0.38 * (MyS.E / MyS.Fy) ^ 0.5 'lambdap
                lamdar = 1.0 * (MyS.E / MyS.Fy) ^ 0.5 'lambdar

                m = GREEK_Lamda & "f= " & Math.Round(lambdafFactor, 3) & "bf/tf= " & Math.Round(lamdaF, 2)
                MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                m = GREEK_Lamda & "p= 0.38(E/Fy)^0.5= " & Math.Round(lamdap, 2)
                MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                m = GREEK_Lamda & "r= 1.0(E/Fy)^0.5= " & Math.Round(lamdar, 2)
                MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                ' A ratio exactly equal to lamdap counts as compact and one exactly equal to
                ' lamdar counts as non-compact. With the numbers above, lamdaF = 10 is non-compact
                ' and lamdaF = 8 is compact.
                If lamdaF > lamdap And lamdaF <= lamdar Then 'non-compact flange
                    FlangeNumber = 1
                    m = "Flange is non-compact, " & GREEK_Lamda & "f, between " & GREEK_Lamda & "p and " & GREEK_Lamda & "r"
                ElseIf lamdaF > lamdar Then 'slender compression flange 
                    FlangeNumber = 2
                    m = "Flange is slender, " & GREEK_Lamda & "f, greater than " & GREEK_Lamda & "r"
                Else
                    ' Compact flange
                    m = "Flange is compact, " & GREEK_Lamda & "f, smaller equal than " & GREEK_Lamda & "p"
                End If
                MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                'STEP2: Examine web compactness
                hc = MyS.T / MyS.tw
                ' For E = 29000 and Fy = 50 the web limits come to about 90.55 and 137.27. hc here
                ' is the ratio T/tw, not a height.
                lamdapw = 3.76 * Math.Sqrt(MyS.E / MyS.Fy) 'lambdapw
                lamdarw = 5.7 * Math.Sqrt(MyS.E / MyS.Fy) 'lambdarw

                ' hc = 100 gives a non-compact web, hc = 150 a slender web and hc = 80 a compact
                ' web.
                If hc > lamdapw And hc <= lamdarw Then 'non-compact web
                    WebNumber = 1
                    m = "Web is non-compact."
                ElseIf hc > lamdarw Then 'slender web
                    WebNumber = 2
                    m = "Web is slender."
                Else
                    m = "Web is compact."
                End If
                MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                ' L0 is D - tf. The F2 and F4 buckling formulas use it wherever the report shows
                ' ho.
                Dim L0 As Double = MyS.D - MyS.tf

                ' FlangeNumber is only ever 0, 1 or 2, so this block runs for every flange class
                ' when the web is compact. Its lateral-torsional result is the Mn that the F3
                ' block later compares against.
                If WebNumber = 0 And FlangeNumber >= 0 Then

                    'I :  Doubly Symmetric Compact: F2. Doubly symmetric and singly-symmetric I-Shaped Members with Compact Webs Bent About their Major Axis
                    m = "Section F2 applies: Doubly symmetric compact I-Shaped members and channels with compact webs."
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    m = "Examine lateral torsional buckling."
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    'Calculate Lp
                    Lp = 1.76 * MyS.rY * Math.Sqrt(MyS.E / MyS.Fy)
                    ' Lp is converted from inches to feet because MyB.Lb is compared in feet. The
                    ' Fcr formulas multiply Lb by 12 to get inches back. For example, rY = 2 in
                    ' gives 1.76 × 2 × 24.08 ≈ 84.8 in, or about 7.06 ft.
                    Lp *= 1 / 12

                    MyCalc.Add("<row><c><x v='L'/><s v='p'/><x v='= 1.76 r'/><s v='y'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='F'/><s v='y'/></d></f><c><x v=' = " & Math.Round(Lp, 2) & "ft'/></c></row>")

                    ' When Lb ≤ Lp, Mn stays at Mp, because neither the F2-2 nor the F2-4 branch
                    ' below matches. A non-compact or slender flange still continues so that F3
                    ' can lower Mn.
                    If MyB.Lb <= Lp Then
                        Mn = Mp
                        MyEQ = "AISC 360-16: F2-1"

                        m = "Lb is smaller than Lp, lateral torsional buckling is not applicable."
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                        m = "Mnx= Mpx= " & Math.Round(Mn, 2) & "k-in"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                        ' Only a compact flange can finish here. For other flanges, the code goes
                        ' on to compute Lr and the flange local buckling check.
                        If FlangeNumber = 0 Then
                            GoTo FIN
                        End If
                    End If

                    '(second case) Lateral torsional buckling with Lp<= Lp <=Lr
                    'Calculate Lr
                    ts = Math.Sqrt(Math.Sqrt(MyS.Iyy * MyS.Cw) / MyS.Sxx) 'Eq. F2-7
                    m = "rts= (Iyy x Cw)^0.25/Sxx^0.5=" & Math.Round(ts, 3) & ", Eq. F2-7"
                    MyCalc.Add("<row><c><x v='r'/><s v='ts'/><e v='2'/><x v='='/></c><f v='2'><n><x v='(I'/><s v='yy'/><x v=' C'/><s v='w'/><x v=')'/></n><d><x v='S'/><s v='xx'/></d></f><c><x v=' = " & Math.Round(ts ^ 2, 2) & ", Eq. F2-7'/></c></row>")

                    MyCalc.Add("<row><c><x v='r'/><s v='ts'/><x v='= " & Math.Round(ts, 2) & "'/></c></row>")

                    'Calculate C0
                    Dim c0 As Double = 1.0
                    ' For Type 3, c0 comes from L0 and sqrt(Iyy/Cw). Every other section keeps c0
                    ' = 1, which both the Lr and Fcr formulas multiply J by.
                    If MyS.Type = 3 Then  'channel
                        c0 = L0 * 0.5 * Math.Sqrt(MyS.Iyy / MyS.Cw) 'Eq. F2-8B
                        m = "Co= 0.5 Ho (Iyy/Cw)^0.5, Eq. F2-8B"
                        MyCalc.Add("<row><c><x v='c'/><x v='= 0.5 h'/><s v='o'/></c><f v='1'><n><x v='I'/><s v='xx'/></n><d><x v='C'/><s v='w'/></d></f><c><x v=' = " & Math.Round(c0, 2) & ", Eq. F2-8b'/></c></row>")
                    Else
                        m = "c= 1, Eq. F2-8A"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                    End If

                    ' X1 is built in two steps. It first holds 1 + 6.76(0.7·Fy·Sxx·L0/(E·J·c0))²,
                    ' and then becomes sqrt(1 + sqrt of that), which is the bracketed factor of
                    ' Eq. F2-6. Lr is then converted to feet.
                    X1 = 1 + 6.76 * (0.7 * MyS.Fy * MyS.Sxx * L0 / (MyS.E * MyS.J * c0)) ^ 2
                    X1 = Math.Sqrt(1 + Math.Sqrt(X1))
                    Lr = 1.95 * ts * (MyS.E / (0.7 * MyS.Fy)) * Math.Sqrt(MyS.J * c0 / (MyS.Sxx * L0)) * X1 'inches
                    Lr *= 1 / 12
                    MyCalc.Add("<row><c><x v='L'/><s v='r'/><x v='= 1.95 r'/><s v='ts'/></c><f v='0'><n><x v='E'/><s v='steel'/></n><d><x v='0.7 F'/><s v='y'/></d></f><f v='1'><n><x v='        J c'/></n><d><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></d></f><c><x v='[1+(1+6.76'/></c><f v='0'><n><x v='0.7 F'/><s v='y'/><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></n><d><x v='E'/><s v='steel'/><x v='J c'/></d></f><c><x v=')'/><e v='0.5'/></c><c><x v=']'/><e v='0.5'/></c><c><x v=' = " & Math.Round(Lr, 2) & "ft, Eq. F2-6'/></c></row>")

                    ' This is linear interpolation between Mp at Lp and 0.7·Fy·Sxx at Lr, scaled
                    ' by Cb. With Mp = 5000, Sxx = 90, Fy = 50 and Lb halfway between Lp and Lr,
                    ' the result is Cb × (5000 − 1850 × 0.5) = 4075·Cb.
                    If MyB.Lb > Lp And MyB.Lb <= Lr Then
                        m = "Lb is greater than Lp and smaller than Lr, Eq. F2-2 applies."
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                        'Two cases,
                        Mn = MyB.Cb * (Mp - (Mp - 0.7 * MyS.Fy * MyS.Sxx) * ((MyB.Lb - Lp) / (Lr - Lp)))
                        MyCalc.Add("<row><c><x v='M'/><s v='n'/><x v='= Cb [M'/><s v='p'/><x v=' - (M'/><s v='p'/><x v=' - 0.7 F'/><s v='y'/><x v='S'/><s v='xx'/><x v=')'/></c><f v='0'><n><x v='L'/><s v='b'/><x v=' - L'/><s v='p'/></n><d><x v='L'/><s v='r'/><x v='- L'/><s v='p'/></d></f><c><x v=']= " & Math.Round(Mn, 2) & "k-in, Eq. F2-2'/></c></row>")

                        MyEQ = "AISC 360-16: F2-2,  Lp<Lb<=Lr"

                    ElseIf MyB.Lb > Lr Then
                        m = "Lb is greater than Lr, Eq. F2-4 applies."
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                        ' Lb·12 turns the unbraced length back into inches, so the slenderness
                        ' Lb/rts is dimensionless. Mn is then Fcr·Sxx in k-in.
                        Fcr = MyB.Cb * Math.PI ^ 2 * MyS.E / (MyB.Lb * 12 / ts) ^ 2 * Math.Sqrt(1 + 0.078 * MyS.J * c0 / (MyS.Sxx * L0) * (MyB.Lb * 12 / ts) ^ 2)
                        MyCalc.Add("<row><c><x v='F'/><s v='cr'/><x v='='/></c><f v='0'><n><x v='C'/><s v='b'/><x v='" & GREEK_PI & "'/><e v='2'/><x v='E'/></n><d><x v='(L'/><s v='b'/><x v='/r'/><s v='ts'/><x v=')'/><e v='2'/></d></f><c><x v='[1 + 0.078'/></c><f v='0'><n><x v='J c'/></n><d><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></d></f><c><x v='('/></c><f v='0'><n><x v='L'/><s v='b'/></n><d><x v='r'/><s v='ts'/></d></f><c><x v=')'/><e v='2'/></c><c><x v=']'/><e v='0.5'/></c><c><x v=' = " & Math.Round(Fcr, 2) & "ksi, Eq. F2-4'/></c></row>")

                        Mn = Fcr * MyS.Sxx
                        MyCalc.Add("<row><c><x v='M'/><s v='n'/><x v='= F'/><s v='cr'/><x v='S'/><s v='xx'/></c><c><x v='= " & Math.Round(Mn, 2) & "k-in, Eq. F2-3'/></c></row>")

                        MyEQ = "AISC 360-16: F2-4, Lb>Lr"
                    End If

                    ' With Cb above 1, F2-2 or F2-4 can exceed Mp, so Mn is clamped back to the
                    ' plastic moment here.
                    Mn = Math.Min(Mn, Mp)
                    MyCalc.Add("<row><c><x v='However M'/><s v='nx'/><x v=' must be  smaller than M'/><s v='p'/><x v=', thus '/><x v=' M'/><s v='nx'/></c><c><x v='= " & Math.Round(Mn, 2) & "k-in'/></c></row>")

                End If

                ' This block is reached only with a compact web and a non-compact or slender
                ' flange. The Mn coming in is the F2 lateral-torsional result, so the final value
                ' is the lower of that and flange local buckling.
                If WebNumber = 0 And FlangeNumber >= 1 Then 'F3.  One Axis of Symmetry I-Shaped Members with Compact Webs Bent about their Major Axis
                    'Compression flange local buckling, slender, compact, non-compact
                    m = "Examine compression flange local buckling per section F3 for compact web and non-compact or slender flanges."
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    ' lamdaF still holds the lambdafFactor ratio used to classify the flange.
                    m = GREEK_Lamda & "= bf/(2 tf)= " & Math.Round(lamdaF, 2)
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    ' This string is a markup fragment rather than plain text. It closes the
                    ' opening cell, adds a fraction element with numerator n and denominator d,
                    ' and reopens a cell, and the next line wraps it in row and cell tags.
                    m = "<x v='" & GREEK_Lamda & "= '/></c><f v='0'><n><x v='b'/><s v='f'/></n><d><x v='2 t'/><s v='f'/></d></f><c><x v=' = " & Math.Round(lamdaF, 3) & "'/>"
                    MyCalc.Add("<row><c>" & m & "</c></row>")

                    'Mp, Mp >= Mn >= 0.7 My
                    Select Case FlangeNumber 'Equations according to table B4.1b Case 10
                        Case 1 ' non-compact flange
                            ' Mn2 is interpolated on flange slenderness, from Mp at lamdap down to
                            ' 0.7·Fy·Sxx at lamdar. lamdaF exactly at the midpoint gives the
                            ' average of the two values.
                            Mn2 = (Mp - (Mp - 0.7 * MyS.Fy * MyS.Sxx) * ((lamdaF - lamdap) / (lamdar - lamdap)))
                            m = "Non-compact flange, EQ. F3-1 applies."
                            MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                            m = "Mn2=  (Mpx - (Mpx - 0.7 Fy Sxx)  (" & GREEK_Lamda & " - " & GREEK_Lamda & "p/(" & GREEK_Lamda & "r - " & GREEK_Lamda & "p)= " & Math.Round(Mn2, 2) & "k-in,  EQ. F3-1"
                            MyCalc.Add("<row><c><x v='M'/><s v='n2'/><x v='= [M'/><s v='p'/><x v=' - (M'/><s v='p'/><x v=' - 0.7 F'/><s v='y'/><x v='S'/><s v='xx'/><x v=')'/></c><f v='0'><n><x v='" & GREEK_Lamda & "'/><x v=' - " & GREEK_Lamda & "'/><s v='p'/></n><d><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='- " & GREEK_Lamda & "'/><s v='p'/></d></f><c><x v=']= " & Math.Round(Mn2, 2) & "k-in, Eq. F3-1'/></c></row>")
                            MyEQ = "AISC 360-16: F3-1"
                        Case 2 'compression flange with slender flanges
                            m = "Flange is slender, EQ. F3-2 applies."
                            MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                            ' Kc is 4/sqrt(T/tw), clamped to 0.36–0.76. T/tw = 100 gives 0.4,
                            ' which is unchanged, while T/tw = 25 gives 0.8, which is cut to 0.76.
                            Kc = 4 / Math.Sqrt(MyS.T / MyS.tw)

                            MyCalc.Add("<row><c><x v='k'/><s v='c'/><x v='= '/></c><f v='0'><n><x v='4'/></n><d><x v='(h'/><x v='t'/><s v='w'/><x v=')'/><e v='0.5'/></d></f><c><x v='= " & Math.Round(Kc, 3) & ", but greater than 0.36 and smaller than 0.76'/></c></row>")
                            Kc = Math.Max(Kc, 0.36) 'lower bound
                            Kc = Math.Min(Kc, 0.76) 'upper bound
                            MyCalc.Add("<row><c><x v='k'/><s v='c'/></c><c><x v='= " & Math.Round(Kc, 3) & "'/></c></row>")
                            Mn2 = 0.9 * MyS.E * Kc * MyS.Sxx / lamdaF ^ 2
                            MyCalc.Add("<row><c><x v='M'/><s v='n2'/><x v='='/></c><f v='0'><n><x v='0.9 E '/><x v='k'/><s v='c'/><x v='S'/><s v='xx'/></n><d><x v='" & GREEK_Lamda & "'/><e v='2'/></d></f><c><x v='= " & Math.Round(Mn2, 2) & "k-in, Eq. F3-2'/></c></row>")
                            MyEQ = "AISC 360-16: F3-2"
                    End Select

                    ' Mn2 is set in both Select cases because FlangeNumber is 1 or 2 here. The
                    ' jump to FIN skips the F4 and F5 tests, which could not match a compact web
                    ' anyway.
                    Mn = Math.Min(Mn, Mn2) 'lowest of all failure scenarios
                    MyCalc.Add("<row><c><x v='However M'/><s v='nx'/><x v=' must be  smaller than M'/><s v='p'/><x v=', thus '/><x v=' M'/><s v='nx'/></c><c><x v='= " & Math.Round(Mn, 2) & "k-in'/></c></row>")

                    ' MyEQ keeps the label of the flange equation and gets a note appended, even
                    ' when the F2 buckling value is the one that governs.
                    MyEQ = MyEQ & ", Lateral torsional also examined according to F2"
                    GoTo FIN
                End If

                If WebNumber = 1 And FlangeNumber >= 0 Then 'non-compact webs, Section F4, Other I-shaped Members With Compact or Non-compact Webs Bent About the Major Axis
                    'Examine compression flange yielding section F4
                    m = "Non-compact webs, examine compression flange yielding according to section F4"
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    ' Rpc interpolates from Mp/My at lamdapw down to 1 at lamdarw. With Mp/My =
                    ' 1.12 and hc = 110, the ratio is (110 − 90.55)/46.72 ≈ 0.416, which gives Rpc
                    ' ≈ 1.12 − 0.12 × 0.416 ≈ 1.07.
                    If MyS.T / MyS.tw > lamdapw Then
                        Rpc = Mp / My - (Mp / My - 1) * (hc - lamdapw) / (lamdarw - lamdapw)
                        m = "Rpc = [Mp / Myc - (Mp / Myc - 1) * (" & GREEK_Lamda & "- " & GREEK_Lamda & "pw)/(" & GREEK_Lamda & "rw - " & GREEK_Lamda & "pw)]= " & Math.Round(Rpc, 3) & " Eq. F4-9b"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                        MyCalc.Add("<row><c><x v='R'/><s v='pc'/><x v='='/></c><f v='0'><n><x v='M'/><s v='p'/></n><d><x v='M'/><s v='yc'/></d></f><c><x v='-('/></c><f v='0'><n><x v='M'/><s v='p'/></n><d><x v='M'/><s v='yc'/></d></f><c><x v='-1)('/></c><f v='0'><n><x v='" & GREEK_Lamda & "'/><x v=' - " & GREEK_Lamda & "'/><s v='p'/></n><d><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='- " & GREEK_Lamda & "'/><s v='p'/></d></f><c><x v=')= " & Math.Round(Rpc, 2) & " Eq. F4-9b'/></c></row>")
                        ' The clamp keeps Rpc from exceeding the plastic-to-yield ratio. It would
                        ' only act if hc fell below lamdapw.
                        Rpc = Math.Min(Rpc, Mp / My) 'Rpc must be lower than Mp/Myc
                        m = "Rpc must be smaller than Mp/Myc= " & Math.Round(Mp / My, 3) & ", Rpc= " & Math.Round(Rpc, 3)
                        MyCalc.Add("<row><c><x v='R'/><s v='pc'/><x v=' must be smaller than '/></c><f v='0'><n><x v='M'/><s v='p'/></n><d><x v='M'/><s v='yc'/></d></f><c><x v=')= " & Math.Round(Rpc, 2) & " Eq. F4-9b'/></c></row>")
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    Else 'if hc/tw <= lamdapw then
                        Rpc = Mp / My
                        m = "Rpc= Mp/My.x = " & Math.Round(Rpc, 3) & " EQ. F4-9a for hc/tw smaller than " & GREEK_Lamda & "pweb"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                        MyCalc.Add("<row><c><x v='R'/><s v='pc'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='p'/></n><d><x v='M'/><s v='yc'/></d></f><c><x v='= " & Math.Round(Rpc, 2) & " Eq. F4-9a'/></c></row>")
                    End If
                    ' Compression flange yielding, Rpc·Fy·Sxx, becomes the starting Mn. The
                    ' lateral-torsional and flange checks below can only lower it.
                    Mn = Rpc * MyS.Fy * MyS.Sxx
                    MyEQ = "AISC 360-16: F4-1"
                    m = "Mnx= Rpc x Fy x Sxx= " & Math.Round(Mn, 2) & "k-in, Eq. F4-1"
                    MyCalc.Add("<row><c><x v='M'/><s v='n'/><x v='= R'/><s v='pc'/></c><x v=' F'/><s v='y'/><x v=' S'/><s v='xx'/><c><x v='= " & Math.Round(Mn, 2) & "k-in, Eq. F4-1'/></c></row>")

                    'LTB for section F4-
                    m = "Examine lateral torsional buckling"
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    FL = 0.7 * MyS.Fy
                    m = "FL= 0.7 Fy= " & Math.Round(FL, 2) & "ksi, EQ. F4-6a"
                    MyCalc.Add("<row><c><x v='F'/><s v='L'/><x v='= 0.7'/></c><x v=' F'/><s v='y'/><c><x v='= " & Math.Round(FL, 2) & "ksi, Eq. F4-6a'/></c></row>")
                    ' Alpha_w takes T·tw as the web area and treats half of what remains of A as
                    ' one flange. rt then follows from bf and Alpha_w.
                    Alpha_w = MyS.T * MyS.tw / (0.5 * (MyS.A - MyS.T * MyS.tw))
                    m = GREEK_ALPHA & "w= T x tw /(0.5(A - T x tw))= " & Math.Round(Alpha_w, 3) & " approximated."
                    MyCalc.Add("<row><c><x v='" & GREEK_ALPHA & "'/><s v='w'/><x v='= '/></c><f v='0'><n><x v='T x t'/><s v='w'/></n><d><x v='0.5 (A - T x t'/><s v='w'/><x v=')'/></d></f><c><x v='= " & Math.Round(Alpha_w, 3) & " approximated.'/></c></row>")

                    rt = MyS.bf / Math.Sqrt(12 * (1 + Alpha_w / 6))
                    MyCalc.Add("<row><c><x v='R'/><s v='t'/><x v='= '/></c><f v='0'><n><x v='b'/><s v='f'/></n><d><x v='[12 (1 + " & GREEK_ALPHA & "'/><s v='w'/><x v='/6)]'/><e v='0.5'/></d></f><c><x v='= " & Math.Round(rt, 3) & "in, Eq.pg. 16.1-52 '/></c></row>")
                    ' Lp and Lr use rt in place of ry and rts and are converted to feet for
                    ' comparison with Lb. X1 here has no c0 term, so it matches the c = 1 form.
                    Lp = 1.1 * rt * Math.Sqrt(MyS.E / MyS.Fy)
                    Lp *= 1 / 12
                    MyCalc.Add("<row><c><x v='L'/><s v='p'/><x v='= 1.1 R'/><s v='t'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='F'/><s v='y'/></d></f><c><x v='= " & Math.Round(Lp, 3) & "ft, Eq. F4-7'/></c></row>")
                    X1 = 1 + 6.76 * (FL * MyS.Sxx * L0 / (MyS.E * MyS.J)) ^ 2
                    X1 = Math.Sqrt(1 + Math.Sqrt(X1))
                    Lr = 1.95 * rt * (MyS.E / FL) * Math.Sqrt(MyS.J / (MyS.Sxx * L0)) * X1
                    Lr *= 1 / 12 'convert to ft
                    MyCalc.Add("<row><c><x v='L'/><s v='r'/><x v='= 1.95 R'/><s v='t'/></c><f v='0'><n><x v='E'/><s v='steel'/></n><d><x v='0.7 F'/><s v='L'/></d></f><f v='1'><n><x v='          J'/></n><d><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></d></f><c><x v='[1+(1+6.76('/></c><f v='0'><n><x v='F'/><s v='L'/><x v=' S'/><s v='xx'/><x v='h'/><s v='o'/></n><d><x v='E'/><s v='steel'/><x v='J'/></d></f><c><x v=')'/><e v='2'/></c><c><x v=')'/><e v='0.5'/></c><c><x v=']'/><e v='0.5'/></c><c><x v='= " & Math.Round(Lr, 3) & "ft, Eq. F4-8'/></c></row>")
                    ' F4-2 interpolates from Rpc·My at Lp down to FL·Sxx at Lr, scaled by Cb. If
                    ' Lb ≤ Lp, neither branch runs and the yielding value stands.
                    If MyB.Lb > Lp And MyB.Lb <= Lr Then 'Case b) 
                        m = "Case b) Lb greater than Lp, and smaller than Lr, Eq. F4-2 applies"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                        Mn2 = MyB.Cb * (Rpc * My - (Rpc * My - FL * MyS.Sxx) * (MyB.Lb - Lp) / (Lr - Lp))
                        m = "Mn2= Cb (Rpc x Myc - (Rpc x Myc - FL x Sxx) x (Lb - Lp)/(Lr - Lp))= " & Math.Round(Mn2, 2) & "ksi, Eq. F4-2"
                        MyCalc.Add("<row><c><x v='M'/><s v='n2'/><x v='= Cb [R'/><s v='pc'/><x v='M'/><s v='yc'/><x v=' - (R'/><s v='pc'/><x v=' M'/><s v='yc'/><x v=' - F'/><s v='L'/><x v='S'/><s v='xx'/><x v=')'/></c><f v='0'><n><x v='L'/><s v='b'/><x v=' - L'/><s v='p'/></n><d><x v='L'/><s v='r'/><x v='- L'/><s v='p'/></d></f><c><x v=']= " & Math.Round(Mn2, 2) & "k-in, Eq. F4-2'/></c></row>")
                        ' MyEQ is relabelled before the Math.Min on the next line, because only a
                        ' value that is actually lower should change the reported equation.
                        ' Reversing the two lines would make the test always false.
                        If Mn2 < Mn Then MyEQ = "AISC 360-16: EQ. F4-2"
                        Mn = Math.Min(Mn2, Mn)
                        m = "Mnx= minimum from Mn EQ. F4-4 (same as F4-1) and Mn2 = " & Math.Round(Mn, 2) & "ksi "
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                    ElseIf MyB.Lb > Lr Then 'Case C
                        m = "Case c) Lb greater than Lr, Eq. F4-4 applies"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                        ' This has the same form as Eq. F2-4 but with rt in place of rts and no c0
                        ' factor. Lb·12 converts feet to inches.
                        Fcr = MyB.Cb * Math.PI ^ 2 * MyS.E / (MyB.Lb * 12 / rt) ^ 2 * Math.Sqrt(1 + 0.078 * MyS.J / (MyS.Sxx * L0) * (MyB.Lb * 12 / rt) ^ 2)
                        MyCalc.Add("<row><c><x v='F'/><s v='cr'/><x v='='/></c><f v='0'><n><x v='C'/><s v='b'/><x v='" & GREEK_PI & "'/><e v='2'/><x v='E'/></n><d><x v='(L'/><s v='b'/><x v='/r'/><s v='t'/><x v=')'/><e v='2'/></d></f><c><x v='[1 + 0.078'/></c><f v='0'><n><x v='J'/></n><d><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></d></f><c><x v='('/></c><f v='0'><n><x v='L'/><s v='b'/></n><d><x v='r'/><s v='t'/></d></f><c><x v=')'/><e v='2'/></c><c><x v=']'/><e v='0.5'/></c><c><x v=' = " & Math.Round(Fcr, 2) & "ksi, Eq. F4-5'/></c></row>")

                        Mn2 = Fcr * MyS.Sxx
                        MyCalc.Add("<row><c><x v='M'/><s v='n2'/><x v='= F'/><s v='cr'/><x v='S'/><s v='xx'/></c><c><x v='= " & Math.Round(Mn2, 2) & "k-in, Eq. F4-4'/></c></row>")

                        If Mn2 < Mn Then MyEQ = "AISC 360-16: EQ. F4-4"
                        Mn = Math.Min(Mn2, Mn)
                        m = "Mnx= minimum from Mn EQ. F4-4 (same as F4-1) and Mn2 = " & Math.Round(Mn, 2) & "ksi "
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    End If

                    'Examine F4
                    m = "Examine compression flange local buckling"
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                    ' Flange local buckling is checked after lateral-torsional buckling. Each
                    ' check can only lower Mn, and the label moves only when a check governs.
                    If FlangeNumber = 1 Then
                        m = "Flange is non-compact, examine equation F4-13"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                        ' This is a linear drop from Rpc·My at lamdap to FL·Sxx at lamdar, using
                        ' the same flange ratio lamdaF that classified the flange.
                        Mn3 = Rpc * My - (Rpc * My - FL * MyS.Sxx) * (lamdaF - lamdap) / (lamdar - lamdap)
                        MyCalc.Add("<row><c><x v='M'/><s v='n3'/><x v='= R'/><s v='pc'/><x v='M'/><s v='yc'/><x v=' - (R'/><s v='pc'/><x v=' M'/><s v='yc'/><x v=' - F'/><s v='L'/><x v='S'/><s v='xx'/><x v=')'/></c><f v='0'><n><x v='" & GREEK_Lamda & "'/><x v=' - " & GREEK_Lamda & "'/><s v='p'/></n><d><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='- " & GREEK_Lamda & "'/><s v='p'/></d></f><c><x v='= " & Math.Round(Mn3, 2) & "k-in, Eq. F4-12'/></c></row>")
                        If Mn3 < Mn Then MyEQ = "AISC 360-16: EQ. F4-13"
                        Mn = Math.Min(Mn, Mn3)
                        m = "Mnx= minimum from Mn and Mn3 = " & Math.Round(Mn, 2) & "k-in"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                    ElseIf FlangeNumber = 2 Then
                        'slender compression flanges 
                        m = "Compression flange local for slender flange, examine Eq. F4-14"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                        ' In this path Kc has a lower bound of 0.35 rather than the 0.36 used in
                        ' the F3 path. T/tw = 169 gives 4/13 ≈ 0.308, which is raised to 0.35.
                        Kc = 4 / Math.Sqrt(MyS.T / MyS.tw)
                        m = "Kc = 4/ (T/tw)^0.5= " & Math.Round(Kc, 3) & ", but must be greater than 0.35 and smaller than 0.76"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                        Kc = Math.Max(0.35, Kc)
                        Kc = Math.Min(Kc, 0.76)
                        m = "Kc = " & Math.Round(Kc, 3)
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                        Mn3 = 0.9 * MyS.E * MyS.Sxx * Kc / lamdaF ^ 2
                        m = "Mn3= 0.9 E Sxx Kc/" & GREEK_Lamda & "^2= " & Math.Round(Mn3, 2) & "k-in, Eq. F4-13"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                        If Mn3 < Mn Then MyEQ = "AISC 360-16: EQ. F4-14"
                        Mn = Math.Min(Mn, Mn3)
                        m = "Mnx= minimum from Mn and Mn3 = " & Math.Round(Mn, 2) & "k-in"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    Else
                        m = "Compression flange local buckling does not apply for compact flanges."
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    End If

                End If
                ' Any WebNumber of 2 or more leads here. Compression flange yielding with the
                ' reduction factor Rpg sets the starting Mn, which lateral-torsional and flange
                ' buckling can then lower.
                If WebNumber >= 2 And FlangeNumber >= 0 Then 'F5. I-Shaped Members and channels with Slender Webs Bent about their major axis

                    m = "Section has slender web sections, examine loading according to Section F5"
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                    '1. Examine compression flange yield equation F5-1
                    m = "Examine compression flange yielding first."
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                    Alpha_w = MyS.T * MyS.tw / (0.5 * (MyS.A - MyS.T * MyS.tw))
                    rt = MyS.bf / Math.Sqrt(12 * (1 + Alpha_w / 6))
                    m = GREEK_ALPHA & "w= T x tw /(0.5(A - T x tw))= " & Math.Round(Alpha_w, 3) & " approximated."
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                    ' The cap of 10 only reaches Rpg, because rt was already computed from the
                    ' uncapped ratio on the lines above. Moving the cap earlier would change rt.
                    Alpha_w = Math.Min(Alpha_w, 10) 'Table B4.1b note, limit alpha w<10 
                    m = GREEK_ALPHA & "w must be smaller than 10, " & GREEK_ALPHA & "w= " & Math.Round(Alpha_w, 3)
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                    m = "Rt= bf/[12 (1 + " & GREEK_ALPHA & "w/6)]^0.5 = " & Math.Round(rt, 3) & " Pg. 16.1-52"
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                    ' Rpg reduces strength in proportion to how far T/tw exceeds 5.7·sqrt(E/Fy).
                    ' With Alpha_w = 1 and T/tw = 160, it is 1 − (1/1500)(160 − 137.27) ≈ 0.985.
                    Rpg = 1 - (Alpha_w / (1200 + 300 * Alpha_w)) * (MyS.T / MyS.tw - 5.7 * Math.Sqrt(MyS.E / MyS.Fy))
                    m = "rpg= 1 - " & GREEK_ALPHA & "W/(1200 + 300 " & GREEK_ALPHA & "W) (T/tw - 5.7 (E/Fy)^0.5)= " & Math.Round(Rpg, 3) & ",Eq. F5-6"
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                    Mn = Rpg * MyS.Fy * MyS.Sxx
                    MyEQ = "AISC 360-16: F5-1"
                    m = "Mn= rpg x Fy x Sxx = " & Math.Round(Mn, 2) & "k-in, Eq. F5-1"
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                    'Lateral Torsional Buckling
                    m = "Examine lateral torsional buckling."
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                    ' Dividing by 12 gives feet directly. For example, rt = 2 in gives 1.1 × 2 ×
                    ' 24.08 / 12 ≈ 4.42 ft.
                    Lp = 1.1 * rt * Math.Sqrt(MyS.E / MyS.Fy) / 12 'ft
                    m = "Lp= 1.1 Rt (E/Fy)^0.5= " & Math.Round(Lp, 3) & "ft, Eq. F4-7"
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    If MyB.Lb > Lp Then

                        ' Lr here depends only on rt, E and Fy. For rt = 2 in it is π × 2 ×
                        ' sqrt(29000/35) / 12 ≈ 15.1 ft.
                        Lr = Math.PI * rt * Math.Sqrt(MyS.E / (0.7 * MyS.Fy)) / 12
                        m = "Lr= " & GREEK_PI & " Rt [E/(0.7 Fy)]^0.5] = " & Math.Round(Lr, 3) & "ft"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                        'stress, Lb between Lp and Lr (case B)
                        If MyB.Lb > Lp And MyB.Lb <= Lr Then
                            m = "Lb between Lp and Lr, Eq. F5-3 applies."
                            MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                            ' The stress falls linearly from Cb·Fy to Cb·0.7·Fy across Lp to Lr.
                            ' With Lb halfway and Cb = 1.3, the result is 1.3 × 0.85·Fy =
                            ' 1.105·Fy, which the next cap cuts to Fy.
                            Fcr = MyB.Cb * (MyS.Fy - 0.3 * MyS.Fy * (MyB.Lb - Lp) / (Lr - Lp))
                            m = "Fcr= Cb (Fy - 0.3Fy (Lb-Lp)/(Lr-Lp))= " & Math.Round(Fcr, 2) & "ksi, Eq. F5-3"
                            MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                            Fcr = Math.Min(Fcr, MyS.Fy) 'upper limit of Fcr= Fy
                            m = "Fcr must be smaller than Fy, Fcr= " & Math.Round(Fcr, 2) & "ksi"
                            MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                            Mn2 = Rpg * Fcr * MyS.Sxx
                            m = "Mn2= rpg Fcr Sxx = " & Math.Round(Mn2, 2) & "k-in, Eq. F5-2"
                            MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                            If Mn2 < Mn Then MyEQ = "AISC 360-16: F5-2, F5-3"

                        ElseIf MyB.Lb > Lr Then 'stress, Lb greater than Lr (Case C)

                            m = "Lb is greater than Lr Eq. F5-4 applies."
                            MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                            ' Lb·12/rt is the slenderness in inches over inches. Fcr is capped at
                            ' Fy, so short lengths with a large Cb cannot give more than the
                            ' yielding stress.
                            Fcr = MyB.Cb * Math.PI ^ 2 * MyS.E / (MyB.Lb * 12 / rt) ^ 2
                            m = "Fcr= Cb " & GREEK_PI & "^2 E/(Lb/Rt)^2 = " & Math.Round(Fcr, 2) & "k-in, Eq. F5-4"
                            MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                            Fcr = Math.Min(Fcr, MyS.Fy) 'upper limit of Fcr= Fy
                            m = "Fcr must be smaller than Fy, Fcr= " & Math.Round(Fcr, 2) & "ksi"
                            MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                            Mn2 = Rpg * Fcr * MyS.Sxx
                            m = "Mn2= rpg Fcr Sxx = " & Math.Round(Mn2, 2) & "k-in, Eq. F5-2"
                            MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                            If Mn2 < Mn Then MyEQ = "AISC 360-16: F5-2, F5-4"

                        End If
                        ' Lb > Lp covers both inner branches, so Mn2 is always set before this
                        ' Math.Min runs.
                        Mn = Math.Min(Mn2, Mn) 'worst failure scenario 
                        m = "Mnx set as smaller of Mn and Mn2, Mnx= " & Math.Round(Mn, 2) & "k-in"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    Else
                        m = "Lateral torsional buckling does not apply for Lb<Lp"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    End If

                    'Examine flanges for Flange Local Buckling,  noncompact and slender (AISC 360-16 Table B4.1b Case 11), unlikely that flanges are compact in singly symmetric chanels but code allows (i think is a mistake).
                    If FlangeNumber > 0 Then
                        m = GREEK_ALPHA & "Examine compression flange yielding for non-compact or slender flanges."
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                        Alpha_w = MyS.T * MyS.tw / (0.5 * (MyS.A - MyS.T * MyS.tw))
                        rt = MyS.bf / Math.Sqrt(12 * (1 + Alpha_w / 6))
                        Alpha_w = Math.Min(Alpha_w, 10) 'Table B4.1b note, limit alpha w<10
                        Rpg = 1 - (Alpha_w / (1200 + 300 * Alpha_w)) * (MyS.T / MyS.tw - 5.7 * Math.Sqrt(MyS.E / MyS.Fy))
                        Kc = 4 / Math.Sqrt(MyS.T / MyS.tw)
                        m = "Kc= 4/(T/tw)^0.5= " & Math.Round(Kc, 3)
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                        Kc = Math.Max(Kc, 0.35) 'lower bound 
                        Kc = Math.Min(Kc, 0.76) 'upper bound
                        m = "Kc must be between 0.35 and 0.76, Kc= " & Math.Round(Kc, 3)
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                        Select Case FlangeNumber
                            Case 1  ' non-compact flange
                                ' Fcr falls from Fy at lamdap to 0.7·Fy at lamdar. lamdaF a
                                ' quarter of the way along gives 0.925·Fy.
                                Fcr = MyS.Fy - 0.3 * MyS.Fy * (lamdaF - lamdap) / (lamdar - lamdap)
                                m = "Fcr= Fy - 0.3 Fy(" & GREEK_Lamda & "f - " & GREEK_Lamda & "p)/(" & GREEK_Lamda & "r - " & GREEK_Lamda & "p)=" & Math.Round(Fcr, 2) & "ksi, Eq. F5-8"
                                MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                                Mn3 = Rpg * Fcr * MyS.Sxx
                                m = "Mn3= rpg x Fcr x Sxx= " & Math.Round(Mn3, 2) & "k-in, Eq. F5-7"
                                MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                                If Mn3 < Mn Then MyEQ = "AISC 360-10: F5-7, F5-8"

                            Case 2  ' slender  flange
                                ' The slender-flange stress uses 0.5·bf/tf directly rather than
                                ' lamdaF, so it does not apply the factor of 1 that Type 3 used
                                ' for classification.
                                Fcr = 0.9 * MyS.E * Kc / ((0.5 * MyS.bf / MyS.tf) ^ 2)
                                m = "Fcr= 0.9 E Kc/(0.5 bf/tf)^2 =" & Math.Round(Fcr, 2) & "ksi, Eq. F5-9"
                                MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                                Mn3 = Rpg * Fcr * MyS.Sxx
                                m = "Mn3= rpg x Fcr x Sxx= " & Math.Round(Mn3, 2) & "k-in, Eq. F5-7"
                                MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                                If Mn3 < Mn Then MyEQ = "AISC 360-10: F5-7, F5-9"

                        End Select
                        ' FlangeNumber is 1 or 2 inside this If, so one of the two cases has
                        ' always set Mn3.
                        Mn = Math.Min(Mn, Mn3) 'worst failure scenario 
                        m = "Mnx set as smaller of Mn and Mn3, Mnx= " & Math.Round(Mn, 2) & "k-in"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    End If

                End If

            End If

            If MyS.Type = 1 Or MyS.Type = 9 Then 'STEEL PIPE *******
                'F8. Round HSS and Pipes according to AISC 360-16 SECTION 8
                m = "Examine steel pipe section, according to Section F8"
                MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                ' The pipe slenderness is D/tP, and its limits scale with E/Fy rather than its
                ' square root. For E = 29000 and Fy = 50, the three limits are 40.6, 179.8 and
                ' 261.
                Lamdaft = (MyS.D / MyS.tP)
                lamdap = 0.07 * MyS.E / MyS.Fy
                lamdar = 0.31 * MyS.E / MyS.Fy
                Dim lamdaMax As Double = 0.45 * MyS.E / MyS.Fy

                m = GREEK_Lamda & "= D/tp= " & Math.Round(Lamdaft, 3)
                MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                m = GREEK_Lamda & "p= 0.07 E/Fy= " & Math.Round(lamdap, 3)
                MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                m = GREEK_Lamda & "r= 0.31 E/Fy= " & Math.Round(lamdar, 3)
                MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                m = "Max. permitted " & GREEK_Lamda & "r= 0.45 E/Fy= " & Math.Round(lamdaMax, 3)
                MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                ' The test above the maximum limit comes first. The remaining branches then cover
                ' every lower ratio with no gaps, so Mn is always assigned.
                If Lamdaft > lamdaMax Then
                    ' A zero strength still falls through FIN, so the report row is written and
                    ' the function returns 0.
                    Mn = 0

                    MyEQ = "Pipe Section Lamda>limit Lamda Pg. 16.1-56"
                    m = GREEK_Lamda & " is greater than permissible limit 0.45 E/Fy= " & Math.Round(lamdaMax, 3) & "moment strength set to zero."
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    GoTo FIN

                ElseIf Lamdaft <= lamdap Then
                    Mn = MyS.Fy * MyS.Zxx
                    MyEQ = "AISC 360-16: Mnx Lamda < LamdaP Eq F8.1"

                    m = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p, Eq. F8-1 applies"
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                    MyCalc.Add("<row><c><x v='M'/><s v='n.xx'/><x v='= F'/><s v='y'/><x v='Z'/><s v='xx'/></c><c><x v='= " & Math.Round(Mn, 2) & "k-in, Eq. F8.1'/></c></row>")

                ElseIf Lamdaft > lamdap And Lamdaft <= lamdar Then
                    ' The stress term is 0.021·E/(D/t) + Fy. For D/t = 100 this is 6.09 + 50 ≈
                    ' 56.1 ksi times Sxx, capped at Mp below.
                    Mn = (0.021 * MyS.E / (MyS.D / MyS.tP) + MyS.Fy) * MyS.Sxx

                    MyEQ = "AISC 360-16: Mnx LamdaP < Lamda < LamdaR Eq F8-2"

                    m = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r, but greater than " & GREEK_Lamda & "p, Eq. F8.2 applies"
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")

                    MyCalc.Add("<row><c><x v='M'/><s v='n.xx'/><x v='= ('/></c><f v='0'><n><x v='0.021 E'/></n><d><x v='D/t'/><s v='p'/></d></f><c><x v='+ F'/><s v='y'/><x v=') S'/><s v='xx'/><x v='= " & Math.Round(Mn, 3) & "k-in, Eq. F8-2'/></c></row>")

                    If Mn > Mp Then
                        Mn = Math.Min(Mn, Mp)
                        m = "But smaller than Mp, Mn= " & Math.Round(Mn, 3) & "k-in"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    End If

                ElseIf Lamdaft > lamdar And Lamdaft <= lamdaMax Then
                    'pg 16.1-56
                    Mn = 0.33 * MyS.E * MyS.Sxx / (MyS.D / MyS.tP) 'Set as Pn, in this case
                    MyEQ = "AISC 360-16: Mnx Lamda > LamdaR Eq F8-3, F8-4"

                    m = GREEK_Lamda & " greater than " & GREEK_Lamda & "r, Eq. F8-4 applies7"
                    MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    ' The second assignment replaces the label set two lines earlier, so only this
                    ' text reaches the caller.
                    MyEQ = "AISC 360-16: Mnx, " & GREEK_Lamda & "greater than Limit maximum " & GREEK_Lamda & " Eq F8-3, F8-4"
                    MyCalc.Add("<row><c><x v='M'/><s v='n.xx'/><x v='= 0.33'/></c><f v='0'><n><x v='E S'/><s v='xx'/></n><d><x v='D/t'/><s v='p'/></d></f><c><x v='= " & Math.Round(Mn, 3) & "k-in, Eq. F8-4'/></c></row>")

                    If Mn > Mp Then
                        Mn = Math.Min(Mn, Mp)
                        m = "But smaller than Mp, Mn= " & Math.Round(Mn, 3) & "k-in"
                        MyCalc.Add("<row><c><x v='" & m & "'/></c></row>")
                    End If
                End If
            End If

            If MyS.Type = 2 Then
                'HSS  *******
                Mn = MyS.Fy * MyS.Zxx
                Mp = Mn
                MyEQ = "AISC 360-16: EQ. F7-1"
                '1 section F7.1- flange local buckling
                Dim h As Double = MyS.bf - 2 * MyS.tw ' note is 2*tdes-2k in AISC binder, 2tdes is not defined
                lamdap = 1.12 * Math.Sqrt(MyS.E / MyS.Fy)
                lamdar = 1.4 * Math.Sqrt(MyS.E / MyS.Fy)
                ' For bf = 10 and tw = 0.25, h is 9.5 in, and with tf = 0.25, ht = 38. With E =
                ' 29000 and Fy = 50 the limits are about 26.97 and 33.72, so that flange is
                ' slender.
                Dim ht As Double = h / MyS.tf ' Slenderness
                If ht <= lamdap Then
                    FlangeNumber = 0
                ElseIf ht > lamdap And ht <= lamdar Then
                    FlangeNumber = 1
                ElseIf ht > lamdar Then
                    FlangeNumber = 2
                End If
                Select Case FlangeNumber
                    Case 1
                        ' The bracket is 0 when ht equals lamdap, since 3.57 × 26.97 × 0.0415 ≈ 4.
                        ' ht = 30 gives about 0.447, so Mn1 drops 44.7% of the way from Mp towards
                        ' Fy·Sxx.
                        Dim Mn1 As Double = Mp - (Mp - MyS.Fy * MyS.Sxx) * (3.57 * ht * Math.Sqrt(MyS.Fy / MyS.E) - 4) 'Eq. F7-2
                        Mn1 = Math.Min(Mp, Mn1) 'limit to Mp
                        If Mn1 < Mn Then
                            MyEQ = "AISC 360-16: EQ. F7-2"
                        End If
                        Mn = Math.Min(Mn1, Mn) 'check for lower moment
                    Case 2
                        'this is the case for slender webs F7.1b
                        Dim beff As Double, bof As Double, Ierr As Double

                        ' For ht = 38 and tf = 0.25, beff ≈ 46.24 × 0.25 × (1 − 0.241) ≈ 8.78 in.
                        ' That leaves a 0.72 in ineffective strip of h = 9.5. beff is capped at h
                        ' so the strip area cannot go negative.
                        beff = 1.92 * MyS.tf * Math.Sqrt(MyS.E / MyS.Fy) * (1 - (0.38 / ht) * Math.Sqrt(MyS.E / MyS.Fy)) 'Eq. F7-4
                        beff = Math.Min(beff, h) 'limit to h

                        ' This takes the ineffective strip h - beff of the compression flange out
                        ' with the parallel-axis term, and shifts the neutral axis away from it.
                        ' Ierr then divides by the distance to the compression fibre to give a
                        ' section modulus.
                        Dim Ar As Double = (h - beff) * MyS.tf, yr As Double = 0.5 * MyS.D - 0.5 * MyS.tf
                        ' dy is the shift of the centroid after removing area Ar at distance yr,
                        ' taken from the first moment Ar·yr over the area left, A − Ar.
                        Dim dy As Double = Ar * yr / (MyS.A - Ar)
                        bof = Ar * MyS.tf ^ 2 / 12 + Ar * yr ^ 2 + (MyS.A - Ar) * dy ^ 2
                        Ierr = (MyS.Ixx - bof) / (0.5 * MyS.D + dy) 'Eq. F7-5
                        Mn2 = MyS.Fy * Ierr

                        ' The effective-section moment is capped at My, so a slender flange never
                        ' reports more than first yield.
                        Mn2 = Math.Min(Mn2, My) 'limit to My
                        If Mn2 < Mn Then MyEQ = "AISC 360-16: EQ. F7-3, F7-4"
                        Mn = Math.Min(Mn2, Mn) 'lowest moment from web failure scenario cases
                    Case 0
                        ' do nothing. 
                End Select

                'F7.2 Web Local Buckling  
                hc = MyS.D - 2 * MyS.tf
                Dim hcT As Double = hc / MyS.tw
                lamdapw = 2.42 * Math.Sqrt(MyS.E / MyS.Fy)
                lamdarw = 5.7 * Math.Sqrt(MyS.E / MyS.Fy)
                Dim Mpf As Double = MyS.Fy * MyS.Zxx
                Dim Myf As Double = MyS.Fy * MyS.Sxx
                ' lamdapw ≈ 58.3 and lamdarw ≈ 137.3 for E = 29000 and Fy = 50, so hcT = 80 gives
                ' a non-compact web.
                If hcT <= lamdapw Then
                    WebNumber = 0
                ElseIf hcT > lamdapw And hcT <= lamdarw Then
                    WebNumber = 1
                ElseIf hcT > lamdarw Then
                    WebNumber = 2
                End If
                Select Case WebNumber
                    Case 0 'compact web
                        GoTo FIN
                    Case 1 'non-compact web
                        ' Eq. F7-6
                        Mn3 = Mpf - (Mpf - Myf) * (0.305 * hcT * Math.Sqrt(MyS.Fy / MyS.E) - 0.738)
                        Mn3 = Math.Min(Mn3, Mpf) 'upper limit, bending Mp
                        If Mn3 < Mn Then
                            MyEQ = "AISC 360-16: F7-6 web local buckling"
                            Mn = Mn3
                        End If

                    Case 2 'slender web 

                        ' A slender web sets Mn to zero and overrides whatever the flange check
                        ' produced.
                        Mn = 0
                        MyEQ = "AISC 360-16: HSS slender web, zero moment capacity"

                End Select

            End If
' Every path ends here, either by GoTo or by falling through. It is the only place that applies
' the factor and the unit conversion.
FIN:
            ' MyC.RbX multiplies the nominal moment, and dividing by 12 converts k-in to k-ft. For
            ' example, RbX = 0.9 and Mn = 4075 k-in give about 305.6 k-ft.
            MyCalc.Add("<row><c><x v='" & GREEK_PHI & "M'/><s v='n.x'/><x v='= " & Math.Round(MyC.RbX, 3) & " x " & Math.Round(Mn, 2) & "k-in/12 in/ft'/></c><c><x v='= " & Math.Round(MyC.RbX * Mn / 12, 2) & "k-ft'/></c></row>")
            ' The caller receives the factored strength in k-ft, while MyEQ and MyCalc have
            ' already been updated through their ByRef parameters.
            Return MyC.RbX * Mn / 12

        End Function


    End Class
End Module
