Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver
#Region "shear"


        ''' <summary>
        ''' Returns the minimum shear steel area as Av.min = 60·bw·s/fyt in square inches, raised to
        ''' one 3/8 inch spiral bar when IsSpiral is nonzero. When UnitSystem &gt; 1 the result is
        ''' scaled back to the project's area unit. Example: bw = 12 in, s = 6 in, fy = 60 →
        ''' 60·12·6/60000 = 0.072 in2, and a spiral gives max(0.072, 0.1104) = 0.1104 in2.
        ''' </summary>
        Function AREMA_AvMin(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef Avc As Double, ByRef CC As ConcreteCode, ByRef Sv As Double,
                             ByRef fy As Double, ByRef d As Double, ByRef bw As Double, ByRef MyI As ProjectInformation, ByRef IsSpiral As Double) As Double

            '6.2.2 nominal spiral shear area
            'AREMA A=v.min=60 x b(subscript w) x S/f(subscript yt)
            'English units at the moment: in AREMA eq. 2=6;
            'fc in psi
            'Av.min = 60x b x S/Fy at a minimum for reinforcing steel
            'and a minimum of..
            'A(subscript v.min.spiral)=0.11bw x S/fyt for spiral reinforcement;
            'minimum size of spiral reinforcement is 3/8 inch
            'there is also a check on volumetric ratio of spiral for minimum concrete core
            Dim f As Double = fc
            Dim c As Double = fy
            Dim b As Double = bw
            Dim s As Double = Sv

            Dim Avmin As Double
            ' Unit systems 0 and 1 are used as given. Higher systems are scaled by the ratio of
            ' the UnitConvert entry at UnitSystem-1 to entry 0, and fy uses the same fc stress
            ' ratio.
            If MyI.UnitSystem > 1 Then
                f *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
                c *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
                b *= UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
                s *= UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
            End If


            '1.0 nominal area of shear steel
            Dim A As Double


            MyXML.Add_SimpleText("AREMA 2015 min shear area calculations, english units, Sec. 2.10.1 ")
            ' From here f and c must be in ksi, because the ×1000 gives the psi that the
            ' 60·bw·s/fyt equation expects.
            f *= 1000 '######################## convert to psi ################################
            c *= 1000 '######################## convert to psi ##########################
            MyXML.Add_SimpleEqual("converted f", "c", Math.Round(f, 2), " psi")
            ' sqrt(f'c) only goes to the report. Av.min does not depend on fc.
            A = Math.Sqrt(f)
            MyXML.Add_TwoParameterLastParenthesesPower("Value of f", "vc1", "", "", "f", "c", "0.5", Math.Round(A, 1), " psi")
            '6 in/in=60 s
            'A(subscript v.min)=60 x b(subscript w) x S/f(subscript yt)
            Avmin = 60 * b * s / c

            MyXML.Add_FractionTwoByOne("A", "v.min", "60 s", "", "", "b", "w", "", "f", "yt", "", Math.Round(Avmin, 3), "in2 EQ. 2=6")
            AREMA_AvMin = Avmin

            ' IsSpiral is a Double, so any nonzero value counts as a spiral.
            If IsSpiral Then
                'minimum 3/8 inch bar is .11 sq. inches
                Dim MinSpiral As Double = 0.11044661672776616 '3/8' inch diameter
                MyXML.Add_SimpleEqual("A", "v.min.spiral", Math.Round(MinSpiral, 3), " min 3/8 inch bar for spiral")
                AREMA_AvMin = Math.Max(AREMA_AvMin, MinSpiral)
            End If

            ' The area ratio is the inverse of the one used on the inputs. The converted value is
            ' reported only in this branch.
            If MyI.UnitSystem > 1 Then
                AREMA_AvMin *= UnitConvert(0).A / UnitConvert(MyI.UnitSystem - 1).A
                MyXML.Add_SimpleEqual("A", "v.min", Math.Round(AREMA_AvMin, MyI.RoundA + 1), MyI.UnitA)
            End If


        End Function
        ''' <summary>
        ''' Steel volume of one turn (AsBar·π·D) divided by the core volume over pitch s
        ''' (π·Dcore²/4·s). All lengths must share one unit. A zero s or Dcore gives Infinity or
        ''' NaN. Example: AsBar = 0.11, D = Dcore = 12, s = 3 → 4.147/339.3 ≈ 0.0122.
        ''' </summary>
        Function SpiralVolumetricRatio(ByRef Dcore As Double, ByRef D As Double, ByRef AsBar As Double, ByRef s As Double) As Double
            Dim R As Double
            'Vspiral=area or spiral x circumference
            '='As x pi x (Dcore-D
            'Vcore=area or core x length
            '= pi Dcore^2 /4 x s
            'where D is the diameter of the bar
            R = AsBar * D * Math.PI / (Math.PI * Dcore ^ 2 / 4 * s)
            SpiralVolumetricRatio = R
        End Function
        ''' <summary>
        ''' ρs = 0.45(Ag/Ac − 1)·fc/fy in ksi, with fy capped at 60. Ag ≤ Ac gives zero or a
        ''' negative ratio. Example: Ag = 314, Ac = 201, fc = 4, Fy = 75 → 0.45·0.562·4/60 ≈ 0.0169.
        ''' </summary>
        Function AREMA_MinSpiralVolumeRatioUSunits(ByRef Ag As Double, ByRef Ac As Double, ByRef fc As Double, ByRef Fy As Double) As Double
            'AREMA Manual Chapter 9 COncrete Structures and Foundations, Part 1. ...
            'Design and Construction of Concrete Structures section 9.3.2.1 - if water tanks...
            'or exposed to wet conditions, then then p(s)=0.4(A(subscript g)/A(subscript c)-1)f(subscript c)'/f(subscript ys)
            'eq. 9-2. fc in ksi, size and conforming square, rectangular of actual shape
            '
            'For tied or spirasl-confined columns, P(subscript s)=0.45(A(subscript g)/A(subscript c)-1)f(subscript c)'/f(subscript ys)
            '
            'minimum spiral is potentially 3/8 inch outside diameter so, A=0.11 sq. ins
            'minimum rebar is the LRFD #3 or metric #10, with an area of 0.11 sq ins (71 mm2)
            Dim R As Double = 0.45 * (Ag / Ac - 1) * fc / Math.Min(Fy, 60.0) ' in U.S. FPS units
            AREMA_MinSpiralVolumeRatioUSunits = R
        End Function


        Function IS456_2000_BeamShearCapacity(ByRef C As ConcreteSection, ByRef CC As ConcreteCode,
                                   ByRef MyXML As MyXML_Result, ByRef MyL As BeamLoad,
                                   ByRef OptIncludeAxial As Boolean,
                                   ByRef V_RebarIsGood As Boolean,
                                   ByRef Smax As Double, ByVal MeetsSmax As Boolean,
                                   ByRef MyI As ProjectInformation, ByRef OptTreatAsSlab As Boolean) As Double  ' General Function:

            Select Case C.Type
                Case 0
                    'rectangular section and compression vs. compression vs. tension check
                    Return IS456_2000_Vcap_Rect(C, MyL.Mx, MyL.Vx, V_RebarIsGood, "", MyI.UnitSystem, Smax, MeetsSmax, CC,
                                                 MyL.P, OptIncludeAxial, MyXML, MyI, OptTreatAsSlab, False)

                Case 1, 2  '*tapered tee, I beam
                    Return IS456_2000_Vcap_Rect(C, MyL.Mx, MyL.Vx, V_RebarIsGood, "", MyI.UnitSystem, Smax, MeetsSmax, CC,
                                                 MyL.P, OptIncludeAxial, MyXML, MyI, False, False)

                Case 4 ' circular columns
                    Return IS456_2000_Vu_CIRCOL(C, MyL.Mx, MyL.Vx, C.IsSpiral, V_RebarIsGood, "", MyI.UnitSystem, Smax, MeetsSmax, CC,
                                                 MyL.P, OptIncludeAxial, MyXML, MyI)

            End Select

        End Function


        ''' <summary>
        ''' δ = 1 + 3Pu/(Ag·fck) is held between 0 and 1.5. A negative Pu lowers it below 1.
        ''' Example: 3Pu/(Ag·fck) = 0.2 → 1.2, and 0.5 or more → 1.5. The caller here only passes Pu
        ''' &gt; 0, so it gets 1 to 1.5.
        ''' </summary>
        Function IS456_ShearIncreaseAxial(ByRef Pu As Double, ByRef Ag As Double, ByRef Fck As Double, ByRef MyI As ProjectInformation) As Double
            'IS456 2000 40.2.2
            'the compression effects may be accounted for by multiplying the design shear strength by a facotor S
            'delta=1+3Pu/Agfck <=1.5
            'Ag is gross area of concrete, Pu ultimate axial load on the member
            'IN METRIC for now!

            Dim delta As Double
            'for compression members, default value is 0, they are not relieved by shear for any tension
            delta = Math.Max(Math.Min(1 + 3 * Pu / (Ag * Fck * MyI.ConvFY), 1.5), 0)
            IS456_ShearIncreaseAxial = delta
        End Function
        ''' <summary>
        ''' Capacity is τc·area plus 0.87 times the stirrup shear. The result is 0 when the upper
        ''' limit, steel shear, spacing or minimum area check fails. V_RebarIsGood, MeetsSmax,
        ''' Smax1 and OUTtext report which check failed.
        ''' </summary>
        Function IS456_2000_Vcap_Rect(ByRef SL As ConcreteSection, ByVal Mu As Double, ByVal Vu As Double,
                                       ByRef V_RebarIsGood As Boolean, ByRef OUTtext As String, ByVal MyU As Integer, ByRef Smax1 As Double,
                                       ByRef MeetsSmax As Boolean, ByRef CC As ConcreteCode,
                                       ByVal Nu As Double, ByRef OptionIncludeAxial As Boolean, ByRef MyXML As MyXML_Result,
                                       ByRef MyI As ProjectInformation, ByRef TreatAsSlab As Boolean, ByRef OptLookAtBot As Boolean) As Double
            'Vn=Vc+Fs(subscript y)xAs/s=Vs+Vc
            'The limit of 0.66 BD x fc^0.5 is for all shear stirrups if #3 through #16 bars are used at s/2 spacing d/2 deep
            'Analyzes beam shear for multiple stirrup beams including concrete and stirrup shear
            Dim AsForBarSpacingCheck As Double

            Dim MyU1 As UnitConversion
            Dim Astrp, bw, d, s, VcSteel, VsReq, VsMin As Double
            Dim s_Iscode1 As Double
            Dim SpacingFails As Boolean
            Dim CopySL As New ConcreteSection(0)

            'default is to look at top of section upper limit...

            '19.5.4.1 a) long bars in tension for spacing check
            Dim Dmin As Double
            SL.Copy(CopySL)
            AsForBarSpacingCheck = CopySL.A

            ' RStop(0) or RSbot(0) must exist. Dmin is 16 times that bar's diameter and later caps
            ' the stirrup spacing.
            If OptLookAtBot = False Then 'default at top
                d = CopySL.H - CopySL.RStop(0).C
                Dmin = 16 * CopySL.RStop(0).R.D
            Else
                d = CopySL.H - CopySL.RSbot(0).C
                Dmin = 16 * CopySL.RSbot(0).R.D
            End If
            SL.Return_ACI_pw(d)


            s = CopySL.Sh

            Astrp = Return_Asw(CopySL, "", MyI, MyXML)

            'VcArea would calculate rho based on bars themselves, but ACI 9.4.3.4 requires min longitudinal bar actin tension
            bw = ACI_ReturnConcreteShearArea(CopySL, True, MyXML, OptLookAtBot, MyI)

            ' Unit system 2 is the calculation system. All others are converted from
            ' UnitConvert(MyU-1) to UnitConvert(1) here and converted back before returning.
            If MyU <> 2 Then
                MyU1 = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(1))
                CopySL.ModifyUnits(MyU1, False)
                Vu *= MyU1.F
                Nu *= MyU1.F
                Mu *= MyU1.M

                s *= MyU1.Dx
                d *= MyU1.Dx
                bw *= MyU1.A
                Astrp *= MyU1.A
                AsForBarSpacingCheck *= MyU1.A
                Dmin *= MyU1.Dx
            End If


            '19.3.3 psi=phi..phi for shear is 0.75
            Dim Phi As Double
            Phi = CC.Fv

            '19.5.4.1 psi=phi..phi for beam flexure is 0.9
            Dim Psi As Double
            ' 0.87 multiplies the stirrup strength from IS456_Vs_COL. Phi from the code object
            ' only appears in the report.
            Psi = 0.87 'AREMA

            Dim FY As Double
            FY = CopySL.Fy

            MyXML.Add_TwoParameterMultiply("Shear steel provided A", "vs", " from ", "", SL.Rv.Name, "", Math.Round(Astrp, 4), "cm2")
            MyXML.Add_SimpleEqual(Mod_Math.GREEK_PHI, "v", Math.Round(Phi, 3), "")

            Dim UsedF As New ProjectInformation
            ' UsedF is reset to system 2, so ConvFY, RoundF and UnitF follow that system whatever
            ' the project units are.
            ResetProjectInfo(UsedF, 2)

            ' bw holds the concrete shear area returned above, not a width. That is why rho is a
            ' ratio and τ·bw gives a force below.
            Dim rho As Double = CopySL.ReturnTotalLongBarArea / bw
            '19.2.1.1 Rho is from ACI 9.4.3.4, bottom of Part A of the code, 0.6fy/fy shall be taken as 0.006
            '*reinforcement ratio from Table 20 is the area of tension reinforcement based on beam width bw
            'and effective depth d
            'Table 20 gives
            'VcMpa to give the shear concrete strenth in Mpa.
            Dim Vcprovided As Double
            Dim VcTableMPa As Double = IS456_TcTable19_MPA(rho, CopySL.Fc)
            MyXML.Add_SimpleEqual(Mod_Math.GREEK_TAU, "c", Math.Round(VcTableMPa, 3), "MPa from Table 19")
            If TreatAsSlab = True Then
                '40.2.1.1 adjust shear strength for slabs with a depth > 300mm
                MyXML.Add_SimpleText("Slab section adjust tc for slab thickness")

                'IS-456 40.2.1.1 - AvC/bw X d is multiplier
                'K=1.3-d(in mm)/1000>=1.0
                Dim KDFactor As Double = CopySL.H * 10.0 'convert from cm to mm
                Dim dFactor As Double = IS456_SlabShearKc(KDFactor)
                MyXML.Add_SimpleEqual("K", "c", Math.Round(dFactor, 3), " factor")

                VcTableMPa *= dFactor
                MyXML.Add_TwoParameterMultiply(Mod_Math.GREEK_TAU, "c", "K", "c", Mod_Math.GREEK_TAU, "c", Math.Round(VcTableMPa, 3), "MPa")
            End If

            Dim gamma As Double
            ' Only axial compression (Nu > 0) raises τc. Tension leaves it unchanged here. The
            ' section area A is passed as Ag.
            If (OptionIncludeAxial = True) AndAlso (Nu > 0.0#) Then
                'Axial compression argument exists in code

                gamma = IS456_ShearIncreaseAxial(Nu, AsForBarSpacingCheck, CopySL.Fc, UsedF)
                MyXML.Add_SimpleEqual(Mod_Math.GREEK_DELTA, "", Math.Round(gamma, 3), " adjustment to shear strenth for axial compression 40.2.2")
                VcTableMPa *= gamma
                MyXML.Add_TwoParameterMultiply(Mod_Math.GREEK_TAU, "c", Mod_Math.GREEK_DELTA, "", Mod_Math.GREEK_TAU, "c", Math.Round(VcTableMPa, 3), "MPa")
            End If

            'IS-456 40.2.1
            Vcprovided = VcTableMPa * bw * UsedF.ConvFY
            MyXML.Add_TwoParameterMultiply(Mod_Math.GREEK_PHI + "V", "c", Math.Round(Phi, 3), "", Math.Round(VcTableMPa, 3), "", Math.Round(Vcprovided, 3), " kN")


            'vertical shear force  
            VcSteel = Psi * IS456_Vs_COL(s, Astrp, FY, d, 0.0#, MyXML, UsedF)
            MyXML.Add_TwoParameterMultiply(Mod_Math.GREEK_PHI + "V", "s", Math.Round(Psi, 3), "", "V", "s", Math.Round(VcSteel, UsedF.RoundF), UsedF.UnitF)

            'IS-456 40.5.1 upper limit on max, does NOT account for strength reduction factor
            'vcmax=0.25fck capped at 5 MPa, but show them..
            Dim VcMaxMPa As Double
            VcMaxMPa = IS456_TcMaxMPa(CopySL.Fc)
            MyXML.Add_SimpleEqual(Mod_Math.GREEK_TAU, "c.max", Math.Round(VcMaxMPa, 3), " MPa max. shear stress from Table 20")

            'retain in metric
            Dim VsMaxKN As Double
            VsMaxKN = VcMaxMPa * bw
            MyXML.Add_TwoParameterMultiply("V", "max", Mod_Math.GREEK_TAU, "c.max", "A", "g", Math.Round(VsMaxKN, UsedF.RoundF), UsedF.UnitF & " max permitted shear strength")

            Dim Vu_capacity As Double

            Vu_capacity = VcSteel + Vcprovided
            MyXML.Add_TwoParameterAdd("V", "u.cap", "V", "s", "V", "c", Math.Round(Vu_capacity, 3), "kN")

            'first failure mode is based on too small of a concrete shear area
            If Vu_capacity > VsMaxKN Then
                V_RebarIsGood = False
                MyXML.Add_SimpleEqual("Provided strength steel " + Mod_Math.GREEK_PHI + "V", "s", Math.Round(VcSteel, 3), "kN exceeds maximum permitted.")
                MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                Vu_capacity = 0
                OUTtext = OUTtext + ("Shear reinf greater than upper limit" + vbCrLf)
            Else
                If Math.Abs(Vu) > Vcprovided Then
                    MyXML.Add_SimpleText("Applied shear force Vu=" + CStr(Math.Round(Vu, 3)) + "kN exceeds concrete strength Vc")
                End If
                'ACI 22.5
                VsReq = Math.Abs(Vu) - Vcprovided

                MyXML.Add_TwoParameterSubtract("Required reinforcement strength V", "s.req1", "V", "u", Mod_Math.GREEK_PHI + "V", "c", Math.Round(VsReq, 3), "kN")

                'IS-277 40.6.5.5: need a check to see if Vu exceeds Vc 
                'vs -min=0.08 bw s(fck)^0.5/fy..so add in check if Vu is greater than Vc
                If TreatAsSlab = False Then
                    'always need min shear area for beams
                    VsMin = IS456_MinVsReq(bw, FY, UsedF, MyXML, s)
                Else
                    'only need for slab if there is a need for shear steel
                    If VsReq > 0.0# Then
                        VsMin = IS456_MinVsReq(bw, FY, UsedF, MyXML, s)
                    End If
                End If

                ' Beams always need at least the minimum steel shear, even when Vu is below Vc.
                VsReq = Math.Max(VsReq, VsMin)
                MyXML.Add_TwoParameterMaxComma("V", "s.req", "V", "s.req1", "V", "s.min", Math.Round(VsReq, 3), "kN")

                ' Insufficient stirrup strength returns zero capacity and skips the spacing
                ' checks.
                If VcSteel < VsReq Then 'not enough capacity
                    V_RebarIsGood = False
                    MyXML.Add_TwoParameterAdd(Mod_Math.GREEK_PHI + "V", "n", "V", "s", "V", "c", Math.Round(Vu_capacity, 3), "kN")
                    MyXML.Add_SimpleText("Steel shear strength does not meet min. required. Capacity set to zero")
                    Vu_capacity = 0
                Else
                    'OK, Strength is adequate for factored loads, but is it OK for other requirements
                    If VsReq > 0.0# Then
                        'IS-456 40.6.1
                        '0.75d or 300 mm whichever is smaller
                        s_Iscode1 = Math.Min(0.75 * d, 30.0)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.75 d", "", "30 cm", "", Math.Round(s_Iscode1, 3), "cm")

                        'DO NOT EXCEED 16 d of the bar size per IS-105 14.3.3.2.2
                        s_Iscode1 = Math.Min(s_Iscode1, Dmin)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "S", "max", "16 min bar size", "", Math.Round(s_Iscode1, 3), "cm")
                    End If

                    If TreatAsSlab = False Then
                        If s > s_Iscode1 Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            SpacingFails = True
                            Vu_capacity = 0
                            OUTtext = OUTtext + ("Shear reinf. spacing greater than max. requirements" + vbCrLf)
                            MyXML.Add_SimpleText("Shear spacing is greater than 0.75d or 30 cm, does not meet IS456 requirements.")
                            MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                        End If
                    ElseIf VsReq > 0.0# Then
                        If s > s_Iscode1 Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            SpacingFails = True
                            Vu_capacity = 0
                            OUTtext = OUTtext + ("Shear reinf. spacing greater than max requirements." + vbCrLf)
                            MyXML.Add_SimpleText("Shear spacing is greater than 0.75d or 30 cm, does not meet IS456 requirements.")
                            MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                        ElseIf CopySL.Rv.D > CopySL.H / 8.0# Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            Vu_capacity = VcSteel + Vcprovided
                            OUTtext = OUTtext + ("Shear reinf. size exceeds slab thickness/8." + vbCrLf)
                            MyXML.Add_SimpleText("Shear reinf. size exceeds slab thickness/8.m, does not meet IS456 requirements.")
                        End If
                    End If 'spacing requirement exists

                    ' The minimum-area check runs only when spacing passed. Passing it is the only
                    ' place V_RebarIsGood is set True.
                    If Not SpacingFails Then
                        'Beam and Slab: now check min. shear steel
                        'for slab only CHECK if the min. area is there: we have already determined if shear is needed
                        Dim MinAsv_IS_ As Double = IS456_MinAsReq(bw, s, FY, UsedF, MyXML)
                        If Astrp < MinAsv_IS_ Then
                            V_RebarIsGood = False
                            MyXML.Add_SimpleText("Shear reinforcement does not meet minimum area requirements. Capacity set to zero.")
                            Vu_capacity = 0
                            OUTtext = OUTtext + ("Shear reinf. does not meet min. area requirements" + vbCrLf)
                            V_RebarIsGood = False
                        Else 'OK, all checks pass
                            V_RebarIsGood = True
                            Vu_capacity = VcSteel + Vcprovided
                            MyXML.Add_TwoParameterAdd(Mod_Math.GREEK_PHI + "V", "n", "V", "s", "V", "c", Math.Round(Vu_capacity, 3), "k")
                        End If 'all checks pass
                    End If
                End If 'has positive vu
            End If ' does not exceed max permitted

            Smax1 = s_Iscode1

            '19.3.1 if MyU<>2 (so we are in IP units) then go to IP units
            If MyU <> 2 Then
                ' Capacity and Smax1 go back to the project units. The spacing report line prints
                ' Smax1, which is in project units.
                Vu_capacity *= (1 / MyU1.F)
                Smax1 *= 1 / MyU1.Dx
                MyXML.Add_SimpleEqual("Max. shear reinforcement spacing S", "max", Math.Round(Smax1, MyI.RoundDX), MyI.UnitD)
                MyXML.Add_SimpleEqual(Mod_Math.GREEK_PHI + "V", "n", Math.Round(Vu_capacity, 3), MyI.UnitF)
            End If

            Return Vu_capacity
        End Function

#End Region


    End Class
End Module
