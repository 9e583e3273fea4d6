' Classifies a steel section's elements as compact (0), noncompact (1) or slender (2) from
' width-to-thickness limits, then computes the axial compressive and tensile design stresses.
' Every step is written as an XML-like row appended to MyCalc. AISC_36_10_IsCompact returns its
' four flags through ByRef arguments, for uniform compression and for flexure. Fu_Comp_AISC_360_10
' does not read those arguments; it branches on MyS.WebIsCompact and MyS.FlangeIsCompact, which
' the classifier never writes, so those fields must already hold a classification before it is
' called. Both stress functions scale the nominal stress by a factor taken from the Steel_Code.
Imports HelixPile.MOD_Math_Integration
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Numerics
Imports HelixPile.MOD_Forms

Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' Branches on MyS.Type. Types 0, 3 and 10, and any section with IsCustom set, are checked
        ''' for flanges and web. Type 1 is checked as a pipe and type 2 as HSS. Any other type only
        ''' gets the initial reset of the compression flags. The flexure flags (the B arguments) are
        ''' not reset here, so they keep the caller's values when no branch runs.
        ''' </summary>
        Public Function AISC_36_10_IsCompact(ByRef MyS As SteelBeam, fa As Double, ByRef WebIsCompact As Integer, ByRef WebIsCompactB As Integer, ByRef FlangeIsCompact As Integer, ByRef FlangeIsCompactB As Integer, ByRef MyCalc As List(Of String)) As Integer
            ' la holds the current slenderness ratio, and lr and l2 hold the lower and upper
            ' limits being compared against. All three are overwritten as each element is
            ' classified.
            Dim la, lr As Double
            Dim S1 As String
            ' Resetting both compression flags to 0 means an unhandled section type returns 0
            ' (compact).
            FlangeIsCompact = 0
            WebIsCompact = 0
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 10 Then
                S1 = "Classify section flange for compact/noncompact status, Table B4.1"
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                ' Lem halves the flange width for types other than 3, giving 0.5 bf/tf, while type
                ' 3 uses the full bf/tf. For example, bf = 8 and tf = 0.5 give 8 for type 0 but 16
                ' for type 3.
                Dim Lem As Double = 0.5
                If (MyS.Type = 3) Then Lem = 1.0
                la = Lem * MyS.bf / MyS.tf
                If (MyS.Type = 3) Then
                    S1 = "<x v='" & GREEK_Lamda & "= '/></c><f v='0'><n><x v='b'/><s v='f'/></n><d><x v='t'/><s v='f'/></d></f><c><x v=' = " & Math.Round(la, 3) & "'/>"
                    MyCalc.Add("<row><c>" & S1 & "</c></row>")
                Else
                    S1 = "<x v='" & GREEK_Lamda & "= '/></c><f v='0'><n><x v='0.5 b'/><s v='f'/></n><d><x v='t'/><s v='f'/></d></f><c><x v=' = " & Math.Round(la, 3) & "'/>"
                    MyCalc.Add("<row><c>" & S1 & "</c></row>")
                End If
                ' With E = 29000 and Fy = 50, sqrt(E/Fy) = 24.083, so this limit is 13.487. Only
                ' two outcomes are possible here: compact (0) or slender (2).
                lr = 0.56 * (MyS.E / MyS.Fy) ^ 0.5
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 0.56 '/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Math.Round(lr, 3) & "'/></c></row>")
                If la <= lr Then
                    FlangeIsCompact = 0
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r flanges in compression classified as compact."
                Else
                    FlangeIsCompact = 2
                    S1 = GREEK_Lamda & " greater than " & GREEK_Lamda & "r flanges in compression classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")

                S1 = "Classify flanges in flexure, Table 4.1, Item 1."
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                ' The flexure check reuses the flange ratio la computed above. With E = 29000 and
                ' Fy = 50, the limits are 9.152 (compact) and 24.083 (slender). A flange ratio of
                ' 12 therefore gives FlangeIsCompactB = 1.
                lr = 0.38 * (MyS.E / MyS.Fy) ^ 0.5
                Dim l2 = 1.0 * (MyS.E / MyS.Fy) ^ 0.5
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='p'/><x v='= 0.38'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Math.Round(lr, 3) & ", Flanges in flexure, Table B4.1 Item 1.'/></c></row>")
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 1.0'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Math.Round(l2, 3) & ", Flanges in flexure, Table B4.1 Item 3.'/></c></row>")
                If la <= lr Then
                    FlangeIsCompactB = 0
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p flanges in flexure classified as compact."
                ElseIf la > lr And la <= l2 Then
                    FlangeIsCompactB = 1
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p  flanges in flexure classified as noncompact."
                ElseIf la > l2 Then
                    FlangeIsCompactB = 2
                    S1 = GREEK_Lamda & " greater than " & GREEK_Lamda & "r flanges in flexure classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")

                S1 = "Classify webs in compression, Table 4.1, Item 5."
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                ' The clear web height subtracts k at top and bottom. This same la is reused below
                ' for the web bending check, so this line must come before that block.
                la = (MyS.D - MyS.k * 2) / MyS.tw
                ' With E = 29000 and Fy = 50, this limit is 35.884. A web ratio of 40 therefore
                ' sets WebIsCompact = 2.
                lr = 1.49 * (MyS.E / MyS.Fy) ^ 0.5
                S1 = "<x v='Examine ratio " & GREEK_Lamda & "= '/></c><f v='0'><n><x v='D - 2 k'/></n><d><x v='t'/><s v='w'/></d></f><c><x v=' = " & Math.Round(la, 3) & "'/>"
                MyCalc.Add("<row><c>" & S1 & "</c></row>")
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 1.49'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Math.Round(lr, 3) & ", webs in compression, Table B4.1 Item 10.'/></c></row>")
                If la <= lr Then
                    WebIsCompact = 0
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r webs in compression classified as compact."
                Else
                    WebIsCompact = 2
                    S1 = GREEK_Lamda & " greater than " & GREEK_Lamda & "r webs in compression classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")

                S1 = "Classify webs in bending, Table 4.1, Item 15."
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                ' l2 and lr are reassigned here for the web bending limits. With E = 29000 and Fy
                ' = 50 they are 137.27 and 90.553, so a web ratio of 40 gives WebIsCompactB = 0.
                l2 = 5.7 * (MyS.E / MyS.Fy) ^ 0.5
                lr = 3.76 * (MyS.E / MyS.Fy) ^ 0.5
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='p'/><x v='= 3.76'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Math.Round(lr, 3) & ", webs in bending, Table B4.1 Item 9.'/></c></row>")
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 5.7'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Math.Round(l2, 3) & ", webs in bending, Table B4.1 Item 9.'/></c></row>")
                If la <= lr Then
                    WebIsCompactB = 0
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p webs in compression classified as compact."
                ElseIf la > lr And la <= l2 Then
                    WebIsCompactB = 1
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p  webs in bending classified as noncompact."
                ElseIf la > l2 Then
                    WebIsCompactB = 2
                    S1 = GREEK_Lamda & " greater than " & GREEK_Lamda & "r webs in compression classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")


            End If
            ' Pipes use D/tP against limits that are linear in E/Fy, not its square root. Web and
            ' flange flags are set together because a pipe has only one element.
            If MyS.Type = 1 Then
                S1 = "Classify pipe section for compact/noncompact status, Table B4.1"
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                la = MyS.D / MyS.tP
                ' With E = 29000 and Fy = 50, this limit is 63.8. A pipe with D/tP = 50 falls
                ' under it and is flagged 1 in compression, not 0.
                lr = 0.11 * MyS.E / MyS.Fy
                S1 = "Examine ratio " & GREEK_Lamda & "= D/ tp = " & Math.Round(MyS.D, 3) & "/(" & Math.Round(MyS.tP, 3) & ")= " & Math.Round(la, 3)
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                S1 = "In uniform compression: " & GREEK_Lamda & "r= 0.11 E/Fy =  " & Math.Round(lr, 3)
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                If la <= lr Then
                    WebIsCompact = 1
                    FlangeIsCompact = 1
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r pipe in compression classified as noncompact."
                Else
                    WebIsCompact = 2
                    FlangeIsCompact = 2
                    S1 = GREEK_Lamda & " greater than " & GREEK_Lamda & "r pipe in compression classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                S1 = "Classify pipe section for compact/noncompact status for flexure, Table B4.1"
                ' With E = 29000 and Fy = 50, the flexure limits are 40.6 and 179.8. The middle
                ' band excludes l2, so a ratio equal to l2 falls to the slender case.
                lr = 0.07 * MyS.E / MyS.Fy
                Dim l2 = 0.31 * MyS.E / MyS.Fy
                S1 = "In flexure: " & GREEK_Lamda & "p= 0.07 E/Fy =  " & Math.Round(lr, 3)
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                S1 = "In flexure: " & GREEK_Lamda & "r= 0.31 E/Fy =  " & Math.Round(l2, 3)
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                If la <= lr Then
                    WebIsCompactB = 0
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p pipe in flexure classified as compact."
                ElseIf la > lr And la < l2 Then
                    WebIsCompactB = 1
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p  pipe in flexure classified as noncompact."
                Else
                    WebIsCompactB = 2
                    S1 = GREEK_Lamda & " greater than " & GREEK_Lamda & "r pipe in flexure classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                ' The flange flexure flag mirrors the web flag, so callers see the same pipe
                ' classification for both.
                FlangeIsCompactB = WebIsCompactB
            End If
            ' HSS uses the same D/tP ratio for both checks. The compression limits with E = 29000
            ' and Fy = 50 are 26.973 and 33.716. A ratio equal to l2 is classed slender.
            If MyS.Type = 2 Then 'HSS
                S1 = "Classify hollow structural section for compact/noncompact status, Table B4.1, Item 17"
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                la = MyS.D / MyS.tP
                lr = 1.12 * Math.Sqrt(MyS.E / MyS.Fy)
                Dim l2 As Double = 1.4 * Math.Sqrt(MyS.E / MyS.Fy)
                S1 = "Examine ratio " & GREEK_Lamda & "= D/ tp = " & Math.Round(MyS.D, 3) & "/(" & Math.Round(MyS.tP, 3) & ")= " & Math.Round(la, 3)
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                S1 = GREEK_Lamda & "p= 1.12 (E/Fy)^0.5 =  " & Math.Round(lr, 3)
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                S1 = GREEK_Lamda & "r= 1.4 (E/Fy)^0.5 =  " & Math.Round(l2, 3)
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                If la <= lr Then
                    WebIsCompact = 0
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p HSS in compression classified as compact, Table B.4-1, Item 17."
                ElseIf la > lr And la < l2 Then
                    WebIsCompact = 1
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p HSS in compression classified as noncompact, Table B.4-1, Item 17."
                Else
                    WebIsCompact = 2
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p HSS in compression classified as slender, Table B.4-1, Item 17."
                End If
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                ' Copied after the compression check so both compression flags agree. The return
                ' value for HSS is then just this shared flag.
                FlangeIsCompact = WebIsCompact
                S1 = "Examine HSS classification in flexure, Table B.4-1, Item 18."
                ' The flexure limits are 58.281 and 137.27 for E = 29000 and Fy = 50. The la from
                ' the compression check is reused unchanged.
                lr = 2.42 * Math.Sqrt(MyS.E / MyS.Fy)
                l2 = 5.7 * Math.Sqrt(MyS.E / MyS.Fy)
                S1 = GREEK_Lamda & "p= 2.42 (E/Fy)^0.5 =  " & Math.Round(lr, 3)
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                S1 = GREEK_Lamda & "r= 5.7 (E/Fy)^0.5 =  " & Math.Round(l2, 3)
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                If la <= lr Then
                    WebIsCompactB = 0
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p HSS in flexure classified as compact."
                ElseIf la > lr And la < l2 Then
                    WebIsCompactB = 1
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p HSS in flexure classified as noncompact."
                Else
                    WebIsCompactB = 2
                    S1 = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p HSS in flexure classified as slender."
                End If
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                FlangeIsCompactB = WebIsCompactB
            End If

            ' The section's overall compression class is the worse of web and flange. For example,
            ' web 0 and flange 2 returns 2.
            AISC_36_10_IsCompact = Math.Max(WebIsCompact, FlangeIsCompact)
        End Function

        ''' <summary>
        ''' Takes the largest kL/r over three cases, picks the E3 equations for nonslender sections
        ''' or the E7 equations with a reduction factor for slender ones, and returns the design
        ''' stress. Because the two classification conditions are complementary, exactly one branch
        ''' sets Fa2.
        ''' </summary>
        Public Function Fu_Comp_AISC_360_10(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, fa As Double, ByRef MyEQ As String, ByRef MyCalc As List(Of String)) As Double
            Dim lx As Double = Math.Max(Math.Max(MyB.Lx, MyB.Ly), MyB.Lb)
            Dim Kx, Ky, KxL, Lom As Double
            Dim S1 As String
            S1 = "Determine kL/r ratios for all directions."
            MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
            ' Each kL/r multiplies the member length by 12 before dividing by the radius of
            ' gyration. For example, Kx = 1, Lb = 10 and rX = 2 give 60. Kx is computed with both
            ' Lb and Lx, and both results compete for the maximum.
            Kx = MyB.Kx * MyB.Lb * 12 / MyS.rX
            Ky = MyB.Ky * MyB.Ly * 12 / MyS.rY
            KxL = MyB.Kx * MyB.Lx * 12 / MyS.rX
            MyCalc.Add("<row><c><x v='for flange k'/><s v='x'/></c><f v='0'><n><x v='L'/><s v='b'/></n><d><x v='r'/><s v='x'/></d></f><c><x v=' = " & Math.Round(Kx, 3) & "'/></c></row>")
            MyCalc.Add("<row><c><x v='for weak axis k'/><s v='y'/></c><f v='0'><n><x v='L'/><s v='y'/></n><d><x v='r'/><s v='y'/></d></f><c><x v=' = " & Math.Round(Ky, 3) & "'/></c></row>")
            MyCalc.Add("<row><c><x v='for strong axis k'/><s v='x'/></c><f v='0'><n><x v='L'/><s v='x'/></n><d><x v='r'/><s v='x'/></d></f><c><x v=' = " & Math.Round(KxL, 3) & "'/></c></row>")

            ' Kx is reused to hold the governing ratio, which is copied into Lom for the later
            ' comparisons.
            Kx = Math.Max(Kx, Ky)
            Kx = Math.Max(Kx, KxL)
            Lom = Kx
            S1 = "Critical kL/r= " & Math.Round(Kx, 3)
            MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
            S1 = "Examine flexural buckling, Section E3"
            MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
            ' Ky is reused as the E3 limit, no longer a kL/r value. With E = 29000 and Fy = 50 it
            ' is 113.43.
            Ky = 4.71 * (MyS.E / MyS.Fy) ^ 0.5
            ' Lom of zero (zero length) makes Fe infinite. For Lom = 60 with E = 29000, Fe =
            ' 79.505.
            Dim Fe As Double = (Math.PI ^ 2) * MyS.E / (Lom ^ 2)
            MyCalc.Add("<row><c><x v='F'/><s v='e'/><x v='=" & GREEK_PI & "'/><e v='2'/></c><f v='0'><n><x v='E'/></n><d><x v='(kL/r)'/><e v='2'/></d></f><c><x v=' = " & Math.Round(Fe, 2) & "ksi, Eq. E3-4'/></c></row>")

            'kLr<= 4.71 sqrt(E/ Fy) use Eq. E3-2
            'kLr >= 4.71 sqrt(E/ Fy) Eq. E3-3
            Dim Fa2, kv As Double
            ' Both flags at 1 or below means neither element is slender, so the unreduced E3
            ' equations apply.
            If MyS.WebIsCompact <= 1 And MyS.FlangeIsCompact <= 1 Then
                MyCalc.Add("<row><c><x v='Compact or noncompact section, limit for flexural buckling kL/r= 4.71'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='F'/><s v='y'/></d></f><c><x v=' = " & Math.Round(Ky, 2) & "'/></c></row>")
                If Lom <= Ky Then
                    S1 = "kL/r smaller than " & Math.Round(Ky, 2) & ", Equation E3-2 applies."
                    MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                    ' Continuing Fy = 50 and Fe = 79.505: Fy/Fe = 0.6289 and 0.658 raised to that
                    ' power is 0.7686, giving Fcr = 38.43.
                    Fa2 = 0.658 ^ (MyS.Fy / Fe) * MyS.Fy
                    MyCalc.Add("<row><c><x v='F'/><s v='cr'/><x v='= 0.658'/><e v='(Fy/Fe)'/></c><x v='F'/><s v='y'/><c><x v=' = " & Math.Round(Fa2, 2) & "ksi, Eq. E3-2'/></c></row>")
                    MyEQ = "AISC 360-10: E3-2"
                Else
                    S1 = "kL/r greater than " & Math.Round(Ky, 2) & ", Equation E3-3 applies."
                    MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                    Fa2 = 0.877 * Fe
                    S1 = "Fcr= 0.877 Fe= " & Math.Round(Fa2, 2) & "ksi, Eq. E3-3."
                    MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                    MyEQ = "AISC 360-10: E3-3"
                End If
            End If

            If MyS.WebIsCompact > 1 Or MyS.FlangeIsCompact > 1 Then
                S1 = "Section is slender for flexural buckling."
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                ' kv serves as the reduction factor Q. It starts at 1 and is overwritten by
                ' exactly one of the branches below.
                kv = 1.0

                ' These limits for the unstiffened flange are 13.487 and 24.805 for E = 29000 and
                ' Fy = 50.
                Dim KK As Double = 0.56 * Math.Sqrt(MyS.E / MyS.Fy)
                Dim L2 As Double = 1.03 * Math.Sqrt(MyS.E / MyS.Fy)
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='p'/><x v='= 0.56'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Math.Round(KK, 3) & "'/></c></row>")
                MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 1.03'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Math.Round(L2, 3) & "'/></c></row>")

                Dim LamA As Double
                ' Types 0, 3 and 10 recompute the flange ratio as in the classifier: full bf/tf
                ' for type 3, half for the others. A custom section of another type leaves LamA at
                ' 0, which then takes the Q = 1 branch.
                If MyS.Type = 0 Or MyS.Type = 3 Or MyS.Type = 10 Then
                    LamA = MyS.bf / MyS.tf
                    If MyS.Type <> 3 Then LamA = 0.5 * LamA
                    S1 = GREEK_Lamda & "= bf/tf = " & Math.Round(LamA, 2)
                    MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/>><x v='='/></c><f v='0'><n><x v='b'/><s v='f'/></n><d><x v='t'/><s v='f'/></d></f><c><x v=' = " & Math.Round(LamA, 2) & "'/></c></row>")
                ElseIf MyS.Type = 1 Then ' Pipe
                    LamA = MyS.D / MyS.tP
                    S1 = GREEK_Lamda & "= D/tp = " & Math.Round(LamA, 2)
                    MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/>><x v='='/></c><f v='0'><n><x v='D'/></n><d><x v='t'/><s v='p'/></d></f><c><x v=' = " & Math.Round(LamA, 2) & "'/></c></row>")
                ElseIf MyS.Type = 2 Then ' HSS
                    ' The HSS ratio here subtracts 4 tP from D, unlike the plain D/tP used in
                    ' classification. D = 6 and tP = 0.25 give 20.
                    LamA = (MyS.D - 4 * MyS.tP) / MyS.tP
                    S1 = GREEK_Lamda & "= (D-4/tp)/tp = " & Math.Round(LamA, 2)
                    MyCalc.Add("<row><c><x v='" & GREEK_Lamda & "'/>><x v='='/></c><f v='0'><n><x v='D - 4 t'/><s v='p'/></n><d><x v='t'/><s v='p'/></d></f><c><x v=' = " & Math.Round(LamA, 2) & "'/></c></row>")
                End If
                S1 = "Determine Qs for unstiffened elements"
                MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")

                ' Pipes take a separate formula regardless of the flange limits. For D/tP = 70, E
                ' = 29000 and Fy = 50, Q = 1102/3500 + 2/3 = 0.9815.
                If MyS.Type = 1 Then
                    kv = 0.038 * MyS.E / (MyS.Fy * LamA) + 2 / 3
                    MyCalc.Add("<row><c><x v='Q= 0.038 E/(Fy D/t) + 2/3 = " & Math.Round(kv, 3) & ", round HSS, Section E7.2'/></c></row>")
                ElseIf LamA <= KK Then
                    kv = 1.0
                    MyCalc.Add("<row><c><x v='Q'/><s v='s'/><x v='= 1.0 Eq. E7-4'/></c></row>")
                ElseIf LamA > KK And LamA < L2 Then
                    ' For LamA = 15, E = 29000 and Fy = 50: 0.74 × 15 × 0.041523 = 0.4609, so Qs =
                    ' 0.9541.
                    kv = 1.415 - 0.74 * LamA * Math.Sqrt(MyS.Fy / MyS.E)
                    S1 = "Qs= 1.415 - 0.74 " & GREEK_Lamda & " (Fy/E)^0.5= " & Math.Round(kv, 3) & " Eq. E7-5"
                    MyCalc.Add("<row><c><x v='Q'/><s v='s'/><x v='= 1.415 - 0.74 " & GREEK_Lamda & "'/></c><f v='1'><n><x v='   F'/><s v='y'/></n><d><x v='E'/><s v='s'/></d></f><c><x v=' = " & Math.Round(kv, 3) & ", Eq. E7-5'/></c></row>")
                Else
                    kv = 0.69 * MyS.E / (MyS.Fy * LamA ^ 2)
                    MyCalc.Add("<row><c><x v='Q'/><s v='s'/><x v='= 0.69'/></c><f v='0'><n><x v='   E'/></n><d><x v='F'/><s v='y'/><x v='" & GREEK_Lamda & "'/><e v='2'/></d></f><c><x v=' = " & Math.Round(kv, 3) & ", Eq. E7-6'/></c></row>")
                End If
                ' The E7 limit rises as Q falls. With Q = 0.9541 it is 4.71 × sqrt(607.9) =
                ' 116.13. A Q of zero would make it infinite.
                L2 = 4.71 * (MyS.E / (kv * MyS.Fy)) ^ 0.5
                MyCalc.Add("<row><c><x v='Limit kL/r= 4.71'/></c><f v='1'><n><x v='  E'/><s v='steel'/></n><d><x v='Qs F'/><s v='y'/></d></f><c><x v=' = " & Math.Round(L2, 2) & "'/></c></row>")
                If Lom <= L2 Then
                    S1 = "kL/r smaller than " & Math.Round(L2, 2) & ", Eq. E7-2 applies"
                    MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                    ' Q scales both the exponent and the result, so a slender section gets a lower
                    ' Fcr than the same kL/r would give under E3-2.
                    Fa2 = kv * 0.658 ^ (kv * MyS.Fy / Fe) * MyS.Fy
                    MyCalc.Add("<row><c><x v='F'/><s v='cr'/><x v='= Q'/><s v='s'/></c><x v='0.658'/><e v='(Qs Fy/Fe)'/><c><x v='F'/><s v='y'/><x v=' = " & Math.Round(Fa2, 2) & " ksi, Eq. E7-2'/></c></row>")
                    MyEQ = "AISC 360-10: E7-2"
                Else
                    S1 = "kL/r greater than " & Math.Round(L2, 2) & ", Eq. E7-3 applies"
                    MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
                    ' The elastic range uses the same 0.877 Fe as E3-3, so Q has no effect beyond
                    ' the limit.
                    Fa2 = 0.877 * Fe
                    MyCalc.Add("<row><c><x v='F'/><s v='cr'/><x v='= 0.877 F'/><s v='e'/><x v='= " & Math.Round(Fa2, 2) & "ksi, Eq. E7-3'/></c></row>")
                    MyEQ = "AISC 360-10: E7-3"
                End If

            End If
            MyCalc.Add("<row><c><x v='Design F'/><s v='u'/><x v='= " & Math.Round(MyC.Ra, 3) & " F'/><s v='cr'/><x v='= " & Math.Round(MyC.Ra * Fa2, 2) & "ksi'/></c></row>")
            ' Returns the critical stress times the code's resistance factor Ra. For example, Ra =
            ' 0.9 and Fcr = 38.43 give 34.59.
            Fu_Comp_AISC_360_10 = Fa2 * MyC.Ra
        End Function

        ''' <summary>
        ''' Declared without an As clause, so its Double result is returned as Object. The result is
        ''' Fy scaled by the code's Rtb factor. For example, Fy = 50 and Rtb = 0.9 give 45.
        ''' </summary>
        Public Function Fu_Tens_AISC_360_10(ByRef MyS As SteelBeam, ByRef MyCalc As List(Of String), ByRef MyC As Steel_Code)
            Dim S1 As String
            S1 = "Design tensile stress Fut= " & Math.Round(MyC.Rtb, 3) & " x Fy= " & Math.Round(MyC.Rtb, 3) & " x " & Math.Round(MyS.Fy, 2) & "ksi= " & Math.Round(MyS.Fy * MyC.Rtb, 2) & "ksi"
            MyCalc.Add("<row><c><x v='" & S1 & "'/></c></row>")
            Fu_Tens_AISC_360_10 = MyS.Fy * MyC.Rtb
        End Function

    End Class

End Module
