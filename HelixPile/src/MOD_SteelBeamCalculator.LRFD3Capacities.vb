' Computes LRFD steel member capacities for the SteelBeamCalculator class: a factored axial
' compression stress, a tension stress, factored bending capacities about X-X and Y-Y in kip-ft,
' and a combined axial-plus-bending interaction ratio. The compression and bending functions start
' from a yield or plastic value and lower it through successive buckling checks (column buckling,
' lateral-torsional, flange and web local buckling, or pipe D/t limits), keeping the smallest
' value and writing the governing equation label into the ByRef MyEQ string. The interaction check
' divides by MyB.Pa, MyB.MaX and MyB.MaY, so those capacities must be stored on the Beam_Check
' first. LRFD_13_BeamCheck runs that sequence for a report, using the _13-suffixed capacity and
' check functions rather than the _3 ones here, storing results on MyB and appending text to
' MyResult and row markup to MyCalc.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' LRFD-3rd: Fu=0.85*FcrxAg
        ''' </summary>
        ''' <param name="MyS"></param>
        ''' <param name="MyB"></param>
        ''' <param name="MyC"></param>
        ''' <param name="fa"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Fu_Comp_LRFD_3(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, fa As Double, ByRef MyEQ As String) As Double

            Dim l As Double = Math.Max(Math.Max(MyB.Lx, MyB.Ly), MyB.Lb)
            ' Three slenderness ratios are formed from lengths in feet times 12 over radii of
            ' gyration in inches, and the largest of the three (i) governs column buckling.
            Dim lambda As Double = MyB.Kx * MyB.Lb * 12 / MyS.rX 'Lbx/rx

            Dim lambdav As Double = MyB.Ky * MyB.Ly * 12 / MyS.rY 'Lby/ry

            Dim lambdat As Double = MyB.Kx * MyB.Lx * 12 / MyS.rX 'Ltx/rx

            Dim i As Double = Math.Max(Math.Max(lambda, lambdav), lambdat)
            ' Lambda_1 = 4.71*Sqrt(E/Fy) is the value of i at which Lambda_c below equals about
            ' 1.5, because 4.71/Pi is about 1.499. The first split and the later Lambda_c split
            ' therefore separate the same inelastic and elastic ranges.
            Dim Lambda_1 As Double = 4.71 * (MyS.E / MyS.Fy) ^ 0.5
            Dim FcrTYPO As Double

            If i <= Lambda_1 Then
                ' The constant is e, and -0.0424*(Fy/E)*i^2 equals -0.0424*Pi^2*Lambda_c^2, which
                ' is about ln(0.658)*Lambda_c^2, so this matches the 0.658^(Lambda_c^2) form
                ' below. Example: Fy=50, E=29000, i=100 gives Lambda_c=1.322 and both forms give
                ' about 24.07 ksi.
                FcrTYPO = 2.718281828 ^ (-0.0424 * (MyS.Fy / MyS.E) * i * i) * MyS.Fy 'LRFD 2ND EDITION
                MyEQ = "LRFD 2nd: C-E2-2"
            Else
                ' 0.877*Pi^2*E/i^2 equals 0.877*Fy/Lambda_c^2, the same value the elastic branch
                ' below computes.
                FcrTYPO = (0.877 * Math.PI ^ 2) * MyS.E / i ^ 2
                MyEQ = "LRFD 2nd: C-E2-3"
            End If

            ' The two If blocks are complementary: this one runs when both web and flange codes
            ' are 0 or 1 (compact or noncompact in the report's wording), and the next one runs
            ' when either code is above 1.
            If MyS.WebIsCompact <= 1 And MyS.FlangeIsCompact <= 1 Then
                Dim Lambda_c As Double = (i / Math.PI) * (MyS.Fy / MyS.E) ^ 0.5
                If Lambda_c <= 1.5 Then
                    Dim FCr As Double = (0.658 ^ (Lambda_c ^ 2)) * MyS.Fy
                    ' Because the candidate pairs agree up to rounding, the <= test lets the later
                    ' label replace the earlier one when the values tie or differ only slightly.
                    If FCr <= FcrTYPO Then
                        FcrTYPO = FCr
                        MyEQ = "LRFD 3rd: E2-2"
                    End If
                Else
                    Dim FCr As Double = (0.877 / Lambda_c ^ 2) * MyS.Fy
                    If FCr <= FcrTYPO Then
                        FcrTYPO = FCr
                        MyEQ = "LRFD 3rd: E2-3"
                    End If
                End If
            End If


            ' The slender case repeats the same Fcr choice and then applies a reduction factor to
            ' I-shaped types.
            If MyS.WebIsCompact > 1 Or MyS.FlangeIsCompact > 1 Then
                Dim Lambda_c As Double = (i / Math.PI) * (MyS.Fy / MyS.E) ^ 0.5
                If Lambda_c <= 1.5 Then
                    Dim FCr As Double = (0.658 ^ (Lambda_c ^ 2)) * MyS.Fy
                    If FCr <= FcrTYPO Then
                        FcrTYPO = FCr
                        MyEQ = "LRFD 2nd: E2-2"
                    End If
                Else
                    Dim FCr As Double = (0.877 / Lambda_c ^ 2) * MyS.Fy
                    If FCr <= FcrTYPO Then
                        FcrTYPO = FCr
                        MyEQ = "LRFD 3rd: E2-3"
                    End If
                End If
                If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 10 Then
                    ' Lambdaf is the web clear height over thickness, scaled by Sqrt(Fy/E). Ksc =
                    ' (1 - Lambdaf/5.7)/0.74 is capped at 1, so it reduces Fcr only when Lambdaf
                    ' exceeds about 1.482. Example: Lambdaf=1.5 gives Ksc=0.9957.
                    Dim Lambdaf As Double = (MyS.D - 2 * MyS.k) / MyS.tw * Math.Sqrt(MyS.Fy / MyS.E)
                    Dim Ksc As Double = Math.Min(((1 - (Lambdaf / 5.7)) / (0.74)), 1)
                    FcrTYPO = FcrTYPO * Ksc
                    MyEQ = MyEQ + ", Slender section App. B5.1"
                End If

            End If

            ' The result is the factored stress 0.85*Fcr, not a force. A capacity in kips needs
            ' multiplying by MyS.A, as the report routine does with its own compression result.
            Fu_Comp_LRFD_3 = FcrTYPO * 0.85


        End Function
        ''' <summary>
        ''' No As clause is given, so the function returns Object holding the factored tension
        ''' stress 0.9*Fy.
        ''' </summary>
        Public Function Fu_Tens_LRFD_3(ByRef MyS As SteelBeam)
            Return MyS.Fy * 0.9
        End Function

        ''' <summary>
        ''' Calculate Mn about X-X
        ''' </summary>
        ''' <param name="MyS"></param>
        ''' <param name="MyB"></param>
        ''' <param name="MyC"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function MuX_LRFD_3(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String) As Double
            'Calculate MuX

            Dim MuX As Double
            Dim Mux_FL As Double
            Dim MyxLtb As Double
            Dim Mux_FLTB As Double
            Dim Mux_Coeff As Double

            ' Despite its name, Fcr_ltb accumulates a moment in kip-in. Each later check replaces
            ' it only with a smaller value.
            Dim Fcr_ltb As Double
            Dim Fr As Double
            Dim FL As Double
            Dim Lp As Double
            Dim Lr As Double
            Dim e As Double
            Dim G As Double
            Dim E1 As Double
            Dim E2 As Double
            Dim E3 As Double
            Dim TrX1 As Double
            Dim Mup_ltb As Double
            Dim Lambda_bf As Double
            Dim Lambda_pf As Double
            Dim Lambda_rf As Double

            ' Fr is a 10 ksi residual stress. FL = Fy - Fr sets the elastic limit moment Mux_FL =
            ' Sxx*FL.
            Fr = 10
            G = 11200  'VALUE IN KSI TO USE IN ALL THE CALCULATION FOR ECR DETERMINATION
            e = 0.9  'Resistance factor
            ' I-shaped types (0, 3, 10 and custom sections) start from the plastic moment Zxx*Fy
            ' in kip-in.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 10 Then
                MuX = MyS.Zxx * MyS.Fy 'MpX
                FL = MyS.Fy - Fr
                Mux_FL = MyS.Sxx * FL
                ' These flange ratio limits are used only to form Mux_FLTB below. They are
                ' recomputed later for the flange local buckling check.
                Lambda_bf = MyS.bf / (2 * MyS.tf)
                Lambda_pf = 0.38 * (MyS.E / MyS.Fy) ^ 0.5
                Lambda_rf = 0.83 * (MyS.E / MyS.Fy) ^ 0.5
                'Beam must be assesed for LTB
                'If Lb <= Lp=1.76*r_y*Sqrt(E/Fy)/12 ft (English factor 12 use during calculation
                '  Mp=Fy*Zxx*twelve
                'If Lb > Lp and Lb <= Lr use fcr_ltb= cb[Mp-(Mp-FL=(Fy-Fr)*Sxx)*((Lb-Lp)/(Lr-Lp))] pag 6.1-5 Fu=FcrxAg
                'If Lb> Lr =rT*Pi/sqrt(E*k1*J*Ag/2) *(1+(1+4*(Cw/Iy)(Sx/(k1*J)^2)*FL^2)^.5)^.5

                If MyB.Cb = 1 Then
                    ' Lp is converted from inches to feet so it can be compared with MyB.Lb.
                    Lp = 1.76 * MyS.rY * (MyS.E / MyS.Fy) ^ 0.5
                    Lp = Lp / 12

                    ' In this routine Lr holds the X1 term Pi/Sx*Sqrt(E*G*J*A/2) and E1 holds X2 =
                    ' 4*(Cw/Iy)*(Sx/(G*J))^2. TrX1 is the limiting unbraced length
                    ' rY*X1/FL*Sqrt(1+Sqrt(1+X2*FL^2)), converted to feet.
                    Lr = (Math.PI / MyS.Sxx) * Math.Sqrt((MyS.E * G * MyS.J * MyS.A) / 2)
                    E1 = 4 * (MyS.Cw / MyS.Iyy) * (MyS.Sxx / (G * MyS.J)) ^ 2
                    E2 = Math.Sqrt(1 + E1 * FL ^ 2)
                    TrX1 = MyS.rY * Lr / FL * Math.Sqrt(1 + E2)
                    TrX1 = TrX1 / 12
                    ' With Cb = 1, Mup_ltb equals Lp, so the noncompact interpolation below
                    ' becomes identical to the compact one.
                    Mup_ltb = Lp

                Else

                    Lp = 1.76 * MyS.rY * (MyS.E / MyS.Fy) ^ 0.5
                    Lp = Lp / 12 'change value to ft

                    FL = MyS.Fy - Fr
                    Lr = (Math.PI / MyS.Sxx) * Math.Sqrt((MyS.E * G * MyS.J * MyS.A) / 2)
                    E1 = 4 * (MyS.Cw / MyS.Iyy) * (MyS.Sxx / (G * MyS.J)) ^ 2
                    E2 = Math.Sqrt(1 + E1 * FL ^ 2)
                    TrX1 = MyS.rY * Lr / FL * Math.Sqrt(1 + E2)
                    TrX1 = TrX1 / 12

                    E3 = Lp + (TrX1 - Lp) * e * MuX * (MyB.Cb - 1) / (MyB.Cb * (e * MuX - e * Mux_FL))
                    If E3 > TrX1 Then
                        E2 = Math.Sqrt(1 + E1 * (MuX / (MyB.Cb * MyS.Sxx)) ^ 2)
                        E3 = MyB.Cb * MyS.Sxx * MyS.rY * Lr / MuX * Math.Sqrt(1 + E2)
                    End If
                    ' Mux_FLTB is the flange local buckling moment interpolated between MuX and
                    ' Mux_FL at the current bf/2tf. For a ratio below Lambda_pf the expression
                    ' exceeds MuX.
                    Mux_FLTB = MuX - (MuX - Mux_FL) * (Lambda_bf - Lambda_pf) / (Lambda_rf - Lambda_pf)
                    ' Mup_ltb is the unbraced length, in feet, at which the straight line from
                    ' (Lp, MuX) to (TrX1, Mux_FL) drops to Mux_FLTB. The noncompact branch starts
                    ' its interpolation there instead of at Lp.
                    Mup_ltb = Lp + (TrX1 - Lp) * (MuX - Mux_FLTB) / (MuX - Mux_FL)

                    E2 = Mup_ltb + (TrX1 - Lp) * (Mux_FLTB * (MyB.Cb - 1) / (MyB.Cb * (MuX - Mux_FL)))

                End If

                ''SE-ESTA-LOS-3-DATOS-ES-SECCION COMPACTA 'CASO FLEXION RECTA
                If MyS.WebIsCompactB = 0 And MyS.FlangeIsCompactB = 0 Then
                    'Check for LTB
                    'F1-2
                    If MyB.Lb <= TrX1 Then

                        ' This is a linear interpolation from MuX at Lp to Mux_FL at Lr, times Cb.
                        ' Example: MuX=1000, Mux_FL=700, Lp=8, TrX1=24, Lb=16 and Cb=1 give 850
                        ' kip-in. For Lb < Lp or Cb > 1 the value can exceed MuX, and the Min on
                        ' the next line caps it.
                        E2 = MyB.Cb * (MuX - (MuX - Mux_FL) * (MyB.Lb - Lp) / (TrX1 - Lp)) 'F1-2 FOR ALL SECTIONS

                        Fcr_ltb = Math.Min(E2, MuX) 'Fu = PhibFcr_ltb
                        MyEQ = "LRFD 3rd: F1-2 Compact Lb<= Lr= " & Math.Round(TrX1, 2) & " ft"
                    ElseIf MyB.Lb > TrX1 Then 'Lb> Lr ok

                        'Use F1-13
                        Mux_Coeff = MyS.E * MyS.Iyy * G * MyS.J + MyS.Iyy * MyS.Cw * (Math.PI * MyS.E / (MyB.Lb * 12)) ^ 2
                        ' This is the elastic lateral-torsional buckling moment, with Lb converted
                        ' to inches. It is again capped at the plastic moment.
                        E2 = MyB.Cb * (Math.PI / (MyB.Lb * 12)) * Math.Sqrt(Mux_Coeff)  'F1-13

                        MyEQ = "LRFD 3rd: F1-13 Compact Lb> Lr= " & Math.Round(TrX1, 2) & " ft"
                        Fcr_ltb = Math.Min(E2, MuX)

                    End If
                Else

                    If MyB.Lb <= TrX1 Then
                        ' This matches the compact interpolation except that it starts at Mup_ltb.
                        ' For Cb = 1 the two are equal.
                        E2 = MyB.Cb * (MuX - (MuX - Mux_FL) * (MyB.Lb - Mup_ltb) / (TrX1 - Mup_ltb))
                        Fcr_ltb = Math.Min(E2, MuX)

                        MyEQ = "LRFD 3rd: F1-2 Non Compact Lb<= Lr= " & Math.Round(TrX1, 2) & " ft"
                    ElseIf MyB.Lb > TrX1 Then 'Lb> Lr ok


                        Mux_Coeff = MyS.E * MyS.Iyy * G * MyS.J + MyS.Iyy * MyS.Cw * (Math.PI * MyS.E / (MyB.Lb * 12)) ^ 2
                        E2 = MyB.Cb * (Math.PI / (MyB.Lb * 12)) * Math.Sqrt(Mux_Coeff)
                        MyEQ = "LRFD 3rd: F1-13Non Compact Lb> Lr= " & Math.Round(TrX1, 2) & " ft"

                        Fcr_ltb = Math.Min(E2, MuX)

                    End If
                End If

                'Check for flange/ Web
                Lambda_bf = MyB.Lb * 12 / MyS.rY
                ' The lateral-torsional check is repeated in slenderness form: Lambda_pf*rY is Lp
                ' in inches and Lambda_rf*rY is TrX1 in inches. A result replaces Fcr_ltb only if
                ' it is lower, so the earlier cap at MuX still holds.
                Lambda_pf = 1.76 * (MyS.E / MyS.Fy) ^ 0.5

                Lambda_rf = Lr / FL * Math.Sqrt(1 + Math.Sqrt(1 + E1 * FL ^ 2))

                'Lp<L1<Lr use F1-2
                If Lambda_pf < Lambda_bf And Lambda_bf <= Lambda_rf Then
                    E2 = MyB.Cb * (MuX - (MuX - Mux_FL) * (Lambda_bf - Lambda_pf) / (Lambda_rf - Lambda_pf))
                    If E2 < Fcr_ltb Then
                        MyEQ = "LRFD 3rd: Eq. MnX A-F1-2 Lat. Torsional Buckling"  ' F1-2This equation applies to zones 2. and 3
                        Fcr_ltb = E2
                    End If
                End If

                If Lambda_bf > Lambda_rf Then
                    ' Mux_Coeff is the elastic critical stress
                    ' Cb*X1*Sqrt(2)/lambda*Sqrt(1+X1^2*X2/(2*lambda^2)). Multiplying by Sxx on the
                    ' next line turns it into a moment.
                    Mux_Coeff = MyB.Cb * Lr * Math.Sqrt(2) / Lambda_bf * Math.Sqrt(1 + Lr * Lr * E1 / (2 * Lambda_bf ^ 2))
                    E2 = Mux_Coeff * MyS.Sxx 'Fcr_ltb= Fcr*Sx
                    If E2 < Fcr_ltb Then
                        MyEQ = "LRFD 3rd: Eq. MnX A-F1-4 Lat. Torsional Buckling"
                        Fcr_ltb = E2
                    End If

                End If


                ''Eq F1-3 , F1-4) Flange Local Buckling (pg. 6.1-21 AISC LRFD 3rd ed)
                Lambda_bf = MyS.bf / (2 * MyS.tf)
                ' Flange local buckling: the noncompact limit uses FL instead of Fy, and no Cb
                ' factor enters the moment.
                Lambda_pf = 0.38 * (MyS.E / MyS.Fy) ^ 0.5
                Lambda_rf = 0.83 * (MyS.E / FL) ^ 0.5

                'Lp<L1<Lr use F1-2
                If Lambda_pf < Lambda_bf And Lambda_bf <= Lambda_rf Then
                    E2 = (MuX - (MuX - Mux_FL) * (Lambda_bf - Lambda_pf) / (Lambda_rf - Lambda_pf))
                    If E2 < Fcr_ltb Then
                        MyEQ = "LRFD 3rd: Eq. MnX A-F1-2 Local Flange Buckling" 'This equation applies for flange Local buckling for Lp<L1<Lr
                        Fcr_ltb = E2
                    End If
                End If

                If Lambda_bf > Lambda_rf Then
                    ' Above Lambda_rf the flange moment is the elastic value 0.69*E/(bf/2tf)^2
                    ' times Sxx.
                    Mux_Coeff = 0.69 * MyS.E / Lambda_bf ^ 2
                    E2 = Mux_Coeff * MyS.Sxx 'Fcr= 0.69*E/((bf/2tf)^2)*Sx
                    If E2 < Fcr_ltb Then
                        MyEQ = "LRFD 3rd: Eq. MnX A-F1-4 Local Flange Buckling" 'ThisEq. applies for Flange Local Buckling for Lr<L1
                        Fcr_ltb = E2
                    End If
                End If

                ' F1-3 & F1-4 =
                'C Web Local Buckling 'F1.4c-7
                Lambda_bf = (MyS.D - (2 * MyS.k)) / MyS.tw
                ' Web local buckling uses the clear web height (D - 2k)/tw. Only the intermediate
                ' range lowers the moment; ratios above Lambda_rf get no reduction here.
                Lambda_pf = 3.76 * (MyS.E / MyS.Fy) ^ 0.5
                Lambda_rf = 5.7 * (MyS.E / FL) ^ 0.5

                'Lp<L1<Lr use F1-2

                If Lambda_pf < Lambda_bf And Lambda_bf <= Lambda_rf Then
                    E2 = (MuX - (MuX - Mux_FL) * (Lambda_bf - Lambda_pf) / (Lambda_rf - Lambda_pf))
                    If E2 < Fcr_ltb Then
                        MyEQ = "LRFD 3rd: Eq. MnX A-F1-2 Local Web Buckling" 'f Mnx subsequent slenderness limits are exceeded, Eq F4-7 does not apply,
                        Fcr_ltb = E2
                    End If
                End If
            End If


            'Pipe and HSS
            If MyS.Type = 1 Or MyS.Type = 2 Then
                '16.2-3
                Lambda_bf = MyS.D / MyS.tP 'D over t ratio
                ' For pipe and HSS the governing ratio is D/t. Example with Fy=50 and E=29000:
                ' Lambda_pf=41.4, Lambda_rf=179.2 and the limit E2=259.8.
                Lambda_pf = 0.0714 * MyS.E / MyS.Fy 'Lamda p Equation 5.1-1 pg 16.2.4
                Lambda_rf = 0.309 * MyS.E / MyS.Fy     'Lamdar Equation pg 16.2-7
                E2 = 0.448 * MyS.E / MyS.Fy 'Significant Yelding Pg. 16.2-4
                ' The over-limit test comes first so that ratios beyond 0.448*E/Fy get zero
                ' capacity before the other ranges are tried.
                If Lambda_bf > E2 Then
                    ' If a zero capacity is stored as MyB.MaX, the ratio in Check_SteelBeam_LRFD_3
                    ' becomes infinite or NaN.
                    Fcr_ltb = 0 'MuX= 0 for section classified as Not Classed as Moderately ductile, non.seism Pg. 16.2-4
                    MyEQ = "LRFD 3rd: Pipe Section Lamda>limit Lamda Pg. 16.2-4"
                ElseIf Lambda_bf <= Lambda_pf Then
                    Fcr_ltb = MyS.Fy * MyS.Zxx
                    MyEQ = "LRFD 3rd: Mnx Lamda < LamdaP Eq 5.1-1 pg 16.2-6"
                ElseIf Lambda_bf > Lambda_pf And Lambda_bf <= Lambda_rf Then
                    ' Example: D/t=60 with Fy=50 and E=29000 gives (12.006/60 + 1) = 1.2001, so
                    ' the capacity is 1.2001*Fy*Sxx.
                    Fcr_ltb = (0.0207 * MyS.E / (MyS.D * MyS.Fy / MyS.tP) + 1) * MyS.Fy * MyS.Sxx
                    MyEQ = "LRFD 3rd: Mnx LamdaP < Lamda < LamdaR Eq 5.1-2 pg 16.2-6"
                ElseIf Lambda_bf > Lambda_rf And Lambda_bf <= E2 Then
                    Fcr_ltb = 0.33 * MyS.E * MyS.Sxx / (MyS.D / MyS.tP)
                    MyEQ = "LRFD 3rd: Mnx Lamda > LamdaR Eq 5.1-3 pg 16.2-7"
                End If

            End If

            ' Types other than 0, 1, 2, 3, 10 or custom leave Fcr_ltb at its default of 0. The
            ' kip-in moment is scaled by MyC.RbX and divided by 12 to give kip-ft.
            MuX_LRFD_3 = MyC.RbX * Fcr_ltb / 12 'Divided to 12 to change to kips-ft

        End Function

        ''' <summary>
        ''' Calculate Mn about Y-Y
        ''' </summary>
        ''' <param name="MyS"></param>
        ''' <param name="MyB"></param>
        ''' <param name="MyC"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Public Function MuY_LRFD_3(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String) As Double
            Dim MuY As Double
            Dim Mux_FL As Double
            Dim MyxLtb As Double
            Dim Mux_FLTB As Double
            Dim Mux_Coeff As Double
            Dim Fr As Double = 10
            Dim e As Double
            Dim E1 As Double
            Dim Lambda_pf As Double
            Dim Lambda_rf As Double
            Dim Fcr_ltb As Double
            Dim FL As Double

            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 10 Then
                ' The plastic moment about Y uses the larger of Zyy and Syy.
                MuY = Math.Max(MyS.Zyy, MyS.Syy) * MyS.Fy 'MpX
                ' Unlike the X-X routine, the limiting moment here uses the full Fy with no
                ' residual stress. FL is used only for the Lambda_rf limits.
                Mux_FL = 1 * MyS.Fy * MyS.Syy
                FL = MyS.Fy - Fr
                Lambda_pf = 0.38 * (MyS.E / MyS.Fy) ^ 0.5
                Lambda_rf = 0.83 * (MyS.E / FL) ^ 0.5
                ' No lateral-torsional check is made about Y-Y, so the capacity starts at MuY and
                ' only local buckling can lower it.
                Fcr_ltb = MuY 'Fu = PhibFcr_lt
                MyEQ = "LRFD 3rd: Mny = Mpz Lamda < LamdaP"
                'Check for Flange/ Web Lamda
                ''Eq F1-3 , F1-4) Flange Local Buckling (pg. 6.1-21 AISC LRFD 3rd ed)
                e = MyS.bf / (2 * MyS.tf)
                If Lambda_pf < e And e <= Lambda_rf Then
                    E1 = (MuY - (MuY - Mux_FL) * (e - Lambda_pf) / (Lambda_rf - Lambda_pf))
                    If E1 < Fcr_ltb Then
                        MyEQ = "LRFD 3rd: Eq. Mny A-F1-2 Local Flange Buckling"
                        Fcr_ltb = E1
                    End If
                End If

                If e > Lambda_rf Then
                    E1 = 0.69 * MyS.E / e ^ 2 * MyS.Syy 'E1 = 0.69*E/((bf/2tf)^2)*Sx
                    If E1 < Fcr_ltb Then
                        MyEQ = "LRFD 3rd: Eq. Mny A-F1-4 Local Flange Buckling"
                        Fcr_ltb = E1
                    End If

                End If

                ''not for HP
                If MyS.Section.Substring(0, 2).ToUpper <> "HP" Then
                    'C Web Local Buckling 'F1.4c-7
                    e = (MyS.D - (2 * MyS.k)) / MyS.tw
                    ' This web check runs only when MyS.Section does not start with "HP" in any
                    ' letter case. Substring(0, 2) raises an exception if Section is shorter than
                    ' two characters.
                    Lambda_pf = 3.76 * (MyS.E / MyS.Fy) ^ 0.5
                    Lambda_rf = 5.7 * (MyS.E / FL) ^ 0.5

                    'Lp<L1<Lr use F1-2

                    If Lambda_pf < e And e <= Lambda_rf Then
                        E1 = (MuY - (MuY - Mux_FL) * (e - Lambda_pf) / (Lambda_rf - Lambda_pf))
                        If E1 < Fcr_ltb Then
                            MyEQ = "LRFD 3rd: Eq. MnX A-F1-2 Local Web Buckling" 'f Mnx subsequent slenderness limits are exceeded, Eq F4-7 does not apply,
                            Fcr_ltb = E1
                        End If
                    End If
                    ' The note is appended whether or not the web check lowered the capacity. It
                    ' records only that the check was run.
                    MyEQ = MyEQ & vbCrLf & "LOCAL WEB BUCKLING IN Y-Y EXAMINED"
                Else
                    MyEQ = MyEQ & vbCrLf & "LOCAL WEB BUCKLING IN Y-Y DOES NOT APPLY HP-SECTION"
                End If


            End If

            ' 'Pipe and HSS
            If MyS.Type = 1 Or MyS.Type = 2 Then
                '16.2-3
                e = MyS.D / MyS.tP 'D over t ratio
                Lambda_pf = 0.0714 * MyS.E / MyS.Fy 'Lamda p Equation 5.1-1 pg 16.2.4
                Lambda_rf = 0.309 * MyS.E / MyS.Fy     'Lamdar Equation pg 16.2-7
                ' Fr is reused to hold the 0.448*E/Fy ratio limit; its residual-stress role does
                ' not apply to pipes.
                Fr = 0.448 * MyS.E / MyS.Fy 'Significant Yelding Pg. 16.2-4
                If e > Fr Then
                    Fcr_ltb = 0 'MuX= 0 for section classified as Not Classed as Moderately ductile, non.seism Pg. 16.2-4
                    MyEQ = "LRFD 3rd: Pipe Section Lamda>limit Lamda Pg. 16.2-4"
                ElseIf e <= Lambda_pf Then
                    Fcr_ltb = MyS.Fy * MyS.Zyy
                    MyEQ = "LRFD 3rd: Mny Lamda < LamdaP Eq 5.1-1 pg 16.2-6"
                ElseIf e > Lambda_pf And e <= Lambda_rf Then
                    Fcr_ltb = (0.0207 * MyS.E / (MyS.D * MyS.Fy / MyS.tP) + 1) * MyS.Fy * MyS.Syy
                    MyEQ = "LRFD 3rd: Mny LamdaP < Lamda < LamdaR Eq 5.1-2 pg 16.2-6"
                ElseIf e > Lambda_rf And e <= Fr Then
                    Fcr_ltb = 0.33 * MyS.E * MyS.Syy / (MyS.D / MyS.tP)
                    MyEQ = "LRFD 3rd: Mny Lamda > LamdaR Eq 5.1-3 pg 16.2-7"
                End If
            End If

            ' The Y-Y result is scaled by MyC.RbY and converted from kip-in to kip-ft.
            MuY_LRFD_3 = MyC.RbY * Fcr_ltb / 12

        End Function

        ''' <summary>
        ''' Forms the LRFD combined interaction ratio from P, Mx and Myy and the capacities already
        ''' stored in MyB.Pa, MyB.MaX and MyB.MaY. Those fields must be filled before this call.
        ''' </summary>
        Public Function Check_SteelBeam_LRFD_3(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, P As Double, Mx As Double, Myy As Double) As Double
            'f pn  = phi f Fcr

            Dim fa As Double = Math.Abs(P / MyS.A)
            Dim fbx As Double = Math.Abs(Mx * 12 / MyS.Sxx)
            Dim fby As Double = Math.Abs(Myy * 12 / MyS.Syy)

            'Chech Pu/phiPn  'Chech Mux/phibMux  'Check  Muy/phiBMuy  (<=1.0)
            Dim pnfipn As Double = Math.Abs(P / MyB.Pa)
            Dim MuxfiMux As Double = Math.Abs(Mx) / MyB.MaX
            Dim MuyfiMuy As Double = Math.Abs(Myy) / MyB.MaY
            Dim Resultl As Double
            ' Example: an axial ratio of 0.3 with moment ratios 0.45 and 0.18 gives 0.3 + 8/9*0.63
            ' = 0.86 under H1-1a.
            If pnfipn >= 0.2 And pnfipn <= 1.0 Then
                Resultl = pnfipn + (8 * MuxfiMux / 9) + (8 * MuyfiMuy / 9)
                MyEQ = "Pu/f Pn>= 0.2 LRFD-3 H1-1a"
            ElseIf pnfipn < 0.2 Then
                Resultl = (pnfipn / 2) + MuxfiMux + MuyfiMuy
                MyEQ = "Pu/f Pn< 0.2 LRFD-3 H1-1b"
            Else 'fa_pu>=1.0
                ' An axial ratio above 1.0 adds the plain ratios and replaces the equation label
                ' with a warning.
                Resultl = pnfipn + MuxfiMux + MuyfiMuy
                MyEQ = "WARNING: AXIAL FORCE EXCEEDS MAX. ALLOWABLE"
            End If

            Return Resultl

        End Function

        ''' <summary>
        ''' Builds the member check report: stresses, section description, compactness, axial and
        ''' bending capacities and the interaction ratio. Text goes into MyResult and markup rows
        ''' into MyCalc, and capacities are stored on MyB in the order the interaction check needs.
        ''' </summary>
        Public Sub LRFD_13_BeamCheck(ByRef MyS As SteelBeam, ByRef MyC As Steel_Code, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String, ByRef MyCalc As List(Of String), ByRef MyI As ProjectInformation)

            Dim MyEQ As String = "" 'reference to the Eq. used.
            Dim MySecS As String = ""
            Dim MyTextI As String = ""
            Dim MyCheck As String = "" 'Report variable
            Dim MyCheck2 As String = "" 'Report variable

            ' fa keeps the sign of MyL.P: zero or positive is treated as compression and negative
            ' as tension.
            Dim fa As Double = MyL.P / MyS.A 'PU is only axial load ton
            ' Moments in kip-ft are multiplied by 12 to kip-in and divided by Sxx in in^3 to give
            ' ksi. Live and dead moments are added as absolute values.
            Dim fbx As Double = (Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL)) * 12 / MyS.Sxx 'MxDL is only Mx Dead load moment
            Dim fby As Double = (Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL)) * 12 / MyS.Syy 'MyyDL is only Myy Dead load moment

            Dim Formu As String = ""

            Formu = "Axial stress: fa= P/A = " & math.round(MyL.P, MyI.RoundF) & "/" & math.round(MyS.A, MyI.RoundA) & "= " & math.round(fa, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            ' Each calculation line is wrapped in a single row/c/x element, with the text placed
            ' inside the single-quoted v attribute.
            MyCalc.Add("<row><c><x v='" & Formu & "'/></c></row>")

            Formu = "Bending stress in X-X: fbx= |Mxx + MxxDL|/Sxx = |" & math.round(Math.Abs(MyL.Mx), MyI.RoundM) & "+" & math.round(Math.Abs(MyL.MxDL), MyI.RoundM) & "| x 12 in/ft /" & math.round(MyS.Sxx, MyI.RoundSX) & MyI.UnitSxx & "= " & math.round(fbx, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyCalc.Add("<row><c><x v='" & Formu & "'/></c></row>")

            Formu = "Bending stress in Y-Y: fby |Myy + MyyDL|/Syy = |" & math.round(Math.Abs(MyL.Myy), MyI.RoundM) & "+" & math.round(Math.Abs(MyL.MyDL), MyI.RoundM) & "| x 12 in/ft /" & math.round(MyS.Syy, MyI.RoundSX) & MyI.UnitSxx & "= " & math.round(fby, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyCalc.Add("<row><c><x v='" & Formu & "'/></c></row>")

            ' Type 3 adds no description, and a custom section is labelled in addition to any type
            ' label it matches.
            MySecS = "SECTION: " & MyS.DES & vbCrLf
            If MyS.Type = 0 Then
                MySecS = MySecS & "Section is W or I beam" & vbCrLf
            End If
            If MyS.Type = 1 Then
                MySecS = MySecS & "Section is pipe" & vbCrLf
            End If
            If MyS.Type = 2 Then
                MySecS = MySecS & "Section is hollow" & vbCrLf
            End If
            If MyS.IsCustom Then
                MySecS = MySecS & "Section is custom" & vbCrLf
            End If
            If MyS.Type = 10 Then
                MySecS = MySecS & "Section is double H beam"
            End If

            ' MyCalc receives the description before the section name is appended on the next
            ' step; only MyTextI gets the name.
            MyCalc.Add("<row><c><x v='" & MySecS & "'/></c></row>")

            MySecS = MySecS & MyS.Section & vbCrLf


            MyTextI = MyTextI & MySecS & vbCrLf

            MySecS = "Dead Load Moments: MxDL= " & Math.Round(MyL.MxDL, 2) & " k-ft, MyDL= " & Math.Round(MyL.MyDL, 2) & " k-ft"
            MyCalc.Add("<row><c><x v='" & MySecS & "'/></c></row>")

            MyTextI = MyTextI & MySecS & vbCrLf

            ' The Check_KLR text replaces MySecS and is appended to the report as returned.
            MySecS = Check_KLR(MyS, MyL, MyB)
            MyTextI = MyTextI & MySecS

            ' Negative (tensile) fa is passed as 0. The Select blocks below read the four
            ' compactness codes after this call.
            LRFD_13_IsCompact(MyS, Math.Max(fa, 0), MyS.WebIsCompact, MyS.WebIsCompactB, MyS.FlangeIsCompact, MyS.FlangeIsCompactB, MyCalc)

            Dim MySR2 As Double
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 10 Then
                ' Codes 0, 1 and 2 mean compact, noncompact and slender. Any other value leaves
                ' MySecS unchanged, so its previous text is appended again.
                Select Case MyS.WebIsCompact
                    Case 0
                        MySecS = "Section has compact web in compression"
                    Case 1
                        MySecS = "Section has noncompact web in compression"
                    Case 2
                        MySecS = "Section has slender web in compression"
                End Select
                MyTextI = MyTextI & MySecS & vbCrLf

                Select Case MyS.WebIsCompactB
                    Case 0
                        MySecS = "Section has compact web in flexure"
                    Case 1
                        MySecS = "Section has noncompact web in flexure"
                    Case 2
                        MySecS = "Section has slender web in flexure"
                End Select
                MyTextI = MyTextI & MySecS & vbCrLf

                Select Case MyS.FlangeIsCompact
                    Case 0
                        MySecS = "Section has compact flange in compression"
                    Case 1
                        MySecS = "Section has noncompact flange in compression"
                    Case 2
                        MySecS = "Section has slender flange in compression"
                End Select
                MyTextI = MyTextI & MySecS & vbCrLf

                Select Case MyS.FlangeIsCompactB
                    Case 0
                        MySecS = "Section has compact flange in flexure"
                    Case 1
                        MySecS = "Section has noncompact flange in flexure"
                    Case 2
                        MySecS = "Section has slender flange in flexure"
                End Select
                MyTextI = MyTextI & MySecS & vbCrLf
            End If

            ' For pipes only the web compression code is reported, as the pipe's overall
            ' classification.
            If MyS.Type = 1 Then
                Select Case MyS.WebIsCompact
                    Case 0
                        MySecS = "Pipe is compact"
                    Case 1
                        MySecS = "Pipe is noncompact"
                    Case 2
                        MySecS = "Pipe is slender"
                End Select
                MyTextI = MyTextI & MySecS & vbCrLf
            End If

            If fa >= 0 Then
                MyTextI = MyTextI & "Axial Compression Stress, fa= " & Math.Round(Math.Abs(fa), 2) & " ksi" & vbCrLf
            Else
                MyTextI = MyTextI & "Axial Tensile Stress, fa= " & Math.Round(Math.Abs(fa), 2) & " ksi" & vbCrLf
            End If
            MyTextI = MyTextI & "Bending Stress in X-X, fbx= " & Math.Round(Math.Abs(fbx), 2) & " ksi" & vbCrLf
            MyTextI = MyTextI & "Bending Stress in Y-Y, fby= " & Math.Round(Math.Abs(fby), 2) & " ksi" & vbCrLf


            If fa >= 0 Then
                ' Each capacity call overwrites MyEQ, so every report line records the equation
                ' from the call just before it. Pa converts the stress to a force by multiplying
                ' by the area.
                MyB.Fa = Fu_Comp_LRFD_13(MyS, MyB, MyC, fa, MyEQ, MyCalc)
                MyB.Pa = MyB.Fa * MyS.A
                MyTextI = MyTextI & "Ult. Compression Cap. f Pn= " & Math.Round(MyB.Pa, 2) & " k, Eq. " & MyEQ & vbCrLf
                MyCalc.Add("<row><c><x v='" & Mod_Math.GREEK_PHI & "P'/><s v='n'/><x v='= F'/><s v='u'/><x v='A'/><s v='st'/><x v='= " & Math.Round(MyB.Pa, 2) & " k'/></c></row>")
            Else
                ' In tension the same Fa*A product gives the tension capacity.
                MyB.Fa = Fu_Tens_LRFD_13(MyS, MyCalc)
                MyB.Pa = MyB.Fa * MyS.A
                MyTextI = MyTextI & "All. Tension Cap f Pn= " & Math.Round(MyB.Pa, 2) & " k" & vbCrLf
            End If


            ' MaX and MaY are stored on MyB because the interaction check divides by them.
            MyB.MaX = MuX_LRFD_13(MyS, MyB, MyC, MyEQ, MyCalc)
            MyTextI = MyTextI & "Ult. Bending Cap. fMnx= " & Math.Round(MyB.MaX, 2) & " k-ft, Eq. " & MyEQ & vbCrLf

            MyB.MaY = MuY_LRFD_13(MyS, MyB, MyC, MyEQ, MyCalc)
            MyTextI = MyTextI & "Ult. Bending Cap. fMny= " & Math.Round(MyB.MaY, 2) & " k-ft, Eq. " & MyEQ & vbCrLf

            ' The interaction check receives the summed absolute moments. MySR2 is declared
            ' without a value, so it is 0 unless the call assigns it.
            MyB.StressCheck = Math.Round(Check_SteelBeam_LRFD_13(MyS, MyB, MyC, MyEQ, MyL.P, Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL), Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL), MyCalc, MySR2), 3)
            ' MyB.MaX is replaced after the report line above has already printed the earlier
            ' value.
            MyB.MaX = MySR2

            ' StressCheck is rounded to three decimals before the test, so a ratio of 1.0004
            ' becomes 1.0 and is reported adequate.
            If MyB.StressCheck > 1.0 Then
                MyCheck = ">1.0 Section not adequate."
            Else
                MyCheck = "<=1.0 Section adequate."
            End If

            MyTextI = MyTextI & "Combined Stress Check= " & MyB.StressCheck & " " & MyCheck & " Eq. " & MyEQ & vbCrLf

            ' MyResult receives the whole report at the end; MyCalc was filled row by row along
            ' the way.
            MyResult = MyTextI

        End Sub

    End Class
End Module
