' Computes factored shear capacities of concrete sections under several design codes: circular
' columns under AS 3600, rectangular beams and slabs under ACI 318 (with AREMA variants),
' GFRP-reinforced sections under an LRFD approach, and CSA members. Each capacity routine takes
' the effective depth as section height minus the cover of the first top or bottom bar row. It
' then gets a concrete share and a steel share from helper routines, adds them, and applies that
' code's caps or minimum-reinforcement checks. Every intermediate value is appended to the MyXML
' result as it is produced, so the order of calls fixes the order of the printed calculation.
' Stress routines convert fc into a base unit through the UnitConvert table, work there, and scale
' the result back to the project unit system.
Option Explicit On
Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver
        ''' <summary>
        ''' Returns phi·Vc + Vs for a circular column. The concrete term comes from the AS beam
        ''' routine when GeneralType is 2, and from the AS3600-2018 routine otherwise. As_tension
        ''' starts at zero and is handed only to the 2018 routines, so the final cap by CC.Fv·Vmax
        ''' is reached only on that path when a positive tension area comes back.
        ''' </summary>
        Public Function AS_Vu_CIRCOL(ByRef CE As ConcreteSection,
                                ByVal Mu As Double, ByVal Vu As Double, ByRef IsSpiral As Boolean,
                                ByRef V_RebarIsGood As Boolean, ByRef OUTtext As String, ByVal MyU As Integer,
                                ByRef Smax1 As Double, ByRef MeetsSmax As Boolean,
                                ByRef CC As ConcreteCode, ByVal Nu As Double,
                                ByRef OptionIncludeAxial As Boolean,
                                ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double

            Dim myVc As Double, myVs As Double, Vmax As Double
            Dim Teta As Double, Asw As Double, MyU2 As Integer
            Dim OUTdwl As String, Ast As Double, Ef As Double
            Dim alfa As Double, Atop As Double, AtopABOVE As Double, Abot As Double, AboveE As Double
            Dim As_tension, dshear As Double

            ' The modulus of the first rebar steel entry is passed to both AS3600-2018 routines.
            Ef = RebarSteel(0).E
            Asw = Return_Asw(CE, OUTdwl, MyI, MyXML)

            Select Case CC.GeneralType
                Case 2
                    myVc = AS_BeamConcreteShearStrength(CE, Nu, Mu, MyXML, True, MyI, Vu)
                Case Else
                    myVc = AS3600_2018_BeamConcreteShearStrength(CE, Nu, Mu, MyXML, True, MyI, False,
                                Vu, Ef, Asw, dshear, As_tension)

            End Select

            ' Effective depth from the top bar row; for example H = 600 and cover C = 60 give
            ' AboveE = 540.
            AboveE = CE.H - CE.RStop(0).C
            alfa = CE.Sv
            Ast = AS_ReturnConcreteShearArea(CE, False, MyXML, MyI)
            Dim MyPHI_Vc = AS_Return_PHI_Vc(CC.Fv, myVc, MyXML, MyI)
            ''''calculate shear steel

            myVs = AS_Return_Shear_Reinforcement_Resistance(CE, Asw, AboveE, CC.Fv, MyXML, MyI)
            ' Uncapped sum of the steel share and the reduced concrete share; the report line
            ' below prints it under the phi·Vn label.
            AS_Vu_CIRCOL = myVs + MyPHI_Vc
            MyXML.Add_TwoParameterAdd(Mod_Math.GREEK_PHI & "V", "n.x", Mod_Math.GREEK_PHI & " V", "r.st", Mod_Math.GREEK_PHI & " V", "c",
                                    CStr(Math.Round(AS_Vu_CIRCOL, MyI.RoundF)), MyI.UnitF)
            Select Case CC.GeneralType
                Case 2
                    Vmax = AS_Maximum_Shear_Strength(CE, MyI, False)
                    MyXML.Add_TwoParameterMultiply("V", "u.max", "0.2 f", "c", "A", "vc", CStr(Math.Round(Vmax, MyI.RoundF)), " max. ult shear capacity 8.2.6")
                Case 3
                    If As_tension > 0 Then
                        Vmax = AS3600_2018_Return_VucMax(CE.Fc, MyXML, MyI, Mu, Vu, Nu, AboveE, As_tension, Ef, True) * Ast * MyI.ConvFY
                    End If
            End Select
            If As_tension > 0 Then
                ' Worked case: sum 500, Fv 0.7 and Vmax 600 give a cap of 420, so 420 is returned.
                AS_Vu_CIRCOL = Math.Min(AS_Vu_CIRCOL, CC.Fv * Vmax)
            End If
        End Function
        ''' <summary>
        ''' IsSpiral is a Double compared with False, so 0 takes the tie formula and any nonzero
        ''' value takes the spiral formula. S must be nonzero, and d must also be nonzero on the
        ''' spiral path, or the Double division yields infinity or NaN.
        ''' </summary>
        Public Function ACI_Vs_COL(ByRef S As Double, ByRef Av As Double, ByRef Fy As Double, ByRef d As Double, ByRef IsSpiral As Double, ByRef MyXML As MyXML_Result) As Double

            'calculate shear steel
            Dim Teta As Double

            If IsSpiral = False Then

                ' Tie case: Av = 0.4, Fy = 60, d = 20 and S = 6 give 0.4·60·20/6 = 80 k.
                ACI_Vs_COL = Av * Fy * d / S
                MyXML.Add_FractionTwoByOne("V", "s", "d A", "v", "", "F", "yv", "", "S", "", "", CStr(Math.Round(ACI_Vs_COL, 3)), " k (non spiral reinforcement)")
            Else
                ''ACI BOOK
                Teta = Math.Atan(0.5 * S / d)
                MyXML.Add_TwoParameterFraction("Spiral reinfocement step v", "", "0.5 S", "v", "d", "", CStr(Math.Round(0.5 * S / d)), " ")
                MyXML.Add_SimpleEqual(Mod_Math.GREEK_THETA, "", "atan(v)", CStr(Math.Round(Teta * 180 / Math.PI, 3)) & " degrees")
                ' The spiral angle adds a (sin + cos) factor. With S = 6 and d = 20, 0.5S/d =
                ' 0.15, theta ≈ 8.53°, sin + cos ≈ 1.137, and Vs ≈ 80·1.137 ≈ 91 k.
                ACI_Vs_COL = Av * Fy * (Math.Sin(Teta) + Math.Cos(Teta)) * d / S
                MyXML.Add_FractionTwoByOne("V", "s", "d A", "v.st", "", "F", "yv", "", "S", "v", "", CStr(Math.Round(ACI_Vs_COL, 3)), "k")
            End If


        End Function
        ''' <summary>
        ''' Rectangular ACI/AREMA capacity. PHI (the same variable as the declared phi, since VB
        ''' names ignore case) holds the factored concrete force returned by ACI_Return_PHI_Vc, not
        ''' a reduction factor. Only the steel share is capped, and the result drops to zero when
        ''' demand exceeds half of PHI while the stirrup area is below the minimum.
        ''' </summary>
        Public Function ACI_Vcap_Rect(ByRef CE As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result,
                                      ByRef OptLookAtBot As Boolean, ByRef MyI As ProjectInformation,
                                      ByRef MyL As BeamLoad, Optional TreatAsSlab As Boolean = False)
            Dim Vc As Double, Vs As Double, Nu As Double
            Dim OUT As String, Ast, fcp As Double, Av As Double
            Dim FC, SS, FY, Tw, AboveE, Path, pw, phi, Avmin As Double
            Dim dwl As Double, df As Double
            Dim a, jp As Double, jfc As Double, Azero As Double
            Dim EOunder As Boolean, sigcr, jd As Double
            Dim Asw As Double, Vmax As Double
            ' Half the section height is passed to the concrete stress routine as dwl.
            dwl = CE.H / 2.0#
            ' OptLookAtBot picks whether the first top or first bottom bar row sets the effective
            ' depth.
            If OptLookAtBot = False Then
                AboveE = CE.H - CE.RStop(0).C
            Else
                AboveE = CE.H - CE.RSbot(0).C
            End If
            ' The reinforcement ratio is derived by the section itself from the chosen effective
            ' depth.
            pw = CE.Return_ACI_pw(AboveE)

            SS = CE.Sv
            Av = ACI_ReturnConcreteShearArea(CE, True, MyXML, OptLookAtBot, MyI)
            Tw = CE.Tw
            Asw = Return_Asw(CE, OUT, MyI, MyXML)

            Vs = ACI_Shear_ResistanceSteel(CC.Fv, Asw, CE.Fy, SS, AboveE, MyXML, MyI)

            ' Index 27 and 30 select the AREMA minimum-area routines (the latter a 2021 form);
            ' every other code uses the ACI minimum.
            Select Case CC.Index
                Case 27
                    Avmin = AREMA_AvMin(CE.Fc, MyXML, Av, CC, CE.Sv, CE.Fy, AboveE, Tw, MyI, 0)
                Case 30
                    Avmin = AREMA_AvMin_2021(CE.Fc, MyXML, Av, CC, CE.Sv, CE.Fy, AboveE, Tw, MyI, 0)
                Case Else
                    Avmin = ACI_AvMin(CE.Fc, MyXML, Av, CC, CE.Sv, CE.Fy, AboveE, Tw, MyI)
            End Select

            ' EOunder stays False unless the section reports a positive prestress type.
            If CE.PrestressType() > 0 Then EOunder = True
            ' Both Asw and Avmin are passed so the stress routine can see whether minimum stirrups
            ' are provided.
            Vc = ACI_318_Shear_stress_vc(CE.Fc, MyXML, Asw, Avmin, MyL.P, CE.A, pw, AboveE, CC, MyI, EOunder, dwl, MyL.Mx, MyL.Vx, TreatAsSlab)
            PHI = ACI_Return_PHI_Vc(Av, CC.Fv, Vc, MyXML, MyI)

            ' The same code index picks the steel-share ceiling, and under index 30 a slab flag
            ' switches to the parallel bent-up bar limit.
            Select Case CC.Index
                Case 27
                    Vmax = AREMA_2015_MaxShearReinforcementStrength(PHI, CC.Fv, MyXML, MyI)
                Case 30
                    If TreatAsSlab = True Then
                        MyXML.Add_SimpleText("Apply requirements for max. shear per Eq. 2.52 for parallel bent up bars (slabs)")
                        Vmax = AREMA_2021_MaxShearReinforcementStrengthParallelBars(PHI, CC.Fv, MyXML, MyI)
                    Else
                        Vmax = AREMA_2021_MaxShearReinforcementStrength(PHI, CC.Fv, MyXML, MyI)
                    End If
                Case Else
                    Vmax = ACI_MaxShearReinforcementStrength(PHI, CC.Fv, MyXML, MyI)
            End Select

            ' Worked case: Vs = 150 against Vmax = 120 leaves Vs = 120, and a report line records
            ' the limit.
            If Vs > Vmax Then
                MyXML.Add_SimpleEqual("Shear strength due to steel limited by maximum permitted value V", "r.max", CStr(Math.Round(Vmax, MyI.RoundF)), MyI.UnitF)
                Vs = Math.Min(Vs, Vmax)
            End If

            ACI_Vcap_Rect = Vs + PHI
            MyXML.Add_TwoParameterAdd(Mod_Math.GREEK_PHI & "V", "n.x", Mod_Math.GREEK_PHI & " V", "r.st", Mod_Math.GREEK_PHI & " V", "c",
                                CStr(Math.Round(ACI_Vcap_Rect, MyI.RoundF)), MyI.UnitF)

            ' Absolute value makes negative shear behave like positive shear. With PHI = 40 and Vx
            ' = 25 (more than 20), a stirrup area below Avmin returns 0.
            If Math.Abs(MyL.Vx) > 0.5 * PHI Then
                If Asw < Avmin Then
                    MyXML.Add_SimpleText("Min. shear reinforcement area requirements not met. Shear capacity set to zero.")
                    ACI_Vcap_Rect = 0
                End If
            End If

        End Function
        ''' <summary>
        ''' ACI 318-19 form: the steel share is not capped by itself. Instead, the whole capacity is
        ''' limited to PHI + Vc2, where Vc2 uses a factor-8 stress on the shear area.
        ''' </summary>
        Public Function ACI_Vcap_Rect_19(ByRef CE As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result,
                                      ByRef OptLookAtBot As Boolean, ByRef MyI As ProjectInformation,
                                      ByRef MyL As BeamLoad, OptTreatAsSlab As Boolean)
            Dim Vc As Double, Vs As Double, Nu As Double
            Dim OUT As String, Ast, fcp As Double, Av As Double
            Dim FC, SS, FY, Tw, AboveE, Path, pw, phi, Avmin As Double
            Dim dwl As Double, df As Double
            Dim a, jp As Double, jfc As Double, Azero As Double
            Dim EOunder As Boolean, sigcr, jd As Double
            Dim Asw As Double
            If OptLookAtBot = False Then
                AboveE = CE.H - CE.RStop(0).C
            Else
                AboveE = CE.H - CE.RSbot(0).C
            End If
            pw = CE.Return_ACI_pw(AboveE)

            SS = CE.Sv
            Av = ACI_ReturnConcreteShearArea(CE, True, MyXML, OptLookAtBot, MyI)
            Tw = CE.Tw
            Asw = Return_Asw(CE, OUT, MyI, MyXML)

            Dim myV_rs = ACI_Shear_ResistanceSteel(CC.Fv, Asw, CE.Fy, SS, AboveE, MyXML, MyI)

            ' Avmin is reset to zero so that slab sections pass a zero minimum into the concrete
            ' stress routine.
            Avmin = 0
            If OptTreatAsSlab = False Then
                Avmin = ACI_AvMin(CE.Fc, MyXML, Av, CC, CE.Sv, CE.Fy, AboveE, Tw, MyI)
            Else
                MyXML.Add_SimpleText("Section treated as slab, min shear reinforcement not required.")
            End If

            dwl = CE.H / 2
            If CE.PrestressType() > 0 Then EOunder = True
            Dim Vc1 As Double = ACI_318_Shear_stress_vc(CE.Fc, MyXML, Asw, Avmin, MyL.P, CE.A, pw, AboveE, CC, MyI, EOunder, dwl, MyL.Mx, MyL.Vx, OptTreatAsSlab)
            PHI = ACI_Return_PHI_Vc(Av, CC.Fv, Vc1, MyXML, MyI)
            '   ACI 318-19 section 22.5
            Dim Vc2_fc As Double = ACI_318_Shear_stress_vc_times_Factor(CE.Fc, MyXML, MyI, 8, "2")
            ' Vc2 is already reduced by CC.Fv and scaled by MyI.ConvFY, so it is a factored force
            ' in project units.
            Dim Vc2 = Av * Vc2_fc * CC.Fv * MyI.ConvFY
            MyXML.Add_TwoParameterMultiply("V", "c2", Mod_Math.GREEK_PHI & "A", "c", "f", "vc2",
                    CStr(Math.Round(Vc2, 2)), MyI.UnitF)

            ' The upper limit sums the reduced concrete share PHI and the already factored Vc2.
            Dim v_max_shear = PHI + Vc2
            MyXML.Add_TwoParameterAdd("V", "u.max", Mod_Math.GREEK_PHI & "V", "c", "V", "c2",
                                   CStr(Math.Round(v_max_shear, MyI.RoundF + 1)), MyI.UnitF)

            ACI_Vcap_Rect_19 = myV_rs + PHI
            MyXML.Add_TwoParameterAdd(Mod_Math.GREEK_PHI & "V", "n.x", Mod_Math.GREEK_PHI & " V", "r.st", Mod_Math.GREEK_PHI & " V", "c",
                                    CStr(Math.Round(ACI_Vcap_Rect_19, MyI.RoundF)), MyI.UnitF)

            ' Worked case: PHI = 50 and Vc2 = 200 give a ceiling of 250, so a steel share of 300
            ' (sum 350) returns 250.
            If ACI_Vcap_Rect_19 > v_max_shear Then

                MyXML.Add_SimpleEqual("Shear strength limited by maximum permitted value V", "u.max", CStr(Math.Round(v_max_shear, MyI.RoundF)), MyI.UnitF)

                ACI_Vcap_Rect_19 = v_max_shear
            End If

        End Function
        ''' <summary>
        ''' Slab capacity uses the 2011 concrete stress, which depends only on fc, and counts steel
        ''' only when both bar spacings are positive. Otherwise Vs keeps its zero default and only
        ''' PHI is returned.
        ''' </summary>
        Public Function ACI_Vcap_Rect_Slab(ByRef CE As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result,
                              ByRef OptLookAtBot As Boolean, ByRef MyI As ProjectInformation)
            Dim Vc As Double, Vs As Double, Nu As Double
            Dim OUT As String, Ast, fcp As Double, Av As Double
            Dim FC, SS, FY, Tw, AboveE, Path, pw, phi, Avmin As Double
            Dim dwl As Double, df As Double
            Dim a, jp As Double, jfc As Double, Azero As Double
            Dim EOunder As Boolean, sigcr, jd As Double
            Dim Vmax As Double
            Vc = ACI_318_2011_Shear_stress_vc(CE.Fc, MyXML, MyI)
            If OptLookAtBot = False Then
                AboveE = CE.H - CE.RStop(0).C
            Else
                AboveE = CE.H - CE.RSbot(0).C
            End If
            SS = CE.Sv
            Av = ACI_ReturnConcreteShearArea(CE, True, MyXML, OptLookAtBot, MyI)
            PHI = ACI_Return_PHI_Vc(Av, CC.Fv, Vc, MyXML, MyI)
            ' Both comparisons are always evaluated since And does not short-circuit, which is
            ' harmless here because neither side has effects.
            If CE.Sh > 0 And CE.Sv > 0 Then
                ' Bar area is spread over the flange width: Rv.Ast 0.2, Bf 12 and Sh 6 give
                ' 0.2·12/6 = 0.4.
                Ast = CE.Rv.Ast * CE.Bf / CE.Sh
                Vs = ACI_Shear_ResistanceSteel(CC.Fv, Ast, CE.Fy, SS, AboveE, MyXML, MyI)
                Vmax = ACI_MaxShearReinforcementStrength(PHI, CC.Fv, MyXML, MyI)
                If Vs > Vmax Then
                    MyXML.Add_SimpleEqual("Shear strength due to steel limited by maximum permitted value V", "r.max", CStr(Math.Round(Vmax, MyI.RoundF)), MyI.UnitF)
                    Vs = Math.Min(Vs, Vmax)
                End If
            End If

            ACI_Vcap_Rect_Slab = Vs + PHI
            MyXML.Add_TwoParameterAdd(Mod_Math.GREEK_PHI & "V", "n.x", Mod_Math.GREEK_PHI & " V", "r.st", Mod_Math.GREEK_PHI & " V", "c",
                                    CStr(Math.Round(ACI_Vcap_Rect_Slab, MyI.RoundF)), MyI.UnitF)

        End Function

        ''' <summary>
        ''' Returns only the factored concrete term. Av is fixed at 1, so the value is the reduced
        ''' concrete stress per unit shear area. Asw is never assigned and Avmin is passed as 0, so
        ''' minimum stirrups never count as provided.
        ''' </summary>
        Public Function ACI_vc(ByRef CE As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result,
                               ByRef OptLookAtBot As Boolean,
                               ByRef MyI As ProjectInformation,
                              ByRef MyL As BeamLoad) As Double


            Dim Vc As Double
            Dim OUT As String, Ast, fcp As Double, Av As Double
            Dim FC, SS, FY, Tw, AboveE, Path, pw, phi, Avmin As Double
            Dim dwl As Double, df As Double
            Dim a, jp As Double, jfc As Double, Azero As Double
            Dim EOunder As Boolean, sigcr, jd As Double
            Dim Asw As Double

            Av = 1
            If OptLookAtBot = False Then
                AboveE = CE.H - CE.RStop(0).C
            Else
                AboveE = CE.H - CE.RSbot(0).C
            End If
            pw = CE.Return_ACI_pw(AboveE)
            dwl = CE.H / 2.0#
            If CE.PrestressType() > 0 Then EOunder = True
            Vc = ACI_318_Shear_stress_vc(CE.Fc, MyXML, Asw, 0, MyL.P, CE.A, pw, AboveE, CC, MyI, EOunder, dwl, MyL.Mx, MyL.Vx)
            Return ACI_Return_PHI_Vc(Av, CC.Fv, Vc, MyXML, MyI)
        End Function
        ''' <summary>
        ''' Returns 0.75·(Vf + Vc), where Vc is the GFRP concrete stress times the shear area. It
        ''' also sets the spacing and bar-adequacy outputs. VsLRFD is filled through the last
        ''' argument of Return_Vf_LRFD and is what the minimum-area check compares.
        ''' </summary>
        Public Function GFRP_LRFD_ShearCapacity(ByRef C As ConcreteSection, ByRef M As GFRP_Material,
                               ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result,
                               ByRef MyL As BeamLoad, ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean,
                               ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As ProjectInformation,
                               ByRef OptTreatAsSlab As Boolean,
                               ByRef LookAtX As Boolean, ByRef OptLookAtBot As Boolean,
                               ByRef PHI_MAT As Double) As Double
            ''returns LRFD strength - applies phi_shear here
            Dim Av, PHI_S, Vs, Vc, VsLRFD As Double
            Dim Vmax As Double
            Av = GFRP_DesignCode.ReturnConcreteShearArea(C, LookAtX, OptLookAtBot, MyXML, MyI)

            Vc = GFRP_Shear_stress_vc(C, C.Fc, MyXML, MyI, M) * Av
            Vs = GFRP_DesignCode.Return_Vf_LRFD(M, PHI_MAT, C, MyI, OptLookAtBot, MyXML, OptTreatAsSlab, VsLRFD)
            ' Worked case: Vs = 30 and Vc = 50 give 0.75·80 = 60.
            GFRP_LRFD_ShearCapacity = 0.75 * (Vs + Vc)
            Dim CheckSmax As Boolean = True
            ' Non-slab sections with no GFRP shear reinforcement skip the spacing and minimum
            ' checks. Slab sections always run them.
            If OptTreatAsSlab = False Then
                If VsLRFD = 0 Then
                    CheckSmax = False
                    MeetsSmax = True
                End If
            End If

            ' V_RebarIsGood is reset on every call and can only be lowered by the checks below.
            V_RebarIsGood = True
            Dim BarShearD As Double
            If CheckSmax = True Then
                Smax = GFRP_DesignCode.MaxShearReinfSpacing(C, MyI)
                If C.Sv > Smax Then
                    MeetsSmax = False
                Else
                    MeetsSmax = True
                End If
                ' BarShearD is passed by reference to the size check and is not read afterwards
                ' here.
                If GFRP_DesignCode.MeetsMinShearReinfSize(C, MyI, BarShearD) = False Then V_RebarIsGood = False
                Dim Avmin = GFRP_DesignCode.MinShearReinfArea(C, M, MyI)
                If VsLRFD < Avmin Then V_RebarIsGood = False
            End If
        End Function
        ''' <summary>
        ''' Converts fc to the unit of UnitConvert(0) when UnitSystem is above 1. It then forms
        ''' 0.0316·(5k)·sqrt(fc), clamps the result at zero, and converts it back. Worked case: fc =
        ''' 4000 and k = 0.2 give 0.0316·1·63.25 ≈ 2.0 before conversion.
        ''' </summary>
        Public Function GFRP_Shear_stress_vc(ByRef C As ConcreteSection, ByRef fc As Double, ByRef MyXML As MyXML_Result,
                                        ByRef MyI As ProjectInformation, ByRef M As GFRP_Material) As Double
            ''From ACI code
            Dim fcc As Double
            Dim k_factor, lambda, vc1, vc2 As Double
            fcc = fc
            If MyI.UnitSystem > 1 Then fcc = fcc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            MyXML.Add_SimpleEqual("converted f", "c", CStr(Math.Round(fcc, 2)), " psi")
            lambda = Math.Sqrt(fcc)
            k_factor = GFRP_Kfactor(M, C, MyI)
            k_factor = 5 * k_factor
            vc1 = 0.0316 * k_factor * Math.Sqrt(fcc)
            MyXML.Add_TwoParameterAdd("f", "vc", "f", "vc1", "f", "vs2", CStr(Math.Round(vc1, 2)), " psi")
            vc1 = Math.Max(vc1, 0)
            ' The back-conversion runs unconditionally; for UnitSystem 1 the ratio is
            ' UnitConvert(0) over itself, which is 1.
            vc1 = vc1 * UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            MyXML.Add_SimpleEqual("Thus f", "vc", CStr(Math.Round(vc1, MyI.RoundF)), MyI.UnitFy)
            Return vc1

        End Function
        ''' <summary>
        ''' Cracked neutral-axis ratio k = sqrt(2ρn + (ρn)²) − ρn, where ρ is total longitudinal bar
        ''' area over gross area and n is the GFRP modulus over the concrete modulus. Worked case: ρ
        ''' = 0.01 and n = 0.2 give ρn = 0.002 and k ≈ 0.0633 − 0.002 ≈ 0.0613. No bars gives 0.
        ''' </summary>
        Public Function GFRP_Kfactor(ByRef M As GFRP_Material, ByRef C As ConcreteSection, ByRef MyI As ProjectInformation) As Double
            ''From ACI code
            Dim fcc As Double
            Dim k_factor, Ert, Ec, Est, p_r, beta_d, n_f, p_f As Double
            With C
                Est = .ReturnTotalLongBarArea
                p_r = .ReturnMaxBar.D
                Ert = M.E
                Ec = C.E
                n_f = Ert / Ec
                p_f = Est / C.Return_Area(False, MyI)
                k_factor = ((2 * p_f * n_f + (p_f * n_f) ^ 2) ^ 0.5) - p_f * n_f
            End With
            Return k_factor
        End Function
        ''' <summary>
        ''' Dispatches on section type. Type 0 splits into slab and rectangular routines, types 1
        ''' and 2 use the rectangular routine in both branches, and type 4 uses the circular column
        ''' routine. Any other type falls through and returns the Double default of 0. LookAtBot is
        ''' never assigned, so callees always receive False.
        ''' </summary>
        Public Function CSA_BeamShearCapacity(ByRef C As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result,
                                              ByRef MyL As BeamLoad, ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean,
                                              ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As ProjectInformation,
                                              ByRef OptTreatAsSlab As Boolean, ByVal OptIsDrilledPile As Boolean) As Double

            Dim OUTtext As String
            Dim LookAtBot As Boolean
            Select Case C.Type
                Case 0
                    If OptTreatAsSlab Then
                        Return CSA_Vcap_Rect_Slab(C, CC, MyXML, LookAtBot, MyI, MyL)
                    Else
                        Return CSA_Vcap_Rect(C, CC, MyXML, LookAtBot, MyI, MyL)
                    End If


                Case 1, 2
                    If OptTreatAsSlab Then
                        Return CSA_Vcap_Rect(C, CC, MyXML, LookAtBot, MyI, MyL)
                    Else
                        Return CSA_Vcap_Rect(C, CC, MyXML, LookAtBot, MyI, MyL)
                    End If

                Case 4
                    Dim ReturnV As Double
                    ReturnV = CSA_Vu_CIRCOL(C, MyL.Mx, MyL.Vx, C.IsSpiral, V_RebarIsGood, OUTtext, MyI.UnitSystem, Smax, MeetsSmax, CC, MyL.P, OptIncludeAxial, MyXML, MyI)
                    If OptIsDrilledPile = True Then
                        MyXML.Add_SimpleText("Drilled pile, reduce shear strength x 0.9")
                        ' Drilled piles keep 90 percent of the circular capacity, so 200 becomes
                        ' 180.
                        ReturnV = ReturnV * 0.9
                        MyXML.Add_TwoParameterMultiply("V", "n", "0.9", "", "V", "n", CStr(Math.Round(ReturnV, MyI.RoundF)), " for drilled piles")
                    End If
                    Return ReturnV
            End Select

        End Function

        ''' <summary>
        ''' The result is 0.18 times min(sqrt(fc), 8), with fc in the unit of UnitConvert(1) and the
        ''' result converted back to project units. Worked case: fc = 30 gives sqrt 5.477, below 8,
        ''' so the stress is 5.477·0.18 ≈ 0.986. Any fc of 64 or more is capped at 8, giving 1.44.
        ''' </summary>
        Public Function CSA_23_2019_Shear_stress_vc(ByRef fc As Double,
                                            ByRef MyXML As MyXML_Result, ByRef Av As Double, ByRef Avmin As Double,
                                                    ByRef Nu As Double, ByRef Ag As Double, ByRef pw As Double, ByRef d As Double,
                                                    ByRef MyI As ProjectInformation) As Double
            Dim FCconv, OUT, kappa, ePrim, Sze, fcn, units, lambda, betaC, Bw, Kish As Double
            Dim JU1, JU2, JU3, JU4, Mfu, M, C1, fy, phi, S4, S6, Smin As Double
            FCconv = fc
            JU1 = Nu
            JU2 = Ag
            JU4 = d

            ' Unit system 2 already matches the base unit, so conversion is skipped; all other
            ' systems scale through the UnitConvert ratios.
            If MyI.UnitSystem <> 2 Then
                FCconv = FCconv * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
                JU1 = JU1 * UnitConvert(MyI.UnitSystem - 1).F / UnitConvert(1).F
                JU2 = JU2 * UnitConvert(MyI.UnitSystem - 1).A / UnitConvert(1).A

                JU4 = JU4 * UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(1).D
            End If
            C1 = 0.18
            'PRINT TO SCREEN
            MyXML.Add_SimpleEqual("converted f", "c", CStr(Math.Round(FCconv, 2)), " psi")
            fcn = 8
            lambda = Math.Sqrt(FCconv)
            MyXML.Add_TwoParameterLastParenthesesPower(" f", "vc.1", "", "", "f", "c", "0.5",
                        CStr(Math.Round(lambda, 2)), " MPa")
            MyXML.Add_SimpleEqual(" f", "vc.max", CStr(Math.Round(fcn, 2)), " MPa")
            ' Caps the square-root term at fcn before the 0.18 factor is applied.
            lambda = Math.Min(lambda, fcn)
            MyXML.Add_TwoParameterMinComma("f", "vca", "f", "vc.1", "f", "vc.max", CStr(Math.Round(lambda, 2)), "MPa")
            CSA_23_2019_Shear_stress_vc = lambda
            ' Converts back to project units; the ratio is 1 when UnitSystem is 2.
            CSA_23_2019_Shear_stress_vc *= UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
            MyXML.Add_SimpleEqual("Thus f", "vca",
                                      CStr(Math.Round(CSA_23_2019_Shear_stress_vc, MyI.RoundF)), MyI.UnitFy)

            lambda = CSA_23_2019_Shear_stress_vc * C1
            MyXML.Add_TwoParameterMultiply("f", "vc", C1, "", "f", "vca",
                                                    CStr(Math.Round(lambda, MyI.RoundF + 1)), MyI.UnitFy)
            CSA_23_2019_Shear_stress_vc = lambda

        End Function

    End Class
End Module
