' Runs an AASHTO LRFD strength check of a steel member under axial load and biaxial bending. It
' records each step as XML rows and builds a plain-text summary. The check sub picks resistance
' factors, computes working stresses, then calls the slenderness classifier. The classifier writes
' integer flags and limiting ratios back into the section object, and the axial and flexural
' capacity routines reuse them. Factored capacities are stored on the beam-check object before the
' combined interaction ratio is computed and compared with 1.0, so classification has to run
' before any capacity call.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
        ''' <summary>
        ''' The ByRef parameters act as outputs: MyB receives Pa, Fa, MaX, MaY and StressCheck,
        ''' MyResult receives the summary text, and MyXML gathers every report row in call order.
        ''' </summary>
        Public Sub AASHTO_9TH_LRFD_BeamCheck(ByRef MyS As MOD_SteelBeams.SteelBeam, ByRef MyC As MOD_SteelCodes.Steel_Code, ByRef MyL As MOD_Loads.BeamLoad, ByRef MyB As MOD_SteelBeams.Beam_Check, ByRef MyResult As String, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation)
            ' PhiB and PhiC start at 0.95, and every Select case sets PhiC to PhiB. The two are
            ' therefore always equal, including when TypeAASHTO is outside 1 to 3.
            Dim PhiB As Double = 0.95 'default for AISC 14-th
            Dim PhiC As Double = 0.95 'default for AISC 14-th
            ' PhiV is the factor applied to both moment capacities; at 1.0 the factored moments
            ' equal the nominal ones.
            Dim PhiV As Double = 1.0
            Dim Phi As String
            Dim MpX As Double, MpY As Double    'Nominal yield moment about the major-axis and minor axis
            Dim ColumnFlangeIsC As Boolean
            Dim ColumnWebIsC As Boolean
            Dim ActingInPlane As Boolean
            Dim PhiA As Double
            Dim XmlText As String
            Dim ResultText As String
            Dim ResultSummary As String
            ' The sign of fa carries the load sense: positive P is compression and negative P is
            ' tension. A zero area gives an infinite or NaN Double rather than an exception.
            Dim fa As Double = MyL.P / MyS.A
            Dim PnNominal As Double
            Dim MaxMomentUnBraced As Double
            ' In each case a pipe (Type 1) gets a factor 0.1 above other shapes, e.g. TypeAASHTO 3
            ' gives 0.7, or 0.8 for a pipe.
            Select Case MyB.TypeAASHTO
                Case Is = 1
                    PhiB = 0.5
                    If MyS.Type = 1 Then PhiB = 0.6
                    PhiC = PhiB
                Case Is = 2
                    PhiB = 0.6
                    ' In case 2 a pipe section raises PhiB to 0.7, as in the other cases.
                    If MyS.Type = 1 Then PhiB = 0.7
                    PhiC = PhiB
                Case Is = 3
                    PhiB = 0.7
                    If MyS.Type = 1 Then PhiB = 0.8
                    PhiC = PhiB
            End Select

            ' Moments are in k-ft, so ×12 turns them into k-in before dividing by the section
            ' modulus. Absolute values keep live and dead moments from cancelling. Example: Mx=20,
            ' MxDL=5, Sxx=50 gives 25×12/50 = 6 ksi.
            Dim fbx1 = (Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL)) * 12 / MyS.Sxx
            Dim fby1 = (Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL)) * 12 / MyS.Syy
            XmlText = "Axial stress: fa= P/A = " & Math.Round(MyL.P, MyI.RoundF) & "/" & Math.Round(MyS.A, MyI.RoundA) & "= " & Math.Round(fa, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyXML.MyRow.Add("<row><c><x v='" & XmlText & "'/></c></row>")
            XmlText = "Bending stress in X-X: fbx= |Mxx + MxxDL|/Sxx = |" & Math.Round(Math.Abs(MyL.Mx), MyI.RoundM) & "+" & Math.Round(Math.Abs(MyL.MxDL), MyI.RoundM) & "| x 12 in/ft /" & Math.Round(MyS.Sxx, MyI.RoundSX) & MyI.UnitSxx & "= " & Math.Round(fbx1, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyXML.MyRow.Add("<row><c><x v='" & XmlText & "'/></c></row>")
            XmlText = "Bending stress in Y-Y: fby |Myy + MyyDL|/Syy = |" & Math.Round(Math.Abs(MyL.Myy), MyI.RoundM) & "+" & Math.Round(Math.Abs(MyL.MyDL), MyI.RoundM) & "| x 12 in/ft /" & Math.Round(MyS.Syy, MyI.RoundSX) & MyI.UnitSxx & "= " & Math.Round(fby1, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyXML.MyRow.Add("<row><c><x v='" & XmlText & "'/></c></row>")

            ResultText = "SECTION: " & MyS.DES & vbCrLf
            If MyS.Type = 0 Then ResultText = ResultText & "Section is W or I beam" & vbCrLf
            If MyS.Type = 1 Then ResultText = ResultText & "Section is pipe" & vbCrLf
            If MyS.Type = 2 Then ResultText = ResultText & "Section is hollow" & vbCrLf
            If MyS.IsCustom Then ResultText = ResultText & "Section is custom" & vbCrLf
            ' The XML row is written before MyS.Section is appended on the next line, so only the
            ' plain-text summary carries the section string.
            MyXML.MyRow.Add("<row><c><x v='" & ResultText & "'/></c></row>")
            ResultText = ResultText & MyS.Section & vbCrLf
            ' ResultSummary has no initial value; VB's & treats Nothing as an empty string, so the
            ' first concatenation starts the text cleanly.
            ResultSummary = ResultSummary & ResultText & vbCrLf
            ResultText = "Dead Load Moments: MxDL= " & Math.Round(MyL.MxDL, 2) & " k-ft, MyDL= " & Math.Round(MyL.MyDL, 2) & " k-ft"
            MyXML.MyRow.Add("<row><c><x v='" & ResultText & "'/></c></row>")

            ResultSummary = ResultSummary & ResultText & vbCrLf
            ' The slenderness-ratio text from Check_KLR is appended as returned, with no line
            ' break added here.
            ResultText = Check_KLR(MyS, MyL, MyB)
            ResultSummary = ResultSummary & ResultText

            Dim LamdaR_Flange As Double
            Dim LamdaR_Web As Double
            ' Tension is clamped to zero before classification. The call overwrites the section's
            ' compactness flags and fills LamdaR_Flange and LamdaR_Web, which the Pn, Mnx and Mny
            ' routines then read.
            AASHTO_9TH_IS_SLENDER(MyS, Math.Max(fa, 0), MyS.WebIsCompact, MyS.WebIsCompactB, MyS.FlangeIsCompact, MyS.FlangeIsCompactB, MyXML, LamdaR_Flange, LamdaR_Web)

            ' A flag of 0 means non-slender. Any other value, 2 for the I-shape family or 1 for
            ' HSS, is reported as slender.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 2 Or MyS.Type = 10 Then
                If MyS.WebIsCompact = 0 Then
                    ResultText = "Section has non-slender compression"
                Else
                    ResultText = "Section has slender web in compression"
                End If
                ResultSummary = ResultSummary & ResultText & vbCrLf
                If MyS.FlangeIsCompact = 0 Then
                    ResultText = "Section has non-slender flange in compression"
                Else
                    ResultText = "Section has slender flange in compression"
                End If
                MyXML.Add_SimpleText(ResultText)
                ResultSummary = ResultSummary & ResultText & vbCrLf
            End If

            If MyS.Type = 1 Then
                If MyS.WebIsCompact = 0 Then
                    ResultText = "Pipe is nonslender"
                Else
                    ResultText = "Pipe is slender"
                End If
                MyXML.Add_SimpleText(ResultText)
                ResultSummary = ResultSummary & ResultText & vbCrLf
            End If

            ' Only the wording depends on the sign of fa; the printed value is its magnitude.
            If fa >= 0 Then
                ResultSummary = ResultSummary & "Axial Compression Stress, fa= " & Math.Round(Math.Abs(fa), 2) & " ksi" & vbCrLf
            Else
                ResultSummary = ResultSummary & "Axial Tensile Stress, fa= " & Math.Round(Math.Abs(fa), 2) & " ksi" & vbCrLf
            End If
            ResultSummary = ResultSummary & "Bending Stress in X-X, fbx= " & Math.Round(Math.Abs(fbx1), 2) & " ksi" & vbCrLf
            ResultSummary = ResultSummary & "Bending Stress in Y-Y, fby= " & Math.Round(Math.Abs(fby1), 2) & " ksi" & vbCrLf

            ' PhiA is declared without a value, so it reaches the axial routine as 0 unless a
            ' callee sets it.
            MyB.Pa = AASHTO_9TH_Pn(MyS, MyB, MyI, MyXML, MyS.WebIsCompact, MyS.FlangeIsCompact, LamdaR_Flange, LamdaR_Web, PhiA)

            ' Fa is derived before any resistance factor is applied, so it is a nominal stress.
            MyB.Fa = MyB.Pa / MyS.A
            ' The unfactored capacity is kept so the XML rows can show Pn next to the factored
            ' result.
            PnNominal = MyB.Pa

            If MyL.P >= 0 Then
                ResultSummary = ResultSummary & "Nominal Compression Cap. Pn= " & Math.Round(MyB.Pa, 2) & " k, Eq. " & Phi & vbCrLf
                ' Compression resistance is PhiB × Pn, e.g. Pn=200 k with PhiB=0.7 gives 140 k.
                MyB.Pa = MyB.Pa * PhiB
                MyXML.Add_TwoParameterMultiply("P", "r", GREEK_PHI, "c", "P", "n", Math.Round(MyB.Pa, 3), "kips", PhiB, Math.Round(PnNominal, 3) & "k")
            Else
                ' Fa × A equals the nominal Pa, so tension resistance is also PhiC × Pn. Because
                ' PhiC equals PhiB, the XML row below that shows PhiB reports the factor actually
                ' used.
                MyB.Pa = MyB.Fa * MyS.A * PhiC
                MyXML.Add_TwoParameterMultiply("P", "r", GREEK_PHI, "t", "P", "n", Math.Round(MyB.Pa, 3), "kips", PhiB, Math.Round(PnNominal, 3) & "k")
                ResultSummary = ResultSummary & "All. Tension Cap f Pn= " & Math.Round(MyB.Pa, 2) & " k" & vbCrLf
            End If

            'Mx and My are major and minor axis
            MyB.MaX = AASHTO_9TH_Mnx(MyS, MyB, MyI, MyXML, MaxMomentUnBraced, ColumnFlangeIsC, LamdaR_Web, LamdaR_Flange, PhiA)
            ResultSummary = ResultSummary & "Nominal Bending Cap. Mnx= " & Math.Round(MyB.MaX, 2) & " k-ft, Eq. " & Phi & vbCrLf
            MyB.MaY = AASHTO_9TH_Mny(MyS, MyB, MyI, MyXML, MaxMomentUnBraced, ColumnWebIsC, LamdaR_Web, LamdaR_Flange, PhiA)
            ResultSummary = ResultSummary & "Nominal Bending Cap. Mny= " & Math.Round(MyB.MaY, 2) & " k-ft, Eq. " & Phi & vbCrLf

            ' The nominal moment capacities are saved before factoring so the report can show both
            ' values.
            Dim MaX1 As Double = MyB.MaX
            Dim MaY1 As Double = MyB.MaY

            MyB.MaX = MyB.MaX * PhiV
            MyXML.Add_TwoParameterMultiply("M", "rx", GREEK_PHI, "f", "M", "nx", Math.Round(MyB.MaX, 3), "k-ft", PhiV, Math.Round(MaX1, 3) & "k-ft")

            MyB.MaY = MyB.MaY * PhiV
            MyXML.Add_TwoParameterMultiply("M", "ry", GREEK_PHI, "f", "M", "ny", Math.Round(MyB.MaY, 3), "k-ft", PhiV, Math.Round(MaY1, 3) & "k-ft")
            ' ActingInPlane stays at its default False unless both moment routines set their flags
            ' to True.
            If ColumnFlangeIsC And ColumnWebIsC Then ActingInPlane = True

            ' The demand moments are the same absolute totals used for fbx and fby. The ratio is
            ' rounded to 3 decimals before the comparison below, so 1.0004 becomes 1.0 and passes.
            MyB.StressCheck = Math.Round(AASHTO_9TH_COMBINED_CHECKS(MyS, ActingInPlane, MyB, MyC, Phi, MyL.P, Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL), Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL), MyXML, MpX, MpY), 3)
            ' MaX and MaY are replaced by MpX and MpY, which come back ByRef from the combined
            ' check. The factored capacities computed above are therefore not what remains on MyB.
            MyB.MaX = MpX
            MyB.MaY = MpY
            ' A ratio of exactly 1.0 counts as adequate.
            If MyB.StressCheck > 1.0 Then
                ResultText = ">1.0 Section not adequate."
            Else
                ResultText = "<=1.0 Section adequate."
            End If
            ResultSummary = ResultSummary & "Combined Stress Check= " & MyB.StressCheck & " " & ResultText & " Eq. " & Phi & vbCrLf
            MyResult = ResultSummary

        End Sub

        ''' <summary>
        ''' Flags are 0 for non-slender; slender is 2 for the I-shape family and 1 for pipes and
        ''' HSS. The return value is the larger of the web and flange flags. The B variants are
        ''' written only in the pipe and HSS branches.
        ''' </summary>
        Public Function AASHTO_9TH_IS_SLENDER(ByRef MyS As MOD_SteelBeams.SteelBeam, fa As Double, ByRef WebIsCompact As Integer, ByRef WebIsCompactB As Integer, ByRef FlangeIsCompact As Integer, ByRef FlangeIsCompactB As Integer, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef LamdaR_Flange As Double, ByRef LamdaR_Web As Double) As Integer
            ' Both flags are reset first, so a section type matched by no branch comes out
            ' non-slender.
            FlangeIsCompact = 0
            WebIsCompact = 0
            ' Channels return before the limiting-ratio outputs are written, so the caller keeps
            ' whatever values it passed in.
            If MyS.Type = 5 Or MyS.Type = 6 Then
                'Channels
                Return 0
            End If
            Dim Result As String
            Dim Lamda As Double, LamdaR As Double
            ' Types 0, 3, 10 and custom sections share the I-shape flange and web checks.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 10 Then
                Result = "Classify section flange for slenderness status, Table 6.9.4.2.1"
                MyXML.MyRow.Add("<row><c><x v='" & Result & "'/></c></row>")
                ' b=0.5 uses half the flange width for I-shapes, while a WT (Type 3) uses the full
                ' bf.
                Dim b As Double = 0.5
                If MyS.Type = 3 Then b = 1.0  'wt

                Lamda = b * MyS.bf / MyS.tf
                If MyS.Type = 3 Then
                    'WT
                    Result = "<x v='" & GREEK_Lamda & "= '/></c><f v='0'><n><x v='b'/><s v='f'/></n><d><x v='t'/><s v='f'/></d></f><c><x v=' = " & Math.Round(Lamda, 3) & "'/>"
                    MyXML.MyRow.Add("<row><c>" & Result & "</c></row>")
                    ' Example: E=29000 and Fy=50 give sqrt(580)=24.08, so LamdaR = 0.45×24.08 =
                    ' 10.84.
                    LamdaR = 0.45 * (MyS.E / MyS.Fy) ^ 0.5
                    LamdaR_Flange = LamdaR
                    MyXML.MyRow.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 0.45 '/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Math.Round(LamdaR, 3) & "'/></c></row>")
                Else
                    'others common W beams
                    Result = "<x v='" & GREEK_Lamda & "= '/></c><f v='0'><n><x v='0.5 b'/><s v='f'/></n><d><x v='t'/><s v='f'/></d></f><c><x v=' = " & Math.Round(Lamda, 3) & "'/>"
                    MyXML.MyRow.Add("<row><c>" & Result & "</c></row>")
                    If MyS.IsWelded Then
                        MyXML.Add_SimpleText("Equations for welded member")
                        ' Kc depends on web slenderness, e.g. D/tw=100 gives 4/10 = 0.4, which is
                        ' already inside the 0.35 to 0.76 clamp applied next.
                        Dim Kc As Double = 4 / Math.Sqrt(MyS.D / MyS.tw)
                        MyXML.Add_FractionTwoByOne("k", "c", "4", "", "", "t", "w", "0.5", "D", "", "0.5", Math.Round(Kc, 3), " Eq. 6.9.4.2.1-2")
                        Kc = Math.Max(Kc, 0.35)
                        Kc = Math.Min(Kc, 0.76)
                        MyXML.Add_SimpleText("Kc must be between 0.35 and 0.76")

                        MyXML.Add_SimpleEqual("k", "c", Math.Round(Kc, 3), "Eq. 6.9.4.2.1-3")
                        ' With Kc=0.4, E=29000 and Fy=50: sqrt(232)=15.23, so LamdaR = 0.64×15.23
                        ' = 9.75.
                        LamdaR = 0.64 * (MyS.E * Kc / MyS.Fy) ^ 0.5
                        LamdaR_Flange = LamdaR
                        MyXML.MyRow.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 0.64 '/></c><f v='1'><n><x v='Kc E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Math.Round(LamdaR, 3) & "'/></c></row>")
                    Else
                        ' Rolled flange limit, e.g. 0.56×24.08 = 13.49 for Fy=50.
                        LamdaR = 0.56 * (MyS.E / MyS.Fy) ^ 0.5
                        LamdaR_Flange = LamdaR
                        MyXML.MyRow.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 0.56 '/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Math.Round(LamdaR, 3) & "'/></c></row>")
                    End If
                End If

                ' A ratio equal to the limit counts as non-slender.
                If Lamda <= LamdaR Then
                    FlangeIsCompact = 0
                    Result = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r flanges in compression classified as non-slender."
                Else
                    FlangeIsCompact = 2
                    Result = GREEK_Lamda & " greater than " & GREEK_Lamda & "r flanges in compression classified as slender"
                End If
                MyXML.Add_SimpleText(Result)

                Result = "Classify webs in compression, Table 6.9.4.2.1-1, pg. 6-111"
                MyXML.MyRow.Add("<row><c><x v='" & Result & "'/></c></row>")
                ' The web height drops 2k from D, e.g. D=20, k=1, tw=0.5 gives 36. That exceeds
                ' 1.49×24.08 = 35.88, so the web is slender.
                Lamda = (MyS.D - MyS.k * 2) / MyS.tw
                LamdaR = 1.49 * (MyS.E / MyS.Fy) ^ 0.5
                Result = "<x v='Examine ratio " & GREEK_Lamda & "= '/></c><f v='0'><n><x v='D - 2 k'/></n><d><x v='t'/><s v='w'/></d></f><c><x v=' = " & Math.Round(Lamda, 3) & "'/>"
                MyXML.MyRow.Add("<row><c>" & Result & "</c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='= 1.49'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='f'/><s v='y'/></d></f><c><x v=' = " & Math.Round(LamdaR, 3) & ", webs in compression, Table B4.1 Item 10.'/></c></row>")
                If Lamda <= LamdaR Then
                    WebIsCompact = 0
                    Result = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r webs in compression classified as compact."
                Else
                    WebIsCompact = 2
                    Result = GREEK_Lamda & " greater than " & GREEK_Lamda & "r webs in compression classified as slender."
                End If
                MyXML.MyRow.Add("<row><c><x v='" & Result & "'/></c></row>")

                ' LamdaR is reused for the web, which is why the flange limit was saved to
                ' LamdaR_Flange before this point.
                LamdaR_Web = LamdaR
            End If

            If MyS.Type = 1 Then
                'pipe
                Result = "Classify section flange for slenderness status, Table 6.9.4.2.1"
                MyXML.Add_SimpleText(Result)
                Lamda = MyS.D / MyS.tP
                ' The pipe limit is linear in E/Fy rather than a square root, e.g. 0.11×29000/50 =
                ' 63.8.
                LamdaR = 0.11 * MyS.E / MyS.Fy
                Result = "Examine ratio " & GREEK_Lamda & "= D/ tp = " & Math.Round(MyS.D, 3) & "/(" & Math.Round(MyS.tP, 3) & ")= " & Math.Round(Lamda, 3)
                MyXML.Add_SimpleText(Result)
                Result = "In uniform compression: " & GREEK_Lamda & "r= 0.11 E/Fy =  " & Math.Round(LamdaR, 3)
                MyXML.Add_SimpleText(Result)
                If Lamda <= LamdaR Then
                    WebIsCompact = 0
                    FlangeIsCompact = 0
                    Result = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r pipe in compression classified as nonslender."
                Else
                    ' Both flags are set together, so web and flange always agree. Copying
                    ' FlangeIsCompact into WebIsCompactB below therefore gives the same value as
                    ' the web flag.
                    WebIsCompact = 1
                    FlangeIsCompact = 1
                    Result = GREEK_Lamda & " greater than " & GREEK_Lamda & "r pipe in compression classified as slender."
                End If
                MyXML.Add_SimpleText(Result)
                LamdaR_Flange = LamdaR
                LamdaR_Web = LamdaR
                FlangeIsCompactB = FlangeIsCompact
                WebIsCompactB = FlangeIsCompact
            End If

            If MyS.Type = 2 Then 'HSS Rectangular
                Result = "Classify hollow structural section for compact/noncompact status, Table 6.9.4.2.1, pg. 6-117"
                MyXML.Add_SimpleText(Result)
                ' The flat width subtracts three wall thicknesses, e.g. bf=10, tP=0.5 gives
                ' 8.5/0.5 = 17.
                Lamda = (MyS.bf - 3 * MyS.tP) / (MyS.tP)
                Result = "Examine ratio " & GREEK_Lamda & "= (Bf-3 tp)/ tp = " & Math.Round(MyS.bf - 3 * MyS.tP, 3) & "/(" & Math.Round(MyS.tP, 3) & ")= " & Math.Round(Lamda, 3)
                MyXML.Add_SimpleText(Result)

                If MyS.IsColdFormed Then
                    ' The cold-formed limit is lower than the hot-rolled one, e.g. 1.28×24.08 =
                    ' 30.82 against 1.4×24.08 = 33.71 for Fy=50.
                    LamdaR = 1.28 * Math.Sqrt(MyS.E / MyS.Fy)
                    Result = GREEK_Lamda & "r= 1.28 (E/Fy)^0.5 =  " & Math.Round(LamdaR, 3) & " for cold formed HSS"
                    MyXML.Add_SimpleText(Result)
                Else
                    LamdaR = 1.4 * Math.Sqrt(MyS.E / MyS.Fy)
                    Result = GREEK_Lamda & "r= 1.4 (E/Fy)^0.5 =  " & Math.Round(LamdaR, 3) & " for hot rolled HSS"
                    MyXML.Add_SimpleText(Result)
                End If
                LamdaR_Flange = LamdaR
                If Lamda <= LamdaR Then
                    FlangeIsCompact = 0
                    Result = GREEK_Lamda & " smaller, equal than " & GREEK_Lamda & "p flange HSS in compression classified as non-slender"
                ElseIf Lamda > LamdaR Then
                    FlangeIsCompact = 1
                    Result = GREEK_Lamda & " greater than " & GREEK_Lamda & "p flange HSS in compression classified as slender"
                End If
                MyXML.Add_SimpleText(Result)
                FlangeIsCompactB = FlangeIsCompact

                'web in flexure
                Result = "Examine HSS classification web in flexure, Table 6.9.4.2.1, pg. 6-117"
                Lamda = (MyS.D - 3 * MyS.tP) / (MyS.tP)
                Result = "Examine ratio " & GREEK_Lamda & "= (D-3 tp)/ tp = " & Math.Round(MyS.D, 3) & "/(" & Math.Round(MyS.tP, 3) & ")= " & Math.Round(Lamda, 3)
                MyXML.Add_SimpleText(Result)
                ' The web is tested against the same LamdaR as the flange, so one limit covers
                ' both HSS walls.
                If Lamda <= LamdaR Then
                    WebIsCompact = 0
                    Result = GREEK_Lamda & " smaller, equal than " & GREEK_Lamda & "r web HSS in compression classified as non-slender"
                ElseIf Lamda > LamdaR Then
                    WebIsCompact = 1
                    Result = GREEK_Lamda & " greater than " & GREEK_Lamda & "r web  HSS in compression classified as slender"
                End If
                MyXML.Add_SimpleText(Result)
                WebIsCompactB = WebIsCompact
                LamdaR_Web = LamdaR
            End If
            ' Example: flange flag 2 and web flag 0 return 2, so any slender element makes the
            ' result nonzero.
            Return Math.Max(WebIsCompact, FlangeIsCompact)
        End Function

    End Class

End Module
