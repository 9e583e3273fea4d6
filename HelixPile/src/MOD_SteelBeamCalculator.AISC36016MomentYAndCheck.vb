' Computes three results for a steel member by AISC 360-16 formulas: the weak-axis design bending
' strength, the combined axial and bending interaction ratio, and the axial design strength. Each
' routine writes a step-by-step trace as XML-like row strings. The moment routine branches on the
' section's Type code and keeps the smallest nominal moment found across the yielding and local
' buckling checks. It then scales that moment by MyC.RbY and converts k-in to k-ft. The
' interaction check reads capacities already stored in MyB, so those must be filled first; it and
' the moment routine report the governing equation through the ByRef MyEQ string. The two axial
' routines apply the same resistance factor and unit conversion, but the gusset version skips the
' compression-stress routine for stocky members.
Imports HelixPile.ModMain
Imports HelixPile.Mod_Math
Imports GeometryLibNet.GeometryLib
Imports GeometryLibNet
Imports MathNet.Numerics
Imports System.Numerics
Imports HelixPile.MOD_PipeCalculator
Imports HelixPile.MOD_SteelCodes
Imports HelixPile.MOD_SectionProperties
Imports HelixPile.Mod_SectionMaker
Imports HelixPile.MOD_SteelMembers
Imports HelixPile.MOD_Concrete
Imports HelixPile.DeepExterior
Partial Module MOD_SteelBeamCalculator

Partial Public Class SteelBeamCalculator

    ''' <summary>
    ''' Returns φMn about the weak axis in k-ft. MnY starts at the Double default of zero, so a Type
    ''' that matches none of the branches below returns zero. The trace labels show kips, inches and
    ''' ksi as the working units, and MyB is not read here.
    ''' </summary>
    Function MuY_AISC_360_16(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, ByRef MyCalc As List(Of String)) As Double

        'AISC 360-16
        Dim Fr As Double = 10.0  'ksi residual stress
        Dim MpY As Double
        Dim MrY, FLy, MnY, MnY2 As Double
        Dim LamdaY, LamdaPY, LamdaRY As Double
        Dim Mcr As Double
        Dim TXT As String = "Examine weak axis bending:"
        MyCalc.Add("<row><c><x v='" & TXT & "'/></c></row>")
        ' IsCustom sends a section down this flange-buckling path whatever its Type, and a later
        ' block whose Type also matches overwrites MnY.
        If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Then
            'yielding limit state
            MpY = Math.Max(MyS.Zyy, MyS.Syy) * MyS.Fy
            MyCalc.Add("<row><c><x v='M'/><s v='p.yy'/><x v='= F'/><s v='y'/><x v='Max(S'/><s v='yy'/><x v=', Z'/><s v='yy'/></c><c><x v=')= " & Math.Round(MpY, 2) & "k-in'/></c></row>")
            MrY = 1.0 * MyS.Fy * MyS.Syy
            MyCalc.Add("<row><c><x v='M'/><s v='r.yy'/><x v='= F'/><s v='y'/><x v='S'/><s v='yy'/></c><c><x v='= " & Math.Round(MrY, 2) & "k-in'/></c></row>")
            FLy = MyS.Fy - Fr
            MyCalc.Add("<row><c><x v='Residual stress F'/><s v='yr'/><x v='= '/></c><c><x v='" & Math.Round(Fr, 2) & "ksi'/></c></row>")
            MyCalc.Add("<row><c><x v='F'/><s v='L'/><x v='= F'/><s v='y'/><x v='- F'/><s v='yr'/></c><c><x v='= " & Math.Round(FLy, 2) & "ksi'/></c></row>")

            'flange local buckling limit states
            'Using AISC 360-16 Table B4.1b
            LamdaY = If(MyS.Type = 0, MyS.bf / (2 * MyS.tf), MyS.bf / MyS.tf)
            ' Worked example with E = 29000 and Fy = 50: λp = 0.38·√580 ≈ 9.15, FL = 40 and λr =
            ' √725 ≈ 26.93.
            LamdaPY = 0.38 * (MyS.E / MyS.Fy) ^ 0.5
            LamdaRY = 1.0 * (MyS.E / FLy) ^ 0.5
            ' This is the starting value for Mn, the plastic moment capped at 1.6 times the yield
            ' moment; the buckling cases below can only lower it.
            MnY = Math.Min(MpY, 1.6 * MyS.Syy * MyS.Fy)
            MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= Min(1.6 F'/><s v='y'/><x v='S'/><s v='yy'/><x v=', M'/><s v='p.yy'/></c><c><x v=')= " & Math.Round(MnY, 2) & "k-in'/></c></row>")
            MyEQ = "AISC 360-16: Mny = Mpz, because " & GREEK_Lamda & " smaller " & GREEK_Lamda & "p"
            ' When λ ≤ λp the flange is compact, so the starting value stands and MyEQ keeps the
            ' default text set just above.
            If LamdaPY < LamdaY Then
                'noncompact flange limit state
                If LamdaY <= LamdaRY Then
                    MyEQ = "Noncompact flange,  AISC 360-16: Eq. Mny F6-2 Local Flange Buckling"
                    MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                    TXT = GREEK_Lamda & "p smaller than " & GREEK_Lamda & " smaller " & GREEK_Lamda & "r"
                    MyCalc.Add("<row><c><x v='" & TXT & "'/></c></row>")
                    ' Interpolates linearly between Mp at λp and 0.7·Fy·Syy at λr. With the
                    ' numbers above and λ = 12, the fraction is (12 − 9.15)/(26.93 − 9.15) ≈ 0.16,
                    ' so Mn2 = Mp − 0.16(Mp − 0.7My).
                    MnY2 = MpY - (MpY - 0.7 * MyS.Syy * MyS.Fy) * (LamdaY - LamdaPY) / (LamdaRY - LamdaPY)
                    MyCalc.Add("<row><c><x v='M'/><s v='n2.yy'/><x v='= [M'/><s v='p.yy'/><x v=' - (M'/><s v='p.yy'/><x v=' - 0.7 F'/><s v='y'/><x v='S'/><s v='yy'/><x v=')'/></c><f v='0'><n><x v='" & GREEK_Lamda & "'/><x v=' - " & GREEK_Lamda & "'/><s v='p'/></n><d><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='- " & GREEK_Lamda & "'/><s v='p'/></d></f><c><x v=']= " & Math.Round(MnY2, 2) & "k-in, Eq. F6-2'/></c></row>")

                    If MnY2 < MnY Then
                        MnY = MnY2
                        MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= M'/><s v='n.y2'/></c><c><x v='= " & Math.Round(MnY, 2) & "k-in'/></c></row>")
                    End If
                End If
                ' This is a separate If rather than an Else, but the two conditions exclude each
                ' other, so at most one buckling formula runs.
                If LamdaY > LamdaRY Then
                    TXT = GREEK_Lamda & " greater than " & GREEK_Lamda & "r"
                    MyCalc.Add("<row><c><x v='" & TXT & "'/></c></row>")
                    ' Mcr holds a critical stress in ksi, shown as Fcr in the trace; multiplying
                    ' it by Syy on the next line gives the moment.
                    Mcr = 0.69 * MyS.E / LamdaY ^ 2.0
                    MnY2 = Mcr * MyS.Syy
                    MyCalc.Add("<row><c><x v='F'/><s v='cr'/><x v='= 0.69'/></c><f v='0'><n><x v='E'/></n><d><x v='" & GREEK_Lamda & "'/><e v='2'/></d></f><c><x v='= " & Math.Round(Mcr, 3) & "ksi, Pg. 16.1-99'/></c></row>")
                    MyCalc.Add("<row><c><x v='M'/><s v='n2.yy'/><x v='= F'/><s v='cr'/><x v='S'/><s v='yy'/></c><c><x v='= " & Math.Round(MnY2, 3) & "k-in, Eq. F6-3'/></c></row>")
                    If MnY2 < MnY Then
                        MyEQ = "AISC 360-16: Eq. Mny F6-3, F6-4 Local Flange Buckling"
                        MnY = MnY2
                        MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= M'/><s v='n.y2'/></c><c><x v='= " & Math.Round(MnY, 2) & "k-in'/></c></row>")
                    End If
                End If
            Else
                MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
            End If
        End If
        ' Slenderness here is D/tP compared with multiples of E/Fy rather than √(E/Fy). With E/Fy
        ' = 580 the limits are 40.6, 179.8 and 261, and the four ranges tested below do not
        ' overlap.
        If MyS.Type = 1 Or MyS.Type = 9 Then
            Dim D_tP, LamdaPY21 As Double
            D_tP = MyS.D / MyS.tP
            LamdaPY21 = 0.07 * MyS.E / MyS.Fy
            LamdaRY = 0.31 * MyS.E / MyS.Fy
            LamdaPY = 0.45 * MyS.E / MyS.Fy       'Table B4.1b for Round HSS
            ' Past the upper limit the nominal moment is set to zero, so the returned design
            ' moment is zero.
            If D_tP > LamdaPY Then                                                                                                      ''slender tube
                MnY = 0.0
                MyEQ = "AISC 360-16: Mny Pipe Section " & GREEK_Lamda & " greater limit Lamda for slender members"
                MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
            ElseIf D_tP <= LamdaPY21 Then
                MyEQ = "AISC 360-16: Mny " & GREEK_Lamda & " smaller " & GREEK_Lamda & "p Eq F8.1"
                MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                MnY = MyS.Fy * MyS.Zyy
                MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= F'/><s v='y'/><x v='Z'/><s v='yy'/></c><c><x v='= " & Math.Round(MnY, 2) & "k-in, Eq. F8.1'/></c></row>")
            ElseIf D_tP > LamdaPY21 And D_tP <= LamdaRY Then                                                                            '' noncompact limit state
                MyEQ = "AISC 360-16: Mny " & GREEK_Lamda & " smaller " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p Eq F8-2"
                MyCalc.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                ' For example, D/t = 50 with E = 29000 and Fy = 50 gives (0.021·29000/50 + 50)·Syy
                ' = 62.18·Syy.
                MnY = (0.021 * MyS.E / (MyS.D / MyS.tP) + MyS.Fy) * MyS.Syy
                MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= ('/></c><f v='0'><n><x v='0.021 E'/></n><d><x v='D/t'/><s v='p'/></d></f><c><x v='+ F'/><s v='y'/><x v=') S'/><s v='yy'/><x v='= " & Math.Round(MnY, 3) & "k-in, Eq. F8-2'/></c></row>")
            ElseIf D_tP > LamdaRY And D_tP <= LamdaPY Then                                                                              '' slender limit state AISC 360-16
                MnY = 0.33 * MyS.E * MyS.Syy / (MyS.D / MyS.tP)
                MyEQ = "AISC 360-16: Mny, " & GREEK_Lamda & "greater than Limit maximum " & GREEK_Lamda & "Eq F8-3, F8-4"
                MyCalc.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= 0.33'/></c><f v='0'><n><x v='E S'/><s v='yy'/></n><d><x v='D/t'/><s v='p'/></d></f><c><x v='= " & Math.Round(MnY, 3) & "k-in, Eq. F8-4'/></c></row>")
            End If
        End If
        ' Type 2 starts from the plastic moment Fy·Zyy and then checks flange and web slenderness
        ' one after the other. Each check only lowers MnY, except a slender web, which sets it to
        ' zero.
        If MyS.Type = 2 Then
            Dim bw, hcY, FcrY, lamdaFY1, lamdaFY2, lamdaWY1, lamdaWY2, hwY, LambdaWY, lamdaFY As Double
            Dim DopY As Integer
            Dim DopW As Integer
            MnY = MyS.Fy * MyS.Zyy
            MpY = MnY
            MyEQ = "AISC 360-16: EQ. F7-1"
            ' The flange slenderness is the clear depth D − 2tf divided by tf.
            hcY = MyS.D - 2 * MyS.tf
            ' With E/Fy = 580, √580 ≈ 24.08, so the compact limit is about 26.97 and the slender
            ' limit about 33.72.
            lamdaFY2 = 1.12 * Math.Sqrt(MyS.E / MyS.Fy)
            lamdaFY1 = 1.4 * Math.Sqrt(MyS.E / MyS.Fy)
            lamdaFY = hcY / MyS.tf
            If lamdaFY <= lamdaFY2 Then 'compact flange
                DopY = 0
            ElseIf lamdaFY > lamdaFY2 And lamdaFY <= lamdaFY1 Then
                DopY = 1
            ElseIf lamdaFY > lamdaFY1 Then
                DopY = 2
            End If

            ' The yield moment Fy·Syy caps the slender-flange case and anchors the lower end of
            ' the web interpolation.
            Dim MyMxbj As Double = MyS.Fy * MyS.Syy
            Select Case DopY
                Case 0
                    'compact flange do nothing
                Case 1
                    ' FcrY holds a moment here despite its name. For λ = 30 the factor is
                    ' 3.57·30/24.08 − 4.0 ≈ 0.447, so the result is Mp − 0.447(Mp − My), which the
                    ' next line caps at Mp.
                    FcrY = MpY - (MpY - MyS.Fy * MyS.Syy) * (3.57 * lamdaFY * Math.Sqrt(MyS.Fy / MyS.E) - 4.0)
                    FcrY = Math.Min(MpY, FcrY)
                    If FcrY < MnY Then
                        MyEQ = "AISC 360-16: EQ. F7-2"
                    End If
                    MnY = Math.Min(FcrY, MnY)
                Case 2
                    Dim IeffY1 As Double
                    ' This is the effective-width factor. The next lines cap bw at hcY, so the
                    ' ineffective width hcY − bw is never negative.
                    Dim Bw1 As Double = 1.0 - 0.38 / lamdaFY * Math.Sqrt(MyS.E / MyS.Fy)
                    bw = 1.92 * MyS.tw * Math.Sqrt(MyS.E / MyS.Fy) * Bw1
                    bw = Math.Min(bw, hcY)
                    ' Each of the two ineffective strips, hcY - bw wide, adds its own inertia plus
                    ' area times the square of its offset, 0.5D - 0.5tw.
                    Dim IwY As Double = 2.0 * ((hcY - bw) * MyS.tw ^ 3.0 / 12.0 + (hcY - bw) * MyS.tw * (0.5 * MyS.D - 0.5 * MyS.tw) ^ 2.0)
                    ' Dividing the reduced inertia by the half-depth 0.5D gives an effective
                    ' section modulus, so FcrY on the next line is a moment, capped at the yield
                    ' moment.
                    IeffY1 = (MyS.Iyy - IwY) / (0.5 * MyS.D)
                    FcrY = MyS.Fy * IeffY1
                    FcrY = Math.Min(FcrY, MyMxbj)
                    If FcrY < MnY Then
                        MyEQ = "AISC 360-16: Mny EQ. F7-3, F7-4"
                    End If
                    MnY = Math.Min(FcrY, MnY)
            End Select

            'web local buckling limit states
            hwY = MyS.bf - 2.0 * MyS.tf
            ' The web slenderness is bf − 2tf, the clear web height, divided by tw.
            LambdaWY = hwY / MyS.tw
            ' With E/Fy = 580 the web limits are about 58.3 and 137.3.
            lamdaWY2 = 2.42 * Math.Sqrt(MyS.E / MyS.Fy)
            lamdaWY1 = 5.7 * Math.Sqrt(MyS.E / MyS.Fy)
            If LambdaWY <= lamdaWY2 Then 'compact web
                DopW = 0
            ElseIf LambdaWY > lamdaWY2 And LambdaWY <= lamdaWY1 Then
                DopW = 1
            ElseIf LambdaWY > lamdaWY1 Then
                DopW = 2
            End If

            Select Case DopW
                Case 0
                    'compact web do nothing
                Case 1
                    ' For λw = 80 the factor is 0.305·80/24.08 − 0.738 ≈ 0.275, giving Mp −
                    ' 0.275(Mp − My), which is adopted only if it is lower than the flange result.
                    Dim MnWY As Double = MpY - (MpY - MyMxbj) * (0.305 * LambdaWY * Math.Sqrt(MyS.Fy / MyS.E) - 0.738)
                    MnWY = Math.Min(MnWY, MpY)
                    If MnWY < MnY Then
                        MyEQ = "AISC 360-16: Mny F7-6 web local buckling"
                        MnY = MnWY
                    End If
                Case 2
                    ' A slender web replaces every earlier result with zero capacity.
                    MnY = 0.0
                    MyEQ = "AISC 360-16: Mny HSS slender web, zero moment capacity"
            End Select
        End If
        ' Worked example: RbY = 0.9 and Mn = 1200 k-in give 0.9·1200/12 = 90 k-ft.
        MyCalc.Add("<row><c><x v='" & GREEK_PHI & "M'/><s v='n.y'/><x v='= " & Math.Round(MyC.RbY, 3) & " x " & Math.Round(MnY, 2) & "k-in/12 in/ft'/></c><c><x v='= " & Math.Round(MyC.RbY * MnY / 12, 2) & "k-ft'/></c></row>")

        Return MyC.RbY * MnY / 12

    End Function

    ''' <summary>
    ''' Returns the unity ratio of P (kips) and Mx, Myy (k-ft) against the capacities MyB.Pa,
    ''' MyB.MaX and MyB.MaY. It also sets Mdes_xx to the x-axis moment still available once the
    ''' axial and y-axis demands are used. Each demand is compared by absolute value.
    ''' </summary>
    Function Check_SteelBeam_AISC_360_16(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, P As Double, Mx As Double, Myy As Double, ByRef MyXML As MyXML_Result, ByRef Mdes_xx As Double) As Double

        Dim fa, fb As Double
        MyXML.MyRow.Add("<row><c><x v='Examine combined axial-bending stress check:'/></c></row>")
        ' The stresses are reported only for non-composite sections; they appear in the trace but
        ' do not enter the ratio.
        If MyS.IsComposite = False Then
            fa = Math.Abs(P / MyS.A)   'ksi
            fb = Math.Abs(Mx * 12 / MyS.Sxx)    'ksi
            Dim fb2 As Double = Math.Abs(Myy * 12 / MyS.Syy)
            MyXML.MyRow.Add("<row><c><x v='Axial force P'/><x v='= " & Math.Round(P, 2) & " k'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='Bending moment in x-x M'/><s v='x'/><x v='= " & Math.Round(Mx, 2) & " k-ft'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='Bending moment in y-y M'/><s v='y'/><x v='= " & Math.Round(Myy, 2) & " k-ft'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & Mod_Math.GREEK_Sigma & "'/><s v='a'/><x v='= '/></c><f v='0'><n><x v='P'/></n><d><x v='A'/><s v='st'/></d></f><c><x v=' = " & Math.Round(fa, 3) & " ksi, axial stress'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & Mod_Math.GREEK_Sigma & "'/><s v='bx'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='x'/></n><d><x v='S'/><s v='xx'/></d></f><c><x v=' = " & Math.Round(fb, 3) & " ksi, bending stress in x-x'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & Mod_Math.GREEK_Sigma & "'/><s v='by'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='y'/></n><d><x v='S'/><s v='yy'/></d></f><c><x v=' = " & Math.Round(fb2, 3) & " ksi, bending stress in y-y'/></c></row>")
        End If
        ' A zero capacity gives infinity or NaN in Double arithmetic instead of throwing; a NaN
        ' axial ratio fails both range tests and falls to the last branch.
        Dim ByMda As Double = Math.Abs(P / MyB.Pa)
        Dim BmdX As Double = Math.Abs(Mx) / MyB.MaX   'FLEXURAL mnx=majorx-storng, miny=minor y-weak axis
        Dim ByMDayy As Double = Math.Abs(Myy) / MyB.MaY
        ' This default, the full x-axis capacity, stands whenever the remaining-capacity
        ' conditions below are not met.
        Mdes_xx = MyB.MaX
        MyXML.MyRow.Add("<row><c><x v='RAT'/><s v='a'/><x v='= '/></c><f v='0'><n><x v='P'/></n><d><x v='" & GREEK_PHI & "P'/><s v='n'/></d></f><c><x v='='/></c><f v='0'><n><x v='" & Math.Round(Math.Abs(P), 2) & "k'/></n><d><x v='" & Math.Round(MyB.Pa, 2) & "k'/></d></f><c><x v=' = " & Math.Round(ByMda, 3) & " , axial stress ratio'/></c></row>")
        MyXML.MyRow.Add("<row><c><x v='RAT'/><s v='bx'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='x'/></n><d><x v='" & GREEK_PHI & "M'/><s v='nx'/></d></f><c><x v='='/></c><f v='0'><n><x v='" & Math.Round(Math.Abs(Mx), 2) & "k-ft'/></n><d><x v='" & Math.Round(MyB.MaX, 2) & "k-ft'/></d></f><c><x v=' = " & Math.Round(BmdX, 3) & " , bending stress ratio in x-x'/></c></row>")
        MyXML.MyRow.Add("<row><c><x v='RAT'/><s v='by'/><x v='= '/></c><f v='0'><n><x v='M'/><s v='y'/></n><d><x v='" & GREEK_PHI & "M'/><s v='ny'/></d></f><c><x v='='/></c><f v='0'><n><x v='" & Math.Round(Math.Abs(Myy), 2) & "k-ft'/></n><d><x v='" & Math.Round(MyB.MaY, 2) & "k-ft'/></d></f><c><x v=' = " & Math.Round(ByMDayy, 3) & " , bending stress ratio in y-y'/></c></row>")
        ' B.2 Combined Flexural and Axial Force (Pg. 16.1-190)
        Dim RAT As Double
        ' An axial ratio from 0.2 to 1.0 uses H1-1a, a ratio under 0.2 uses H1-1b, and anything
        ' else falls to a plain linear sum.
        If ByMda >= 0.2 And ByMda <= 1.0 Then
            MyXML.MyRow.Add("<row><c><x v='RAT'/><s v='a'/><x v='= " & Math.Round(ByMda, 3) & "'/></c><c><x v=' greater or equal to 0.2, Eq. H1-1a applies:'/></c></row>")
            RAT = ByMda + 8 * BmdX / 9 + 8 * ByMDayy / 9
            MyXML.MyRow.Add("<row><c><x v='RAT'/><x v='= RAT'/><s v='a'/><x v='+'/></c><f v='0'><n><x v='8 RAT'/><s v='bx'/></n><d><x v='9'/></d></f><c><x v='+'/></c> <f v='0'><n><x v='8 RAT'/><s v='by'/></n><d><x v='9'/></d></f><c><x v=' = " & Math.Round(RAT, 3) & " , combined stress ratio'/></c></row>")
            MyEQ = "Pu/f Pn>= 0.2 AISC 360-10: H1-1a"
            If ByMda + 8 * ByMDayy / 9 <= 1.0 Then
                ' Solves RAT = 1 for the x ratio: bx = 9/8·(1 − a − 8by/9). For a = 0.4 and by =
                ' 0.18, a + 8by/9 = 0.56, so Mdes_xx = 9·0.44/8 ≈ 0.495·MaX.
                Mdes_xx = 9 * (1 - (ByMda + 8 * ByMDayy / 9)) / 8 * MyB.MaX
            End If
        ElseIf ByMda < 0.2 Then
            MyXML.MyRow.Add("<row><c><x v='RAT'/><s v='a'/><x v='= " & Math.Round(ByMda, 3) & "'/></c><c><x v=' smaller than 0.2, Eq. H1-1b applies:'/></c></row>")
            RAT = ByMda / 2 + BmdX + ByMDayy
            MyXML.MyRow.Add("<row><c><x v='RAT'/><x v='='/></c><f v='0'><n><x v='RAT'/><s v='a'/></n><d><x v='2'/></d></f><c><x v='+'/><x v='RAT'/><s v='bx'/></c> <c><x v='+'/><x v='RAT'/><s v='by'/></c> <c><x v=' = " & Math.Round(RAT, 3) & " , combined stress ratio'/></c></row>")
            MyEQ = "Pu/f Pn< 0.2 AISC 360-16 H1-1b"
            If 0.5 * ByMda + ByMDayy < 1.0 Then
                ' This is the same inversion for H1-1b: with a = 0.1 and by = 0.3, Mdes_xx = (1 −
                ' 0.05 − 0.3)·MaX = 0.65·MaX.
                Mdes_xx = (1 - 0.5 * ByMda - ByMDayy) * MyB.MaX
            End If
        Else
            ' Reached when the axial ratio exceeds 1.0; all three ratios are added with no
            ' reduction.
            RAT = ByMda + BmdX + ByMDayy
            MyXML.MyRow.Add("<row><c><x v='RAT'/><s v='a'/><x v='= " & Math.Round(ByMda, 3) & "'/></c><c><x v=' exceeds 1, Combined stress ration expressed as:'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='RAT'/><x v='= RAT'/><s v='a'/><x v='+'/><x v='RAT'/><s v='bx'/><x v='+ RAT'/><s v='by'/></c><c><x v=' = " & Math.Round(RAT, 3) & " , combined stress ratio'/></c></row>")
            MyEQ = "WARNING: AXIAL FORCE EXCEEDS MAX. ALLOWABLE"
            If ByMda + ByMDayy < 1.0 Then
                Mdes_xx = (1 - ByMda - ByMDayy) * MyB.MaX
            End If
        End If
        ' A ratio of exactly 1.0 counts as adequate.
        If RAT <= 1 Then
            MyXML.MyRow.Add("<row><c><x v='Combined stress ratio is smaller than 1.0 section is adequate.'/></c></row>")
        Else
            MyXML.MyRow.Add("<row><c><x v='Combined stress ratio is greater than 1.0 section is overstressed.'/></c></row>")
        End If
        Return RAT
    End Function

    ''' <summary>
    ''' Returns the gusset plate's design axial strength. It uses full yield φ·Fy·A when max(Lx,
    ''' Ly)·ConvDX over rY is at most 25, and φ·Fcr·A from the compression routine otherwise. IsASD
    ''' divides φ by 1.503, giving about 0.599.
    ''' </summary>
    Function GussetPlatePu_AISC_360_16(ByRef MyS1 As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyI As ProjectInformation, ByRef IsASD As Boolean, ByRef MyXML As MyXML_Result)
        Dim PHI_t As Double = 0.9
        If IsASD = True Then
            PHI_t = 0.9 / 1.503
        End If
        Dim KyL As Double = Math.Max(MyB.Lx, MyB.Ly) * MyI.ConvDX
        Dim Py As Double
        Dim ry As Double = MyS1.rY
        If KyL / ry <= 25 Then
            ' The stocky case scales the yield force by ConvFY, while the slender case below
            ' converts the section properties instead.
            Py = PHI_t * MyS1.Fy * MyS1.A * MyI.ConvFY
        Else
            Dim MyS As SteelBeam = MyS1
            Dim Lconv As Double = 1.0
            ' Unit systems above 1 convert the section through the convertor, and the final force
            ' is multiplied by Lconv, the reciprocal of the convertor's F; otherwise Lconv stays
            ' 1.0.
            If MyI.UnitSystem > 1 Then
                Dim MyUnitConversion As ModMain.UnitConversion = DetermineUnitConvertor(MyI.UnitSystem, 1)
                Lconv = 1 / (MyUnitConversion.F)
                MOD_SteelBeams.ModifyUnits_SteelBeam(MyS, MyUnitConversion, False)
            End If
            ' One web compactness result is written to the web, flange and WebIsCompactB flags
            ' before the stress routine reads the section.
            Dim IsCompact As Integer = AISC_36_16_WebIsCompactCompression(MyS, MyXML.MyRow)
            MyS.WebIsCompact = IsCompact
            MyS.FlangeIsCompact = IsCompact
            MyS.WebIsCompactB = IsCompact
            Dim MyEQ As String
            ' The equation label set by this routine stays in the local MyEQ and is not passed
            ' back.
            Dim Fcr_comp As Double = Fu_Comp_AISC_360_16(MyS, MyB, MyC, MyEQ, MyXML)
            Py = PHI_t * Fcr_comp * MyS.A * Lconv
        End If
        Return Py
        'D2-1
        'Pu = φ t Pn 
    End Function

    ''' <summary>
    ''' Returns φ·Fcr·A, always through the compression-stress routine and without the slenderness
    ''' shortcut used for gusset plates, after the same ASD factor and unit conversion.
    ''' </summary>
    Function Pu_AISC_360_16(ByRef MyS1 As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyI As ProjectInformation, ByRef IsASD As Boolean, ByRef MyXML As MyXML_Result)
        'D2-1
        'Pu = φ t Pn 
        Dim PHI_t As Double = 0.9
        If IsASD = True Then
            PHI_t = 0.9 / 1.503
        End If
        Dim MyS As SteelBeam = MyS1
        Dim Lconv As Double = 1.0
        If MyI.UnitSystem > 1 Then
            Dim MyUnitConversion As ModMain.UnitConversion = DetermineUnitConvertor(MyI.UnitSystem, 1)
            Lconv = 1 / (MyUnitConversion.F)
            MOD_SteelBeams.ModifyUnits_SteelBeam(MyS, MyUnitConversion, False)
        End If
        ' The compactness flags are passed by reference, so both the web and flange variants are
        ' set on MyS before Fcr is computed.
        AISC_36_16_IsCompact(MyS, MyS.WebIsCompact, MyS.WebIsCompactB, MyS.FlangeIsCompact, MyS.FlangeIsCompactB, MyXML.MyRow, -1)
        Dim MyEQ As String
        Dim Fcr_comp As Double = Fu_Comp_AISC_360_16(MyS, MyB, MyC, MyEQ, MyXML)
        Return PHI_t * Fcr_comp * MyS.A * Lconv
    End Function

End Class


End Module
