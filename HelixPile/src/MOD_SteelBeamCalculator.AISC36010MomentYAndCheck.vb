' Computes the weak-axis design moment of a steel section to AISC 360-10, checks combined axial
' and bending ratios to Eq. H1-1, and runs an AASHTO allowable-stress beam check with its
' compactness classification and strong-axis allowable bending stress. Every AISC method appends
' XML-like row strings to the shared MyCalc list, so the rows appear in the order the calls are
' made. AASHTO_ALL_BeamCheck has a fixed order: it sets the section's compactness flags, which
' FbX_AASHTO_ALL later reads for pipe and HSS. It then fills MyB with the allowables and the
' combined ratio. Check_SteelBeam_AISC_360_10 divides by MyB.Pa, MaX and MaY, so those capacities
' must be set before it is called.
Partial Module MOD_SteelBeamCalculator


    Partial Public Class SteelBeamCalculator
        ''' <summary>
        ''' Picks the code section by MyS.Type: I-type and custom sections use F6, type 1 uses F8
        ''' and type 2 uses F7. The nominal moment l_MnX is kept in k-in, and the return value is
        ''' RbY·Mn/12 in k-ft. The blocks are separate Ifs, so a custom section of type 1 or 2 runs
        ''' two blocks and the later one's value stands. Any other type leaves l_MnX at its default
        ''' 0 and returns 0. MyEQ comes back holding the label of the governing equation.
        ''' </summary>
        Public Function MuY_AISC_360_10(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, ByRef MyCalc As List(Of String)) As Double
            'NOTE I HAVE EXAMINED THIS CALC AND IT ONLY WORKS WITH NON SLENDER BEAMS
            Dim l_Fr As Double = 10
            Dim l_MnX As Double
            Dim l_MrY As Double
            'TO KEEP EXTRA DATA
            Dim MY_Mp As Double
            Dim MY_Mr As Double
            Dim MY_Fcr As Double
            Dim FLG_Lamda As Integer
            Dim FLG_LamdaW As Integer

            Dim MY_FL As Double
            Dim MY_Lamda As Double
            Dim MY_Lamdap As Double
            Dim MY_Lamdar As Double
            Dim MY_Lamda2 As Double
            'WEAK AXIS BENDING ***************************************************************************************
            Dim str As String = "Examine weak axis bending:"
            MyCalc.Add("<row><c><x v='" & str & "'/></c></row>")
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 10 Then
                'I SHAPED AND CUSTOM SECTIONS
                MY_Mp = Math.Max(MyS.Zyy, MyS.Syy) * MyS.Fy 'Ai15
                MyCalc.Add("<row><c><x v='M'/><s v='p.yy'/><x v='= F'/><s v='y'/><x v='Max(S'/><s v='yy'/><x v=', Z'/><s v='yy'/></c><c><x v=')= " & Math.Round(MY_Mp, 2) & "k-in'/></c></row>")
                MY_Mr = 1.0 * MyS.Fy * MyS.Syy 'Ai16
                MyCalc.Add("<row><c><x v='M'/><s v='r.yy'/><x v='= F'/><s v='y'/><x v='S'/><s v='yy'/></c><c><x v='= " & Math.Round(MY_Mr, 2) & "k-in'/></c></row>")

                MY_FL = MyS.Fy - l_Fr
                MyCalc.Add("<row><c><x v='Residual stress F'/><s v='yr'/><x v='= '/></c><c><x v='" & Math.Round(l_Fr, 2) & "ksi'/></c></row>")
                MyCalc.Add("<row><c><x v='F'/><s v='L'/><x v='= F'/><s v='y'/><x v='- F'/><s v='yr'/></c><c><x v='= " & Math.Round(MY_FL, 2) & "ksi'/></c></row>")


                'slender for y-y
                MY_Lamda = If(MyS.Type = 0, MyS.bf / (2 * MyS.tf), MyS.bf / MyS.tf)
                ' λ here is half the flange width over tf for W shapes and the full width for
                ' the others, as for channels. With E = 29000 and Fy = 50, λp =
                ' 0.38·√580 ≈ 9.15.
                MY_Lamdap = 0.38 * (MyS.E / MyS.Fy) ^ 0.5
                ' λr is √(E/F_L), so it depends on the residual stress above: E = 29000 and F_L =
                ' 40 give √725 ≈ 26.9.
                MY_Lamdar = 1 * ((MyS.E / MY_FL) ^ 0.5)


                'CHECK WEAK AXIS
                'DETERMINE CASE FOR CRITICAL BUCKLING IF ELASTIC OR INELASTIC
                l_MnX = Math.Min(MY_Mp, 1.6 * MyS.Syy * MyS.Fy)
                MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= Min(1.6 F'/><s v='y'/><x v='S'/><s v='yy'/><x v=', M'/><s v='p.yy'/></c><c><x v=')= " & Math.Round(l_MnX, 2) & "k-in'/></c></row>")
                ' Default label for the compact case; the noncompact branch always replaces it,
                ' and the slender branch replaces it only when its moment governs.
                MyEQ = "AISC 360-10: Mny = Mpz, because " & GREEK_Lamda & " smaller " & GREEK_Lamda & "p"

                ' With λ at or below λp the flange is compact, and the else branch just reports
                ' the F6-1 result.
                If MY_Lamdap < MY_Lamda Then
                    If MY_Lamda <= MY_Lamdar Then
                        MyEQ = "Noncompact flange,  AISC 360-10: Eq. Mny F6-2 Local Flange Buckling"
                        MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                        str = GREEK_Lamda & "p smaller than " & GREEK_Lamda & " smaller " & GREEK_Lamda & "r"
                        MyCalc.Add("<row><c><x v='" & str & "'/></c></row>")

                        ' F6-2 interpolates linearly from Mp at λp down to 0.7·Fy·Syy at λr. With
                        ' Mp = 100, 0.7·Fy·S = 60 and λ halfway between the limits, the result is
                        ' 100 − 40·0.5 = 80 k-in.
                        l_MrY = MY_Mp - (MY_Mp - 0.7 * MyS.Syy * MyS.Fy) * (MY_Lamda - MY_Lamdap) / (MY_Lamdar - MY_Lamdap)
                        'EQ. F6-2
                        MyCalc.Add("<row><c><x v='M'/><s v='n2.yy'/><x v='= [M'/><s v='p.yy'/><x v=' - (M'/><s v='p.yy'/><x v=' - 0.7 F'/><s v='y'/><x v='S'/><s v='yy'/><x v=')'/></c><f v='0'><n><x v='" & GREEK_Lamda & "'/><x v=' - " & GREEK_Lamda & "'/><s v='p'/></n><d><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='- " & GREEK_Lamda & "'/><s v='p'/></d></f><c><x v=']= " & Math.Round(l_MrY, 2) & "k-in, Eq. F6-2'/></c></row>")
                        If l_MrY < l_MnX Then
                            l_MnX = l_MrY
                            MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= M'/><s v='n.y2'/></c><c><x v='= " & Math.Round(l_MnX, 2) & "k-in'/></c></row>")
                        End If
                    End If
                    ' This cannot overlap the branch above, which only handles λ ≤ λr.
                    If MY_Lamda > MY_Lamdar Then  'eq. using fcr
                        str = GREEK_Lamda & " greater than " & GREEK_Lamda & "r"
                        MyCalc.Add("<row><c><x v='" & str & "'/></c></row>")
                        ' MY_Lamda2 is reused here to hold the critical stress Fcr in ksi. For λ =
                        ' 30 and E = 29000: 0.69·29000/900 ≈ 22.2 ksi.
                        MY_Lamda2 = 0.69 * MyS.E / (MY_Lamda ^ 2)
                        l_MrY = MY_Lamda2 * MyS.Syy  'EQ F6-3
                        MyCalc.Add("<row><c><x v='F'/><s v='cr'/><x v='= 0.69'/></c><f v='0'><n><x v='E'/></n><d><x v='" & GREEK_Lamda & "'/><e v='2'/></d></f><c><x v='= " & Math.Round(MY_Lamda2, 3) & "ksi, Pg. 16.1-99'/></c></row>")
                        MyCalc.Add("<row><c><x v='M'/><s v='n2.yy'/><x v='= F'/><s v='cr'/><x v='S'/><s v='yy'/></c><c><x v='= " & Math.Round(l_MrY, 3) & "k-in, Eq. F6-3'/></c></row>")
                        If l_MrY < l_MnX Then
                            MyEQ = "AISC 360-10: Eq. Mny F6-3, F6-4 Local Flange Buckling"
                            l_MnX = l_MrY
                            MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= M'/><s v='n.y2'/></c><c><x v='= " & Math.Round(l_MnX, 2) & "k-in'/></c></row>")
                        End If
                    End If
                Else
                    MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                End If
            End If
            'PIPE
            If MyS.Type = 1 Then
                'SECTION F8 ROUND HSS

                MY_Lamda = MyS.D / MyS.tP
                MY_Lamdap = 0.07 * MyS.E / MyS.Fy
                MY_Lamdar = 0.31 * MyS.E / MyS.Fy
                MY_Lamda2 = 0.45 * MyS.E / MyS.Fy
                ' Walls past 0.45E/Fy get zero capacity, so the method returns 0 for such pipes.
                If MY_Lamda > MY_Lamda2 Then
                    l_MnX = 0
                    MyEQ = "AISC 360-10: Mny Pipe Section " & GREEK_Lamda & " greater limit Lamda for slender pg. 16.1-57"
                    MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                ElseIf MY_Lamda <= MY_Lamdap Then
                    MyEQ = "AISC 360-10: Mny " & GREEK_Lamda & " smaller " & GREEK_Lamda & "p Eq F8.1 pg 16.1-57"
                    MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                    'l_Mny= Mypz =fy*Zy   Ai19
                    l_MnX = MyS.Fy * MyS.Zyy
                    MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= F'/><s v='y'/><x v='Z'/><s v='yy'/></c><c><x v='= " & Math.Round(l_MnX, 2) & "k-in, Eq. F8.1 pg. 16.1-57'/></c></row>")
                ElseIf MY_Lamda > MY_Lamdap And MY_Lamda <= MY_Lamdar Then
                    'l_Myn=Mypt=(0.021 E/(D/tP) Fyt)SYt   Ai20
                    MyEQ = "AISC 360-10: Mny " & GREEK_Lamda & " smaller " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p Eq F8-2 pg 16.1-57"
                    MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                    ' F8-2 adds a D/t-dependent term to Fy and multiplies the sum by the elastic
                    ' modulus Syy.
                    l_MnX = (0.021 * MyS.E / (MyS.D / MyS.tP) + MyS.Fy) * MyS.Syy
                    MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= ('/></c><f v='0'><n><x v='0.021 E'/></n><d><x v='D/t'/><s v='p'/></d></f><c><x v='+ F'/><s v='y'/><x v=') S'/><s v='yy'/><x v='= " & Math.Round(l_MnX, 3) & "k-in, Eq. F8-2'/></c></row>")
                ElseIf MY_Lamda > MY_Lamdar And MY_Lamda <= MY_Lamda2 Then 'smaller than 0.45E/Fy
                    ' F8-4: Fcr = 0.33E/(D/t), multiplied by Syy, covers λr < D/t ≤ 0.45E/Fy.
                    l_MnX = 0.33 * MyS.E * MyS.Syy / (MyS.D / MyS.tP)
                    MyEQ = "AISC 360-10: Mny, " & GREEK_Lamda & "greater than Limit maximum " & GREEK_Lamda & "Eq F8-3, F8-4 pg 16.1-56"
                    MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= 0.33'/></c><f v='0'><n><x v='E S'/><s v='yy'/></n><d><x v='D/t'/><s v='p'/></d></f><c><x v='= " & Math.Round(l_MnX, 3) & "k-in, Eq. F8-4'/></c></row>")
                End If
            End If

            'hss
            If MyS.Type = 2 Then

                'Mn=Mp=Fy Z     Eq F7-1
                l_MnX = MyS.Fy * MyS.Zyy
                ' Mp is kept so that both the flange and the web interpolations below scale from
                ' it.
                MY_Mp = l_MnX
                'width to thickness
                MyEQ = "AISC 360-10: EQ. F7-1"
                ' The flange clear width is taken as D − 2tf and its slenderness as that width
                ' over tf. With E/Fy = 580 (√ ≈ 24.08), λp ≈ 26.97 and λr ≈ 33.7.
                MY_Lamda = MyS.D - 2 * MyS.tf
                MY_Lamdap = 1.12 * Math.Sqrt(MyS.E / MyS.Fy)
                MY_Lamdar = 1.4 * Math.Sqrt(MyS.E / MyS.Fy)
                MY_Lamda2 = MY_Lamda / MyS.tf
                If MY_Lamda2 <= MY_Lamdap Then
                    FLG_Lamda = 0
                ElseIf MY_Lamda2 > MY_Lamdap And MY_Lamda2 <= MY_Lamdar Then
                    FLG_Lamda = 1
                ElseIf MY_Lamda2 > MY_Lamdar Then
                    FLG_Lamda = 2
                End If
                ' The yield moment Fy·Syy is the lower anchor of both interpolations and the cap
                ' for the effective-width case.
                Dim MY_Myield As Double = MyS.Fy * MyS.Syy
                Select Case FLG_Lamda
                    Case 0 'smaller than first ratio at pg. 16.1-15 table B4.1a case 6 Mpx=Fy*Z
                    Case 1  'between first and second ratio at pg. 16.1-15 table B4.1a case 6 : Eq F7-2
                        ' MY_Fcr holds a moment here, not a stress. The factor 3.57·λ·√(Fy/E) − 4
                        ' is about 0 at λ = λp (3.57·1.12 ≈ 4) and about 1 at λ = λr (3.57·1.4 ≈
                        ' 5.0), so Mn moves from Mp down to Fy·Syy across the noncompact range.
                        MY_Fcr = MY_Mp - (MY_Mp - MyS.Fy * MyS.Syy) * (3.57 * MY_Lamda2 * Math.Sqrt(MyS.Fy / MyS.E) - 4)
                        MY_Fcr = Math.Min(MY_Mp, MY_Fcr)
                        If MY_Fcr < l_MnX Then
                            MyEQ = "AISC 360-10: EQ. F7-2"
                        End If
                        l_MnX = Math.Min(MY_Fcr, l_MnX)
                    Case 2    'larger or equal to second ratio at pg. 16.1-15 table B4.1a case 6 :
                        'bf_ef=1.92 t( E/Fy)^0.5(1-0.38/(b/t)( E/Fy)^0.5)<=b
                        Dim l_bf_ef As Double = 1.92 * MyS.tw * Math.Sqrt(MyS.E / MyS.Fy) * (1 - 0.38 / MY_Lamda2 * Math.Sqrt(MyS.E / MyS.Fy))
                        l_bf_ef = Math.Min(l_bf_ef, MY_Lamda)
                        ' MY_Fcr is reused for the second moment of the ineffective flange strips.
                        ' Each strip is (b − b_e) wide by tw thick and gets its own bending term
                        ' plus a parallel-axis term at (D − tw)/2; the factor 2 counts both
                        ' flanges.
                        MY_Fcr = 2 * ((MY_Lamda - l_bf_ef) * MyS.tw ^ 3 / 12 + (MY_Lamda - l_bf_ef) * MyS.tw * (0.5 * MyS.D - 0.5 * MyS.tw) ^ 2)
                        'effective section modulus
                        Dim l_Ief As Double = (MyS.Iyy - MY_Fcr) / (0.5 * MyS.D)
                        MY_Fcr = MyS.Fy * l_Ief
                        ' The effective-width moment Fy·S_eff is capped at the full yield moment
                        ' Fy·Syy.
                        MY_Fcr = Math.Min(MY_Fcr, MY_Myield)
                        If MY_Fcr < l_MnX Then
                            MyEQ = "AISC 360-10: Mny EQ. F7-3, F7-4"
                        End If
                        l_MnX = Math.Min(MY_Fcr, l_MnX)
                End Select
                'WEB LOCAL BUCKLING

                MY_Lamda = MyS.bf - 2 * MyS.tf
                MY_Lamda2 = MY_Lamda / MyS.tw
                MY_Lamdap = 2.42 * Math.Sqrt(MyS.E / MyS.Fy)
                MY_Lamdar = 5.7 * Math.Sqrt(MyS.E / MyS.Fy)

                If MY_Lamda2 <= MY_Lamdap Then
                    FLG_LamdaW = 0
                ElseIf MY_Lamda2 > MY_Lamdap And MY_Lamda2 <= MY_Lamdar Then
                    FLG_LamdaW = 1
                ElseIf MY_Lamda2 > MY_Lamdar Then
                    FLG_LamdaW = 2
                End If
                Select Case FLG_LamdaW
                    Case 0 'smaller than first ratio at pg. 16.1-15 table B4.1a case Walls of Box and HSS
                    Case 1 'between first and second ratio at pg. 16.1-15 table B4.1a case Walls of Box and HSS, Eq F7-5
                        ' F7-5 uses the factor 0.305·λ·√(Fy/E) − 0.738, which is 0 at λp
                        ' (0.305·2.42 ≈ 0.738) and about 1.0 at λr. The moment therefore runs from
                        ' Mp to Fy·Syy.
                        MY_Fcr = MY_Mp - (MY_Mp - MY_Myield) * (0.305 * MY_Lamda2 * Math.Sqrt(MyS.Fy / MyS.E) - 0.738)
                        MY_Fcr = Math.Min(MY_Fcr, MY_Mp)
                        If MY_Fcr < l_MnX Then
                            MyEQ = "AISC 360-10: Mny F7-5 web local buckling"
                            l_MnX = MY_Fcr
                        End If
                    Case 2 'larger than second ratio at pg. 16.1-15 table B4.1a case Walls of Box and HSS
                        ' A slender web overrides any flange result and sets the capacity to zero.
                        l_MnX = 0
                        MyEQ = "AISC 360-10: Mny HSS slender web, zero moment capacity"
                End Select

            End If
            ' RbY is the resistance factor from the code object, and /12 converts k-in to k-ft:
            ' 0.9 × 1200 k-in gives 90 k-ft.
            MyCalc.Add("<row><c><x v='" & GREEK_PHI & "M'/><s v='n.y'/><x v='= " & Math.Round(MyC.RbY, 3) & " x " & Math.Round(l_MnX, 2) & "k-in/12 in/ft'/></c><c><x v='= " & Math.Round(MyC.RbY * l_MnX / 12, 2) & "k-ft'/></c></row>")
            Return MyC.RbY * l_MnX / 12
        End Function
        ''' <summary>
        ''' Computes the H1-1 interaction ratio and returns it. Mdes_xx comes back as the largest
        ''' strong-axis moment (k-ft) that fits once the axial and weak-axis ratios are used.
        ''' Moments come in as k-ft, P in kips, and MyB.Pa, MaX and MaY must be nonzero capacities
        ''' in the same units.
        ''' </summary>
        Public Function Check_SteelBeam_AISC_360_10(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, ByVal P As Double, ByVal Mx As Double, ByVal Myy As Double, ByRef MyCalc As List(Of String), ByRef Mdes_xx As Double) As Double
            MyCalc.Add("<row><c><x v='Examine combined axial-bending stress check:'/></c></row>")
            'fa= p/A 

            Dim fa As Double = Math.Abs(P / MyS.A)
            ' The stresses are for display only; k-ft × 12 over the section modulus gives ksi.
            ' Absolute values make tension and compression count the same.
            Dim Fbx As Double = Math.Abs(Mx * 12 / MyS.Sxx)
            Dim Fby As Double = Math.Abs(Myy * 12 / MyS.Syy)
            MyCalc.Add("<row><c><x v='Axial force P'/><x v='= " & Math.Round(P, 2) & " k'/></c></row>")
            MyCalc.Add("<row><c><x v='Bending moment in x-x M'/><s v='x'/><x v='= " & Math.Round(Mx, 2) & " k-ft'/></c></row>")
            MyCalc.Add("<row><c><x v='Bending moment in y-y M'/><s v='y'/><x v='= " & Math.Round(Myy, 2) & " k-ft'/></c></row>")

            MyCalc.Add("<row><c><x v='" & GREEK_Sigma & "'/><s v='a'/><x v='= '/></c><f v='0'><n><x v='P'/></n><d><x v='A'/><s v='st'/></d></f><c><x v=' = " & Math.Round(fa, 3) & " ksi, axial stress'/></c></row>")
            MyCalc.Add("<row><c><x v='" & GREEK_Sigma & "'/><s v='bx'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='x'/></n><d><x v='S'/><s v='xx'/></d></f><c><x v=' = " & Math.Round(Fbx, 3) & " ksi, bending stress in x-x'/></c></row>")
            MyCalc.Add("<row><c><x v='" & GREEK_Sigma & "'/><s v='by'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='y'/></n><d><x v='S'/><s v='yy'/></d></f><c><x v=' = " & Math.Round(Fby, 3) & " ksi, bending stress in y-y'/></c></row>")


            'strength ratios

            Dim RatA As Double = Math.Abs(P / MyB.Pa)
            Dim RatBX As Double = Math.Abs(Mx) / MyB.MaX
            Dim RatBY As Double = Math.Abs(Myy) / MyB.MaY
            ' Default result, kept when the remaining-capacity test in the chosen branch fails.
            Mdes_xx = MyB.MaX


            MyCalc.Add("<row><c><x v='RAT'/><s v='a'/><x v='= '/></c><f v='0'><n><x v='P'/></n><d><x v='" & GREEK_PHI & "P'/><s v='n'/></d></f><c><x v='='/></c><f v='0'><n><x v='" & Math.Round(Math.Abs(P), 2) & "k'/></n><d><x v='" & Math.Round(MyB.Pa, 2) & "k'/></d></f><c><x v=' = " & Math.Round(RatA, 3) & " , axial stress ratio'/></c></row>")
            MyCalc.Add("<row><c><x v='RAT'/><s v='bx'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='x'/></n><d><x v='" & GREEK_PHI & "M'/><s v='nx'/></d></f><c><x v='='/></c><f v='0'><n><x v='" & Math.Round(Math.Abs(Mx), 2) & "k-ft'/></n><d><x v='" & Math.Round(MyB.MaX, 2) & "k-ft'/></d></f><c><x v=' = " & Math.Round(RatBX, 3) & " , bending stress ratio in x-x'/></c></row>")
            MyCalc.Add("<row><c><x v='RAT'/><s v='by'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='y'/></n><d><x v='" & GREEK_PHI & "M'/><s v='ny'/></d></f><c><x v='='/></c><f v='0'><n><x v='" & Math.Round(Math.Abs(Myy), 2) & "k-ft'/></n><d><x v='" & Math.Round(MyB.MaY, 2) & "k-ft'/></d></f><c><x v=' = " & Math.Round(RatBY, 3) & " , bending stress ratio in y-y'/></c></row>")
            Dim RatComb As Double
            'Eq. H1-1
            If RatA >= 0.2 And RatA <= 1.0 Then
                'RAT= RATa + 8/9(RATbx + RATby)
                MyCalc.Add("<row><c><x v='RAT'/><s v='a'/><x v='= " & Math.Round(RatA, 3) & "'/></c><c><x v=' greater or equal to 0.2, Eq. H1-1a applies:'/></c></row>")
                ' H1-1a example: RatA = 0.4, RatBX = 0.3, RatBY = 0.2 gives 0.4 + 0.267 + 0.178 =
                ' 0.844.
                RatComb = RatA + 8.0 * RatBX / 9.0 + 8.0 * RatBY / 9.0
                MyCalc.Add("<row><c><x v='RAT'/><x v='= RAT'/><s v='a'/><x v='+'/></c><f v='0'><n><x v='8 RAT'/><s v='bx'/></n><d><x v='9'/></d></f><c><x v='+'/></c> <f v='0'><n><x v='8 RAT'/><s v='by'/></n><d><x v='9'/></d></f><c><x v=' = " & Math.Round(RatComb, 3) & " , combined stress ratio'/></c></row>")
                MyEQ = "Pu/f Pn>= 0.2 AISC 360-10: H1-1a"
                ' Solves H1-1a for the RatBX that makes the sum 1. With RatA = 0.4 and RatBY =
                ' 0.2: 9/8·(1 − 0.578) ≈ 0.475, so Mdes_xx ≈ 0.475·MaX.
                If RatA + 8.0 * RatBY / 9.0 <= 1.0 Then
                    Mdes_xx = 9.0 * (1.0 - (RatA + 8.0 * RatBY / 9.0)) / 8.0 * MyB.MaX
                End If
            ElseIf RatA < 0.2 Then
                'RAT = RATa/2 + RATbx + RATby
                MyCalc.Add("<row><c><x v='RAT'/><s v='a'/><x v='= " & Math.Round(RatA, 3) & "'/></c><c><x v=' smaller than 0.2, Eq. H1-1b applies:'/></c></row>")
                ' H1-1b example: RatA = 0.1, RatBX = 0.5, RatBY = 0.3 gives 0.05 + 0.5 + 0.3 =
                ' 0.85.
                RatComb = RatA / 2.0 + RatBX + RatBY
                MyCalc.Add("<row><c><x v='RAT'/><x v='='/></c><f v='0'><n><x v='RAT'/><s v='a'/></n><d><x v='2'/></d></f><c><x v='+'/><x v='RAT'/><s v='bx'/></c> <c><x v='+'/><x v='RAT'/><s v='by'/></c> <c><x v=' = " & Math.Round(RatComb, 3) & " , combined stress ratio'/></c></row>")

                MyEQ = "Pu/f Pn< 0.2 AISC 360-10 H1-1b"
                ' Same idea for H1-1b: with the values above, Mdes_xx = (1 − 0.05 − 0.3)·MaX =
                ' 0.65·MaX.
                If 0.5 * RatA + RatBY < 1.0 Then
                    Mdes_xx = (1.0 - 0.5 * RatA - RatBY) * MyB.MaX
                End If
            Else
                'overstressed
                RatComb = RatA + RatBX + RatBY
                MyCalc.Add("<row><c><x v='RAT'/><s v='a'/><x v='= " & Math.Round(RatA, 3) & "'/></c><c><x v=' exceeds 1, Combined stress ration expressed as:'/></c></row>")
                MyCalc.Add("<row><c><x v='RAT'/><x v='= RAT'/><s v='a'/><x v='+'/><x v='RAT'/><s v='bx'/><x v='+ RAT'/><s v='by'/></c><c><x v=' = " & Math.Round(RatComb, 3) & " , combined stress ratio'/></c></row>")
                MyEQ = "WARNING: AXIAL FORCE EXCEEDS MAX. ALLOWABLE"
                If RatA + RatBY < 1.0 Then
                    Mdes_xx = (1.0 - RatA - RatBY) * MyB.MaX
                End If
            End If
            ' A ratio of exactly 1.0 is reported as adequate.
            If RatComb <= 1.0 Then
                MyCalc.Add("<row><c><x v='Combined stress ratio is smaller than 1.0 section is adequate.'/></c></row>")
            Else
                MyCalc.Add("<row><c><x v='Combined stress ratio is greater than 1.0 section is overstressed.'/></c></row>")
            End If
            Return RatComb
        End Function
        ''' <summary>
        ''' Builds a plain-text report in Str and returns it through MyResult. Along the way it
        ''' writes MyB.Fa, Fbx, Fby and StressCheck. Compactness must be set before FbX_AASHTO_ALL
        ''' runs, since that method reads MyS.WebIsCompact for pipe and HSS. Fb_eq is passed to each
        ''' allowable call in turn and printed right after it, so each line shows the label that
        ''' call left.
        ''' </summary>
        Public Sub AASHTO_ALL_BeamCheck(ByRef MyS As SteelBeam, ByRef MyC As Steel_Code, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String, ByRef MyCalc As List(Of String))
            ' SECTION BEING EXAMINED****************************************************************************

            Dim Fa As Double
            Dim l_Str As String
            Dim Str As String
            Dim Fb_eq As String
            ' Fa keeps its sign: zero or positive is reported as compression and negative as
            ' tension.
            Fa = MyL.P / MyS.A
            ' Live and dead moments are added as magnitudes, then k-ft × 12 / S gives ksi: Mx =
            ' 20, MxDL = 5 and Sxx = 30 give 25·12/30 = 10 ksi.
            Dim MaxSx As Double = (Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL)) * 12 / MyS.Sxx
            Dim MaxSY As Double = (Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL)) * 12 / MyS.Syy


            l_Str = "SECTION: " & MyS.DES & vbNewLine
            If MyS.Type = 0 Then l_Str &= "Section is W or I beam" & vbNewLine
            If MyS.Type = 2 Then l_Str &= "Section is hollow" & vbNewLine
            If MyS.Type = 1 Then l_Str &= "Section is pipe" & vbNewLine
            If MyS.IsCustom = True Then l_Str &= "Section is custom" & vbNewLine
            l_Str &= MyS.Section & vbNewLine
            ' Str starts as Nothing, which VB string concatenation treats as an empty string.
            Str &= l_Str & vbNewLine

            l_Str = "Dead Load Moments: MxDL= " & Math.Round(MyL.MxDL, 2) & " k-ft, MyDL= " & Math.Round(MyL.MyDL, 2) & " k-ft"
            Str &= l_Str & vbNewLine
            'physical check

            ASD_IsCompact(MyS, Math.Max(Fa, 0), MyS.WebIsCompact, MyS.FlangeIsCompact, MyCalc)
            ' Both web and flange classes are reported for I-type and custom sections; pipes
            ' report one class and type 2 reports none.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Or MyS.Type = 10 Then
                'report the classification of web then flange
                Select Case MyS.WebIsCompact
                    Case 0
                        l_Str = "Section has compact web"
                    Case 1
                        l_Str = "Section has noncompact web"
                    Case 2
                        l_Str = "Section has slender web"
                End Select
                Str &= l_Str & vbNewLine
                Select Case MyS.FlangeIsCompact
                    Case 0
                        l_Str = "Section has compact flange"
                    Case 1
                        l_Str = "Section has noncompact flange"
                    Case 2
                        l_Str = "Section has slender flange"
                End Select
                Str &= l_Str & vbNewLine
            End If
            If MyS.Type = 1 Then
                Select Case MyS.WebIsCompact
                    Case 0
                        l_Str = "Pipe is compact"
                    Case 1
                        l_Str = "Pipe is noncompact"
                    Case 2
                        l_Str = "Pipe is slender"
                End Select
                Str &= l_Str & vbNewLine
            End If
            ' The slenderness text from Check_KLR is appended as it stands, with no newline added.
            l_Str = Check_KLR(MyS, MyL, MyB)
            Str &= l_Str

            If Fa >= 0 Then
                Str &= "Axial Compression Stress, fa= " & Math.Round(Math.Abs(Fa), 2) & " ksi" & vbNewLine
            Else
                Str &= "Axial Tensile Stress, fa= " & Math.Round(Math.Abs(Fa), 2) & " ksi" & vbNewLine
            End If
            Str &= "Bending Stress in X-X, fbx= " & Math.Round(Math.Abs(MaxSx), 2) & " ksi" & vbNewLine
            Str &= "Bending Stress in Y-Y, fby= " & Math.Round(Math.Abs(MaxSY), 2) & " ksi" & vbNewLine

            'ALLOWABLE STRESSES see AASHTO 10.32.1

            If Fa >= 0 Then
                ' Compression or tension picks which allowable axial stress routine fills MyB.Fa.
                MyB.Fa = Fa_Comp_AASHTO_ALL(MyS, MyB, MyC, 2.12, Fb_eq)
                Str &= "All. Compression Fa= " & Math.Round(MyB.Fa, 2) & " ksi, Eq. " & Fb_eq & vbNewLine
            Else
                MyB.Fa = Fa_Tens_AASHTO_ALL(MyS, MyB, MyC)
                Str &= "All. Tension Fa= " & Math.Round(MyB.Fa, 2) & " ksi"
            End If
            MyB.Fbx = FbX_AASHTO_ALL(MyS, MyB, MyC, Fb_eq)
            Str &= "All. Bending Fbx= " & Math.Round(MyB.Fbx, 2) & " ksi, Eq. " & Fb_eq & vbNewLine
            MyB.Fby = FbY_AASHTO_ALL(MyS, MyB, MyC, Fb_eq)
            Str &= "All. Bending Fby= " & Math.Round(MyB.Fby, 2) & " ksi, Eq. " & Fb_eq & vbNewLine
            ' The combined ratio is rounded to three places before the test, so 1.0004 reads as
            ' 1.0 and as adequate.
            MyB.StressCheck = Math.Round(Check_SteelBeam_AASHTO_ALL(MyS, MyB, MyC, Fb_eq, MyL.P, Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL), Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL)), 3)
            If MyB.StressCheck > 1 Then
                l_Str = ">1.0 Section not adequate."
            Else
                l_Str = "<=1.0 Section adequate."
            End If
            Str &= "Combined Stress Check= " & MyB.StressCheck & " " & l_Str & " Eq. " & Fb_eq & vbNewLine
            MyResult = Str

        End Sub
        ''' <summary>
        ''' Classifies the web and flange as 0 compact, 1 noncompact or 2 slender, and returns the
        ''' worse of the two. Both flags are reset to 0 first, so types outside both groups come
        ''' back compact.
        ''' </summary>
        Public Function AASHTO_ALL_IsCompact(ByRef MyS As SteelBeam, ByVal fa As Double, ByRef WebIsCompact As Integer, ByRef FlangeIsCompact As Integer) As Integer
            FlangeIsCompact = 0
            WebIsCompact = 0
            Dim MyR As Double   'ratio
            Dim CritR As Double

            Dim temp As Double

            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 10 Then
                'flange ratio bf/2tf
                MyR = MyS.bf / (2 * MyS.tf)
                ' The flange limits are 65/√Fy and 95/√Fy; Fy = 50 (√ ≈ 7.07) gives about 9.19 and
                ' 13.4.
                CritR = 65 / (MyS.Fy ^ 0.5)
                temp = 95 / (MyS.Fy ^ 0.5)
                If MyR <= CritR Then
                    FlangeIsCompact = 0
                ElseIf MyR > CritR And MyR <= temp Then
                    FlangeIsCompact = 1
                ElseIf MyR > temp Then
                    FlangeIsCompact = 2
                End If

                ' The web depth is D less 2k, divided by tw.
                MyR = (MyS.D - MyS.k * 2) / MyS.tw

                Dim frv As Double = fa / MyS.Fy
                If frv <= 0.16 Then
                    ' At low axial ratio the limit falls as fa grows. With Fy = 50 and fa = 0 it
                    ' is about 90.5; with fa = 5 (ratio 0.1) it is 640·0.626/7.07 ≈ 56.7.
                    CritR = 640 * (1 - 3.74 * fa / MyS.Fy) / (MyS.Fy ^ 0.5)
                    If MyR <= CritR Then
                        WebIsCompact = 0
                    Else
                        WebIsCompact = 1
                    End If
                ElseIf frv > 0.16 Then
                    ' Above the 0.16 ratio a fixed 257/√Fy limit applies. The T/tw test below then
                    ' replaces the flag, so this branch ends as 0 or 2.
                    CritR = 257 / (MyS.Fy ^ 0.5)
                    If MyR <= CritR Then
                        WebIsCompact = 0
                    Else
                        'noncompact
                        WebIsCompact = 1
                    End If
                    'see for slender
                    MyR = MyS.T / MyS.tw
                    temp = 760 / (MyS.Fy ^ 0.5)
                    If MyR <= temp Then
                        WebIsCompact = 0
                    Else
                        WebIsCompact = 2
                    End If
                End If
            End If

            If MyS.Type = 1 Or MyS.Type = 2 Then
                'pipe and hss
                MyR = MyS.D / MyS.tP
                CritR = 3330 / MyS.Fy

                If MyR <= CritR Then
                    WebIsCompact = 0
                    FlangeIsCompact = 0
                Else
                    WebIsCompact = 1
                    FlangeIsCompact = 1
                End If
            End If
            Return Math.Max(WebIsCompact, FlangeIsCompact)
        End Function
        ''' <summary>
        ''' Returns the allowable strong-axis bending stress in ksi. With no declared return type,
        ''' the function returns Object holding a Double. Types outside both groups return 0, since
        ''' Fb1 is never assigned for them.
        ''' </summary>
        Public Function FbX_AASHTO_ALL(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String)
            Dim rT, Fb1 As Double
            ' The unbraced length Lb, taken in feet, is converted to inches for the buckling
            ' formula.
            Dim Sxt As Double = MyB.Lb * 12 'inches
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Or MyS.Type = 10 Then
                'area of the flange
                Dim Af As Double = MyS.bf * MyS.tf
                rT = Math.Min(76 * MyS.bf / (MyS.Fy ^ 0.5), 20000 / (MyS.D * MyS.Fy / Af)) / 12 'feet

                ' The compression-flange inertia from MOD_Struts.Iyc_Beam, built from the section
                ' dimensions, drives the lateral-torsional buckling term.
                Dim IycW As Double = MOD_Struts.Iyc_Beam(MyS.Iyy, MyS.A, MyS.tw, MyS.T, MyS.D, MyS.k, MyS.bf)
                Dim SXX As Double = MyS.Sxx
                'lateral torsional buckling
                Fb1 = (50000000 * MyB.Cb * (IycW / (SXX * Sxt)) * Math.Sqrt(0.722 * MyS.J / IycW + 9.87 * (MyS.D / Sxt) ^ 2)) / 1000  'ksi
                ' The buckling stress is capped at 0.55·Fy; for Fy = 50 the ceiling is 27.5 ksi.
                Fb1 = Math.Min(Fb1, 0.55 * MyS.Fy)
                MyEQ = "AASHTO-Table 10.32.1A"
            End If
            If MyS.Type = 1 Or MyS.Type = 2 Then
                ' Pipe and HSS get 0.55·Fy whatever the web flag is, with no length effect.
                If MyS.WebIsCompact = 0 Then
                    Fb1 = 0.55 * MyS.Fy
                    MyEQ = "AASHTO-Table 10.32.1A"
                Else
                    Fb1 = 0.55 * MyS.Fy
                    MyEQ = "AASHTO-Table 10.32.1A"
                End If
            End If
            Return Fb1
        End Function

    End Class

End Module
