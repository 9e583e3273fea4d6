' Computes serviceability and shear-strength quantities for reinforced concrete sections: a
' crack-width estimate and a service rebar stress for rectangular sections, and a shear capacity
' for circular sections along with the concrete shear stress and steel-shear limit it relies on.
' Both rectangular routines run the same chain of section helpers (gross inertia and centroid,
' cracking moment, neutral axis, cracked inertia, rebar stress) and then subtract an axial-load
' stress from the rebar stress. The circular shear routine works on a unit-converted copy of the
' section. It calls the concrete shear-stress function with a separate project information object
' and converts capacity and spacing back to project units at the end. Most steps also append
' formatted lines to an XML result report, so the order of calls sets the order of the report.
Imports HelixPile.ModMain
Imports System.Math
Partial Module MOD_RCsolver_Calculations
Partial Public Class RCsolver

    ''' <summary>
    ''' Returns the larger of two crack-width estimates for a rectangular section under moment MyM
    ''' and axial load P. One is a strain-gradient expression built from cover and bar spacing; the
    ''' other is a cube-root expression of stress, cover and tension area per bar. A nonzero
    ''' OptLookAtTOP takes geometry from top layer RStop(0), otherwise from bottom layer RSbot(0).
    ''' An OverrideFctm at or above zero replaces the code tensile strength.
    ''' </summary>
    Public Function ACI_RectCrackWidth(ByRef sec As ConcreteSection, ByRef MyConc As StructuralMaterial, ByRef MySteel As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef P As Double, ByRef MyM As Double, OptLookAtTOP As Double, Optional ByRef mfactorEconc As Double = 1.0, Optional OverrideFctm As Double = -1.0) As Double

        Dim Es As Double
        ' Modular ratio n = Es/Ec, with mfactorEconc scaling the concrete modulus; e.g.
        ' 29000/(3600*1.0) gives about 8.06.
        Es = MySteel.E / (MyConc.E * mfactorEconc)

        Dim As1 As Double, aux1 As Double, aux2 As Double, Ig As Double
        ' Besides the gross inertia, the helper fills aux1, used here as the centroid depth Yc,
        ' and aux2, the divisor that turns P into a stress further down.
        Ig = sec.RECT_IgrossXX(Es, aux1, aux2)
        Dim fctm As Double = 0.0
        If OverrideFctm < 0 Then
            fctm = ACI_318_fctm(MyConc.Fc, MyI)
        Else
            fctm = OverrideFctm
        End If
        Dim acracked As Double
        Dim Yc As Double = aux1
        ' Distance from the centroid to the tension fiber: H - Yc by default, or Yc itself when
        ' the top face is examined.
        acracked = sec.H - Yc
        If OptLookAtTOP Then
            acracked = Yc
        End If
        Dim Mcr As Double
        Mcr = sec.McrackingRECT(fctm, Ig, MyI, 0, aux2, acracked)
        sec.McrackingRECT(fctm, Ig, MyI, P, aux2, acracked)

        Dim Yna As Double, I_cracked As Double, FsMax As Double, FscrackStart As Double
        Dim MnsP As Double, Dfromtop As Double, Mns As Double
        Yna = sec.FindNeutralAxisRectSimpleDepth(Es, OptLookAtTOP)
        I_cracked = sec.RECT_IcrackXXSimple(Es, OptLookAtTOP, Yna)
        ' The moment is taken as an absolute value after ConvLD scaling, so the sign of MyM does
        ' not affect the stress.
        FsMax = sec.RECT_fsReinforcementSimple(Es, Abs(MyM * MyI.ConvLD), OptLookAtTOP, Yna)
        FscrackStart = 0.0
        If P <> 0.0 Then
            ' The axial load becomes a steel stress n*P/aux2; e.g. P = 100, n = 8, aux2 = 400
            ' gives 2, so a positive P lowers MnsP by 2.
            FscrackStart = P * MySteel.E / (MyConc.E * mfactorEconc * aux2)
        End If
        MnsP = FsMax - FscrackStart

        Dim yl As Double, esl As Double, ybottom As Double, ytop As Double, C As Double
        Dfromtop = Yna
        If OptLookAtTOP Then
            ' In each branch ytop is the cover of the first layer, ybottom the depth to that
            ' layer, and C the bar spacing Bf divided by the layer's bar count.
            ytop = sec.RStop(0).C
            ybottom = sec.H - sec.RStop(0).C
            C = sec.Bf / sec.RStop(0).N
        Else
            ybottom = sec.H - sec.RSbot(0).C
            C = sec.Bf / sec.RSbot(0).N
            ytop = sec.RSbot(0).C
        End If
        Dim pc As Double
        ' Concrete tension area per bar, twice the cover times the spacing; e.g. 2*2*6 = 24.
        pc = 2 * ytop * C
        ' Strain-gradient factor; e.g. H = 24, Yna = 6, ybottom = 21 gives 18/15 = 1.2.
        esl = (sec.H - Dfromtop) / (ybottom - Dfromtop)
        Dim Ees As Double
        Ees = MySteel.E * MyI.ConvFY
        Dim w As Double
        ' w = 2*fs*beta/Es*sqrt(dc^2 + (s/2)^2); with MnsP = 30, esl = 1.2, Ees = 29000, ytop = 2,
        ' C = 6 the root is about 3.606 and w is about 0.00895. This runs before the unit branch
        ' rescales ytop and pc, so it always uses project-unit geometry.
        w = 2 * (MnsP * esl / Ees * Sqrt(ytop ^ 2 + (0.5 * C) ^ 2))
        ' Same numbers: 0.1*30*(2*24)^(1/3)/1000 is about 0.0109, which would win the final Max.
        ACI_RectCrackWidth = 0.1 * MnsP * (ytop * pc) ^ (1 / 3) / 1000
        If MyI.UnitSystem > 1 Then
            ' For unit systems above 1 the cube-root estimate is recomputed after scaling stress
            ' by F/D^2, length by D and area by D^2, then multiplied by 1/D, replacing the value
            ' just computed; w is left unscaled.
            With DetermineUnitConvertor(MyI.UnitSystem, 1)
                MnsP *= .F / .D ^ 2
                ytop *= .D
                pc *= .D ^ 2
                'calculate w in mm
                ACI_RectCrackWidth = 0.1 * MnsP * (ytop * pc) ^ (1 / 3) / 1000
                ACI_RectCrackWidth *= 1 / .D
            End With
        End If
        ACI_RectCrackWidth = Max(w, ACI_RectCrackWidth)

    End Function

    ''' <summary>
    ''' Returns only the service rebar stress MnsP, following the same steps as ACI_RectCrackWidth
    ''' without a tensile-strength override. MnsP does not depend on fctm, so for equal inputs it
    ''' matches the stress used by the crack-width routine.
    ''' </summary>
    Public Function RECT_Simple_RebarStress(ByRef sec As ConcreteSection, ByRef MyConc As StructuralMaterial, ByRef MySteel As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef P As Double, ByRef MyM As Double, OptLookAtTOP As Double, Optional ByRef mfactorEconc As Double = 1.0) As Double

        Dim Es As Double
        Es = MySteel.E / (MyConc.E * mfactorEconc)

        Dim As1 As Double, aux1 As Double, aux2 As Double, Ig As Double
        Ig = sec.RECT_IgrossXX(Es, aux1, aux2)
        Dim fctm As Double
        fctm = ACI_318_fctm(MyConc.Fc, MyI)
        Dim acracked As Double
        Dim Yc As Double = aux1
        acracked = sec.H - Yc
        If OptLookAtTOP Then
            acracked = Yc
        End If
        Dim Mcr As Double
        Mcr = sec.McrackingRECT(fctm, Ig, MyI, 0, aux2, acracked)
        sec.McrackingRECT(fctm, Ig, MyI, P, aux2, acracked)

        Dim Yna As Double, I_cracked As Double, FsMax As Double, FscrackStart As Double
        Dim MnsP As Double, Dfromtop As Double, Mns As Double
        Yna = sec.FindNeutralAxisRectSimpleDepth(Es, OptLookAtTOP)
        I_cracked = sec.RECT_IcrackXXSimple(Es, OptLookAtTOP, Yna)
        FsMax = sec.RECT_fsReinforcementSimple(Es, Abs(MyM * MyI.ConvLD), OptLookAtTOP, Yna)
        FscrackStart = 0.0
        If P <> 0.0 Then
            FscrackStart = P * MySteel.E / (MyConc.E * mfactorEconc * aux2)
        End If
        ' Flexural rebar stress reduced by the axial stress n*P/aux2.
        MnsP = FsMax - FscrackStart

        RECT_Simple_RebarStress = MnsP

    End Function

    ''' <summary>
    ''' Concrete shear stress vc. Inputs are converted to unit entry 0 when UnitSystem &gt; 1 and
    ''' scaled by 1000 so the formulas work in psi values. The routine then picks the zero-axial or
    ''' axial-load equation, caps the result at vc_max, clamps it at zero and converts it back. Vu1
    ''' is ByRef and scaled in place, so a caller that needs its shear afterwards must pass a copy.
    ''' </summary>
    Public Function AREMA_2015_Shear_stress_vc(ByRef fc As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Av As Double, ByRef Avmin As Double, ByRef Nu As Double, ByRef Ag As Double,
                                      ByRef pw As Double, ByRef d As Double, ByRef MyI As ProjectInformation,
                                      ByRef Mu As Double, ByRef Vu1 As Double) As Double

        Dim fctm As Double, vc As Double, fc_ACI As Double
        fc_ACI = fc
        Dim Nu_MPa As Double = Nu
        Dim Ag_mm2 As Double = Ag
        Dim d_mm As Double = d
        Dim Mu_kNm As Double = Mu

        ' Ratios of UnitConvert entries map project-unit values onto those of entry 0; for
        ' UnitSystem 1 no scaling happens.
        If MyI.UnitSystem > 1 Then
            fc_ACI *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            Nu_MPa *= UnitConvert(MyI.UnitSystem - 1).F / UnitConvert(0).F
            Vu1 *= UnitConvert(MyI.UnitSystem - 1).F / UnitConvert(0).F
            Ag_mm2 *= UnitConvert(MyI.UnitSystem - 1).A / UnitConvert(0).A
            d_mm *= UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
            Mu_kNm *= UnitConvert(MyI.UnitSystem - 1).M / UnitConvert(0).M
        End If

        Nu_MPa *= 1000
        fc_ACI = fc_ACI * 1000
        Mu_kNm *= 1000
        Vu1 *= 1000

        MyXML.Add_SimpleEqual("converted f", "c", Round(fc_ACI, 2), " psi")

        '2.4.2.1-1 and 2
        Dim vc2 As Double
        vc2 = Min(Nu_MPa / (6 * Ag_mm2), 0.05 * fc_ACI)
        MyXML.Add_TwoParameterFraction("f", "vc.2", "N", "u", "6 A", "g", Round((Nu_MPa / (6 * Ag_mm2)), 2), "psi, smaller equal to 0.05 fc")

        Dim vc_max As Double
        ' Only an exactly zero Nu selects Eq. 2-46 with cap 3.5*sqrt(fc). Any nonzero Nu,
        ' compressive or tensile, selects Eq. 2-47 with cap 4*sqrt(fc).
        If Nu_MPa = 0 Then
            vc_max = 3.5 * Math.Sqrt(fc_ACI)
            MyXML.Add_TwoParameterLastParenthesesPower(" v", "c.max", "3.5", "", "f", "c", "0.5", Round((3.5 * Math.Sqrt(fc_ACI)), 2), " psi (Sec. 2.35.2)")

            Dim RHO_pu As Double = 1
            ' With Mu zero the ratio stays 1, avoiding division by zero. Otherwise it is
            ' |Vu*d/(12*Mu)| capped at 1; e.g. Vu 20000, d 16, Mu 400000 gives 320000/4800000,
            ' about 0.067.
            If Mu <> 0 Then
                RHO_pu = Abs((Vu1 * d_mm) / (Mu_kNm * 12))
                RHO_pu = Min(RHO_pu, 1)
                MyXML.Add_FractionTwoByOne("r", "1", "V", "u", "", "d", "", "", "M", "u", "", Round(RHO_pu, 3), " but smaller than one")
            End If

            ' Example: fc 4000, pw 0.01, ratio 1 gives 1.9*63.25 + 25, about 145.2, below the cap
            ' 3.5*63.25, about 221.4.
            vc = 1.9 * Math.Sqrt(fc_ACI) + 2500 * pw * RHO_pu
            MyXML.Add_ThreeParameterMerge("v", "c", "1.9 f", "c", "0.5", "+", "", "2500 p", "w", "", "", "r", "1", "", "", Round(vc, 2), " psi (Eq. 2-46)")
        Else
            vc_max = 4 * Math.Sqrt(fc_ACI)
            MyXML.Add_TwoParameterLastParenthesesPower(" v", "c.max", "4", "", "f", "c", "0.5", Round((4 * Math.Sqrt(fc_ACI)), 2), " psi (Sec. 2.35.2)")

            ' A negative Nu lowers the bracket, and once 0.0005*Nu/Ag drops below -1 vc turns
            ' negative; the clamp below then sets it to zero.
            vc = 2 * (1 + 0.0005 * Nu_MPa / Ag_mm2) * Math.Sqrt(fc_ACI)
            MyXML.Add_TwoParameterLastParenthesesPower(" v", "c", "2 (1 + Nu/Ag)", "", "f", "c", "0.5", Round(vc, 2), " psi (Eq. 2-47)")
        End If
        vc = Min(vc, vc_max)
        MyXML.Add_TwoParameterMinComma("v", "c", "v", "vc", "v", "vc.max", Round(vc, 2), " psi")

        ' Undoes the 1000 scaling, clamps at zero and converts from entry 0 back to project units;
        ' 145.2 becomes 0.1452 when UnitSystem is 1.
        vc = vc * 0.001
        vc = Max(vc, 0.0)
        vc *= UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
        MyXML.Add_SimpleEqual("Thus f", "vc", Round(vc, MyI.RoundF), MyI.UnitFy)
        AREMA_2015_Shear_stress_vc = vc

    End Function

    ''' <summary>
    ''' Upper limit on steel shear, 8*fVc/PHI; e.g. fVc 50 and PHI 0.85 give about 470.6.
    ''' </summary>
    Public Function AREMA_2015_MaxShearReinforcementStrength(ByRef fVc As Double, ByRef PHI As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As ProjectInformation) As Double

        Dim Vnl As Double = 8 * fVc / PHI
        MyXML.Add_TwoParameterFractionExtended("Max. permitted shear strengh On steel V", "s.max", "8 " & GREEK_PHI & " V", "c", "", GREEK_PHI, "", "", Round(Vnl, MyI.RoundF), MyI.UnitF & " " & "Sec. 2.35.3.e")
        AREMA_2015_MaxShearReinforcementStrength = Vnl

    End Function

    ''' <summary>
    ''' Capacity is returned as zero in these cases: steel strength above twice VsMax, spacing above
    ''' Smax, a failed spiral volumetric check, or Av below the minimum. Otherwise it is phi*Vs +
    ''' 0.5*phi*Vc. V_RebarIsGood, OUTtext, Smax1 and MeetsSmax report the outcome; MeetsSmax is
    ''' only ever set False here.
    ''' </summary>
    Public Function AREMA_2015_Vu_CIRCOL(ByRef SL As ConcreteSection, ByVal Mu As Double, ByVal Vu As Double,
                                  ByRef IsSpiral As Boolean, ByRef V_RebarIsGood As Boolean, ByRef OUTtext As String,
                                  ByVal MyU As Integer, ByRef Smax1 As Double, ByRef MeetsSmax As Boolean,
                                  ByRef CC As ConcreteCode, ByVal Nu As Double, ByRef OptionIncludeAxial As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                  ByRef MyI As ProjectInformation) As Double
        '_____________________________________________________________________________________
        'DESCRIPTION OF THIS FUNCTION:
        'Calculates the shear capacity of a circular section and outputs it in KIPS
        '-------------------------------------------------------------------------
        Dim fc_MPa As Double
        Dim fy_MPa As Double
        Dim Ast_mm2 As Double
        Dim Vu_kN As Double
        Dim Nu_MPa As Double
        Dim Ag_mm2 As Double
        Dim Ag As Double
        Dim Avc As Double
        Dim d_mm As Double
        Dim Mu_kNm As Double
        Dim PHI_c As Double
        Dim PHI_s As Double
        Dim Sv As Double = SL.Sv

        Dim vc_MPa As Double
        Dim Av, pw As Double
        Dim Vc As Double
        Dim Smax, Smin, Smax2, Smin2, VsMax, Vs, Vn_kip As Double
        Dim Vs_CC As Double
        Dim temp1 As Double
        Dim RoundDX As Integer
        Dim Sx As Double
        Dim V1 As Double
        Dim SLCopy As New ConcreteSection
        ' The copy absorbs the unit conversion done by ModifyUnits, so the caller's section keeps
        ' its units.
        SL.Copy(SLCopy)
        'calculate the reinforcement area for horizontal stirrups
        Av = SL.Rv.Ast * 2
        ' Ag is read from the copy before conversion and converted together with Av below.
        Ag = SLCopy.A

        Dim UnitConvert2 As UnitConversion
        ' UnitConvert2 is assigned only here and used only under the same MyU >= 2 test at the
        ' end.
        If MyU >= 2 Then
            'converts to US units
            UnitConvert2 = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))
            SLCopy.ModifyUnits(UnitConvert2, False)
            Vu *= UnitConvert2.F
            Nu *= UnitConvert2.F
            Mu *= UnitConvert2.M
            Sv = Sv * UnitConvert2.Dx
            Av = Av * UnitConvert2.A
            Ag = Ag * UnitConvert2.A
        End If
        ' Gross area is capped at the full circle of diameter H.
        Ag = Min(Ag, Math.PI * SLCopy.H ^ 2 / 4)

        ' The same code factor is used for both concrete and steel.
        PHI_c = CC.Fv
        PHI_s = CC.Fv
        fy_MPa = SLCopy.Fy
        MyXML.Add_TwoParameterMultiply("Shear steel provided A", "vs", "2", "", SL.Rv.Name, "", Round(Av, 4), "in2")
        MyXML.Add_SimpleEqual(GREEK_PHI, "v", Round(PHI_c, 3), "")
        Dim Avd As Double
        Dim watemp, alpha, beta, u, v, dc As Double
        Avd = SLCopy.H - 2 * SLCopy.RStop(0).C
        MyXML.Add_TwoParameterSubtract("Shear depth d", "v", "D", "", "2C", "", Round(Avd, 3), " in")
        ' Example: H 20 and cover 3 give 14, raised to the floor 0.8*20 = 16.
        Avd = Max(Avd, 0.8 * SLCopy.H)
        MyXML.Add_TwoParameterMaxComma("Shear depth d", "v", "d", "", "0.8 D", "", Round(Avd, 3), "in")
        pw = SLCopy.Return_ACI_pw(Avd)
        Avc = ((Math.PI * Avd ^ 2) / 4)
        MyXML.Add_SimpleEqual("Circular shear area A", "vc", Round(Avc, 2), "in2")
        ' A freshly reset ProjectInformation is passed to the helpers in place of MyI, since the
        ' values are already converted here.
        Dim Vu1_fck As New ProjectInformation
        ResetProjectInfo(Vu1_fck, 1)
        ' A copy is passed because AREMA_2015_Shear_stress_vc scales its Vu1 argument in place.
        Dim Vu_vc As Double = Vu
        vc_MPa = AREMA_2015_Shear_stress_vc(SLCopy.Fc, MyXML, Av, 0.0, Nu, Ag, pw, Avd, Vu1_fck, Mu, Vu_vc)
        ' Concrete strength uses the gross area Ag, while Avc is used for the steel limits.
        Vc = PHI_c * vc_MPa * Ag
        MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "c", Round(PHI_c, 3), "", Round(vc_MPa, 3), "", Round(Vc, 3), " k")

        'calculate required reinforcement steel
        Vs_CC = ACI_Vs_COL(Sv, Av, fy_MPa, Avd, IsSpiral, MyXML)
        Vs = PHI_s * Vs_CC
        MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "s", Round(PHI_s, 3), "", "V", "s", Round(Vs, 3), "k")

        'section 2.35.3.d 
        VsMax = 4 * Math.Sqrt(SLCopy.Fc * 1000) * Avc / 1000
        ACI_318_Shear_stress_MaxSteelForce(SLCopy.Fc, Avc, MyXML, Vu1_fck)
        ' On rejection Vn_kip keeps its default 0 and Smax is never set, so Smax1 returns 0.
        If Vs > 2 * VsMax Then
            V_RebarIsGood = False
            MyXML.Add_SimpleEqual("Provided strength steel " & GREEK_PHI & "V", "s", Round(Vs, 3), "k exceeds maximum permitted.")
            MyXML.Add_SimpleText("Shear capacity strength set to zero.")
            OUTtext &= "Shear reinf greater than upper limit" & vbNewLine
        Else
            ' Provisional value; every branch below assigns Vn_kip again.
            Vn_kip = Vs + Vc

            'shear capacity Vn

            If Abs(Vu) > Vc / 2 Then
                MyXML.Add_SimpleText("Applied shear force Vu=" & Round(Vu, 3) & "k exceeds half of concrete strength 0.5Vc")
                'determine the required Vs (minimum required reinforcement)
                temp1 = Abs(Vu) - Vc / 2
                MyXML.Add_TwoParameterSubtract("Required reinforcement strength V", "s.req1", "V", "u", "0.5 " & GREEK_PHI & "V", "c", Round(temp1, 3), "k")
                ' Example: Vu 60, Vc 100 gives 10, raised to 0.05*314 = 15.7. That is below
                ' 4*63.25*314/1000, about 79.4, so Smax = min(d/2, 24).
                temp1 = Max(temp1, 0.05 * Avc)
                MyXML.Add_TwoParameterMaxComma("V", "s.req", "V", "s.req1", "0.05 A", "c", Round(temp1, 3), "k")
                If temp1 < 4 * Math.Sqrt(SLCopy.Fc * 1000) * Avc / 1000 Then

                    Smax = Min(Avd / 2, 24)
                    MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.5 d", "", "24 inch", "", Round(Smax, 3), "inch")

                    'determine if there are spiral and if they meet the spacing requirements
                    If IsSpiral = True Then
                        ' Avd is reset to H - 2*cover, dropping the 0.8H floor; this value then
                        ' feeds SpiralVolumetricRatio, the minimum ratio and AREMA_AvMin.
                        Avd = SLCopy.H - 2 * SLCopy.RStop(0).C
                        ' One leg's area Av/2 gives the bar diameter via A = pi*db^2/4, which is
                        ' subtracted from the core diameter.
                        Dim Sx_AREMA As Double = Avd - Math.Sqrt(Av / 2.0 * 4 / Math.PI)
                        Dim asp As Double = SpiralVolumetricRatio(Sx_AREMA, Avd, Av * 1 / 2, Sv)
                        ' Only under the AREMA 2015 code index is spiral spacing capped at 3
                        ' inches and the volumetric ratio checked; a failure jumps to theEnds with
                        ' zero capacity.
                        If CC.Index = Code_AREMA_2015 Then
                            Smax = Min(Smax, 3)
                            MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "S", "max", "3 inch", "", Round(Smax, 3), "inch")
                            Dim asp_min As Double = AREMA_MinSpiralVolumeRatioUSunits(Ag, Math.PI * Avd ^ 2 / 4, SLCopy.Fc, SLCopy.Fy)
                            MyXML.Add_SimpleEqual("p", "s.min", Round(asp_min, 5), " min spiral volumetric ratio EQ 2-7")
                            If asp < asp_min Then
                                V_RebarIsGood = False
                                MyXML.Add_SimpleText("Volumetric spiral ratio does not meet min requirements. Capacity set to zero.")
                                Vn_kip = 0
                                GoTo theEnds
                            End If
                        End If
                    End If

                    If Sv <= Smax Then

                        Dim Avmin As Double = AREMA_AvMin(SLCopy.Fc, MyXML, Avc, CC, Sv, SLCopy.Fy, Avd, Avd, Vu1_fck, IsSpiral)
                        If Av < Avmin Then
                            V_RebarIsGood = False
                            MyXML.Add_SimpleText("Shear reinforcement does not meet minimum area requirements. Capacity set to zero.")
                            OUTtext = "Shear reinf. does not meet min. area requirements" & vbNewLine
                            V_RebarIsGood = False
                            Vn_kip = 0
                        Else
                            V_RebarIsGood = True
                            ' Only half of phi*Vc is added to the steel strength.
                            Vn_kip = Vs + Vc / 2
                            MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n", GREEK_PHI & "V", "s", "0.5 " & GREEK_PHI & "V", "c", Round(Vn_kip, 3), "k")
                        End If
                    Else
                        V_RebarIsGood = False
                        MeetsSmax = False
                        Vn_kip = 0
                        OUTtext &= "Shear reinf. spacing greater than d/2." & vbNewLine
                        MyXML.Add_SimpleText("Shear spacing is greater than 0.5d or 24inches, does not meet ACI requirements.")
                        MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                    End If
                Else
                    ' A required steel strength at or above the limit halves both spacing limits,
                    ' to d/4 and 12 inches.
                    Smax = Min(Avd / 4, 12)
                    MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.25 d", "", "12 inch", "", Round(Smax, 3), "inch")

                    If IsSpiral Then
                        Avd = SLCopy.H - 2 * SLCopy.RStop(0).C
                        ' Same bar-diameter and volumetric-ratio steps as the d/2 branch, again
                        ' using the unfloored core depth.
                        Dim Sx_AREMA As Double = Avd - Math.Sqrt(Av / 2.0 * 4 / Math.PI)
                        Dim asp As Double = SpiralVolumetricRatio(Sx_AREMA, Avd, Av * 1 / 2, Sv)
                        If CC.Index = Code_AREMA_2015 Then
                            Smax = Min(Smax, 3)
                            MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "S", "max", "3 inch", "", Round(Smax, 3), "inch")
                            Dim asp_min As Double = AREMA_MinSpiralVolumeRatioUSunits(Ag, Math.PI * Avd ^ 2 / 4, SLCopy.Fc, SLCopy.Fy)
                            MyXML.Add_SimpleEqual("p", "s.min", Round(asp_min, 5), " min spiral volumetric ratio EQ 2-7")
                            If asp < asp_min Then
                                V_RebarIsGood = False
                                MyXML.Add_SimpleText("Volumetric spiral ratio does not meet min requirements. Capacity set to zero.")
                                Vn_kip = 0
                                GoTo theEnds
                            End If
                        End If
                    End If
                    If Sv <= Smax Then

                        Dim Avmin As Double = AREMA_AvMin(SLCopy.Fc, MyXML, Avc, CC, Sv, SLCopy.Fy, Avd, Avd, Vu1_fck, IsSpiral)
                        If Av < Avmin Then
                            V_RebarIsGood = False
                            MyXML.Add_SimpleText("Shear reinforcement does not meet minimum area requirements. Capacity set to zero.")
                            OUTtext = "Shear reinf. does not meet min. area requirements" & vbNewLine
                            V_RebarIsGood = False
                            Vn_kip = 0
                        Else
                            V_RebarIsGood = True
                            Vn_kip = Vs + Vc / 2
                            MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n", GREEK_PHI & "V", "s", "0.5 " & GREEK_PHI & "V", "c", Round(Vn_kip, 3), "k")
                        End If
                    Else
                        V_RebarIsGood = False
                        MeetsSmax = False
                        Vn_kip = 0
                        OUTtext = "Shear reinf. spacing greater than d/4." & vbNewLine
                        MyXML.Add_SimpleText("Shear spacing is greater than 0.25d or 12inches, does not meet ACI requirements.")
                        MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                    End If
                End If

            Else
                ' This branch never sets Smax, so Smax1 comes back as 0.
                MyXML.Add_SimpleText("Applied shear force Vu=" & Round(Vu, 3) & "k does not exceed half of concrete strength 0.5Vc")
                Vn_kip = Vs + Vc / 2
                V_RebarIsGood = True
                MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n", "V", "s", "0.5 V", "c", Round(Vn_kip, 3), "k")
            End If

        End If

' Shared exit for all paths, including the spiral-check jumps.
theEnds:
        Smax1 = Smax
        'convert back to the project units when finished to report results
        If MyU >= 2 Then
            ' Converts the capacity and spacing back to project units; the summary report lines
            ' are written only when a conversion took place.
            Vn_kip *= 1 / UnitConvert2.F
            Smax1 = Smax1 * (1 / UnitConvert2.Dx)
            MyXML.Add_SimpleEqual("Max. shear reinforcement spacing S", "max", Round(Smax1, MyI.RoundDX), MyI.UnitD)
            MyXML.Add_SimpleEqual(GREEK_PHI & "V", "n", Round(Vn_kip, 3), MyI.UnitF)
        End If

        AREMA_2015_Vu_CIRCOL = Vn_kip
    End Function

End Class


End Module
