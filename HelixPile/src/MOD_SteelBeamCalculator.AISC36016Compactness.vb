' Classifies the plate elements of a steel cross section as compact (0), noncompact or nonslender
' (1), or slender (2) by comparing width-to-thickness ratios with limits built from E and Fy, and
' writes each step as a report row into the caller's MyCalc list. The main function picks a branch
' by section type: W_2U_S_C, W_1U_T or custom sections, pipes, or HSS. Each branch fills four
' ByRef outputs: compression and flexure classes for the flange and for the web. Limits switch
' between welded and rolled values for open-shape flanges, and between bare-steel and composite
' values for pipes and HSS. The return value is the worse of the two compression classes, so the
' flexure classes reach the caller only through the ByRef arguments. Two further functions repeat
' the open-shape web checks on their own, one for compression and one for flexure.
Imports System.Math

Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator


        ''' <summary>
        ''' CLASSIFIES EACH OF THE FLANGE(S) AND WEB OF A STEEL CROSS SECTION
        ''' AND REPORTS WHETHER IT IS COMPACT (==>0), NONCOMPACT OR NONSLENDER (==>1) OR SLENDER (==>2)
        ''' </summary>
        ''' <returns>CLASSIFICATION OF CROSS SECTION AS THE MAX OF CLASFICATION OF ALL FLANGES AND WEB</returns>
        ''' <remarks>REF. AISC 360-16 TABLE B4.1a AND B4.1b</remarks>
        Public Function AISC_36_16_IsCompact(ByRef MyS As SteelBeam, ByRef WebIsCompact As Integer, ByRef WebIsCompactB As Integer, ByRef FlangeIsCompact As Integer, ByRef FlangeIsCompactB As Integer, ByRef MyCalc As List(Of String), Optional ByVal MyCodeIndex As Integer = -1) As Integer
            ' Only the two compression outputs are reset here, so a section type that matches none
            ' of the branches below returns 0. The two flexure outputs are written only inside
            ' those branches.
            FlangeIsCompact = 0
            WebIsCompact = 0
            ' arg, Np, Nr and NLS are reused by every check below and hold only the ratio or limit
            ' of the current step. The web bending step deliberately reuses the arg left by the
            ' web compression step.
            Dim arg As Double
            Dim NLS As Double, Np As Double, Nr As Double
            Dim tmp As String

            ' Flange outstand and web depth come from bf, tf, D, k and tw. The branches are
            ' separate If blocks, so a custom section whose Type is Pipe or HSS runs this branch
            ' first and then has its outputs overwritten by the later branch.
            If MyS.Type = SteelSectionType.W_2U_S_C Or MyS.Type = SteelSectionType.W_1U_T Or MyS.IsCustom Then
                '====TABLE B4.1 ITEM No 1 FOR CASE OF COMPRESSION
                tmp = "Classify section flange for compact/noncompact status, Table B4.1"
                ' Every step appends rows to MyCalc in calculation order. Values are rounded to
                ' three decimals only for the report text, and all comparisons use the unrounded
                ' numbers.
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

                ' coe 0.5 takes half of bf over tf for every type except W_1U_T, which uses the
                ' whole bf. Example: bf = 200 and tf = 10 give λ = 10 with coe 0.5, or 20 with coe
                ' 1.
                Dim coe As Double = 0.5
                If MyS.Type = SteelSectionType.W_1U_T Then coe = 1
                arg = coe * MyS.bf / MyS.tf
                If MyS.Type = SteelSectionType.W_1U_T Then
                    ' The fragment closes the row's first cell early and reopens one at its end,
                    ' so the n/d formula block sits between two text cells in the row added next.
                    tmp = "<x v='" & GREEK_Lamda & "= '/></c><f v='0'><n><x v='b'/><s v='f'/></n><d><x v='t'/><s v='f'/></d></f><c><x v=' = " & Round(arg, 3) & "'/>"
                    MyCalc.Add("<row><c>" & tmp & "</c></row>")
                Else
                    tmp = "<x v='" & GREEK_Lamda & "= '/></c><f v='0'><n><x v='0.5 b'/><s v='f'/></n><d><x v='t'/><s v='f'/></d></f><c><x v=' = " & Round(arg, 3) & "'/>"
                    MyCalc.Add("<row><c>" & tmp & "</c></row>")
                End If

                tmp = "Classify section flange for compression, Table B4.1"
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                ' Kc stays 1 on the welded path, because only the rolled path below recomputes it.
                ' That value is read again by the flexure limit further down.
                Dim Kc As Double = 1
                If MyS.IsWelded Then
                    Nr = 0.64 * (MyS.E / MyS.Fy) ^ 0.5
                    MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 0.64 '/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(Nr, 3) & " welded-built I'/></c></row>")
                Else
                    'TABLE B4.1a ITEM 3 FOR ROLLED I
                    Kc = 4 / Sqrt((MyS.D - 2 * MyS.tf) / MyS.tw)
                    ' Kc is 4 over the square root of the clear web ratio (D - 2 tf)/tw, clamped
                    ' to 0.35..0.76. Example: D = 400, tf = 10 and tw = 8 give a ratio of 47.5 and
                    ' Kc = 0.580, which is inside the range. With E = 200000 and Fy = 350 (E/Fy =
                    ' 571.4), λr = 0.56 sqrt(0.580 × 571.4) ≈ 10.20.
                    Kc = Max(Kc, 0.35)
                    Kc = Min(Kc, 0.76)
                    Nr = 0.56 * ((Kc * MyS.E / MyS.Fy) ^ 0.5)
                    MyCalc.Add("<row><c><x v='Kc= " & Round(Kc, 3) & "'/></c></row>")
                    MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 0.56 '/></c><f v='1'><n><x v='Kc E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(Nr, 3) & "'/></c></row>")
                End If
                ' Flange compression yields only 1 or 2, and a ratio exactly equal to λr counts as
                ' nonslender. For the example, 10 ≤ 10.20, so the rolled flange gets 1.
                If arg <= Nr Then
                    FlangeIsCompact = 1

                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r flanges in compression classified as nonslender Table B4.1a, Item 1."
                Else
                    FlangeIsCompact = 2
                    tmp = GREEK_Lamda & " greater than " & GREEK_Lamda & "r flanges in compression classified as slender Table B4.1a, Item 1."
                End If

                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

                tmp = "Classify flanges in compression/flexure, Table B4.1b, Item 10."
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

                ' λp = 0.38 sqrt(E/Fy) is the same for welded and rolled flanges; with E/Fy =
                ' 571.4 it is about 9.08.
                Np = 0.38 * (MyS.E / MyS.Fy) ^ 0.5
                Dim Kc2 As Double = 1
                Dim NLS2 As Double
                ' Kc is still 1 on the welded path, so NLS2 there is 0.95 sqrt(E/Fy) ≈ 22.71,
                ' against sqrt(E/Fy) ≈ 23.90 for rolled. Kc2 only sets the coefficient printed in
                ' the report row.
                If MyS.IsWelded Then
                    NLS2 = 0.95 * (Kc * MyS.E / MyS.Fy) ^ 0.5
                    Kc2 = 0.95
                Else
                    NLS2 = 1 * (MyS.E / MyS.Fy) ^ 0.5
                End If
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='p'/><x v='= 0.38'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(Np, 3) & ", Flanges in flexure, Table B4.1 Item 1.'/></c></row>")

                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= " & Kc2 & "'/></c><f v='1'><n><x v='Kc E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(NLS2, 3) & ", Flanges in flexure, Table B4.1 Item 3.'/></c></row>")

                ' There are three bands: a ratio ≤ λp gives 0, up to and including λr gives 1, and
                ' above λr gives 2. The λ = 10 flange falls between 9.08 and 23.90, so it is
                ' noncompact in flexure (1).
                If arg <= Np Then
                    FlangeIsCompactB = 0
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p flanges in flexure classified as compact."
                ElseIf arg > Np And arg <= NLS2 Then
                    FlangeIsCompactB = 1
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p  flanges in flexure classified as noncompact."
                ElseIf arg > NLS2 Then
                    FlangeIsCompactB = 2
                    tmp = GREEK_Lamda & " greater than " & GREEK_Lamda & "r flanges in flexure classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

                '======================

                tmp = "Classify webs in compression, Table 4.1a, Item 5."
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

                ' The web ratio uses D - 2k over tw, while the Kc ratio above used D - 2 tf.
                ' Example: D = 400, k = 25 and tw = 8 give 43.75, which exceeds λr = 1.49
                ' sqrt(571.4) ≈ 35.62, so the web is slender in compression (2).
                arg = (MyS.D - MyS.k * 2) / MyS.tw
                Nr = 1.49 * (MyS.E / MyS.Fy) ^ 0.5
                tmp = "<x v='Examine ratio " & GREEK_Lamda & "= '/></c><f v='0'><n><x v='D - 2 k'/></n><d><x v='t'/><s v='w'/></d></f><c><x v=' = " & Round(arg, 3) & "'/>"
                MyCalc.Add("<row><c>" & tmp & "</c></row>")
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 1.49'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(Nr, 3) & ", webs in compression, Table B4.1 Item 10.'/></c></row>")
                If arg <= Nr Then
                    WebIsCompact = 1
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r webs in compression classified as nonslender."
                Else
                    WebIsCompact = 2
                    tmp = GREEK_Lamda & " greater than " & GREEK_Lamda & "r webs in compression classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

                '=======================

                tmp = "Classify webs in bending, Table 4.1, Item 15."
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                ' arg still holds the web ratio from the compression check. Here λp = 3.76
                ' sqrt(E/Fy) ≈ 89.88 and λr = 5.7 sqrt(E/Fy) ≈ 136.26, so the 43.75 web is compact
                ' in bending (0) even though it is slender in compression.
                NLS2 = 5.7 * (MyS.E / MyS.Fy) ^ 0.5
                Np = 3.76 * (MyS.E / MyS.Fy) ^ 0.5
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='p'/><x v='= 3.76'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(Np, 3) & ", webs in bending, Table B4.1 Item 9.'/></c></row>")
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 5.7'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(NLS2, 3) & ", webs in bending, Table B4.1 Item 9.'/></c></row>")

                If arg <= Np Then
                    WebIsCompactB = 0
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p webs in bending classified as compact."
                ElseIf arg > Np And arg <= NLS2 Then
                    WebIsCompactB = 1
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p  webs in bending classified as noncompact."
                ElseIf arg > NLS2 Then
                    WebIsCompactB = 2
                    tmp = GREEK_Lamda & " greater than " & GREEK_Lamda & "r webs in bending classified as slender."
                End If

                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

            End If
            '=================================================

            If MyS.Type = SteelSectionType.Pipe Then
                ' A pipe has a single D/tP ratio for the whole wall, so the web and flange outputs
                ' receive the same class throughout this branch.
                tmp = "Classify pipe section for compact/noncompact status, Table B4.1a Item 9"
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                arg = MyS.D / MyS.tP
                tmp = "Examine ratio " & GREEK_Lamda & "= D/ tp = " & Round(MyS.D, 3) & "/(" & Round(MyS.tP, 3) & ")= " & Round(arg, 3)
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

                If Not MyS.IsComposite Then
                    ' Round-section limits are linear in E/Fy rather than square roots. With E/Fy
                    ' = 571.4, λr is 0.11 × 571.4 ≈ 62.86 for bare steel, or 0.19 × 571.4 ≈ 108.57
                    ' for a composite member.
                    Nr = 0.11 * MyS.E / MyS.Fy
                    tmp = "In uniform compression: " & GREEK_Lamda & "r= 0.11 E/Fy =  " & Round(Nr, 3)
                Else
                    Nr = 0.19 * MyS.E / MyS.Fy
                    tmp = "In uniform compression: " & GREEK_Lamda & "r= 0.19 E/Fy =  " & Round(Nr, 3) & " for composite member Table I1.1a"
                End If
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                ' Bare steel can only get 1 or 2. The composite path adds λp = 0.15 E/Fy ≈ 85.71
                ' and can yield 0, 1 or 2. Example: D = 500 and tP = 6 give λ ≈ 83.3, which is
                ' slender (2) bare but at or below λp, and so 0, when composite.
                If MyS.IsComposite = False Then
                    If arg <= Nr Then
                        WebIsCompact = 1
                        FlangeIsCompact = 1
                        tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r pipe in compression classified as nonslender."
                        MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    Else
                        WebIsCompact = 2
                        FlangeIsCompact = 2
                        tmp = GREEK_Lamda & " greater than " & GREEK_Lamda & "r pipe in compression classified as slender."
                        MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    End If
                Else
                    Dim Np2 As Double = 0.15 * MyS.E / MyS.Fy
                    tmp = "In uniform compression: " & GREEK_Lamda & "p= 0.15 E/Fy =  " & Round(Np2, 3) & " Table I1.1a"
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    ' The composite checks run from the top down: above λr first, then the band
                    ' between λp and λr. Anything at or below λp falls to the Else.
                    If arg > Nr Then
                        WebIsCompact = 2
                        FlangeIsCompact = 2
                        tmp = GREEK_Lamda & " greater than " & GREEK_Lamda & "r pipe in compression classified as slender."
                        MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    ElseIf arg > Np2 And arg <= Nr Then
                        WebIsCompact = 1
                        FlangeIsCompact = 1
                        tmp = GREEK_Lamda & " between " & GREEK_Lamda & "p and " & GREEK_Lamda & "r pipe in compression classified as noncompact."
                        MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    Else
                        WebIsCompact = 0
                        FlangeIsCompact = 0
                        tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p pipe in compression classified as slender."
                        MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    End If
                End If
                ' The λr row text is built in each branch but added once after End If. λp is 0.07
                ' E/Fy ≈ 40.0 bare or 0.09 E/Fy ≈ 51.43 composite, and λr is 0.31 E/Fy ≈ 177.1 for
                ' both.
                If MyS.IsComposite = False Then
                    tmp = "Classify pipe section for compact/noncompact status for flexure, Table B4.1b Item 20"
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    Np = 0.07 * MyS.E / MyS.Fy
                    NLS = 0.31 * MyS.E / MyS.Fy
                    tmp = "In flexure: " & GREEK_Lamda & "p= 0.07 E/Fy =  " & Round(Np, 3)
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    tmp = "In flexure: " & GREEK_Lamda & "r= 0.31 E/Fy =  " & Round(NLS, 3)
                Else

                    tmp = "Classify pipe section for composite compact/noncompact status for flexure, Table I1.1b"
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

                    Np = 0.09 * MyS.E / MyS.Fy
                    NLS = 0.31 * MyS.E / MyS.Fy
                    tmp = "In flexure: " & GREEK_Lamda & "p= 0.09 E/Fy =  " & Round(Np, 3)
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    tmp = "In flexure: " & GREEK_Lamda & "r= 0.31 E/Fy =  " & Round(NLS, 3)
                End If
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                ' The middle band uses a strict < against λr, so a ratio exactly at λr goes to the
                ' Else and gets 2. The open-shape checks above use <= at that boundary.
                If arg <= Np Then
                    WebIsCompactB = 0
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p pipe in flexure classified as compact."
                ElseIf arg > Np And arg < NLS Then
                    WebIsCompactB = 1
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p  pipe in flexure classified as noncompact."
                Else
                    WebIsCompactB = 2
                    tmp = GREEK_Lamda & " greater than " & GREEK_Lamda & "r pipe in flexure classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                ' A pipe has one flexure class, which is copied so both flexure outputs agree.
                FlangeIsCompactB = WebIsCompactB

            End If
            '=================================================
            If MyS.Type = SteelSectionType.HSS Then
                ' The HSS flange ratio is the flat width bf - 2 tP over tP. Bare steel takes λp =
                ' 1.12 and λr = 1.4 times sqrt(E/Fy) (26.77 and 33.47 for E/Fy = 571.4). Composite
                ' takes 2.26 and 3.0 times sqrt(E/Fy) (54.02 and 71.71).
                If MyS.IsComposite = False Then
                    tmp = "Classify hollow structural section for compact/noncompact status, Table B4.1b, Item 17"
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    arg = (MyS.bf - 2 * MyS.tP) / MyS.tP
                    Np = 1.12 * Sqrt(MyS.E / MyS.Fy)
                    NLS = 1.4 * Sqrt(MyS.E / MyS.Fy)
                    tmp = "Examine ratio " & GREEK_Lamda & "= (Bf-2 tp)/ tp = " & Round(MyS.D, 3) & "/(" & Round(MyS.tP, 3) & ")= " & Round(arg, 3)
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    tmp = GREEK_Lamda & "p= 1.12 (E/Fy)^0.5 =  " & Round(Np, 3)
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    tmp = GREEK_Lamda & "r= 1.4 (E/Fy)^0.5 =  " & Round(NLS, 3)
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                Else
                    tmp = "Classify hollow composite structural section for compact/noncompact status, Table I1.1a"
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    arg = (MyS.bf - 2 * MyS.tP) / MyS.tP
                    Np = 2.26 * Sqrt(MyS.E / MyS.Fy)
                    NLS = 3 * Sqrt(MyS.E / MyS.Fy)
                    tmp = "Examine ratio " & GREEK_Lamda & "= (Bf-2 tp)/ tp = " & Round(MyS.D, 3) & "/(" & Round(MyS.tP, 3) & ")= " & Round(arg, 3)
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    tmp = GREEK_Lamda & "p= 2.26 (E/Fy)^0.5 =  " & Round(Np, 3)
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    tmp = GREEK_Lamda & "r= 3.0 (E/Fy)^0.5 =  " & Round(NLS, 3)
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                End If

                ' The flange compression class reuses NLS, the λr just set, and yields only 1 or
                ' 2. Example: bf = 200 and tP = 8 give (200 - 16)/8 = 23, which is nonslender (1)
                ' for both bare and composite.
                If arg <= NLS Then
                    FlangeIsCompact = 1
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r flange HSS in compression classified as nonslender, Table B4.1a, Item 6."
                Else
                    FlangeIsCompact = 2
                    tmp = GREEK_Lamda & " greater than " & GREEK_Lamda & "r flange HSS in compression classified as slender, Table B4.1a, Item 6."
                End If
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

                ' TableRef changes only the table cited in the report text; the class numbers do
                ' not depend on it.
                Dim TableRef As String = " Table B4.1b, Item 17."
                If MyS.IsComposite Then TableRef = " Table I1.1a"
                ' The 23 flange is compact in bending (0), since it is at or below 26.77 bare and
                ' 54.02 composite. A ratio equal to λr gets 2 here, because the middle band tests
                ' < NLS.
                If arg <= Np Then
                    FlangeIsCompactB = 0
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p flange HSS in bending classified as compact," & TableRef
                ElseIf arg > Np And arg < NLS Then
                    FlangeIsCompactB = 1
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p HSS flange in bending classified as noncompact, " & TableRef
                Else
                    FlangeIsCompactB = 2
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p HSS flange in compression classified as slender,  " & TableRef
                End If
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

                ' TableRef is reset for the web compression message, and the composite path
                ' replaces it with its own table name.
                TableRef = " Table B4.1a, Item 6."
                If MyS.IsComposite = False Then
                    tmp = "Examine HSS classification web in flexure, Table B4.1b, Item 19."
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    ' The web ratio uses the depth, (D - 2 tP)/tP, and overwrites the flange ratio
                    ' in arg. λp is 2.42 sqrt(E/Fy) ≈ 57.84 for bare steel, and λr is 5.7
                    ' sqrt(E/Fy) ≈ 136.26.
                    arg = (MyS.D - 2 * MyS.tP) / MyS.tP
                    tmp = "Examine ratio " & GREEK_Lamda & "= (D-2 tp)/ tp = " & Round(MyS.D, 3) & "/(" & Round(MyS.tP, 3) & ")= " & Round(arg, 3)
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

                    Np = 2.42 * Sqrt(MyS.E / MyS.Fy)
                    NLS = 5.7 * Sqrt(MyS.E / MyS.Fy)
                    tmp = GREEK_Lamda & "p= 2.42 (E/Fy)^0.5 =  " & Round(Np, 3)
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    tmp = GREEK_Lamda & "r= 5.7 (E/Fy)^0.5 =  " & Round(NLS, 3)
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                Else
                    tmp = "Examine composite HSS classification web in flexure, Table I1.1b"
                    TableRef = "Table I1.1b"
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    arg = (MyS.D - 2 * MyS.tP) / MyS.tP
                    tmp = "Examine ratio " & GREEK_Lamda & "= (D-2 tp)/ tp = " & Round(MyS.D, 3) & "/(" & Round(MyS.tP, 3) & ")= " & Round(arg, 3)
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

                    ' The composite web raises λp to 3 sqrt(E/Fy) ≈ 71.71 and keeps the same λr as
                    ' bare steel.
                    Np = 3 * Sqrt(MyS.E / MyS.Fy)
                    NLS = 5.7 * Sqrt(MyS.E / MyS.Fy)
                    tmp = GREEK_Lamda & "p= 3 (E/Fy)^0.5 =  " & Round(Np, 3)
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                    tmp = GREEK_Lamda & "r= 5.7 (E/Fy)^0.5 =  " & Round(NLS, 3)
                    MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
                End If
                ' A bare-steel web compression class is judged against λr of 1.4 sqrt(E/Fy), Table
                ' B4.1a Item 6; a composite web against the flexure λr of 5.7 sqrt(E/Fy) set just above.
                If arg <= If(MyS.IsComposite, NLS, 1.4 * Sqrt(MyS.E / MyS.Fy)) Then
                    ' Example: D = 300 and tP = 8 give (300 - 16)/8 = 35.5. That is above the
                    ' bare-steel 33.47, so slender (2), but below the composite 136.26, so
                    ' nonslender (1).
                    WebIsCompact = 1
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r web HSS in compression classified as nonslender, " & TableRef
                Else
                    WebIsCompact = 2
                    tmp = GREEK_Lamda & " greater than " & GREEK_Lamda & "r web HSS in compression classified as slender, " & TableRef
                End If
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

                ' The same 35.5 web is compact in bending (0) against λp ≈ 57.84 bare or 71.71
                ' composite. As with the flange, a ratio equal to λr lands in the Else and gets 2.
                If arg <= Np Then
                    WebIsCompactB = 0
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p HSS in flexure classified as compact."
                ElseIf arg > Np And arg < NLS Then
                    WebIsCompactB = 1
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p HSS in flexure classified as noncompact."
                Else
                    WebIsCompactB = 2
                    tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p HSS in flexure classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

            End If

            ' The flexure outputs do not affect the result. Example: a flange class of 1 and a web
            ' class of 2 return 2, while a type matched by no branch returns the 0 set at the top.
            Return Max(WebIsCompact, FlangeIsCompact)
        End Function

        ''' <summary>
        ''' Shared, so it can be called without an instance. It repeats the open-shape web
        ''' compression step, appends the same rows, and returns 1 or 2 through the function name.
        ''' </summary>
        Public Shared Function AISC_36_16_WebIsCompactCompression(ByRef MyS As SteelBeam, ByRef MyCalc As List(Of String)) As Integer
            '====TABLE B4.1a  ITEM 5 FOR CASE OF COMPRESSION
            Dim tmp As String = "Classify webs in compression, Table 4.1a, Item 5."
            MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")
            ' Same example as the main function: D = 400, k = 25 and tw = 8 give 43.75. That
            ' exceeds 35.62 for E/Fy = 571.4, so the result is 2.
            Dim arg As Double = (MyS.D - MyS.k * 2) / MyS.tw
            Dim Nr As Double = 1.49 * (MyS.E / MyS.Fy) ^ 0.5
            tmp = "<x v='Examine ratio " & GREEK_Lamda & "= '/></c><f v='0'><n><x v='D - 2 k'/></n><d><x v='t'/><s v='w'/></d></f><c><x v=' = " & Round(arg, 3) & "'/>"
            MyCalc.Add("<row><c>" & tmp & "</c></row>")
            MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 1.49'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(Nr, 3) & ", webs in compression, Table B4.1 Item 10.'/></c></row>")
            If arg <= Nr Then
                AISC_36_16_WebIsCompactCompression = 1
                tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r webs in compression classified as nonslender."
            Else
                AISC_36_16_WebIsCompactCompression = 2
                tmp = GREEK_Lamda & " greater than " & GREEK_Lamda & "r webs in compression classified as slender."
            End If
            MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

        End Function
        ''' <summary>
        ''' Instance method that repeats the open-shape web bending check. It computes its own ratio
        ''' from D, k and tw rather than relying on an earlier compression step.
        ''' </summary>
        Public Function AISC_36_16_WebIsCompactFlexure(ByRef MyS As SteelBeam, ByRef MyCalc As List(Of String)) As Integer


            '====TABLE B4.1a FOR CASE OF FLEXURE
            Dim tmp As String = "Classify webs in bending, Table 4.1, Item 15."
            MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")

            Dim arg As Double, Np As Double, NLS As Double
            arg = (MyS.D - MyS.k * 2) / MyS.tw
            NLS = 5.7 * (MyS.E / MyS.Fy) ^ 0.5
            Np = 3.76 * (MyS.E / MyS.Fy) ^ 0.5
            MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='p'/><x v='= 3.76'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(Np, 3) & ", webs in bending, Table B4.1 Item 9.'/></c></row>")
            MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 5.7'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Round(NLS, 3) & ", webs in bending, Table B4.1 Item 9.'/></c></row>")

            ' The bands are the same as in the main function: ≤ λp gives 0, up to and including λr
            ' gives 1, and above λr gives 2. The 43.75 example with E/Fy = 571.4 returns 0.
            If arg <= Np Then
                AISC_36_16_WebIsCompactFlexure = 0
                tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p webs in compression classified as compact."
            ElseIf arg > Np And arg <= NLS Then
                AISC_36_16_WebIsCompactFlexure = 1
                tmp = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p  webs in bending classified as noncompact."
            ElseIf arg > NLS Then
                AISC_36_16_WebIsCompactFlexure = 2
                tmp = GREEK_Lamda & " greater than " & GREEK_Lamda & "r webs in compression classified as slender."
            End If
            MyCalc.Add("<row><c><x v='" & tmp & "'/></c></row>")


        End Function

    End Class
End Module
