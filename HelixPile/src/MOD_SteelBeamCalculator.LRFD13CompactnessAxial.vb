' Classifies a steel section's elements as compact, noncompact or slender by comparing
' width-to-thickness ratios with limits scaled by E/Fy or its square root. It then uses that
' classification to choose the compression buckling equations and return a design stress, and it
' also gives a separate design tensile stress. Each function appends its steps to MyCalc as markup
' rows, so the list reads as a worked calculation in the order the checks run. LRFD_13_IsCompact
' reports only through its ByRef arguments and return value. Fu_Comp_LRFD_13 instead reads
' MyS.WebIsCompact and MyS.FlangeIsCompact, so those fields must already hold a current
' classification before the compression stress is computed.
Imports System.Math
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_SteelCodes
Imports HelixPile.MOD_SteelBeams

Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' Sets four ByRef classification codes: the plain pair for uniform compression and the B
        ''' pair for flexure. Only the two compression outputs are reset on entry, so the flexure
        ''' outputs are written only by a block whose Type test matches.
        ''' </summary>
        Public Function LRFD_13_IsCompact(ByRef MyS As SteelBeam, fa As Double, ByRef WebIsCompact As Integer, ByRef WebIsCompactB As Integer,
                                          ByRef FlangeIsCompact As Integer, ByRef FlangeIsCompactB As Integer, ByRef MyCalc As List(Of String)) As Integer


            'Review legitimacy of compact/non-compact sections for LRFD 13
            'Table B4.1 LRFD 13
            FlangeIsCompact = 0
            WebIsCompact = 0

            ' Custom sections enter this I-shape block whatever their Type. A custom Pipe or
            ' HollowStructural section is then classified again by the later block for its Type,
            ' and that block overwrites all four outputs.
            If MyS.Type = SteelBeamType.W_Standard Or MyS.Type = SteelBeamType.W_Plate Or MyS.IsCustom = True Or MyS.Type = SteelBeamType.C_Top Then
                Dim S As String
                S = "Classify section flange for compact/noncompact status, Table B4.1"
                '------------------
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                '------------------


                'Width thickness for I-section flanges
                '--------------------------------------
                Dim lamda As Double
                Dim lamdaP As Double
                Dim lamdaR As Double
                Dim lamdaW As Double
                Dim lamdaPW As Double
                Dim lamdaRW As Double

                Dim L As Double
                ' W_Plate takes the full bf/tf, while every other type in this block takes half of
                ' it; bf = 8 and tf = 0.5 give L = 8 for a W_Standard section and 16 for a
                ' W_Plate.
                lamda = 0.5
                If MyS.Type = SteelBeamType.W_Plate Then lamda = 1
                L = lamda * MyS.bf / MyS.tf
                ' The paired Ifs only choose the displayed formula. Round affects the text alone,
                ' and every comparison uses the unrounded L.
                If MyS.Type = SteelBeamType.W_Plate Then S = "<x v='" & GREEK_Lamda & "= '/></c><f v='0'><n><x v='b'/><s v='f'/></n><d><x v='t'/><s v='f'/></d></f><c><x v=' = " & Round(L, 3) & "'/>"
                If MyS.Type = SteelBeamType.W_Plate Then MyCalc.Add("<row><c>" & S & "</c></row>")
                If MyS.Type <> SteelBeamType.W_Plate Then S = "<x v='" & GREEK_Lamda & "= '/></c><f v='0'><n><x v='0.5 b'/><s v='f'/></n><d><x v='t'/><s v='f'/></d></f><c><x v=' = " & Round(L, 3) & "'/>"
                If MyS.Type <> SteelBeamType.W_Plate Then MyCalc.Add("<row><c>" & S & "</c></row>")

                '-----------------------------------------
                lamdaR = 0.56 * (MyS.E / MyS.Fy) ^ 0.5
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 0.56 '/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(lamdaR, 3) & "'/></c></row>")

                ' Compression flanges have no noncompact band: L at or below 0.56 (E/Fy)^0.5 is
                ' Compact, and anything above is Slender. With E = 29000 and Fy = 50 the limit is
                ' about 0.56 × 24.08 = 13.49, so L = 8 is Compact and L = 16 is Slender.
                If L <= lamdaR Then
                    FlangeIsCompact = SteelMemberSection.Compact
                    S = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r flanges in compression classified as compact."
                Else
                    FlangeIsCompact = SteelMemberSection.Slender
                    S = GREEK_Lamda & " greater than " & GREEK_Lamda & "r flanges in compression classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")

                S = "Classify flanges in flexure, Table 4.1, Item 1."
                '------------------
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                ' lamdaR now holds the flexure limit and replaces the compression limit above. L
                ' is still the flange ratio, so these flange checks must run before L is replaced
                ' by the web ratio. For the same steel the band runs from about 9.15 to 24.08.
                lamdaP = 0.38 * (MyS.E / MyS.Fy) ^ 0.5
                lamdaR = 1.0 * (MyS.E / MyS.Fy) ^ 0.5

                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='p'/><x v='= 0.38'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(lamdaP, 3) & ", Flanges in flexure, Table B4.1 Item 1.'/></c></row>")
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 1.0'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(lamdaR, 3) & ", Flanges in flexure, Table B4.1 Item 3.'/></c></row>")

                ' A ratio equal to a limit falls on the less slender side: L = lamdaP is Compact
                ' and L = lamdaR is NonCompact.
                If L <= lamdaP Then
                    FlangeIsCompactB = SteelMemberSection.Compact
                    S = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p flanges in flexure classified as compact."
                ElseIf L > lamdaP And L <= lamdaR Then
                    FlangeIsCompactB = SteelMemberSection.NonCompact
                    S = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p  flanges in flexure classified as noncompact."
                ElseIf L > lamdaR Then
                    FlangeIsCompactB = SteelMemberSection.Slender
                    S = GREEK_Lamda & " greater than " & GREEK_Lamda & "r flanges in flexure classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")

                'Width thickness for I-section webs
                '--------------------------------
                S = "Classify webs in compression, Table 4.1, Item 10."
                '------------------
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                ' The web ratio uses D less twice k over tw; D = 12, k = 1 and tw = 0.25 give 40.
                ' This value replaces the flange ratio in L for the rest of the block.
                L = (MyS.D - MyS.k * 2) / MyS.tw
                lamdaR = 1.49 * (MyS.E / MyS.Fy) ^ 0.5

                S = "<x v='Examine ratio " & GREEK_Lamda & "= '/></c><f v='0'><n><x v='D - 2 k'/></n><d><x v='t'/><s v='w'/></d></f><c><x v=' = " & Round(L, 3) & "'/>"
                '------------------
                MyCalc.Add("<row><c>" & S & "</c></row>")
                '------------------
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 1.49'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(lamdaR, 3) & ", webs in compression, Table B4.1 Item 10.'/></c></row>")

                ' As with compression flanges, webs in compression get only Compact or Slender; 40
                ' against 1.49 × 24.08 ≈ 35.9 is Slender.
                If L <= lamdaR Then
                    WebIsCompact = SteelMemberSection.Compact
                    S = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r webs in compression classified as compact."
                Else
                    WebIsCompact = SteelMemberSection.Slender
                    S = GREEK_Lamda & " greater than " & GREEK_Lamda & "r webs in compression classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")

                S = "Classify webs in bending, Table 4.1, Item 9."
                '------------------
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                ' The bending limits are much wider, so one web can be Slender in compression yet
                ' Compact in bending. The ratio of 40 is below 3.76 × 24.08 ≈ 90.5.
                lamdaRW = 5.7 * (MyS.E / MyS.Fy) ^ 0.5
                lamdaPW = 3.76 * (MyS.E / MyS.Fy) ^ 0.5
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='p'/><x v='= 3.76'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(lamdaPW, 3) & ", webs in bending, Table B4.1 Item 9.'/></c></row>")
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 5.7'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(lamdaRW, 3) & ", webs in bending, Table B4.1 Item 9.'/></c></row>")

                If L <= lamdaPW Then
                    WebIsCompactB = SteelMemberSection.Compact
                    S = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p webs in compression classified as compact."
                ElseIf L > lamdaPW And L <= lamdaRW Then
                    WebIsCompactB = SteelMemberSection.NonCompact
                    S = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p  webs in bending classified as noncompact."
                ElseIf L > lamdaRW Then
                    WebIsCompactB = SteelMemberSection.Slender
                    S = GREEK_Lamda & " greater than " & GREEK_Lamda & "r webs in compression classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")

            End If

            ' Pipes are classified by D/tP, with limits proportional to E/Fy itself rather than
            ' its square root. A pipe at or under the compression limit is reported as NonCompact,
            ' never Compact. Web and flange get the same code, so later web-or-flange tests agree.
            If MyS.Type = SteelBeamType.Pipe Then
                Dim S As String
                S = "Classify pipe section for compact/noncompact status, Table B4.1"
                '------------------
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                '------------------


                'Width thickness for pipe sections
                '--------------------------------
                Dim lamda As Double
                Dim lamdaP As Double
                Dim lamdaR As Double

                lamda = MyS.D / MyS.tP
                ' For E = 29000 and Fy = 42 this is 0.11 × 690.5 ≈ 75.95, so D = 10.75 and tP =
                ' 0.5 (ratio 21.5) is NonCompact in compression.
                lamdaR = 0.11 * MyS.E / MyS.Fy

                S = "Examine ratio " & GREEK_Lamda & "= D/ tp = " & Round(MyS.D, 3) & "/(" & Round(MyS.tP, 3) & ")= " & Round(lamda, 3)

                '------------------
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                '------------------

                S = "In uniform compression: " & GREEK_Lamda & "r= 0.11 E/Fy =  " & Round(lamdaR, 3)

                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")

                If lamda <= lamdaR Then
                    WebIsCompact = SteelMemberSection.NonCompact
                    FlangeIsCompact = SteelMemberSection.NonCompact
                    S = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r pipe in compression classified as noncompact."
                Else
                    WebIsCompact = SteelMemberSection.Slender
                    FlangeIsCompact = SteelMemberSection.Slender
                    S = GREEK_Lamda & " greater than " & GREEK_Lamda & "r pipe in compression classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")


                S = "Classify pipe section for compact/noncompact status for flexure, Table B4.1"
                '------------------

                'Width thickness for pipe sections in flexure
                Dim lamdaPP As Double
                Dim lamdaRP As Double
                ' These are about 48.3 and 214.1 for the same steel, so a ratio of 21.5 is Compact
                ' in flexure.
                lamdaPP = 0.07 * MyS.E / MyS.Fy
                lamdaRP = 0.31 * MyS.E / MyS.Fy


                S = "In flexure: " & GREEK_Lamda & "p= 0.07 E/Fy =  " & Round(lamdaPP, 3)
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                S = "In flexure: " & GREEK_Lamda & "r= 0.31 E/Fy =  " & Round(lamdaRP, 3)
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")

                ' The upper test uses a strict less-than, so a ratio exactly equal to lamdaRP goes
                ' to the Else branch and is Slender.
                If lamda <= lamdaPP Then
                    WebIsCompactB = SteelMemberSection.Compact
                    S = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p pipe in flexure classified as compact."
                ElseIf lamda > lamdaPP And lamda < lamdaRP Then
                    WebIsCompactB = SteelMemberSection.NonCompact
                    S = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p  pipe in flexure classified as noncompact."
                Else
                    WebIsCompactB = SteelMemberSection.Slender
                    S = GREEK_Lamda & " greater than " & GREEK_Lamda & "r pipe in flexure classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                FlangeIsCompactB = WebIsCompactB

            End If

            ' Hollow sections use the same D/tP ratio as pipes but with square-root limits. Each
            ' result is copied from the web code into the flange code.
            If MyS.Type = SteelBeamType.HollowStructural Then
                Dim S As String
                S = "Classify hollow structural section for compact/noncompact status, Table B4.1"
                '------------------
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                '------------------


                'Width thickness for HSS
                '--------------------------------
                Dim lamda As Double
                Dim lamdaP As Double
                Dim lamdaR As Double


                lamda = MyS.D / MyS.tP
                ' With E = 29000 and Fy = 46, (E/Fy)^0.5 ≈ 25.11, so lamdaP ≈ 28.12 and lamdaR ≈
                ' 35.15. D = 8 and tP = 0.25 give 32, which is NonCompact.
                lamdaP = 1.12 * Sqrt(MyS.E / MyS.Fy)
                lamdaR = 1.4 * Sqrt(MyS.E / MyS.Fy)

                S = "Examine ratio " & GREEK_Lamda & "= D/ tp = " & Round(MyS.D, 3) & "/(" & Round(MyS.tP, 3) & ")= " & Round(lamda, 3)

                '------------------
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                '------------------
                S = GREEK_Lamda & "p= 1.12 (E/Fy)^0.5 =  " & Round(lamdaP, 3)
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                S = GREEK_Lamda & "r= 1.4 (E/Fy)^0.5 =  " & Round(lamdaR, 3)
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")

                ' A ratio equal to lamdaP stays Compact, but one equal to lamdaR falls to the Else
                ' branch and is Slender.
                If lamda <= lamdaP Then
                    WebIsCompact = SteelMemberSection.Compact
                    S = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p HSS in compression classified as compact, Table B.4-1, Item 12."
                ElseIf lamda > lamdaP And lamda < lamdaR Then
                    WebIsCompact = SteelMemberSection.NonCompact
                    S = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p HSS in compression classified as noncompact, Table B.4-1, Item 12."
                Else
                    WebIsCompact = SteelMemberSection.Slender
                    S = GREEK_Lamda & " greater than " & GREEK_Lamda & "r HSS in compression classified as slender, Table B.4-1, Item 12."
                End If
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                FlangeIsCompact = WebIsCompact

                'Width thickness for HSS for flexure
                '-----------------------------------
                S = "Examine HSS classification in flexure, Table B.4-1, Item 13."
                Dim lamdaPP As Double
                Dim lamdaRP As Double
                ' For the same steel these are about 60.8 and 143.1, so the ratio of 32 is Compact
                ' in bending even though it is NonCompact in compression.
                lamdaPP = 2.42 * Sqrt(MyS.E / MyS.Fy)
                lamdaRP = 5.7 * Sqrt(MyS.E / MyS.Fy)


                S = GREEK_Lamda & "p= 2.42 (E/Fy)^0.5 =  " & Round(lamdaPP, 3)
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                S = GREEK_Lamda & "r= 5.7 (E/Fy)^0.5 =  " & Round(lamdaRP, 3)
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")

                If lamda <= lamdaPP Then
                    WebIsCompactB = SteelMemberSection.Compact
                    S = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p HSS in flexure classified as compact."
                ElseIf lamda > lamdaPP And lamda < lamdaRP Then
                    WebIsCompactB = SteelMemberSection.NonCompact
                    S = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p HSS in flexure classified as noncompact."
                Else
                    WebIsCompactB = SteelMemberSection.Slender
                    S = GREEK_Lamda & " greater than " & GREEK_Lamda & "r HSS in flexure classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                FlangeIsCompactB = WebIsCompactB
            End If


            ' Only the compression codes feed the return, and the flexure codes do not affect it.
            ' A Type matched by no block returns 0, the value set on entry.
            LRFD_13_IsCompact = Max(WebIsCompact, FlangeIsCompact)
        End Function

        ''' <summary>
        ''' Finds the governing kL/r and the elastic buckling stress Fe from it. It then chooses the
        ''' E3 equations when no element is slender, or the E7 equations with a reduction factor Qs
        ''' when one is. The chosen equation label is written into MyEQ, and the result is 0.9 times
        ''' the critical stress FCR.
        ''' </summary>
        Public Function Fu_Comp_LRFD_13(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, fa As Double, ByRef MyEQ As String, ByRef MyCalc As List(Of String)) As Double

            'Design for section K-bracing
            'Kx*Lb/rx or Ky*Ly/ry or Kx*Lx/rx


            Dim K As Double
            Dim L As Double
            Dim midkL_r As Double
            Dim S As String
            Dim MaxLength = Max(MyB.Lx, MyB.Ly)
            MaxLength = Max(MaxLength, MyB.Lb)
            Dim Lambs As Double
            Dim Fe As Double
            Dim FCR As Double
            'Begin by determining max kL/r

            S = "Determine kL/r ratios for all directions."
            MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")

            Dim kLrX As Double
            Dim kLrY As Double
            Dim kLrT As Double


            ' Each length is multiplied by 12 before dividing by a radius, so lengths are taken in
            ' units twelve times those of rX and rY. kLrX pairs Kx with Lb, kLrT pairs Kx with Lx,
            ' and kLrY pairs Ky with Ly.
            kLrX = MyB.Kx * MyB.Lb * 12 / MyS.rX
            kLrY = MyB.Ky * MyB.Ly * 12 / MyS.rY
            kLrT = MyB.Kx * MyB.Lx * 12 / MyS.rX

            MyCalc.Add("<row><c><x v='for flange k'/><s v='x'/></c><f v='0'><n><x v='L'/><s v='b'/></n><d><x v='r'/><s v='x'/></d></f><c><x v=' = " & Round(kLrX, 3) & "'/></c></row>")
            MyCalc.Add("<row><c><x v='for weak axis k'/><s v='y'/></c><f v='0'><n><x v='L'/><s v='y'/></n><d><x v='r'/><s v='y'/></d></f><c><x v=' = " & Round(kLrY, 3) & "'/></c></row>")
            MyCalc.Add("<row><c><x v='for strong axis k'/><s v='x'/></c><f v='0'><n><x v='L'/><s v='x'/></n><d><x v='r'/><s v='x'/></d></f><c><x v=' = " & Round(kLrT, 3) & "'/></c></row>")


            ' The largest ratio governs; 60, 95 and 80 give 95. kLrX is overwritten here, so the
            ' rows printed above are the only record of each direction.
            kLrX = Max(kLrX, kLrY)
            kLrX = Max(kLrX, kLrT)

            midkL_r = kLrX

            S = "Critical kL/r= " & Round(kLrX, 3)
            MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")

            '-------------------------------------------------

            S = "Examine flexural buckling, Section C-E2"
            MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
            Lambs = 4.71 * (MyS.E / MyS.Fy) ^ 0.5
            ' With E = 29000 and kL/r = 100, Fe = 9.8696 × 29000 / 10000 ≈ 28.62 ksi. A kL/r of
            ' exactly 0 makes Fe positive infinity in Double arithmetic, which drives the exponent
            ' to 0 and FCR to Fy in Eq. E3-2.
            Fe = (PI ^ 2 * MyS.E) / (midkL_r ^ 2)

            MyCalc.Add("<row><c><x v='F'/><s v='e'/><x v='=" & GREEK_PI & "'/><e v='2'/></c><f v='0'><n><x v='E'/></n><d><x v='(kL/r)'/><e v='2'/></d></f><c><x v=' = " & Round(Fe, 2) & "ksi, Eq. E3-4'/></c></row>")

            ' check to see if section is compact
            ' 4.71 (sq2 (E/Fy))  determines slender or not
            ' 1.49 Sqrt(E/Fy)  determines compact or slender

            If MyS.WebIsCompact <= SteelMemberSection.NonCompact And MyS.FlangeIsCompact <= SteelMemberSection.NonCompact Then


                MyCalc.Add("<row><c><x v='Compact or noncompact section, limit for flexural buckling kL/r= 4.71'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='F'/><s v='y'/></d></f><c><x v=' = " & Round(Lambs, 2) & "'/></c></row>")
                ' The dividing kL/r is about 113.4 for Fy = 50. With kL/r = 100, Fy/Fe ≈ 1.747,
                ' 0.658^1.747 ≈ 0.481 and FCR ≈ 24.1 ksi, giving a design value of about 21.7 ksi.
                If midkL_r <= Lambs Then
                    ' section is not slender / mark kL/r < 4.71(E/Fy)^0.5
                    S = "kL/r smaller than " & Round(Lambs, 2) & ", Equation E3-2 applies."
                    MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                    FCR = (0.658 ^ (MyS.Fy / Fe)) * MyS.Fy
                    MyCalc.Add("<row><c><x v='F'/><s v='cr'/><x v='= 0.658'/><e v='(Fy/Fe)'/></c><x v='F'/><s v='y'/><c><x v=' = " & Round(FCR, 2) & "ksi, Eq. E3-2'/></c></row>")
                    MyEQ = "LRFD 13: E3-2"
                Else
                    'section is slender
                    S = "kL/r greater than " & Round(Lambs, 2) & ", Equation E3-3 applies."
                    MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                    FCR = 0.877 * Fe
                    S = "Fcr= 0.877 Fe= " & Round(FCR, 2) & "ksi, Eq. E3-3."
                    MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                    MyEQ = "LRFD 13: E3-3"
                End If
            End If


            ' This test is the exact complement of the one above, so exactly one of the two paths
            ' sets FCR and MyEQ. The section counts as slender when either code exceeds
            ' NonCompact.
            If MyS.WebIsCompact > SteelMemberSection.NonCompact Or MyS.FlangeIsCompact > SteelMemberSection.NonCompact Then
                S = "Section is slender for flexural buckling."
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                Dim Qs As Double
                Qs = 1.0
                '-------------------------------------------------
                'Table 7.3
                '-------------------------------------------------

                'For odd sections - we may also need to know if it is stiffened or unstiffened for compression
                Dim lamda As Double
                Dim lamdaP As Double
                Dim lamdaR As Double

                ' These bounds split the ratio into the no-reduction, linear and elastic ranges
                ' for Qs; for E = 29000 and Fy = 50 they are about 13.49 and 24.81.
                lamdaP = 0.56 * Sqrt(MyS.E / MyS.Fy)
                lamdaR = 1.03 * Sqrt(MyS.E / MyS.Fy)


                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='p'/><x v='= 0.56'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(lamdaP, 3) & "'/></c></row>")
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 1.03'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(lamdaR, 3) & "'/></c></row>")

                If MyS.Type = SteelBeamType.W_Standard Or MyS.Type = SteelBeamType.W_Plate Or MyS.Type = SteelBeamType.C_Top Then
                    ' Here W_Standard uses half of bf/tf, as in classification; the other listed
                    ' types use the full bf/tf. A type not listed in this chain leaves L at 0, which
                    ' gives Qs = 1.0.
                    L = MyS.bf / MyS.tf
                    If MyS.Type = SteelBeamType.W_Standard Then L = 0.5 * L
                    S = GREEK_Lamda & "= bf/tf = " & Round(L, 2)
                    MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/>><x v='='/></c><f v='0'><n><x v='b'/><s v='f'/></n><d><x v='t'/><s v='f'/></d></f><c><x v=' = " & Round(L, 2) & "'/></c></row>")

                ElseIf MyS.Type = SteelBeamType.Pipe Then
                    L = MyS.D / MyS.tP
                    S = GREEK_Lamda & "= D/tp = " & Round(L, 2)
                    MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/>><x v='='/></c><f v='0'><n><x v='D'/></n><d><x v='t'/><s v='p'/></d></f><c><x v=' = " & Round(L, 2) & "'/></c></row>")

                ElseIf MyS.Type = SteelBeamType.HollowStructural Then
                    ' The width is reduced by four wall thicknesses; D = 8 and tP = 0.25 give (8 −
                    ' 1)/0.25 = 28.
                    L = (MyS.D - 4 * MyS.tP) / MyS.tP
                    S = GREEK_Lamda & "= (D-4/tp)/tp = " & Round(L, 2)
                    MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/>><x v='='/></c><f v='0'><n><x v='D - 4 t'/><s v='p'/></n><d><x v='t'/><s v='p'/></d></f><c><x v=' = " & Round(L, 2) & "'/></c></row>")

                End If

                S = "Determine Qs for unstiffened elements"
                MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")

                ' Pipes bypass the lamdaP and lamdaR bands and always use this expression. With E
                ' = 29000, Fy = 42 and D/t = 80 it gives 1102/3360 + 2/3 ≈ 0.995.
                If MyS.Type = SteelBeamType.Pipe Then
                    Qs = 0.038 * MyS.E / (MyS.Fy * L) + 2 / 3
                    MyCalc.Add("<row><c><x v='Q= 0.038 E/(Fy D/t) + 2/3 = " & Round(Qs, 3) & ", round HSS, Section E7.2'/></c></row>")
                ElseIf L <= lamdaP Then
                    Qs = 1.0
                    MyCalc.Add("<row><c><x v='Q'/><s v='s'/><x v='= 1.0 Eq. E7-4'/></c></row>")

                ElseIf L > lamdaP And L < lamdaR Then
                    '---------------------------------------
                    Qs = 1.415 - 0.74 * L * Sqrt(MyS.Fy / MyS.E)
                    ' The linear expression gives about 1.0 at lamdaP, so Qs is nearly continuous
                    ' there. L = 16 with Fy = 50 gives 1.415 − 0.74 × 16 × 0.04152 ≈ 0.923.
                    S = "Qs= 1.415 - 0.74 " & GREEK_Lamda & " (Fy/E)^0.5= " & Round(Qs, 3) & " Eq. E7-5"
                    MyCalc.Add("<row><c><x v='Q'/><s v='s'/><x v='= 1.415 - 0.74 " & GREEK_Lamda & "'/></c><f v='1'><n><x v='   F'/><s v='y'/></n><d><x v='E'/><s v='s'/></d></f><c><x v=' = " & Round(Qs, 3) & ", Eq. E7-5'/></c></row>")
                Else
                    ' Above the band Qs falls as 1/L²: L = 30 gives 0.69 × 29000 / (50 × 900) ≈
                    ' 0.445. A ratio exactly equal to lamdaR lands here because the band test uses
                    ' a strict less-than.
                    Qs = 0.69 * MyS.E / (MyS.Fy * L ^ 2)
                    MyCalc.Add("<row><c><x v='Q'/><s v='s'/><x v='= 0.69'/></c><f v='0'><n><x v='   E'/></n><d><x v='F'/><s v='y'/><x v='" & GREEK_Lamda & "'/><e v='2'/></d></f><c><x v=' = " & Round(Qs, 3) & ", Eq. E7-6'/></c></row>")
                End If

                ' Qs lowers the effective yield stress, which raises the dividing kL/r. With Qs =
                ' 0.923 and Fy = 50 it becomes 4.71 × (29000/46.15)^0.5 ≈ 118.1 instead of about
                ' 113.4.
                Lambs = 4.71 * (MyS.E / (Qs * MyS.Fy)) ^ 0.5

                MyCalc.Add("<row><c><x v='Limit kL/r= 4.71'/></c><f v='1'><n><x v='  E'/><s v='steel'/></n><d><x v='Qs F'/><s v='y'/></d></f><c><x v=' = " & Round(Lambs, 2) & "'/></c></row>")


                If midkL_r <= Lambs Then
                    ' section is not slender / mark kL/r < 4.71(E/Fy)^0.5
                    S = "kL/r smaller than " & Round(Lambs, 2) & ", Eq. E7-2 applies"
                    MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")
                    ' Qs appears both in the exponent and as a multiplier, so as kL/r approaches 0
                    ' this tends to Qs × Fy rather than Fy.
                    FCR = Qs * 0.658 ^ (Qs * MyS.Fy / Fe) * MyS.Fy

                    MyCalc.Add("<row><c><x v='F'/><s v='cr'/><x v='= Q'/><s v='s'/></c><x v='0.658'/><e v='(Qs Fy/Fe)'/><c><x v='F'/><s v='y'/><x v=' = " & Round(FCR, 2) & " ksi, Eq. E7-2'/></c></row>")
                    MyEQ = "LRFD 13: E7-2"
                Else
                    'section is slender

                    S = "kL/r greater than " & Round(Lambs, 2) & ", Eq. E7-3 applies"
                    MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")

                    ' Past the limit FCR is the same elastic value as Eq. E3-3 and does not depend
                    ' on Qs.
                    FCR = 0.877 * Fe

                    MyCalc.Add("<row><c><x v='F'/><s v='cr'/><x v='= 0.877 F'/><s v='e'/><x v='= " & Round(FCR, 2) & "ksi, Eq. E7-3'/></c></row>")
                    MyEQ = "LRFD 13: E7-3"
                End If
            End If

            ' The report shows 0.9 FCR rounded to two places, while the returned value below is
            ' unrounded.
            MyCalc.Add("<row><c><x v='Design F'/><s v='u'/><x v='= 0.9 F'/><s v='cr'/><x v='= " & Round(0.9 * FCR, 2) & "ksi'/></c></row>")

            Fu_Comp_LRFD_13 = FCR * 0.9

        End Function

        ''' <summary>
        ''' Design tensile stress is 0.9 Fy with no check on the section's elements; Fy = 50 gives
        ''' 45 ksi. The step is appended to MyCalc before the value is returned.
        ''' </summary>
        Public Function Fu_Tens_LRFD_13(ByRef MyS As SteelBeam, ByRef MyCalc As List(Of String))

            Dim S As String
            S = "Design tensile stress Fut= 0.9 x Fy= 0.9 x " & Round(MyS.Fy, 2) & "ksi= " & Round(MyS.Fy * 0.9, 2) & "ksi"
            MyCalc.Add("<row><c><x v='" & S & "'/></c></row>")

            Fu_Tens_LRFD_13 = MyS.Fy * 0.9

        End Function


    End Class

End Module
