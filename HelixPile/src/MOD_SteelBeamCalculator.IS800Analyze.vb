' Checks a steel member against IS800-2007 and returns the governing utilisation ratio in
' B.StressCheck. It also stores shear capacities, moment capacities and axial force data in B,
' appends summary lines to MyResult, and records each calculation step in MyCalc.
' IS800_2007_Analyze first calls IS800_2007_Classify_Section, which combines web and flange
' classes into one section class. It then works out shear capacities and a shear-reduced yield
' strength, and from those the moment and axial capacities. Next it takes a tension path or a
' compression buckling path, chosen by the sign of the axial load. In both paths the largest ratio
' from the interaction checks is kept.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
        ''' <summary>
        ''' Runs the full IS800 check for one member and load case, with results written into B,
        ''' MyCalc and MyResult. A class 4 section, or a yield strength cut to zero by shear, makes
        ''' it exit early. When the axial load is zero or tension and the class is 1 to 3, it also
        ''' exits without adding the capacity summary to MyResult.
        ''' </summary>
        Private Sub IS800_2007_Analyze(ByRef S As SteelBeam, ByRef B As Beam_Check, ByRef L As BeamLoad, ByRef MyI As ProjectInformation,
                                       ByRef C As Steel_Code, ByRef MyCalc As MyXML_Result, ByRef MyResult As String)
            Dim BeamClass, WebClass, FlangeClass As Integer
            'this is my working steel strength- to account for strength reductions and not print this out in standard
            Dim Fy_red As Double = S.Fy     'strength reduced due to shear (for class 1 and 2 section)
            Dim Fy_EL As Double = S.Fy    'elastic strength  
            ' 2.6 equals 2(1+0.3), so this is E/(2(1+ν)) with Poisson's ratio 0.3, matching the
            ' formula printed for G below.
            Dim G As Double = S.E / 2.6
            Dim Mz, My_, Mdz, Mdy, MndzW_Top, Mndy As Double  'moments and moment capacities
            Dim L_mz, L_Mdz, L_mdy As Double
            Dim L_Myz, L_Myy, L_Mdyy As Double
            Dim Mrdz, Mrdy As Double 'moment reduced due to existence of shear
            Dim M_Red As Double
            Dim Vx_RD As Double             'strong axis shear capacity
            Dim Vy_Rd As Double             'Weak axis shear capacity
            Dim RAT_Vz, RAT_Vy As Double    'Shear capacity stress check ratios
            Dim NcRd As Double
            Dim Ntrd As Double
            Dim NbRdz As Double      'buckling reistance in compression
            Dim Limz, NbRdyz As Double, Limy As Double
            Dim Limz_b, Limy_b As Double
            Dim Np As Double
            Dim Alpha_zcr, Alpha_y, lambdaz, lambday As Double
            Dim XRatio As Double, YRatio As Double
            Dim RatioMax, LimMax As Double
            Dim NbRdTF As Double
            Dim X_Local_Max, Y_Local_Max, N_Local_Max As Double
            Dim Mx_T, My_T, N_T As Double
            Dim Mx_T3, My_T3, N_T3 As Double
            Dim Mx_Comb, My_Comb As Double
            Dim Mx_Simp, My_Simp, N_Simp As Double
            MyResult = MyResult & "Steel section examine according To IS800-2007" & vbNewLine

            IS800_2007_Classify_Section(S, L, MyI, WebClass, BeamClass, FlangeClass, MyCalc)
            MyResult = MyResult & "Steel section classified As Class " & BeamClass & vbNewLine

            If BeamClass = 4 Then
                MyResult = MyResult & "Class 4 section cannot be analyzed." & vbNewLine
                MyCalc.Add_SimpleText("Class 4 sections cannot be analyzed.")
                Exit Sub
            End If

            MyCalc.Add_TwoParameterFraction("Shear modulus G", "", "E", "", "2(1+0.3)", "", Math.Round(G, MyI.RoundF), MyI.UnitFy)
            MyCalc.Add_SimpleText("z= strong axis, y= weak axis")
            ' Live and dead components are summed, then only magnitudes are kept, so a sagging or
            ' hogging moment is checked the same way.
            Mz = L.Mx + L.MxDL
            My_ = L.Myy + L.MyDL
            Mz = Math.Abs(Mz)
            My_ = Math.Abs(My_)
            ' The sign of Np chooses the path later on: a value of zero or less takes the tension
            ' branch, and a positive value takes the compression buckling branch.
            Np = L.P
            '==========================================================================================
            '             Shear checks according to clause 9.2.2 of IS800
            '==========================================================================================
            Limz = EC3_ShearArea_Avx(S, MyCalc, MyI, Nothing)
            Limy = EC3_ShearArea_Avy(S, MyCalc, MyI)
            Vx_RD = EC3_Shear_VplRD(Limz, Fy_EL, C, MyI, MyCalc, "z")
            Vy_Rd = EC3_Shear_VplRD(Limy, Fy_EL, C, MyI, MyCalc, "y")
            ' Each ratio is applied load over capacity; for example, |Vx| = 100 with Vx_RD = 400
            ' gives 0.25, and the larger of the two axes becomes B.StressCheckV.
            RAT_Vz = Math.Abs(L.Vx) / Vx_RD
            RAT_Vy = Math.Abs(L.Vy) / Vy_Rd
            MyCalc.Add_TwoParameterFractionExtended("Shear capacity stress check RAT", "vy", "V", "y.ed", "", "V", "zRD", "", Math.Round(RAT_Vz, 3), " ")
            MyCalc.Add_TwoParameterFractionExtended("Shear capacity stress check RAT", "vz", "V", "z.ed", "", "V", "yRD", "", Math.Round(RAT_Vy, 3), " ")
            B.StressCheckV = Math.Max(RAT_Vz, RAT_Vy)
            MyCalc.Add_TwoParameterMaxComma("Shear stress check RAT", "V", "RAT", "vy", "RAT", "vz", Math.Round(B.StressCheckV, 3), " ")

            Mrdz = IS800_ReductionInMomentCap_DueToShear(L.Vx, Vx_RD, MyCalc, "z")
            Mrdy = IS800_ReductionInMomentCap_DueToShear(L.Vy, Vy_Rd, MyCalc, "y")
            ' Only the larger of the strong- and weak-axis reduction factors is used, and it is
            ' applied once to the whole yield strength.
            M_Red = Math.Max(Mrdz, Mrdy)
            If M_Red > 0 Then MyCalc.Add_SimpleEqual("Maximum reduction If yield strength due To shear RED", "max", Math.Round(M_Red, 3), " ")
            'fy_red=steel strength reduced due to shear.
            Fy_red = Fy_red * (1.0 - M_Red)
            Fy_red = Math.Max(Fy_red, 0.0)
            If M_Red > 0 Then MyCalc.Add_ThreeParameterMerge("Reduced steel strength For bending F", "ym", "F", "y", "", "", "(", "1", "", "", "-", "RED", "max", "", ")", Math.Round(Fy_EL, MyI.RoundF), 1, Math.Round(M_Red, 3), Math.Round(Fy_red, MyI.RoundF), MyI.UnitFy)
            '==========================================================================================
            '        Moment capacities
            '==========================================================================================
            B.VcapXX = Vx_RD
            B.VcapYY = Vy_Rd
            'Use reduced yield strength Fy_red
            If Fy_red = 0.0 Then
                B.StressCheck = 100.0
                Exit Sub
            End If

            ' Design bending resistances use GammaM0; L_mz and L_mdy become the fallback
            ' capacities when the axial-reduced moments come out negative.
            L_mz = EC3_Moment_Mcrd_XX(S, Fy_red, C, MyI, BeamClass, C.GammaM0, MyCalc, "plz", "RD")
            L_mdy = EC3_Moment_Mcrd_YY(S, Fy_red, C, MyI, BeamClass, C.GammaM0, MyCalc, "ply", "RD")
            ' These calls repeat the calculation with a partial factor of 1.0 under the RK labels.
            ' Their return values are not kept, so L_mz and L_mdy stay as the design values.
            EC3_Moment_Mcrd_XX(S, Fy_red, C, MyI, BeamClass, 1.0, MyCalc, "", "zRK")
            EC3_Moment_Mcrd_YY(S, Fy_red, C, MyI, BeamClass, 1.0, MyCalc, "", "yRK")
            '==========================================================================================
            '    Elastic axial strength
            '==========================================================================================
            Ntrd = S.A * Fy_EL * MyI.ConvFY
            MyCalc.Add_TwoParameterMultiply("N", "cRD", "A", "st", "F", "y", Math.Round(Ntrd, MyI.RoundF), MyI.UnitF & " Elastic axial strength")
            '==========================================================================================
            '    Strong and weak axis moment capacities before 2nd order reductions
            '==========================================================================================
            Mdz = IS800_Moment_Mdz(S, Fy_EL, Fy_red, C, MyI, BeamClass, FlangeClass, C.GammaM0, MyCalc, Np, Vx_RD, L.Vx, B)
            Mdy = IS800_Moment_Mdy(S, Fy_EL, Fy_red, C, MyI, BeamClass, FlangeClass, C.GammaM0, MyCalc, Np, Vx_RD, L.Vx, B)
            '==========================================================================================
            'Add 2nd order strength reductions if combined with axial compression load.
            '==========================================================================================
            If BeamClass <= 2 Then
                MyCalc.Add_SimpleText("Class 2 section moment capacity")
                MndzW_Top = IS800_Moment_Mndz_StrongAxis(S, Fy_EL, Fy_red, C, MyI, BeamClass, C.GammaM0, MyCalc, Mdz, Np)
                Mndy = IS800_Moment_Mndy_weakAxis(S, Fy_EL, Fy_red, C, MyI, BeamClass, C.GammaM0, MyCalc, Mdy, Np)
                If MndzW_Top >= 0 Then
                    B.MaX = Math.Min(MndzW_Top, Mdz)
                    MyCalc.Add_TwoParameterMinComma("M", "ry", "M", "ndy", "M", "dy", Math.Round(B.MaX, MyI.RoundM), MyI.UnitM)
                Else
                    B.MaX = L_mz
                End If
                If Mndy >= 0 Then
                    B.MaY = Math.Min(Mndy, Mdy)
                Else
                    B.MaY = L_mdy
                End If
            Else    'class 3 section
                MyCalc.Add_SimpleText("Class 3 use elastic strength")
                B.MaX = Mdz
                B.MaY = Mdy
            End If

            '==========================================================================================
            '                   Buckling checks examine Tension or compression
            '==========================================================================================
            If Np <= 0 Then     'tension or zero axial force
                Ntrd = EC3_Tension_NplRD(S, Fy_EL, C, MyI, MyCalc)
                'If shear is existent use yield strength ym modified
                If BeamClass <= 2 Then
                    ' The axial resistance here uses the shear-reduced strength Fy_red over
                    ' GammaM0, so a shear reduction also lowers the tension term in the
                    ' interaction.
                    Dim Nplb As Double = S.A * Fy_red * MyI.ConvFY / C.GammaM0
                    MyCalc.Add_FractionTwoByOne("N", "d.Tension", "A", "", "", "f", "ym", "", Mod_Math.GREEK_GAMMA, "m0", "", Math.Round(Nplb, MyI.RoundF), MyI.UnitF & "for tension or zero axial")
                    B.StressCheck = IS800_Combined_Check_Class_1_2(S, Np, Nplb, Math.Abs(My_), Mndy, Math.Abs(Mz), MndzW_Top, MyCalc, MyI, Mx_T, My_T)
                    B.Pa = Ntrd
                    B.MaX = Mx_T
                    B.MaY = My_T
                    ' A second, simplified interaction is run against the unreduced tension
                    ' resistance. If it gives the higher ratio, its governing forces replace those
                    ' from the class 1–2 check.
                    Dim N_Check As Double = IS800_CombinedCheck_Simplified(Np, Ntrd, Mz, Mdy, My_, Mdz, MyCalc, MyI, Mx_T, My_T, N_T)
                    If N_Check > B.StressCheck Then
                        B.StressCheck = N_Check
                        MyCalc.Add_SimpleEqual("RAT", "combined", Math.Round(B.StressCheck, 3), " second stress check governs")
                        B.MaX = Mx_T
                        B.MaX = Mx_T
                        B.MaY = My_T
                        B.Pa = N_T
                    End If
                    Exit Sub
                ElseIf BeamClass = 3 Then
                    Dim Nplb As Double = S.A * Fy_red * MyI.ConvFY / C.GammaM0
                    Dim Ncb As Double
                    ' Class 3 in tension uses only the simplified interaction, with Ntrd from
                    ' EC3_Tension_NplRD.
                    Ncb = IS800_CombinedCheck_Simplified(Np, Ntrd, Mz, Mdy, My_, Mdz, MyCalc, MyI, Mx_T3, My_T3, N_T3)
                    B.StressCheck = Ncb
                    MyCalc.Add_SimpleEqual("RAT", "combined", Math.Round(B.StressCheck, 3), " second stress check governs")
                    B.MaX = Mx_T3
                    B.MaX = Mx_T3
                    B.MaY = My_T3
                    B.Pa = N_T3
                    Exit Sub
                End If
            End If

            ' From here on Np is treated as compression. Buckling resistances are found about both
            ' axes, and for section types 0 and 3 torsional-flexural buckling is checked as well.
            MyCalc.Add_SimpleText("Examine compression buckling according To section 7.1.2.1:")
            MyCalc.Add_SimpleText("Note: IS800 formulations match EC3 definitions and equations")
            NbRdz = IS800_Design_CompressionBuckling_NbRd(S, B, Np, Fy_EL, MyI, C.GammaM1, Alpha_zcr,
                                                  lambdaz, XRatio, Limz_b, L_Myz, L_Mdz, MyCalc)
            MyCalc.Add_SimpleEqual("N", "bRD", Math.Round(NbRdz, MyI.RoundF), MyI.UnitF)

            'use EC3 equations for Flexural buckling reduction
            MyCalc.Add_SimpleText("Examine compression buckling according To section 7.1.2.1:")
            MyCalc.Add_SimpleText("IS800 missing definitions, use matching EC3 sections 6.3.1.1 and 6.3.1.3:")
            NbRdyz = EC3_FlexuralBuckling_NbRd(S, B, Np, Fy_EL, MyI, C.GammaM1, Alpha_y,
                                               lambday, YRatio, Limy_b, L_Myy, L_Mdyy, MyCalc)
            MyCalc.Add_SimpleEqual("N", "FbRD", Math.Round(NbRdyz, MyI.RoundF), MyI.UnitF)
            If S.Type = 0 Or S.Type = 3 Then
                'I/H sections torsional or torsional flexural buckling
                MyCalc.Add_SimpleText("IS800 missing equations for torsional flexural buckling.")
                MyCalc.Add_SimpleText("Examine torsional and torsional flexural buckling according to EC3 section 6.3.1.4:")
                NbRdTF = EC3_TorsionalFlexural_NbRd(S, B, Fy_EL, MyI, C.GammaM1, MyCalc)
                MyCalc.Add_SimpleEqual("N", "ctRD", Math.Round(NbRdTF, MyI.RoundF), MyI.UnitF)
            End If
            '==========================================================================================
            '              combined checks  for compression and bending
            '==========================================================================================
            NcRd = S.A * Fy_EL * MyI.ConvFY
            Math.Min(L_Myz, Alpha_y)
            Math.Min(L_Mdz, lambday)
            RatioMax = Math.Max(XRatio, L_Myy)
            LimMax = Math.Max(Limz_b, L_Mdyy)

            If BeamClass <= 2 Then
                'Class 1 or 2 sections
                If MndzW_Top > 0 And Mndy > 0 Then
                    ' The axial resistance used is the smallest of squash load, flexural buckling
                    ' and compression buckling; for example, 1200, 950 and 900 give Nd = 900.
                    Dim Nd As Double = Math.Min(NcRd, NbRdyz)
                    MyCalc.Add_TwoParameterMinComma("N", "d", "N", "rk", "N", "FbRD", Math.Round(Nd, MyI.RoundF), MyI.UnitF)
                    Nd = Math.Min(Nd, NbRdz)
                    MyCalc.Add_TwoParameterMinComma("N", "d", "N", "d", "N", "bRD", Math.Round(Nd, MyI.RoundF), MyI.UnitF)
                    B.StressCheck = IS800_Combined_Check_Class_1_2(S, Np, Nd, Math.Abs(My_), Mndy, Math.Abs(Mz), MndzW_Top, MyCalc, MyI, Mx_Comb, My_Comb)
                    B.Pa = Ntrd
                    B.MaX = Mx_Comb
                    B.MaY = My_Comb
                Else
                    B.StressCheck = 100.0
                End If
            ElseIf BeamClass = 3 Then ' for compression and buckling use simplified check
                MyCalc.Add_SimpleText("Semi-compact section examine simplified checks (also considers shear reductions if applicable)")
                ' Class 3 caps the axial resistance only by the squash load and the flexural
                ' buckling value NbRdyz; NbRdz is not part of this minimum.
                Dim Nc_combined As Double = Math.Min(NcRd, NbRdyz)
                B.StressCheck = IS800_CombinedCheck_Simplified(Np, Nc_combined, Mz, Mdy, My_, Mdz, MyCalc, MyI, Mx_Simp, My_Simp, N_Simp)
                B.Pa = N_Simp
                B.MaX = Mx_Simp
                B.MaY = My_Simp
            Else                                'class 4 section
                B.StressCheck = 100.0
                B.MaX = 0.0 : B.MaY = 0.0
                Exit Sub
            End If

            ' Used for examine combined checks according to 9.3.2.2 for members with bending and compression:
            If Np > 0 Then      'combined with compression
                MyCalc.Add_SimpleText("Examine combined checks according to 9.3.2.2 for members with bending and compression")
                Dim MinA As Double = Math.Min(Alpha_zcr, YRatio)
                Dim Minz As Double = Math.Min(lambdaz, Limy_b)
                '==========================================================================================
                '           In case members different compression in y to compression in z
                '==========================================================================================
                Dim DC1 As Double = IS800_CombinedCheck_CompressionBucklingAndBending_9322(S, Fy_EL, BeamClass, Np, MinA, Minz, Math.Abs(Mz), Mdy, Math.Abs(My_), Mdz, MyCalc, MyI,
                                                                                X_Local_Max, Y_Local_Max, N_Local_Max, B, LimMax, RatioMax)
                If DC1 > B.StressCheck Then
                    MyCalc.Add_SimpleText("Stress checks accoring to 9.3.2.2 are more critical")
                    B.StressCheck = DC1
                    B.Pa = N_Local_Max
                    B.MaX = X_Local_Max : B.MaY = Y_Local_Max
                End If
            End If

            MyResult = MyResult & "Strong axis moment capacity Mz.cap= " & Math.Round(B.MaX, MyI.RoundM) & MyI.UnitM & vbNewLine
            MyResult = MyResult & "Weax axis moment capacity My.cap= " & Math.Round(B.MaY, MyI.RoundM) & MyI.UnitM & vbNewLine
            Dim Res As String = ", section is adequate."
            ' The section is reported as overstressed only when the ratio is strictly above 1.0,
            ' so a ratio of exactly 1.0 counts as adequate.
            If B.StressCheck > 1.0 Then Res = ", N.G. section is overstressed!"
            MyResult = MyResult & "Critical stress check RAT= " & Math.Round(B.StressCheck, 3) & Res & vbNewLine
            MyCalc.Add_SimpleEqual("Critical combined stress check RAT", "", Math.Round(B.StressCheck, 3), Res)

        End Sub

        ''' <summary>
        ''' Sets WebClass, FlangeClass and the overall SectionClass through ByRef parameters. The
        ''' classification routine is chosen by which of Mz, My_ and N are exactly zero.
        ''' </summary>
        Private Sub IS800_2007_Classify_Section(ByRef S As SteelBeam, ByRef MyL As BeamLoad, ByRef MyI As ProjectInformation,
                                    ByRef WebClass As Integer, ByRef SectionClass As Integer, ByRef FlangeClass As Integer,
                                    ByRef MyCalc As MyXML_Result)
            Dim Fy As Double = S.Fy
            Dim Mz As Double = MyL.Mx + MyL.MxDL    'moment Mx
            Dim My_ As Double = MyL.Myy + MyL.MyDL    'moment My
            Dim N As Double = MyL.P                   'axial N (Pressive >0)
            Dim MyLO As BeamLoad    'temp load for classification purposes

            ' Section type 1 goes to the pipe classifier. In that branch WebClass and FlangeClass
            ' are not assigned, so the caller's values stay unchanged.
            If S.Type <> 1 Then    'for specific sections use only combined section class flange class
                'Classify the web according to table 2
                If Mz = 0.0 And N <> 0.0 Then
                    MyCalc.Add_SimpleText("Classify section, according to Table 2, compression.")
                    WebClass = IS800_Classify_WebClass_Compression(S, Fy, MyI.UnitSystem, MyCalc, MyI)
                ElseIf N = 0.0 And Mz <> 0.0 Then
                    MyCalc.Add_SimpleText("Classify section, according to Table 2, bending.")
                    WebClass = IS800_Classify_WebClass_Bending(S, Fy, MyI.UnitSystem, MyCalc, MyI)
                ElseIf N = 0 And Mz = 0.0 Then
                    MyCalc.Add_SimpleText("Classify section, according to Table 2, no load, class 1 set.")
                    WebClass = 1
                Else
                    'Section in combined compression and bending
                    MyLO.Mx = Mz
                    MyLO.Myy = My_
                    MyLO.P = N
                    MyCalc.Add_SimpleText("Classify section web, according to Table 2, bending and axial load.")
                    WebClass = IS800_Classify_WebClass_CompressionAndBending(S, Fy, MyI.UnitSystem, N, MyI, MyLO, MyCalc)
                End If
                'Classify flange
                If My_ = 0.0 And N <> 0.0 Then
                    'Axial and compression only
                    FlangeClass = IS800_Classify_FlangeClass_Compression(S, Fy, MyI.UnitSystem, MyCalc)
                ElseIf N = 0.0 And My_ <> 0.0 Then
                    FlangeClass = IS800_Classify_FlangeWeakAxialAndBending(S, Fy, My_, Mz, N, MyI, MyCalc)
                ElseIf N = 0 And Mz = 0.0 Then
                    FlangeClass = 1
                Else                            'combined weak axis and bending or compression
                    FlangeClass = IS800_Classify_FlangeWeakAxialAndBending(S, Fy, My_, Mz, N, MyI, MyCalc)
                End If
                ' The section takes the worse of its two parts; for example, a flange of class 2
                ' with a web of class 3 gives class 3.
                SectionClass = Math.Max(FlangeClass, WebClass)  'clause 2.1.8
                MyCalc.Add_SimpleText("Steel section classified as class " & SectionClass)
            Else        'pipe section
                SectionClass = IS800_Classify_Pipe(S, Fy, MyI.UnitSystem, MyCalc, MyI, N)
            End If
        End Sub
        ''' <summary>
        ''' Classifies a web in axial compression from the ratio T/tw against limits of 33ε, 38ε and
        ''' 42ε, where ε = √(250/Fy).
        ''' </summary>
        Private Function IS800_Classify_WebClass_Compression(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer,
                                                ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Integer
            'Table 2 external wall in compression
            Dim LimitClass3, LimitClass2, LimitClass1 As Double
            Dim epsilon As Double
            Dim MaxSlenderness, fy_temp, Denom As Double
            Dim WebClass As Integer = 1     'deafault class 1 section

            ' The 250 reference strength is in the units of unit system 2. For other systems it is
            ' rescaled by the ratio of the fc factors of entry 1 and entry MyU−1. With MyU = 2
            ' both would be entry 1, so skipping the rescale gives the same result.
            fy_temp = 250.0

            If MyU <> 2 Then fy_temp = fy_temp * UnitConvert(1).fc / UnitConvert(MyU - 1).fc

            ' For example, with Fy = 250, ε = 1 and the limits are 33, 38 and 42. With Fy = 350, ε
            ' ≈ 0.845 and the limits are about 27.9, 32.1 and 35.5.
            epsilon = Math.Sqrt(fy_temp / Fy)
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "250 MPa", "", "", "F", "y", "", Math.Round(epsilon, 3), " ", Math.Round(fy_temp, 3), 0.0, 0.0, Math.Round(Fy, 3), 1)
            LimitClass1 = 33 * epsilon
            LimitClass2 = 38 * epsilon
            LimitClass3 = 42 * epsilon
            MyCalc.Add_TwoParameterMultiply("Web in compression class 1 limit, LIM", "1", "33", "", GREEK_Epsilon, "", Math.Round(LimitClass1, 3), ", Table 2.")
            MyCalc.Add_TwoParameterMultiply("Web in compression class 2 limit, LIM", "2", "38", "", GREEK_Epsilon, "", Math.Round(LimitClass2, 3), ", Table 2.")
            MyCalc.Add_TwoParameterMultiply("Web in compression class 3 limit, LIM", "3", "42", "", GREEK_Epsilon, "", Math.Round(LimitClass3, 3), ", Table 2.")

            ' For example, T = 300 and tw = 8 give 37.5. With ε = 1 that is above 33 and at most
            ' 38, so the web is class 2.
            MaxSlenderness = S.T / S.tw
            MyCalc.Add_TwoParameterFractionExtended("T/tw = C/t =", "", "T", "", "", "t", "w", "", Math.Round(MaxSlenderness, 3), " ", Math.Round(S.T, MyI.RoundDX), 1.0, 1.0, Math.Round(S.tw, MyI.RoundDX))

            ' Each band is open at the bottom and closed at the top, so a ratio exactly equal to a
            ' limit stays in the lower class; a ratio of exactly 33ε is class 1.
            If MaxSlenderness > LimitClass1 And MaxSlenderness <= LimitClass2 Then
                WebClass = 2
                MyCalc.Add_SimpleText("T/tw between Web class 1 and 2 limits. Web for compression classified as Class 2")
            ElseIf MaxSlenderness > LimitClass2 And MaxSlenderness <= LimitClass3 Then
                WebClass = 3
                MyCalc.Add_SimpleText("T/tw between Web class 2 and 3 limits. Web for compression classified as Class 3")
            ElseIf MaxSlenderness > LimitClass3 Then
                WebClass = 4
                MyCalc.Add_SimpleText("T/tw greater than Web class 3 limit. Web for compression classified as Class 4")
            Else
                MyCalc.Add_SimpleText("T/tw smaller than Web Class 1 limit. Web for compression classified as Class 1")
            End If

            Return WebClass
        End Function
    End Class
End Module
