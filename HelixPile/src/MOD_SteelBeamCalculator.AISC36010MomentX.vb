' Computes the design flexural strength of a steel section about the X-X axis and records every
' step as formatted rows for a printed calculation. The single function first gets the plastic and
' yield moments. I-shapes, channels, WTs and custom sections are then graded by web and flange
' flags (0 compact, 1 non-compact, 2 slender), which select the F2/F3, F4 or F5 path. Pipe and HSS
' sections have their own blocks. Each path starts from a yield or plastic moment in k-in and
' lowers a running value with Math.Min as buckling limits are found, setting the equation label in
' MyEQ as it goes. All paths meet at label L0, where the factor from MyC is applied and the result
' is returned in k-ft.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
#Region "Capacity Calculations"
#Region "Flexural Capacity"
        ''' <summary>
        ''' Calculating capacity of a steel beam according to AISC 360-10
        ''' </summary>
        ''' <param name="MyS">Steel beam section</param>
        ''' <param name="MyB">Steel beam properties, and load diagrams</param>
        ''' <param name="MyC">Steel code (LRFD or ASD and correponsing resistance factors)</param>
        ''' <param name="MyEQ">Reference of the equations used for calculations (manual output)</param>
        ''' <param name="MyCalc">Calculation breakdown for manual review</param>
        ''' <returns>Moment capacity about X-X including resistance factor</returns>
        ''' <remarks>Calculations according to AISC 360-10</remarks>
        Public Function MuX_AISC_360_10(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, ByRef MyCalc As List(Of String)) As Double
            ' Running nominal moment in k-in. As a Double it starts at 0, so a section that enters
            ' none of the branches below returns zero capacity. Each limit state either sets this
            ' value or lowers it with Math.Min, so later checks can only reduce it.
            Dim myMnLTB As Double
            Dim Mp_x As Double
            Dim My_x As Double
            ' Lp and Lr are unbraced-length limits kept in feet after dividing by 12. This lets
            ' them compare directly with MyB.Lb, which the elastic Fcr formulas multiply by 12 to
            ' get back to inches.
            Dim Lp As Double
            Dim Lr As Double
            Dim Z As Double ' temp variable for formulas
            ' Mn2 and Mn3 are reused by every branch to hold its second and third candidate
            ' moments. Each branch sets them before combining them with myMnLTB.
            Dim Mn2 As Double ' points for EQ F3 flange Local buckling 
            Dim Mn3 As Double
            Dim txt As String
            Dim lambdaF As Double
            Dim lambdaW As Double
            Dim lambdaP As Double
            Dim lambdaR As Double
            Dim lambdaPw As Double
            Dim lambdaRw As Double
            Dim Lambda As Double
            ' Grading flags read by the later branch tests: 0 means compact, 1 non-compact and 2
            ' slender.
            Dim webCritical As Integer
            Dim FlangeCritical As Integer

            ' Both flags start at compact. The I-shape and HSS blocks raise them only when a
            ' slenderness limit is exceeded, and the If tests that pick F2, F3, F4 or F5 read
            ' these values in that order.
            webCritical = 0
            FlangeCritical = 0

            '***************************************************************************************************
            ' Calculation of limiting values for declaring web as non-compact or slender
            ' determining the criteria for compact, non-compact and slender sections 
            ' according to pages 16.1-489 and 16.1-490
            'F2: Doubly symmetric compact I-shapes and C shapes (C16)
            'F3: I shapes with non-compact or slender flanges 
            'F4: Other I shapes and channels, tees and double angles loaded in the plane of symmetry
            'F5: Doubly symmetric  and singly symmetric I-shape sections
            'F7: Doubly symmetric rectangular HSS and box-shape members
            'F8: Round HSS
            'F9: Tees and doubly symmetric angles loaaded in the plane of symmetry
            '***************************************************************************************************
            'Calculation of plastic moment capacity and yield moment capacity per X-X.
            Mp_x = MyS.Zxx * MyS.Fy
            ' Mp uses the plastic modulus and My the elastic modulus, so Mp/My equals Zxx/Sxx. For
            ' example, Zxx=20 and Sxx=17.86 at Fy=50 give 1000 and 893 k-in, a ratio of 1.12 that
            ' feeds Rpc in the F4 path.
            My_x = MyS.Sxx * MyS.Fy
            '***************************************************************************************************
            txt = "Plastic moment capacity in X-X Mp.x= Zxx x Fy= " & Math.Round(Mp_x, 2) & "k-in"
            ' Rows are appended in calculation order, so the list reads top to bottom as the
            ' worked calculation. This simple form wraps one text string; later rows mix x, s, e
            ' and f elements, with n and d parts, to lay out formulas.
            MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
            txt = "Yield moment capacity in X-X My.x= Sxx x Fy= " & Math.Round(My_x, 2) & "k-in"
            MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
            '***************************************************************************************************
            'Get only when beam section is I Shape or Channel
            If MyS.Type = SteelSection.Sections.ISection Or MyS.Type = SteelSection.Sections.Channel Or MyS.IsCustom Or MyS.Type = SteelSection.Sections.WT Then
                ' eta sets the flange width used in the ratio: half the flange width for I-shapes,
                ' WTs and custom sections, and the full width for channels. With bf=8 and tf=0.5,
                ' an I-shape gives lambdaF=8 while a channel of the same size gives 16.
                Dim eta As Double = 0.5
                If MyS.Type = SteelSection.Sections.Channel Then eta = 1
                ' calculating limiting values for the beam flanges
                lambdaF = eta * MyS.bf / MyS.tf
                ' With E=29000 and Fy=50, sqrt(E/Fy)=24.08, so lambdaP=9.15 and lambdaR=24.08. A
                ' lambdaF of 8 is then compact, 12 is non-compact and 30 is slender.
                lambdaP = 0.38 * (MyS.E / MyS.Fy) ^ 0.5
                lambdaR = 1.0 * (MyS.E / MyS.Fy) ^ 0.5
                txt = GREEK_Lamda & "f= " & Math.Round(eta, 3) & "bf/tf= " & Math.Round(lambdaF, 2)
                MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                txt = GREEK_Lamda & "p= 0.38(E/Fy)^0.5= " & Math.Round(lambdaP, 2)
                MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                txt = GREEK_Lamda & "r= 1.0(E/Fy)^0.5= " & Math.Round(lambdaR, 2)
                MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")

                ' A ratio exactly equal to lambdaP stays compact, and one exactly equal to lambdaR
                ' counts as non-compact. This follows from the > test on the lower bound and the
                ' <= test on the upper bound.
                If lambdaF > lambdaP And lambdaF <= lambdaR Then
                    FlangeCritical = 1
                    txt = "Flange is non-compact, " & GREEK_Lamda & "f, between " & GREEK_Lamda & "p and " & GREEK_Lamda & "r"
                ElseIf lambdaF > lambdaR Then
                    FlangeCritical = 2
                    txt = "Flange is slender, " & GREEK_Lamda & "f, greater than " & GREEK_Lamda & "r"
                Else
                    txt = "Flange is compact, " & GREEK_Lamda & "f, smaller equal than " & GREEK_Lamda & "p"
                End If
                MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                'calculating limiting values for the beam web:
                lambdaW = MyS.T / MyS.tw
                lambdaPw = 3.76 * Math.Sqrt(MyS.E / MyS.Fy)
                lambdaRw = 5.7 * Math.Sqrt(MyS.E / MyS.Fy)
                If lambdaW > lambdaPw And lambdaW <= lambdaRw Then
                    webCritical = 1
                    txt = "Web is non-compact."
                ElseIf lambdaW > lambdaRw Then
                    webCritical = 2 ' web is slender
                    txt = "Web is slender."
                Else
                    txt = "Web is compact."
                End If
                MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                '***************************************************************************************************
                ' Determining length of the flange elements:
                Dim ho As Double
                ' ho is the depth minus one flange thickness, the distance between the flange
                ' mid-planes. It feeds the Lr and Fcr torsion terms in both the F2 and F4 paths.
                ho = MyS.D - MyS.tf
                ' FlangeCritical is never negative, so this F2 block runs for every compact web.
                ' When the flange is non-compact or slender, the F3 block that follows combines
                ' this lateral-torsional result with the flange local buckling result.
                If webCritical = 0 And FlangeCritical >= 0 Then
                    ' Examining lateral torsional buckling per section F2.2
                    ' steel section has a compact web and either compact or non-compact flanges
                    txt = "Section F2 applies: Doubly symmetric compact I-Shaped members and channels with compact webs."
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    txt = "Examine lateral torsional buckling."
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    ' rY is in inches, so Lp is first in inches. For rY=2 it is 1.76*2*24.08=84.8
                    ' in, which becomes 7.06 ft after the division on the next line.
                    Lp = 1.76 * MyS.rY * Math.Sqrt(MyS.E / MyS.Fy) ' EQ. F2-5
                    Lp = Lp * (1 / 12) ' ft
                    MyCalc.Add("<row><c><x v='L'/><s v='p'/><x v='= 1.76 r'/><s v='y'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='F'/><s v='y'/></d></f><c><x v=' = " & Math.Round(Lp, 2) & "ft'/></c></row>")


                    ' A short unbraced length gives Mn=Mp. With a compact flange nothing else can
                    ' govern, so control jumps to L0. With a non-compact or slender flange it
                    ' falls through: neither Lb test below matches, Mn stays at Mp, and the F3
                    ' block then applies the flange check.
                    If MyB.Lb <= Lp Then
                        ' Equation F2-1 applies
                        myMnLTB = Mp_x
                        ' MyEQ is an output parameter; each branch overwrites or extends it so
                        ' that the caller sees the label of the equation that set the final value.
                        MyEQ = "AISC 360-10: F2-1"
                        txt = "Lb is smaller than Lp, lateral torsional buckling is not applicable."
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        txt = "Mnx= Mpx= " & Math.Round(myMnLTB, 2) & "k-in"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        If FlangeCritical = 0 Then ' compact flanges, cancels out flange local buckling
                            GoTo L0
                        End If
                    End If
                    ' rts is sqrt(sqrt(Iyy*Cw)/Sxx). For example, Iyy=100, Cw=1600 and Sxx=100
                    ' give sqrt(160000)=400, then 400/100=4, so rts=2.0 in. It is the radius used
                    ' by both Lr and the elastic Fcr below.
                    Dim rts As Double = Math.Sqrt(Math.Sqrt(MyS.Iyy * MyS.Cw) / MyS.Sxx)
                    ' Equation F2-7
                    txt = "rts= (Iyy x Cw)^0.25/Sxx^0.5=" & Math.Round(rts, 3) & ", Eq. F2-7"
                    MyCalc.Add("<row><c><x v='r'/><s v='ts'/><e v='2'/><x v='='/></c><f v='2'><n><x v='(I'/><s v='yy'/><x v=' C'/><s v='w'/><x v=')'/></n><d><x v='S'/><s v='xx'/></d></f><c><x v=' = " & Math.Round(rts ^ 2, 2) & ", Eq. F2-7'/></c></row>")
                    MyCalc.Add("<row><c><x v='r'/><s v='ts'/><x v='= " & Math.Round(rts, 2) & "'/></c></row>")
                    ' Cc is 1 for all non-channel sections. For channels it becomes
                    ' ho/2*sqrt(Iyy/Cw), and it enters both Lr and the elastic Fcr through the
                    ' J*Cc product.
                    Dim Cc As Double = 1.0
                    If MyS.Type = SteelSection.Sections.Channel Then
                        Cc = ho * 0.5 * Math.Sqrt(MyS.Iyy / MyS.Cw)
                        txt = "Co= 0.5 Ho (Iyy/Cw)^0.5, Eq. F2-8B"
                        MyCalc.Add("<row><c><x v='c'/><x v='= 0.5 h'/><s v='o'/></c><f v='1'><n><x v='I'/><s v='xx'/></n><d><x v='C'/><s v='w'/></d></f><c><x v=' = " & Math.Round(Cc, 2) & ", Eq. F2-8b'/></c></row>")
                    Else
                        txt = "c= 1, Eq. F2-8A"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    End If
                    ' Z first holds 1 + 6.76*(0.7*Fy*Sxx*ho/(E*J*Cc))^2 and is then replaced by
                    ' sqrt(1 + sqrt(Z)), the bracket that multiplies the rest of Lr. A very stiff
                    ' torsional section drives the inner term toward 1 and Z toward sqrt(2)=1.414.
                    Z = 1 + 6.76 * (0.7 * MyS.Fy * MyS.Sxx * ho / (MyS.E * MyS.J * Cc)) ^ 2
                    Z = Math.Sqrt(1 + Math.Sqrt(Z))
                    ' Lr is in inches here and is converted to feet on the next line, in the same
                    ' way as Lp.
                    Lr = 1.95 * rts * (MyS.E / (0.7 * MyS.Fy)) * Math.Sqrt(MyS.J * Cc / (MyS.Sxx * ho)) * Z
                    'Generally (1 + sqrt(1 + 6.76 *(0.7*Fy*sx*ho/(E*J*c)^2)))^0.5
                    Lr = Lr * (1 / 12) 'ft
                    MyCalc.Add("<row><c><x v='L'/><s v='r'/><x v='= 1.95 r'/><s v='ts'/></c><f v='0'><n><x v='E'/><s v='steel'/></n><d><x v='0.7 F'/><s v='y'/></d></f><f v='1'><n><x v='        J c'/></n><d><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></d></f><c><x v='[1+(1+6.76'/></c><f v='0'><n><x v='0.7 F'/><s v='y'/><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></n><d><x v='E'/><s v='steel'/><x v='J c'/></d></f><c><x v=')'/><e v='0.5'/></c><c><x v=']'/><e v='0.5'/></c><c><x v=' = " & Math.Round(Lr, 2) & "ft, Eq. F2-6'/></c></row>")

                    ' Lb equal to Lp was already handled above. Between Lp and Lr the moment drops
                    ' linearly from Mp toward 0.7*Fy*Sxx. For example, Mp=1000, Fy=50, Sxx=17,
                    ' Lp=6, Lr=16 and Lb=10 give 1000-(1000-595)*0.4=838 k-in for Cb=1.
                    If MyB.Lb > Lp And MyB.Lb <= Lr Then
                        ' inelastic LTB applies EQ. F2-2
                        txt = "Lb is greater than Lp and smaller than Lr, Eq. F2-1 applies."
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        ' Cb multiplies the whole interpolated value, so a Cb above 1 can push the
                        ' result past Mp. The Math.Min after this If brings it back to the Mp cap.
                        myMnLTB = MyB.Cb * (Mp_x - (Mp_x - 0.7 * MyS.Fy * MyS.Sxx) * ((MyB.Lb - Lp) / (Lr - Lp)))
                        MyCalc.Add("<row><c><x v='M'/><s v='n'/><x v='= Cb [M'/><s v='p'/><x v=' - (M'/><s v='p'/><x v=' - 0.7 F'/><s v='y'/><x v='S'/><s v='xx'/><x v=')'/></c><f v='0'><n><x v='L'/><s v='b'/><x v=' - L'/><s v='p'/></n><d><x v='L'/><s v='r'/><x v='- L'/><s v='p'/></d></f><c><x v=']= " & Math.Round(myMnLTB, 2) & "k-in, Eq. F2-2'/></c></row>")
                        MyEQ = "AISC 360-10: F2-2,  Lp<Lb<=Lr"
                    ElseIf MyB.Lb > Lr Then

                        ' elastic LTB applies EQ. F2-3 and F2-4
                        txt = "Lb is greater than Lr, Eq. F2-4 applies."
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")

                        ' Lb is in feet, so it is multiplied by 12 before dividing by rts in
                        ' inches. Fcr comes out in ksi, and multiplying by Sxx in cubic inches
                        ' gives k-in.
                        Dim mFcr As Double = MyB.Cb * Math.PI ^ 2 * MyS.E / (MyB.Lb * 12 / rts) ^ 2 * Math.Sqrt(1 + 0.078 * MyS.J * Cc / (MyS.Sxx * ho) * (MyB.Lb * 12 / rts) ^ 2)
                        MyCalc.Add("<row><c><x v='F'/><s v='cr'/><x v='='/></c><f v='0'><n><x v='C'/><s v='b'/><x v='" & GREEK_PI & "'/><e v='2'/><x v='E'/></n><d><x v='(L'/><s v='b'/><x v='/r'/><s v='ts'/><x v=')'/><e v='2'/></d></f><c><x v='[1 + 0.078'/></c><f v='0'><n><x v='J c'/></n><d><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></d></f><c><x v='('/></c><f v='0'><n><x v='L'/><s v='b'/></n><d><x v='r'/><s v='ts'/></d></f><c><x v=')'/><e v='2'/></c><c><x v=']'/><e v='0.5'/></c><c><x v=' = " & Math.Round(mFcr, 2) & "ksi, Eq. F2-4'/></c></row>")
                        myMnLTB = mFcr * MyS.Sxx
                        MyCalc.Add("<row><c><x v='M'/><s v='n'/><x v='= F'/><s v='cr'/><x v='S'/><s v='xx'/></c><c><x v='= " & Math.Round(myMnLTB, 2) & "k-in, Eq. F2-3'/></c></row>")
                        MyEQ = "AISC 36-10: F2-4, Lb>Lr"
                    End If
                    ' Caps every F2 outcome at Mp. When Lb<=Lp with a non-compact flange, this
                    ' leaves Mp unchanged.
                    myMnLTB = Math.Min(myMnLTB, Mp_x)
                    MyCalc.Add("<row><c><x v='However M'/><s v='nx'/><x v=' must be  smaller than M'/><s v='p'/><x v=', thus '/><x v=' M'/><s v='nx'/></c><c><x v='= " & Math.Round(myMnLTB, 2) & "k-in'/></c></row>")
                End If
                '***************************************************************************************************
                If webCritical = 0 And FlangeCritical >= 1 Then
                    'Flanges are non-compact or slender, but web is compact
                    txt = "Examine compression flange local buckling per section F3 for compact web and non-compact or slender flanges."
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    ' For I-shapes lambdaF already equals bf/(2 tf). For channels it is bf/tf,
                    ' because eta was 1.
                    Lambda = lambdaF
                    txt = GREEK_Lamda & "= bf/(2 tf)= " & Math.Round(Lambda, 2)
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    txt = "<x v='" & GREEK_Lamda & "= '/></c><f v='0'><n><x v='b'/><s v='f'/></n><d><x v='2 t'/><s v='f'/></d></f><c><x v=' = " & Math.Round(Lambda, 3) & "'/>"
                    MyCalc.Add("<row><c>" & txt & "</c></row>")

                    Select Case FlangeCritical
                        Case 1 ' non compact flange
                            ' Linear interpolation from Mp at lambdaP down to 0.7*Fy*Sxx at
                            ' lambdaR. For example, Lambda=12, lambdaP=9.15, lambdaR=24.08,
                            ' Mp=1000 and 0.7*Fy*Sxx=595 give 1000-405*(2.85/14.93)=922.7 k-in.
                            Mn2 = Mp_x - (Mp_x - 0.7 * MyS.Fy * MyS.Sxx) * ((Lambda - lambdaP) / (lambdaR - lambdaP))
                            txt = "Non-compact flange, EQ. F3-1 applies."
                            MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                            txt = "Mn2=  Mpx - (Mpx - 0.7 Fy Sxx)  (" & GREEK_Lamda & " - " & GREEK_Lamda & "p/(" & GREEK_Lamda & "r - " & GREEK_Lamda & "p)= " & Math.Round(Mn2, 2) & "k-in,  EQ. F3-1"
                            MyCalc.Add("<row><c><x v='M'/><s v='n2'/><x v='= [M'/><s v='p'/><x v=' - (M'/><s v='p'/><x v=' - 0.7 F'/><s v='y'/><x v='S'/><s v='xx'/><x v=')'/></c><f v='0'><n><x v='" & GREEK_Lamda & "'/><x v=' - " & GREEK_Lamda & "'/><s v='p'/></n><d><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='- " & GREEK_Lamda & "'/><s v='p'/></d></f><c><x v=']= " & Math.Round(Mn2, 2) & "k-in, Eq. F3-1'/></c></row>")
                            MyEQ = "AISC 3601-10: F3-1"
                        Case 2
                            txt = "Flange is slender, EQ. F3-2 applies."
                            MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                            ' Kc comes from T/tw. T/tw=49 gives 4/7=0.571, which is inside the
                            ' bounds; T/tw=16 gives 1.0, which is cut to 0.76. The lower bound in
                            ' this block is 0.36, while the F4 and F5 blocks use 0.35.
                            Dim Kc As Double = 4 / Math.Sqrt(MyS.T / MyS.tw)
                            MyCalc.Add("<row><c><x v='k'/><s v='c'/><x v='= '/></c><f v='0'><n><x v='4'/></n><d><x v='(h'/><x v='t'/><s v='w'/><x v=')'/><e v='0.5'/></d></f><c><x v='= " & Math.Round(Kc, 3) & ", but greater than 0.36 and smaller than 0.76'/></c></row>")
                            Kc = Math.Max(Kc, 0.36)
                            Kc = Math.Min(Kc, 0.76)
                            MyCalc.Add("<row><c><x v='k'/><s v='c'/></c><c><x v='= " & Math.Round(Kc, 3) & "'/></c></row>")
                            ' Elastic flange buckling falls with the square of slenderness, so
                            ' doubling Lambda cuts Mn2 to a quarter.
                            Mn2 = 0.9 * MyS.E * Kc * MyS.Sxx / Lambda ^ 2
                            MyCalc.Add("<row><c><x v='M'/><s v='n2'/><x v='='/></c><f v='0'><n><x v='0.9 E '/><x v='k'/><s v='c'/><x v='S'/><s v='xx'/></n><d><x v='" & GREEK_Lamda & "'/><e v='2'/></d></f><c><x v='= " & Math.Round(Mn2, 2) & "k-in, Eq. F3-2'/></c></row>")
                            MyEQ = "AISC 360-10: F3-2"
                    End Select
                    ' Mn2 is always set before this line, because FlangeCritical is 1 or 2 inside
                    ' this block and each Case assigns it.
                    myMnLTB = Math.Min(myMnLTB, Mn2)
                    MyCalc.Add("<row><c><x v='However M'/><s v='nx'/><x v=' must be  smaller than M'/><s v='p'/><x v=', thus '/><x v=' M'/><s v='nx'/></c><c><x v='= " & Math.Round(myMnLTB, 2) & "k-in'/></c></row>")
                    MyEQ = MyEQ & ", Lateral torsional also examined according to F2"
                    ' Jumping to L0 skips the F4 and F5 tests, which both need a non-compact or
                    ' slender web, and the pipe and HSS blocks as well.
                    GoTo L0
                End If
                '***************************************************************************************************
                If webCritical = 1 And FlangeCritical >= 0 Then
                    txt = "Non-compact webs, examine compression flange yielding according to section F4"
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    Dim MrC As Double ' EQ F4-9
                    ' T/tw here is the same ratio already stored in lambdaW, so this test repeats
                    ' the web grading done above.
                    If ((MyS.T / MyS.tw) > lambdaPw) Then
                        'Case b the web is non-compact and must be checked for web plastification
                        MrC = Mp_x / My_x - (Mp_x / My_x - 1) * (lambdaW - lambdaPw) / (lambdaRw - lambdaPw)
                        txt = "Rpc = [Mp / Myc - (Mp / Myc - 1) * (" & GREEK_Lamda & "- " & GREEK_Lamda & "pw)/(" & GREEK_Lamda & "rw - " & GREEK_Lamda & "pw)]= " & Math.Round(MrC, 3) & " Eq. F4-9b"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        MyCalc.Add("<row><c><x v='R'/><s v='pc'/><x v='='/></c><f v='0'><n><x v='M'/><s v='p'/></n><d><x v='M'/><s v='yc'/></d></f><c><x v='-('/></c><f v='0'><n><x v='M'/><s v='p'/></n><d><x v='M'/><s v='yc'/></d></f><c><x v='-1)('/></c><f v='0'><n><x v='" & GREEK_Lamda & "'/><x v=' - " & GREEK_Lamda & "'/><s v='p'/></n><d><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='- " & GREEK_Lamda & "'/><s v='p'/></d></f><c><x v=')= " & Math.Round(MrC, 2) & " Eq. F4-9b'/></c></row>")
                        ' Caps Rpc at Mp/My, so the starting moment never exceeds Mp.
                        MrC = Math.Min(MrC, (Mp_x / My_x))
                        txt = "Rpc must be smaller than Mp/Myc= " & Math.Round(Mp_x / My_x, 3) & ", Rpc= " & Math.Round(MrC, 3)
                        MyCalc.Add("<row><c><x v='R'/><s v='pc'/><x v=' must be smaller than '/></c><f v='0'><n><x v='M'/><s v='p'/></n><d><x v='M'/><s v='yc'/></d></f><c><x v=')= " & Math.Round(MrC, 2) & " Eq. F4-9b'/></c></row>")
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    Else
                        'Case a the web is compact and the flange is non-compact or slender:
                        ' plastification is not an issue because the compression yielding will control due the stockier section thus eq F4-9a applies
                        MrC = Mp_x / My_x
                        txt = "Rpc= Mp/My.x = " & Math.Round(MrC, 3) & " EQ. F4-9a for hc/tw smaller than " & GREEK_Lamda & "pweb"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        MyCalc.Add("<row><c><x v='R'/><s v='pc'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='p'/></n><d><x v='M'/><s v='yc'/></d></f><c><x v='= " & Math.Round(MrC, 2) & " Eq. F4-9a'/></c></row>")
                    End If
                    ' Rpc*Fy*Sxx equals Rpc*My. With Rpc=1.096 and My=893 k-in, the starting Mn is
                    ' about 979 k-in.
                    myMnLTB = MrC * MyS.Fy * MyS.Sxx
                    MyEQ = "AISC 360-10: F4-1"
                    txt = "Mnx= Rpc x Fy x Sxx= " & Math.Round(myMnLTB, 2) & "k-in, Eq. F4-1"
                    MyCalc.Add("<row><c><x v='M'/><s v='n'/><x v='= R'/><s v='pc'/></c><x v=' F'/><s v='y'/><x v=' S'/><s v='xx'/><c><x v='= " & Math.Round(myMnLTB, 2) & "k-in, Eq. F4-1'/></c></row>")
                    txt = "Examine lateral torsional buckling"
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")

                    ' FL is fixed at 0.7 Fy (35 ksi for Fy=50). It is the stress at which both the
                    ' lateral-torsional and the flange local buckling interpolations end.
                    Dim FL As Double = 0.7 * MyS.Fy
                    txt = "FL= 0.7 Fy= " & Math.Round(FL, 2) & "ksi, EQ. F4-6a"
                    MyCalc.Add("<row><c><x v='F'/><s v='L'/><x v='= 0.7'/></c><x v=' F'/><s v='y'/><c><x v='= " & Math.Round(FL, 2) & "ksi, Eq. F4-6a'/></c></row>")
                    ' alpha_w is the web area T*tw over half of the remaining area, which is taken
                    ' as one flange. For example, T=20, tw=0.4 and A=20 give 8/(0.5*12)=1.333.
                    Dim alpha_w As Double = MyS.T * MyS.tw / (0.5 * (MyS.A - MyS.T * MyS.tw))
                    txt = GREEK_ALPHA & "w= T x tw /(0.5(A - T x tw))= " & Math.Round(alpha_w, 3) & " approximated."
                    MyCalc.Add("<row><c><x v='" & GREEK_ALPHA & "'/><s v='w'/><x v='= '/></c><f v='0'><n><x v='T x t'/><s v='w'/></n><d><x v='0.5 (A - T x t'/><s v='w'/><x v=')'/></d></f><c><x v='= " & Math.Round(alpha_w, 3) & " approximated.'/></c></row>")
                    Dim rT As Double ' radius of gyration of tee section comprised by 1/3 of flange and 1/6 of web at compression side
                    ' rT comes from the flange width and alpha_w. bf=8 with alpha_w=1.333 gives
                    ' 8/sqrt(12*1.222)=2.09 in.
                    rT = MyS.bf / Math.Sqrt(12 * (1 + alpha_w / 6))
                    MyCalc.Add("<row><c><x v='R'/><s v='t'/><x v='= '/></c><f v='0'><n><x v='b'/><s v='f'/></n><d><x v='[12 (1 + " & GREEK_ALPHA & "'/><s v='w'/><x v='/6)]'/><e v='0.5'/></d></f><c><x v='= " & Math.Round(rT, 3) & "in, Eq.pg. 16.1-52 '/></c></row>")
                    ' With rT=2.09 this gives 1.1*2.09*24.08=55.4 in, which is 4.61 ft after the
                    ' division below.
                    Lp = 1.1 * rT * Math.Sqrt(MyS.E / MyS.Fy) ' Eq pg 16.1-52
                    Lp = Lp * (1 / 12) 'ft
                    MyCalc.Add("<row><c><x v='L'/><s v='p'/><x v='= 1.1 R'/><s v='t'/></c><f v='1'><n><x v='E'/><s v='steel'/></n><d><x v='F'/><s v='y'/></d></f><c><x v='= " & Math.Round(Lp, 3) & "ft, Eq. F4-7'/></c></row>")
                    ' Same bracket as in F2, but with FL in place of 0.7 Fy and no Cc term.
                    Dim Xx As Double = 1 + 6.76 * (FL * MyS.Sxx * ho / (MyS.E * MyS.J)) ^ 2
                    Z = Math.Sqrt(1 + Math.Sqrt(Xx))
                    Lr = 1.95 * rT * (MyS.E / FL) * Math.Sqrt(MyS.J / (MyS.Sxx * ho)) * Z
                    Lr = Lr * (1 / 12) 'ft
                    MyCalc.Add("<row><c><x v='L'/><s v='r'/><x v='= 1.95 R'/><s v='t'/></c><f v='0'><n><x v='E'/><s v='steel'/></n><d><x v='0.7 F'/><s v='L'/></d></f><f v='1'><n><x v='          J'/></n><d><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></d></f><c><x v='[1+(1+6.76('/></c><f v='0'><n><x v='F'/><s v='L'/><x v=' S'/><s v='xx'/><x v='h'/><s v='o'/></n><d><x v='E'/><s v='steel'/><x v='J'/></d></f><c><x v=')'/><e v='2'/></c><c><x v=')'/><e v='0.5'/></c><c><x v=']'/><e v='0.5'/></c><c><x v='= " & Math.Round(Lr, 3) & "ft, Eq. F4-8'/></c></row>")
                    ' If Lb<=Lp neither branch runs, and Mn stays at Rpc*My from the flange yield
                    ' check.
                    If MyB.Lb > Lp And MyB.Lb <= Lr Then
                        ' inelastic LTB applies Eq. F4-2
                        txt = "Case b) Lb greater than Lp, and smaller than Lr, Eq. F4-2 applies"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        ' Interpolates from Rpc*My at Lp to FL*Sxx at Lr, scaled by Cb. My_x
                        ' stands in for the compression-side yield moment.
                        Mn2 = MyB.Cb * (MrC * My_x - (MrC * My_x - FL * MyS.Sxx) * (MyB.Lb - Lp) / (Lr - Lp))
                        txt = "Mn2= Cb (Rpc x Myc - (Rpc x Myc - FL x Sxx) x (Lb - Lp)/(Lr - Lp))= " & Math.Round(Mn2, 2) & "ksi, Eq. F4-2"
                        MyCalc.Add("<row><c><x v='M'/><s v='n2'/><x v='= Cb [R'/><s v='pc'/><x v='M'/><s v='yc'/><x v=' - (R'/><s v='pc'/><x v=' M'/><s v='yc'/><x v=' - F'/><s v='L'/><x v='S'/><s v='xx'/><x v=')'/></c><f v='0'><n><x v='L'/><s v='b'/><x v=' - L'/><s v='p'/></n><d><x v='L'/><s v='r'/><x v='- L'/><s v='p'/></d></f><c><x v=']= " & Math.Round(Mn2, 2) & "k-in, Eq. F4-2'/></c></row>")
                        ' The label is changed before the Min, so it names this equation only when
                        ' Mn2 is lower than the current value.
                        If Mn2 < myMnLTB Then MyEQ = "AISC 360-10: EQ. F4-2"
                        myMnLTB = Math.Min(Mn2, myMnLTB)
                        txt = "Mnx= minimum from Mn EQ. F4-4 (same as F4-1) and Mn2 = " & Math.Round(myMnLTB, 2) & "ksi "
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    ElseIf MyB.Lb > Lr Then
                        ' elastic LTB applies Eq. F4_4, F4-5
                        txt = "Case c) Lb greater than Lr, Eq. F4-4 applies"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        ' Same elastic form as F2, with rT in place of rts and no Cc. Lb*12
                        ' converts feet to inches.
                        Dim mFcr As Double = MyB.Cb * Math.PI ^ 2 * MyS.E / (MyB.Lb * 12 / rT) ^ 2 * Math.Sqrt(1 + 0.078 * MyS.J / (MyS.Sxx * ho) * (MyB.Lb * 12 / rT) ^ 2)
                        MyCalc.Add("<row><c><x v='F'/><s v='cr'/><x v='='/></c><f v='0'><n><x v='C'/><s v='b'/><x v='" & GREEK_PI & "'/><e v='2'/><x v='E'/></n><d><x v='(L'/><s v='b'/><x v='/r'/><s v='t'/><x v=')'/><e v='2'/></d></f><c><x v='[1 + 0.078'/></c><f v='0'><n><x v='J'/></n><d><x v='S'/><s v='xx'/><x v='h'/><s v='o'/></d></f><c><x v='('/></c><f v='0'><n><x v='L'/><s v='b'/></n><d><x v='r'/><s v='t'/></d></f><c><x v=')'/><e v='2'/></c><c><x v=']'/><e v='0.5'/></c><c><x v=' = " & Math.Round(mFcr, 2) & "ksi, Eq. F4-5'/></c></row>")
                        Mn2 = mFcr * MyS.Sxx
                        MyCalc.Add("<row><c><x v='M'/><s v='n2'/><x v='= F'/><s v='cr'/><x v='S'/><s v='xx'/></c><c><x v='= " & Math.Round(Mn2, 2) & "k-in, Eq. F4-4'/></c></row>")
                        If Mn2 < myMnLTB Then MyEQ = "AISC 360-10: EQ. F4-4"
                        myMnLTB = Math.Min(Mn2, myMnLTB)
                        txt = "Mnx= minimum from Mn EQ. F4-4 (same as F4-1) and Mn2 = " & Math.Round(myMnLTB, 2) & "ksi "
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    End If
                    ' calculating compression flange local buckling resistance
                    ' examing whether flange is non-compact or slender
                    txt = "Examine compression flange local buckling"
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    ' Uses the flange flag from the I-shape grading above. A compact flange leaves
                    ' Mn as it is.
                    If FlangeCritical = 1 Then
                        ' Flange is non compact
                        txt = "Flange is non-compact, examine equation F4-13"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        ' Interpolates from Rpc*My at lambdaP to FL*Sxx at lambdaR, using the same
                        ' lambdaF as the flange grading.
                        Mn3 = MrC * My_x - (MrC * My_x - FL * MyS.Sxx) * (lambdaF - lambdaP) / (lambdaR - lambdaP)
                        MyCalc.Add("<row><c><x v='M'/><s v='n3'/><x v='= R'/><s v='pc'/><x v='M'/><s v='yc'/><x v=' - (R'/><s v='pc'/><x v=' M'/><s v='yc'/><x v=' - F'/><s v='L'/><x v='S'/><s v='xx'/><x v=')'/></c><f v='0'><n><x v='" & GREEK_Lamda & "'/><x v=' - " & GREEK_Lamda & "'/><s v='p'/></n><d><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='- " & GREEK_Lamda & "'/><s v='p'/></d></f><c><x v='= " & Math.Round(Mn3, 2) & "k-in, Eq. F4-12'/></c></row>")
                        If Mn3 < myMnLTB Then MyEQ = "AISC 360-10: EQ. F4-13"
                        myMnLTB = Math.Min(myMnLTB, Mn3)
                        txt = "Mnx= minimum from Mn and Mn3 = " & Math.Round(myMnLTB, 2) & "k-in"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    ElseIf FlangeCritical = 2 Then
                        ' Flange is slender
                        txt = "Compression flange local for slender flange, examine Eq. F4-14"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        Dim Kc As Double ' temp variable for Calcs
                        ' Kc again comes from T/tw; here it is bounded between 0.35 and 0.76.
                        Kc = 4 / Math.Sqrt(MyS.T / MyS.tw)
                        txt = "Kc = 4/ (T/tw)^0.5= " & Math.Round(Kc, 3) & ", but must be greater than 0.35 and smaller than 0.76"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        Kc = Math.Max(0.35, Kc)
                        Kc = Math.Min(Kc, 0.76)
                        txt = "Kc = " & Math.Round(Kc, 3)
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        ' Uses lambdaF, so for a channel the ratio here is bf/tf.
                        Mn3 = 0.9 * MyS.E * MyS.Sxx * Kc / lambdaF ^ 2
                        txt = "Mn3= 0.9 E Sxx Kc/" & GREEK_Lamda & "^2= " & Math.Round(Mn3, 2) & "k-in, Eq. F4-13"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        'Flange is Slender
                        If Mn3 < myMnLTB Then MyEQ = "AISC 360-10: EQ. F4-14"
                        myMnLTB = Math.Min(myMnLTB, Mn3)
                        txt = "Mnx= minimum from Mn and Mn3 = " & Math.Round(myMnLTB, 2) & "k-in"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    Else
                        txt = "Compression flange local buckling does not apply for compact flanges."
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    End If
                End If
                '********************************************************************************************************************
                ' Section F5 calculations for flexural resistance of Doubly symmetric and singly symmetric I-shaped members with slender webs:
                ' F5-1 is based on Pg. 16.1-69 definition for compact web (5.70*sqrt(E/Fy))
                ' For non-compact webs the moment capacity is reduced linearly by F5-6
                ' However the reduction factor completely neglects web local buckling 
                If webCritical >= 2 And FlangeCritical >= 0 Then
                    '********************************************************************************************************************
                    txt = "Section has slender web sections, examine loading according to Section F5"
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    txt = "Examine compression flange yielding first."
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    ' section does not have ho, rpg, Rt which need to be calculated:
                    Dim alpha_w As Double = MyS.T * MyS.tw / (0.5 * (MyS.A - MyS.T * MyS.tw))
                    ' rT uses alpha_w before the cap at 10 applied a few lines below; only rpg
                    ' uses the capped value.
                    Dim rT As Double = MyS.bf / Math.Sqrt(12 * (1 + alpha_w / 6))
                    txt = GREEK_ALPHA & "w= T x tw /(0.5(A - T x tw))= " & Math.Round(alpha_w, 3) & " approximated."
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    alpha_w = Math.Min(alpha_w, 10)
                    txt = GREEK_ALPHA & "w must be smaller than 10, " & GREEK_ALPHA & "w= " & Math.Round(alpha_w, 3)
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    txt = "Rt= bf/[12 (1 + " & GREEK_ALPHA & "w/6)]^0.5 = " & Math.Round(rT, 3) & " Pg. 16.1-52"
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    Dim rpg As Double ' EQ. F5-6
                    ' rpg falls as T/tw rises above 5.7*sqrt(E/Fy). For example, alpha_w=1.333,
                    ' T/tw=150 and a limit of 137.3 give 1-(1.333/1600)*12.7=0.989.
                    rpg = 1 - (alpha_w / (1200 + 300 * alpha_w)) * (MyS.T / MyS.tw - 5.7 * Math.Sqrt(MyS.E / MyS.Fy))
                    txt = "rpg= 1 - " & GREEK_ALPHA & "W/(1200 + 300 " & GREEK_ALPHA & "W) (T/tw - 5.7 (E/Fy)^0.5)= " & Math.Round(rpg, 3) & ",Eq. F5-6"
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    myMnLTB = rpg * MyS.Fy * MyS.Sxx
                    MyEQ = "AISC 360-10: F5-1"
                    txt = "Mn= rpg x Fy x Sxx = " & Math.Round(myMnLTB, 2) & "k-in, Eq. F5-1"
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    txt = "Examine lateral torsional buckling."
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    ' Here Lp is converted to feet in one step by dividing by 12.
                    Lp = 1.1 * rT * Math.Sqrt(MyS.E / MyS.Fy) / 12 'ft
                    txt = "Lp= 1.1 Rt (E/Fy)^0.5= " & Math.Round(Lp, 3) & "ft, Eq. F4-7"
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    Dim Fcr As Double
                    ' If Lb is at or below Lp, neither Lr nor Fcr is computed, and Mn stays at
                    ' rpg*Fy*Sxx.
                    If MyB.Lb > Lp Then
                        ' Value for Lr:
                        Lr = Math.PI * rT * Math.Sqrt(MyS.E / (0.7 * MyS.Fy)) / 12 'ft
                        txt = "Lr= " & GREEK_PI & " Rt [E/(0.7 Fy)]^0.5] = " & Math.Round(Lr, 3) & "ft"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        If MyB.Lb > Lp And MyB.Lb <= Lr Then
                            'Inelastic LTB
                            txt = "Lb between Lp and Lr, Eq. F5-3 applies."
                            MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                            ' Fcr runs from Fy at Lp to 0.7 Fy at Lr, times Cb. For example,
                            ' Fy=50, Lp=4.6, Lr=15.75, Lb=10 and Cb=1 give 50-15*(5.4/11.15)=42.7
                            ' ksi.
                            Fcr = MyB.Cb * (MyS.Fy - 0.3 * MyS.Fy * (MyB.Lb - Lp) / (Lr - Lp))
                            txt = "Fcr= Cb (Fy - 0.3Fy (Lb-Lp)/(Lr-Lp))= " & Math.Round(Fcr, 2) & "ksi, Eq. F5-3"
                            MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                            ' The Fy cap binds only when Cb lifts Fcr above yield.
                            Fcr = Math.Min(Fcr, MyS.Fy)
                            txt = "Fcr must be smaller than Fy, Fcr= " & Math.Round(Fcr, 2) & "ksi"
                            MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                            Mn2 = rpg * Fcr * MyS.Sxx
                            txt = "Mn2= rpg Fcr Sxx = " & Math.Round(Mn2, 2) & "k-in, Eq. F5-2"
                            MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                            If Mn2 < myMnLTB Then MyEQ = "AISC 360-10: F5-2, F5-3"
                        ElseIf MyB.Lb > Lr Then
                            'Elastic LTB
                            txt = "Lb is greater than Lr Eq. F5-4 applies."
                            MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                            ' Euler-type stress Cb*pi^2*E/(Lb/rT)^2, with Lb converted to inches.
                            ' It drops with the square of the unbraced length.
                            Fcr = MyB.Cb * Math.PI ^ 2 * MyS.E / (MyB.Lb * 12 / rT) ^ 2 'eq. F5-4
                            txt = "Fcr= Cb " & GREEK_PI & "^2 E/(Lb/Rt)^2 = " & Math.Round(Fcr, 2) & "k-in, Eq. F5-4"
                            MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                            Fcr = Math.Min(Fcr, MyS.Fy)
                            txt = "Fcr must be smaller than Fy, Fcr= " & Math.Round(Fcr, 2) & "ksi"
                            MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                            Mn2 = rpg * Fcr * MyS.Sxx
                            txt = "Mn2= rpg Fcr Sxx = " & Math.Round(Mn2, 2) & "k-in, Eq. F5-2"
                            MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                            If Mn2 < myMnLTB Then MyEQ = "AISC 360-10: F5-2, F5-4"
                        End If
                        ' Whenever Lb exceeds Lp, one of the two inner branches has set Mn2, so
                        ' this Min compares against a fresh value.
                        myMnLTB = Math.Min(Mn2, myMnLTB)
                        txt = "Mnx set as smaller of Mn and Mn2, Mnx= " & Math.Round(myMnLTB, 2) & "k-in"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    Else
                        txt = "Lateral torsional buckling does not apply for Lb<Lp"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    End If
                    'Now calculating the limits for flanges non-compact or slender:
                    If FlangeCritical > 0 Then
                        txt = GREEK_ALPHA & "Examine compression flange yielding for non-compact or slender flanges."
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        ' Recomputes alpha_w, rT and rpg with the same formulas and the same order
                        ' as above, so rpg here equals the earlier value.
                        alpha_w = MyS.T * MyS.tw / (0.5 * (MyS.A - MyS.T * MyS.tw))
                        rT = MyS.bf / Math.Sqrt(12 * (1 + alpha_w / 6))
                        alpha_w = Math.Min(alpha_w, 10)
                        rpg = 1 - (alpha_w / (1200 + 300 * alpha_w)) * (MyS.T / MyS.tw - 5.7 * Math.Sqrt(MyS.E / MyS.Fy))
                        Dim Kc As Double = 4 / Math.Sqrt(MyS.T / MyS.tw)
                        txt = "Kc= 4/(T/tw)^0.5= " & Math.Round(Kc, 3)
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        ' Kc is kept between 0.35 and 0.76 before it is used in the slender-flange
                        ' case.
                        Kc = Math.Max(Kc, 0.35)
                        Kc = Math.Min(Kc, 0.76)
                        txt = "Kc must be between 0.35 and 0.76, Kc= " & Math.Round(Kc, 3)
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                        Select Case FlangeCritical
                            Case 1 ' Flange is non-compact
                                ' Fcr runs from Fy at lambdaP to 0.7 Fy at lambdaR, with no Cb
                                ' factor.
                                Fcr = MyS.Fy - 0.3 * MyS.Fy * (lambdaF - lambdaP) / (lambdaR - lambdaP)
                                txt = "Fcr= Fy - 0.3 Fy(" & GREEK_Lamda & "f - " & GREEK_Lamda & "p)/(" & GREEK_Lamda & "r - " & GREEK_Lamda & "p)=" & Math.Round(Fcr, 2) & "ksi, Eq. F5-8"
                                MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                                Mn3 = rpg * Fcr * MyS.Sxx
                                txt = "Mn3= rpg x Fcr x Sxx= " & Math.Round(Mn3, 2) & "k-in, Eq. F5-8"
                                MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                                If Mn3 < myMnLTB Then MyEQ = "AISC 360-10: F5-7, F5-8"
                            Case 2 ' Flange is Slender
                                ' Uses half the flange width over tf directly rather than lambdaF.
                                Fcr = 0.9 * MyS.E * Kc / (0.5 * MyS.bf / MyS.tf) ^ 2
                                txt = "Fcr= 0.9 E Kc/(0.5 bf/tf)^2 =" & Math.Round(Fcr, 2) & "ksi, Eq. F5-9"
                                MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                                Mn3 = rpg * Fcr * MyS.Sxx
                                txt = "Mn3= rpg x Fcr x Sxx= " & Math.Round(Mn3, 2) & "k-in, Eq. F5-8"
                                MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                                If Mn3 < myMnLTB Then MyEQ = "AISC 360-10: F5-7, F5-9"
                        End Select
                        ' Mn3 is always set here, because FlangeCritical is 1 or 2 inside this If.
                        myMnLTB = Math.Min(myMnLTB, Mn3)
                        txt = "Mnx set as smaller of Mn and Mn3, Mnx= " & Math.Round(myMnLTB, 2) & "k-in"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    End If
                End If
            End If
            '***************************************************************************************************
            If MyS.Type = SteelSection.Sections.Pipe Then
                txt = "Examine steel pipe section, according to Section F8"
                MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                Dim LambdaMax As Double
                Dim LambdaPipe As Double
                LambdaPipe = MyS.D / MyS.tP
                lambdaP = 0.07 * MyS.E / MyS.Fy
                lambdaR = 0.31 * MyS.E / MyS.Fy
                LambdaMax = 0.45 * MyS.E / MyS.Fy
                txt = GREEK_Lamda & "= D/tp= " & Math.Round(LambdaPipe, 3)
                MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                txt = GREEK_Lamda & "p= 0.07 E/Fy= " & Math.Round(lambdaP, 3)
                MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                txt = GREEK_Lamda & "r= 0.31 E/Fy= " & Math.Round(lambdaR, 3)
                MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                txt = "Max. permitted " & GREEK_Lamda & "r= 0.45 E/Fy= " & Math.Round(LambdaMax, 3)
                MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                ' Beyond the maximum ratio the capacity is set to zero, and the jump to L0 skips
                ' the HSS block.
                If LambdaPipe > LambdaMax Then
                    myMnLTB = 0
                    MyEQ = "LRFD 13th: Pipe Section Lamda>limit Lamda Pg. 16.1-56"
                    txt = GREEK_Lamda & " is greater than permissible limit 0.45 E/Fy= " & Math.Round(LambdaMax, 3) & "moment strength set to zero."
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    GoTo L0
                ElseIf LambdaPipe <= lambdaP Then
                    ' F8-1 gives Fy*Zxx, the same value as Mp_x.
                    myMnLTB = MyS.Fy * MyS.Zxx
                    MyEQ = "AISC 360-10: Mnx Lamda < LamdaP Eq 8.1 pg 16.1-57"
                    txt = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p, Eq. F8-1 applies pg. 16.1-57"
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    MyCalc.Add("<row><c><x v='M'/><s v='n.xx'/><x v='= F'/><s v='y'/><x v='Z'/><s v='xx'/></c><c><x v='= " & Math.Round(myMnLTB, 2) & "k-in, Eq. F8.1 pg. 16.1-56'/></c></row>")
                ElseIf LambdaPipe > lambdaP And LambdaPipe <= lambdaR Then
                    ' For example, D/tP=50, E=29000 and Fy=50 give 0.021*29000/50=12.18, so
                    ' Mn=(12.18+50)*Sxx=62.18*Sxx, which is then capped at Mp.
                    myMnLTB = (0.021 * MyS.E / (MyS.D / MyS.tP) + MyS.Fy) * MyS.Sxx
                    MyEQ = "AISC 360-10: Mnx LamdaP < Lamda < LamdaR Eq F8-2 pg 16.1-57"
                    txt = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r, but greater than " & GREEK_Lamda & "p, Eq. F8.2 applies pg. 16.1-57"
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    MyCalc.Add("<row><c><x v='M'/><s v='n.xx'/><x v='= ('/></c><f v='0'><n><x v='0.021 E'/></n><d><x v='D/t'/><s v='p'/></d></f><c><x v='+ F'/><s v='y'/><x v=') S'/><s v='xx'/><x v='= " & Math.Round(myMnLTB, 3) & "k-in, Eq. F8-2'/></c></row>")
                    If myMnLTB > Mp_x Then
                        myMnLTB = Math.Min(myMnLTB, Mp_x)
                        txt = "But smaller than Mp, Mn= " & Math.Round(myMnLTB, 3) & "k-in"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    End If
                ElseIf LambdaPipe > lambdaR And LambdaPipe <= LambdaMax Then
                    ' Elastic local buckling moment. At D/tP=200 and E=29000 the stress term is
                    ' 0.33*29000/200=47.85 ksi.
                    myMnLTB = 0.33 * MyS.E * MyS.Sxx / (MyS.D / MyS.tP)
                    MyEQ = "AISC 360-10: Mnx Lamda > LamdaR Eq F8-3, F8-4 pg 16.1-57"
                    txt = GREEK_Lamda & " greater than " & GREEK_Lamda & "r, Eq. F8-4 applies pg. 16.1-57"
                    MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    MyEQ = "AISC 360-10: Mnx, " & GREEK_Lamda & "greater than Limit maximum " & GREEK_Lamda & " Eq F8-3, F8-4 pg 16.1-57"
                    MyCalc.Add("<row><c><x v='M'/><s v='n.xx'/><x v='= 0.33'/></c><f v='0'><n><x v='E S'/><s v='xx'/></n><d><x v='D/t'/><s v='p'/></d></f><c><x v='= " & Math.Round(myMnLTB, 3) & "k-in, Eq. F8-4'/></c></row>")
                    If myMnLTB > Mp_x Then
                        myMnLTB = Math.Min(myMnLTB, Mp_x)
                        txt = "But smaller than Mp, Mn= " & Math.Round(myMnLTB, 3) & "k-in"
                        MyCalc.Add("<row><c><x v='" & txt & "'/></c></row>")
                    End If
                End If
            End If
            ' HSS path. It starts at Mp=Fy*Zxx and lowers that value by flange local buckling and
            ' then web local buckling, each through Math.Min.
            If MyS.Type = SteelSection.Sections.HSS Then
                ' Nominal strength for HSS section according to section F7 
                ' calculate limiting values for compact web and flange slenderness
                myMnLTB = MyS.Fy * MyS.Zxx
                ' Mp_x is reassigned to Fy*Zxx, the same value computed at the top of the
                ' function.
                Mp_x = myMnLTB
                MyEQ = "AISC 360-10: EQ. F7-1"
                ' Calculation of limiting values for declaring flange of rectangular HSS:
                Dim hc As Double
                ' hc first holds the flange clear width, bf minus two wall thicknesses, and
                ' lambdaW temporarily holds that width over tf.
                hc = MyS.bf - 2 * MyS.tw ' length of flange
                ' For E/Fy=580 these limits are 26.97 and 33.72.
                lambdaP = 1.12 * Math.Sqrt(MyS.E / MyS.Fy)
                lambdaR = 1.4 * Math.Sqrt(MyS.E / MyS.Fy)
                lambdaW = hc / MyS.tf
                Dim Se As Double ' effective section modulus

                '*****************************************************************************************************
                ' Limiting values of Flange for Flexure compactness:
                ' EQ. F7-3, F7-4
                '*****************************************************************************************************
                If lambdaW <= lambdaP Then
                    FlangeCritical = 0 ' compact flange
                ElseIf lambdaW > lambdaP And lambdaW <= lambdaR Then
                    FlangeCritical = 1 ' non-compact flange
                ElseIf lambdaW > lambdaR Then
                    FlangeCritical = 2
                End If
                '*****************************************************************************************************
                Select Case FlangeCritical
                    Case 1  'Non-compact Flange, AISC 360-10 EQ. F7-2
                        ' For example, b/t=30 with sqrt(Fy/E)=0.04152 gives
                        ' 3.57*30*0.04152-4=0.447. With Mp=1000 and Fy*Sxx=850 the result is 933
                        ' k-in. The reduction term is zero at b/t=26.99, the compact limit.
                        Mn2 = Mp_x - (Mp_x - MyS.Fy * MyS.Sxx) * (3.57 * lambdaW * Math.Sqrt(MyS.Fy / MyS.E) - 4)
                        Mn2 = Math.Min(Mp_x, Mn2)
                        If Mn2 < myMnLTB Then MyEQ = "AISC 360-10: EQ. F7-2"
                        myMnLTB = Math.Min(Mn2, myMnLTB)
                    Case 2 ' Slender Flange
                        ' Effective flange width. For example, tf=0.25 and b/t=40 give
                        ' 1.92*0.25*24.08=11.56, times (1-0.38*24.08/40)=0.771, which is 8.91 in,
                        ' then capped at hc.
                        Dim beff As Double = 1.92 * MyS.tf * Math.Sqrt(MyS.E / MyS.Fy) * (1 - 0.38 / lambdaW * Math.Sqrt(MyS.E / MyS.Fy))
                        beff = Math.Min(beff, hc)
                        ' I_ removes the ineffective width hc-beff from both flanges: each strip's
                        ' own inertia plus its parallel-axis term at D/2-tf/2, doubled for the top
                        ' and bottom flanges.
                        Dim I_ As Double = 2 * ((hc - beff) * (MyS.tf ^ 3) / 12 + (hc - beff) * MyS.tf * (0.5 * MyS.D - 0.5 * MyS.tf) ^ 2)
                        ' Se is the reduced inertia over half the depth. Mn2=Fy*Se is then capped
                        ' at My.
                        Se = (MyS.Ixx - I_) / (0.5 * MyS.D)
                        Mn2 = MyS.Fy * Se
                        Mn2 = Math.Min(Mn2, My_x)
                        If Mn2 < myMnLTB Then MyEQ = "AISC 360-10: EQ. F7-3, F7-4"
                        myMnLTB = Math.Min(Mn2, myMnLTB)
                    Case 0 ' compact flange
                End Select
                'Limiting values for Web:
                hc = MyS.D - 2 * MyS.tf
                lambdaW = hc / MyS.tw
                ' For E/Fy=580 the web limits are 58.3 and 137.3.
                lambdaPw = 2.42 * Math.Sqrt(MyS.E / MyS.Fy)
                lambdaRw = 5.7 * Math.Sqrt(MyS.E / MyS.Fy)
                If lambdaW <= lambdaPw Then
                    webCritical = 0 ' compact web
                ElseIf lambdaW > lambdaPw And lambdaW <= lambdaRw Then
                    webCritical = 1 ' non-compact web
                ElseIf lambdaW > lambdaRw Then
                    webCritical = 2 ' Slender web
                End If
                '*****************************************************************************************************
                Select Case webCritical
                    Case 0 ' web is compact 
                    Case 1 ' web is non-compact
                        ' For example, h/tw=70 gives 0.305*70*0.04152-0.738=0.149. With Mp=1000
                        ' and My=850 the result is 977.7 k-in. The reduction is zero at h/tw=58.3,
                        ' the compact limit.
                        Mn3 = Mp_x - (Mp_x - My_x) * (0.305 * lambdaW * Math.Sqrt(MyS.Fy / MyS.E) - 0.738)
                        Mn3 = Math.Min(Mn3, Mp_x)
                        If Mn3 < myMnLTB Then
                            MyEQ = "AISC 360-10: F7-5 web local buckling"
                            myMnLTB = Mn3
                        End If
                    Case 2 '  web is slender (see F7-6 to F7-8 when this occurs
                        ' A slender HSS web sets the capacity to zero and replaces any flange
                        ' result.
                        myMnLTB = 0
                        MyEQ = "AISC 360-10: HSS slender web, zero moment capacity"
                End Select

            End If
' Every GoTo lands here. Mn in k-in is multiplied by MyC.RbX and divided by 12 to give k-ft. For
' example, 0.9 and 838 k-in give 62.85 k-ft.
L0:         MyCalc.Add("<row><c><x v='" & GREEK_PHI & "M'/><s v='n.x'/><x v='= " & Math.Round(MyC.RbX, 3) & " x " & Math.Round(myMnLTB, 2) & "k-in/12 in/ft'/></c><c><x v='= " & Math.Round(MyC.RbX * myMnLTB / 12, 2) & "k-ft'/></c></row>")
            ' Returns the factored moment in k-ft. The path that produced it is left in MyEQ and
            ' MyCalc.
            Return MyC.RbX * myMnLTB / 12
        End Function
#End Region

#End Region

    End Class
End Module
