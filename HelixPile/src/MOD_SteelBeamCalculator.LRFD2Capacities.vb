' Computes AISC LRFD design capacities for steel members, in one set of routines labelled LRFD 2nd
' and a partial set labelled LRFD-3, plus the combined axial and bending interaction ratio. The
' compactness routines sort web and flange slenderness into codes 0 (compact), 1 (noncompact) and
' 2 (slender) and write them into ByRef arguments. The capacity routines then read those codes
' back from the SteelBeam, so classification has to be stored on the section before any capacity
' is computed. Each capacity routine also overwrites MyEQ with the equation or branch it used,
' which callers copy into the report. LRFD_3_BeamCheck runs the whole sequence: slenderness text,
' classification, axial, X and Y capacities stored on Beam_Check, then the interaction check that
' reads those stored capacities.
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.UI.XtraReport
Imports DevExpress.Utils
Imports DevExpress.Utils.Controls
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraReports.UserDesigner
Imports DevExpress.XtraBars.Customization
Imports DevExpress.XtraPrinting
Imports System.Math
Imports vb = Microsoft.VisualBasic
Imports DevExpress.XtraCharts.Designer.Native
Imports System.Reflection

Partial Module MOD_SteelBeamCalculator
    Partial Class SteelBeamCalculator

#Region "AISC 13th Edition"
#Region "LRFD_2"
        ''' <summary>
        ''' Returns the worst of the three codes it writes. Type codes 0, 3 and 10 and custom
        ''' sections use flange and web limits. Types 1 and 2 use a single D/tP limit.
        ''' </summary>
        Function LRFD_2_IsCompact(ByRef MyS As SteelBeam, ByVal fa As Double,
                              ByRef WebIsCompact As Integer,
                              ByRef FlangeIsCompact As Integer,
                              ByRef FlangeIsCompactB As Integer) As Integer
            Dim b1 As Double, b2 As Double, b3 As Double
            ' Only these two codes are reset. FlangeIsCompactB keeps the caller's value unless the
            ' I-shape branch assigns it, and that value still enters the returned maximum.
            FlangeIsCompact = 0
            WebIsCompact = 0
            'IF Section is compact with Fy
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Or MyS.Type = 10 Then
                ' Example at Fy = 50: b2 = 65/7.07 = 9.19, lammaR = 13.43 and lammaRB = 141/√40 =
                ' 22.29. With bf/2tf = 10, both flange codes become 1.
                b1 = MyS.bf / (2 * MyS.tf)
                b2 = 65 / (MyS.Fy ^ 0.5)
                Dim lammaR = 95 / (MyS.Fy ^ 0.5)
                'P40
                Dim lammaRB = 141 / ((MyS.Fy - 10) ^ 0.5)
                ' The flexural flange code differs from the compression code only in its upper
                ' limit, which uses Fy − 10 under the root and so is looser: 22.29 against 13.43
                ' at Fy = 50.
                If b1 <= b2 Then
                    FlangeIsCompact = 0
                ElseIf b1 > b2 And b1 <= lammaR Then
                    FlangeIsCompact = 1
                ElseIf b1 > lammaR Then
                    FlangeIsCompact = 2
                End If
                If b1 <= b2 Then
                    FlangeIsCompactB = 0
                ElseIf b1 > b2 And b1 <= lammaRB Then
                    FlangeIsCompactB = 1
                ElseIf b1 > lammaRB Then
                    FlangeIsCompactB = 2
                End If

                ' The web ratio uses the clear depth D − 2k over tw. lammaP is the axial stress
                ' ratio, so a tension fa passed in gives a ratio below 0.16 and takes the
                ' low-axial limit.
                b1 = (MyS.D - 2 * MyS.k) / MyS.tw
                Dim lammaP = fa / MyS.Fy
                'F4-1a
                If lammaP <= 0.16 Then
                    ' Example: fa/Fy = 0.1 and Fy = 50 give b2 = 640 × 0.626 / 7.07 ≈ 56.7. This
                    ' branch can only yield code 0 or 1.
                    b2 = 640 * (1 - 3.74 * fa / MyS.Fy) / (MyS.Fy ^ 0.5)
                    If b1 <= b2 Then
                        WebIsCompact = 0
                    Else
                        WebIsCompact = 1
                    End If
                ElseIf lammaP > 0.16 Then
                    'F4-1b
                    b2 = 257 / (MyS.Fy ^ 0.5)
                    If b1 <= b2 Then
                        WebIsCompact = 0
                    Else
                        WebIsCompact = 1
                    End If
                    ' In the high-axial branch, the final web code comes from T/tw against 760/√Fy
                    ' and is 0 or 2. It replaces the h/tw result set just above.
                    b1 = MyS.T / MyS.tw
                    b3 = 760 / (MyS.Fy ^ 0.5)
                    If b1 <= b3 Then
                        WebIsCompact = 0
                    Else
                        WebIsCompact = 2
                    End If
                End If
            End If

            If MyS.Type = 1 Or MyS.Type = 2 Then
                ' Pipe and hollow sections get a single code for both web and flange. Example: Fy
                ' = 35 gives a limit of 3330/35 ≈ 95.1 on D/tP.
                b1 = MyS.D / MyS.tP
                b2 = 3330 / MyS.Fy
                If b1 <= b2 Then
                    WebIsCompact = 0
                    FlangeIsCompact = 0
                Else
                    WebIsCompact = 2
                    FlangeIsCompact = 2
                End If
            End If
            ' Example: codes (0, 1, 2) return 2.
            Return Math.Max(Math.Max(WebIsCompact, FlangeIsCompact), FlangeIsCompactB)

        End Function
        ''' <summary>
        ''' Returns a design compressive stress in ksi, not a force. The caller multiplies it by the
        ''' area. MyEQ ends up naming the formula that governed.
        ''' </summary>
        Function Fu_Comp_LRFD_2(ByRef MyS As SteelBeam,
                            ByRef MyB As Beam_Check,
                            ByRef MyC As Steel_Code,
                            ByRef MyEQ As String) As Double
            Dim Lmax As Double = Math.Max(Math.Max(MyB.Lx, MyB.Ly), MyB.Lb)
            Dim lr1 As Double, lr2 As Double, lr3 As Double, lr4 As Double
            ' Lengths are in ft and are multiplied by 12 so they match radii in inches. lRatio is
            ' the largest of the three KL/r values, and lr1 pairs Kx with the unbraced length Lb.
            lr1 = MyB.Kx * MyB.Lb * 12 / MyS.rX
            lr2 = MyB.Ky * MyB.Ly * 12 / MyS.rY
            lr3 = MyB.Kx * MyB.Lx * 12 / MyS.rX
            lr4 = 0.85 * MyS.D
            Dim lRatio As Double = Math.Max(Math.Max(lr1, lr2), lr3)
            ' Example: E = 29000 and Fy = 50 give L1 = 4.71 × √580 ≈ 113.4, which splits the
            ' exponential formula from the Euler-type formula.
            Dim L1 As Double = 4.71 * (MyS.E / MyS.Fy) ^ 0.5
            Dim Fe As Double
            If lRatio <= L1 Then
                ' Example: KL/r = 80 at Fy = 50 gives an exponent of −0.0424 × 0.001724 × 6400 ≈
                ' −0.468, so Fe ≈ 0.626 × 50 ≈ 31.3 ksi.
                Fe = Math.Pow(2.718281828, -0.0424 * (MyS.Fy / MyS.E) * lRatio * lRatio) * MyS.Fy
                MyEQ = "LRFD 2nd: C-E2-2"
            Else
                Fe = 8.655643059755366 * MyS.E / lRatio ^ 2
                MyEQ = "LRFD 2nd: C-E2-3"
            End If
            ' This block and the one at 131 have complementary conditions, so the E2 check runs
            ' exactly once. Fe becomes the lower of the two stresses, and MyEQ changes only when
            ' the E2 value is not higher.
            If MyS.WebIsCompact <= 1 And MyS.FlangeIsCompact <= 1 Then
                ' Example: KL/r = 80 gives λc = 80/π × 0.0415 ≈ 1.057 and Fec = 0.658^1.118 × 50 ≈
                ' 31.3 ksi. That nearly matches C-E2-2, so which label wins can turn on a tiny
                ' difference.
                Dim L1b = lRatio / Math.PI * (MyS.Fy / MyS.E) ^ 0.5
                Dim Fec As Double
                If L1b <= 1.5 Then
                    Fec = 0.658 ^ (L1b ^ 2) * MyS.Fy
                    If Fec <= Fe Then
                        Fe = Fec
                        MyEQ = "LRFD 2nd: E2-2"
                    End If
                Else
                    Fec = 0.877 / L1b ^ 2 * MyS.Fy
                    If Fec <= Fe Then
                        Fe = Fec
                        MyEQ = "LRFD 2nd: E2-3"
                    End If
                End If
            End If

            If MyS.WebIsCompact > 1 Or MyS.FlangeIsCompact > 1 Then
                Dim L1b = lRatio / Math.PI * (MyS.Fy / MyS.E) ^ 0.5
                Dim Fec As Double
                If L1b <= 1.5 Then
                    Fec = 0.658 ^ (L1b ^ 2) * MyS.Fy
                    If Fec <= Fe Then
                        Fe = Fec
                        MyEQ = "LRFD 2nd: E2-2"
                    End If
                Else
                    Fec = 0.877 / L1b ^ 2 * MyS.Fy
                    If Fec <= Fe Then
                        Fe = Fec
                        MyEQ = "LRFD 2nd: E2-3"
                    End If
                End If
                ' Only I-type and custom sections get the Q reduction. Slender pipe and hollow
                ' sections keep the unreduced stress.
                If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Or MyS.Type = 10 Then
                    Dim Q1 As Double
                    ' Q1 falls as lamdac grows and is held between 0 and 1. The returned capacity
                    ' is therefore never raised above the unreduced value nor made negative.
                    Dim lamdac As Double = (MyS.D - 2 * MyS.k) / MyS.tw * Math.Sqrt(MyS.Fy / MyS.E)
                    ' Example: h/tw = 100 at Fy = 50 gives lamdac ≈ 4.15 and Q1 = (1 − 0.728)/0.74
                    ' ≈ 0.367. With h/tw = 150, Q1 is clamped to 0.
                    Q1 = (1 - lamdac / 5.7) / 0.74
                    Q1 = Math.Max(0, Math.Min(1, Q1))
                    Fe *= Q1
                    MyEQ += ", Slender section App. B5.1"
                End If
            End If
            ' Example: a governing 31.3 ksi returns about 26.6 ksi.
            Return Fe * 0.85
        End Function
        ''' <summary>
        ''' Returns MyC.RbX times a nominal strong-axis moment in kip-ft. It reads WebIsCompact and
        ''' FlangeIsCompactB from MyS, so these must already be set. Paths that find a flange or web
        ''' beyond its noncompact limit jump to Bypass_Section_Ltb. All other paths end at foundit.
        ''' </summary>
        Function Mux_LRFD_2(ByRef MyS As SteelBeam,
                            ByRef MyB As Beam_Check,
                            ByRef MyC As Steel_Code,
                            ByRef MyEQ As String) As Double
            Dim Mrx As Double, Lrc As Double, Lm As Double, Lm0 As Double
            Dim Mnxc As Double, t As Double, Jc As Double, Fbx As Double
            Dim fcr As Double, Lpt As Double, Ltb As Double
            Dim Mnxc_ As Double, Lmc_ As Double, Lpc_ As Double, Mnxc__ As Double, Mnxc__1 As Double
            Dim Mnxc_1 As Double, Mnxc_c As Double, Mnxc_c_1 As Double, Mn_c_1 As Double
            Dim lamdaw As Double, lamdap As Double, lamdar As Double
            '0 no LTB
            '1 with LTB nonCompact
            '2 with LTB slender
            '2.3.3b
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Or MyS.Type = 10 Then
                ' Limiting unbraced length in ft. Example: rY = 2 in and Fy = 50 give 600/7.07/12
                ' ≈ 7.07 ft.
                Ltb = 300 * MyS.rY / MyS.Fy ^ 0.5 / 12 'no LTB Lb< Lp
                '2.3.3a
                fcr = ((Math.PI / MyS.Sxx) * (MyS.E * 11200 * MyS.J * MyS.A / 2) ^ 0.5)
                'A-F2-2
                t = 4 * MyS.Cw * (MyS.Sxx / (11200 * MyS.J)) ^ 2 / MyS.Iyy
                Jc = (1 + (1 + t * (MyS.Fy - 10) ^ 2) ^ 0.5) ^ 0.5
                'A-F2-3
                Lrc = MyS.rY * fcr * Jc / (MyS.Fy - 10) 'Lr
                Lrc /= 12
                ' Example: Zxx = 100, Sxx = 90 and Fy = 50 give Mrx ≈ 416.7 kip-ft and Mnxc_ = 300
                ' kip-ft.
                Mrx = MyS.Zxx * MyS.Fy / 12
                Mnxc_ = MyS.Sxx * (MyS.Fy - 10) / 12

                ' The compact path (both codes 0) and the noncompact path at 213 (either code
                ' above 0) never both run.
                If MyS.WebIsCompact = 0 And MyS.FlangeIsCompactB = 0 Then
                    If MyB.Lb <= Ltb Then 'Mnxc=Mp=MyS.Zxx * MyS.Fy / 12 ; Eq.2.3-1 ltb=0
                        Mnxc = Mrx 'With Mrx=Mp, see above
                        MyEQ = "LRFD 2nd: Cb=1 Lb<=Lp= " & Math.Round(Ltb, 2) & " ft"
                    End If
                    If MyB.Lb > Ltb And MyB.Lb < Lrc Then
                        'Mnxc1=Mrx-(Mrx-Mnxc_)*((Lb-Lp)/(Lr-Lp)
                        'A.F2-2
                        'With no LTB, Mp=MyS.Zxx * MyS.Fy / 12
                        'Mr=(MyS.Fy-ksc)*MyS.Sxx
                        Mnxc_ = MyS.Sxx * (MyS.Fy - 10) / 12
                        ' Straight line between Mrx at Ltb and Mnxc_ at Lrc. Example: Lb halfway
                        ' between them gives 416.7 − 116.7/2 ≈ 358.3 kip-ft.
                        Mnxc = Mrx - (Mrx - Mnxc_) * (MyB.Lb - Ltb) / (Lrc - Ltb)
                        Mnxc = Math.Min(Mnxc, Mrx)
                        MyEQ = "LRFD 2nd: Cb=1 Lp= " & Math.Round(Ltb, 2) & " ft< Lb < Lr= " & Math.Round(Lrc, 2) & " ft"
                    End If
                    If MyB.Lb >= Lrc Then
                        MyEQ = "LRFD 2nd: Cb=1 Lb >= Lr= " & Math.Round(Lrc, 2) & " ft"
                        Mnxc_ = MyS.Sxx * (MyS.Fy - 10) / 12 'Mr=(MyS.Fy-ksc)*MyS.Sxx / 12 ; F2-1 ref p-3-45 w lncr,Cb not included
                        ' The elastic moment in kip-ft is capped at Mnxc_.
                        Mnxc__1 = LRFD_2_ElasticLtbMoment(MyS, MyB.Lb)
                        Mnxc = Math.Min(Mnxc__1, Mnxc_)
                    End If
                End If
                '3.2.2 LTB
                '2.3.3b
                If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Or MyS.Type = 10 Then
                    If MyS.WebIsCompact > 0 Or MyS.FlangeIsCompactB > 0 Then
                        '3.2.2a
                        Mnxc_ = (MyS.Fy - 10) * MyS.Sxx / 12
                        ' Flange local buckling interpolates between the same limits as
                        ' LRFD_2_IsCompact. Example: bf/2tf = 15 at Fy = 50 gives a fraction of
                        ' (15 − 9.19)/13.1 ≈ 0.44 and a moment of about 364.9 kip-ft.
                        lamdaw = MyS.bf / (2 * MyS.tf)
                        'A.3.2.2a
                        lamdap = 65 / MyS.Fy ^ 0.5
                        'A.3.2.2b
                        lamdar = 141 / (MyS.Fy - 10) ^ 0.5
                        '3.7 0 fc=fr<0.7Fy using table 3-7,fr=10ksi
                        'Limit A.3.2.2b: fc=fr<0.7*Fy; bf/2tf<=95/(Fy)^0.5
                        'A.3.2.2b
                        If lamdaw > lamdar Then GoTo Bypass_Section_Ltb
                        Mnxc_c_1 = Mrx - (Mrx - Mnxc_) * (lamdaw - lamdap) / (lamdar - lamdap)
                        Mnxc_c_1 = Math.Min(Mrx, Mnxc_c_1)
                        '3.2.2b comp flng local buckling,noncompact web
                        lamdaw = (MyS.D - 2 * MyS.k) / MyS.tw
                        lamdap = 640 / MyS.Fy ^ 0.5
                        'A.F4-3b
                        lamdar = 970 / MyS.Fy ^ 0.5
                        ' Likewise a web beyond 970/√Fy, checked only after the flange.
                        If lamdaw > lamdar Then GoTo Bypass_Section_Ltb
                        Mnxc_c = Mrx - (Mrx - Mnxc_) * (lamdaw - lamdap) / (lamdar - lamdap)
                        Mnxc_c = Math.Min(Mnxc_c, Mrx)

                        ' Lpt is the larger of the lengths at which the LTB line falls to each
                        ' local-buckling moment. That is the length where it meets the lower,
                        ' governing one, and up to it local buckling alone decides.
                        Lpt = Math.Max(Ltb + (Lrc - Ltb) * (Mrx - Mnxc_c) / (Mrx - Mnxc_), Ltb + (Lrc - Ltb) * (Mrx - Mnxc_c_1) / (Mrx - Mnxc_))

                        If MyB.Lb <= Lpt Then 'assume Lb=Ltb
                            Mnxc = Math.Min(Mnxc_c_1, Mnxc_c)
                            If Mnxc_c_1 <= Mnxc_c Then
                                MyEQ = "LRFD 2nd: Local flange buckling, Non-compact Lb<=Lp', Cb=1.0"
                            Else
                                MyEQ = "LRFD 2nd: Local web buckling, Non-compact Lb<=Lp', Cb=1.0"
                            End If
                        ElseIf MyB.Lb > Lpt And MyB.Lb <= Lrc Then
                            ' The flange (Mnxc_c_1) and web (Mnxc_c) local buckling moments set above
                            ' are used as they stand.
                            'A.3.2.2a Lp < Lb <=Lr Mn_=Mn-(Mn-Mr)*(Lb-Lp')/(Lr'-Lp')
                            Mn_c_1 = Mrx - (Mrx - Mnxc_) * (MyB.Lb - Ltb) / (Lrc - Ltb)
                            Mnxc_1 = Math.Min(Mnxc_c_1, Mnxc_c)
                            Mnxc_1 = Math.Min(Mn_c_1, Mnxc_1)
                            Mnxc = Math.Min(Mnxc_1, Mrx)
                            MyEQ = "LRFD 2nd: Lr< Lb <=Lp', Cb=1.0"
                        Else
                            ' Past Lr the elastic moment is capped by both local-buckling moments
                            ' and by Mnxc_.
                            Mnxc__1 = LRFD_2_ElasticLtbMoment(MyS, MyB.Lb)
                            Mnxc = Math.Min(Mnxc__1, Math.Min(Math.Min(Mnxc_c_1, Mnxc_c), Mnxc_))
                            MyEQ = "LRFD 2nd: Non-compact Lb > Lr= " & Math.Round(Lrc, 2) & " ft, Cb=1.0"
                        End If
                    End If
                End If
                ' Runs after the Cb = 1 result above and scales it. The limits recomputed here
                ' match the ones computed earlier.
                If MyB.Cb > 1 Then
                    'F.2 Members with compact sections with Cb> 1.0
                    Ltb = 300 * MyS.rY / MyS.Fy ^ 0.5 / 12
                    'fcr =F2 - 3 critical stress
                    fcr = ((Math.PI / MyS.Sxx) * (MyS.E * 11200 * MyS.J * MyS.A / 2) ^ 0.5)
                    t = ((4 * MyS.Cw) / MyS.Iyy) * (MyS.Sxx / (11200 * MyS.J)) ^ 2
                    Lrc = MyS.rY * fcr / (MyS.Fy - 10) * (1 + (1 + t * (MyS.Fy - 10) ^ 2) ^ 0.5) ^ 0.5
                    Lrc /= 12
                    Mrx = MyS.Zxx * MyS.Fy / 12
                    Mnxc_ = MyS.Sxx * (MyS.Fy - 10) / 12
                    'A.F2-2 Cb>1, Lb > Ltb, Ltb < Lm < Lrc
                    Lm0 = Ltb + ((MyB.Cb * Mrx - Mrx) * (Lrc - Ltb)) / (MyB.Cb * (Mrx - Mnxc_))
                    Lmc_ = (MyS.E * MyS.Iyy * 11200 * MyS.J / 2) ^ 0.5 'A.F2-7
                    Lpc_ = (1 + (1 + 4 * MyS.Cw * (12 * Mrx) ^ 2 / (MyS.Iyy * MyB.Cb * MyB.Cb * 11200 * 11200 * MyS.J * MyS.J)) ^ 0.5) ^ 0.5
                    'AF2-6 pg 3-55
                    Lm = MyB.Cb * Math.PI / (12 * Mrx) * Lmc_ * Lpc_ / 12
                    ' Mnxc__ holds a length in ft: the smaller of Lm0 and the elastic-based Lm.
                    Mnxc__ = Math.Min(Lm0, Lm)
                    If MyB.Lb = Mnxc__ Then
                        ' MyB is passed ByRef, so this replacement Cb stays in the caller's
                        ' Beam_Check. It applies only when Lb equals the length exactly.
                        MyB.Cb = ((MyS.Fy) * MyS.Zxx) / ((MyS.Fy - 10) * MyS.Sxx) / 12
                    End If
                    'LTB
                    'With non-compact section Webshear yeilding, Cb>1.0, Lb < Lp
                    If MyS.FlangeIsCompactB = 0 And MyS.WebIsCompact = 0 Then
                        If MyB.Lb <= Mnxc__ Then
                            Mnxc = Mrx
                            MyEQ = "LRFD 2nd: Compact Section, Cb>1, Lb<= Lm= " & Math.Round(Mnxc__, 2) & " ft"
                        ElseIf MyB.Lb > Mnxc__ Then
                            ' Example: a Cb = 1 moment of 358.3 with Cb = 1.2 gives 430, which is
                            ' capped at Mrx = 416.7.
                            Mnxc = Math.Min(MyB.Cb * Mnxc, Mrx)
                            MyEQ = "LRFD 2nd: Mn = f*Mn(Cb=1.0) Compact Section, Cb>1, Lb> Lm= " & Math.Round(Mnxc__, 2) & " ft"
                        End If
                    End If
                    'two last flg are for lateral buckling, 0=compact, 1=noncompact long lb=small ltb, 2=slender,not implemented for lrfd
                    'noncompact section, AISC lrfd 2nd pg. 3-70
                    If MyS.FlangeIsCompactB = 1 Or MyS.WebIsCompact = 1 Then
                        ' Lmc_ is reused here to hold the elastic moment capped at Mnxc_. That
                        ' capped moment then bounds the scaled result at 304.
                        Lmc_ = LRFD_2_ElasticLtbMoment(MyS, MyB.Lb)
                        Lmc_ = Math.Min(Lmc_, Mnxc_)
                        'with noncomp section, ltb kc=1, ksc-1.0,no ltb or fltb check just dont check.
                        Lm = Lpt + (MyB.Cb * Lmc_ - Lmc_) * (Lrc - Ltb) / (MyB.Cb * (Mrx - Mnxc_))
                        'Lm for compact corresponding to Lb with no ltb
                        If MyB.Lb <= Lm Then
                            Mnxc = Math.Min(Mnxc, Mrx)
                            MyEQ = "LRFD 2nd: Non Compact Section Mn= f*Mn',  Cb>1, Lb<= Lm'= " & Math.Round(Mnxc__, 2) & " ft"
                        ElseIf MyB.Lb > Lm Then
                            Mnxc = Math.Min(MyB.Cb * Mnxc, Lmc_)
                            MyEQ = "LRFD 2nd: Mn = f*Mn(Cb=1.0)<=f*Mn' NonCompact Section, Cb>1, Lb> Lm=' " & Math.Round(Mnxc__, 2) & " ft"
                        End If
                    End If
                End If
            End If
            '3.6 Non Compact
            '3.6
            If MyS.Type = 1 Or MyS.Type = 2 Then
                Fbx = FbX_ASD(MyS, MyB, MyC, MyEQ)
                ' The ASD stress from FbX_ASD is divided by 0.66 and capped at Sxx·Fy. Dividing by
                ' 12 gives kip-ft.
                Mnxc = Math.Min(Fbx * MyS.Sxx / 0.66, MyS.Sxx * MyS.Fy) / 12
                MyEQ = "LRFD 2nd: Pipe Section Fbx From f*M(ASD)/0.66 <0.9 Sx Fy"
            End If
            '2.3.3b
            If MyS.Type = 1 Or MyS.Type = 2 Then
                ' D/tP bands at E = 29000 and Fy = 46: 45.0, 194.8 and 282.4. Example: D/tP = 30
                ' takes the plastic moment Fy·Zxx.
                Dim lamda As Double = MyS.D / MyS.tP 'kl/r
                Dim lamdap1 As Double = 0.309 * MyS.E / MyS.Fy
                Dim lamdap2 As Double = 0.0714 * MyS.E / MyS.Fy
                Dim lamdar1 As Double = 0.448 * MyS.E / MyS.Fy
                If lamda > lamdar1 Then
                    ' A pipe beyond the last limit gets zero capacity, and the GoTo skips the
                    ' remaining bands.
                    Mnxc = 0
                    MyEQ = "LRFD 2nd: Pipe Section Lamda>limit Lamda"
                    GoTo foundit
                End If
                If lamda <= lamdap2 Then
                    Mnxc = MyS.Fy * MyS.Zxx / 12 '[3-35]
                    MyEQ = "LRFD 2nd: Mnx Lamda<= LamdaP"
                    GoTo foundit
                End If
                If lamda > lamdap2 And lamda <= lamdap1 Then
                    Mnxc = (0.0207 * MyS.E / (MyS.D * MyS.Fy / MyS.tP) + 1) * MyS.Fy * (MyS.Sxx) / 12 '[3-39]
                    MyEQ = "LRFD 2nd: Mnx LamdaP < Lamda <= LamdaR"
                    GoTo foundit
                End If
                If lamda > lamdap1 And lamda <= lamdar1 Then
                    Mnxc = 0.33 * MyS.E * MyS.Sxx / (MyS.D / MyS.tP) / 12 '[3-40]
                    MyEQ = "LRFD 3rd: Mnx Lamda> LamdaR"
                End If
            End If
            ' Jumps over the slender ASD path, so the label is reached only by the GoTo statements
            ' above.
            GoTo foundit
Bypass_Section_Ltb:
            Fbx = FbX_ASD(MyS, MyB, MyC, MyEQ)
            ' This path divides by 0.65 rather than the pipe path's 0.66, and caps at Sxx·Fy.
            Mnxc = Math.Min(Fbx * MyS.Sxx / 0.65, MyS.Sxx * MyS.Fy) / 12
            MyEQ = "WARNING SECTION IS SLENDER LRFD 2nd: Fbx From f*M(ASD)/0.65 <0.9 Sx Fy"
foundit:
            ' Assigning to the function name sets the value returned when the function ends.
            Mux_LRFD_2 = MyC.RbX * Mnxc
        End Function
        ''' <summary>
        ''' Elastic lateral torsional buckling moment in kip-ft for an unbraced length Lb in ft.
        ''' Lb is multiplied by 12 to get inches, and the moment is divided by 12 to give kip-ft.
        ''' </summary>
        Private Function LRFD_2_ElasticLtbMoment(ByRef MyS As SteelBeam, ByVal Lb As Double) As Double
            ' An Lb of zero gives an infinite moment in Double arithmetic. Each caller then caps
            ' it with Math.Min.
            Return Math.PI / (Lb * 12) * (MyS.E * MyS.Iyy * 11200 * MyS.J + MyS.Iyy * MyS.Cw *
                                          (Math.PI * MyS.E / (Lb * 12)) ^ 2) ^ 0.5 / 12
        End Function
        ''' <summary>
        ''' Weak-axis counterpart of Mux_LRFD_2. It takes the classification as parameters instead
        ''' of reading MyS, and returns MyC.RbY times Mny in kip-ft.
        ''' </summary>
        Function Muy_LRFD_2(ByRef MyS As SteelBeam,
                            ByRef MyB As Beam_Check,
                            ByRef MyC As Steel_Code,
                            ByRef MyEQ As String, WebIsCompact As Integer, FlangeIsCompact As Integer)
            Dim Mny As Double, Mny_ As Double, Mn_0 As Double, Mn_1 As Double, Fbx As Double
            Dim ksc As Double = 10
            Dim Ltb As Double, fcr1 As Double, t1 As Double, Jc As Double, Lr1 As Double, Mrx As Double
            Dim Lamdaw_F9_1 As Double, Lamdaf_F9_2 As Double, Lamdar_F9_6 As Double
            Dim Lamdaw_F7_3 As Double, Lamdap_F7_3 As Double, Lamdar_F7_5 As Double
            Dim Mnycw As Double, Lpt As Double
            '0 noLTB
            '1 withLTB noncompact
            '2 withLTB slendar
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Or MyS.Type = 10 Then
                'Assumed section is f-irst , 3.2.1a -pg 3-45 compact and doubly symmetric
                If WebIsCompact = 0 And FlangeIsCompact = 0 Then
                    ' Compact I-type sections return the plastic weak-axis moment at once, with no
                    ' length check.
                    Mny = MyS.Zyy * MyS.Fy / 12
                    MyEQ = "LRFD 2nd, pg 4-6, Compact Section use Zyy x fy"
                    GoTo foundit
                End If
                ' Ltb and Lr1 are built from strong-axis quantities (rY, Sxx, J, Cw), as in
                ' Mux_LRFD_2.
                Ltb = 300 * MyS.rY / MyS.Fy ^ 0.5 / 12 'No ltb Lb< Lp
                'A.2.3.3a
                fcr1 = ((Math.PI / MyS.Sxx) * (MyS.E * 11200 * MyS.J * MyS.A / 2) ^ 0.5)
                t1 = 4 * MyS.Cw * (MyS.Sxx / (11200 * MyS.J)) ^ 2 / MyS.Iyy
                Jc = (1 + (1 + t1 * (MyS.Fy - ksc) ^ 2) ^ 0.5) ^ 0.5
                Lr1 = MyS.rY * fcr1 * Jc / (MyS.Fy - ksc) 'Lr
                Lr1 /= 12
                ' Here Mrx is the weak-axis limit Syy(Fy − ksc), and Mny_ is the plastic moment
                ' Zyy·Fy.
                Mrx = MyS.Syy * (MyS.Fy - ksc) / 12
                Mny_ = MyS.Zyy * MyS.Fy / 12
                'Fbx=Mnx/MyS.Sxx lrfd 2nd pg 4-4 and f9-4
                Lamdaw_F9_1 = MyS.bf / (2 * MyS.tf)
                Lamdaf_F9_2 = 65 / MyS.Fy ^ 0.5
                Lamdar_F9_6 = 141 / (MyS.Fy - 10) ^ 0.5
                Mn_0 = Mny_ - (Mny_ - Mrx) * (Lamdaw_F9_1 - Lamdaf_F9_2) / (Lamdar_F9_6 - Lamdaf_F9_2)
                Mn_0 = Math.Min(Mn_0, Mny_)
                ' Mn_0 is computed before this test, but a slender flange jumps past it to the
                ' ASD-based slender path.
                If Lamdaw_F9_1 > Lamdar_F9_6 Then GoTo Bypass_Compression_Flange
                'G6 is zero, Mnycf-Ltb assumed nonexistent for 2nd Ed 
                '3.2.1b comp flng local buckling, noncompact web
                Lamdaw_F7_3 = (MyS.D - 2 * MyS.k) / MyS.tw
                Lamdap_F7_3 = 640 / MyS.Fy ^ 0.5
                'A.F7-5b
                Lamdar_F7_5 = 970 / MyS.Fy ^ 0.5
                Mnycw = Mny_ - (Mny_ - Mrx) * (Lamdaw_F7_3 - Lamdap_F7_3) / (Lamdar_F7_5 - Lamdap_F7_3)
                Mnycw = Math.Min(Mnycw, Mny_)
                'G9 No Lateral torsional buckling of the tension flange for
                'doubly symmetric compact I-section bent aboutv the minor axis; No Mnyt
                Lpt = Math.Max(Ltb + (Lr1 - Ltb) * (Mny_ - Mnycw) / (Mny_ - Mrx), Ltb + (Lr1 - Ltb) * (Mny_ - Mn_0) / (Mny_ - Mrx))
                If MyB.Lb <= Lpt Then 'assume Lb=Ltb
                    Mny = Math.Min(Mn_0, Mnycw)
                    If Mn_0 <= Mnycw Then
                        MyEQ = "LRFD 2nd: Local flange buckling, Non-compact Lb<=Lp', Cb=1.0"
                        GoTo foundit
                    Else
                        MyEQ = "LRFD 2nd: Local web buckling, Non-compact Lb<=Lp', Cb=1.0"
                        GoTo foundit
                    End If
                ElseIf MyB.Lb > Lpt And MyB.Lb <= Lr1 Then
                    'Local flange buckling, Non-compact
                    Mn_0 = Mny_ - (Mny_ - Mrx) * (Lamdaw_F9_1 - Lamdaf_F9_2) / (Lamdar_F9_6 - Lamdaf_F9_2)
                    'Local web buckling, Non-compact
                    Mnycw = Mny_ - (Mny_ - Mrx) * (Lamdaw_F7_3 - Lamdap_F7_3) / (Lamdar_F7_5 - Lamdap_F7_3)
                    'A.3.2.2a Lp < Lb <=Lr Mn_=Mn-(Mn-Mr)*(Lb-Lp')/(Lr'-Lp')
                    Mn_1 = Mny_ - (Mny_ - Mrx) * (MyB.Lb - Ltb) / (Lr1 - Ltb)
                    Mn_1 = Math.Min(Mn_0, Mnycw)
                    Mn_1 = Math.Min(Mn_0, Mn_1)
                    Mny = Mn_1
                    MyEQ = "LRFD 2nd: Lr< Lb <=Lp', Cb=1.0"
                    GoTo foundit
                Else
                    ' Beyond Lr1 only the two local-buckling moments govern. No elastic LTB term
                    ' is used.
                    Mny = Math.Min(Mn_0, Mnycw)
                    MyEQ = "LRFD 2nd: Non-compact Lb > Lr, Cb=1.0"
                    GoTo foundit
                End If
                GoTo foundit
Bypass_Compression_Flange:
                '2.3.3b
            End If
            ' Reached from Bypass_Compression_Flange, or by any section type outside the I-type
            ' list. Types 1 and 2 then re-derive Mny from D/tP below.
            Fbx = FbX_ASD(MyS, MyB, MyC, MyEQ)
            Mny = Math.Min(Fbx * MyS.Syy / 0.65, MyS.Syy * MyS.Fy) / 12
            MyEQ = "WARNING SECTION IS SLENDER LRFD 2nd: Fbx From f*M(ASD)/0.65 <0.9 Sx Fy"
            If MyS.Type = 1 Or MyS.Type = 2 Then
                Dim lamda As Double = MyS.D / MyS.tP 'kl/r
                Dim lamdap1 As Double = 0.309 * MyS.E / MyS.Fy
                Dim lamdap2 As Double = 0.0714 * MyS.E / MyS.Fy
                Dim lamdar1 As Double = 0.448 * MyS.E / MyS.Fy
                If lamda > lamdar1 Then
                    Mny = 0
                    MyEQ = "LRFD 2nd: Pipe Section Lamda>limit Lamda"
                ElseIf lamda <= lamdap2 Then
                    Mny = MyS.Fy * MyS.Zyy / 12 '[3-35]
                    MyEQ = "LRFD 2nd: Mny Lamda<= LamdaP"
                ElseIf lamda > lamdap2 And lamda <= lamdap1 Then
                    Mny = (0.0207 * MyS.E / (MyS.D * MyS.Fy / MyS.tP) + 1) * MyS.Fy * (MyS.Syy) / 12 '3-39
                    MyEQ = "LRFD 2nd: Mny LamdaP < Lamda <= LamdaR"
                ElseIf lamda > lamdap1 And lamda <= lamdar1 Then
                    Mny = 0.33 * MyS.E * MyS.Syy / (MyS.D / MyS.tP) / 12
                    MyEQ = "LRFD 3rd: Mny Lamda> LamdaR"
                End If
            End If
foundit:
            Muy_LRFD_2 = MyC.RbY * Mny
        End Function

        Function Fu_Tens_LRFD_2(ByRef MyS As SteelBeam)
            ' Tensile design stress in ksi, for example 45 ksi at Fy = 50. The caller multiplies
            ' it by the area.
            Return MyS.Fy * 0.9
        End Function
        ''' <summary>
        ''' Reads MyB.Pa, MaX and MaY, so the capacity routines must have stored them first. Moments
        ''' are taken as magnitudes, and P only through Abs(P/Pa).
        ''' </summary>
        Function Check_SteelBeam_LRFD_2(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, P As Double, Mx As Double, Myy As Double) As Double
            Dim fa As Double, fbx As Double, fby As Double
            Dim c1 As Double, c2 As Double, c3 As Double
            fa = P / MyS.A
            fbx = Abs(Mx * 12 / MyS.Sxx)
            fby = Abs(Myy * 12 / MyS.Syy)
            c1 = Abs(P / MyB.Pa)
            c2 = Abs(Mx) / MyB.MaX
            c3 = Abs(Myy) / MyB.MaY
            ' Example: c1 = 0.4, c2 = 0.3 and c3 = 0.1 give 0.4 + 0.267 + 0.089 ≈ 0.756. With c1 =
            ' 0.1 the value is 0.05 + 0.3 + 0.1 = 0.45.
            If c1 >= 0.2 And c1 <= 1 Then
                Check_SteelBeam_LRFD_2 = c1 + 8 * c2 / 9 + 8 * c3 / 9
                MyEQ = "Pu/f Pn>= 0.2 LRFD-2 H1-1a"
            ElseIf c1 < 0.2 Then
                Check_SteelBeam_LRFD_2 = c1 / 2 + c2 + c3
                MyEQ = "Pu/f Pn< 0.2 LRFD-2 H1-1b"
            Else
                ' When c1 exceeds 1 the ratios are simply summed and the warning replaces the
                ' equation label.
                Check_SteelBeam_LRFD_2 = c1 + c2 + c3
                MyEQ = "WARNING: AXIAL FORCE EXCEEDS MAX. ALLOWABLE"
            End If
        End Function
#End Region
#Region "LRFD-3"
        ''' <summary>
        ''' Builds the whole report in MyFinal and hands it out through MyResult. Along the way it
        ''' stores the classification on MyS and Fa, Pa, MaX, MaY and StressCheck on MyB.
        ''' </summary>
        Public Sub LRFD_3_BeamCheck(ByRef MyS As SteelBeam, ByRef MyC As Steel_Code, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String)
            Dim fa As Double
            Dim fbx As Double, fby As Double
            Dim MyEQ As String, MyInput As String, MyFinal As String
            MyEQ = ""
            MyInput = ""
            MyFinal = ""
            'INPUT VALUE
            fa = MyL.P / MyS.A
            ' Magnitudes of Mx and MxDL are added, so the two moments never offset each other.
            fbx = (Abs(MyL.Mx) + Abs(MyL.MxDL)) * 12 / MyS.Sxx
            fby = (Abs(MyL.Myy) + Abs(MyL.MyDL)) * 12 / MyS.Syy
            MyInput = "SECTION: " & MyS.Name & vbCrLf
            If MyS.Type = 0 Then MyInput &= "Section is W or I beam" & vbCrLf
            If MyS.Type = 1 Then MyInput &= "Section is pipe" & vbCrLf
            If MyS.Type = 2 Then MyInput &= "Section is hollow" & vbCrLf
            If MyS.IsCustom = True Then MyInput &= "Section is custom" & vbCrLf
            MyInput &= MyS.Section & vbCrLf
            MyFinal &= MyInput & vbCrLf
            'GET DEAD LOAD MOMENTS
            MyInput = "Dead Load Moments: MxDL= " & Math.Round(MyL.MxDL, 2) & " k-ft, MyDL= " & Math.Round(MyL.MyDL, 2) & " k-ft"
            MyFinal &= MyInput & vbCrLf
            'l/r CALCULATIONS
            MyInput = Check_KLR(MyS, MyL, MyB)
            MyFinal &= MyInput
            'LOCAL BUCKLING CHECK WITH FY
            LRFD_3_IsCompact(MyS, Max(fa, 0), MyS.WebIsCompact, MyS.WebIsCompactB, MyS.FlangeIsCompact, MyS.FlangeIsCompactB)
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Or MyS.Type = 10 Then
                Select Case MyS.WebIsCompact
                    Case 0
                        MyInput = "Section has compact web in compression"
                    Case 1
                        MyInput = "Section has noncompact web in compression"
                    Case 2
                        MyInput = "Section has slender web in compression"
                End Select
                MyFinal &= MyInput & vbCrLf
                Select Case MyS.WebIsCompactB
                    Case 0
                        MyInput = "Section has compact web in flexure"
                    Case 1
                        MyInput = "Section has noncompact web in flexure"
                    Case 2
                        MyInput = "Section has slender web in flexure"
                End Select
                MyFinal &= MyInput & vbCrLf
                Select Case MyS.FlangeIsCompact
                    Case 0
                        MyInput = "Section has compact flange in compression"
                    Case 1
                        MyInput = "Section has noncompact flange in compression"
                    Case 2
                        MyInput = "Section has slender flange in compression"
                End Select
                MyFinal &= MyInput & vbCrLf
                Select Case MyS.FlangeIsCompactB
                    Case 0
                        MyInput = "Section has compact flange in flexure"
                    Case 1
                        MyInput = "Section has noncompact flange in flexure"
                    Case 2
                        MyInput = "Section has slender flange in flexure"
                End Select
                MyFinal &= MyInput & vbCrLf
            End If
            If MyS.Type = 1 Then
                Select Case MyS.WebIsCompact
                    Case 0
                        MyInput = "Pipe is compact"
                    Case 1
                        MyInput = "Pipe is noncompact"
                    Case 2
                        MyInput = "Pipe is slender"
                End Select
                MyFinal &= MyInput & vbCrLf
            End If
            If fa >= 0 Then
                MyFinal &= "Axial Compression Stress, fa= " & Math.Round(Abs(fa), 2) & " ksi" & vbCrLf
            Else
                MyFinal &= "Axial Tensile Stress, fa= " & Math.Round(Abs(fa), 2) & " ksi" & vbCrLf
            End If
            MyFinal &= "Bending Stress in X-X, fbx= " & Math.Round(Abs(fbx), 2) & " ksi" & vbCrLf
            MyFinal &= "Bending Stress in Y-Y, fby= " & Math.Round(Abs(fby), 2) & " ksi" & vbCrLf
            'fu COMP
            If fa >= 0 Then
                MyB.Fa = Fu_Comp_LRFD_3(MyS, MyB, MyC, fa, MyEQ)
                MyB.Pa = MyB.Fa * MyS.A
                MyFinal &= "Ult. Compression Cap. f Pn= " & Math.Round(MyB.Pa, 2) & " k, Eq. " & MyEQ & vbCrLf
            Else
                MyB.Fa = Fu_Tens_LRFD_3(MyS)
                MyB.Pa = MyB.Fa * MyS.A
                MyFinal &= "All. Tension Cap f Pn= " & Math.Round(MyB.Pa, 2) & " k" & vbCrLf
            End If
            ' MyEQ is overwritten by each capacity call, so each report line prints the label from
            ' the call just before it.
            MyB.MaX = MuX_LRFD_3(MyS, MyB, MyC, MyEQ)
            MyFinal &= "Ult. Bending Cap. fMnx= " & Math.Round(MyB.MaX, 2) & " k-ft, Eq. " & MyEQ & vbCrLf
            MyB.MaY = MuY_LRFD_3(MyS, MyB, MyC, MyEQ)
            MyFinal &= "Ult. Bending Cap. fMny= " & Math.Round(MyB.MaY, 2) & " k-ft, Eq. " & MyEQ & vbCrLf
            'MOMENT CHECK
            MyB.StressCheck = Math.Round(Check_SteelBeam_LRFD_3(MyS, MyB, MyC, MyEQ, MyL.P, (Abs(MyL.Mx) + Abs(MyL.MxDL)), Abs(MyL.Myy) + Abs(MyL.MyDL)), 3)
            If MyB.StressCheck > 1 Then
                MyInput = ">1.0 Section not adequate."
            Else
                MyInput = "<=1.0 Section adequate."
            End If
            MyFinal &= "Combined Stress Check= " & MyB.StressCheck & " " & MyInput & " Eq. " & MyEQ & vbCrLf
            MyResult = MyFinal

        End Sub

        ''' <summary>
        ''' Returns the worse of the two compression codes only. The flexural codes are written but
        ''' not included in the return.
        ''' </summary>
        Function LRFD_3_IsCompact(ByRef MyS As SteelBeam, ByVal fa As Double, ByRef WebIsCompact As Integer, ByRef WebIsCompactB As Integer,
                                  ByRef FlangeIsCompact As Integer, ByRef FlangeIsCompactB As Integer) As Integer
            Dim b1 As Double, b2 As Double, b3 As Double
            ' WebIsCompactB and FlangeIsCompactB are not reset, so types outside both branches
            ' keep the caller's values.
            FlangeIsCompact = 0
            WebIsCompact = 0
            'IF Section is compact with Fy
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Or MyS.Type = 10 Then
                'Flange in Compression
                b1 = MyS.bf / (2 * MyS.tf)
                ' Example at E = 29000 and Fy = 50: √580 ≈ 24.08, so the limit is 13.49.
                ' Compression flanges are only 0 or 2 here.
                b2 = 0.56 * ((MyS.E / MyS.Fy) ^ 0.5)
                If b1 <= b2 Then
                    FlangeIsCompact = 0
                Else
                    FlangeIsCompact = 2
                End If
                'Flange in Flexure
                b2 = 0.38 * ((MyS.E / MyS.Fy) ^ 0.5)
                ' Flexural flange limits are 9.15 and 19.99 at Fy = 50.
                b3 = 0.83 * ((MyS.E / MyS.Fy) ^ 0.5)
                If b1 <= b2 Then
                    FlangeIsCompactB = 0
                ElseIf b1 > b2 And b1 <= b3 Then
                    FlangeIsCompactB = 1
                ElseIf b1 > b3 Then
                    FlangeIsCompactB = 2
                End If
                'WEB IN COMPRESSION
                b1 = (MyS.D - MyS.k * 2) / MyS.tw
                ' The web compression limit is 35.88 at Fy = 50, again 0 or 2 only.
                b2 = 1.49 * (MyS.E / MyS.Fy) ^ 0.5
                If b1 <= b2 Then
                    WebIsCompact = 0
                Else
                    WebIsCompact = 2
                End If
                'WEB IN FLEXURE
                b3 = 5.7 * (MyS.E / MyS.Fy) ^ 0.5
                ' Flexural web limits are 90.3 and 137.3 at Fy = 50.
                b2 = 3.75 * (MyS.E / MyS.Fy) ^ 0.5
                If b1 <= b2 Then
                    WebIsCompactB = 0
                ElseIf b1 > b2 And b1 <= b3 Then
                    WebIsCompactB = 1
                ElseIf b1 > b3 Then
                    WebIsCompactB = 2
                End If
            End If
            If MyS.Type = 1 Or MyS.Type = 2 Then
                'IN FLEXURE AND COMPRESSION
                b1 = MyS.D / MyS.tP
                ' Example: 0.11 × 580 = 63.8 at Fy = 50. Below it, both compression codes stay at
                ' their reset value of 0.
                b2 = 0.11 * MyS.E / MyS.Fy
                If b1 > b2 Then
                    WebIsCompact = 2
                    FlangeIsCompact = 2
                End If
                b2 = 0.07 * MyS.E / MyS.Fy
                b3 = 0.31 * MyS.E / MyS.Fy
                If b1 <= b2 Then
                    WebIsCompactB = 0
                ElseIf b1 > b2 And b1 < b3 Then
                    WebIsCompactB = 1
                Else
                    WebIsCompactB = 2
                End If
                ' A pipe uses one flexural code for both web and flange.
                FlangeIsCompactB = WebIsCompactB
            End If
            Return Math.Max(WebIsCompact, FlangeIsCompact)
        End Function
#End Region
#End Region

    End Class
End Module
