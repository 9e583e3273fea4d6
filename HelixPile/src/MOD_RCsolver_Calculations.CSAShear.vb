' Computes CSA A23.3 shear resistance for reinforced concrete members: a slab concrete stress, a
' minimum stirrup area, rectangular beam and slab capacities, and a circular column capacity. The
' capacity functions take an effective depth from the first top or bottom rebar layer. They then
' get the shear area, the provided steel area and the minimum area, and combine a concrete term
' with a steel term through helpers shared with the ACI routines. Inputs are converted into a base
' unit set, UnitConvert(1) or UnitConvert(0), before the code formulas are applied, and results
' are scaled back to project units. Most steps also write a line to the MyXML report, so the order
' of calls sets the order of the report.
Imports System.Math
Imports OpenTK.Graphics.OpenGL
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_Loads
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_SecondOrder

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver
        ''' <summary>
        ''' Returns 0.38 times min(sqrt(fc), 8), with fc in base units, scaled back by the fc ratio
        ''' of the project unit system. Example in unit system 2, where both ratios equal 1: fc = 25
        ''' gives a root of 5 and vc = 1.9. fc = 100 gives 10, which is capped to 8, so vc = 3.04.
        ''' </summary>
        Function CSA_23_2019_Shear_stress_vc_Slab(ByRef fc As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Av As Double, ByRef Avmin As Double, ByRef Nu As Double, ByRef Ag As Double, ByRef pw As Double, ByRef d As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim vc1 As Double
            Dim vc2 As Double
            Dim f1 As Double
            Dim kr As Double
            Dim AGc As Double
            kr = fc
            AGc = Nu
            f1 = Ag
            Dim dc As Double
            dc = d


            ' Skipping system 2 changes nothing, because UnitSystem - 1 then indexes
            ' UnitConvert(1) and every ratio is 1.
            If MyI.UnitSystem <> 2 Then
                kr *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
                AGc *= UnitConvert(MyI.UnitSystem - 1).F / UnitConvert(1).F
                f1 *= UnitConvert(MyI.UnitSystem - 1).A / UnitConvert(1).A
                dc *= UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(1).D
            End If
            Dim b1 As Double
            b1 = 0.38
            With MyXML
                .Add_SimpleEqual("converted f", "c", Round(kr, 2), " psi")
            End With
            Dim vcmax As Double
            vcmax = 8
            vc1 = Math.Sqrt(kr)
            With MyXML
                .Add_TwoParameterLastParenthesesPower(" f", "vc.1", "", "", "f", "c", "0.5", Round(vc1, 2), " MPa")
                .Add_SimpleEqual(" f", "vc.max", Round(vcmax, 2), " MPa")
            End With


            ' Capping the root at 8 means any base fc above 64 gives no further gain.
            vc1 = Min(vc1, vcmax)
            With MyXML
                .Add_TwoParameterMinComma("f", "vca", "f", "vc.1", "f", "vc.max", Round(vc1, 2), "MPa")
            End With

            ' vc2 holds the capped root in project units, which the final value is taken from.
            ' It is overwritten with that value further down.
            vc2 = vc1
            ' This conversion runs for every unit system. For system 2 the ratio is 1.
            vc2 *= UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
            MyXML.Add_SimpleEqual("Thus f", "vca", Round(vc2, MyI.RoundF), MyI.UnitFY)

            ' The factor b1 = 0.38 scales the capped root, and this product is the value returned.
            vc1 = vc2 * b1
            With MyXML
                .Add_TwoParameterMultiply("f", "vc", b1, "", "f", "vca", Round(vc1, MyI.RoundF + 1), MyI.UnitFY & " Eq. 13.7")
            End With

            vc2 = vc1

            Return vc2
        End Function

        ''' <summary>
        ''' Returns the minimum shear steel area 0.06 sqrt(fc) bw s / fy. It works in base units and
        ''' converts the area back for other unit systems. Example in base units: fc = 25, bw = 300,
        ''' s = 200 and fy = 400 give 0.06 × 5 × 300 × 200 / 400 = 45. fy is the divisor, so it must
        ''' be nonzero.
        ''' </summary>
        Function CSA_23_2019_AvMin(ByRef fc As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Avc As Double, ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef Sv As Double, ByRef fy As Double, ByRef d As Double, ByRef bw As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            Dim KR As Double
            KR = fc

            Dim KR2 As Double
            KR2 = fy

            Dim KR3 As Double
            Dim Bw_uC As Double

            Bw_uC = bw


            Dim Sv_uC As Double
            Sv_uC = Sv


            If MyI.UnitSystem <> 2 Then


                KR *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
                ' fy is a stress, so it is converted with the same fc ratio as the concrete
                ' strength.
                KR2 *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc

                Bw_uC *= UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(1).D
                Sv_uC *= UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(1).D
            End If


            With MyXML
                .Add_SimpleText("CSA A23.319 min shear area calculations, 11.2.8.2")
                .Add_SimpleEqual("converted f", "c", Round(KR, 2), " MPa")
                .Add_TwoParameterLastParenthesesPower("Value of f", "vc1", "", "", "f", "c", "0.5", Round(Math.Sqrt(KR), 1), " psi")
            End With


            ' The area depends on the converted web width and stirrup spacing, not on the
            ' effective depth passed in.
            KR3 = 0.06 * Math.Sqrt(KR) * Bw_uC * Sv_uC / KR2

            With MyXML
                .Add_SimpleEqual("A", "v.min", "0.06 fc^0.5 Bw Sv/Fy = " & Round(KR3, 3), "cm2")
            End With

            ' The area is rescaled from the base system whenever UnitSystem is not 2. System 2
            ' returns the raw product.
            If MyI.UnitSystem <> 2 Then
                KR3 *= UnitConvert(1).A / UnitConvert(MyI.UnitSystem - 1).A
                With MyXML
                    .Add_SimpleEqual("A", "v.min", Round(KR3, MyI.RoundA + 1), MyI.UnitA)
                End With
            End If

            Return KR3
        End Function


        ''' <summary>
        ''' Returns the factored rectangular capacity phi Vs + phi Vc. The result becomes 0 when the
        ''' x shear exceeds half of phi Vc and the provided stirrup area is below the minimum. The
        ''' function has no declared return type, so the Double comes back as Object.
        ''' </summary>
        Function CSA_Vcap_Rect(ByRef CE As ConcreteSection, ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef OptLookAtBot As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyL As BeamLoad)
            Dim KR As Double
            Dim KRmin As Double
            KRmin = CE.H / 2

            Dim Sec_D As Double
            ' The effective depth is the height less the cover of the first rebar layer: the top
            ' layer when OptLookAtBot is False, otherwise the bottom layer.
            If OptLookAtBot = False Then Sec_D = CE.H - CE.RStop(0).C : KRmin *= -1 Else Sec_D = CE.H - CE.RSbot(0).C

            Dim Pw As Double
            Pw = CE.Return_ACI_pw(Sec_D)
            Dim SHmax1 As Double
            SHmax1 = CE.Sh


            Dim AShear As Double
            AShear = ACI_ReturnConcreteShearArea(CE, True, MyXML, OptLookAtBot, MyI)
            Dim TW As Double
            TW = CE.Tw
            Dim ASW As Double
            Dim OUTtext As String
            ASW = Return_Asw(CE, OUTtext, MyI, MyXML)

            Dim VsOnlyCap As Double
            VsOnlyCap = ACI_Shear_ResistanceSteel(CC.Fv, ASW, CE.Fy, SHmax1, Sec_D, MyXML, MyI)


            Dim TempKRMIN As Double
            ' AvMin reads fc, fy, Sv and the web width Tw, so the minimum area depends on web
            ' width and stirrup spacing.
            TempKRMIN = CSA_23_2019_AvMin(CE.Fc, MyXML, AShear, CC, CE.Sv, CE.Fy, Sec_D, TW, MyI)

            CE.PrestressType()
            Dim VC As Double
            VC = CSA_23_2019_Shear_stress_vc(CE.Fc, MyXML, ASW, TempKRMIN, MyL.P, CE.A, Pw, Sec_D, MyI)

            Dim Vc_CAP As Double
            ' The concrete capacity applies the CC.Fv factor to the shear area AShear, and the
            ' same factor also goes into the steel resistance.
            Vc_CAP = ACI_Return_PHI_Vc(AShear, CC.Fv, VC, MyXML, MyI)

            ' The depth is scaled by ConvDX, and by a further 0.328 for UnitSystem 1, before it is
            ' compared with 0.75. At or below 0.75, minimum steel is waived when the resultant
            ' shear stays under Vc_CAP.
            Dim LimitDepth As Double
            LimitDepth = CE.H * MyI.ConvDX
            If MyI.UnitSystem = 1 Then
                LimitDepth *= 0.328
            End If
            ' Sections deeper than the limit skip this block, so they always keep the computed
            ' minimum area.
            If LimitDepth <= 0.75 Then
                MyXML.Add_SimpleText("Section depth is smaller than 750mm shear reinforcement only required if Vc is exceeded.")
                Dim Vu As Double
                ' This is the resultant of the two shear components. Abs is applied to a sum of
                ' squares, which cannot be negative.
                Vu = Math.Abs(Math.Pow(MyL.Vx, 2) + Math.Pow(MyL.Vy, 2)) ^ 0.5
                MyXML.Add_SimpleEqual("V", "fu", Round(Vu, 3), MyI.UnitF)
                If Math.Abs(Vu) < Vc_CAP Then
                    ' Zeroing the minimum makes the later ASW < TempKRMIN test false for any
                    ' non-negative ASW, so these sections cannot have their capacity zeroed.
                    TempKRMIN = 0
                    MyXML.Add_SimpleText("Vfu smaller than Vc, min shear reinforcement not required")
                Else
                    MyXML.Add_SimpleText("Vfu greater than Vc, min shear reinforcement")
                End If

            End If

            KR = VsOnlyCap + Vc_CAP
            With MyXML
                .Add_TwoParameterAdd(Mod_Math.GREEK_PHI & "V", "n.x", Mod_Math.GREEK_PHI & " V", "r.st", Mod_Math.GREEK_PHI & " V", "c", Round(KR, MyI.RoundF), MyI.UnitF)
            End With

            ' Only Vx is tested here, while the depth waiver used the resultant. Example: with phi
            ' Vc = 100, a Vx of 60 exceeds 50, so an ASW below the minimum sets the capacity to 0.
            ' A Vx of 40 keeps phi Vs + phi Vc.
            If Math.Abs(MyL.Vx) > 0.5 * Vc_CAP Then
                If ASW < TempKRMIN Then
                    MyXML.Add_SimpleText("Min. shear reinforcement area requirements not met. Shear capacity set to zero.")
                    KR = 0
                End If
            End If

            Return KR
        End Function


        ''' <summary>
        ''' Repeats the depth, shear area, provided steel, minimum area and vc steps of
        ''' CSA_Vcap_Rect, logging each to MyXML, then reads the phi factor from CC.Fv.
        ''' </summary>
        Function CSA_vc(ByRef CE As ConcreteSection, ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef OptLookAtBot As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyL As BeamLoad) As Double
            Dim KRmin As Double
            KRmin = CE.H / 2

            Dim Sec_D As Double
            If OptLookAtBot = False Then Sec_D = CE.H - CE.RStop(0).C : KRmin *= -1 Else Sec_D = CE.H - CE.RSbot(0).C

            Dim Pw As Double
            Pw = CE.Return_ACI_pw(Sec_D)
            Dim SHmax1 As Double
            SHmax1 = CE.Sh


            Dim AShear As Double
            AShear = ACI_ReturnConcreteShearArea(CE, True, MyXML, OptLookAtBot, MyI)
            Dim TW As Double
            TW = CE.Tw
            Dim ASW As Double
            Dim OUTtext As String
            ASW = Return_Asw(CE, OUTtext, MyI, MyXML)

            Dim TempKRMIN As Double
            TempKRMIN = CSA_23_2019_AvMin(CE.Fc, MyXML, AShear, CC, CE.Sv, CE.Fy, Sec_D, TW, MyI)

            CE.PrestressType()
            Dim VC As Double
            VC = CSA_23_2019_Shear_stress_vc(CE.Fc, MyXML, ASW, TempKRMIN, MyL.P, CE.A, Pw, Sec_D, MyI)

            Dim Phi_c As Double
            Phi_c = CC.Fv

        End Function

        ''' <summary>
        ''' Slab version of the rectangular check, using the slab vc. With shear steel present,
        ''' capacity is capped at Vc_CAP + Vc2. Without it, capacity is the concrete resistance alone.
        ''' </summary>
        Function CSA_Vcap_Rect_Slab(ByRef CE As ConcreteSection, ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef OptLookAtBot As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyL As BeamLoad)
            Dim KRmin As Double
            KRmin = CE.H / 2

            Dim Sec_D As Double
            If OptLookAtBot = False Then
                Sec_D = CE.H - CE.RStop(0).C
                KRmin *= -1
            Else
                Sec_D = CE.H - CE.RSbot(0).C
            End If


            Dim Pw As Double
            Pw = CE.Return_ACI_pw(Sec_D)
            Dim SHmax1 As Double
            SHmax1 = CE.Sh


            Dim AShear As Double
            AShear = ACI_ReturnConcreteShearArea(CE, True, MyXML, OptLookAtBot, MyI)
            Dim TW As Double
            TW = CE.Tw
            Dim ASW As Double
            Dim OUTtext As String
            ASW = Return_Asw(CE, OUTtext, MyI, MyXML)

            Dim VsOnlyCap As Double
            VsOnlyCap = ACI_Shear_ResistanceSteel(CC.Fv, ASW, CE.Fy, SHmax1, Sec_D, MyXML, MyI)


            Dim TempKRMIN As Double
            TempKRMIN = CSA_23_2019_AvMin(CE.Fc, MyXML, AShear, CC, CE.Sv, CE.Fy, Sec_D, TW, MyI)

            CE.PrestressType()
            Dim VC As Double
            ' Uses the slab stress 0.38 min(sqrt(fc), 8) in place of the beam vc.
            VC = CSA_23_2019_Shear_stress_vc_Slab(CE.Fc, MyXML, ASW, TempKRMIN, MyL.P, CE.A, Pw, Sec_D, MyI)

            Dim Vc_CAP As Double
            Vc_CAP = ACI_Return_PHI_Vc(AShear, CC.Fv, VC, MyXML, MyI)

            ASW = Return_Asw(CE, OUTtext, MyI, MyXML)
            ' The steel resistance is recomputed here, and this value is the one tested below.
            VsOnlyCap = ACI_Shear_ResistanceSteel(CC.Fv, ASW, CE.Fy, SHmax1, Sec_D, MyXML, MyI)

            Dim Vsc2 As Double
            Dim mycheck As Double
            Dim MyCHECK2 As Double
            ' A positive steel resistance selects the capped steel-plus-concrete path. Zero or a
            ' negative value leaves the concrete capacity alone.
            If VsOnlyCap > 0 Then
                MyXML.Add_SimpleText("Section 13.3.7.1 follow ACI for shear reinforcement of slabs")
                CE.PrestressType()

                ' The extra term is the ACI stress helper at factor 8, multiplied by the shear
                ' area, phi and the ConvFY force factor. Adding it to phi Vc gives the ceiling
                ' MyCHECK2.
                Vsc2 = ACI_318_Shear_stress_vc_times_Factor(CE.Fc, MyXML, MyI, 8, "2") * AShear * CC.Fv * MyI.ConvFY
                MyXML.Add_TwoParameterMultiply("V", "c2", Mod_Math.GREEK_PHI & "A", "c", "f", "vc2", Round(Vsc2, 2), MyI.UnitF)
                MyCHECK2 = Vc_CAP + Vsc2
                MyXML.Add_TwoParameterAdd("V", "u.max", Mod_Math.GREEK_PHI & "V", "c", "V", "c2", Round(MyCHECK2, MyI.RoundF + 1), MyI.UnitF)
                mycheck = VsOnlyCap + Vc_CAP
                With MyXML
                    .Add_TwoParameterAdd(Mod_Math.GREEK_PHI & "V", "n.x", Mod_Math.GREEK_PHI & " V", "r.st", Mod_Math.GREEK_PHI & " V", "c", Round(mycheck, MyI.RoundF), MyI.UnitF)
                End With

                ' Example: phi Vc = 50 and Vc2 = 40 give a ceiling of 90. A phi Vs of 60 would
                ' give 110, so the capacity is cut to 90.
                If mycheck > MyCHECK2 Then
                    MyXML.Add_SimpleEqual("Shear strength limited by maximum permitted value V", "u.max", Round(MyCHECK2, MyI.RoundF), MyI.UnitF)
                    mycheck = MyCHECK2
                End If

                ACI_MaxShearReinforcementStrength(Vc_CAP, CC.Fv, MyXML, MyI)

                ' This is the same minimum-steel rule as the rectangular check, but with no depth
                ' waiver, so TempKRMIN always holds the computed minimum here.
                If Math.Abs(MyL.Vx) > 0.5 * Vc_CAP Then
                    If ASW < TempKRMIN Then
                        MyXML.Add_SimpleText("Min. shear reinforcement area requirements not met. Shear capacity set to zero.")
                        mycheck = 0
                    End If
                End If
            Else
                mycheck = Vc_CAP
            End If
            With MyXML
                .Add_TwoParameterAdd(Mod_Math.GREEK_PHI & "V", "n.x", Mod_Math.GREEK_PHI & " V", "r.st", Mod_Math.GREEK_PHI & " V", "c", Round(mycheck, MyI.RoundF), MyI.UnitF)
            End With

            Return mycheck
        End Function

        ''' <summary>
        ''' Return CSA shear capacity for circular columns.
        ''' </summary>
        Function CSA_Vu_CIRCOL(ByRef SL As ConcreteSection, ByVal Mu As Double, ByVal Vu As Double, ByRef IsSpiral As Boolean, ByRef V_RebarIsGood As Boolean, ByRef OUTtext As String, ByVal MyU As Integer, ByRef Smax1 As Double, ByRef MeetsSmax As Boolean, ByRef CC As MOD_ConcreteCode.ConcreteCode, Nu As Double, ByRef OptionIncludeAxial As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' Svstirrup is the tie spacing that is checked against the spacing caps further down.
            Dim Svstirrup As Double
            Dim Vs As Double
            Dim Vntemp As Double
            Dim Phi_c As Double
            Dim kr_v As Double
            Dim V_fc As Double
            Dim Smax2 As Double
            Dim SmaxUI11 As Double
            Dim SectionTemp As ConcreteSection
            Dim Fc As Double
            Dim Vc_COL As Double
            Dim phi_s As Double
            Dim Fy As Double
            Dim Av As Double
            Dim dy As Double
            Dim ag As Double
            Dim Pw As Double
            Dim d As Double
            Svstirrup = SL.Sv
            ' Material strengths, height, cover and area are read from a new section filled by
            ' SL.Copy.
            SectionTemp = New ConcreteSection(0)
            SL.Copy(SectionTemp)
            ' The provided area counts two legs of the tie bar Rv.
            Av = SL.Rv.Ast * 2
            Fc = SectionTemp.Fc
            Phi_c = CC.Fv
            Phi_s = CC.Fv
            Fy = SectionTemp.Fy


            MyXML.Add_TwoParameterMultiply("Shear steel provided A", "vs", "2", "", SL.Rv.Name, "", Round(Av, MyI.RoundA), MyI.UnitA)
            MyXML.Add_SimpleEqual(Mod_Math.GREEK_PHI, "v", Round(Phi_c, 3), "")
            MyXML.Add_SimpleEqual("F", "y.v", Round(Fy, 3), MyI.UnitFY)

            ' The shear depth is the diameter less twice the cover, raised to at least 0.8 of the
            ' diameter. Example: H = 600 with cover 50 gives 500, which is above 480, so d = 500
            ' and the area is pi × 500² / 4 ≈ 196350.
            d = SectionTemp.H - 2 * SectionTemp.RStop(0).C
            MyXML.Add_TwoParameterSubtract("Shear depth d", "v", "D", "", "2C", "", Round(d, 3), MyI.UnitD)
            d = Math.Max(d, 0.8 * SectionTemp.H)
            MyXML.Add_TwoParameterMaxComma("Shear depth d", "v", "d", "", "0.8 D", "", Round(d, 3), MyI.UnitD)
            dy = Math.PI * d ^ 2 / 4


            If SL.IsDrilledPile Then
                MyXML.Add_SimpleText("Analysis considers section core. No further reductions for 25mm from edge required for drilled piles.")
            End If

            MyXML.Add_SimpleEqual("Circular shear area A", "vc", Round(dy, 2), MyI.UnitD & "2")

            V_fc = CSA_23_2019_Shear_stress_vc(Fc, MyXML, Av, Pw, Nu, SectionTemp.A, ag, d, MyI)
            ' The concrete capacity uses the circle of diameter d as its shear area.
            Vc_COL = ACI_Return_PHI_Vc(dy, CC.Fv, V_fc, MyXML, MyI)
            MyXML.Add_TwoParameterMultiply(Mod_Math.GREEK_PHI & "V", "c", Round(Phi_c, 3), "", "vc A", "c", Round(Vc_COL, 3), MyI.UnitF)
            If ag > 0.0! Then
                Vs = CSA_Vs_COL(Svstirrup, Av, Fy, d, IsSpiral, MyXML, MyI)
                Vs *= Phi_s
            End If
            MyXML.Add_TwoParameterMultiply(Mod_Math.GREEK_PHI & "V", "s", Round(Phi_s, 3), "", "V", "s", Round(Vs, 3), "k")


            ' fc is converted to the UnitConvert(0) base. Smax1 = 4 sqrt(1000 fc) × area / 1000 is
            ' a force limit on the steel term, converted to project force units for systems above
            ' 1. Example: fc = 4 and area = 100 give 4 × 63.25 × 100 / 1000 ≈ 25.3.
            kr_v = SectionTemp.Fc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            Smax1 = 4 * Math.Sqrt(kr_v * 1000) * dy * UnitConvert(MyI.UnitSystem - 1).A / UnitConvert(0).A / 1000
            If MyI.UnitSystem > 1 Then
                Smax1 *= UnitConvert(0).F / UnitConvert(MyI.UnitSystem - 1).F
            End If


            Smax2 = ACI_318_Shear_stress_MaxSteelForce(SectionTemp.Fc, dy, MyXML, MyI)

            MyXML.Add_SimpleText("Compliment equations with ACI min spacing for shear reinforcements")

            ' Steel strength above twice Smax1 leaves Vntemp at its default of 0, so the function
            ' returns 0.
            If Vs > 2 * Smax1 Then
                V_RebarIsGood = False
                MyXML.Add_SimpleEqual("Provided strength steel " & Mod_Math.GREEK_PHI & "V", "s", Round(Vs, 3), MyI.UnitF & " exceeds maximum permitted.")
                MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                OUTtext = OUTtext & "Shear reinf greater than upper limit" & vbCrLf
            Else
                ' From here on V_fc holds the factored concrete capacity rather than the stress.
                V_fc = Vc_COL
                Vntemp = Vs + V_fc
                If Math.Abs(Vu) > V_fc / 2.0! Then
                    MyXML.Add_SimpleText("Applied shear force Vu=" & Round(Vu, 3) & "k exceeds half of concrete strength 0.5Vc")
                    Dim vmax As Double
                    Dim vmin As Double
                    ' The spacing caps are 24 and 12 in base length units, converted for unit
                    ' systems above 1.
                    vmax = 24
                    vmin = 12
                    If MyI.UnitSystem > 1 Then
                        vmax *= UnitConvert(0).D / UnitConvert(MyI.UnitSystem - 1).D
                        vmin *= UnitConvert(0).D / UnitConvert(MyI.UnitSystem - 1).D
                    End If
                    Dim V_1 As Double
                    V_1 = Math.Abs(Vu) - V_fc / 2.0!
                    MyXML.Add_TwoParameterSubtract("Required reinforcement strength V", "s.req1", "V", "u", "0.5 " & Mod_Math.GREEK_PHI & "V", "c", Round(V_1, 3), MyI.UnitF)
                    ' The required steel strength is the excess over half of phi Vc, floored at
                    ' 0.05 times the shear area. Example: phi Vc = 100 and Vu = 70 give 20 before
                    ' the floor is applied.
                    V_1 = Math.Max(V_1, 0.05 * dy)
                    MyXML.Add_TwoParameterMaxComma("V", "s.req", "V", "s.req1", "0.05 A", "c", Round(V_1, 3), MyI.UnitF)
                    ' Below the force limit the spacing cap is min(d/2, 24); at or above it, the
                    ' cap is min(d/4, 12). Example: d = 20 gives a cap of 10, so a spacing of 12
                    ' returns a capacity of 0.
                    If V_1 < Smax1 Then
                        SmaxUI11 = Math.Min(d / 2, vmax)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.5 d", "", "24 inch", "", Round(SmaxUI11, 3), MyI.UnitD)
                        If Svstirrup > SmaxUI11 Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            Vntemp = 0
                            OUTtext = OUTtext & "Shear reinf. spacing greater than d/2." & vbCrLf

                            MyXML.Add_SimpleText("Shear spacing is greater than 0.5d or 24inches, does not meet ACI requirements.")
                            MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                            ' The jump skips setting V_RebarIsGood to True, so it stays False.
                            GoTo OUTTA98
                        End If
                    Else
                        SmaxUI11 = Math.Min(d / 4, vmin)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.25 d", "", "12 inch", "", Round(SmaxUI11, 3), MyI.UnitD)
                        If Svstirrup > SmaxUI11 Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            Vntemp = 0
                            OUTtext = OUTtext & "Shear reinf. spacing greater than d/4." & vbCrLf

                            MyXML.Add_SimpleText("Shear spacing is greater than 0.25d or 12inches, does not meet ACI requirements.")
                            MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                            GoTo OUTTA98
                        End If
                    End If
                    V_RebarIsGood = True
                    ' Both load branches add only half of phi Vc to phi Vs.
                    Vntemp = Vs + V_fc / 2.0!
                    MyXML.Add_TwoParameterAdd(Mod_Math.GREEK_PHI & "V", "n", Mod_Math.GREEK_PHI & "V", "s", "0.5 " & Mod_Math.GREEK_PHI & "V", "c", Round(Vntemp, 3), MyI.UnitF)
                Else
                    MyXML.Add_SimpleText("Applied shear force Vu=" & Round(Vu, 3) & "k does not exceed half of concrete strength 0.5Vc")
                    Vntemp = Vs + V_fc / 2.0!
                    V_RebarIsGood = True
                    MyXML.Add_TwoParameterAdd(Mod_Math.GREEK_PHI & "V", "n", "V", "s", "0.5 V", "c", Round(Vntemp, 3), MyI.UnitF)
                End If
            End If
OUTTA98:
            ' On return Smax1 holds the spacing cap, not the force limit. It is 0 when the spacing
            ' step was not reached.
            Smax1 = SmaxUI11
            Return Vntemp
        End Function
    End Class

End Module
