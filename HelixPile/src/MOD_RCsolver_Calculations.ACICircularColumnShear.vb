' Computes the ACI factored shear strength of a circular column section and writes each step to an
' XML calculation report. Both functions follow the same path. They copy the section and, when MyU
' is 2 or more, convert the section, forces, spacing and tie area to base units. They then derive
' the shear depth and area, get the concrete and steel contributions, and apply an upper limit on
' steel strength and a tie spacing limit. Finally they convert the strength and spacing back.
' ACI_Vu_CIRCOL takes Vc from Vconc_Cap_Rect, while ACI_Vu_CIRCOL_19 builds Vc as a code stress
' times a concrete shear area. Results come back through the return value and the ByRef values
' V_RebarIsGood, MeetsSmax, Smax1 and OUTtext, which is only appended to.
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_ConcreteCode
Imports HelixPile.ModMain
Imports System.Math
Imports HelixPile.MOD_ConcreteShearRC
Imports HelixPile.MODprojectInfo


Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver
#Region "ACI Shear"
        'Circular COL
        '---------------------------------------------
        Public Function ACI_Vu_CIRCOL(ByRef SL As ConcreteSection, ByVal Mu As Double,
                                      ByVal Vu As Double,
                                      ByRef IsSpiral As Boolean,
                                      ByRef V_RebarIsGood As Boolean,
                                      ByRef OUTtext As String,
                                      ByVal MyU As Integer,
                                      ByRef Smax1 As Double,
                                      ByRef MeetsSmax As Boolean,
                                      ByRef CC As ConcreteCode, ByVal Nu As Double,
                                      ByRef OptionIncludeAxial As Boolean,
                                      ByRef MyXML As MyXML_Result,
                                      ByRef MyI As ProjectInformation) As Double
            ' The return value is the factored shear strength in the caller's force units, or 0
            ' when the steel limit or a spacing limit fails; SmaxSpacing, VsRequired and
            ' Vu_ACI_COL start at 0, so any branch that skips them leaves 0.
            Dim phi_vc, phi_vs As Double
            Dim ShearArea As Double
            Dim s As Double = SL.Sv
            Dim Vc As Double
            Dim Bo As Double
            Dim Av As Double
            Dim SLU As ConcreteSection
            Dim Smax As Double
            Dim VsRequired As Double
            Dim SmaxSpacing As Double
            Dim Vu_ACI_COL As Double
            Dim Un As UnitConversion

            ' Units are converted on the copy SLU, not on SL; section properties below are read
            ' from SLU, while the bar name and bar area are read from SL.
            SLU = New ConcreteSection(0)
            SL.Copy(SLU)
            ' Tie area is taken as two legs of the Rv bar, matching the "2 × bar" entry written to
            ' the report.
            Av = SL.Rv.Ast * 2


            ' A MyU of 2 or more selects user unit set MyU - 1, which is converted to set 0; the
            ' fixed limits below (60, 24, 12, 0.05) and the report labels in k, in and ksi assume
            ' that base set. Un is only assigned here, so it is only read again under the same MyU
            ' test.
            If MyU >= 2 Then
                Un = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))
                SLU.ModifyUnits(Un, False)
                Vu = Vu * Un.F
                Nu = Nu * Un.F
                Mu = Mu * Un.M
                s = s * Un.Dx
                Av = Av * Un.A

            End If

            ' The same code factor CC.Fv is used for both the concrete and the steel contribution.
            phi_vc = CC.Fv

            phi_vs = CC.Fv

            Dim Fy As Double = SLU.Fy '60 if fy(max) is 60 by code 

            ' Tie yield strength is capped at 60 in base units, so a 75 ksi bar is used as 60.
            Fy = Math.Min(Fy, 60)
            MyXML.Add_TwoParameterMultiply("Shear steel provided A", "vs", "2", "", SL.Rv.Name, "", Math.Round(Av, 4), "in2")
            MyXML.Add_SimpleEqual(GREEK_PHI, "v", Math.Round(phi_vc, 3), "")
            MyXML.Add_SimpleEqual("F", "y.v", Math.Round(Fy, 3), "ksi limited to 60 ksi by code")

            ' Concrete capacity comes from the rectangular-section routine, fed with the converted
            ' section, tie area, spacing and the converted Mu, Vu and Nu; OptionIncludeAxial is
            ' passed through.
            Vc = Vconc_Cap_Rect(SLU, Av, s, Mu, Vu, Nu, OptionIncludeAxial, True)
            Dim V_cphi As Double = phi_vc * Vc
            MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "c", Math.Round(phi_vc, 3), "", Math.Round(Vc, 3), "", Math.Round(V_cphi, 3), " k")
            ' Shear depth is the diameter minus twice the cover C of the first top rebar layer,
            ' then raised to at least 0.8 D; e.g. D = 24 and C = 3 give 18, which is raised to
            ' 19.2.
            ShearArea = SLU.H - 2 * SLU.RStop(0).C
            MyXML.Add_TwoParameterSubtract("Shear depth d", "v", "D", "", "2C", "", Math.Round(ShearArea, 3), " in")
            ShearArea = Max(ShearArea, 0.8 * SLU.H)
            MyXML.Add_TwoParameterMaxComma("Shear depth d", "v", "d", "", "0.8 D", "", Math.Round(ShearArea, 3), "in")
            ' Shear area is a circle of diameter d, e.g. d = 19.2 gives about 289.5 in2.
            Bo = PI * (ShearArea ^ 2) / 4

            MyXML.Add_SimpleEqual("Circular shear area A", "vc", Math.Round(Bo, 2), "in2")

            ' ACI_Vs_COL receives spacing, tie area, capped Fy and d; IsSpiral is passed through.
            Dim V_sphi As Double = phi_vs * ACI_Vs_COL(s, Av, Fy, ShearArea, IsSpiral, MyXML)


            MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "s", Math.Round(phi_vs, 3), "", "V", "s", Math.Round(V_sphi, 3), "k")

            ' Smax here is a force, not a spacing: 4√f'c·Ac with f'c in ksi turned into psi for
            ' the root and the pound result divided by 1000; f'c = 4 ksi and Ac = 314.16 in2 give
            ' 4 × 63.25 × 314.16 / 1000 ≈ 79.5 k.
            Smax = 4 * Math.Sqrt(SLU.Fc * 1000) * Bo / 1000 '4Sqrt(f'c)Ac

            ACI_318_Shear_stress_MaxSteelForce(SLU.Fc, Bo, MyXML, MyI)


            ' The steel limit is twice Smax, i.e. 8√f'c·Ac (about 159 k in the example above);
            ' when it is exceeded, Vu_ACI_COL and SmaxSpacing stay 0 and MeetsSmax is left
            ' unchanged.
            If V_sphi > 2 * Smax Then
                V_RebarIsGood = False
                MyXML.Add_SimpleEqual("Provided strength steel " & GREEK_PHI & "V", "s", Math.Round(V_sphi, 3), "k exceeds maximum permitted.")
                MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                OUTtext = OUTtext & "Shear reinf greater than upper limit" + vbNewLine
            Else

                Vu_ACI_COL = V_sphi + V_cphi
                ' Spacing limits are only checked when |Vu| exceeds half of φVc; otherwise
                ' SmaxSpacing stays 0 and Smax1 is returned as 0.
                If Math.Abs(Vu) > V_cphi / 2 Then
                    MyXML.Add_SimpleText("Applied shear force Vu=" + CStr(Math.Round(Vu, 3)) + "k exceeds half of concrete strength 0.5Vc")
                    VsRequired = Math.Abs(Vu) - V_cphi / 2
                    MyXML.Add_TwoParameterSubtract("Required reinforcement strength V", "s.req1", "V", "u", "0.5 " & GREEK_PHI & "V", "c", Math.Round(VsRequired, 3), "k")
                    ' Required steel strength is at least 0.05·Ac in kips, e.g. 0.05 × 289.5 ≈
                    ' 14.5 k.
                    VsRequired = Math.Max(VsRequired, 0.05 * Bo)
                    MyXML.Add_TwoParameterMaxComma("V", "s.req", "V", "s.req1", "0.05 A", "c", Math.Round(VsRequired, 3), "k")

                    ' Below 4√f'c·Ac the spacing limit is min(d/2, 24); at or above it the tighter
                    ' min(d/4, 12) applies, e.g. d = 19.2 gives 9.6 or 4.8.
                    If VsRequired < Smax Then
                        SmaxSpacing = Math.Min(ShearArea / 2, 24)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.5 d", "", "24 inch", "", Math.Round(SmaxSpacing, 3), "inch")
                        If s > SmaxSpacing Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            Vu_ACI_COL = 0
                            OUTtext = OUTtext & "Shear reinf. spacing greater than d/2." + vbNewLine
                            MyXML.Add_SimpleText("Shear spacing is greater than 0.5d or 24inches, does not meet ACI requirements.")
                            MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                            GoTo EndMe
                        End If
                    Else

                        SmaxSpacing = Math.Min(ShearArea / 4, 12)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.25 d", "", "12 inch", "", Math.Round(SmaxSpacing, 3), "inch")
                        If s > SmaxSpacing Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            Vu_ACI_COL = 0
                            OUTtext = OUTtext & "Shear reinf. spacing greater than d/4." + vbNewLine
                            MyXML.Add_SimpleText("Shear spacing is greater than 0.25d or 12inches, does not meet ACI requirements.")
                            MyXML.Add_SimpleText("Shear capacity strength set to zero.")

                            GoTo EndMe
                        End If
                    End If

                    V_RebarIsGood = True
                    ' When the spacing check passes, the returned strength is φVs plus half of
                    ' φVc, replacing the full sum set before the check.
                    Vu_ACI_COL = V_sphi + V_cphi / 2
                    MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n", GREEK_PHI & "V", "s", "0.5 " & GREEK_PHI & "V", "c", Math.Round(Vu_ACI_COL, 3), "k")
                Else
                    MyXML.Add_SimpleText("Applied shear force Vu=" + CStr(Math.Round(Vu, 3)) + "k does not exceed half of concrete strength 0.5Vc")


                    ' The same φVs + 0.5 φVc value is returned when |Vu| is within half of φVc.
                    Vu_ACI_COL = V_sphi + V_cphi / 2

                    V_RebarIsGood = True
                    MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n", "V", "s", "0.5 V", "c", Math.Round(Vu_ACI_COL, 3), "k")
                End If
            End If

EndMe:
            ' EndMe is reached from both failing spacing checks and from the normal path; Smax1
            ' reports the spacing limit, or 0 where none was computed.
            Smax1 = SmaxSpacing


            ' Strength and spacing are converted back with the reciprocals of the factors applied
            ' at entry, then written again in the caller's units.
            If MyU >= 2 Then
                Vu_ACI_COL = Vu_ACI_COL * (1 / Un.F)
                Smax1 = Smax1 * (1 / Un.Dx)

                MyXML.Add_SimpleEqual("Max. shear reinforcement spacing S", "max", Math.Round(Smax1, MyI.RoundDX), MyI.UnitD)
                MyXML.Add_SimpleEqual(GREEK_PHI & "V", "n", Math.Round(Vu_ACI_COL, 3), MyI.UnitF)

            End If
            Return Vu_ACI_COL

        End Function
        ''' <summary>
        ''' Builds Vc from an ACI shear stress times a concrete shear area and counts the full φVc
        ''' in the returned strength; unit handling, the φ factor, Fy cap, shear depth and ByRef
        ''' outputs follow ACI_Vu_CIRCOL.
        ''' </summary>
        Public Function ACI_Vu_CIRCOL_19(ByRef CE As ConcreteSection, ByVal Mu As Double, ByVal Vu As Double, ByRef IsSpiral As Boolean, ByRef V_RebarIsGood As Boolean, ByRef OUTtext As String, ByVal MyU As Integer, ByRef Smax1 As Double, ByRef MeetsSmax As Boolean, ByRef CC As ConcreteCode, ByVal Nu As Double, ByRef OptionIncludeAxial As Boolean, ByRef MyXML As MyXML_Result, ByRef MyGeneralInfo As ProjectInformation) As Double
            Dim phi_vc, phi_vs As Double
            Dim ShearArea As Double
            Dim s As Double = CE.Sv

            Dim Av As Double


            Dim Vc As Double

            Dim Bo As Double
            Dim SLU As ConcreteSection
            Dim Smax As Double
            Dim VsRequired As Double
            Dim SmaxSpacing As Double
            Dim Vu_ACI_COL As Double
            Dim Un As UnitConversion
            Dim UnitInfo As ProjectInformation
            Dim AswNote As String

            SLU = New ConcreteSection(0)
            CE.Copy(SLU)
            ' UnitInfo is reset with 1 and passed to the Av_min and stress routines, while
            ' MyGeneralInfo is used for Asw, the concrete shear area and report rounding.
            ResetProjectInfo(UnitInfo, 1)
            Av = CE.Rv.Ast * 2

            If MyU >= 2 Then
                Un = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))
                SLU.ModifyUnits(Un, False)
                Vu = Vu * Un.F
                Nu = Nu * Un.F
                Mu = Mu * Un.M
                s = s * Un.Dx
                Av = Av * Un.A

            End If
            phi_vc = CC.Fv


            phi_vs = CC.Fv

            Dim Fy As Double = SLU.Fy
            '60 if fy(max) is 60 by code 
            Fy = Math.Min(Fy, 60)

            MyXML.Add_TwoParameterMultiply("Shear steel provided A", "vs", "2", "", CE.Rv.Name, "", Math.Round(Av, 4), "in2")
            MyXML.Add_SimpleEqual(GREEK_PHI, "v", Math.Round(phi_vc, 3), "")
            MyXML.Add_SimpleEqual("F", "y.v", Math.Round(Fy, 3), "ksi limited to 60 ksi by code")

            ShearArea = SLU.H - 2 * SLU.RStop(0).C
            MyXML.Add_TwoParameterSubtract("Shear depth d", "v", "D", "", "2C", "", Math.Round(ShearArea, 3), " in")
            ShearArea = Max(ShearArea, 0.8 * SLU.H)
            MyXML.Add_TwoParameterMaxComma("Shear depth d", "v", "d", "", "0.8 D", "", Math.Round(ShearArea, 3), "in")
            ' This circular area is only written to the report; ACI_ReturnConcreteShearArea below
            ' replaces it, and that value feeds Vc, the steel limit and the 0.05 minimum.
            Bo = PI * (ShearArea ^ 2) / 4
            MyXML.Add_SimpleEqual("Circular shear area A", "vc", Math.Round(Bo, 2), "in2")

            ' rho_w is a ratio from the section for depth d; when it is exactly 0 the tie area Av
            ' is zeroed, so no tie area enters ACI_Vs_COL.
            Dim rho_w As Double = SLU.Return_ACI_pw(ShearArea)
            Dim Asw As Double = Return_Asw(SLU, AswNote, MyGeneralInfo, MyXML)
            If rho_w = 0.0 Then
                Av = 0.0
                MyXML.Add_SimpleText("Shear area set zero because section has Not Long reinforcement")
            End If
            Bo = ACI_ReturnConcreteShearArea(SLU, False, MyXML, MyGeneralInfo)
            MyXML.Add_SimpleEqual("Concrete area in shear A", "vc", Math.Round(Bo, 3), "in2")
            Dim Av_min As Double = ACI_AvMin(SLU.Fc, MyXML, Bo, CC, SLU.Sv, SLU.Fy, ShearArea, ShearArea, UnitInfo)
            ' Ay is half the diameter and goes to the stress routine together with IsPrestressed,
            ' Mu and Vu.
            Dim Ay As Double = SLU.H / 2

            Dim IsPrestressed As Boolean
            ' Any PrestressType above 0 marks the section as prestressed.
            If CE.PrestressType > 0 Then IsPrestressed = True

            Dim V_cphi_U1 As Double = ACI_318_Shear_stress_vc(SLU.Fc, MyXML, Asw, Av_min, Nu, SLU.A, rho_w, ShearArea, CC, UnitInfo, IsPrestressed, Ay, Mu, Vu, False)
            ' vc is a stress returned by ACI_318_Shear_stress_vc; multiplying it by the concrete
            ' shear area gives the force Vc.
            Vc = V_cphi_U1 * Bo
            MyXML.Add_TwoParameterMultiply("V", "c.U1", "f", "vc", "A", "vc", Math.Round(Vc, 2), " k")
            Dim V_cphi As Double = phi_vc * Vc
            MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "c", Math.Round(phi_vc, 3), "", Math.Round(Vc, 3), "", Math.Round(V_cphi, 3), " k")

            Dim V_sphi As Double
            ' With zero or negative spacing ACI_Vs_COL is not called and φVs stays 0.
            If s > 0 Then V_sphi = phi_vs * ACI_Vs_COL(s, Av, Fy, ShearArea, IsSpiral, MyXML)
            MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "s", Math.Round(phi_vs, 3), "", "V", "s", Math.Round(V_sphi, 3), "k")
            ' Here the limit already includes φ and uses 8√f'c·Ac; e.g. φ = 0.75, f'c = 4 ksi and
            ' Ac = 300 in2 give 0.75 × 8 × 63.25 × 300 / 1000 ≈ 113.8 k.
            Smax = phi_vc * 8 * Math.Sqrt(SLU.Fc * 1000) * Bo / 1000
            MyXML.Add_ThreeParameterMerge("V", "2", GREEK_PHI & "v 8", "", "", "", "", "f", "c", "0.5", "", "A", "vc", "", "", Math.Round(Smax, 2), "k")

            Dim Vs_capacity As Double = V_cphi + Smax
            MyXML.Add_TwoParameterAdd("V", "cap", GREEK_PHI & "V", "c", "V", "2", Math.Round(Vs_capacity, 2), "k")
            Dim VSphi_capacity As Double = V_sphi + V_cphi
            MyXML.Add_TwoParameterAdd("V", "cap", GREEK_PHI & "V", "c", GREEK_PHI & "V", "s", Math.Round(VSphi_capacity, 2), "k")
            ' The factored sum V_sphi + V_cphi is compared with V_cphi + Smax, where both terms
            ' carry phi. Above that limit, Vu_ACI_COL stays 0 and is returned as 0.
            If V_sphi + V_cphi > Vs_capacity Then

                V_RebarIsGood = False
                MyXML.Add_SimpleEqual("Provided shear capacity " & GREEK_PHI & "V", "cap", Math.Round(VSphi_capacity, 3), "k exceeds maximum permitted.")
                MyXML.Add_SimpleText("Shear capacity strength set to zero.")

                OUTtext = OUTtext & "Shear reinf greater than upper limit" + vbNewLine
            Else

                Vu_ACI_COL = V_sphi + V_cphi
                If Math.Abs(Vu) > V_cphi / 2 Then
                    MyXML.Add_SimpleText("Applied shear force Vu=" + CStr(Math.Round(Vu, 3)) + "k exceeds half of concrete strength 0.5Vc")
                    VsRequired = Math.Abs(Vu) - V_cphi / 2
                    MyXML.Add_TwoParameterSubtract("Required reinforcement strength V", "s.req1", "V", "u", "0.5 " & GREEK_PHI & "V", "c", Math.Round(VsRequired, 3), "k")
                    VsRequired = Math.Max(VsRequired, 0.05 * Bo)
                    MyXML.Add_TwoParameterMaxComma("V", "s.req", "V", "s.req1", "0.05 A", "c", Math.Round(VsRequired, 3), "k")

                    ' Unlike ACI_Vu_CIRCOL, VsRequired is compared with the φ·8√f'c·Ac limit, not
                    ' 4√f'c·Ac, when choosing between the d/2 and d/4 spacing limits.
                    If VsRequired < Smax Then
                        SmaxSpacing = Math.Min(ShearArea / 2, 24)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.5 d", "", "24 inch", "", Math.Round(SmaxSpacing, 3), "inch")
                        If s > SmaxSpacing Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            Vu_ACI_COL = 0
                            OUTtext = OUTtext & "Shear reinf. spacing greater than d/2." + vbNewLine
                            MyXML.Add_SimpleText("Shear spacing is greater than 0.5d or 24inches, does not meet ACI requirements.")

                            MyXML.Add_SimpleText("Shear capacity strength set to zero.")

                            GoTo EndMe
                        End If
                    Else

                        SmaxSpacing = Math.Min(ShearArea / 4, 12)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.25 d", "", "12 inch", "", Math.Round(SmaxSpacing, 3), "inch")
                        If s > SmaxSpacing Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            Vu_ACI_COL = 0
                            OUTtext = OUTtext & "Shear reinf. spacing greater than d/4." + vbNewLine
                            MyXML.Add_SimpleText("Shear spacing is greater than 0.25d or 12inches, does not meet ACI requirements.")

                            MyXML.Add_SimpleText("Shear capacity strength set to zero.")

                            GoTo EndMe
                        End If
                    End If

                    V_RebarIsGood = True
                    ' Both the spacing-checked path and the low-shear path return the full φVs +
                    ' φVc, not half of φVc.
                    Vu_ACI_COL = V_sphi + V_cphi

                    MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n", GREEK_PHI & "V", "s", GREEK_PHI & "V", "c", Math.Round(Vu_ACI_COL, 3), "k")

                Else
                    MyXML.Add_SimpleText("Applied shear force Vu=" + CStr(Math.Round(Vu, 3)) + "k does not exceed half of concrete strength 0.5Vc")
                    Vu_ACI_COL = V_sphi + V_cphi
                    V_RebarIsGood = True


                    MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n", "V", "s", "V", "c", Math.Round(Vu_ACI_COL, 3), "k")
                End If
            End If
EndMe:
            ' Smax1 is 0 when the steel limit failed or |Vu| did not exceed half of φVc, since no
            ' spacing limit is set on those paths.
            Smax1 = SmaxSpacing

            ' Converted back with the reciprocals of the entry factors; Un is set only when MyU is
            ' 2 or more.
            If MyU >= 2 Then
                Vu_ACI_COL = Vu_ACI_COL * (1 / Un.F)
                Smax1 = Smax1 * (1 / Un.Dx)

                MyXML.Add_SimpleEqual("Max. shear reinforcement spacing S", "max", Math.Round(Smax1, MyGeneralInfo.RoundDX), MyGeneralInfo.UnitD)
                MyXML.Add_SimpleEqual(GREEK_PHI & "V", "n", Math.Round(Vu_ACI_COL, 3), MyGeneralInfo.UnitF)

            End If

            Return Vu_ACI_COL

        End Function
#End Region
    End Class
End Module
