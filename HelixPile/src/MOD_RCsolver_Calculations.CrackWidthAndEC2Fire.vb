' Works out reinforced-concrete code checks inside RCsolver: CSA shear resistances for columns and
' two-way slabs, a punching-shear strength chosen by design code, crack widths for rectangular
' sections, and the EC2 simplified fire reduction of a slab section. RectSectionSimpleCrackWidth
' routes by code family; its EC branch turns rebar stress into a ratio, and EC2_CrackWidth turns
' that ratio back into a stress and returns wk in mm. The fire path runs
' EC2_Fire_SimplifiedReducedSectionRECT, then EC2_SlabThicknessLoss, then the tabulated
' EC2_SlabsReduceT* curves read through Find_VALatX. Several routines write their intermediate
' values into a MyXML_Result report as they go. Units are handled by factors on MyI (ConvFY,
' ConvDX, ConvLD) and by ratios of UnitConvert entries.
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MODsoilJson
Imports HelixPile.MODgraphs

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver
        '*********************************************************************

        Function CSA_Vs_COL(ByRef S As Double, ByRef Av As Double, ByRef Fy As Double, ByRef d As Double, ByRef IsSpiral As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' Gets the shear resistance of transverse steel as Av·Fy·d/S scaled by ConvFY.
            ' IsSpiral is a Double flag: exactly 0 takes the tie branch, and any other value takes
            ' the spiral branch. Example for ties: Av=200, Fy=400, d=500, S=200 gives
            ' 200·400·500/200 = 200000 before ConvFY. Both branches overwrite the -1 start value.
            Dim V = -1.0
            Dim Theta As Double
            If IsSpiral = 0 Then
                V = MyI.ConvFY * Av * Fy * d / S

                MyXML.Add_FractionTwoByOne("V", "s", "d A", "v", "", "F", "yv", "", "S", "", "", Math.Round(V, 3), MyI.UnitF & " (non spiral reinforcement)")
            Else
                ' The bar inclination comes from half the pitch over d. S=200 and d=500 give
                ' atan(0.2) = 0.197 rad (11.31°). The resistance is then multiplied by sin θ + cos
                ' θ = 0.196 + 0.981 = 1.177, about 18% above the tie value for the same steel.
                Theta = Math.Atan(0.5 * S / d)
                MyXML.Add_TwoParameterFraction("Spiral reinfocement step v", "", "0.5 S", "v", "d", "", Math.Round(0.5 * S / d), " ")
                MyXML.Add_SimpleEqual(GREEK_THETA, "", "atan(v)", Math.Round(Theta * 180 / Math.PI, 3) & " degrees")
                V = MyI.ConvFY * Av * Fy * (Math.Sin(Theta) + Math.Cos(Theta)) * d / S
                MyXML.Add_FractionTwoByOne("V", "s", "d A", "v.st", "", "F", "yv", "", "S", "v", "", Math.Round(V, 3), MyI.UnitF)
            End If
            Return V
        End Function
        Function CSA_23_2019_Shear_stress_vr_TwoWay(ByRef fc As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef bh_ratio As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' The two-way strength is worked in MPa. For non-SI projects, fc is first scaled by
            ' the ratio of the project system's UnitConvert fc entry to entry 1, and the result is
            ' scaled back by the inverse ratio before it is returned.
            Dim Fcx = fc
            If MyI.UnitSystem <> UnitSystemEnum.SI Then
                Fcx *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            End If
            Dim vc As Double
            Dim kh As Double = 0.18
            Dim Sqrt_fc As Double
            Dim vmax As Double
            Dim V2way As Double


            'A112.1.2.3 Factored shear resistance of a two-way slab without shear reinforcement
            MyXML.Add_SimpleEqual("converted f", "c", Math.Round(Fcx, 2), " psi")
            Sqrt_fc = Math.Sqrt(Fcx)
            ' The Eq. 22.3 term grows as bh_ratio shrinks. With bh_ratio = 0 the Double division
            ' gives infinity, so the Min below picks vmax.
            V2way = (2 / 3) * (1 + 2 / bh_ratio) * kh * Sqrt_fc
            MyXML.Add_TwoParameterLastParenthesesPower(" f", "vc.1", "", "", "f", "c", "0.5", Math.Round(Sqrt_fc, 2), " MPa")
            MyXML.Add_ThreeParameterMerge("f", "vc2", "(2/3)(1 + 2/" & GREEK_BETA, "c", "", "", ")", "0.18", "", "", "", "f", "vc.1", "", "", Math.Round(V2way, 3), "MPa" & " Eq. 22.3")
            vmax = (2 / 3) * 0.37 * Sqrt_fc
            MyXML.Add_TwoParameterMultiply("f", "vc2.max", "2/3 x 0.37", "", "f", "vc.1", Math.Round(vmax, 2), "MPa")

            ' Worked case: fc=30 MPa gives √fc = 5.477. With bh_ratio=2 the term is
            ' 0.667·2·0.18·5.477 = 1.315 against the cap 0.667·0.37·5.477 = 1.351, so 1.315
            ' governs. With bh_ratio=1 the term is 1.972 and the cap governs; the two cross near
            ' bh_ratio ≈ 1.9.
            vc = Math.Min(V2way, vmax)
            MyXML.Add_TwoParameterMinComma("v", "rc2way", "f", "vc2", "f", "vc2.max", Math.Round(vc, 3), " Eq. 22.4")

            ' This is the inverse of the input conversion, applied without checking the unit
            ' system, so vc is returned in the same stress units as the incoming fc.
            vc *= UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
            MyXML.Add_TwoParameterMultiply("f", "vc", kh, "", "f", "vca", Math.Round(Sqrt_fc, MyI.RoundF + 1), MyI.UnitFy)
            Return vc
        End Function
        Function CSA_fctm(ByRef fc As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' Tensile strength is 0.3·√fc, with fc first passed through Return_FcMPA; for example
            ' 25 gives 0.3·5 = 1.5. Non-SI projects then multiply by DetermineUnitConvertorFy(2,
            ' UnitSystem). RectSectionSimpleCrackWidth passes this value to ACI_RectCrackWidth for
            ' CSA.
            Dim Fcx = Return_FcMPA(fc, MyI)
            Dim fctm As Double
            Dim KF As Double = 1.0
            fctm = 0.3 * Math.Sqrt(Fcx)
            If MyI.UnitSystem <> UnitSystemEnum.SI Then
                KF = DetermineUnitConvertorFy(2, MyI.UnitSystem)
                fctm = fctm * KF
            End If
            Return fctm
        End Function
        Function PunchingShearStressStrength(ByRef fc As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation,
                                             ByRef fy As Double, ByRef d As Double, ByRef pl_x As Double, ByRef pl_y As Double, IsFooting As Boolean, ByRef MyCode As MOD_ConcreteCode.ConcreteCode, ByRef sigma_scp As Double, ByRef bh_ratio_AS3600 As Double)
            ' Picks one punching-shear routine by the code flags in a fixed priority: EC2, then
            ' AS3600/AS3600_2018, then CSA, then IS456, and ACI when none is set. If several flags
            ' are set, the first in this order wins. Only EC2 uses fy, d, pl_x, pl_y and
            ' IsFooting, and only EC2 and AS receive sigma_scp. bh_ratio_AS3600 goes to the AS,
            ' CSA and IS456 routines alike. MyXML is passed only to the EC2, CSA and ACI routines.
            Dim Vva As Double
            If MyCode.IsEC2 = True Then

                Vva = EC2_PunchingStrength(pl_x, pl_y, fc, fy, MyI, MyCode, MyXML, d, IsFooting, sigma_scp)

            ElseIf MyCode.IsAS3600_2018 Or MyCode.IsAS3600 Then

                Vva = AS3600_2028_Vvo_ShearStrengthSlabs(fc, MyI, False, bh_ratio_AS3600, sigma_scp, MyCode.Fv)
            ElseIf MyCode.IsCSA Then
                Vva = CSA_23_2019_Shear_stress_vr_TwoWay(fc, MyXML, bh_ratio_AS3600, MyI)
            ElseIf MyCode.IsIS456 Then
                Vva = IS456_TcTwoWay(fc, MyI, bh_ratio_AS3600)
            Else
                Vva = ACI_318_2019_PunchingShearStressVc(fc, MyXML, MyI)
            End If


            Return Vva
        End Function
        Function RectSectionSimpleCrackWidth(ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef sec As ConcreteSection, ByRef MyConc As MOD_Materials.StructuralMaterial, ByRef MyRBSteel As MOD_Materials.StructuralMaterial, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P As Double, ByRef MyM As Double, IsLongDuration As Boolean, Optional ByRef mfactorEconc As Double = 1.0) As Double
            Dim sigma_s As Double
            Dim cw As Double
            Dim fc As Double
            Dim isMtensTop As Boolean = False
            ' The sign of MyM picks the tension face: a negative moment puts the top bars in
            ' tension, and zero or positive uses the bottom bars. Every branch receives the same
            ' flag.
            If MyM < 0 Then isMtensTop = True
            ' ACI, CSA and AS/NZS all use ACI_RectCrackWidth. CSA and AS/NZS add a code-specific
            ' tensile strength, which is held in fc despite that name. EC uses its own routine.
            ' Any other code family falls to Case Else and returns cw's default of 0.
            Select Case CC.GeneralType
                Case MOD_ConcreteCode.GeneralConcreteCodeEnum.ACI
                    cw = ACI_RectCrackWidth(sec, MyConc, MyRBSteel, MyI, P, MyM, isMtensTop, mfactorEconc)
                Case MOD_ConcreteCode.GeneralConcreteCodeEnum.CSA
                    fc = CSA_fctm(MyConc.Fc, MyI)
                    cw = ACI_RectCrackWidth(sec, MyConc, MyRBSteel, MyI, P, MyM, isMtensTop, mfactorEconc, fc)
                Case MOD_ConcreteCode.GeneralConcreteCodeEnum.EC
                    ' The rebar stress is divided by Fb times ConvFY, so EC2_CrackWidth receives a
                    ' stress ratio rather than a stress. That routine multiplies the ratio back by
                    ' FIS_Allow and Fy.
                    sigma_s = RECT_Simple_RebarStress(sec, MyConc, MyRBSteel, MyI, P, MyM, isMtensTop, mfactorEconc) / (MyRBSteel.Fb * MyI.ConvFY)
                    ' EC2_CrackWidth returns wk in mm. The factor 0.001 gives metres, and ConvLD
                    ' then gives project length units.
                    cw = EC2_CrackWidth(CC, sec, False, isMtensTop, sigma_s, MyI, IsLongDuration, "", False, MyRBSteel) * 0.001
                    cw = cw * MyI.ConvLD
                Case MOD_ConcreteCode.GeneralConcreteCodeEnum.AS, MOD_ConcreteCode.GeneralConcreteCodeEnum.NZS
                    fc = AS_fctm(MyConc.Fc, MyI)
                    cw = ACI_RectCrackWidth(sec, MyConc, MyRBSteel, MyI, P, MyM, isMtensTop, mfactorEconc, fc)
                Case Else
            End Select

            Return cw
        End Function

        Function EC2_CrackWidth(ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef SL As MOD_ConcreteSections.ConcreteSection, ByRef IsCircularB As Boolean, CheckTopB As Boolean, ByRef FIS As Double,
                              ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DurationIsLongB As Boolean, ByRef echo As String, ByRef IsAdequate As Boolean, ByRef MyRebarSteel As MOD_Materials.StructuralMaterial) As Double

            Dim conv_W As Double = 1.0
            Dim conv_F As Double = 1.0

            Dim fck As Double
            Dim sigma_sy As Double, Bc As Double, Hb As Double, dd As Double, c As Double
            Dim Eps_sm As Double
            Dim Eps_cm As Double
            Dim Ebar As Double
            Dim EssteelBar As Double
            Dim ratioE As Double
            Dim Ecm As Double
            Dim fcm As Double
            Dim fctm As Double
            Dim fctm_eff As Double
            Dim sigma_steel As Double
            Dim Ac_eff As Double
            Dim Rho_eff As Double
            Dim Kt As Double
            Dim K1 As Double
            Dim K2 As Double
            Dim K3 As Double
            Dim K4 As Double
            Dim phi As Double
            Dim phi_m As Double
            Dim Sr_max As Double
            Dim AREARR As Double
            Dim EC_TextReport As String
            Dim word_c As String
            Dim word_h1 As String
            Dim word_h2 As String
            Dim wklim As Double
            Dim wk As Double
            Dim Limit_Eps_startEsssm_s As Double

            ' Strengths and the modulus used as the concrete modulus in αe come from the section
            ' SL. The steel modulus comes from MyRebarSteel.
            fck = SL.Fc
            sigma_sy = SL.Fy
            Ebar = SL.E
            EssteelBar = MyRebarSteel.E

            'Selecting section type

            If IsCircularB = False Then
                Bc = SL.Bf
                Hb = SL.H

                ' Cover, bar area and diameter come only from layer index 0 of the chosen face, so
                ' that face's layer list needs at least one entry.
                If CheckTopB Then
                    c = SL.RStop(0).C
                    AREARR = SL.RStop(0).Ast
                    phi = SL.RStop(0).R.D
                Else
                    c = SL.RSbot(0).C
                    AREARR = SL.RSbot(0).Ast
                    phi = SL.RSbot(0).R.D
                End If

                ' c is taken to the bar centre, so d = h − c. Ac_eff below therefore reduces to
                ' 2.5·Bc·c.
                dd = Hb - c
                Bc *= MyI.ConvDX
                dd *= MyI.ConvDX
                Hb *= MyI.ConvDX
                c *= MyI.ConvDX
                phi *= MyI.ConvDX
                AREARR *= MyI.ConvDX ^ 2

            Else

            End If


            ' For non-SI projects, stresses and moduli are multiplied by conv_W, lengths by conv_F
            ' and the area by conv_F². Both factors are ratios of the project system's UnitConvert
            ' entries to entry 1, applied on top of the ConvDX scaling above. The report states
            ' the results in m and MPa.
            If MyI.UnitSystem <> UnitSystemEnum.SI Then
                conv_W = UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
                conv_F = UnitConvert(MyI.UnitSystem - 1).L / UnitConvert(1).L
                Ebar = Ebar * conv_W
                EssteelBar = EssteelBar * conv_W
                fck = fck * conv_W
                sigma_sy = sigma_sy * conv_W
                Bc = Bc * conv_F
                Hb = Hb * conv_F
                dd = dd * conv_F
                c = c * conv_F
                phi = phi * conv_F
                AREARR *= conv_F ^ 2
            End If

            EC_TextReport = EC_TextReport & vbTab & "-Section width Bc = " & Bc & " m." & vbNewLine
            EC_TextReport = EC_TextReport & vbTab & "-Section Effect depth .d = " & dd & " m." & vbNewLine
            EC_TextReport = EC_TextReport & vbTab & "-Section height h = " & Hb & " m." & vbNewLine
            EC_TextReport = EC_TextReport & vbTab & "-Cover to center of bars c = " & c & " m." & vbNewLine
            EC_TextReport = EC_TextReport & vbTab & "-Bar Diameter .PHI = " & phi & " m." & vbNewLine
            EC_TextReport = EC_TextReport & vbTab & "-Area of Tensile Steel .Astl =" & AREARR & " m^2." & vbNewLine

            ' fcm is used only in the high-strength tensile branch.
            fcm = fck + 8
            EC_TextReport = EC_TextReport & vbTab & "-. fcm      = fck+8(MPa)    = " & fcm & " MPa?" & vbNewLine


            ' Worked cases: fck=30 gives 30^(2/3) = 9.65 and fctm = 2.90 MPa. fck=60 gives fcm=68
            ' and 2.12·ln(7.8) = 4.35 MPa. fck=50 itself takes the power branch.
            If (fck <= 50) Then
                fctm = 0.3 * (fck ^ (2 / 3))
                EC_TextReport = EC_TextReport & vbTab & "-. fctm     = 0.30*fck^(2/3)= " & fctm & " MPa.(fck<=C50/60) " & vbNewLine
            Else
                fctm = 2.12 * Math.Log(1 + fcm / 10)
                EC_TextReport = EC_TextReport & vbTab & "-. fctm     = 2.12 * Ln(1 + fcm / 10)= " & fctm & " MPa.(fck>C50/60) " & vbNewLine
            End If

            fctm_eff = fctm
            EC_TextReport = EC_TextReport & vbTab & "-. fct.eff  = fctm (by 28 days). " & vbNewLine
            ' FIS arrives as a stress ratio, and multiplying by FIS_Allow and sigma_sy restores
            ' the steel stress used in the strain formula.
            sigma_steel = FIS * CC.FIS_Allow * sigma_sy
            EC_TextReport = EC_TextReport & vbTab & "-. Sigma_s  = " & sigma_steel & " MPa." & vbNewLine
            ' With Bc=1.0 m and c=0.05 m, Ac_eff = 2.5·1.0·0.05 = 0.125 m². With As=0.001 m²,
            ' Rho_eff = 0.008.
            Ac_eff = 2.5 * Bc * (Hb - dd)
            EC_TextReport = EC_TextReport & vbTab & "-. Ac.eff   = 2.5*Bc*(h-d)  =" & Ac_eff & "m^2." & vbNewLine
            Rho_eff = AREARR / Ac_eff
            EC_TextReport = EC_TextReport & vbTab & "-. Rho_p.eff= As/Ac.eff     =   " & Rho_eff & vbNewLine
            ratioE = EssteelBar / Ebar
            EC_TextReport = EC_TextReport & vbTab & "-. Alpha_e  = Es/Ecm        =    " & ratioE & vbNewLine & vbNewLine

            ' kt comes from the code object: Crack_KTL for long-duration loading and Crack_KTS
            ' otherwise.
            If DurationIsLongB Then
                Kt = CC.Crack_KTL
                EC_TextReport = EC_TextReport & vbTab & "-. kt       =  " & Kt & " (for long term loading.)." & vbNewLine
            Else
                Kt = CC.Crack_KTS
                EC_TextReport = EC_TextReport & vbTab & "-. kt       =  " & Kt & " (for short term loading.)." & vbNewLine
            End If
            EC_TextReport = EC_TextReport & vbNewLine

            ' Worked case: σs=250 MPa, kt=0.4, fct=2.90, ρ=0.008 and αe=200000/33000=6.06. Then
            ' 0.4·2.90/0.008 = 145, times (1+6.06·0.008) = 1.048 gives 152. So (250−152)/200000 =
            ' 4.9e-4.
            Eps_sm = (sigma_steel - Kt * fctm_eff / Rho_eff * (1 + ratioE * Rho_eff)) / EssteelBar
            EC_TextReport = EC_TextReport & vbTab & "-. (Eps_sm-Eps_cm) = (Sigma_s-kt*fct.eff/Rho_p.eff*(1+Alpha_e*Rho_p.eff))/Es= " & vbNewLine
            EC_TextReport = EC_TextReport & vbTab & "-                  =  " & Eps_sm & vbNewLine

            ' The strain may not fall below 0.6·σs/Es. In the example, 0.6·250/200000 = 7.5e-4
            ' exceeds 4.9e-4 and replaces it. For a small Rho_eff the first term can go negative,
            ' and for positive σs this bound keeps the strain positive.
            Limit_Eps_startEsssm_s = 0.6 * sigma_steel / EssteelBar
            EC_TextReport = EC_TextReport & "                   >= 0.6*Sigma_s/Es = " & Limit_Eps_startEsssm_s & vbNewLine
            If Eps_sm < Limit_Eps_startEsssm_s Then
                Eps_sm = Limit_Eps_startEsssm_s
                EC_TextReport = EC_TextReport & vbTab & "-                  =  " & Eps_sm & vbNewLine
            End If
            EC_TextReport = EC_TextReport & vbNewLine

            K1 = CC.Crack_K1
            K2 = CC.Crack_K2
            K3 = CC.Crack_K3
            K4 = CC.Crack_K4
            EC_TextReport = EC_TextReport & vbTab & "-. Bond coefficient(k1)                =  " & K1 & vbNewLine
            EC_TextReport = EC_TextReport & vbTab & "-. Strain distribution coefficient(k2) =  " & K2 & vbNewLine
            EC_TextReport = EC_TextReport & vbTab & "-. NAD Value (k3)                      =  " & K3 & vbNewLine
            EC_TextReport = EC_TextReport & vbTab & "-. NAD Value (k4)                      =  " & K4 & vbNewLine
            EC_TextReport = EC_TextReport & vbTab & "-. c        =     " & c & " m. " & vbNewLine
            EC_TextReport = EC_TextReport & vbTab & "-. Phi      =     " & phi & " m. " & vbNewLine & vbNewLine

            ' Maximum crack spacing uses k1..k4 from the code object. With k1=0.8, k2=0.5, k3=3.4,
            ' k4=0.425, c=0.05 m, φ=0.016 m and ρ=0.008, it is 3.4·0.05 +
            ' 0.8·0.5·0.425·0.016/0.008 = 0.17 + 0.34 = 0.51 m.
            Sr_max = K3 * c + K1 * K2 * K4 * phi / Rho_eff
            EC_TextReport = EC_TextReport & vbTab & "-. S_r.max  = k3*c + k1*k2*k4*Phi/Rho_p.eff =    " & Sr_max & " m. " & vbNewLine & vbNewLine

            ' Spacing in metres times strain gives metres, and the ×1000 turns that into mm. In
            ' the example, 0.51·7.5e-4 = 3.8e-4 m, which is 0.38 mm.
            wk = Sr_max * Eps_sm
            wk = wk * 1000
            EC_TextReport = EC_TextReport & vbTab & "-. wk       = S_r.max * ( Eps_sm-Eps_cm)    =     " & wk & " mm. " & vbNewLine

            ' IsAdequate and the OK/NG report line both come from the same wk ≤ wklim test, and
            ' equality counts as adequate.
            If wk <= wklim Then
                IsAdequate = True
                EC_TextReport = EC_TextReport & vbTab & "  wk < " & wklim & " mm.   --->  O.K !" & vbNewLine
            Else
                IsAdequate = False
                EC_TextReport = EC_TextReport & vbTab & "  wk > " & wklim & " mm.   --->  N.G !" & vbNewLine
            End If
            ' The report is appended to echo through ByRef. RectSectionSimpleCrackWidth passes a
            ' literal here, so its report text goes nowhere.
            echo = echo & EC_TextReport

            Return wk

        End Function

        'EC2 Fire
        Function EC2_Fire_SimplifiedReducedSectionRECT(ByRef TfireMin As Double, ByRef csec As ConcreteSection, ByRef MyI As MODprojectInfo.ProjectInformation, OptReduceBottom As Boolean, ByRef FyRATIO As Double) As ConcreteSection
            Dim deltaH As Double
            ' The thickness loss comes from the fire time and the original height, before any
            ' change to the section.
            deltaH = EC2_SlabThicknessLoss(TfireMin, csec.H, MyI)
            Dim tempsec As New ConcreteSection
            Dim newTc As Double
            ' All later edits (H, A and bar covers) are made on tempsec. csec's H and A are still
            ' read for the area ratio.
            csec.Copy(tempsec)
            tempsec.H -= deltaH
            ' Area is scaled in proportion to height: H going from 0.30 to 0.27 multiplies A by
            ' 0.9.
            tempsec.A = (csec.A * tempsec.H / csec.H)
            newTc = 0
            ' OptReduceBottom True processes the bottom layers, and False processes the top ones.
            ' The other face's layers keep their covers.
            If OptReduceBottom = True Then
                For Each RSi In tempsec.RSbot
                    ' Temperature is read at each layer's cover before that cover is reduced, and
                    ' the hottest layer is kept. With an empty layer list, newTc stays 0 and 0 is
                    ' passed to the strength ratio.
                    newTc = Math.Max(EC2_TemperatureProfileSlabCelcius(TfireMin, RSi.C, MyI), newTc)
                    ' Reducing C by the same deltaH that comes off H keeps H − C unchanged, so
                    ' each bar keeps its distance from the opposite face.
                    RSi.C -= deltaH
                Next

            Else
                For Each RSi In tempsec.RStop
                    newTc = Math.Max(EC2_TemperatureProfileSlabCelcius(TfireMin, RSi.C, MyI), newTc)
                    RSi.C -= deltaH
                Next

            End If
            ' FyRATIO is returned through ByRef, based on the hottest processed layer.
            FyRATIO = EC2_SteelStrengthAtTemperatureRatio(newTc)
            Return tempsec
        End Function
        Function EC2_SlabThicknessLoss(ByRef Tmin As Double, ByRef Hslab As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' The curve lookup uses the slab thickness as X, capped at 0.3·ConvLD, or at 11.811 in
            ' for FPS. That X is then replaced by the thickness loss read from the curves.
            Dim deltaH As Double
            Dim deltaLimitM As Double
            Dim pts120SLIM As New List(Of Dpoint)
            Dim pts180slim As New List(Of Dpoint)
            Dim xmin As Double
            Dim xmax As Double
            Dim ymin As Double
            Dim ymax As Double
            Dim ytem As Double
            Dim opt As Integer

            If MyI.UnitSystem = UnitSystemEnum.FPS Then
                deltaLimitM = 11.811023622047244 '11.8"  = 30 cm
            Else
                deltaLimitM = 0.3 * MyI.ConvLD
            End If

            ' Example: Hslab 0.2 m gives X = 0.2, while Hslab 0.5 m is capped to 0.3.
            deltaH = Math.Min(deltaLimitM, Hslab) 'Choose smaller

            ' At 240 or more, only the T240 curve is read. A failed lookup falls back to
            ' 0.9·Hslab.
            If Tmin >= 240 Then
                pts120SLIM = EC2_SlabsReduceT240(MyI)
                opt = 0 ' according to X value, find Y value
                If Find_VALatX(pts120SLIM, deltaH, ytem, opt) Then
                    deltaH = ytem
                Else
                    deltaH = Hslab * 0.9
                End If

            ElseIf Tmin <= 30 Then
                ' At 30 or less, only the T30 curve is read. A failed lookup means no loss.
                pts120SLIM = EC2_SlabsReduceT30(MyI)
                opt = 0
                If Find_VALatX(pts120SLIM, deltaH, ytem, opt) Then
                    deltaH = ytem
                Else
                    deltaH = 0
                End If
            Else
                ' Each bracket puts the curve for its upper time (xmax) in pts120SLIM and the one
                ' for its lower time (xmin) in pts180slim, whatever the names say. The ranges are
                ' closed below and open above, so 120 takes the 120/180 pair, and each Tmin
                ' strictly between 30 and 240 matches exactly one bracket.
                If Tmin < 240 And Tmin >= 180 Then

                    xmax = 240 : xmin = 180 : pts120SLIM = EC2_SlabsReduceT240(MyI) : pts180slim = EC2_SlabsReduceT180(MyI)
                End If
                If Tmin < 180 And Tmin >= 120 Then
                    xmax = 180 : xmin = 120 : pts120SLIM = EC2_SlabsReduceT180(MyI) : pts180slim = EC2_SlabsReduceT120(MyI)
                End If
                If Tmin < 120 And Tmin >= 90 Then
                    xmax = 120 : xmin = 90 : pts120SLIM = EC2_SlabsReduceT120(MyI) : pts180slim = EC2_SlabsReduceT90(MyI)
                End If
                If Tmin < 90 And Tmin >= 60 Then
                    xmax = 90 : xmin = 60 : pts120SLIM = EC2_SlabsReduceT90(MyI) : pts180slim = EC2_SlabsReduceT60(MyI)
                End If
                If Tmin < 60 And Tmin >= 30 Then
                    xmax = 60 : xmin = 30 : pts120SLIM = EC2_SlabsReduceT60(MyI) : pts180slim = EC2_SlabsReduceT30(MyI)
                End If
                opt = 0
                ' The Boolean results are ignored here, so ymax or ymin stays 0 when a lookup
                ' fails. opt is reset to 0 before each call so both lookups are made with the same
                ' mode value.
                Find_VALatX(pts120SLIM, deltaH, ymax, opt)
                opt = 0
                Find_VALatX(pts180slim, deltaH, ymin, opt)
                ' Tmin goes to Find_VALinBetweenX with the two bracket times and their curve
                ' values, and its result becomes the thickness loss.
                ytem = Find_VALinBetweenX(Tmin, xmax, ymax, xmin, ymin)
                deltaH = ytem
            End If
            Return deltaH
        End Function

        Function EC2_SlabsReduceT240(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of Dpoint)
            ' The 240 curve has 12 points in increasing X, with X and Y scaled by the same Fact.
            ' Under FPS the last X, 300·0.03937 = 11.811, equals the FPS cap on the lookup value.
            ' Other systems use 0.01·ConvDX.
            Dim pts As New List(Of Dpoint)
            Dim Fact As Double = 0.01
            If MyI.UnitSystem = UnitSystemEnum.FPS Then
                Fact = 0.03937007874015748
            Else
                Fact = Fact * MyI.ConvDX
            End If
            pts.Add(New Dpoint With {.X = 49.96985563372961 * Fact, .Y = 33.075170842824605 * Fact})
            pts.Add(New Dpoint With {.X = 68.73494637866669 * Fact, .Y = 33.712984054669704 * Fact})
            pts.Add(New Dpoint With {.X = 89.42630667660588 * Fact, .Y = 36.35535307517085 * Fact})
            pts.Add(New Dpoint With {.X = 101.88914594922086 * Fact, .Y = 40 * Fact})
            pts.Add(New Dpoint With {.X = 115.12757155203393 * Fact, .Y = 44.100227790432804 * Fact})
            pts.Add(New Dpoint With {.X = 131.89556090795423 * Fact, .Y = 47.5626423690205 * Fact})
            pts.Add(New Dpoint With {.X = 149.85031762955396 * Fact, .Y = 50.11389521640091 * Fact})
            pts.Add(New Dpoint With {.X = 178.74614285756712 * Fact, .Y = 53.39407744874715 * Fact})
            pts.Add(New Dpoint With {.X = 195.54086120820995 * Fact, .Y = 55.03416856492028 * Fact})
            pts.Add(New Dpoint With {.X = 206.87440045379896 * Fact, .Y = 55.67198177676538 * Fact})
            pts.Add(New Dpoint With {.X = 249.89516294292173 * Fact, .Y = 55.94533029612756 * Fact})
            pts.Add(New Dpoint With {.X = 300 * Fact, .Y = 55.76309794988611 * Fact})
            Return pts
        End Function
        Function EC2_SlabsReduceT180(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of Dpoint)
            ' The 180 curve has 11 points in increasing X, scaled the same way as the 240 curve.
            Dim pts As New List(Of Dpoint)
            Dim Fact As Double = 0.01
            If MyI.UnitSystem = UnitSystemEnum.FPS Then
                Fact = 0.03937007874015748
            Else
                Fact = Fact * MyI.ConvDX
            End If
            pts.Add(New Dpoint With {.X = 50.59030915312486 * Fact, .Y = 19.461211429925797 * Fact})
            pts.Add(New Dpoint With {.X = 96.547321018561 * Fact, .Y = 33.46319640926126 * Fact})
            pts.Add(New Dpoint With {.X = 100.43847304723954 * Fact, .Y = 35.0092286725821 * Fact})
            pts.Add(New Dpoint With {.X = 108.23322025863985 * Fact, .Y = 36.827114225191465 * Fact})
            pts.Add(New Dpoint With {.X = 126.95305672004383 * Fact, .Y = 39.9158605774216 * Fact})
            pts.Add(New Dpoint With {.X = 139.43798420904497 * Fact, .Y = 41.4592857037048 * Fact})
            pts.Add(New Dpoint With {.X = 160.11895062734234 * Fact, .Y = 43.72832447005495 * Fact})
            pts.Add(New Dpoint With {.X = 177.29228080050956 * Fact, .Y = 45.179314737730905 * Fact})
            pts.Add(New Dpoint With {.X = 184.7106226021005 * Fact, .Y = 45.54111425481802 * Fact})
            pts.Add(New Dpoint With {.X = 217.91117958137676 * Fact, .Y = 45.80407957693276 * Fact})
            pts.Add(New Dpoint With {.X = 300 * Fact, .Y = 46.23449420060142 * Fact})
            Return pts
        End Function
        Function EC2_SlabsReduceT120(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of Dpoint)
            ' The 120 curve has 10 points in increasing X, with Fact chosen as for the other
            ' curves.
            Dim pts As New List(Of Dpoint)
            Dim Fact As Double = 0.01
            If MyI.UnitSystem = UnitSystemEnum.FPS Then
                Fact = 0.03937007874015748
            Else
                Fact = Fact * MyI.ConvDX
            End If
            pts.Add(New Dpoint With {.X = 50.25567718903224 * Fact, .Y = 13.727524553009317 * Fact})
            pts.Add(New Dpoint With {.X = 65.43143673989363 * Fact, .Y = 19.729746544802765 * Fact})
            pts.Add(New Dpoint With {.X = 82.95273082791414 * Fact, .Y = 25.549231931503385 * Fact})
            pts.Add(New Dpoint With {.X = 100.88775978787385 * Fact, .Y = 29.00226643162931 * Fact})
            pts.Add(New Dpoint With {.X = 121.95135319300218 * Fact, .Y = 32.09030174648555 * Fact})
            pts.Add(New Dpoint With {.X = 140.2921178544447 * Fact, .Y = 33.99600041477181 * Fact})
            pts.Add(New Dpoint With {.X = 156.30156872620617 * Fact, .Y = 34.62823114639963 * Fact})
            pts.Add(New Dpoint With {.X = 201.22091042410415 * Fact, .Y = 34.88764128164486 * Fact})
            pts.Add(New Dpoint With {.X = 250.04562489815868 * Fact, .Y = 35.23687913845972 * Fact})
            pts.Add(New Dpoint With {.X = 300 * Fact, .Y = 35.40409142755566 * Fact})
            Return pts
        End Function
        Function EC2_SlabsReduceT90(ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of Dpoint)
            ' The 90 curve has 12 points in increasing X. Its Y values level off and dip slightly
            ' near the middle, so the curve is not strictly increasing.
            Dim pts As New List(Of Dpoint)
            Dim Fact As Double = 0.01
            If MyI.UnitSystem = UnitSystemEnum.FPS Then
                Fact = 0.03937007874015748
            Else
                Fact = Fact * MyI.ConvDX
            End If
            pts.Add(New Dpoint With {.X = 50.27167552994504 * Fact, .Y = 12.089294443539188 * Fact})
            pts.Add(New Dpoint With {.X = 65.83806123809384 * Fact, .Y = 18.09139792910365 * Fact})
            pts.Add(New Dpoint With {.X = 72.84711215133245 * Fact, .Y = 20.364584413468236 * Fact})
            pts.Add(New Dpoint With {.X = 84.1530507947324 * Fact, .Y = 22.636467329313987 * Fact})
            pts.Add(New Dpoint With {.X = 100.53712948286844 * Fact, .Y = 24.906809664182973 * Fact})
            pts.Add(New Dpoint With {.X = 115.3640363221592 * Fact, .Y = 26.631549320811175 * Fact})
            pts.Add(New Dpoint With {.X = 135.27263839305556 * Fact, .Y = 27.990697261024785 * Fact})
            pts.Add(New Dpoint With {.X = 144.25704001066558 * Fact, .Y = 27.987971617758156 * Fact})
            pts.Add(New Dpoint With {.X = 180.58527263839304 * Fact, .Y = 27.97695053846268 * Fact})
            pts.Add(New Dpoint With {.X = 219.25903980327962 * Fact, .Y = 27.783192854074386 * Fact})
            pts.Add(New Dpoint With {.X = 248.94218377353462 * Fact, .Y = 28.22925029996889 * Fact})
            pts.Add(New Dpoint With {.X = 300 * Fact, .Y = 29.12397232879553 * Fact})
            Return pts
        End Function


    End Class


End Module
