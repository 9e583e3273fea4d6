' Computes concrete shear capacity and minimum shear reinforcement under two design codes: an IS
' 456 path evaluated in SI/MPa and AREMA 2021 paths evaluated in psi and inches. Each public
' routine rescales its inputs into the code's native units, applies the code formulas while
' appending every step to the MyXML report, and rescales the result back to the project's working
' units. Conversions use the UnitConvert table indexed by the unit system minus one. Unit system 2
' (index 1) is treated as SI. Index 0 holds units that become psi, lb and in after multiplying by
' 1000.
Option Strict Off
Option Explicit On
Imports System.Math
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_ConcreteCode
Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver
    ''' <summary>
    ''' Returns a table value of the concrete shear stress for a steel ratio. Ratios at or below
    ''' 0.15 give 0.3, ratios at or above 3.0 give 1.01, and values in between come from Find_VALatX
    ''' over the thirteen breakpoints.
    ''' </summary>
    Private Function IS456_TcM40(ByRef AsDividedBd100 As Double, ByRef FcMPA As Double) As Double

        ' The two arrays have thirteen entries, indices 0 to 12, paired by index; X must stay
        ' ascending for the end clamps below to be correct.
        Dim X(12) As Double
        Dim Y(12) As Double
        Dim A As Double


        X(0) = 0.15
        X(1) = 0.25
        X(2) = 0.5
        X(3) = 0.75
        X(4) = 1.0
        X(5) = 1.25
        X(6) = 1.5
        X(7) = 1.75
        X(8) = 2.0
        X(9) = 2.25
        X(10) = 2.5
        X(11) = 2.75
        X(12) = 3.0

        Y(0) = 0.3
        Y(1) = 0.38
        Y(2) = 0.51
        Y(3) = 0.6
        Y(4) = 0.68
        Y(5) = 0.74
        Y(6) = 0.79
        Y(7) = 0.84
        Y(8) = 0.88
        Y(9) = 0.92
        Y(10) = 0.95
        Y(11) = 0.98
        Y(12) = 1.01


        If AsDividedBd100 <= X(0) Then
            IS456_TcM40 = Y(0)
        ElseIf AsDividedBd100 >= X(12) Then
            IS456_TcM40 = Y(12)
        Else
            Find_VALatX(X, Y, AsDividedBd100, A, -1)
            IS456_TcM40 = A
        End If


    End Function

    ''' <summary>
    ''' The depth factor is 0.5 plus the ratio, capped at 1.0. For example, with Bh_ratio 0.3 and
    ''' fck 25 MPa: factor 0.8, TauC = 0.25 × 5 = 1.25 MPa, result 1.0 MPa before unit conversion.
    ''' </summary>
    Public Function IS456_TcTwoWay(ByRef fc As Double, ByRef MyI As ProjectInformation, ByRef Bh_ratio As Double)

        'IS456-2000 P 25 2.5

        Dim factorBh As Double
        factorBh = Min(0.5 + Bh_ratio, 1.0) 'only for bh below 1.0

        'Shear strenth gotten to be Tc
        'Tc = factorBh * 0.25√(fck)

        Dim fcMPa As Double
        fcMPa = Return_FcMPA(fc, MyI)

        Dim TauC As Double
        TauC = 0.25 * System.Math.Sqrt(fcMPa)

        'calculate concrete shear
        Dim result As Double
        result = factorBh * TauC


        'convert the unit if necessary
        If MyI.UnitSystem <> 2 Then
            ' The result is computed in SI, so it is rescaled from table index 1 to the working
            ' system only when the project is not already system 2.
            result = result * UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
        End If

        Return result
    End Function


    Public Function IS456_2000_vc(ByRef SL As ConcreteSection, ByVal MyU As Integer, ByRef CC As ConcreteCode, ByVal Nu As Double, ByRef OptionIncludeAxial As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation, ByRef TreatAsSlab As Boolean, ByRef OptLookAtBot As Boolean) As Double

        ' Works on a copy because ModifyUnits below rescales the section in place; this leaves the
        ' caller's SL in its original units.
        Dim Sec As New ConcreteSection(0)
        SL.Copy(Sec)
        Dim Ag As Double
        Ag = Sec.A

        'get parameters... d for section
        Dim d As Double
        ' Effective depth is measured from the first top or first bottom bar layer, depending on
        ' which face is being checked.
        If Not OptLookAtBot Then
            d = Sec.H - Sec.RStop(0).C
            Dim Z As Double: Z = Sec.RStop(0).R.D
        Else
            d = Sec.H - Sec.RSbot(0).C
            Dim Z As Double: Z = Sec.RSbot(0).R.D
        End If


        'Determine pw and check..
        Call SL.Return_ACI_pw(d)

        'get stirrup area and spacing
        Dim Msg As String
        ' Stirrup data and bw are taken before the unit conversion, so they come from the section
        ' in the project's working units.
        Call Return_Asw(Sec, Msg, MyI, MyXML)

        'determine bw
        Dim bw As Double: bw = ACI_ReturnConcreteShearArea(Sec, True, MyXML, OptLookAtBot, MyI)


        'convert to SI units
        Dim Uconvert As UnitConversion
        ' Uconvert is assigned only in this branch, and the final back-conversion is guarded by
        ' the same MyU <> 2 test, so it is never read unassigned.
        If MyU <> 2 Then
            Uconvert = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(1))

            Call Sec.ModifyUnits(Uconvert, False)
            Nu = Nu * Uconvert.F
            Ag = Ag * Uconvert.A
        End If


        'capacity reduction factor

        Dim fi As Double
        Dim CONCRETECAPACITY As Double
        fi = CC.Fv 'NOTE fi = .85 in ACI 318-99 (Table 9.3.2(2))
        CONCRETECAPACITY = Sec.Fy


        Call MyXML.Add_SimpleEqual(GREEK_PHI, "v", Round(fi, 3), "")

        'reset project info to SI units
        Dim MyI2 As New ProjectInformation
        ' An SI project record is built so the axial-increase helper interprets the now-converted
        ' Nu and Ag consistently.
        Call ResetProjectInfo(MyI2, 2)

        '40.2.3. Nominal shear strength of members without shear reinforcement, Vuc, shall be        
        ' taken as ?c bwd ;

        'bw is the breath of the web or diameter of circular section
        'and d is the effective depth.         40.4 Where it is necessary to provide shear reinforcement, the strength of such reinforcement Tuc shall be        
        'taken as; 
        '(a) for vertical reinforcement
        'Tuc = 0.87 fy Asv d / Sv 
        '(b) for inclined reinforcement 
        'Tuc = 0.87 fy Asv  (Sin a + cos a ) d / Sv 

        '40.2.1 Table 19 and 20.
        Dim ptw As Double
        ' The steel ratio uses the total longitudinal bar area, not only the tension layer.
        ptw = Sec.ReturnTotalLongBarArea / bw
        Dim tc As Double
        tc = IS456_TcTable19_MPA(ptw, Sec.Fc)

        MyXML.Add_SimpleEqual(GREEK_TAU, "c", Round(tc, 3), "MPa from Table 19")

        'adjust tc to account for actual depth, if slab. must be done for slabs, sec. 40.2.1.1
        Dim Ks As Double
        ' Slabs get the thickness factor applied to the table stress before any axial increase, so
        ' both factors multiply together.
        If TreatAsSlab Then
            MyXML.Add_SimpleText("Slab section adjust tc for slab thickness")

            Dim Ds As Double: Ds = Sec.H * 10
            Ks = IS456_SlabShearKc(Ds)
            MyXML.Add_SimpleEqual("K", "c", Round(Ks, 3), " factor")
            tc = tc * Ks
            MyXML.Add_TwoParameterMultiply(GREEK_TAU, "c", "K", "c", GREEK_TAU, "c", Round(tc, 3), "MPa")
        End If


        ' The axial increase applies only when it is enabled and Nu is positive; zero or negative
        ' Nu leaves tc unchanged.
        If OptionIncludeAxial Then
            If Nu > 0 Then
                Dim delta As Double
                delta = IS456_ShearIncreaseAxial(Nu, Ag, Sec.Fc, MyI2)
                MyXML.Add_SimpleEqual(GREEK_DELTA, "", Round(delta, 3), " adjustment to shear strenth for axial compression 40.2.2")
                tc = tc * delta
                MyXML.Add_TwoParameterMultiply(GREEK_TAU, "c", GREEK_DELTA, "", GREEK_TAU, "c", Round(tc, 3), "MPa")
            End If

        End If



        Dim vc As Double
        vc = tc
        'tcmax assumed a function of fc only Table 20.
        Dim TcMax As Double
        TcMax = IS456_TcMaxMPa(Sec.Fc)

        MyXML.Add_SimpleEqual(GREEK_TAU, "c.max", Round(TcMax, 3), " MPa max. shear stress from Table 20")

        ' Caps at the Table 20 maximum first, then applies phi. For example, tc 0.6 MPa with TcMax
        ' 3.1 and fi 0.85 gives 0.51 MPa.
        vc = Min(vc, TcMax) * fi 'phi factor


        ' Converts the SI stress back to the working fc unit by dividing by the factor used going
        ' in.
        If MyU <> 2 Then vc = vc * (1 / Uconvert.fc)

        Return vc

    End Function

    
    ''' <summary>
    ''' Returns the AREMA concrete shear stress in working units. One of three formulas is chosen by
    ''' slab flag and axial load, each capped by its own maximum, floored at zero and reported step
    ''' by step.
    ''' </summary>
    Public Function AREMA_2021_Shear_stress_vc(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef Av As Double, ByRef Avmin As Double, ByRef Nu As Double, ByRef Ag As Double, ByRef pw As Double, ByRef d As Double, ByRef MyI As ProjectInformation, ByRef Mu As Double, ByRef Vu1 As Double, ByVal TreatAsSlab As Boolean) As Double

        ' Local copies keep the caller's values untouched. Vu1 is the exception: it is rescaled in
        ' place, so the caller's variable comes back scaled.
        Dim fc2 As Double = fc
        Dim Nu2 As Double = Nu
        Dim Vc As Double
        Dim AG2 As Double: AG2 = Ag
        Dim d2 As Double: d2 = d
        Dim Mu2 As Double: Mu2 = Mu

        'ensure we are in US units
        If MyI.UnitSystem > 1 Then
            fc2 = fc2 * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            Nu2 = Nu2 * UnitConvert(MyI.UnitSystem - 1).F / UnitConvert(0).F
            Vu1 = Vu1 * UnitConvert(MyI.UnitSystem - 1).F / UnitConvert(0).F 'shear used to help reduction
            AG2 = AG2 * UnitConvert(MyI.UnitSystem - 1).A / UnitConvert(0).A
            d2 = d2 * UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
            Mu2 = Mu2 * UnitConvert(MyI.UnitSystem - 1).M / UnitConvert(0).M
        End If

        ' Forces go from kips to lb and stresses from ksi to psi. Mu goes to lb-ft here, and the
        ' factor of 12 in the ratio below turns it into lb-in.
        Nu2 = Nu2 * 1000 'convert to lbs
        fc2 = fc2 * 1000
        Mu2 = Mu2 * 1000
        Vu1 = Vu1 * 1000

        Dim vcMax As Double
        Call MyXML.Add_SimpleEqual("converted f", "c", Round(fc2, 2), " psi")


        ' 2.35.2.  Concrete Contribution (VC)    


        'See Section 2.10.3, Manual For Railway Engineering, for definition of nc-and pw.
        Dim nc As Double: nc = System.Math.Min((Nu2 / (6 * AG2)), (0.05 * fc2))

        Call MyXML.Add_TwoParameterFraction("f", "vc.2", "N", "u", "6 A", "g", Round(Nu2 / (6 * AG2), 2), "psi, smaller equal to 0.05 fc")


        ' Non-slab sections with zero axial load use Eq. 2-46 with a 3.5√fc cap. Non-slab sections
        ' with axial load use Eq. 2-47 with a 4√fc cap. Slabs use Eq. 2-49 with a 4√fc cap.
        If Not TreatAsSlab Then
            If Nu2 = 0 Then

                vcMax = 3.5 * Sqrt(fc2)
                Call MyXML.Add_TwoParameterLastParenthesesPower(" v", "c.max", "3.5", "", "f", "c", "0.5", Round(vcMax, 2), " psi (Sec. 2.35.2)")

                Dim r1 As Double: r1 = 1


                'check for moment: Vu d / Mu
                'If MOMENT IS ZERO use 1.0
                If Mu <> 0 Then
                    ' The test uses the unconverted Mu only to detect zero, so division by zero is
                    ' avoided. Example: Vu 50000 lb, d 20 in and Mu 100000 lb-ft give 1,000,000 /
                    ' 1,200,000 = 0.833.
                    r1 = Abs((Vu1 * d2 / (Mu2 * 12)))
                    r1 = Math.Min(r1, 1.0)
                    Call MyXML.Add_FractionTwoByOne("r", "1", "V", "u", "", "d", "", "", "M", "u", "", Round(r1, 3), " but smaller than one")
                End If

                ' Example with fc 4000 psi, pw 0.01 and r1 0.833: 1.9 × 63.25 + 2500 × 0.01 ×
                ' 0.833 ≈ 141 psi, below the 221 psi cap.
                Vc = 1.9 * Sqrt(fc2) + 2500 * pw * r1
                Call MyXML.Add_ThreeParameterMerge("v", "c", "1.9 f", "c", "0.5", "+", "", "2500 p", "w", "", "", "r", "1", "", "", Round(Vc, 2), " psi (Eq. 2-46)")
            Else

                vcMax = 4 * Sqrt(fc2)
                Call MyXML.Add_TwoParameterLastParenthesesPower(" v", "c.max", "4", "", "f", "c", "0.5", Round(vcMax, 2), " psi (Sec. 2.35.2)")

                ' Nu2/AG2 is the axial stress in psi. A negative (tensile) Nu lowers the result,
                ' which the zero floor below can clamp.
                Vc = 2 * (1 + 0.0005 * (Nu2 / AG2)) * Sqrt(fc2)
                Call MyXML.Add_TwoParameterLastParenthesesPower(" v", "c", "2 (1 + Nu/Ag)", "", "f", "c", "0.5", Round(Vc, 2), " psi (Eq. 2-47)")

            End If
        Else
            vcMax = 4 * Sqrt(fc2)
            Call MyXML.Add_TwoParameterLastParenthesesPower(" v", "c.max", "4", "", "f", "c", "0.5", Round(vcMax, 2), " psi (Sec. .e for slabs)")

            Dim r1 As Double: r1 = 1
            If Mu <> 0 Then
                r1 = Abs((Vu1 * d2 / (Mu2 * 12)))

                r1 = Math.Min(r1, 1.0)
                Call MyXML.Add_FractionTwoByOne("r", "1", "V", "u", "", "d", "", "", "M", "u", "", Round(r1, 3), " but smaller than one")
            Else
                Call MyXML.Add_SimpleEqual("r", "1", "1", " set to 1 because moment is zero")
            End If

            ' Same moment ratio as the non-slab case, but with the larger slab coefficients of Eq.
            ' 2-49.
            Vc = 2.14 * Sqrt(fc2) + 4600 * pw * Abs(r1)
            Call MyXML.Add_ThreeParameterMerge("v", "c", "2.14 f", "c", "0.5", "+", "", "4600 p", "w", "", "", "r", "1", "", "", Round(Vc, 2), " psi (Eq. 2-49)")
        End If


        Vc = Math.Min(Vc, vcMax)
        Call MyXML.Add_TwoParameterMinComma("v", "c", "v", "vc", "v", "vc.max", Round(Vc, 2), " psi")

        'divide by 1000 for PSI TO KSI
        Vc = Vc * 0.001 'convert to KSI

        ' Prevents a negative capacity when a large tensile axial stress drives Eq. 2-47 below
        ' zero.
        Vc = Math.Max(Vc, 0)

        'convert to working units
        Vc = Vc * UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc

        Call MyXML.Add_SimpleEqual("Thus f", "vc", Round(Vc, MyI.RoundF), MyI.UnitFy)

        Return Vc
    End Function

    ''' <summary>
    ''' Minimum stirrup area is 50 bw s / fy, with fy capped at 60 ksi and an optional spiral floor.
    ''' Example: bw 12 in, s 10 in, fy 60000 psi give 0.1 in², which the spiral floor raises to
    ''' 0.110 in².
    ''' </summary>
    Public Function AREMA_AvMin_2021_Prestressed(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef Avc As Double, ByRef CC As ConcreteCode, ByRef Sv As Double, ByRef fy As Double, ByRef d As Double, ByRef bw As Double, ByRef MyI As ProjectInformation, ByRef IsSpiral As Double) As Double

        Dim fc2 As Double = fc
        Dim fy2 As Double = fy
        Dim bw2 As Double = bw
        Dim SqrtFc As Double
        Dim Sv2 As Double = Sv

        'ensure we are in US units
        If MyI.UnitSystem > 1 Then
            fc2 = fc2 * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            fy2 = fy2 * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            bw2 = bw2 * UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
            Sv2 = Sv2 * UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
        End If

        Dim AvMinCalc As Double
        Dim AvMinResult As Double
        Call MyXML.Add_SimpleText("AREMA 2021 min shear area calculations, english units, Sec. 17.21.3.2")

        ' fc is only reported here. The minimum-area formula itself uses bw, s and fy.
        fc2 = fc2 * 1000
        fy2 = fy2 * 1000

        ' The yield stress is capped after the psi conversion, so the limit is 60000 psi.
        If fy2 > 60000 Then
            fy2 = 60000
            Call MyXML.Add_SimpleEqual("f", "sy", "60", "ksi max value per 17.21.3.4 for shear")
        End If

        Call MyXML.Add_SimpleEqual("converted f", "c", Round(fc2, 2), " psi")

        SqrtFc = Sqrt(fc2)
        Call MyXML.Add_TwoParameterLastParenthesesPower("Value of f", "vc1", "", "", "f", "c", "0.5", Round(SqrtFc, 1), " psi")

        AvMinCalc = 50 * bw2 * Sv2 / fy2
        Call MyXML.Add_FractionTwoByOne("A", "v.min", "50 s", "", "", "b", "w", "", "f", "sy", "", Round(AvMinCalc, 3), "in2 EQ. 17-36")

        AvMinResult = AvMinCalc
        ' Any nonzero IsSpiral enforces the bar-area floor; the larger of the two areas is kept.
        If IsSpiral <> 0 Then
            'area of a 3/8 inch bar
            Dim AvSpiral As Double = 0.11044661672776616
            Call MyXML.Add_SimpleEqual("A", "v.min.spiral", Round(AvSpiral, 3), " min 3/8 inch bar for spiral")
            AvMinResult = Max(AvMinResult, AvSpiral)
        End If

        'convert to working units
        If MyI.UnitSystem > 1 Then
            AvMinResult = AvMinResult * UnitConvert(0).A / UnitConvert(MyI.UnitSystem - 1).A
            Call MyXML.Add_SimpleEqual("A", "v.min", Round(AvMinResult, MyI.RoundA + 1), MyI.UnitA)
        End If

        Return AvMinResult
    End Function

    ''' <summary>
    ''' Same flow as the prestressed variant, but with coefficient 60 and no cap on fy. Example: bw
    ''' 12 in, s 10 in, fy 60000 psi give 0.12 in².
    ''' </summary>
    Public Function AREMA_AvMin_2021(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef Avc As Double, ByRef CC As ConcreteCode, ByRef Sv As Double, ByRef fy As Double, ByRef d As Double, ByRef bw As Double, ByRef MyI As ProjectInformation, ByRef IsSpiral As Double) As Double

        Dim fc2 As Double = fc
        Dim fy2 As Double = fy
        Dim bw2 As Double = bw
        Dim SqrtFc As Double
        Dim Sv2 As Double = Sv

        'ensure we are in US units
        If MyI.UnitSystem > 1 Then
            fc2 = fc2 * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            fy2 = fy2 * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            bw2 = bw2 * UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
            Sv2 = Sv2 * UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
        End If

        Dim AvMinCalc As Double
        Dim AvMinResult As Double
        Call MyXML.Add_SimpleText("AREMA 2021 min shear area calculations, english units, Sec. 2.10.1 ")

        fc2 = fc2 * 1000
        fy2 = fy2 * 1000

        Call MyXML.Add_SimpleEqual("converted f", "c", Round(fc2, 2), " psi")

        SqrtFc = Sqrt(fc2)
        Call MyXML.Add_TwoParameterLastParenthesesPower("Value of f", "vc1", "", "", "f", "c", "0.5", Round(SqrtFc, 1), " psi")

        AvMinCalc = 60 * bw2 * Sv2 / fy2
        Call MyXML.Add_FractionTwoByOne("A", "v.min", "60 s", "", "", "b", "w", "", "f", "yt", "", Round(AvMinCalc, 3), "in2 EQ. 2=6")

        AvMinResult = AvMinCalc
        If IsSpiral <> 0 Then
            'area of a 3/8 inch bar
            Dim AvSpiral As Double = 0.11044661672776616
            Call MyXML.Add_SimpleEqual("A", "v.min.spiral", Round(AvSpiral, 3), " min 3/8 inch bar for spiral")
            AvMinResult = Max(AvMinResult, AvSpiral)
        End If

        'convert to working units
        If MyI.UnitSystem > 1 Then
            AvMinResult = AvMinResult * UnitConvert(0).A / UnitConvert(MyI.UnitSystem - 1).A
            Call MyXML.Add_SimpleEqual("A", "v.min", Round(AvMinResult, MyI.RoundA + 1), MyI.UnitA)
        End If

        Return AvMinResult
    End Function

    ''' <summary>
    ''' Dividing the factored capacity by phi recovers the nominal Vc, so the limit is 8 nominal Vc.
    ''' Example: fVc 30 with PHI 0.85 gives 282.35, in the same force units as fVc.
    ''' </summary>
    Public Function AREMA_2021_MaxShearReinforcementStrength(ByRef fVc As Double, ByRef PHI As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double

        Dim VsMax As Double
        VsMax = 8 * fVc / PHI

        Call MyXML.Add_TwoParameterFractionExtended("Max. permitted shear strengh On steel V", "s.max", "8 " & GREEK_PHI & " V", "c", "", GREEK_PHI, "", "", Round(VsMax, MyI.RoundF), MyI.UnitF & " Sec. 2.35.3.e")

        Return VsMax
    End Function

    ''' <summary>
    ''' Same construction as the general limit but with factor 3, giving 3 nominal Vc. Example: fVc
    ''' 30 with PHI 0.85 gives 105.88.
    ''' </summary>
    Public Function AREMA_2021_MaxShearReinforcementStrengthParallelBars(ByRef fVc As Double, ByRef PHI As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double

        Dim VsMax As Double
        VsMax = 3 * fVc / PHI

        Call MyXML.Add_TwoParameterFractionExtended("Max. permitted shear strengh On steel V", "s.max", "3 " & GREEK_PHI & " V", "c", "", GREEK_PHI, "", "", Round(VsMax, MyI.RoundF), MyI.UnitF & " Eq. 2.52")

        Return VsMax
    End Function

End Class
End Module
