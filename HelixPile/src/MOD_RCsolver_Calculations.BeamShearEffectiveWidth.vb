' Designs beam shear reinforcement to Eurocode 2, to ACI-style rules (with AREMA and CSA
' minimum-area variants) and to AS 3600, and computes T-beam effective flange width, plus small
' geometry and load lookups. Each shear routine follows the same path: it reads section data from
' the ConcreteSection, computes the concrete resistance, and compares the design shear against it.
' It then either falls back to minimum reinforcement or sizes a stirrup spacing from the steel
' demand. The ACI and AS routines write the chosen spacing and final capacity back into MyCE,
' which callers read afterwards. Report rows go into MyXML as each step runs, so call order is
' also report order.
Imports System.Math
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_ConcreteCode
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.ModMain

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver

#Region "Shear - Beam"

        ''' <summary>
        ''' Uses VE2 for the no-stirrup check against VRd,c and VE1 for the strut-crushing check and
        ''' the spacing design. If concrete alone suffices, the routine reports minimum
        ''' reinforcement and returns before VRd,max, Asw or the spacing are computed. The same 0.15
        ''' coefficient goes into both VRd,c branches.
        ''' </summary>
        Public Sub Calculate_Shear_Reinforcement_for_Beam_Section_EC2(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef IsTopReinforcement As Boolean, ByRef Naxial As Double, ByRef VE2 As Double, ByRef VE1 As Double, ByRef ElementType As Integer)

            Dim C_RDC As Double = Return_CRDC(MyCode.gConc, TempS, MyI, MyXML)

            'Find k
            Dim k_factor As Double = Return_k_shear_beams(MyCE, TempS, MyI, MyXML)

            'Return pl = As / (Bw * d)
            Dim pl As Double = Return_pl(MyCE, TempS, MyI, MyXML, IsTopReinforcement)

            'Return sigma scp
            Dim Scp As Double = Return_SCP(MyCE, TempS, MyI, MyXML, Naxial)

            'Return d
            Dim D As Double = Return_D(MyCE)

            Dim VRD_c As Double
            'VRD,max
            Dim VRD As Double
            'Is shear reinforcement needed?
            Dim IsShearReinforcementB As Boolean
            Dim IsShearReinforcementForMinimumReinf As Boolean

            ' Z, the web width taken from Tw and Fcd are only needed after the no-stirrup check,
            ' but they are read up front so VRD_c and VRD,max work from the same section values.
            Dim Z As Double = Return_Z(MyCE, TempS, MyI, MyXML)
            Dim Bw As Double = MyCE.Tw
            Dim Fcd As Double = MyCE.Fcd

            'Check -> must be Fcd, not Fcd_Red
            Dim VRD1 As Double = Return_V1(MyCE, TempS, MyI, MyXML, MyCode)

            'VRD,c = Max(VRd,c1, VRD2), the concrete resistance without shear reinforcement (EQ 6.2)
            VRD_c = Return_VRDC(Return_VRD1(MyCE, C_RDC, k_factor, pl, Scp, D, Bw, MyCE.Fc, 0.15, TempS, MyI, MyXML), Return_VRD2(MyCE, k_factor, MyCE.Fc, Scp, D, Bw, 0.15, TempS, MyI, MyXML), TempS, MyI, MyXML)

            'First check if shear reinf needed
            Dim VEd As Double = VE2

            ' The result comes back through the ByRef flag and decides whether the rest of the
            ' design runs at all.
            Call Is_Shear_reinf_needed(VEd, VRD_c, TempS, IsShearReinforcementB, True, MyXML)

            'If shear reinforcement is not needed - return minimum reinforcement
            If IsShearReinforcementB = False Then

                ' The current MyCE.Sv and Sv_crit are passed unchanged, so the
                ' minimum-reinforcement report describes whatever spacing the section already
                ' holds.
                Call Return_minimum_shear_reinf_String_Beams(MyCE, MyCE.Sv, MyCE.Sv_crit, Z, TempS, MyI, MyXML)

                Exit Sub
            End If

            'Find nc crack inclined at 45° [N]
            VRD = Return_VRDmax(MyCE, Bw, Z, Fcd, VRD1, 1, TempS, MyI, MyXML)

            'Is shear reinforcement needed to check if the section should be enlarged or not (max shear reinforcement contribution
            Call Is_Shear_reinf_needed(VE1, VRD, TempS, IsShearReinforcementForMinimumReinf, False, MyXML)

            'Return Asw [cm2]
            Dim Asw As Double = Return_Asw(MyCE, TempS, MyI, MyXML)

            ' MyCE.Sv is read on the next line, after this call, so the spacing left in MyCE.Sv by
            ' this VE1-based design is the one fed to pw and to the placed-reinforcement report.
            Return_Calculated_Spacing_String(MyCE, Z, MyCE.Sv, TempS, MyI, MyXML, VE1, MyCode)

            Dim Sv As Double = MyCE.Sv

            'Return pw_min
            Dim pw_min As Double = Return_pw_min(MyCE, TempS, MyI, MyXML)

            'Return pw
            Call Return_pw(MyCE, Asw, Sv, Bw, Z, TempS, MyI, MyXML)

            ' ElementType is used only here, and the placed reinforcement is checked against
            ' pw_min at the final MyCE.Sv.
            Call Return_Placed_Shear_Reinf_String(MyCE, Asw, Bw, pw_min, MyCE.Sv, Z, TempS, MyI, MyXML, ElementType)

        End Sub
        ''' <summary>
        ''' ACI-style design. It picks the code-specific minimum stirrup area, computes the concrete
        ''' share Fi and compares |VE2| with 0.5·Fi. It then either sets a minimum spacing or sizes
        ''' the spacing from the required steel strength Vs. The spacing is stored in Sv/Sv_crit for
        ''' beams or Sh/Sh_crit for columns, and VcapX becomes the capped steel strength plus Fi.
        ''' SectionForShearIsGoodB is False only when the required Vs exceeds Vsmax.
        ''' </summary>
        Public Sub Calculate_Shear_Reinforcement_for_Beam_Section_ACI(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef SectionForShearIsGoodB As Boolean, ByRef MyXML As MyXML_Result, ByRef IsColumnB As Boolean, ByRef VE2 As Double, ByRef VE1 As Double, ByRef Nu As Double, ByRef Mu As Double, ByRef Vu As Double)

            'Return w
            Dim w As Double = Return_D(MyCE)

            'VEd.y and VEd.z
            Dim VEd As Double

            Dim Bw As Double = MyCE.Tw
            Dim fc As Double = MyCE.Fc
            Dim fy As Double = MyCE.Fy
            Dim A As Double = MyCE.A

            Dim Av As Double
            Dim Av_min As Double
            Dim Vc As Double
            Dim Vs As Double
            Dim Vsmax As Double
            Dim Sreq As Double

            Dim Acv As Double

            'Return pw
            Dim Pw As Double = MyCE.Return_ACI_pw(w)

            Dim ConcreteShearIsIncluded As Boolean

            'Return shear reinf area
            Av = Return_Asw(MyCE, TempS, MyI, MyXML)

            ' Return concrete shear area
            Acv = ACI_ReturnConcreteShearArea(MyCE, False, MyXML, MyI)

            '2. Return minimum area of transverse reinforcement
            Select Case MyCode.Index
                ' Case values are MyCode.Index numbers. Any index other than 27, 29 or 30 uses the
                ' ACI 318 formula, and both AREMA variants receive a trailing 0.
                Case 27
                    Av_min = AREMA_AvMin(fc, MyXML, Acv, MyCode, MyCE.Sv, fy, w, Bw, MyI, 0)

                Case 30 'AREMA 2021
                    Av_min = AREMA_AvMin_2021(fc, MyXML, Acv, MyCode, MyCE.Sv, fy, w, Bw, MyI, 0)

                Case 29 'CSA-23 2019
                    Av_min = CSA_23_2019_AvMin(fc, MyXML, Acv, MyCode, MyCE.Sv, fy, w, Bw, MyI)

                Case Else
                    Av_min = ACI_AvMin(fc, MyXML, Acv, MyCode, MyCE.Sv, fy, w, Bw, MyI)

            End Select

            ' The distance defaults to half of w. Any PrestressType other than Nezatrjena_armatura
            ' switches it to H/2 and raises Prestressed_section, and both values are forwarded to
            ' the Vc calculation.
            Dim Odstev_Velikosti_strižne_armature_od_roba_seka As Double = w / 2
            Dim Prestressed_section As Boolean
            'If Is Section prestressed -> change the distance
            If MyCE.PrestressType <> PrestressingTypes.Nezatrjena_armatura Then
                Odstev_Velikosti_strižne_armature_od_roba_seka = MyCE.H / 2
                Prestressed_section = True
            End If

            'ACI_318_Shear_stress_vc
            Vc = ACI_318_Shear_stress_vc(fc, MyXML, Av, Av_min, Nu, MyCE.A, Pw, w, MyCode, MyI, Prestressed_section, Odstev_Velikosti_strižne_armature_od_roba_seka, Mu, Vu, False)

            'ACI_Return_PHI_Vc
            'Return PHI
            Dim Fi As Double = ACI_Return_PHI_Vc(Acv, MyCode.Fv, Vc, MyXML, MyI)

            ' The sign is dropped, so a VE2 of -85 is checked and reported as 85 against 0.5·Fi.
            VEd = VE2
            'Take absolute value
            VEd = Abs(VEd)

            MyXML.Add_SimpleEqual("Design shear force V", "des", Round(VEd, MyI.RoundF), MyI.UnitF)

            MyXML.Add_SimpleEqual("Shear reinforcement required if shear force exceeds 0.5 " & GREEK_PHI & "V", "c", Round(0.5 * Fi, MyI.RoundF), MyI.UnitF)

            'Shear reinforcement needed
            Call Is_Shear_reinf_needed(VEd, 0.5 * Fi, TempS, ConcreteShearIsIncluded, True, MyXML)

            'ACI_Shear_Required_SteelResistance_PHI_Vs
            'Find required stem resistance that has to be provided with shear reinf
            Vs = ACI_Shear_Required_SteelResistance_PHI_Vs(MyCode.Fv, Fi, VEd, MyXML, MyI)
            'ACI_MaxShearReinforcementStrength
            Vsmax = ACI_MaxShearReinforcementStrength(Fi, MyCode.Fv, MyXML, MyI)

            'If minumum shear reinforcement is adequate 
            If ConcreteShearIsIncluded = False Then

                ' The minimum-reinforcement spacing depends only on w. In the beam case it is
                ' stored as computed, without the Floor applied in the other branch.
                Sreq = ACI_ShearReinforcementSpacingMinReinf(w, MyXML, MyI)

                'is column use special procedure for tied columns
                If IsColumnB = False Then
                    MyCE.Sv = Sreq
                    MyCE.Sv_crit = Sreq
                Else
                    ' The tie limit wins only when smaller. For example, Sreq 300 against a tie
                    ' limit of 250 stores 250 in Sh and Sh_crit, while Sv is left untouched for
                    ' columns.
                    Dim Sreq_Tied_Column As Double = ACI_Column_ShearTies_MaxSpacing(MyCE, MyCE.Rv, MyXML, MyI)
                    If Sreq_Tied_Column < Sreq Then
                        MyXML.Add_SimpleEqual("Set shear reinforcement spacing to S", "max", Round(Sreq_Tied_Column, MyI.RoundDX), MyI.UnitD)
                        Sreq = Sreq_Tied_Column
                    End If

                    MyCE.Sh = Sreq
                    MyCE.Sh_crit = Sreq
                End If

                'Return shear area
                Av = Return_Asw(MyCE, TempS, MyI, MyXML)

                ' This branch marks the section adequate without comparing Vs against Vsmax.
                SectionForShearIsGoodB = True

            Else 'if minimum shear reinforcement is not adequate

                'Check if required steel strength exceeds the maximum permitted by ACI
                If Vs <= Vsmax Then
                    SectionForShearIsGoodB = True
                Else
                    MyXML.Add_SimpleText("WARNING: Required steel strength exceeds maximum permitted by ACI, section must be resized!")
                    SectionForShearIsGoodB = False
                End If

                ' Here Av is fetched before the spacing, because the required spacing is derived
                ' from it.
                Av = Return_Asw(MyCE, TempS, MyI, MyXML)

                'Return shear reinforcement spacing
                Sreq = ACI_ShearReinforcementSpacing(Vs, w, Av, fy, MyXML, MyI)

                'is column use special procedure for tied columns
                If IsColumnB = True Then

                    Dim Sreq_Tied_Column As Double = ACI_Column_ShearTies_MaxSpacing(MyCE, MyCE.Rv, MyXML, MyI)
                    If Sreq_Tied_Column < Sreq Then
                        MyXML.Add_SimpleEqual("Set shear reinforcement spacing to S", "max", Round(Sreq_Tied_Column, MyI.RoundDX), MyI.UnitD)
                        Sreq = Sreq_Tied_Column
                    End If

                End If

                ' Floor rounds down to a whole number, so 152.5 becomes 152 and 153.5 becomes
                ' 153. The result never ends up above the computed Sreq.
                Sreq = Math.Floor(Sreq)

                MyXML.Add_SimpleEqual("Rounded shear bar spacing S", "v", Round(Sreq, MyI.RoundDX), MyI.UnitD)

                'Save required reinf bars and spacing
                If IsColumnB = False Then
                    MyCE.Sv = Sreq
                    MyCE.Sv_crit = Sreq
                Else
                    MyCE.Sh = Sreq
                    MyCE.Sh_crit = Sreq
                End If

            End If

            'Return steel resistance
            Vs = ACI_Shear_ResistanceSteel(MyCode.Fv, Av, fy, Sreq, w, MyXML, MyI)

            'Check maximum shear reinf strength
            Vs = Min(Vs, Vsmax)
            'Check concrete strength

            MyCE.VcapX = Vs + Fi

            MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n.x", GREEK_PHI & " V", "r.st", GREEK_PHI & " V", "c", Round(MyCE.VcapX, MyI.RoundF), MyI.UnitF)

        End Sub
        ''' <summary>
        ''' Mirrors the ACI routine for AS 3600. The concrete strength comes from the 2009 formula
        ''' or, for later editions, from the 2018 formula, which also takes Es, VEd and Av_min. The
        ''' need for stirrups is decided by AS_ShearReinforcement_needed instead of the 0.5·Fi
        ''' comparison. Spacing, the column tie limit, flooring, stored fields and the VcapX cap
        ''' follow the same sequence as the ACI routine.
        ''' </summary>
        Public Sub Calculate_Shear_Reinforcement_for_Beam_Section_AS3600(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef SectionForShearIsGoodB As Boolean, ByRef MyXML As MyXML_Result, ByRef IsColumnB As Boolean, ByRef Naxial As Double, ByRef M As Double, ByRef VE2 As Double, ByRef VE1 As Double, ByRef OptIsBotReinforcement As Boolean, ByVal TreatAsSlab As Boolean)

            ' Es comes from the first RebarSteel entry and is used only by the 2018
            ' concrete-strength formula.
            Dim Es As Double = RebarSteel(0).E
            'Return w
            Dim w As Double = Return_D(MyCE)

            Dim Bw As Double = MyCE.Tw
            Dim fc As Double = MyCE.Fc
            Dim fy As Double = MyCE.Fy

            'VEd.y and VEd.z
            Dim VEd As Double

            VEd = VE2

            'Take absolute value
            VEd = Abs(VEd)

            Dim Av As Double
            Dim Av_min As Double
            Dim Vc As Double
            Dim Vs As Double
            Dim Vsmax As Double
            Dim Sreq As Double


            Dim Acv As Double

            'Return shear area - perpendicular to the the rebar
            Acv = AS_ReturnConcreteShearArea(MyCE, OptIsBotReinforcement, MyXML, MyI)


            Dim Fi As Double
            Dim De As Double

            ' Return concrete shear stress vc
            If MyCode.GeneralType = Concrete_Codes_General_Type.AS_3600_2009 Then

                Vc = AS_BeamConcreteShearStrength(MyCE, Naxial, M, MyXML, True, MyI, OptIsBotReinforcement)

            Else


                'For Members with Web Reinforcement
                If TreatAsSlab = False Then

                    'Find Av min
                    Av_min = AS3600_AvMin(MyCE.Fc, MyXML, Acv, MyCode, MyCE.Sv, MyCE.Fy, w, MyCE.Tw, MyI)

                End If

                '4.3.5.8.2 Values of Beta
                Vc = AS3600_2018_BeamConcreteShearStrength(MyCE, Naxial, M, MyXML, True, MyI, OptIsBotReinforcement, VEd, Es, 1, Av_min, De)

            End If

            'Return PHI
            Fi = AS_Return_PHI_Vc(MyCode.Fv, Vc, MyXML, MyI)

            MyXML.Add_SimpleEqual("Design shear force V", "des", Round(VEd, MyI.RoundF), MyI.UnitF)
            MyXML.Add_SimpleEqual("Shear reinforcement required if shear force exceeds 0.5 " & GREEK_PHI & "V", "c", Round(0.5 * Fi, MyI.RoundF), MyI.UnitF)


            'Return if shear reinf is needed
            Dim ShReinfIsNeeded As Boolean = AS_ShearReinforcement_needed(MyCE.H, VEd, Vc, MyCode.Fv, MyI)

            'Find required stem resistance that has to be provided with shear reinf
            Vs = AS_Shear_Required_SteelResistance_PHI_Vs(MyCode.Fv, Fi, VEd, MyXML, MyI)

            ' The steel-strength cap reuses the ACI function, which is why the warning below names
            ' ACI on the AS path as well.
            Vsmax = ACI_MaxShearReinforcementStrength(Fi, MyCode.Fv, MyXML, MyI)

            'If shear strenght is big enough and shear reinforcement is not needed
            If ShReinfIsNeeded = False Then

                ' As in the ACI routine, the minimum spacing depends only on w, and beams store it
                ' without flooring.
                Sreq = ACI_ShearReinforcementSpacingMinReinf(w, MyXML, MyI)

                'is column use special procedure for tied columns
                If IsColumnB = False Then
                    MyCE.Sv = Sreq
                    MyCE.Sv_crit = Sreq
                Else

                    ' The column tie limit replaces Sreq only when it is smaller, and the result
                    ' goes to Sh and Sh_crit.
                    Dim Sreq_Tied_Column As Double = ACI_Column_ShearTies_MaxSpacing(MyCE, MyCE.Rv, MyXML, MyI)
                    If Sreq_Tied_Column < Sreq Then
                        MyXML.Add_SimpleEqual("Set shear reinforcement spacing to S", "max", Round(Sreq_Tied_Column, MyI.RoundDX), MyI.UnitD)
                        Sreq = Sreq_Tied_Column
                    End If


                    MyCE.Sh = Sreq
                    MyCE.Sh_crit = Sreq

                End If

                'Return shear area
                Av = Return_Asw(MyCE, TempS, MyI, MyXML)

                SectionForShearIsGoodB = True

            Else 'if minumum shear reinforcement is not adequate

                'Check if required steel strength exceeds the maximum permitted by ACI
                If Vs <= Vsmax Then
                    SectionForShearIsGoodB = True
                Else
                    MyXML.Add_SimpleText("WARNING: Required steel strength exceeds maximum permitted by ACI, section must be resized!")
                    SectionForShearIsGoodB = False
                End If

                ' Av is read first because the required spacing below is computed from it.
                Av = Return_Asw(MyCE, TempS, MyI, MyXML)

                'Return shear reinforcement spacing
                Sreq = ACI_ShearReinforcementSpacing(Vs, w, Av, fy, MyXML, MyI)

                'is column use special procedure for tied columns
                If IsColumnB = True Then

                    Dim Sreq_Tied_Column As Double = ACI_Column_ShearTies_MaxSpacing(MyCE, MyCE.Rv, MyXML, MyI)
                    If Sreq_Tied_Column < Sreq Then
                        MyXML.Add_SimpleEqual("Set shear reinforcement spacing to S", "max", Round(Sreq_Tied_Column, MyI.RoundDX), MyI.UnitD)
                        Sreq = Sreq_Tied_Column
                    End If

                End If


                ' This uses the same whole-number rounding down as the ACI path, so 152.5
                ' gives 152 and 153.5 gives 153.
                Sreq = Math.Floor(Sreq)

                MyXML.Add_SimpleEqual("Rounded shear bar spacing S", "v", Round(Sreq, MyI.RoundDX), MyI.UnitD)

                'Save required reinf bars and spacing
                If IsColumnB = False Then
                    MyCE.Sv = Sreq
                    MyCE.Sv_crit = Sreq
                Else
                    MyCE.Sh = Sreq
                    MyCE.Sh_crit = Sreq
                End If

            End If

            'Return steel resistance
            Vs = ACI_Shear_ResistanceSteel(MyCode.Fv, Av, fy, Sreq, w, MyXML, MyI)

            'Check maximum shear reinf strength
            Vs = Min(Vs, Vsmax)

            MyCE.VcapX = Vs + Fi

            MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n.x", GREEK_PHI & " V", "r.st", GREEK_PHI & " V", "c", Round(MyCE.VcapX, MyI.RoundF), MyI.UnitF)


        End Sub

        ''' <summary>
        ''' Computes the larger of the two ACI 318 minimum stirrup areas in imperial units,
        ''' converting inputs in and the result back out when the project uses another unit system.
        ''' The 0.75·√fc term governs only above about 4444 psi, where 0.75·√fc exceeds 50.
        ''' </summary>
        Public Function ACI_AvMin(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef Avc As Double, ByRef CC As ConcreteCode, ByRef Sv As Double, ByRef fy As Double, ByRef d As Double, ByRef bw As Double, ByRef MyI As ProjectInformation) As Object

            Dim fc_psi As Double = fc
            Dim fy_psi As Double = fy
            Dim bw_in As Double = bw
            Dim SqrtFc As Double
            Dim S As Double = Sv

            'Convert to english units
            If MyI.UnitSystem > 1 Then
                fc_psi *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
                fy_psi *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
                bw_in *= UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
                S *= UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
            End If

            Dim Av_min1 As Double
            Dim Av_min As Double

            MyXML.Add_SimpleText("ACI 318-19 min shear area calculations, english units, Table 9.6.3.4")

            'ksi -> psi
            fc_psi *= 1000
            fy_psi *= 1000

            MyXML.Add_SimpleEqual("converted f", "c", Round(fc_psi, 2), " psi")

            SqrtFc = Sqrt(fc_psi)
            MyXML.Add_TwoParameterLastParenthesesPower("Value of f", "vc1", "", "", "f", "c", "0.5", Round(SqrtFc, 1), " psi")

            ' Example: fc 4000 psi gives √fc ≈ 63.25. With bw 12, s 10 and fy 60000 this is
            ' 0.75·63.25·12·10/60000 ≈ 0.095 in².
            Av_min1 = 0.75 * SqrtFc * bw_in * S / fy_psi
            MyXML.Add_FractionTwoByOne("A", "v.min1", "0.75 s b", "w", "", "(fc)", "", "0.5", "f", "yt", "", Round(Av_min1, 3), "in2")

            ' With the same inputs, 50·12·10/60000 = 0.1 in², which governs over 0.095.
            Dim Av_min2 As Double = 50 * bw_in * S / fy_psi
            MyXML.Add_FractionTwoByOne("A", "v.min2", "50 s", "", "", "b", "w", "", "f", "yt", "", Round(Av_min2, 3), "in2")

            Av_min = Max(Av_min2, Av_min1)
            MyXML.Add_TwoParameterMaxComma("A", "v.min", "A", "v.min1", "A", "v.max", Round(Av_min, 3), "in2")

            'Convert back to project units
            If MyI.UnitSystem > 1 Then
                ' The area factor is applied inverted, entry 0 over entry UnitSystem − 1, to
                ' return to project units.
                Av_min *= UnitConvert(0).A / UnitConvert(MyI.UnitSystem - 1).A
                MyXML.Add_SimpleEqual("A", "v.min", Round(Av_min, MyI.RoundA + 1), MyI.UnitA)
            End If

            Return Av_min

        End Function
#End Region

#Region "Effective width"

        ''' <summary>
        ''' Computes effective flange width from the spans L1 and L2 and the web width taken from
        ''' Tw. Each flange gets 0.2·b + 0.1·L0, and the total is capped at the full width b1 + b2 +
        ''' bw. All results go back through ByRef arguments, and the equations are appended to
        ''' TempS.
        ''' </summary>
        Public Sub Calc_Beff(ByRef MyCe As ConcreteSection, ByRef L1 As Double, ByRef L2 As Double, ByRef L01 As Double, ByRef L02 As Double, ByRef bw As Double, ByRef Beff As Double, ByRef Beff1 As Double, ByRef Beff2 As Double, ByRef b1 As Double, ByRef b2 As Double, ByRef b As Double, ByRef Problem_Type_Beff As Integer, ByRef TempS As String)

            bw = MyCe.Tw

            ' Cases differ only in how L01 and L02 are taken: 0 uses 0.7/0.7, 1 uses 0.85 with one
            ' flange, 2 uses 0.7 and 0.15·L1 + L2, and 3 uses 0.85 and 0.7. Any other value leaves
            ' b1, b2, Beff1 and Beff2 at their incoming values.
            Select Case Problem_Type_Beff
                Case 0
                    b1 = (L1 - bw) / 2
                    TempS = TempS & "b1 = (L1 - bw) / 2 = " & b1 & vbCrLf
                    b2 = (L2 - bw) / 2
                    TempS = TempS & "b2 = (L2 - bw) / 2 = " & b2 & vbCrLf
                    L01 = 0.7 * L1
                    TempS = TempS & "L01 = 0.7 * L1 = " & L01 & vbCrLf
                    L02 = 0.7 * L2
                    TempS = TempS & "L02 = 0.7 * L2 = " & L02 & vbCrLf
                    Beff1 = 0.2 * b1 + 0.1 * L01
                    TempS = TempS & "Beff1 = 0.2 * b1 + 0.1 * L01 = " & Beff1 & vbCrLf
                    Beff2 = 0.2 * b2 + 0.1 * L02
                    TempS = TempS & "Beff2 = 0.2 * b2 + 0.1 * L02 = " & Beff2 & vbCrLf

                Case 1
                    b1 = (L1 - bw) / 2
                    TempS = TempS & "b1 = (L1 - bw) / 2 = " & b1 & vbCrLf
                    L01 = 0.85 * L1
                    TempS = TempS & "L01 = 0.85 * L1 = " & L01 & vbCrLf
                    Beff1 = 0.2 * b1 + 0.1 * L01
                    TempS = TempS & "Beff1 = 0.2 * b1 + 0.1 * L01 = " & Beff1 & vbCrLf
                    ' b2 is not assigned in this case, so its incoming value is still added into b
                    ' below.
                    Beff2 = 0
                    TempS = TempS & "Beff2 = " & Beff2 & vbCrLf

                Case 2
                    b1 = (L1 - bw) / 2
                    TempS = TempS & "b1 = (L1 - bw) / 2 = " & b1 & vbCrLf
                    b2 = (L2 - bw) / 2
                    TempS = TempS & "b2 = (L2 - bw) / 2 = " & b2 & vbCrLf
                    L01 = 0.7 * L1
                    TempS = TempS & "L01 = 0.7 * L1 = " & L01 & vbCrLf
                    L02 = 0.15 * L1 + L2
                    TempS = TempS & "L02 = 0.15 * L1 + L2 = " & L02 & vbCrLf
                    Beff1 = 0.2 * b1 + 0.1 * L01
                    TempS = TempS & "Beff1 = 0.2 * b1 + 0.1 * L01 = " & Beff1 & vbCrLf
                    Beff2 = 0.2 * b2 + 0.1 * L02
                    TempS = TempS & "Beff2 = 0.2 * b2 + 0.1 * L02 = " & Beff2 & vbCrLf

                Case 3
                    b1 = (L1 - bw) / 2
                    TempS = TempS & "b1 = (L1 - bw) / 2 = " & b1 & vbCrLf
                    b2 = (L2 - bw) / 2
                    TempS = TempS & "b2 = (L2 - bw) / 2 = " & b2 & vbCrLf
                    L01 = 0.85 * L1
                    TempS = TempS & "L01 = 0.85 * L1 = " & L01 & vbCrLf
                    L02 = 0.7 * L2
                    TempS = TempS & "L02 = 0.7 * L2 = " & L02 & vbCrLf
                    Beff1 = 0.2 * b1 + 0.1 * L01
                    TempS = TempS & "Beff1 = 0.2 * b1 + 0.1 * L01 = " & Beff1 & vbCrLf
                    Beff2 = 0.2 * b2 + 0.1 * L02
                    TempS = TempS & "Beff2 = 0.2 * b2 + 0.1 * L02 = " & Beff2 & vbCrLf

            End Select

            ' Example for case 0: L1 = L2 = 6000 and bw 300 give b1 = 2850, L01 = 4200 and Beff1 =
            ' 570 + 420 = 990, so Beff = 990 + 990 + 300 = 2280.
            Beff = Beff1 + Beff2 + bw
            TempS = TempS & "Beff = Beff1 + Beff2 + bw = " & Beff & vbCrLf

            b = b1 + b2 + bw
            TempS = TempS & "b = b1 + b2 + bw = " & b & vbCrLf

            ' Continuing the example, b = 2850 + 2850 + 300 = 6000, so 2280 is kept. The cap acts
            ' only on the total, not on each flange.
            If Beff <= b Then
                TempS = TempS & "Beff < b " & vbCrLf
            Else
                Beff = b
                TempS = TempS & "Beff > b , so Beff = " & Beff & vbCrLf
            End If

        End Sub

        ''' <summary>
        ''' Type 4 sections measure across H instead of the web width Tw. The cover C of the first
        ''' top bar group is subtracted, so Tw 300 with C 40 returns 260.
        ''' </summary>
        Public Function Return_B_st(ByRef MyCE As ConcreteSection) As Double

            Dim B As Double
            If MyCE.Type <> 4 Then
                B = MyCE.Tw
            Else
                B = MyCE.H
            End If

            Dim C As Double = MyCE.RStop(0).C

            Return B - C

        End Function

        Public Function Return_d_div_h(ByRef MyCE As ConcreteSection, ByRef h As Double, ByRef tempS As String, ByRef Show_Equations As Boolean, ByRef MyXML As MyXML_Result) As Double

            ' Uses the cover of the first bottom bar group. Because this is Double division, h = 0
            ' yields Infinity or NaN rather than an exception.
            Dim d_div_h As Double = MyCE.RSbot(0).C / h

            ' Type 4 sections label the ratio against r instead of h. The text is always appended
            ' to tempS, while the XML row is added only when Show_Equations is set.
            If MyCE.Type = 4 Then
                tempS = tempS & "d1/r = h'/r = " & Round(d_div_h, 3) & vbCrLf
                If Show_Equations = True Then
                    MyXML.MyRow.Add("<row><f v='0'><n><x v='d'/><s v='1'/></n><d><x v='r'/></d></f><c><x v=' = " & Round(d_div_h, 3) & "'/></c></row>")
                End If
            Else
                tempS = tempS & "d1/h = h'/h = " & Round(d_div_h, 3) & vbCrLf
                If Show_Equations = True Then
                    MyXML.MyRow.Add("<row><f v='0'><n><x v='d'/><s v='1'/></n><d><x v='h'/></d></f><c><x v=' = " & Round(d_div_h, 3) & "'/></c></row>")
                End If
            End If

            Return d_div_h

        End Function

        ''' <summary>
        ''' Only indices 0 and 1 read Load_Max; any other index returns 0.
        ''' </summary>
        Public Function Return_Ned(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer) As Double

            Dim Ned As Double

            Select Case Section_index
                Case 0
                    Ned = MyCE.Load_Max(0).N
                Case 1
                    Ned = MyCE.Load_Max(1).N
            End Select

            Return Ned

        End Function

        ''' <summary>
        ''' Reads Myy of Load_Max at index 0 or 1; any other index returns 0.
        ''' </summary>
        Public Function Return_MedY(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer) As Double

            Dim MedY As Double

            Select Case Section_index
                Case 0
                    MedY = MyCE.Load_Max(0).Myy
                Case 1
                    MedY = MyCE.Load_Max(1).Myy
            End Select

            Return MedY

        End Function

        ''' <summary>
        ''' The Z moment is taken from Mxx, not from a Z-named field; indices other than 0 and 1
        ''' return 0.
        ''' </summary>
        Public Function Return_MedZ(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer) As Double

            Dim MedZ As Double

            Select Case Section_index
                Case 0
                    MedZ = MyCE.Load_Max(0).Mxx
                Case 1
                    MedZ = MyCE.Load_Max(1).Mxx
            End Select

            Return MedZ

        End Function
#End Region

    End Class
End Module
