' Checks a circular column for shear under the IS456 rules and writes each step of the working to
' a MyXML_Result report. The public entry IS456_2000_Vu_CIRCOL copies the section and converts
' inputs into unit system 2 when needed. It builds capacity from a concrete share and a steel
' share: the concrete share comes from the Table 19 lookups in IS456_TcTable19_MPA and the
' per-grade routines, optionally raised for axial compression, and the steel share comes from
' IS456_Vs_COL. It then checks that capacity against the Table 20 ceiling, the required and
' minimum steel strength, spacing limits, spiral volume ratio and minimum area, returning zero
' capacity and clearing V_RebarIsGood when any of these fails. Results go back through the ByRef
' flags, OUTtext and Smax1, converted back into the caller's units.
Option Explicit On
Imports HelixPile.MOD_RebarSection
Imports HelixPile.MOD_RebarArrangement
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.ModMain
Imports System.Math

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver

        '===============================> Shear Design <===========================
        Public Function IS456_2000_Vu_CIRCOL(ByRef SL As ConcreteSection, ByVal Mu As Double, ByVal Vu As Double, ByRef IsSpiral As Boolean, _
                                                 ByRef V_RebarIsGood As Boolean, ByRef OUTtext As String, ByVal MyU As Integer, _
                                                 ByRef Smax1 As Double, ByRef MeetsSmax As Boolean, ByRef CC As ConcreteCode, _
                                                 ByVal Nu As Double, ByRef OptionIncludeAxial As Boolean, ByRef MyXML As MyXML_Result, _
                                                 ByRef MyI As ProjectInformation) As Double

            ' lv holds the stirrup or spiral spacing taken from SL.Sv, and it is scaled as a
            ' length alongside the other inputs.
            Dim lv As Double = SL.Sv, Dy As Double
            Dim SectC As ConcreteSection, Ag As Double, Av As Double, fv As Double, GammaS As Double, fy As Double
            Dim VRebarPerStrength As Double, Smax As Double, DD As Double, MyUnit As UnitConversion, Vc As Double, Tc As Double, Akappa As Double
            Dim MyI2 As ProjectInformation, AvMin As Double, TcMAX As Double, VcapExe As Double, TauMax As Double, VsReq As Double

            ' The work is done on a copy so that ModifyUnits below changes SectC only, and SL
            ' keeps the caller's units.
            SectC = New ConcreteSection(0) : SL.Copy(SectC)

            ' Two legs of the shear bar are counted, so Av is twice the area of the bar SL.Rv.
            Av = 2 * SL.Rv.Ast
            Ag = SectC.A

            ' Inputs arrive in system MyU and are converted into system 2, which the fixed limits
            ' below (30 cm, 7.5 cm) and MyI2 assume. MyUnit is only set inside this branch, so the
            ' back-conversion at the end uses the same MyU <> 2 test.
            If MyU <> 2 Then : MyUnit = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(1))
                SectC.ModifyUnits(MyUnit, False) : Vu *= MyUnit.F : Nu *= MyUnit.F : Mu *= MyUnit.M : lv *= MyUnit.Dx : Av *= MyUnit.A : Ag *= MyUnit.A
            End If

            fv = CC.Fv : GammaS = 0.87 : fy = SectC.Fy

            MyXML.Add_TwoParameterMultiply("Shear steel provided A", "vs", "2", "", SL.Rv.Name, "", Round(Av, 4), "cm2")
            MyXML.Add_SimpleEqual(GREEK_PHI, "v", Round(fv, 3), "")

            ' The gross area is capped at the full circle of diameter H; for example, H = 50
            ' allows at most 1963.5.
            Ag = Min(Ag, PI * SectC.H ^ 2 / 4)
            ' Depth is the diameter less cover on both sides; for example, H = 50 and C = 6 give
            ' 38, which the next line raises to the floor of 0.8 × 50 = 40.
            Dy = SectC.H - 2 * SectC.RStop(0).C
            MyXML.Add_TwoParameterSubtract("Shear depth d", "v", "D", "", "2C", "", Round(Dy, 3), " cm")

            Dy = Max(Dy, 0.8 * SectC.H)
            MyXML.Add_TwoParameterMaxComma("Shear depth d", "v", "d", "", "0.8 D", "", Round(Dy, 3), "cm")


            SectC.Return_ACI_pw(Dy)
            ' Akappa is the circle on the effective depth and serves as the b·d area for the steel
            ' percentage. With d = 40 it is 1256.6, so 25.13 of longitudinal bars gives a ratio of
            ' 0.02, which is looked up as 2.0 percent.
            Akappa = PI * Dy ^ 2 / 4
            MyXML.Add_SimpleEqual("Circular shear area A", "vc", Round(Akappa, 2), "cm2")

            ' MyI2 is a fresh ProjectInformation reset for system 2, matching the converted
            ' values. Its ConvFY turns stress times area into the reported force, and its rounding
            ' and unit text format the report lines.
            MyI2 = New ProjectInformation : ResetProjectInfo(MyI2, 2)
            Dim rho_Multip As Double = SectC.ReturnTotalLongBarArea / Akappa
            Tc = IS456_TcTable19_MPA(rho_Multip, SectC.Fc)
            MyXML.Add_SimpleEqual(GREEK_TAU, "c", Round(Tc, 3), "MPa from Table 19")
            ' The axial increase applies only when the option is on and Nu is positive; zero or
            ' tensile axial load leaves Tc at its table value.
            If OptionIncludeAxial Then : If Nu > 0 Then
                    Dim Delta As Double = IS456_ShearIncreaseAxial(Nu, Ag, SectC.Fc, MyI2)
                    MyXML.Add_SimpleEqual(GREEK_DELTA, "", Round(Delta, 3), " adjustment to shear strenth for axial compression 40.2.2")
                    Tc *= Delta
                    MyXML.Add_TwoParameterMultiply(GREEK_TAU, "c", GREEK_DELTA, "", GREEK_TAU, "c", Round(Tc, 3), "MPa")
                End If
            End If
            ' Concrete shear strength uses the capped gross area, not Akappa.
            Vc = Tc * Ag * MyI2.ConvFY

            MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "c", Round(fv, 3), "", Round(Tc, 3), "", Round(Vc, 3), " kN")

            ' IsSpiral is passed into a Double parameter, where False becomes 0 and selects the
            ' tie formula. GammaS of 0.87 scales the steel share.
            VRebarPerStrength = GammaS * IS456_Vs_COL(lv, Av, fy, Dy, IsSpiral, MyXML, MyI2)

            MyXML.Add_TwoParameterMultiply(GREEK_PHI + "V", "s", Round(GammaS, 3), "", "V", "s", Round(VRebarPerStrength, MyI2.RoundF), MyI2.UnitF)


            TauMax = IS456_TcMaxMPa(SectC.Fc)

            MyXML.Add_SimpleEqual(GREEK_TAU, "c.max", Round(TauMax, 3), " MPa max. shear stress from Table 20")
            TcMAX = TauMax * Ag * MyI2.ConvFY

            MyXML.Add_TwoParameterMultiply("V", "max", GREEK_TAU, "c.max", "A", "g", Round(TcMAX, MyI2.RoundF), MyI2.UnitF + " max permitted shear strength")

            VcapExe = VRebarPerStrength + Vc
            MyXML.Add_TwoParameterAdd("V", "u.cap", "V", "s", "V", "c", Round(VcapExe, 3), "kN")

            ' The ceiling check uses the provided capacity, so an over-reinforced section fails
            ' here before the applied shear is even compared.
            If VcapExe > TcMAX Then
                V_RebarIsGood = False : MyXML.Add_SimpleEqual("Provided strength steel " & GREEK_PHI & "V", "s", Round(VRebarPerStrength, 3), "kN exceeds maximum permitted.")
                MyXML.Add_SimpleText("Shear capacity strength set to zero.") : OUTtext += "Shear reinf greater than upper limit" & vbNewLine : VcapExe = 0

            Else
                'Check min required strength
                If Abs(Vu) > Vc Then
                    MyXML.Add_SimpleText("Applied shear force Vu=" & Round(Vu, 3) & "kN exceeds concrete strength Vc")
                End If
                ' Abs makes the sign of Vu irrelevant. The difference is negative when concrete
                ' alone carries the load, and then the minimum from IS456_MinVsReq governs.
                VsReq = Abs(Vu) - Vc
                MyXML.Add_TwoParameterSubtract("Required reinforcement strength V", "s.req1", "V", "u", GREEK_PHI + "V", "c", Round(VsReq, 3), "kN")
                VsReq = Max(VsReq, IS456_MinVsReq(Ag, fy, MyI2, MyXML, lv))
                MyXML.Add_TwoParameterMaxComma("V", "s.req", "V", "s.req1", "V", "s.min", Round(VsReq, 3), "kN")

                ' When the steel share falls short of the larger of demand and minimum, capacity
                ' is zero and every spacing and detailing check is skipped.
                If VRebarPerStrength < VsReq Then
                    V_RebarIsGood = False
                    MyXML.Add_TwoParameterAdd(GREEK_PHI + "V", "n", "V", "s", "V", "c", Round(VcapExe, 3), "kN")
                    MyXML.Add_SimpleText("Steel shear strength does not meet min. required. Capacity set to zero")
                    VcapExe = 0
                Else
                    If VsReq > 0 Then
                        ' The spacing limit is the least of 0.75d, 30 and 16 times the diameter of
                        ' the first longitudinal layer's bar. For example, d = 40 gives 30, and a
                        ' 1.6 bar lowers it to 25.6.
                        Smax = Min(0.75 * Dy, 30)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.75 d", "", "30 cm", "", Round(Smax, 3), "cm")
                        DD = 16 * SectC.RStop(0).R.D
                        Smax = Min(Smax, DD)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "S", "max", "16 min bar size", "", Round(Smax, 3), "cm")
                    End If
                    If IsSpiral Then
                        ' The spiral checks use the core diameter without the 0.8H floor. Ds
                        ' subtracts one spiral bar diameter recovered from its area, since Av / 2
                        ' is one leg and sqrt(4A/π) is its diameter.
                        Dy = SectC.H - 2 * SectC.RStop(0).C
                        Dim Ds = (Dy - Sqrt(Av / 2 * 4 / PI))
                        Dim rho_s As Double = SpiralVolumetricRatio(Ds, Dy, Av * 0.5, lv)
                        ' When the required steel exceeds half the room left between Vc and the
                        ' Table 20 ceiling, spiral pitch is further limited to 7.5.
                        If VsReq > 0.5 * (TcMAX - Vc) Then
                            MyXML.Add_SimpleText("Increased shear strength required from spiral shear reinf. max spacing min 75mm")
                            Smax = Min(Smax, 7.5) : MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "S", "max", "7.5 cm", "", Round(Smax, 3), "cm")
                        End If
                        ' The minimum ratio compares the gross area with the core circle π·Dy²/4.
                        Dim SmaxVal As Double = IS456_2000_MinSpiralVolumeRatioUSunits(Ag, PI * Dy ^ 2 / 4, SectC.Fc, SectC.Fy)
                        MyXML.Add_SimpleEqual("p", "s.min", Round(SmaxVal, 5), " min spiral volumetric ratio 39.4.1")
                        ' Failing the volume ratio jumps straight to EE, so the spacing and
                        ' minimum area checks are skipped and MeetsSmax keeps whatever value the
                        ' caller passed in.
                        If rho_s < SmaxVal Then : V_RebarIsGood = False
                            MyXML.Add_SimpleText("Volumetric spiral ratio does not meet min requirements. Capacity set to zero.")
                            VcapExe = 0 : GoTo EE
                        End If
                    End If
                    ' MeetsSmax is only written on this failure path and is never set True here.
                    If lv > Smax Then : V_RebarIsGood = False
                        MeetsSmax = False : VcapExe = 0 : OUTtext += "Shear reinf. spacing greater than d/2." & vbNewLine
                        MyXML.Add_SimpleText("Shear spacing is greater than 0.75d or 30 cm, does not meet IS456 requirements.")
                        MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                    Else

                        ' Minimum area is checked against the two-leg Av in the converted units.
                        AvMin = IS456_MinAsReq(Ag, lv, fy, MyI2, MyXML)
                        If Av < AvMin Then : V_RebarIsGood = False
                            MyXML.Add_SimpleText("Shear reinforcement does not meet minimum area requirements. Capacity set to zero.")
                            OUTtext = "Shear reinf. does not meet min. area requirements" & vbNewLine : V_RebarIsGood = False : VcapExe = 0
                        Else
                            ' This is the only branch that returns a non-zero capacity.
                            V_RebarIsGood = True : VcapExe = VRebarPerStrength + Vc
                            MyXML.Add_TwoParameterAdd(GREEK_PHI + "V", "n", "V", "s", "V", "c", Round(VcapExe, 3), "k")
                        End If
                    End If
                End If
            End If
EE:
            ' Smax1 reports the last spacing limit even when a check failed, and it is converted
            ' back to the caller's length unit below.
            Smax1 = Smax

            ' Capacity and spacing are divided by the same factors used on entry, which returns
            ' them in system MyU.
            If MyU <> 2 Then : VcapExe *= 1 / MyUnit.F
                Smax1 = Smax1 * (1 / MyUnit.Dx)
                MyXML.Add_SimpleEqual("Max. shear reinforcement spacing S", "max", Round(Smax1, MyI.RoundDX), MyI.UnitD)
                MyXML.Add_SimpleEqual(GREEK_PHI + "V", "n", Round(VcapExe, 3), MyI.UnitF)
            End If
            Return VcapExe

        End Function

        ''' <summary>
        ''' Computes steel shear strength for ties or spirals. Ties give Av·Fy·d/S, and spirals
        ''' multiply this by sin θ + cos θ, where θ = atan(0.5·S/d). For S = 10 and d = 40, θ is
        ''' about 7.1 degrees and the factor is about 1.116. S must be non-zero.
        ''' </summary>
        Private Function IS456_Vs_COL(ByRef S As Double, ByRef Av As Double, ByRef Fy As Double, ByRef d As Double, ByRef IsSpiral As Double,
                                 ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim theta1 As Double, fv As Double
            If IsSpiral = 0 Then
                fv = Av * Fy * d / S * MyI.ConvFY
                MyXML.Add_FractionTwoByOne("V", "s", "d A", "v", "", "F", "yv", "", "S", "", "", Round(fv, MyI.RoundF), MyI.UnitF & " (non spiral reinforcement 40.4.c)")
            Else
                theta1 = Atan(0.5 * S / d)
                MyXML.Add_TwoParameterFraction("Spiral reinfocement step v", "", "0.5 S", "v", "d", "", Round(0.5 * S / d), " ")
                MyXML.Add_SimpleEqual(GREEK_THETA, "", "atan(v)", Round(theta1 * 180 / PI, 3) & " degrees")
                fv = Av * Fy * (Sin(theta1) + Cos(theta1)) * d / S * MyI.ConvFY
                MyXML.Add_FractionTwoByOne("V", "s", "d A", "v.st", "", "F", "yv", "", "S", "v", "", Round(fv, MyI.RoundF), MyI.UnitF & " (spiral reinforcement 40.4.c)")
            End If
            IS456_Vs_COL = fv
        End Function
        ''' <summary>
        ''' Minimum steel strength is the minimum area from IS456_MinAsReq times Fy and ConvFY, so
        ''' this call also writes the minimum area lines to the report.
        ''' </summary>
        Private Function IS456_MinVsReq(ByRef Ag As Double, ByRef Fy As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef Sv As Double) As Double

            Dim vs As Double = IS456_MinAsReq(Ag, Sv, Fy, MyI, MyXML) * Fy * MyI.ConvFY
            MyXML.Add_TwoParameterMultiply("V", "s.min", "A", "sv.min", "f", "y", Round(vs, MyI.RoundF), MyI.UnitF)
            Return vs

        End Function
        ''' <summary>
        ''' Gives the minimum shear steel area. Ag / Sv acts as an equivalent width b, and
        ''' 0.4·b·Sv/(0.87·fy) reduces to 0.4·Ag/(0.87·fy) because Sv cancels. Here fy is the value
        ''' Return_FcMPA gives for Fy.
        ''' </summary>
        Public Function IS456_MinAsReq(ByRef Ag As Double, ByRef Sv As Double, ByRef Fy As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double

            Dim avmin As Double
            Dim bv As Double
            avmin = Ag / Sv
            MyXML.Add_FractionSimple("b", "eq", "", "A", "vc", "", "", "s", "v", "", "", Round(avmin, MyI.RoundDX), MyI.UnitD)
            bv = Return_FcMPA(Fy, MyI)
            IS456_MinAsReq = 0.4 * avmin * Sv / (0.87 * bv)
            MyXML.Add_FractionSimple("A", "sv.min", "", "0.4 b s", "v", "", "", "0.87 f", "y.MPa", "", "",
                                     Round(IS456_MinAsReq, MyI.RoundA), MyI.UnitA & " section 26.5.1.6")

        End Function


        ''' <summary>
        ''' Gives the minimum spiral volume ratio 0.36·(Ag/Ac − 1)·fc/fy, with fy capped at 415. For
        ''' example, Ag/Ac = 1.44, fc = 25 and fy = 500 give 0.36 × 0.44 × 25 / 415 ≈ 0.0095. Ac
        ''' must be non-zero.
        ''' </summary>
        Public Function IS456_2000_MinSpiralVolumeRatioUSunits(ByRef Ag As Double, ByRef Ac As Double, ByRef fcMPa As Double, ByRef FyMPa As Double) As Double
            IS456_2000_MinSpiralVolumeRatioUSunits = 0.36 * (Ag / Ac - 1) * fcMPa / Min(FyMPa, 415)
        End Function


        ''' <summary>
        ''' Gives the slab depth factor: 1.3 at or below 150 mm and 1.0 at or above 300 mm. Between
        ''' these, Find_VALatX reads it from a table keyed in 25 mm steps that falls by 0.05 per
        ''' step.
        ''' </summary>
        Public Function IS456_SlabShearKc(ByRef SlabThickmm As Double) As Double
            Dim Ks1 As Double()
            Dim Ds1 As Double()
            Dim dbears As Double
            If SlabThickmm >= 300 Then : IS456_SlabShearKc = 1.0
            ElseIf SlabThickmm <= 150 Then : IS456_SlabShearKc = 1.3
            Else
                ReDim Ks1(5) : ReDim Ds1(5)
                Ks1 = {150, 175, 200, 225, 250, 275, 300}
                Ds1 = {1.3, 1.25, 1.2, 1.15, 1.1, 1.05, 1.0}
                Find_VALatX(Ks1, Ds1, SlabThickmm, dbears, 0)
                IS456_SlabShearKc = dbears
            End If
        End Function
        ''' <summary>
        ''' Gives the Table 20 ceiling stress: 2.5 up to grade 15 and 4.0 from grade 40, otherwise
        ''' Find_VALatX over the grade table.
        ''' </summary>
        Private Function IS456_TcMaxMPa(ByRef FcMPA As Double) As Double
            'IS456:2000 CLAUSE 40.2.3
            Dim Fcs As Double() : Dim Tcs As Double() : Dim TCBEARS As Double
            If FcMPA <= 15 Then
                Return 2.5
            ElseIf FcMPA >= 40 Then
                Return 4.0
            Else
                Fcs = {15, 20, 25, 30, 35, 40}
                Tcs = {2.5, 2.8, 3.1, 3.5, 3.7, 4.0}
                Find_VALatX(Fcs, Tcs, FcMPA, TCBEARS, 0)
                IS456_TcMaxMPa = TCBEARS
            End If
        End Function
        'Tables to find shear strength Vc
        Public Function IS456_TcTable19_MPA(ByRef AsDividedBd As Double, ByRef FcMPA As Double) As Double
            ' The ratio is turned into a percentage because the grade tables are keyed by
            ' 100·As/(b·d). Grades at or below 15 and at or above 40 use a single table. Between
            ' these, the two bracketing grade tables are evaluated and passed with FcMPA to
            ' Find_VALinBetweenX; for example, fc = 27 uses the 25 and 30 tables. The seven
            ' branches together cover every fc.
            Dim RhoMultip As Double = (100 * AsDividedBd)
            If FcMPA <= 15 Then
                IS456_TcTable19_MPA = IS456_TcM15(RhoMultip, FcMPA)
            ElseIf FcMPA >= 40 Then
                IS456_TcTable19_MPA = IS456_TcM40(RhoMultip, FcMPA)
            ElseIf FcMPA >= 20 And FcMPA <= 25 Then
                IS456_TcTable19_MPA = Find_VALinBetweenX(FcMPA, 20, IS456_TcM20(RhoMultip, FcMPA), 25, IS456_TcM25(RhoMultip, FcMPA))
            ElseIf FcMPA > 25 And FcMPA <= 30 Then
                IS456_TcTable19_MPA = Find_VALinBetweenX(FcMPA, 25, IS456_TcM25(RhoMultip, FcMPA), 30, IS456_TcM30(RhoMultip, FcMPA))
            ElseIf FcMPA > 30 And FcMPA <= 35 Then
                IS456_TcTable19_MPA = Find_VALinBetweenX(FcMPA, 30, IS456_TcM30(RhoMultip, FcMPA), 35, IS456_TcM35(RhoMultip, FcMPA))
            ElseIf FcMPA > 35 And FcMPA <= 40 Then
                IS456_TcTable19_MPA = Find_VALinBetweenX(FcMPA, 35, IS456_TcM35(RhoMultip, FcMPA), 40, IS456_TcM40(RhoMultip, FcMPA))
            ElseIf FcMPA > 15 And FcMPA < 20 Then
                IS456_TcTable19_MPA = Find_VALinBetweenX(FcMPA, 15, IS456_TcM15(RhoMultip, FcMPA), 20, IS456_TcM20(RhoMultip, FcMPA))
            End If
        End Function

        ''' <summary>
        ''' Each grade table maps the steel percentage to τc. Values at or below 0.15 take the first
        ''' entry and values at or above 3.0 take the last, so 0.1 percent in grade 15 gives 0.28.
        ''' In between, Find_VALatX reads the table.
        ''' </summary>
        Private Function IS456_TcM15(ByRef AsDividedBd100 As Double, ByRef FcMPA As Double) As Double
            Dim Ks As Double()
            Dim Ds As Double() : Dim dbears As Double
            Ks = {0.15, 0.25, 0.5, 0.75, 1.0, 1.25, 1.5, 1.75, 2.0, 2.25, 2.5, 2.75, 3.0}
            Ds = {0.28, 0.35, 0.46, 0.54, 0.6, 0.64, 0.68, 0.71, 0.71, 0.71, 0.71, 0.71, 0.71}
            If AsDividedBd100 <= Ks(0) Then : IS456_TcM15 = Ds(0)
            ElseIf AsDividedBd100 >= Ks(12) Then : IS456_TcM15 = Ds(12)
            Else : Find_VALatX(Ks, Ds, AsDividedBd100, dbears, 0)
                IS456_TcM15 = dbears
            End If
        End Function
        ''' <summary>
        ''' Uses the same clamping as the grade 15 table; 0.1 percent returns 0.28 and 3.5 percent
        ''' returns 0.821.
        ''' </summary>
        Private Function IS456_TcM20(ByRef AsDividedBd100 As Double, ByRef FcMPA As Double) As Double
            Dim Ks As Double()
            Dim Ds As Double() : Dim dbears As Double
            Ks = {0.15, 0.25, 0.5, 0.75, 1.0, 1.25, 1.5, 1.75, 2.0, 2.25, 2.5, 2.75, 3.0}
            Ds = {0.28, 0.36, 0.48, 0.56, 0.62, 0.67, 0.72, 0.75, 0.79, 0.81, 0.82, 0.82, 0.821}
            If AsDividedBd100 <= Ks(0) Then : IS456_TcM20 = Ds(0)
            ElseIf AsDividedBd100 >= Ks(12) Then : IS456_TcM20 = Ds(12)
            Else : Find_VALatX(Ks, Ds, AsDividedBd100, dbears, 0) : IS456_TcM20 = dbears : End If
        End Function
        ''' <summary>
        ''' Uses the same clamping as the grade 15 table; 0.1 percent returns 0.29 and 3.5 percent
        ''' returns 0.92.
        ''' </summary>
        Private Function IS456_TcM25(ByRef AsDividedBd100 As Double, ByRef FcMPA As Double) As Double
            Dim Ks As Double()
            Dim Ds As Double() : Dim dbears As Double
            Ks = {0.15, 0.25, 0.5, 0.75, 1.0, 1.25, 1.5, 1.75, 2.0, 2.25, 2.5, 2.75, 3.0}
            Ds = {0.29, 0.36, 0.49, 0.57, 0.64, 0.7, 0.74, 0.78, 0.82, 0.85, 0.88, 0.9, 0.92}
            If AsDividedBd100 <= Ks(0) Then : IS456_TcM25 = Ds(0)
            ElseIf AsDividedBd100 >= Ks(12) Then : IS456_TcM25 = Ds(12)
            Else : Find_VALatX(Ks, Ds, AsDividedBd100, dbears, 0) : IS456_TcM25 = dbears : End If
        End Function
        ''' <summary>
        ''' Uses the same clamping as the grade 15 table; 0.1 percent returns 0.29 and 3.5 percent
        ''' returns 0.96.
        ''' </summary>
        Private Function IS456_TcM30(ByRef AsDividedBd100 As Double, ByRef FcMPA As Double) As Double
            Dim Ks As Double()
            Dim Ds As Double() : Dim dbears As Double
            Ks = {0.15, 0.25, 0.5, 0.75, 1.0, 1.25, 1.5, 1.75, 2.0, 2.25, 2.5, 2.75, 3.0}
            Ds = {0.29, 0.37, 0.5, 0.59, 0.66, 0.71, 0.76, 0.8, 0.84, 0.88, 0.91, 0.94, 0.96}
            If AsDividedBd100 <= Ks(0) Then : IS456_TcM30 = Ds(0)
            ElseIf AsDividedBd100 >= Ks(12) Then : IS456_TcM30 = Ds(12)
            Else : Find_VALatX(Ks, Ds, AsDividedBd100, dbears, 0) : IS456_TcM30 = dbears : End If
        End Function
        ''' <summary>
        ''' Uses the same clamping as the grade 15 table; 0.1 percent returns 0.29 and 3.5 percent
        ''' returns 0.99.
        ''' </summary>
        Private Function IS456_TcM35(ByRef AsDividedBd100 As Double, ByRef FcMPA As Double) As Double
            Dim Ks As Double()
            Dim Ds As Double() : Dim dbears As Double
            Ks = {0.15, 0.25, 0.5, 0.75, 1.0, 1.25, 1.5, 1.75, 2.0, 2.25, 2.5, 2.75, 3.0}
            Ds = {0.29, 0.37, 0.5, 0.59, 0.67, 0.73, 0.78, 0.82, 0.86, 0.9, 0.93, 0.96, 0.99}
            If AsDividedBd100 <= Ks(0) Then : IS456_TcM35 = Ds(0)
            ElseIf AsDividedBd100 >= Ks(12) Then : IS456_TcM35 = Ds(12)
            Else : Find_VALatX(Ks, Ds, AsDividedBd100, dbears, 0) : IS456_TcM35 = dbears : End If
        End Function

    End Class

End Module
