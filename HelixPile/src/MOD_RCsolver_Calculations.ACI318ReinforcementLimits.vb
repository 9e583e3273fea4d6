' Implements ACI 318 reinforced-concrete checks on the RCsolver class. They cover where one-way
' shear becomes critical along a member, minimum and maximum steel for beams, columns and slabs,
' bar spacing limits, β1, and the flexural steel area of a rectangular section with compression
' steel added when needed. Each function writes its intermediate steps to the MyXML_Result report
' through Add_ calls and returns its value, or passes it back through ByRef arguments. Unit
' conversion multiplies by the ratio UnitConvert(MyI.UnitSystem - 1) over UnitConvert(0), which is
' 1 for unit system 1. The section and slab overloads of ACI_RECT_TensileArea feed the core
' overload, which calls ACI_ReturnB1, which in turn calls ACI_ReturnFCinPSI.
Imports HelixPile.Mod_Math


Partial Module MOD_RCsolver_Calculations


    Partial Public Class RCsolver

#Region "ACI 318 CRITICAL SECTION LENGTH FOR ONE WAY SHEAR"
        ''' <summary>
        ''' Declares no return type and hands its results back only through the ByRef L1 and L2
        ''' arguments. L1 is measured from the left end and L2 is a position measured from the left
        ''' end on the right side.
        ''' </summary>
        Public Function ACI_ShearBeam_ReturnCriticalCenterLengths(ByRef MyCE As ConcreteElement, ByRef L1 As Double, ByRef L2 As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)
            ' Both start at midspan and stay there when the section is too deep for d/2 to fall
            ' inside half the span.
            L1 = MyCE.L / 2
            L2 = MyCE.L / 2


            Dim dVal, V1, V2, Vom, Vcap, KK As Double
            dVal = Return_D(MyCE, 0)
            ' Half the effective depth, scaled by ConvDX into the span's length unit.
            dVal = dVal * MyI.ConvDX / 2
            ' Exit While at the bottom means the body runs at most once, so the loop acts as an If
            ' on dVal < L/2.
            While (dVal < L1)


                ' Indexes 0, 1 and 2 are read as left end, midspan and right end, matching the
                ' points passed to Find_VALinBetweenX below.
                V1 = Return_VE2(MyCE, 0)
                V2 = Return_VE2(MyCE, 2)
                Vom = Return_VE2(MyCE, 1)
                Vcap = MyCE.Sections(1).VcapX
                KK = 1
                ' KK gives the capacity the same sign as the end shear, so a negative diagram is
                ' compared with -Vcap.
                If (V1 < 0) Then KK = -1
                If (Vcap < Math.Abs(V1)) Then
                    MyXML.Add_SimpleText("Locate where shear capacity Vcap.c intersects shear diagram on the left side:")
                    ' If ±Vcap does not lie between the end and midspan shears, L1 keeps its
                    ' midspan value.
                    If (Math.Min(V1, Vom) <= KK * Vcap And KK * Vcap <= Math.Max(V1, Vom)) Then
                        L1 = Find_VALinBetweenX(KK * Vcap, V1, dVal, Vom, MyCE.L / 2)
                    End If
                Else
                    ' Capacity covers the end shear, so the critical section sits at d/2, e.g. L =
                    ' 10 and dVal = 0.5 give L1 = 0.5 and L2 = 9.5.
                    L1 = dVal
                End If
                KK = 1
                If (V2 < 0) Then KK = -1
                If (Vcap < Math.Abs(V2)) Then
                    MyXML.Add_SimpleText("Locate where shear capacity Vcap.c intersects shear diagram on the right side:")
                    If (Math.Min(V2, Vom) <= KK * Vcap And KK * Vcap <= Math.Max(V2, Vom)) Then
                        ' The right-hand segment runs from midspan (Vom at L/2) to V2 at L - dVal.
                        L2 = Find_VALinBetweenX(KK * Vcap, Vom, MyCE.L / 2, V2, MyCE.L - dVal)
                    End If
                Else
                    L2 = MyCE.L - dVal
                End If
                Exit While
            End While


        End Function
#End Region


#Region "ACI 318 BEAM AS MIN"


        ''' <summary> 
        ''' ACI 318-11 section 10.5
        ''' </summary> 
        Public Function ACI_BeamMinReinforcement(ByRef AsProvided As Double, ByRef AsRequired As Double, ByRef fc As Double, ByRef fy As Double, ByRef MyS As ConcreteSection, ByRef MyXML As MyXML_Result, ByRef IsTopB As Boolean, ByRef CC As ConcreteCode, ByRef MyI As ProjectInformation) As Double
            Dim AsFinal, BB, hh, AsMin1, AsMin2 As Double
            ' Steel exceeding 4/3 of the requirement skips the minimum check, e.g. As,req = 1.0
            ' and As,prov = 1.5 return 1.333.
            If (AsProvided > 1.333 * AsRequired) Then
                AsFinal = 1.333 * AsRequired
                MyXML.Add_SimpleEqual("Provided tensile steel A", "st", Math.Round(AsProvided, MyI.RoundA + 1), MyI.UnitA)
                MyXML.Add_TwoParameterMultiply("Provided steel is greater than 1.333 x A", "st.req", "1.333", "", "A", "st.req", Math.Round(AsFinal, MyI.RoundA + 1), MyI.UnitA & " R10.5.3")
                MyXML.Add_SimpleText("Minimum reinforcement checks according to Eq. 10.3 not required.")
            Else
                ' Mys_S1 changes only the clause cited in the report, not the numbers.
                Dim Mys_S1 As String = "Eq. 10-3"
                If CC.Index = Code_ACI_318_2019 Then
                    Mys_S1 = " section 9.6.1.2 (b)"
                End If
                Dim Fy_KSI, width_B, D_H As Double
                ' BB holds the gross area MyS.A for section types not listed below; every listed
                ' case replaces it with width × effective depth. The depth is H less the cover C
                ' of the first bottom or top bar.
                BB = MyS.A
                Select Case MyS.Type
                    Case ConcreteSection.ConcreteSectionType.Rectangle
                        BB = MyS.Bf
                        hh = MyS.H - MyS.RSbot(0).C
                        If (IsTopB = True) Then
                            hh = MyS.H - MyS.RStop(0).C
                        End If
                        BB = hh * BB
                    Case ConcreteSection.ConcreteSectionType.Tbeam
                        width_B = MyS.Tw
                        D_H = MyS.H - MyS.RSbot(0).C
                        If (IsTopB = True) Then
                            ' T shapes use the web for bottom steel and min(Bf, 2·Tw) for top
                            ' steel, while the L shapes below do the reverse.
                            width_B = Math.Min(MyS.Bf, 2 * MyS.Tw)
                            D_H = MyS.H - MyS.RStop(0).C
                        End If
                        BB = D_H * width_B
                    Case ConcreteSection.ConcreteSectionType.Lbeam
                        width_B = Math.Min(MyS.Bf, 2 * MyS.Tw)
                        D_H = MyS.H - MyS.RSbot(0).C
                        If (IsTopB = True) Then
                            width_B = MyS.Tw
                            D_H = MyS.H - MyS.RStop(0).C
                        End If
                        BB = D_H * width_B
                    Case ConcreteSection.ConcreteSectionType.DoubleT
                        width_B = MyS.Tw
                        D_H = MyS.H - MyS.RSbot(0).C
                        If (IsTopB = True) Then
                            width_B = Math.Min(MyS.Bf, 2 * MyS.Tw)
                            D_H = MyS.H - MyS.RStop(0).C
                        End If
                        BB = D_H * width_B
                    Case ConcreteSection.ConcreteSectionType.DoubleL
                        width_B = Math.Min(MyS.Bf, 2 * MyS.Tw)
                        D_H = MyS.H - MyS.RSbot(0).C
                        If (IsTopB = True) Then
                            width_B = MyS.Tw
                            D_H = MyS.H - MyS.RStop(0).C
                        End If
                        BB = D_H * width_B
                End Select
                AsMin1 = ACI_318_square_root_fc(fc, MyI)
                ' This is 3·√fc·bw·d/fy, using whatever ACI_318_square_root_fc returns for fc.
                AsMin1 = 3 * AsMin1 * BB / fy
                MyXML.Add_ThreeParameterMerge("Min. tensile steel A", "s,min1", "3 d b", "w", "", " ", "", "f", "c", "0.5", "/", "f", "y", "", "", Math.Round(AsMin1, MyI.RoundA + 1), MyI.UnitA & " ")
                ' Converts fy to ksi; width_B is then reused as the area factor from project units
                ' to in².
                Fy_KSI = fy * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
                width_B = UnitConvert(MyI.UnitSystem - 1).A / UnitConvert(0).A
                ' The factor 1000 turns ksi into psi, e.g. bw·d = 200 in² and fy = 60 ksi give
                ' 200·200/60000 = 0.667 in².
                AsMin2 = 200 * BB * width_B / (Fy_KSI * 1000)
                MyXML.Add_TwoParameterFractionExtended("but greater than A", "s,min2", "200 A (inch2)", "", "", "f", "y.ksi", "", Math.Round(AsMin2, 3), " in2")
                ' Converts the in² result back to project area units.
                AsMin2 *= (1 / width_B)
                MyXML.Add_SimpleEqual("A", "s,min2", Math.Round(AsMin2, MyI.RoundA + 1), MyI.UnitA & " Eq. 10-3")
                ' The larger of the two limits governs.
                AsFinal = Math.Max(AsMin1, AsMin2)
                MyXML.Add_TwoParameterMaxComma("A", "s,min", "A", "s,min1", "A", "s,min2", Math.Round(AsFinal, MyI.RoundA + 1), MyI.UnitA & " " & Mys_S1)
            End If
            Return AsFinal
        End Function
#End Region

#Region "ACI 318 CALCULATE AS MAX"
        ''' <summary> 
        ''' ACI 318-11 section 10.9.1
        ''' </summary> 
        Public Function ACI_Column_MaximumReinforcement(ByRef MyS As ConcreteSection, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim AsMax As Double
            ' Eight percent of the gross area, e.g. A = 144 in² gives 11.52 in².
            AsMax = MyS.A * 0.08
            MyXML.Add_SimpleEqual("Max. reinforcement area A", "s,max", "0.08 A", "= " & Math.Round(AsMax, MyI.RoundA + 1) & " " & MyI.UnitA & " Sec. 10.9.1")
            Return AsMax
        End Function
#End Region


#Region "ACI 318 CALCULATE AS MIN"
        ''' <summary> 
        ''' ACI 318-11 section 10.9.1
        ''' </summary> 
        Public Function ACI_Column_MinimumReinforcement(ByRef MyS As ConcreteSection, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim AsMin As Double
            ' One percent of the gross area, e.g. A = 144 in² gives 1.44 in².
            AsMin = MyS.A * 0.01
            MyXML.Add_SimpleEqual("Min. reinforcement area A", "s,min", "0.01 A", "= " & Math.Round(AsMin, MyI.RoundA + 1) & " " & MyI.UnitA & " Sec. 10.9.1")
            Return AsMin
        End Function
#End Region


#Region "ACI 318 GET MAX REINFORCEMENT SPACING"
        ''' <summary> 
        ''' ACI 318-11 section 10.5.4
        ''' </summary> 
        Public Function ACI_MaxTensileBarSpacing(ByRef fy As Double, ByRef c As Double, ByRef R As Rebar, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            ' Service steel stress is taken as two thirds of fy.
            Dim fsC As Double = 2 * fy / 3
            Dim Smax As Double
            ' Subtracts half the bar diameter from c and floors the result at zero.
            Dim cs As Double = Math.Max(c - R.D / 2, 0)
            ' Only unit systems above 1 convert stress to ksi and length to inches; system 1 is
            ' used as given.
            If (MyI.UnitSystem > 1) Then
                fsC *= (UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc)
                cs *= (UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D)
            End If
            ' 600/fs in ksi equals 15·40000/fs in psi, e.g. fy = 60 gives fs = 40, and cs = 2
            ' gives 15 − 5 = 10 in.
            Smax = 600 / fsC - 2.5 * cs
            MyXML.Add_TwoParameterFractionMergeOneParameter("Max. tension reinforcement spacing s", "", "15 x 40000", "", "f", "s.psi", "-", "2.5 c", "c", Math.Round(Smax, 3) & "in", " Eq. 10-4")
            ' The cap 480/fs equals 12·40000/fs in psi; with fs = 40 it is 12 in, so 10 in governs
            ' above.
            Smax = Math.Min(Smax, 480 / fsC)
            MyXML.Add_TwoParameterFraction("Max. tension reinforcement spacing greater than s", "", "12 x 40000", "", "f", "s.psi", Math.Round(Smax, 3) & "in", " Eq. 10-4")
            If (MyI.UnitSystem > 1) Then
                ' Converts the inch result back to the project length unit.
                Smax *= (UnitConvert(0).D / UnitConvert(MyI.UnitSystem - 1).D)
                MyXML.Add_SimpleEqual("Max. tension reinforcement spacing greater than s", "", Math.Round(Smax, 3), MyI.UnitD)
            End If
            Return Smax
        End Function
#End Region


#Region "ACI 318 SHRINKAGE AND TEMPERATURE REINFORCEMENT"

        Public Function ACI_Slab_ShrinkageReinforcement(ByRef Fy As Double, ByRef b As Double, ByRef h As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim AsMin As Double
            ' Fy is converted to ksi so that it can be compared with the 55 ksi threshold.
            Dim Fy_ksi As Double = Fy
            If (MyI.UnitSystem <> 1) Then
                Fy_ksi *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            End If
            If Fy_ksi > 55 Then
                ' 0.108/fy equals 0.0018·60/fy, e.g. fy = 60, b = 12 and h = 8 give 0.1728.
                AsMin = 0.108 / Fy_ksi * b * h
                MyXML.Add_FractionTwoByOne("Min. shrinkage steel area A", "s,min", "0.0018 b h", "", "", "60 ksi", "", "", "f", "y.ksi", "", Math.Round(AsMin, MyI.RoundA), MyI.UnitA)
            ElseIf Fy_ksi <= 55 Then
                AsMin = 0.002 * b * h
                MyXML.Add_TwoParameterMultiply("Min. shrinkage steel area A", "s,min", "0.002 b ", "", "h", "", Math.Round(AsMin, MyI.RoundA), MyI.UnitA)
            End If
            Return AsMin
        End Function
        Public Function ACI_Slab_MaxReinforcementSpacing(ByRef S As Slab_Section, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim Smin(1) As Double
            ' Despite its name, the Smin array holds the two spacing caps, 18 in and 2h.
            Smin(0) = 18  'Inch
            Smin(1) = S.h * 2
            If (MyI.UnitSystem <> 1) Then
                Smin(0) *= (UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx)
            End If
            ' With h = 6 in the result is min(18, 12) = 12 in.
            Dim Smax As Double = Math.Min(Smin(0), Smin(1))
            MyXML.Add_TwoParameterMaxComma("Max. slab reinforcement spacing S", "max", "18 inches", "", "2 h", "", Math.Round(Smax, MyI.RoundDX), MyI.UnitD)
            Return Smax
        End Function
#End Region


#Region "ACI 318 TRANSFORM FC TO PSI"
        Public Function ACI_ReturnFCinPSI(ByRef fc As Double, ByRef MyI As ProjectInformation) As Double
            Dim ffc As Double = fc
            ' Converts to ksi, then the step below multiplies by 1000 to give psi.
            If Not (MyI.UnitSystem = 1) Then
                'Means you are using SI
                ffc *= (UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc)
            End If
            ffc *= 1000
            Return ffc
        End Function
#End Region

#Region "ACI 318 RETURN RECTANGULAR STRESS BLOCK FACTOR B1"
        Public Function ACI_ReturnB1(ByRef fc As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim ffc As Double = ACI_ReturnFCinPSI(fc, MyI)
            ' For 5000 psi the formula gives 0.85 − 0.05 = 0.80; results are clamped to the range
            ' 0.65 to 0.85, which 8000 psi reaches.
            Return Math.Min(Math.Max(0.85 - 0.05 * (ffc - 4000) / 1000, 0.65), 0.85)
        End Function
#End Region


#Region "CALCULATE TENSILE REINFORCEMENT AREA"


        Public Overloads Function ACI_RECT_TensileArea(ByVal MyCE As ConcreteSection, ByRef Mu As Double, ByRef MyI As ProjectInformation, ByRef MyC As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef Ast_Comp As Double, ByRef RebarSteel() As StructuralMaterial) As Double
            Dim D As Double = Return_D(MyCE)
            Dim Esteel As Double = RebarSteel(MyCE.RebarMatIndex).E
            ' Passes the web width Tw as b and the cover of the first top bar as the
            ' compression-steel depth.
            Return ACI_RECT_TensileArea(MyCE.Tw, D, MyCE.RStop(0).C, MyCE.Fc, MyCE.Fy, Mu, MyC, MyI, MyXML, Ast_Comp, Esteel)
        End Function
        Public Overloads Function ACI_RECT_TensileArea(ByVal MyCE As Slab_Section, ByRef Mu As Double, ByRef MyI As ProjectInformation, ByRef MyC As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef Ast_Comp As Double, ByRef RebarSteel() As StructuralMaterial) As Double
            ' Effective depth is slab thickness less cover.
            Dim D As Double = MyCE.h - MyCE.C
            Dim Esteel As Double = RebarSteel(MyCE.RebarMatIndex).E
            ' Passes MyI.ConvLD in the width position, and the slab cover serves as Ctop.
            Return ACI_RECT_TensileArea(MyI.ConvLD, D, MyCE.C, MyCE.Fc, MyCE.Fy, Mu, MyC, MyI, MyXML, Ast_Comp, Esteel)

        End Function
        Public Overloads Function ACI_RECT_TensileArea_Slab(ByVal MyCE As Slab_Section, ByRef Mu As Double, ByRef MyI As ProjectInformation, ByRef MyC As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef Ast_Comp As Double, ByRef D As Double, ByRef RebarSteel() As StructuralMaterial) As Double
            Dim Esteel As Double = RebarSteel(MyCE.RebarMatIndex).E
            ' Same as above but with an effective depth supplied by the caller.
            Return ACI_RECT_TensileArea(MyI.ConvLD, D, MyCE.C, MyCE.Fc, MyCE.Fy, Mu, MyC, MyI, MyXML, Ast_Comp, Esteel)

        End Function
        ''' <param name="b">Design section width, mm (in)</param>
        ''' <param name="d">Distance from extreme compression fiber to centroid of the longitudinal tension reinforcement, mm (in)</param>
        ''' <param name="Fc">Concrete compression strength, MPa (ksi)</param>
        ''' <param name="Fy">Rebar strength, MPa (ksi)</param>
        ''' <param name="Mu">Design moment, N-mm (Kip-in)</param>
        ''' <param name="MyI">Project information reference</param>
        ''' <param name="MyXML">XML reference</param>
        ''' <param name="Ast_comp">Compressive reinforcement area, mm2 (in2)</param>
        ''' <returns>Tensile reinforcement area, mm2 (in2)</returns>
        Public Overloads Function ACI_RECT_TensileArea(ByRef b As Double, ByRef d As Double, ByRef Ctop As Double, ByRef Fc As Double, ByRef Fy As Double, ByRef Mu As Double, ByRef MyC As ConcreteCode, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef Ast_comp As Double, ByRef Esteel As Double) As Double
            ' Reset on every call, so it stays 0 unless the doubly reinforced branch runs.
            Ast_comp = 0
            Dim Ast As Double
            ' A zero moment leaves Ast at its default of 0.
            If Mu = 0 Then
                MyXML.Add_SimpleEqual("Required steel area A", "st", "0", MyI.UnitA & " since Moment M= 0 " & MyI.UnitM)
            Else
                MyXML.Add_SimpleEqual("Design moment M", "u", Math.Round(Mu, MyI.RoundM), MyI.UnitM)
                Dim alpha As Double
                ' Solves |Mu| = φ·0.85·fc·b·a·(d − a/2) for a. The discriminant is floored at 0,
                ' so an oversized moment yields a = d instead of NaN.
                alpha = d - Math.Sqrt(Math.Max(d ^ 2 - 2 * Math.Abs(Mu * MyI.ConvLD) / (0.85 * Fc * MyC.Fb * b * MyI.ConvFY), 0))
                MyXML.Add_ParameterParenthesesParamMergeParameterFractionExponent("Stress block size " & GREEK_ALPHA, "", "d", "", "-", "d", "", "2", "-", "2|Mu|", "", "", GREEK_PHI & " b 0.85 f", "c", "0.5", Math.Round(alpha, MyI.RoundDX + 1), MyI.UnitD & " ACI 10.2")
                'Distance to neutral axis at nominal strength:
                Dim c, Ecmax, Es, fs, elevB As Double

                Ecmax = 0.003
                ' A steel strain of 0.005 fixes the tension-controlled neutral-axis limit used
                ' next.
                Es = 0.005

                MyXML.Add_SimpleEqual(GREEK_Epsilon, "c,max", Ecmax, " ACI 10.2.3")
                MyXML.Add_SimpleEqual(GREEK_Epsilon, "s,min", Es, " ACI 10.3.4")
                Dim beta1, Temp As Double
                beta1 = ACI_ReturnB1(Fc, MyI, MyXML)
                ' This gives c = 0.375·d, e.g. d = 20 gives c = 7.5 and, with β1 = 0.85, a_max =
                ' 6.375.
                c = Ecmax * d / (Ecmax + Es)
                MyXML.Add_FractionTwoByTwo("c", "max", GREEK_Epsilon, "c,max", "", "d", "", "", GREEK_Epsilon, "c,max", "", GREEK_Epsilon, "s,min", "", Math.Round(c, MyI.RoundDX + 1), MyI.UnitD & " ACI 10.2.2", " ", "+")


                Temp = beta1 * c
                MyXML.Add_TwoParameterMultiply(GREEK_ALPHA, "max", GREEK_BETA, "1", "c", "max", Math.Round(Temp, MyI.RoundDX + 1), MyI.UnitD & " ACI 19.2.7.1")

                If alpha <= Temp Then 'Means that limit of ductility is not exceeded. There is a uniform stress distribution
                    MyXML.Add_SimpleText(GREEK_ALPHA & " is smaller than " & GREEK_ALPHA & "max, thus tensile reinforcement is only required.")
                    'Calculate Ast:
                    Ast = Math.Abs(Mu) * MyI.ConvLD / (MyI.ConvFY * MyC.Fb * Fy * (d - alpha / 2))
                    MyXML.Add_FractionOneByTwo("Required steel area A", "s.req", "M", "u", "", GREEK_PHI & "f", "y", "", "(D - 0.5" & GREEK_ALPHA & ")", "", "", Math.Round(Ast, MyI.RoundA), MyI.UnitA)
                Else 'Both tensile and compressive reinforcement is used
                    'That happens since code limits tension reinforcement strain (0.75 Nb/Ns) that is necessary for ductile behavior (ductility). so more steel is not necessary. the more steel reinforcement is placed in the compression section
                    MyXML.Add_SimpleText(GREEK_ALPHA & " is greater than " & GREEK_ALPHA & "max. Tensile and compressive reinforcement are both required.")
                    'Calculate concrete compressive force:
                    Dim C1 As Double = 0.85 * Fc * b * Temp * MyI.ConvFY
                    MyXML.Add_TwoParameterMultiply("Concrete comp. force C", "f", "0.85 f", "c", "b " & GREEK_ALPHA, "max", Math.Round(C1, MyI.RoundF), MyI.UnitF & " ACI 10.2.7.1")
                    'Calculate moment due to concrete compression:
                    Dim Muc As Double
                    ' Concrete alone can supply this moment; the remainder goes to a steel couple.
                    Muc = C1 * (d - Temp / 2) * MyC.Fb
                    MyXML.Add_ThreeParameterMerge("Moment due to concrete comp. M", "uc", GREEK_PHI & " C", "f", "", "", "(", "d", "", "", "-", "0.5" & GREEK_ALPHA, "", "", ")", Math.Round(Muc, MyI.RoundDX), MyI.UnitF & "-" & MyI.UnitD)
                    'Calculate moment to be resisted by steel:
                    Dim Mus As Double
                    ' Mus is the excess moment that the steel couple between the top bars and the
                    ' tension steel must carry.
                    Mus = Math.Abs(Mu) * MyI.ConvLD - Muc
                    MyXML.Add_TwoParameterSubtract("Moment resisted by steel M", "us", "M", "u", "M", "uc", Math.Round(Mus, MyI.RoundDX), MyI.UnitF & "-" & MyI.UnitD)

                    'Calculate compressive reinforcement area Asc:
                    elevB = Ctop
                    ' Compression-steel stress comes from the strain at depth Ctop with εc = 0.003
                    ' and is clamped to the range 0 to Fy.
                    fs = Esteel * Ecmax * (c - elevB) / c
                    fs = Math.Max(Math.Min(fs, Fy), 0)
                    ' Subtracting 0.85·fc removes the concrete displaced by the compression bars.
                    Ast_comp = Mus / (MyI.ConvFY * (fs - 0.85 * Fc) * (d - elevB) * MyC.Fb)

                    'Calculate tensile reinforcement area:
                    Dim ast1, Ast2 As Double
                    ' Reduces to 0.85·fc·b·a_max/fy, the tension steel balancing the concrete
                    ' block.
                    ast1 = Muc / (Fy * MyI.ConvFY * (d - Temp / 2) * MyC.Fb)
                    ' Steel that balances the compression bars over the lever arm d − Ctop.
                    ast2 = Mus / (Fy * MyI.ConvFY * (d - elevB) * MyC.Fb)
                    Ast = ast1 + ast2


                End If
            End If
            ' Returns the tensile area; any compressive area is passed back through Ast_comp.
            Return Ast
        End Function

#End Region

    End Class


End Module
