' Computes weak-axis flexural strength and the combined axial-bending interaction ratio for steel
' members, writing each step of the arithmetic into a calculation log as it goes. The weak-axis
' routine picks a branch by MyS.Type: types 0, 3, 10 and custom sections; pipes; and rectangular
' HSS. Each branch reduces the plastic moment for flange or wall slenderness and returns the
' factored capacity in k-ft. The interaction routine divides the applied force and moments by
' capacities already stored on the Beam_Check object and picks an equation by the axial ratio. The
' AISC 360-10 driver fills MyB.Pa, MaX and MaY first, runs an interaction check, then overwrites
' MaX with the remaining strong-axis design moment and returns a plain-text summary through
' MyResult.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator


        ''' <summary>
        ''' Works in kips and inches internally and returns RbY times MnY divided by 12, so the
        ''' result is in k-ft. MnY is a Double that starts at 0, so a Type that matches no branch
        ''' returns 0. MyEQ is overwritten with the label of whichever limit state governed last,
        ''' and MyCalc receives one markup row per step.
        ''' </summary>
        Public Function MuY_LRFD_13(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, ByRef MyCalc As List(Of String)) As Double
            Dim RES As String

            ' Plastic moment in k-in; taking the larger of Zyy and Syy keeps Mp from falling below
            ' the yield moment when Zyy is missing or smaller.
            Dim MypL As Double = Math.Max(MyS.Zyy, MyS.Syy) * MyS.Fy
            Dim MyrL As Double = 1 * MyS.Fy * MyS.Syy
            ' Residual stress in ksi; FL = Fy - 10, so Fy = 50 gives FL = 40, which sets the
            ' noncompact flange limit below.
            Const FR As Double = 10
            Dim MFL As Double = MyS.Fy - FR
            ' Type 0 uses half the flange width over thickness; every other type uses the full
            ' bf/tf.
            Dim Ratio As Double = If(MyS.Type = 0, MyS.bf / (2 * MyS.tf), MyS.bf / MyS.tf)
            ' With E = 29000 and Fy = 50, lambda-p = 0.38 x sqrt(580) = 9.15 and lambda-r =
            ' sqrt(29000/40) = 26.93.
            Dim LamdaPF As Double = 0.38 * Math.Pow(MyS.E / MyS.Fy, 0.5)
            Dim LamdaRF As Double = 1 * Math.Pow(MyS.E / MFL, 0.5)
            Dim MnY As Double

            RES = "Examine weak axis bending:"
            ' Rows use a small markup: x elements hold plain text, s elements the trailing index
            ' of a symbol, and f elements a fraction with n over d.
            MyCalc.Add("<row><c><x v='" & RES & "'/></c></row>")

            ' The Type tests here and the later If blocks for types 1 and 2 are separate Ifs, not
            ' ElseIf. Each block sets MnY on its own.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 10 Then

                MyCalc.Add("<row><c><x v='M'/><s v='p.yy'/><x v='= F'/><s v='y'/><x v='Max(S'/><s v='yy'/><x v=', Z'/><s v='yy'/></c><c><x v=')= " & Math.Round(MypL, 2) & "k-in'/></c></row>")
                MyCalc.Add("<row><c><x v='M'/><s v='r.yy'/><x v='= F'/><s v='y'/><x v='S'/><s v='yy'/></c><c><x v='= " & Math.Round(MyrL, 2) & "k-in'/></c></row>")
                MyCalc.Add("<row><c><x v='Residual stress F'/><s v='yr'/><x v='= '/></c><c><x v='" & Math.Round(FR, 2) & "ksi'/></c></row>")
                MyCalc.Add("<row><c><x v='F'/><s v='L'/><x v='= F'/><s v='y'/><x v='- F'/><s v='yr'/></c><c><x v='= " & Math.Round(MFL, 2) & "ksi'/></c></row>")

                ' Weak-axis plastic strength is capped at 1.6 Fy Syy. This value stays as the
                ' result when the flange ratio is at or below lambda-p.
                MnY = Math.Min(MypL, 1.6 * MyS.Syy * MyS.Fy)
                MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= Min(1.6 F'/><s v='y'/><x v='S'/><s v='yy'/><x v=', M'/><s v='p.yy'/></c><c><x v=')= " & Math.Round(MnY, 2) & "k-in'/></c></row>")

                MuY_LRFD_13 = MnY
                ' This default label is logged only in the compact case below. The noncompact
                ' branch replaces it even when the interpolated value does not govern.
                MyEQ = "LRFD 13th: Mny = Mpz, because " & GREEK_Lamda & " smaller " & GREEK_Lamda & "p"

                ' The two inner Ifs test complementary conditions, so exactly one of them runs
                ' once the ratio exceeds lambda-p.
                If LamdaPF < Ratio Then
                    If Ratio <= LamdaRF Then
                        MyEQ = "Noncompact flange,  LRFD 13th: Eq. Mny F6-2 Local Flange Buckling"
                        MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")

                        RES = GREEK_Lamda & "p smaller than " & GREEK_Lamda & " smaller " & GREEK_Lamda & "r"
                        MyCalc.Add("<row><c><x v='" & RES & "'/></c></row>")


                        ' Linear interpolation from Mp at lambda-p down to 0.7 Fy Syy at lambda-r.
                        ' For a ratio halfway between the limits, Mn2 = Mp - 0.5 x (Mp - 0.7 Fy
                        ' Syy).
                        Dim Mn2 As Double = (MypL - (MypL - 0.7 * MyS.Syy * MyS.Fy) * (Ratio - LamdaPF) / (LamdaRF - LamdaPF))  '#16.1-100
                        MyCalc.Add("<row><c><x v='M'/><s v='n2.yy'/><x v='= [M'/><s v='p.yy'/><x v=' - (M'/><s v='p.yy'/><x v=' - 0.7 F'/><s v='y'/><x v='S'/><s v='yy'/><x v=')'/></c><f v='0'><n><x v='" & GREEK_Lamda & "'/><x v=' - " & GREEK_Lamda & "'/><s v='p'/></n><d><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='- " & GREEK_Lamda & "'/><s v='p'/></d></f><c><x v=']= " & Math.Round(Mn2, 2) & "k-in, Eq. F6-2'/></c></row>")
                        ' Mn2 replaces MnY only if it is smaller, so the 1.6 Fy Syy cap still
                        ' applies.
                        If Mn2 < MnY Then
                            MnY = Mn2
                            MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= M'/><s v='n.y2'/></c><c><x v='= " & Math.Round(MnY, 2) & "k-in'/></c></row>")
                        End If
                    End If
                    If Ratio > LamdaRF Then
                        RES = GREEK_Lamda & " greater than " & GREEK_Lamda & "r"
                        MyCalc.Add("<row><c><x v='" & RES & "'/></c></row>")
                        ' Elastic buckling stress of a slender flange. With E = 29000 and a ratio
                        ' of 30, Fcr = 0.69 x 29000 / 900 = 22.23 ksi.
                        Dim Fc As Double = 0.69 * MyS.E / Ratio ^ 2 'pg. 16.1-125
                        Dim Mn3 As Double = Fc * MyS.Syy
                        MyCalc.Add("<row><c><x v='F'/><s v='cr'/><x v='= 0.69'/></c><f v='0'><n><x v='E'/></n><d><x v='" & GREEK_Lamda & "'/><e v='2'/></d></f><c><x v='= " & Math.Round(Fc, 3) & "ksi, Pg. 16.1-99'/></c></row>")
                        MyCalc.Add("<row><c><x v='M'/><s v='n2.yy'/><x v='= F'/><s v='cr'/><x v='S'/><s v='yy'/></c><c><x v='= " & Math.Round(Mn3, 3) & "k-in, Eq. F6-3'/></c></row>")
                        If Mn3 < MnY Then
                            MyEQ = "LRFD 13th: Eq. Mny F6-3, F6-4 Local Flange Buckling"
                            MnY = Mn3
                            MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= M'/><s v='n.y2'/></c><c><x v='= " & Math.Round(MnY, 2) & "k-in'/></c></row>")
                        End If
                    End If
                Else
                    ' Reached only when the flange ratio does not exceed lambda-p, so the
                    ' compact-section label is logged.
                    MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                End If


            End If

            ' Pipe branch. It replaces Ratio and the limits with D/t and E/Fy-based values. With
            ' Fy = 50, E/Fy = 580, which gives lambda-p = 40.6, lambda-r = 179.8 and a maximum of
            ' 261.
            If MyS.Type = 1 Then
                Ratio = MyS.D / MyS.tP
                LamdaPF = 0.07 * MyS.E / MyS.Fy
                LamdaRF = 0.31 * MyS.E / MyS.Fy
                Dim LamdaMAXF As Double = 0.45 * MyS.E / MyS.Fy
                ' The maximum is tested first. Walls thinner than the 0.45 E/Fy limit get zero
                ' capacity, and no other pipe equation is tried.
                If Ratio > LamdaMAXF Then
                    MyEQ = "LRFD 13th: Mny Pipe Section " & GREEK_Lamda & " greater than limit Lamda Pg. 16.1-56"
                    MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                    MnY = 0
                ElseIf Ratio <= LamdaPF Then
                    MyEQ = "LRFD 13th: Mny " & GREEK_Lamda & " smaller " & GREEK_Lamda & "p Eq F8.1 pg 16.1-56"
                    MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                    MnY = MyS.Fy * MyS.Zyy
                    MuY_LRFD_13 = MnY
                    MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= F'/><s v='y'/><x v='Z'/><s v='yy'/></c><c><x v='= " & Math.Round(MnY, 2) & "k-in, Eq. F8.1 pg. 16.1-56'/></c></row>")

                ElseIf Ratio > LamdaPF And Ratio <= LamdaRF Then
                    MyEQ = "LRFD 13th: Mny " & GREEK_Lamda & " smaller " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p Eq F8-2 pg 16.1-56"
                    MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                    ' The noncompact pipe strength adds 0.021 E/(D/t) to Fy before multiplying by
                    ' Syy. With E/(D/t) = 580 and Fy = 50, the stress is 62.18 ksi.
                    MnY = (0.021 * MyS.E / (MyS.D / MyS.tP) + MyS.Fy) * MyS.Syy
                    MuY_LRFD_13 = MnY
                    MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= ('/></c><f v='0'><n><x v='0.021 E'/></n><d><x v='D/t'/><s v='p'/></d></f><c><x v='+ F'/><s v='y'/><x v=') S'/><s v='yy'/><x v='= " & Math.Round(MnY, 3) & "k-in, Eq. F8-2'/></c></row>")
                ElseIf Ratio > LamdaRF And Ratio <= LamdaMAXF Then
                    ' Slender pipe wall with a ratio between lambda-r and the maximum. The stress
                    ' is 0.33 E divided by D/t; no MyCalc label row precedes this formula row.
                    MnY = 0.33 * MyS.E * MyS.Syy / (MyS.D / MyS.tP)
                    MyEQ = "LRFD 13th: Mny, " & GREEK_Lamda & "greater than Limit maximum " & GREEK_Lamda & "Eq F8-3, F8-4 pg 16.1-56"
                    MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= 0.33'/></c><f v='0'><n><x v='E S'/><s v='yy'/></n><d><x v='D/t'/><s v='p'/></d></f><c><x v='= " & Math.Round(MnY, 3) & "k-in, Eq. F8-4'/></c></row>")
                End If

            End If

            ' Rectangular HSS. The branch starts at the plastic moment Fy Zyy and lowers it first
            ' for the flange, then for the web. Each step keeps the smaller value.
            If MyS.Type = 2 Then 'HSS rectangular
                Dim MpY As Double = MyS.Fy * MyS.Zyy
                MnY = MpY : MuY_LRFD_13 = MpY
                MyEQ = "LRFD 13th: EQ. F7-1"
                ' The flange clear width is taken from D less two wall thicknesses, and its
                ' slenderness is that width over tf.
                Dim hP As Double = MyS.D - 2 * MyS.tf
                ' With Fy = 50, sqrt(E/Fy) = 24.08, which gives lambda-p = 26.97 and lambda-r =
                ' 33.72.
                LamdaPF = 1.12 * Math.Sqrt(MyS.E / MyS.Fy)
                LamdaRF = 1.4 * Math.Sqrt(MyS.E / MyS.Fy)
                Ratio = hP / MyS.tf
                ' Holds the flange class: 0 compact, 1 noncompact, 2 slender. The compact case
                ' leaves MnY at Mp.
                Dim CT As Integer ' = 0 compact, = 1 Noncompact, = 2 Slender
                If Ratio <= LamdaPF Then
                    CT = 0
                ElseIf Ratio > LamdaPF And Ratio <= LamdaRF Then
                    CT = 1
                ElseIf Ratio > LamdaRF Then
                    CT = 2
                End If

                Dim Mn2, AlpS, Myr As Double
                Dim MyyR As Double = MyS.Fy * MyS.Syy
                Select Case CT
                    Case 1 'noncompact flanges F7-2
                        ' With a ratio of 30 and Fy = 50, the factor is 3.57 x 30 / 24.08 - 4 =
                        ' 0.447, so Mn2 = Mp - 0.447 x (Mp - Fy Syy). The result is then capped at
                        ' Mp.
                        Mn2 = MpY - (MpY - MyS.Fy * MyS.Syy) * (3.57 * Ratio * Math.Sqrt(MyS.Fy / MyS.E) - 4)
                        Mn2 = Math.Min(MpY, Mn2)
                        If Mn2 < MnY Then MyEQ = "LRFD 13th: EQ. F7-2"
                        MnY = Math.Min(Mn2, MnY)
                    Case 2 'slender flanges F7-3, F7-4
                        Dim Zeta As Double
                        ' Effective width of the slender flange. It is clamped to hP below so that
                        ' the removed strip is never negative.
                        Dim be As Double = 1.92 * MyS.tw * Math.Sqrt(MyS.E / MyS.Fy) * (1 - 0.38 / Ratio * Math.Sqrt(MyS.E / MyS.Fy)) '16.1-169
                        be = Math.Min(be, hP)
                        ' Moment of inertia of the ineffective strip of width hP - be and
                        ' thickness tw. It is the strip's own term plus its area times the squared
                        ' distance 0.5 D - 0.5 tw.
                        Myr = (hP - be) * MyS.tw ^ 3 / 12 + (hP - be) * MyS.tw * (0.5 * MyS.D - 0.5 * MyS.tw) ^ 2  '16.1-168
                        AlpS = 2 * (Myr)
                        ' Removing both strips from Iyy and dividing by the half depth gives an
                        ' effective section modulus. Fy times that modulus is capped at Fy Syy.
                        Zeta = (MyS.Iyy - AlpS) / (0.5 * MyS.D) 'replaces Sy in this case
                        Mn2 = MyS.Fy * Zeta ' differs from FSy1
                        Mn2 = Math.Min(Mn2, MyyR)
                        If Mn2 < MnY Then MyEQ = "LRFD 13th: Mny EQ. F7-3, F7-4"
                        MnY = Math.Min(Mn2, MnY)
                    Case 0
                End Select

                ' The web check reuses hP and Ratio with bf and tw. It must run after the flange
                ' Select, which still needs the flange values.
                hP = MyS.bf - 2 * MyS.tf
                Ratio = hP / MyS.tw
                ' With Fy = 50, lambda-p = 2.42 x 24.08 = 58.28 and lambda-r = 5.7 x 24.08 =
                ' 137.27.
                LamdaPF = 2.42 * Math.Sqrt(MyS.E / MyS.Fy)
                LamdaRF = 5.7 * Math.Sqrt(MyS.E / MyS.Fy)
                Dim CW As Integer

                If Ratio <= LamdaPF Then
                    CW = 0
                ElseIf Ratio > LamdaPF And Ratio <= LamdaRF Then
                    CW = 1
                ElseIf Ratio > LamdaRF Then
                    CW = 2
                End If

                Select Case CW
                    Case 0
                    Case 1
                        ' Interpolation for a noncompact web. At a ratio of 80 with Fy = 50, the
                        ' factor is 0.305 x 80 / 24.08 - 0.738 = 0.275. The result is capped at Mp
                        ' and used only if it lowers MnY.
                        Dim Mn3 As Double = MpY - (MpY - MyyR) * (0.305 * Ratio * Math.Sqrt(MyS.Fy / MyS.E) - 0.738)
                        Mn3 = Math.Min(Mn3, MpY)
                        If Mn3 < MnY Then
                            MyEQ = "LRFD 13th: Mny F7-5 web local buckling"
                            MnY = Mn3
                        End If
                    Case 2
                        ' A slender web sets the capacity to zero and overrides any flange result.
                        MnY = 0
                        MyEQ = "LRFD 13th: Mny HSS slender web, zero moment capacity"
                End Select
            End If


            ' The factor RbY is shown as phi in the log. Dividing by 12 converts k-in to k-ft. For
            ' example, 0.9 x 600 k-in / 12 gives 45 k-ft.
            MyCalc.Add("<row><c><x v='" & GREEK_PHI & "M'/><s v='n.y'/><x v='= " & MyC.RbY & " x " & Math.Round(MnY, 2) & "k-in/12 in/ft'/></c><c><x v='= " & Math.Round(MyC.RbY * MnY / 12, 2) & "k-ft'/></c></row>")
            Return MyC.RbY * MnY / 12
        End Function
        ''' <summary>
        ''' Expects MyB.Pa in kips and MyB.MaX and MaY in k-ft to be filled before the call. Mx and
        ''' Myy are in k-ft and P in kips. Returns the interaction ratio and sets Mdes_xx to the
        ''' strong-axis moment still available after the axial and weak-axis demand.
        ''' </summary>
        Public Function Check_SteelBeam_LRFD_13(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, ByVal P As Double, ByVal Mx As Double, ByVal Myy As Double, ByRef MyCalc As List(Of String), ByRef Mdes_xx As Double) As Double

            MyCalc.Add("<row><c><x v='Examine combined axial-bending stress check:'/></c></row>")
            ' Stresses are only logged. The ratio is built from capacities, and moments are
            ' converted from k-ft to k-in by the factor 12.
            Dim FaP As Double = Math.Abs(P / MyS.A)
            Dim Fmx As Double = Math.Abs(Mx * 12 / MyS.Sxx) 'New 01-03-2020
            Dim FmY As Double = Math.Abs(Myy * 12 / MyS.Syy)
            MyCalc.Add("<row><c><x v='Axial force P'/><x v='= " & Math.Round(P, 2) & " k'/></c></row>")
            MyCalc.Add("<row><c><x v='Bending moment in x-x M'/><s v='x'/><x v='= " & Math.Round(Mx, 2) & " k-ft'/></c></row>")
            MyCalc.Add("<row><c><x v='Bending moment in y-y M'/><s v='y'/><x v='= " & Math.Round(Myy, 2) & " k-ft'/></c></row>")
            MyCalc.Add("<row><c><x v='" & GREEK_Sigma & "'/><s v='a'/><x v='= '/></c><f v='0'><n><x v='P'/></n><d><x v='A'/><s v='st'/></d></f><c><x v=' = " & Math.Round(FaP, 3) & " ksi, axial stress'/></c></row>")
            MyCalc.Add("<row><c><x v='" & GREEK_Sigma & "'/><s v='bx'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='x'/></n><d><x v='S'/><s v='xx'/></d></f><c><x v=' = " & Math.Round(Fmx, 3) & " ksi, bending stress in x-x'/></c></row>") 'New 01-03-2020
            MyCalc.Add("<row><c><x v='" & GREEK_Sigma & "'/><s v='by'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='y'/></n><d><x v='S'/><s v='yy'/></d></f><c><x v=' = " & Math.Round(FmY, 3) & " ksi, bending stress in y-y'/></c></row>")

            ' Absolute values make the ratios independent of sign, so tension and compression are
            ' treated alike here.
            Dim RATa As Double = Math.Abs(P / MyB.Pa)
            Dim RATbX As Double = Math.Abs(Mx) / MyB.MaX
            Dim RATbY As Double = Math.Abs(Myy) / MyB.MaY
            ' Mdes_xx defaults to the full capacity MaX and is reduced below only when some
            ' strong-axis capacity remains.
            Mdes_xx = MyB.MaX
            MyCalc.Add("<row><c><x v='RAT'/><s v='a'/><x v='= '/></c><f v='0'><n><x v='P'/></n><d><x v='" & GREEK_PHI & "P'/><s v='n'/></d></f><c><x v='='/></c><f v='0'><n><x v='" & Math.Round(Math.Abs(P), 2) & "k'/></n><d><x v='" & Math.Round(MyB.Pa, 2) & "k'/></d></f><c><x v=' = " & Math.Round(RATa, 3) & " , axial stress ratio'/></c></row>")
            MyCalc.Add("<row><c><x v='RAT'/><s v='bx'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='x'/></n><d><x v='" & GREEK_PHI & "M'/><s v='nx'/></d></f><c><x v='='/></c><f v='0'><n><x v='" & Math.Round(Math.Abs(Mx), 2) & "k-ft'/></n><d><x v='" & Math.Round(MyB.MaX, 2) & "k-ft'/></d></f><c><x v=' = " & Math.Round(RATbX, 3) & " , bending stress ratio in x-x'/></c></row>")
            MyCalc.Add("<row><c><x v='RAT'/><s v='by'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='y'/></n><d><x v='" & GREEK_PHI & "M'/><s v='ny'/></d></f><c><x v='='/></c><f v='0'><n><x v='" & Math.Round(Math.Abs(Myy), 2) & "k-ft'/></n><d><x v='" & Math.Round(MyB.MaY, 2) & "k-ft'/></d></f><c><x v=' = " & Math.Round(RATbY, 3) & " , bending stress ratio in y-y'/></c></row>")
            Dim Rat As Double
            ' The branches split on RATa: from 0.2 to 1 uses H1-1a, below 0.2 uses H1-1b, and any
            ' other value, including above 1, uses the plain sum.
            If RATa >= 0.2 And RATa <= 1 Then
                MyCalc.Add("<row><c><x v='RAT'/><s v='a'/><x v='= " & Math.Round(RATa, 3) & "'/></c><c><x v=' greater or equal to 0.2, Eq. H1-1a applies:'/></c></row>")
                Rat = RATa + (8 * RATbX) / 9 + (8 * RATbY) / 9
                MyCalc.Add("<row><c><x v='RAT'/><x v='= RAT'/><s v='a'/><x v='+'/></c><f v='0'><n><x v='8 RAT'/><s v='bx'/></n><d><x v='9'/></d></f><c><x v='+'/></c> <f v='0'><n><x v='8 RAT'/><s v='by'/></n><d><x v='9'/></d></f><c><x v=' = " & Math.Round(Rat, 3) & " , combined stress ratio'/></c></row>")
                MyEQ = "Pu/f Pn>= 0.2 LRFD-3 H1-1a"
                ' Solves H1-1a for the strong-axis moment left at a ratio of 1. With RATa = 0.4
                ' and RATbY = 0.27, 0.4 + 0.24 = 0.64, so Mdes_xx = 9 x 0.36 / 8 x MaX = 0.405
                ' MaX.
                If RATa + (8 * RATbY) / 9 <= 1 Then Mdes_xx = 9 * (1 - (RATa + (8 * RATbY) / 9)) / 8 * MyB.MaX
            ElseIf RATa < 0.2 Then
                MyCalc.Add("<row><c><x v='RAT'/><s v='a'/><x v='= " & Math.Round(RATa, 3) & "'/></c><c><x v=' smaller than 0.2, Eq. H1-1b applies:'/></c></row>")
                Rat = RATa / 2 + RATbX + RATbY
                MyCalc.Add("<row><c><x v='RAT'/><x v='='/></c><f v='0'><n><x v='RAT'/><s v='a'/></n><d><x v='2'/></d></f><c><x v='+'/><x v='RAT'/><s v='bx'/></c> <c><x v='+'/><x v='RAT'/><s v='by'/></c> <c><x v=' = " & Math.Round(Rat, 3) & " , combined stress ratio'/></c></row>")
                MyEQ = "Pu/f Pn< 0.2 LRFD-3 H1-1b"
                ' The same solution for H1-1b. With RATa = 0.1 and RATbY = 0.3, Mdes_xx = (1 -
                ' 0.05 - 0.3) x MaX = 0.65 MaX.
                If (0.5 * RATa) + RATbY < 1 Then Mdes_xx = (1 - (0.5 * RATa) - RATbY) * MyB.MaX
            Else
                ' Reached when RATa is above 1. The ratios are simply added, and MyEQ carries a
                ' warning instead of an equation label.
                Rat = RATa + RATbX + RATbY
                MyCalc.Add("<row><c><x v='RAT'/><s v='a'/><x v='= " & Math.Round(RATa, 3) & "'/></c><c><x v=' exceeds 1, Combined stress ration expressed as:'/></c></row>")
                MyCalc.Add("<row><c><x v='RAT'/><x v='= RAT'/><s v='a'/><x v='+'/><x v='RAT'/><s v='bx'/><x v='+ RAT'/><s v='by'/></c><c><x v=' = " & Math.Round(Rat, 3) & " , combined stress ratio'/></c></row>")
                MyEQ = "WARNING: AXIAL FORCE EXCEEDS MAX. ALLOWABLE"
                If RATa + RATbY < 1 Then Mdes_xx = (1 - RATa - RATbY) * MyB.MaX
            End If

            ' A ratio of exactly 1.0 counts as adequate.
            If Rat <= 1 Then
                MyCalc.Add("<row><c><x v='Combined stress ratio is smaller than 1.0 section is adequate.'/></c></row>")
            Else
                MyCalc.Add("<row><c><x v='Combined stress ratio is greater than 1.0 section is overstressed.'/></c></row>")
            End If
            Return Rat

        End Function
        ''' <summary>
        ''' Builds the plain-text summary in MyD while filling MyB. The order matters: Pa, MaX and
        ''' MaY must be set before the combined check reads them.
        ''' </summary>
        Public Sub AISC_360_10_BeamCheck(ByRef MyS As SteelBeam, ByRef MyC As Steel_Code, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String, ByRef MyCalc As List(Of String), ByRef MyI As ProjectInformation)

            ' Positive P is treated as compression and negative as tension. The sign drives both
            ' the summary wording and the choice of capacity routine.
            Dim Mypa As Double = MyL.P / MyS.A
            Dim EQ As String

            ' Live and dead moments are added as absolute values, so moments of opposite sign
            ' never cancel. Multiplying by 12 turns k-ft into k-in before dividing by the section
            ' modulus.
            Dim MyFm_xx As Double = (Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL)) * 12 / MyS.Sxx
            Dim MyFm_yy As Double = (Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL)) * 12 / MyS.Syy

            Dim RES As String = "Axial stress: fa= P/A = " & Math.Round(MyL.P, MyI.RoundF) & "/" & Math.Round(MyS.A, MyI.RoundA) & "= " & Math.Round(Mypa, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA

            MyCalc.Add("<row><c><x v='" & RES & "'/></c></row>")

            RES = "Bending stress in X-X: fbx= |Mxx + MxxDL|/Sxx = |" & Math.Round(Math.Abs(MyL.Mx), MyI.RoundM) & "+" & Math.Round(Math.Abs(MyL.MxDL), MyI.RoundM) & "| x 12 in/ft /" & Math.Round(MyS.Sxx, MyI.RoundSX) & MyI.UnitSxx & "= " & Math.Round(MyFm_xx, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyCalc.Add("<row><c><x v='" & RES & "'/></c></row>")

            RES = "Bending stress in Y-Y: fby |Myy + MyyDL|/Syy = |" & Math.Round(Math.Abs(MyL.Myy), MyI.RoundM) & "+" & Math.Round(Math.Abs(MyL.MyDL), MyI.RoundM) & "| x 12 in/ft /" & Math.Round(MyS.Syy, MyI.RoundSX) & MyI.UnitSxx & "= " & Math.Round(MyFm_yy, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyCalc.Add("<row><c><x v='" & RES & "'/></c></row>")

            Dim MyD As String = ""
            ' Several Type lines can be appended, because the custom test is independent of Type.
            RES = "SECTION: " & MyS.DES & vbCrLf
            If MyS.Type = 0 Then RES &= "Section is W or I beam" & vbCrLf
            If MyS.Type = 1 Then RES &= "Section is pipe" & vbCrLf
            If MyS.Type = 2 Then RES &= "Section is hollow" & vbCrLf
            If MyS.IsCustom Then RES &= "Section is custom" & vbCrLf
            MyCalc.Add("<row><c><x v='" & RES & "'/></c></row>")
            MyD &= RES & MyS.Section & vbCrLf & vbCrLf
            RES = "Dead Load Moments: MxDL= " & Math.Round(MyL.MxDL, 2) & " k-ft, MyDL= " & Math.Round(MyL.MyDL, 2) & " k-ft"
            MyCalc.Add("<row><c><x v='" & RES & "'/></c></row>")
            MyD &= RES & vbCrLf

            RES = Check_KLR(MyS, MyL, MyB)
            MyD &= RES

            ' Negative axial stress is clamped to 0, so tension members get their compactness
            ' classes as if there were no axial load. The four class results are written back onto
            ' MyS.
            AISC_36_10_IsCompact(MyS, Math.Max(Mypa, 0), MyS.WebIsCompact, MyS.WebIsCompactB, MyS.FlangeIsCompact, MyS.FlangeIsCompactB, MyCalc)

            ' Each Select maps a class code of 0, 1 or 2 to a sentence. Any other code leaves RES
            ' holding the previous text, which is then appended again.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 10 Then

                Select Case MyS.WebIsCompact
                    Case 0
                        RES = "Section has compact web in compression"
                    Case 1
                        RES = "Section has noncompact web in compression"
                    Case 2
                        RES = "Section has slender web in compression"
                End Select
                MyD &= RES & vbCrLf
                Select Case MyS.WebIsCompactB : Case 0 : RES = "Section has compact web in flexure"
                    Case 1 : RES = "Section has noncompact web in flexure"
                    Case 2 : RES = "Section has slender web in flexure"
                End Select
                MyD &= RES & vbCrLf
                Select Case MyS.FlangeIsCompact : Case 0 : RES = "Section has compact flange in compression"
                    Case 1
                        RES = "Section has noncompact flange in compression"
                    Case 2
                        RES = "Section has slender flange in compression"
                End Select
                MyD &= RES & vbCrLf
                Select Case MyS.FlangeIsCompactB : Case 0 : RES = "Section has compact flange in flexure"
                    Case 1 : RES = "Section has noncompact flange in flexure"
                    Case 2 : RES = "Section has slender flange in flexure"
                End Select
                MyD &= RES & vbCrLf
            End If

            ' Pipes report a single class, read from the web compression result.
            If MyS.Type = 1 Then
                Select Case MyS.WebIsCompact
                    Case 0 : RES = "Pipe is compact"
                    Case 1 : RES = "Pipe is noncompact"
                    Case 2 : RES = "Pipe is slender"
                End Select
                MyD &= RES & vbCrLf
            End If

            If Mypa >= 0 Then
                MyD &= "Axial Compression Stress, fa= " & Math.Round(Math.Abs(Mypa), 2) & " ksi" & vbCrLf
            Else
                MyD &= "Axial Tensile Stress, fa= " & Math.Round(Math.Abs(Mypa), 2) & " ksi" & vbCrLf
            End If
            MyD &= "Bending Stress in X-X, fbx= " & Math.Round(Math.Abs(MyFm_xx), 2) & " ksi" & vbCrLf
            MyD &= "Bending Stress in Y-Y, fby= " & Math.Round(Math.Abs(MyFm_yy), 2) & " ksi" & vbCrLf

            ' The capacity routine sets EQ here. The moment routines that follow overwrite it, so
            ' each summary line is written right after its call.
            If Mypa >= 0 Then
                MyB.Fa = Fu_Comp_AISC_360_10(MyS, MyB, MyC, Mypa, EQ, MyCalc)
                MyB.Pa = MyB.Fa * MyS.A
                MyD &= "Ult. Compression Cap. f Pn= " & Math.Round(MyB.Pa, 2) & " k, Eq. " & EQ & vbCrLf
                MyCalc.Add("<row><c><x v='" & GREEK_PHI & "P'/><s v='n'/><x v='= F'/><s v='u'/><x v='A'/><s v='st'/><x v='= " & Math.Round(MyB.Pa, 2) & " k'/></c></row>")
            Else
                MyB.Fa = Fu_Tens_AISC_360_10(MyS, MyCalc, MyC)
                MyB.Pa = MyB.Fa * MyS.A
                MyD &= "All. Tension Cap f Pn= " & Math.Round(MyB.Pa, 2) & " k" & vbCrLf
            End If

            ' MaX and MaY are stored in k-ft on MyB, which is where the combined check reads its
            ' denominators.
            MyB.MaX = MuX_AISC_360_10(MyS, MyB, MyC, EQ, MyCalc)
            MyD &= "Ult. Bending Cap. fMnx= " & Math.Round(MyB.MaX, 2) & " k-ft, Eq. " & EQ & vbCrLf

            MyB.MaY = MuY_AISC_360_10(MyS, MyB, MyC, EQ, MyCalc)
            MyD &= "Ult. Bending Cap. fMny= " & Math.Round(MyB.MaY, 2) & " k-ft, Eq. " & EQ & vbCrLf
            Dim Mdes_xx As Double
            ' The demand passed is the summed absolute live and dead moments, the same values used
            ' for the stresses above. The ratio is rounded to 3 places before the adequacy test.
            MyB.StressCheck = Math.Round(Check_SteelBeam_AISC_360_10(MyS, MyB, MyC, EQ, MyL.P, Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL), Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL), MyCalc, Mdes_xx), 3)
            ' From here on, MyB.MaX holds the remaining design moment rather than the strong-axis
            ' capacity. Callers reading MaX after this routine get the reduced value.
            MyB.MaX = Mdes_xx
            If MyB.StressCheck > 1 Then
                RES = ">1.0 Section not adequate."
            Else
                RES = "<=1.0 Section adequate."
            End If

            MyD &= "Combined Stress Check= " & MyB.StressCheck & " " & RES & " Eq. " & EQ & vbCrLf

            ' MyResult receives the full text only at the end. If an earlier step throws, the
            ' caller's string is left unchanged.
            MyResult = MyD
        End Sub

    End Class
End Module
