Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' As In Table 6.2 [EC7-1] and Table 6.4[EC7-1]
        ''' Assign a buckling curve for a given section, weak or strong axis
        ''' </summary>
        Private Function EC3_ReturnBucklingCurve(ByRef S As SteelBeam, ByRef MyFY As Double, ByVal isWeakAxis As Boolean,
                                                     ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result) As Integer
            ' Indices 0 to 4 select a0, a, b, c and d from the array below. A section type outside
            ' the cases keeps curve a without any table text in the report.
            EC3_ReturnBucklingCurve = 1 'Default
            Dim BucklingCurve(4) As String
            BucklingCurve(0) = "a0"
            BucklingCurve(1) = "a"
            BucklingCurve(2) = "b"
            BucklingCurve(3) = "c"
            BucklingCurve(4) = "d"

            Dim LimitHot As Double = 4
            Dim LimitCold As Double = 10
            Dim CoeffSI As Double
            ' The limits 4 and 10 apply as written in unit system 2. Other systems scale them by
            ' the ratio of their length factors before comparing them with S.tf.
            If MyI.UnitSystem <> 2 Then
                CoeffSI = UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
                LimitHot *= CoeffSI
                LimitCold *= CoeffSI
            End If
            'note: UNIT Dependency - PARAMETER Applicaiton Dependency
            'Table 6.2 [EC7-1] Buckling curve for welded I - sections
            With MyCalc
                .Add_SimpleText("Determine buckling curve according to table 6.2:")
                Select Case S.Type
                    Case SteelBeamType.IROLLED
                        'D/B_f > 1.2
                        If S.D / S.bf > 1.2 Then
                            .Add_SimpleEqual("D/b", "f", Math.Round(S.D / S.bf, 3), " greater than 1.2")
                            If Not isWeakAxis Then
                                'Strong axis controls
                                .Add_SimpleText("Examine strong axis buckling curve:")
                                If S.tf <= LimitHot Then
                                    EC3_ReturnBucklingCurve = 1
                                    .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " smaller equal to " & Math.Round(LimitHot, MyI.RoundDX))
                                Else
                                    EC3_ReturnBucklingCurve = 2
                                    .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " greater than " & Math.Round(LimitHot, MyI.RoundDX))
                                End If
                            Else
                                'Weak axis
                                .Add_SimpleText("Examine weak axis buckling curve:")
                                If S.tf <= LimitHot Then
                                    EC3_ReturnBucklingCurve = 2
                                    .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " smaller equal to " & Math.Round(LimitHot, MyI.RoundDX))
                                Else
                                    EC3_ReturnBucklingCurve = 3
                                    .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " greater than " & Math.Round(LimitHot, MyI.RoundDX))
                                End If
                            End If
                        Else
                            'D/B_f <= 1.2
                            .Add_SimpleEqual("D/b", "f", Math.Round(S.D / S.bf, 3), " smaller equal to 1.2")
                            ' In this branch both axes are checked against LimitCold.
                            If Not isWeakAxis Then
                                'Strong axis
                                .Add_SimpleText("Examine strong axis buckling curve:")
                                If S.tf <= LimitCold Then
                                    EC3_ReturnBucklingCurve = 2
                                    .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " smaller equal to " & Math.Round(LimitCold, MyI.RoundDX))
                                Else
                                    EC3_ReturnBucklingCurve = 4
                                    .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " greater than " & Math.Round(LimitCold, MyI.RoundDX))
                                End If
                            Else
                                'Weak axis
                                .Add_SimpleText("Examine weak axis buckling curve:")
                                If S.tf <= LimitCold Then
                                    EC3_ReturnBucklingCurve = 3
                                    .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " smaller equal to " & Math.Round(LimitCold, MyI.RoundDX))
                                Else
                                    EC3_ReturnBucklingCurve = 4
                                    .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " greater than " & Math.Round(LimitCold, MyI.RoundDX))
                                End If
                            End If
                        End If
                    ' Welded sections use the flange thickness against LimitHot. U and any-rolled
                    ' sections get curve c directly, with no flange thickness check.
                    Case SteelBeamType.IWELDED_SQUARE, SteelBeamType.IWELDED_IRREGULAR
                        If S.tf <= LimitHot Then
                            EC3_ReturnBucklingCurve = If(isWeakAxis, 3, 2)
                            .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " smaller equal to " & Math.Round(LimitHot, MyI.RoundDX))
                        Else
                            EC3_ReturnBucklingCurve = If(isWeakAxis, 4, 3)
                            .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " greater than " & Math.Round(LimitHot, MyI.RoundDX))
                        End If
                    Case SteelBeamType.UBeams
                        EC3_ReturnBucklingCurve = 3
                    Case SteelBeamType.AnyRolled
                        EC3_ReturnBucklingCurve = 3
                End Select
            End With
            ' Every path sets a value from 1 to 4, so the index stays inside the array.
            MyCalc.Add_SimpleText("Selected buckling curve " & BucklingCurve(EC3_ReturnBucklingCurve))
        End Function

        ''' <summary>
        ''' Euler buckling Load
        ''' </summary>
        Private Function Euler_Buckling_Load(ByRef E As Double, ByRef I As Double, ByRef L As Double, ByRef MyI As ProjectInformation,
                                         ByRef MyCalc As MyXML_Result, ByRef subsc As String, ByRef subL As String, ByRef subscI As String,
                                         Optional ByVal LoadDesignation As String = "N") As Double
            Dim ML As Double = L
            ' A zero length becomes 0.1 so the division stays finite. The local copy leaves the
            ' caller's ByRef L unchanged. For example, E 200000, I 1E7 and L 5000, with both
            ' conversion factors at 1, give 9.87 x 2E12 / 2.5E7 = 789,568.
            If ML = 0 Then ML = 0.1
            'F = PI^2*E*I / L^2
            Euler_Buckling_Load = System.Math.PI ^ 2 * E * MyI.ConvFY * I / ((ML * MyI.ConvLD) ^ 2)
            MyCalc.Add_OneParameterMergeTwoParameterFractionExpDenum("Euler buckling load " & LoadDesignation, subsc,
                                                                     Mod_Math.GREEK_PI & " x " & Mod_Math.GREEK_PI, "", "", "E I", subscI, "L", "u." & subL,
                                                                     Math.Round(Euler_Buckling_Load, MyI.RoundF), MyI.UnitF, 2)
        End Function

        ''' <summary>
        ''' 6.3.4.1(6) [EC7-1] Flexural and torsional buckling of hot rolled and welded I- sections in compression
        ''' </summary>
        Private Function EC3_TorsionalFlexural_NbRd(ByRef S As SteelBeam, ByRef B As Beam_Check, ByRef Fy As Double,
                                                    ByRef MyI As ProjectInformation, ByRef GammaM1 As Double,
                                                    ByRef MyCalc As MyXML_Result) As Double
            'Flexural and torsional buckling
            'Table 6.2 is used to determine Buckling curve for torsional flexural buckling, i.e. y curve of beam
            'The design value of the resistance of a steel cross-section to flexural and torsional buckling NbRd
            'shall be determined from eq 6.55[EC7 - 1].The relevant buckling mode shall be the one with the less Ncrit.
            'Ncr_y = critical elastic axial load for flexural buckling in plane of web i.e.y - y– (Eq 6.47)
            Dim NcRy As Double = Euler_Buckling_Load(S.E, S.Ixx, B.Lx * B.Kx, MyI, MyCalc, "crY", "y", "yy")
            'NcRt = critical elastic load for torsional buckling
            Dim GforTM As Double = S.E / 2.6
            ' GforTM = E / 2.6 is G for a Poisson's ratio of 0.3, so 210000 gives 80769. The
            ' elastic critical moment uses 80770 / 210000 x E instead, which differs slightly.
            Dim NcRT As Double = EC3_TorsiolalBuckling_NcrT(S, B, GforTM, MyI, MyCalc)
            'Ncr_RT_F = critical elastic axial load for torsional flexural buckling(Eq 6.48)
            Dim NcRTF As Double = EC3_TorsionalFlexural_NcrTF(S, NcRT, NcRy, MyCalc, MyI)
            ' Because NcRTF already equals the smaller of NcRT and NcRy while iS is 0, this gives
            ' the lowest of the three critical loads.
            Dim NcrDES As Double = System.Math.Min(NcRT, NcRTF)
            'Lamda_T =  Sqrt(A fy/Ncr)
            'Note For classes 1, 2 and 3 cross sections A = Ay for welded sections normal to the web; for the same section A = Az for welded sections parallel to the web; for hot-rolled sections A is the area
            Dim LAMDA_T As Double = EC3_TorsionalFlexural_LamdaT(S.A, Fy, NcrDES, MyI)
            ' Need to obtain Buckling Curve (y) for Torsional Flexural Buckling
            Dim BucklingCurve As Integer = EC3_ReturnBucklingCurve(S, Fy, True, MyI, MyCalc)
            ' Passing True above selects the weak axis branch of table 6.2 for this check.
            Dim Alfa As Double = EC3_ReturnImperfectionFactor_Alpha(BucklingCurve)
            MyCalc.Add_SimpleEqual("Based on buckling curve for torsional flexural in weak axis imperfection factor " & Mod_Math.GREEK_ALPHA, "y", Math.Round(Alfa, 3), "")
            'PHI = 0.5[1+alfa (lamda-0.2)+lamda²]
            'χ= PHI+Sqrt(PHI² - lamda²) ,  0 ≤ χ ≤ 1
            Dim PHI As Double = EC3_Compression_Buckling_PHIfactor(Alfa, LAMDA_T, MyCalc, "T")
            Dim X As Double = EC3_Compression_Bucling_Xfactor(PHI, LAMDA_T, MyCalc, "T")
            ' For example, A 5000, Fy 355, X 0.8, GammaM1 1.0 and ConvFY 1 give 1,420,000.
            EC3_TorsionalFlexural_NbRd = X * S.A * Fy * MyI.ConvFY / GammaM1
            'NbRd = χ A Fy / GammaM1
            MyCalc.Add_FractionTwoByOneExtended("N", "bRT", "A X", "T", "", "F", "y", "", Mod_Math.GREEK_GAMMA, "M1", "", Math.Round(EC3_TorsionalFlexural_NbRd, MyI.RoundF), MyI.UnitF,
                                        CDbl(Math.Round(X * S.A, MyI.RoundA)), 1, 1, Math.Round(Fy, MyI.RoundF), 1, Math.Round(GammaM1, 3))
        End Function

        ''' <summary>
        ''' 6.3.4.1(7) [EC7-1] Critical elastic load for torsional flexural buckling
        ''' </summary>
        Private Function EC3_TorsionalFlexural_NcrTF(ByRef S As SteelBeam, ByRef NcRT As Double, ByRef Ncry As Double, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim [iS] As Double
            ' If S.rT is 0, iS / i0 is 0 / 0, which is NaN, and the result and everything built on
            ' it become NaN.
            Dim i0 As Double = S.rT
            ' [iS] is never assigned, so it holds 0 and BETA is 1, which matches the centroid
            ' loading written to the report below.
            Dim BETA As Double = 1 - (([iS] / i0) ^ 2)
            MyCalc.Add_SimpleEqual("Load assumed through centroid, " & Mod_Math.GREEK_BETA, "", "1", " thus: ")
            'Load assumed through centroid;  eq 6.48[EC7 - 1]
            'Ncr_FT = Ncr_y /2*β (1 + NcrT/Ncry - sqrt( (1 - NcrT/Ncry)² + 4 (is/i0)² *NcrT/Ncry ) )
            EC3_TorsionalFlexural_NcrTF = Ncry / (2 * BETA) * (1 + NcRT / Ncry - Math.Sqrt(((1 - NcRT / Ncry) ^ 2) + 4 * (([iS] / i0) ^ 2) * NcRT / Ncry))
            ' While iS is 0 this reduces to the smaller of NcRT and Ncry. For example, NcRT 500
            ' and Ncry 800 give 400 x (1 + 0.625 - 0.375) = 500.
            MyCalc.Add_ThreeParameterMerge("N", "cRTF", "0.5 N", "cRY", "", "", "(1+", "NcRT/N", "cRY", "", "-",
                                           "(1-NcRT/NcRY)", "", "0.5", ")", Math.Round(EC3_TorsionalFlexural_NcrTF, MyI.RoundF), MyI.UnitF)
        End Function

        ''' <summary>
        ''' An NcrDES of zero gives Infinity and a negative one gives NaN. For example, A 5000 and
        ''' Fy 355 over Ncr 1,000,000 give sqrt(1.775) = 1.33.
        ''' </summary>
        Private Function EC3_TorsionalFlexural_LamdaT(ByRef A As Double, ByRef Fy As Double, ByRef NcrDES As Double, ByRef MyI As ProjectInformation) As Double
            Return Math.Sqrt((A * Fy * MyI.ConvFY) / NcrDES)
        End Function
        ''' <summary>
        ''' 6.3.4.2(1)[EC7] Lateral torsional buckling
        ''' </summary>
        Private Function EC3_LateralTorsionalBucklign_MbRd(ByRef S As SteelBeam, ByRef MyFy As Double, ByRef B As Beam_Check,
                                                           ByRef SectionClass As Integer, ByRef MyI As ProjectInformation,
                                                           ByRef GammaM1 As Double, ByRef Xlt As Double, ByRef MyCalc As MyXML_Result) As Double
            ' (Table 6.1 Class 4 is not considered here. Instead its characterics are similar to the ones of class 3 cross sections.) 
            Dim LamdaLT As Double
            Dim SectionText As String = ""
            Dim MyWy As Double
            ' A class above 3 leaves MyWy at 0 and SectionText empty. LamdaLT is then 0, Xlt is
            ' capped at 1 and MbRd returns 0.
            If SectionClass <= 2 Then
                MyWy = S.Zxx
                SectionText = "pl.y"
            ElseIf SectionClass = 3 Then
                MyWy = S.Sxx
                SectionText = "el.y"
            End If

            Dim LT_Curve As Integer = EC3_ReturnLateralTorsionalBucklingCurve(S, MyCalc)
            Dim AlfaLT As Double = EC3_LateralTorsional_ImperfectionFactor_AlphaLT(LT_Curve)
            MyCalc.Add_SimpleEqual("Based on lateral torsional buckling curve, imperfection factor " & Mod_Math.GREEK_ALPHA, "LT",
                                   CStr(Math.Round(AlfaLT, 3)), " Table 6.3")

            ' B.Cb is passed in as C1, the moment distribution factor.
            Dim Mcr As Double = EC3_Mcr_ElasticCritMoment_LateralTorsionalBuckling(S, MyFy, MyI, B, B.Cb, MyCalc)
            LamdaLT = EC3_LateralTorsional_Buck_LamdaLT(MyWy, MyFy, Mcr, MyI)
            Dim PHI_LT As Double = EC3_LateralTorsional_Buck_PHI_LT(AlfaLT, LamdaLT)
            ' Xlt is ByRef, so the caller also receives the reduction factor through it.
            Xlt = EC3_LateralTorsional_Bucling_Xfactor(PHI_LT, LamdaLT, MyCalc, "LT")

            EC3_LateralTorsionalBucklign_MbRd = Xlt * MyWy * MyI.ConvDX * MyFy * MyI.ConvFY / GammaM1
            'M_bRd = χ_LT W Fy / GammaM1      Eq 6.53[EC7 - 1]
            MyCalc.Add_FractionTwoByOneExtended("M", "RLT", "W" & SectionText & " X", "LT", "", "F", "y", "", Mod_Math.GREEK_GAMMA, "M1", "",
                                                Math.Round(EC3_LateralTorsionalBucklign_MbRd, MyI.RoundM), MyI.UnitF,
                                                CDbl(Math.Round(Xlt * MyWy * MyI.ConvDX, MyI.RoundDX)), 1, 1, Math.Round(MyFy, MyI.RoundF), 1, Math.Round(GammaM1, 3))
        End Function

        ''' <summary>
        ''' As in Eq. 6.56 [EC7-1]
        ''' </summary>
        Private Function EC3_LateralTorsional_Bucling_Xfactor(ByVal PHI As Double, ByVal LAMDA_DASH As Double, ByRef MyCalc As MyXML_Result, ByRef subscr As String) As Double
            'The reduction factor χ_lt for lateral torsional bucklign
            'χ_lt= 1/(Phi_lt+Sqrt[Phi_lt²- Lamda_dash²]
            EC3_LateralTorsional_Bucling_Xfactor = 1 / (PHI + Math.Sqrt(PHI ^ 2 - LAMDA_DASH ^ 2))
            MyCalc.Add_FractionOneByOneMergeParTwoPowerPower("X", subscr, "1", "", "", Mod_Math.GREEK_PHI, subscr, "",
                                                             "+", Mod_Math.GREEK_PHI, subscr, "2", "-", Mod_Math.GREEK_Lamda, "dash." & subscr, "2", "0.5",
                                                             Math.Round(EC3_LateralTorsional_Bucling_Xfactor, 3),
                                                             " but not greater than 1.0, Eq. 6.56")
            ' The report line above shows the value before this cap, so it can print more than 1
            ' while 1 is returned. For example, PHI 1.136 and lamda 1.0 give 1 / (1.136 + 0.539) =
            ' 0.597.
            EC3_LateralTorsional_Bucling_Xfactor = Math.Min(EC3_LateralTorsional_Bucling_Xfactor, 1)
        End Function

        ''' <summary>
        ''' Clause 6.63 and 6.3.2.4 (use of table 6.3 )[EC7] 
        ''' Lateral Torsional Buckling, assign curves for lateral torsional buckling
        ''' </summary>
        Private Function EC3_ReturnLateralTorsionalBucklingCurve(ByRef S As SteelBeam, ByRef MyCalc As MyXML_Result) As Integer
            ' IROLLED gets curve a or b and the welded I types get curve c or d. Every other type
            ' keeps curve d.
            EC3_ReturnLateralTorsionalBucklingCurve = 4 'Default value 
            'Informative commentary EN 1993 - 1 - 1 Clause 6.3.2.4(4) recommends:
            'Recommendation is made to use buckling curve: for rolled sectionsH / h≤2 a for rolled sectionsH / h > 2 b for welded sectionsH / h≤2 c for welded sectionsH / h > 2 d
            'Buckling curve Note: The recommended buckling curves for cross sections are as follows: b or c for rolled sections of constant cross-section throughout the length of the member; c for welded sections of constant cross-section throughout the length of the member; d for all cross-sections of members of variable cross-section throughout the length of the member.
            If S.Type = SteelBeamType.IROLLED Then
                If S.D / S.bf <= 2 Then
                    EC3_ReturnLateralTorsionalBucklingCurve = 1
                    MyCalc.Add_SimpleEqual("D /B", "f", Math.Round(S.D / S.bf, 3) & " smaller equal to 2, lateral torsional buckling curve a.", " ")
                Else
                    EC3_ReturnLateralTorsionalBucklingCurve = 2
                    MyCalc.Add_SimpleEqual("D /B", "f", Math.Round(S.D / S.bf, 3) & " greater than 2, lateral torsional buckling curve b.", " ")
                End If
            ElseIf S.Type = SteelBeamType.IWELDED_SQUARE OrElse S.Type = SteelBeamType.IWELDED_IRREGULAR Then
                If S.D / S.bf <= 2 Then
                    EC3_ReturnLateralTorsionalBucklingCurve = 3
                    MyCalc.Add_SimpleEqual("D /B", "f", Math.Round(S.D / S.bf, 3) & " smaller equal to 2, lateral torsional buckling curve c.", " ")
                Else
                    EC3_ReturnLateralTorsionalBucklingCurve = 4
                    MyCalc.Add_SimpleEqual("D /B", "f", Math.Round(S.D / S.bf, 3) & " greater than 2, lateral torsional buckling curve d.", " ")
                End If
            Else
                MyCalc.Add_SimpleText("Lateral torsional buckling curve d")
            End If
        End Function

        ''' <summary>
        ''' Eq. 6.57..60 [EC7-1] Imperfection factor for lateral torsional buckling
        ''' </summary>
        Private Function EC3_LateralTorsional_ImperfectionFactor_AlphaLT(ByRef BucklingCurve As Integer) As Double
            ' Indices 1 to 4 match curves a to d. Any other value falls through, and the function
            ' returns 0.
            Select Case BucklingCurve
                Case 1
                    Return 0.21
                Case 2
                    Return 0.34
                Case 3
                    Return 0.49
                Case 4
                    Return 0.76
            End Select
        End Function

        ''' <summary>
        ''' Eq. 6.61 [EC7-1]
        ''' Partial factor which modifies the bending moment distribution. 
        ''' This needs to be defined by user in XML input data, or found in a table
        ''' </summary>
        Private Function EC3_Mcr_ElasticCritMoment_LateralTorsionalBuckling(ByRef S As SteelBeam, ByRef MyFy As Double,
                                                                            ByRef MyI As ProjectInformation, ByRef B As Beam_Check,
                                                                            ByRef C1 As Double, ByRef MyCalc As MyXML_Result) As Double
            'The elastic critical moment for lateral torsional buckling Mcr is obtained form  based in a Classic solution[24, 113]
            Dim Element1 As Double = 80770 / 210000 * S.E 'shear modulus G
            ' The length is Lb x Kx, converted with ConvLD. A zero Lb or Kx makes val1 infinite.
            ' With a positive Cw, Mcr is then infinite, LamdaLT is 0 and Xlt ends at 1.
            Dim L As Double = MyI.ConvLD * B.Lb * B.Kx
            MyCalc.Add_TwoParameterMultiply("L", "T", "L", "b", "K", "y", Math.Round(L, MyI.RoundDX), MyI.UnitD) '[mm]
            MyCalc.Add_SimpleEqual("C", "1", Math.Round(C1, 3), "")
            'Coefficient C2 is currently taken as 1
            Dim Element2 As Double = 1
            MyCalc.Add_SimpleEqual("C", "2", Math.Round(Element2, 3), "")
            Dim ElasticCriticalMomentLTB As Double = C1 * (System.Math.PI ^ 2) * S.E * MyI.ConvE / MyI.ConvEA * S.Iyy / (L ^ 2)
            MyCalc.Add_FractionTwoByOne("interim parameter val", "1", "E C1 I", "zz", "", Mod_Math.GREEK_PI, "", "2", "L", "T", "2", Math.Round(ElasticCriticalMomentLTB, MyI.RoundDX), MyI.UnitF)
            Dim Element3 As Double = 1 '#"coefficient of effective length (for determination of K;K  =  0.5 for full rotational restraint, K  =  1 for no rotational restraint) for end wrapping." (note: no provision for wrapping is considered atm.)
            MyCalc.Add_SimpleEqual("K", "w", Math.Round(Element3, 3), " no provisions for end wrapping considered.")
            'Cw is specified in many section tables
            Dim Element4 As Double = S.Cw
            Dim Element5 As Double '#"distance between the shear centre and the point of load application"
            ' Element5 (Zg) is never assigned and stays 0, so the C2 Zg terms drop out and Mcr is
            ' val1 x sqrt(val2).
            MyCalc.Add_SimpleEqual("Z", "g", Math.Round(Element5, 3), "")
            Dim InterimParameter As Double = ((B.Kx / Element3) ^ 2) * (Element4 / S.Iyy) + ((L ^ 2) * Element1 * S.J) / ((System.Math.PI ^ 2) * S.E * S.Iyy) + (Element2 * Element5) ^ 2
            MyCalc.Add_SimpleEqual("Interim parameter val", "2", "(Cw/Izz)(Kx/Kw)^2 + G J Lt^2/(" & Mod_Math.GREEK_PI & "^2 E Izz) + (C2 Zg)^2)= " & Math.Round(InterimParameter, 3), MyI.UnitD & "2")
            EC3_Mcr_ElasticCritMoment_LateralTorsionalBuckling = ElasticCriticalMomentLTB * (Math.Sqrt(InterimParameter) - Element2 * Element5)
            ' Mcr is divided by ConvLD here and multiplied back by it in
            ' EC3_LateralTorsional_Buck_LamdaLT, so the two must change together.
            EC3_Mcr_ElasticCritMoment_LateralTorsionalBuckling /= MyI.ConvLD
            MyCalc.Add_ThreeParameterMerge("M", "crLT", "val", "1", "", "", "(", "val", "2", "0.5", "-", "C2 Z", "g", "", ")",
                                           Math.Round(EC3_Mcr_ElasticCritMoment_LateralTorsionalBuckling, MyI.RoundM), MyI.UnitM)
        End Function

        ''' <summary>
        ''' Eq. 6.57 [EC7-1]
        ''' </summary>
        Private Function EC3_LateralTorsional_Buck_LamdaLT(ByRef Wy As Double, ByRef MyFY As Double, ByRef Mcr As Double, ByRef MyI As ProjectInformation) As Double
            ' For example, W 1E6 and Fy 355 over Mcr 5E8, with all factors at 1, give sqrt(0.71) =
            ' 0.84.
            Return Math.Sqrt((Wy * MyFY * MyI.ConvFY) / (Mcr * MyI.ConvLD))
        End Function

        ''' <summary>
        ''' EQuivalent to Eq. 6.58 [EC7-1]
        ''' </summary>
        Private Function EC3_LateralTorsional_Buck_PHI_LT(ByRef MyAlphaLT As Double, ByRef MyLamdaT As Double) As Double
            ' For example, alpha 0.34 and lamda 1.0 give 0.5 x (1 + 0.272 + 1) = 1.136. For alpha
            ' from 0 to 0.76 and lamda of at least 0, PHI is never below lamda, so the square root
            ' in the reduction factor stays real.
            Return 0.5 * (1 + MyAlphaLT * (MyLamdaT - 0.2) + MyLamdaT ^ 2)
        End Function

    End Class

End Module
