' Works through the BS 5950 checks for steel members: choosing buckling curves, finding flexural
' buckling resistance, deciding whether lateral-torsional buckling must be checked, and getting
' slenderness and compressive strength values. BS5950_Design_CompressionBuckling_NbRd calls
' BS5950_ReturnBucklingCurve once for each axis, then feeds each curve through the EC3 helper
' chain of imperfection factor, slenderness, phi and reduction factor. BS5950_Pc_Force gets one
' slenderness per axis and passes each to BS5950_Pc_Force_BasicEquation, whose strength lookup is
' BS5950_Return_pc. BS5950_Return_Buckling_Fy reads design strength from polynomial fits, one per
' tabulated steel grade, and interpolates linearly between grades. Most methods also write their
' steps to the MyXML_Result report, so the order of calls sets the order of the report.
Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator
        '*********************************
        'Return buckling curve classification according to table 23
        Private Function BS5950_ReturnBucklingCurve(ByRef S As SteelBeam, ByRef MyFY As Double,
                                                    ByVal isWeakAxis As Boolean,
                                                    ByRef MyI As ProjectInformation,
                                                    ByRef MyCalc As MyXML_Result,
                                                    ByRef IsWelded As Boolean,
                                                    ByRef IsColdFormed As Boolean) As Integer
            ' Curve is an index into CurveIDENT, from 0 to 4; any S.Type not handled in the Select
            ' below keeps this default of 1.
            Dim Curve As Integer = 1
            ' Labels matching the curve index, so CurveIDENT(Curve) gives the report text for the
            ' chosen curve.
            Dim CurveIDENT(4) As String
            CurveIDENT(0) = "a0"
            CurveIDENT(1) = "a"
            CurveIDENT(2) = "b"
            CurveIDENT(3) = "c"
            CurveIDENT(4) = "d"
            ' Flange thickness limits are given in SI units and are scaled below when the project
            ' uses another unit system, so S.tf is always compared in project units.
            Dim Limit1, Limit2 As Double
            Limit1 = 4.0
            Limit2 = 10.0
            If MyI.UnitSystem <> SI Then
                ' Ratio of two UnitConvert length entries; both limits are multiplied by it so
                ' they match the units of S.tf.
                Dim F As Double = UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
                Limit1 = Limit1 * F
                Limit2 = Limit2 * F
            End If
            With MyCalc
                Call .Add_SimpleText("Determine buckling curve according to table 23:")
            End With
            ' Only type 0 looks at flange thickness, axis, welding and section name; the other
            ' listed types get a fixed curve or one chosen only by IsColdFormed.
            Select Case S.Type
                Case 0
                    If isWeakAxis = False Then
                        '*****************************************************
                        'STRONG AXIS BUCKLING CURVE
                        '*****************************************************
                        If IsWelded = False Then
                            'Rolled section members
                            With MyCalc
                                ' Rolled strong-axis case: a flange up to Limit1 gives curve 1 and
                                ' a thicker one gives curve 2, each raised one step when the
                                ' section name starts with "H".
                                Call .Add_SimpleText("Examine strong axis buckling curve rolled section:")
                                If S.tf <= Limit1 Then
                                    Curve = 1
                                    ' The "H" test is only on the section name string, so a name
                                    ' without that prefix keeps the lower curve whatever its
                                    ' shape.
                                    If S.Section.StartsWith("H") = True Then
                                        Call .Add_SimpleText("Based on name section is classified as H")
                                        Curve = 2
                                    End If
                                    Call .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " smaller equal to " & Math.Round(Limit2, MyI.RoundDX))
                                Else
                                    Curve = 2
                                    If S.Section.StartsWith("H") = True Then
                                        Call .Add_SimpleText("Based on name section is classified as H")
                                        Curve = 3
                                    End If
                                    Call .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " greater than " & Math.Round(Limit2, MyI.RoundDX))
                                End If
                            End With
                        Else
                            With MyCalc
                                ' Welded sections ignore the section name; the curve depends only
                                ' on flange thickness.
                                Call .Add_SimpleText("Examine strong axis buckling curve welded section:")
                                'Welded annealed members
                                If S.tf <= Limit1 Then
                                    Curve = 2
                                    Call .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " smaller equal to " & Math.Round(Limit2, MyI.RoundDX))
                                Else
                                    Curve = 3
                                    Call .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " greater than " & Math.Round(Limit2, MyI.RoundDX))
                                End If
                            End With
                        End If
                    Else
                        '*****************************************************
                        'WEAK AXIS BUCKLING CURVE
                        '*****************************************************
                        If IsWelded = False Then
                            'Rolled section members
                            With MyCalc
                                ' Weak-axis curves sit one step above the strong-axis curves for
                                ' the same case; for example, a thick rolled "H" section gives
                                ' curve 4 (label "d") here but curve 3 on the strong axis.
                                Call .Add_SimpleText("Examine weak axis buckling curve rolled section:")
                                If S.tf <= Limit1 Then
                                    Curve = 2
                                    If S.Section.StartsWith("H") = True Then
                                        Call .Add_SimpleText("Based on name section is classified as H")
                                        Curve = 3
                                    End If
                                    Call .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " smaller equal to " & Math.Round(Limit1, MyI.RoundDX))
                                Else
                                    Curve = 3
                                    If S.Section.StartsWith("H") = True Then
                                        Call .Add_SimpleText("Based on name section is classified as H")
                                        Curve = 4
                                    End If
                                    Call .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " greater than " & Math.Round(Limit1, MyI.RoundDX))
                                End If
                            End With
                        Else
                            'Welded annealed members
                            With MyCalc
                                ' Welded weak axis: curve 3 up to Limit1 and curve 4 above it, the
                                ' highest index CurveIDENT allows.
                                Call .Add_SimpleText("Examine weak axis buckling curve welded section:")
                                If S.tf <= Limit1 Then
                                    Curve = 3
                                    Call .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " smaller equal to " & Math.Round(Limit1, MyI.RoundDX))
                                Else
                                    Curve = 4
                                    Call .Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " greater than " & Math.Round(Limit1, MyI.RoundDX))
                                End If
                            End With
                        End If
                    End If
                ' Types 10 and 3 always use curve 3, whatever the axis, welding or thickness.
                Case 10
                    Curve = 3
                Case 2
                    ' Types 2 and 1 give curve 3 when cold formed and curve 1 otherwise;
                    ' isWeakAxis has no effect on them, so both axes get the same curve.
                    If IsColdFormed = True Then
                        Curve = 3
                    Else
                        Curve = 1
                    End If
                Case 1
                    If IsColdFormed = True Then
                        Curve = 3
                    Else
                        Curve = 1
                    End If
                Case 3
                    Curve = 3
            End Select
            ' Every branch sets Curve between 1 and 4, so the lookup stays inside the CurveIDENT
            ' array.
            Call MyCalc.Add_SimpleText("Selected buckling curve " & CurveIDENT(Curve))

            BS5950_ReturnBucklingCurve = Curve
        End Function

        Private Function BS5950_Design_CompressionBuckling_NbRd(ByRef S As SteelBeam,
                                                       ByRef B As Beam_Check,
                                                       ByRef Ned As Double,
                                                       ByRef MyFY As Double,
                                                       ByRef MyI As ProjectInformation,
                                                       ByRef GammaM1 As Double,
                                                       ByRef NbRX As Double,
                                                       ByRef NbRY As Double,
                                                       ByRef LamdaYC As Double,
                                                       ByRef LamdaZC As Double,
                                                       ByRef XyC As Double,
                                                       ByRef XzC As Double,
                                                       ByRef MyCalc As MyXML_Result,
                                                       ByRef OptIsWelded As Boolean,
                                                       ByRef IsColdFormed As Boolean) As Double
            ' Y values belong to the strong axis (Ixx, rX, Lx, Kx) and Z values to the weak axis
            ' (Iyy, rY, Ly, Ky).
            Dim CurveZZ, CurveYY As Integer
            Dim ALPHAY, ALPHAZ As Double
            Dim LcrY, LcrZ As Double
            Dim LamdaK1 As Double
            Dim LamdaYD, LamdaZD As Double
            Dim fy, fz As Double
            'Length used in flexural buckling check is different to the one used for shear etc.
            LcrY = B.Lx * B.Kx
            ' Effective buckling lengths are member length times effective length factor for each
            ' axis, taken from the Beam_Check.
            LcrZ = B.Ly * B.Ky
            ' Strong axis is requested first and weak axis second, so the report shows the
            ' strong-axis curve choice before the weak-axis one.
            CurveYY = BS5950_ReturnBucklingCurve(S, MyFY, False, MyI, MyCalc, OptIsWelded, IsColdFormed)
            CurveZZ = BS5950_ReturnBucklingCurve(S, MyFY, True, MyI, MyCalc, OptIsWelded, IsColdFormed)
            ' The curve index is passed to the EC3 imperfection factor helper, so the numbering
            ' from BS5950_ReturnBucklingCurve must match what that helper expects.
            ALPHAY = EC3_ReturnImperfectionFactor_Alpha(CurveYY)
            Call MyCalc.Add_SimpleEqual("Based on buckling curve in strong axis imperfection factor " & GREEK_ALPHA, "y", Math.Round(ALPHAY, 3), "")
            ALPHAZ = EC3_ReturnImperfectionFactor_Alpha(CurveZZ)
            Call MyCalc.Add_SimpleEqual("Based on buckling curve in weak axis imperfection factor " & GREEK_ALPHA, "z", Math.Round(ALPHAZ, 3), "")
            'Calculate buckling load Ncr around strong axis
            Call Euler_Buckling_Load(S.E, S.Ixx, LcrY, MyI, MyCalc, "crY", "Y", "yy", "N")
            'Calculate buckling load Ncr around weak axis
            Call Euler_Buckling_Load(S.E, S.Iyy, LcrZ, MyI, MyCalc, "crZ", "z", "zz", "N")
            ' LamdaK1 is computed once from E and fy and shared by both axis slenderness
            ' calculations.
            LamdaK1 = EC3_Compression_FlexuralBuckling_Lamda1(S.E, MyFY, MyI, MyCalc)
            LamdaYD = EC3_Compression_Bucling_LamdaDash(S.A, LcrY, S.rX, LamdaK1, MyI, MyCalc, "yc")
            LamdaZD = EC3_Compression_Bucling_LamdaDash(S.A, LcrZ, S.rY, LamdaK1, MyI, MyCalc, "zc")
            ' Slenderness values go back to the caller through the ByRef parameters LamdaYC and
            ' LamdaZC.
            LamdaYC = LamdaYD
            LamdaZC = LamdaZD
            'phi factor
            fy = EC3_Compression_Buckling_PHIfactor(ALPHAY, LamdaYD, MyCalc, "yc")
            fz = EC3_Compression_Buckling_PHIfactor(ALPHAZ, LamdaZD, MyCalc, "zc")
            'Reduction factor
            XyC = EC3_Compression_Bucling_Xfactor(fy, LamdaYD, MyCalc, "yC")
            ' Reduction factors are capped at 1.0 so the buckling resistance can never exceed the
            ' cross-section resistance.
            XyC = Math.Min(XyC, 1.0)
            XzC = EC3_Compression_Bucling_Xfactor(fz, LamdaZD, MyCalc, "zC")
            XzC = Math.Min(XzC, 1.0)
            ' Resistance per axis is reduction factor times area times strength, divided by
            ' GammaM1; for example, reduction 0.8, A = 5000, fy = 275, ConvFY = 1 and GammaM1 =
            ' 1.0 give 0.8 × 5000 × 275 = 1,100,000 in the project force units before rounding.
            NbRX = XyC * S.A * MyFY * MyI.ConvFY / GammaM1
            NbRY = XzC * S.A * MyFY * MyI.ConvFY / GammaM1
            ' NbRX holds the strong-axis value and is reported under the subscript bRY; NbRY holds
            ' the weak-axis value and is reported under bRZ.
            Call MyCalc.Add_FractionTwoByOneExtended("N", "bRY", "A X", "yC", "", "F", "y", "", GREEK_GAMMA, "M1", "",
                                                     Math.Round(NbRX, MyI.RoundF), MyI.UnitF,
                                                     Math.Round(XyC * S.A, MyI.RoundA), 1.0, 1.0,
                                                     Math.Round(MyFY, MyI.RoundF), 1.0,
                                                     Math.Round(GammaM1, 3))
            Call MyCalc.Add_FractionTwoByOneExtended("N", "bRZ", "A X", "zC", "", "F", "y", "", GREEK_GAMMA, "M1", "",
                                                     Math.Round(NbRY, MyI.RoundF), MyI.UnitF,
                                                     Math.Round(XzC * S.A, MyI.RoundA), 1.0, 1.0,
                                                     Math.Round(MyFY, MyI.RoundF), 1.0,
                                                     Math.Round(GammaM1, 3))

            'House Keeping
            BS5950_Design_CompressionBuckling_NbRd = Math.Min(NbRX, NbRY)
        End Function

        Private Function BS5950_LTBCheckRequired(ByRef S As SteelBeam,
                                                 ByRef MyCalc As MyXML_Result,
                                                 ByRef Mxx As Double,
                                                 ByRef Myy As Double,
                                                 ByRef Leff As Double,
                                                 ByRef MyI As ProjectInformation,
                                                 ByVal fy As Double) As Boolean
            'It is cross section slenderness limits based on table 15 BS5950-1 part 4.3.6
            With MyCalc
                ' The result is only assigned on some paths, so any path that skips an assignment
                ' returns the Boolean default of False.
                Call .Add_SimpleText("Examine if LTB checks are required according to 4.3.6.1:")
                Select Case S.Type
                    Case 0
                        ' Types 0 and 3 need a check whenever the strong-axis moment is non-zero;
                        ' with Mxx exactly 0.0 the function returns False.
                        If Mxx <> 0.0 Then
                            Call .Add_SimpleText("Strong axis moment is present, LTB check required for I or H beam")
                            BS5950_LTBCheckRequired = True
                        End If
                    Case 3
                        If Mxx <> 0.0 Then
                            Call .Add_SimpleText("Strong axis moment is present, LTB check required for channels")
                            BS5950_LTBCheckRequired = True
                        End If
                    Case 2, 10
                        BS5950_LTBCheckRequired = False
                        ' A section with depth equal to flange width never needs the check;
                        ' otherwise the limiting slenderness comes from a table keyed by the
                        ' depth-to-width ratio.
                        If S.D <> S.bf Then
                            ' Paired lookup arrays: YLR holds depth-to-width ratios in ascending
                            ' order and XB holds the matching limiting Le/ry values at 275 MPa, so
                            ' the ratio is looked up in YLR to read XB.
                            Dim XB() As Double = {770, 770, 670, 580, 550, 515, 435, 410, 395, 340, 275, 225, 170}
                            Dim YLR() As Double = {1.0, 1.25, 1.33, 1.4, 1.44, 1.5, 1.67, 1.75, 1.8, 2.0, 2.5, 3.0, 4.0}
                            Dim B_f As Double = S.D / S.bf
                            ' B_i is the member slenderness, effective length over weak-axis
                            ' radius of gyration, with ConvDX making the units of rY match Leff.
                            Dim B_i As Double = Leff / (S.rY * MyI.ConvDX)
                            Dim iB_Limit As Double
                            Dim LeRy As Double
                            ' When Find_VALatX does not succeed, nothing is reported and the
                            ' function returns False.
                            If Find_VALatX(YLR, XB, B_f, LeRy, 0) Then
                                'Apply limitation based on FY
                                Dim DyLimit As Double = 275
                                If MyI.UnitSystem <> SI Then
                                    ' The 275 MPa reference strength is converted into project
                                    ' stress units so that it can be divided by fy, which is in
                                    ' those units.
                                    DyLimit = DyLimit * UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
                                End If
                                Dim CX As Double = DyLimit / fy
                                ' The table limit is scaled by 275/fy; for example, a ratio of 1.4
                                ' reads 580, and with fy = 355 the limit becomes 580 × 275 / 355 ≈
                                ' 449.3.
                                iB_Limit = LeRy * CX
                                Call .Add_SimpleEqual("D/B", "f", Math.Round(B_f, 3), " ")
                                Call .Add_FractionTwoByOne("Limiting value m", "LeRy", Math.Round(LeRy, 1), "", "", "275 MPa", "", "", "f", "y", "", Math.Round(iB_Limit, 3), " Table 15")
                                ' The check is required only when the slenderness is strictly
                                ' greater than the limit; a value equal to the limit does not need
                                ' one.
                                If B_i > iB_Limit Then
                                    '****************************************************
                                    'LTB CHECK REQUIRED
                                    '****************************************************
                                    BS5950_LTBCheckRequired = True
                                    Call .Add_TwoParameterFraction("m", "LeRy", "L", "effective", "r", "y", Math.Round(B_i, 3), " exceeds limit LTB check required.")
                                Else
                                    '****************************************************
                                    'NO LTB CHECK REQUIRED
                                    '****************************************************
                                    Call .Add_TwoParameterFraction("m", "LeRy", "L", "effective", "r", "y", Math.Round(B_i, 3), " below limit LTB check not required.")
                                End If
                            End If
                        End If
                    Case 1
                        ' Type 1 never needs a check and is reported without any message.
                        BS5950_LTBCheckRequired = False
                End Select
            End With
        End Function

        Private Function BS5950_LamdaLT(ByRef S As SteelBeam, ByRef Leff As Double, ByRef MyI As ProjectInformation, ByRef SectionClass As Integer, ByRef ZxEff As Double) As Double
            Dim LamdaLT As Double
            Dim nLTD, nLTC As Double
            ' Base slenderness is Leff over rY, with rY converted to the units of Leff.
            nLTD = Leff / (S.rY * MyI.ConvDX)
            'Determine sectional modulus
            Dim nLTS As Double
            ' Class 1 and 2 sections use the full modulus, so the ratio is 1; class 3 and above
            ' use the effective-to-plastic modulus ratio ZxEff/Zxx, which lowers the slenderness.
            If SectionClass <= 2 Then
                nLTS = 1.0
            Else
                nLTS = ZxEff / S.Zxx
            End If
            'Determine factor altha,LT
            Dim AlthaLT As Double
            'FOR ROLLED I OR H SECTION USE EQUATION 18 part 4.3.6.8
            AlthaLT = 0.9

            Select Case S.Type
                Case 0, 3
                    nLTD = Leff / (S.rY * MyI.ConvDX)
                    ' The local named tf is the ratio D / (D - 2k), not a flange thickness; it
                    ' scales nLTD inside nLTC.
                    Dim tf As Double = S.D / (S.D - 2.0 * S.k)
                    ' nLTC is always at most 1; for example, nLTD = 100 and a ratio of 20 give (1
                    ' + 0.05 × 25)^0.25 = 2.25^0.25 ≈ 1.2247, so nLTC ≈ 0.8165 and, with nLTS = 1,
                    ' LamdaLT ≈ 0.9 × 0.8165 × 100 ≈ 73.5.
                    nLTC = 1.0 / ((1.0 + 0.05 * (nLTD / tf) ^ 2.0) ^ 0.25)
                    LamdaLT = AlthaLT * nLTC * nLTD * Math.Sqrt(nLTS)
                Case 2, 10
                    Dim EtaT, nTC As Double
                    ' For types 2 and 10, EtaT and nTC are built from the second moments, the
                    ' torsion constant J and Sxx, then combined with the slenderness under a
                    ' square root scaled by 2.25.
                    EtaT = (1.0 - S.Iyy / S.Ixx) * (1.0 - S.J / (2.6 * S.Ixx))
                    ' A zero torsion constant J gives a division by zero here, so this branch
                    ' expects J > 0.
                    nTC = (S.Sxx ^ 2.0 * EtaT / (S.A * S.J)) ^ 0.5
                    LamdaLT = 2.25 * (nTC * nLTD * nLTS) ^ 0.5
                ' Type 1, and any type not listed, leaves LamdaLT at its default of zero.
                Case 1
            End Select
            Return LamdaLT
        End Function

        Private Function BS5950_LamdaL0(ByRef fy As Double, ByRef MyU As Integer) As Double
            Dim FyV As Double = fy
            ' A non-SI fy is first scaled into the base stress units, because the polynomial below
            ' is a fit in those units.
            If MyU <> SI Then
                FyV = FyV * UnitConvert(MyU - 1).fc / UnitConvert(1).fc
            End If
            Dim ppFy As Double = FyV
            ' Fifth-degree polynomial fit in fy that gives the limiting slenderness directly; it
            ' is not bounded, so strengths far outside the fitted range can give meaningless
            ' values.
            BS5950_LamdaL0 = -1.3101E-11 * ppFy ^ 5.0 +
                             2.3254606E-08 * ppFy ^ 4.0 -
                             0.000016486969723 * ppFy ^ 3.0 +
                             0.005930497217881 * ppFy ^ 2.0 -
                             1.14223914131804 * ppFy +
                             130.433293727613
        End Function

        Public Function BS5950_Return_Buckling_Fy(ByRef Lamda As Double, ByRef Fy As Double, ByRef MyI As ProjectInformation) As Double
            'BS5950-1 Design Strength of compression members Table 24
            Dim FyV As Double = Fy
            ' Fy is moved into the base stress units so it can be compared with the tabulated
            ' grades in MyX, which are in MPa.
            If MyI.UnitSystem <> SI Then
                FyV = FyV * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            End If
            'ASSUME THIKNESS <=16 
            Dim FySTAR As Double
            Dim Y1, Y2 As Double
            Dim XT1, XT2 As Integer
            ' Grades with a polynomial in BS5950_Return_Fy_from_Lamda; the interpolation below
            ' expects this array to stay in ascending order.
            Dim MyX() As Double = {235, 245, 255, 265, 275, 315, 325, 335, 345, 355, 400, 410, 430, 440, 460}
            Dim MyN As Integer = MyX.GetUpperBound(0)
            ' Strengths at or below the lowest grade use the 235 curve, and strengths at or above
            ' the highest use the 460 curve, with no extrapolation.
            If FyV <= MyX(0) Then
                XT1 = 0
                XT2 = 0
                Y1 = BS5950_Return_Fy_from_Lamda(MyX(XT1), Lamda)
                FySTAR = Y1
            ElseIf FyV >= MyX(MyN) Then
                XT1 = MyN
                XT2 = MyN
                Y1 = BS5950_Return_Fy_from_Lamda(MyX(XT1), Lamda)
                FySTAR = Y1
            Else
                ' The interpolation expects MyX(XT1) <= FyV < MyX(XT2); for example, FyV = 300
                ' lies between 275 and 315 and gives Y1 + 25 × (Y2 - Y1) / 40, which is Y1 + 0.625
                ' × (Y2 - Y1).
                XT1 = Find_StartPointInX(MyX, FyV)
                XT2 = XT1 + 1
                Y1 = BS5950_Return_Fy_from_Lamda(MyX(XT1), Lamda)
                Y2 = BS5950_Return_Fy_from_Lamda(MyX(XT2), Lamda)
                'Interpolation
                FySTAR = Y1 + (FyV - MyX(XT1)) * (Y2 - Y1) / (MyX(XT2) - MyX(XT1))
            End If
            'Convert Fy*
            If MyI.UnitSystem <> SI Then
                ' The interpolated strength is converted back to project units with the inverse
                ' ratio of the one used for the input.
                FySTAR = FySTAR * UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
            End If
            'Return value
            BS5950_Return_Buckling_Fy = FySTAR
        End Function

        Private Function BS5950_Return_Fy_from_Lamda(ByRef FyMPA As Double, ByRef Lamda As Double) As Double
            Dim XLamda As Double = Lamda
            Dim Y As Double = FyMPA
            ' The Select matches only exact grade values; for any other FyMPA, Y keeps its
            ' starting value FyMPA, so the result is then simply the grade strength.
            Select Case FyMPA
                Case 235
                    ' Each grade has its own sixth-degree polynomial in slenderness fitted to the
                    ' tabulated compressive strengths, and each grade's coefficients apply only to
                    ' that grade.
                    Y = -8.993E-12 * XLamda ^ 6.0 +
                        9.333362E-09 * XLamda ^ 5.0 -
                        0.000003883970011 * XLamda ^ 4.0 +
                        0.00080209527738 * XLamda ^ 3.0 -
                        0.07780856654334 * XLamda ^ 2.0 +
                        1.41844925369222 * XLamda +
                        254.321893643572
                Case 245
                    Y = -1.113E-11 * XLamda ^ 6.0 +
                        1.1510265E-08 * XLamda ^ 5.0 -
                        0.000004741321668 * XLamda ^ 4.0 +
                        0.000966463982502 * XLamda ^ 3.0 -
                        0.093230460483941 * XLamda ^ 2.0 +
                        1.97573908133774 * XLamda +
                        256.759237019677
                Case 255
                    Y = -1.0424E-11 * XLamda ^ 6.0 +
                        1.097279E-08 * XLamda ^ 5.0 -
                        0.000004592592481 * XLamda ^ 4.0 +
                        0.000946514953819 * XLamda ^ 3.0 -
                        0.09121813912386 * XLamda ^ 2.0 +
                        1.74274583689359 * XLamda +
                        272.159158221343
                Case 265
                    Y = -1.4083E-11 * XLamda ^ 6.0 +
                        1.4270779E-08 * XLamda ^ 5.0 -
                        0.000005770323424 * XLamda ^ 4.0 +
                        0.001156375041102 * XLamda ^ 3.0 -
                        0.110148105163078 * XLamda ^ 2.0 +
                        2.45607685625107 * XLamda +
                        270.914907541112
                Case 275
                    Y = -1.6292E-11 * XLamda ^ 6.0 +
                        1.6308059E-08 * XLamda ^ 5.0 -
                        0.000006499875156 * XLamda ^ 4.0 +
                        0.001282333354776 * XLamda ^ 3.0 -
                        0.120358641881839 * XLamda ^ 2.0 +
                        2.70071864513629 * XLamda +
                        279.590209025205
                Case 315
                    Y = -2.5322E-11 * XLamda ^ 6.0 +
                        2.4758561E-08 * XLamda ^ 5.0 -
                        0.000009616657021 * XLamda ^ 4.0 +
                        0.001846926978684 * XLamda ^ 3.0 -
                        0.169956069268232 * XLamda ^ 2.0 +
                        4.24171337124936 * XLamda +
                        300.417495810911
                Case 325
                    Y = -2.5257E-11 * XLamda ^ 6.0 +
                        2.4734651E-08 * XLamda ^ 5.0 -
                        0.000009610680621 * XLamda ^ 4.0 +
                        0.00184161885878 * XLamda ^ 3.0 -
                        0.167894932919334 * XLamda ^ 2.0 +
                        3.92298296247234 * XLamda +
                        318.282626599727
                Case 335
                    Y = -3.1074E-11 * XLamda ^ 6.0 +
                        2.9785783E-08 * XLamda ^ 5.0 -
                        0.000011342955576 * XLamda ^ 4.0 +
                        0.002137140741362 * XLamda ^ 3.0 -
                        0.193399034654566 * XLamda ^ 2.0 +
                        4.86130748623571 * XLamda +
                        314.090828669233
                Case 345
                    Y = -3.2341E-11 * XLamda ^ 6.0 +
                        3.1003392E-08 * XLamda ^ 5.0 -
                        0.000011792882278 * XLamda ^ 4.0 +
                        0.002215173353865 * XLamda ^ 3.0 -
                        0.199234079799687 * XLamda ^ 2.0 +
                        4.90965042466733 * XLamda +
                        325.252330523935
                Case 355
                    Y = -3.4055E-11 * XLamda ^ 6.0 +
                        3.2475179E-08 * XLamda ^ 5.0 -
                        0.000012293564423 * XLamda ^ 4.0 +
                        0.002298236078804 * XLamda ^ 3.0 -
                        0.205442257554428 * XLamda ^ 2.0 +
                        4.97153586333598 * XLamda +
                        336.696027847273
                Case 400
                    Y = -4.192E-11 * XLamda ^ 6.0 +
                        3.9674635E-08 * XLamda ^ 5.0 -
                        0.000014835172174 * XLamda ^ 4.0 +
                        0.002722324056486 * XLamda ^ 3.0 -
                        0.236447343726807 * XLamda ^ 2.0 +
                        5.29374895121371 * XLamda +
                        386.289464643103
                Case 410
                    Y = -4.7101E-11 * XLamda ^ 6.0 +
                        4.4248421E-08 * XLamda ^ 5.0 -
                        0.000016422059632 * XLamda ^ 4.0 +
                        0.002993143835737 * XLamda ^ 3.0 -
                        0.259284147446893 * XLamda ^ 2.0 +
                        6.06632229615477 * XLamda +
                        385.773012883074
                Case 430
                    Y = -5.4148E-11 * XLamda ^ 6.0 +
                        5.0255735E-08 * XLamda ^ 5.0 -
                        0.000018415606429 * XLamda ^ 4.0 +
                        0.003311744176985 * XLamda ^ 3.0 -
                        0.282908639522969 * XLamda ^ 2.0 +
                        6.55380663821377 * XLamda +
                        403.168845759958
                Case 440
                    Y = -5.6939E-11 * XLamda ^ 6.0 +
                        5.2665583E-08 * XLamda ^ 5.0 -
                        0.000019223851336 * XLamda ^ 4.0 +
                        0.003441795668865 * XLamda ^ 3.0 -
                        0.292510989586053 * XLamda ^ 2.0 +
                        6.73194701392973 * XLamda +
                        411.867572273924
                Case 460
                    Y = -6.4865E-11 * XLamda ^ 6.0 +
                        5.9674667E-08 * XLamda ^ 5.0 -
                        0.000021633521911 * XLamda ^ 4.0 +
                        0.003841629525427 * XLamda ^ 3.0 -
                        0.323952681247446 * XLamda ^ 2.0 +
                        7.56825161056701 * XLamda +
                        423.358498016986
            End Select
            ' The fit can overshoot at low slenderness, so the result is capped at the grade
            ' strength and compressive strength never exceeds fy.
            Y = Math.Min(FyMPA, Y)
            Return Y
        End Function

        Public Function BS5950_Pc_Force_BasicEquation(ByRef S As SteelBeam, ByRef Lamda As Double, ByRef Aeff As Double, ByRef Fy As Double, ByRef SectionClass As Integer, ByRef Curve As Integer, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result) As Double
            Dim fc As Double
            Dim PC As Double
            ' Classes 1 to 3 use the plain slenderness; class 4 first reduces it by the square
            ' root of Aeff/A, and any other class value leaves PC at zero.
            If SectionClass <= 3 Then
                fc = BS5950_Return_pc(Lamda, Fy, Curve, MyI)
                ' The capacity is effective area times compressive strength, with ConvFY setting
                ' the force units; classes 1 to 3 use whatever Aeff the caller passes.
                PC = Aeff * fc * MyI.ConvFY
            ElseIf SectionClass = 4 Then
                ' For example, Aeff/A = 0.81 gives a factor of 0.9, so a slenderness of 100
                ' becomes 90 before the strength lookup.
                Dim LamdaEFF As Double = Lamda * Math.Sqrt(Aeff / S.A)
                fc = BS5950_Return_pc(LamdaEFF, Fy, Curve, MyI)
                PC = Aeff * fc * MyI.ConvFY
            End If
            Return PC
        End Function

        Public Function BS5950_Pc_Force(ByRef S As SteelBeam, ByRef Aeff As Double, ByRef Fy As Double, ByRef SectionClass As Integer, ByRef CurveX As Integer, ByRef CurveY As Integer,
                                        ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result, ByRef MyBM As Beam_Check, ByRef PcX As Double, ByRef PcY As Double) As Double
            ' Slenderness per axis is effective length times factor over radius of gyration, with
            ' ConvLD bringing length into the units of r; for example, an effective length of 4000
            ' and rX = 100 give 40.
            Dim LamdaX As Double = MyBM.Lx * MyBM.Kx * MyI.ConvLD / S.rX
            Dim LamdaY As Double = MyBM.Ly * MyBM.Ky * MyI.ConvLD / S.rY
            ' Each axis is sized with its own curve (CurveX for the X axis, CurveY for the Y
            ' axis); both capacities go back ByRef and the smaller one is returned as the
            ' governing value.
            PcX = BS5950_Pc_Force_BasicEquation(S, LamdaX, Aeff, Fy, SectionClass, CurveX, MyI, MyCalc)
            PcY = BS5950_Pc_Force_BasicEquation(S, LamdaY, Aeff, Fy, SectionClass, CurveY, MyI, MyCalc)
            Return Math.Min(PcX, PcY)
        End Function

    End Class

End Module
