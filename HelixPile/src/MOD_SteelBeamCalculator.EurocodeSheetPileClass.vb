' Eurocode 3 steel design checks that write each calculation step into a MyXML_Result report as
' they compute, so the order of calls sets the order of report lines. EC3_Return_FlangeKc computes
' axial-plus-bending stresses at four points across the flange width. It passes each outer/inner
' pair to EC3_EN1993_1_5_Buckling_Kc_Outstand and keeps the smallest buckling factor. Pipes are
' classed by D/tP against limits scaled by 235/Fy. Sheet piles are classed by flange width over
' thickness divided by sqrt(235/Fy); both sheet-pile classifiers share GetSheetPileFlangeWidth
' and, for the Class 1/2 split, PerformClass1RotationCheck, which compares
' CalculatePlasticRotationCapacity against a design rotation such as
' CalculateDesignPlasticRotation produces.
Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' Solves a quadratic in the neutral-axis position ratio for an H section under axial force
        ''' N and weak-axis moment Myy, and returns that ratio while setting MySigma through the
        ''' ByRef argument.
        ''' </summary>
        Public Function EC3_Return_Hbeam_WeakNA_Plastic(ByRef S As SteelBeam, ByRef Myy As Double, ByRef N As Double, ByRef MyI As ProjectInformation, ByRef MySigma As Double) As Double

            ' Stays at -1, with MySigma left at 0, when Solve_Quadratic reports failure.
            EC3_Return_Hbeam_WeakNA_Plastic = -1
            MySigma = 0


            'If Symmetric H beam N=0, no need to check, web will never be in compression at static equilibrium

            If N = 0 Then
                ' With no axial force the function returns the mid-depth ratio 0.5 before any
                ' coefficient is built, which also keeps the Myy*LD/N terms below from dividing by
                ' zero.
                EC3_Return_Hbeam_WeakNA_Plastic = 0.5
                Exit Function
            End If

            Dim alphaW As Double
            If S.Type = BEAM_TYPE.STEEL_IPE Then
                alphaW = 0.5 * S.tw / S.bf
            End If


            Dim LD As Double = MyI.ConvLD


            ' Clear depth between the flanges, e.g. D = 300 and tf = 10 give h1 = 280.
            Dim h1 As Double = S.D - 2 * S.tf


            Dim Acoeff As Double = 2 * S.tf * S.bf ^ 2
            ' Myy scaled by MyI.ConvLD and divided by N enters both B and C as an
            ' eccentricity-like term, so the roots shift as the moment grows relative to the axial
            ' force.
            Dim Bcoeff As Double = S.tw * h1 * S.bf - 2 * S.tf * S.bf ^ 2 - Myy * LD / N * 6 * S.tf * S.bf
            Dim Ccoeff As Double = -0.5 * S.tw * h1 * S.bf + S.tf * S.bf ^ 2 + Myy * LD / N * (4 * S.tf * S.bf - S.tw * h1)


            Dim AlphaXX1 As Double
            Dim AlphaXX2 As Double

            ' The first root is kept only when it lies strictly between 0 and 1; otherwise the
            ' second root is returned whatever its value.
            If Solve_Quadratic(AlphaXX1, AlphaXX2, Acoeff, Bcoeff, Ccoeff) = True Then
                If AlphaXX1 > 0 And AlphaXX1 < 1 Then
                    EC3_Return_Hbeam_WeakNA_Plastic = AlphaXX1
                Else
                    EC3_Return_Hbeam_WeakNA_Plastic = AlphaXX2
                End If
                ' Axial force over an effective area that depends on the chosen ratio, e.g. a
                ' ratio of 0.5 gives a denominator of tw*h1 - tf*bf.
                MySigma = N / (2 * S.tf * S.bf * (3 * EC3_Return_Hbeam_WeakNA_Plastic - 2) + S.tw * h1)
            End If

        End Function


        ''' <summary>
        ''' Has no As clause, so it returns Object holding the Double minimum Kc of the four flange
        ''' outstands (top and bottom flange, each side of the web).
        ''' </summary>
        Public Function EC3_Return_FlangeKc(ByRef S As SteelBeam, ByRef N As Double, ByRef Myy As Double, ByRef Mxx As Double, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result)



            Dim stressCorners(3) As Double
            Dim stressCornersB(3) As Double
            Dim e(3) As Double


            Dim d As Double = MyI.ConvLD

            With MyCalc

                .Add_SimpleText("Calculate factor Kc, refer to EC7 EN1993-1-5 Buckling, table 4.2 for outstand elements.")
                ' Offsets from the web centreline, outer tips at ±bf/2 and inner points at ±(tw/2
                ' + k - tf); e.g. bf = 200, tw = 10, k = 25, tf = 15 give -100, -15, 15, 100.
                e(0) = -S.bf / 2
                e(1) = -S.tw / 2 - (S.k - S.tf)
                e(2) = S.tw / 2 + (S.k - S.tf)
                e(3) = S.bf / 2

                For i As Integer = 0 To 3
                    ' Top points add the Mxx/Sxx term and bottom points subtract it, while the Myy
                    ' term varies linearly with the offset e(i); both moments are scaled by
                    ' MyI.ConvLD.
                    stressCorners(i) = N / S.A + Mxx * d / S.Sxx + e(i) * Myy * d / S.Iyy
                    stressCornersB(i) = N / S.A - Mxx * d / S.Sxx + e(i) * Myy * d / S.Iyy


                    .Add_ThreeFractionsAddSubtract(GREEK_Sigma, "top" & i, "+", 0, "N", "ed", "", "A", "st", "", "+", "0", "M", "y.ed", "", "W", "el.y", "", "+", "0", Math.Round(e(i), 3) & MyI.UnitD & " M", "z.ed", "", "I", "z", "", Math.Round(stressCorners(i), 3), MyI.UnitF & "/" & MyI.UnitD & "2")

                    .Add_ThreeFractionsAddSubtract(GREEK_Sigma, "bot" & i, "+", 0, "N", "ed", "", "A", "st", "", "-", "0", "M", "y.ed", "", "W", "el.y", "", "+", "0", Math.Round(e(i), 3) & MyI.UnitD & " M", "z.ed", "", "I", "z", "", Math.Round(stressCornersB(i), 3), MyI.UnitF & "/" & MyI.UnitD & "2")

                Next

                Dim mySigma1 As New Double
                Dim mysigma2 As New Double
                Dim mySigma3 As New Double
                Dim mySigma4 As New Double
                Dim minK As Double
                Dim myarray(3) As Double
                ' Each call pairs an outer tip (index 0 or 3) with the inner point on the same
                ' side (1 or 2), so the four results cover each half-flange of each flange;
                ' despite their names these variables hold Kc values, not stresses.
                mySigma1 = EC3_EN1993_1_5_Buckling_Kc_Outstand(stressCorners(0), stressCorners(1), MyCalc, "Top0-1")
                mysigma2 = EC3_EN1993_1_5_Buckling_Kc_Outstand(stressCorners(3), stressCorners(2), MyCalc, "Top3-2")
                mySigma3 = EC3_EN1993_1_5_Buckling_Kc_Outstand(stressCornersB(0), stressCornersB(1), MyCalc, "Bot0-1")
                mySigma4 = EC3_EN1993_1_5_Buckling_Kc_Outstand(stressCornersB(3), stressCornersB(2), MyCalc, "Bot3-2")


                myarray(0) = mySigma1
                myarray(1) = mysigma2
                myarray(2) = mySigma3
                myarray(3) = mySigma4

                ' The governing factor is the smallest of the four, which is also written to the
                ' report before being returned.
                minK = Array_FindMin(myarray)

                .Add_SimpleEqual("Minimum K", Mod_Math.GREEK_Sigma, Math.Round(minK, 3), " ")


                EC3_Return_FlangeKc = minK


            End With


        End Function

        ''' <summary>
        ''' Kc starts at 23.8 and keeps that value whenever neither stress is positive and larger
        ''' than the other and the two are unequal, e.g. both negative with sigmaOut above sigmaIn.
        ''' </summary>
        Public Function EC3_EN1993_1_5_Buckling_Kc_Outstand(ByRef sigmaOut As Double, ByRef sigmaIn As Double, ByRef MyCalc As MyXML_Result, ByVal subnote As String) As Double


            Dim Kc As Double = 23.8
            Dim PSIeq As Double

            ' Outer tip carries the larger positive stress, so PSIeq = sigmaIn/sigmaOut is below
            ' 1.
            If sigmaOut > 0 And sigmaOut > sigmaIn Then

                PSIeq = sigmaIn / sigmaOut

                With MyCalc


                    .Add_TwoParameterFractionExtended(Mod_Math.GREEK_PSI, "", Mod_Math.GREEK_Sigma, "in." & subnote, "", Mod_Math.GREEK_Sigma, "out." & subnote, "", Math.Round(PSIeq, 3), "", Math.Round(sigmaIn, 3), 0, 0, Math.Round(sigmaOut, 3))
                    ' E.g. PSIeq = 0.5 gives 0.57 - 0.105 + 0.0175 = 0.4825; PSIeq = -1 gives
                    ' 0.85.
                    Kc = 0.57 - 0.21 * PSIeq + 0.07 * PSIeq ^ 2
                    .Add_ThreeParameterAdd("K", Mod_Math.GREEK_Sigma, "0.57", "", "", "-", "0.21 " & Mod_Math.GREEK_PSI, "", "", "+", "0.07" & Mod_Math.GREEK_PSI, "", "2", 0.57, Math.Round(0.21 * PSIeq, 3), Math.Round(0.07 * PSIeq ^ 2, 3), Math.Round(Kc, 3), ", must be between 0 and 1.0 ")

                    ' Results outside 0 to 1 are clamped into that range and the clamped value is
                    ' reported again.
                    If Kc > 1 Or Kc < 0 Then
                        Kc = Math.Max(Math.Min(Kc, 1), 0)
                        .Add_SimpleEqual("K", Mod_Math.GREEK_Sigma, Math.Round(Kc, 3), " ")
                    End If

                End With

            End If

            If sigmaIn > 0 And sigmaIn > sigmaOut Then

                ' Here the inner point carries the larger positive stress. PSIeq is outer over
                ' inner, so it stays below 1 and is negative when the tip
                ' is in tension.
                PSIeq = sigmaOut / sigmaIn

                With MyCalc
                    .Add_TwoParameterFractionExtended(Mod_Math.GREEK_PSI, "", Mod_Math.GREEK_Sigma, "out." & subnote, "", Mod_Math.GREEK_Sigma, "in." & subnote, "", Math.Round(PSIeq, 3), "", Math.Round(sigmaOut, 3), 0, 0, Math.Round(sigmaIn, 3))

                    If PSIeq >= 0 And PSIeq <= 1 Then
                        ' E.g. PSIeq = 0.5 gives 0.578/0.84 = 0.688; PSIeq = 1 would give 0.43.
                        Kc = 0.578 / (PSIeq + 0.34)

                        .Add_TwoParameterFraction("K", Mod_Math.GREEK_Sigma & "." & subnote, "0.578", "", "0.34 + " & Mod_Math.GREEK_PSI, "", Math.Round(Kc, 3), " since " & Mod_Math.GREEK_PSI & " is between 0 and 1")
                    ElseIf 0 > PSIeq And PSIeq > -1 Then
                        ' E.g. PSIeq = -0.5 gives 1.7 + 2.5 + 4.275 = 8.475.
                        Kc = 1.7 - 5 * PSIeq + 17.1 * PSIeq ^ 2
                        .Add_ThreeParameterAdd("K", Mod_Math.GREEK_Sigma & "." & subnote, "1.7", "", "", "-", "5 " & Mod_Math.GREEK_PSI, "", "", "+", "17.1" & Mod_Math.GREEK_PSI, "", "2", 1.7, Math.Round(5 * PSIeq, 3), Math.Round(17.1 * PSIeq ^ 2, 3), Math.Round(Kc, 3), ", must be greater than 23.8.")
                        If Kc < 23.8 Then
                            Kc = Math.Min(Kc, 23.8)
                            .Add_SimpleEqual("K", Mod_Math.GREEK_Sigma & "." & subnote, Math.Round(Kc, 3), " ")
                        End If
                    ElseIf PSIeq < -1 Then

                        ' For PSIeq below -1 the starting value 23.8 is kept and only reported.
                        .Add_SimpleEqual("K", Mod_Math.GREEK_Sigma & "." & subnote, Math.Round(Kc, 3), " ")

                    Else
                        ' Since PSIeq here is always below 1 and the other ranges cover the rest,
                        ' this branch is reached only when PSIeq is exactly -1.
                        Kc = 0.43
                        .Add_SimpleEqual("K", Mod_Math.GREEK_Sigma & "." & subnote, Math.Round(Kc, 3), " ")

                    End If
                End With
            ElseIf sigmaIn = sigmaOut Then

                ' Equal stresses of any sign, zero included, give 0.43.
                Kc = 0.43
                With MyCalc
                    .Add_SimpleEqual("K", Mod_Math.GREEK_Sigma & "." & subnote, Math.Round(Kc, 3), ", stress inside and out the same " & Mod_Math.GREEK_PSI & "= 1")
                End With
            End If

            EC3_EN1993_1_5_Buckling_Kc_Outstand = Kc

        End Function

        ''' <summary>
        ''' Returns class 1 to 4 for a circular hollow section from D/tP, reporting each limit and
        ''' the result.
        ''' </summary>
        Private Function EC3_Classify_Pipe(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Integer
            'ALLOWABLE VALUES ARE INDEPENDENT OF THE UNITS USED
            Dim epsilon1 As New Double
            Dim epsilon2 As New Double
            Dim myEsteel As Double = 235
            Dim epsilon As Double
            EC3_Classify_Pipe = 1

            ' Rescales the 235 reference stress from SI into the active unit system through the
            ' ratio of the two UnitConvert factors.
            If MyU <> UNIT_SYSTEM.SI_N_m Then
                myEsteel = myEsteel * UnitConvert(UNIT_SYSTEM.SI_N_m - 1).fc / UnitConvert(MyU - 1).fc 'Σε περίπτωση που δεν χρησιμοποεούνταν SI προσαρμόζει το Es ανάλογα με τις μονάδες
            End If
            ' epsilon here is the plain ratio 235/Fy, not its square root, so the limits 50, 70
            ' and 90 times epsilon scale with 235/Fy directly.
            epsilon = myEsteel / Fy


            With MyCalc


                .Add_TwoParameterFractionExtendedWithRoot(Mod_Math.GREEK_Epsilon, "", "235 MPa", "", "", "F", "y", "", Math.Round(Math.Sqrt(epsilon), 3), " ", Math.Round(myEsteel, 3), 0, 0, Math.Round(Fy, 3), 1)
                'δεν ισχύει ακριβώς η sqrt με εκθέτες αλλα στο Class_section_XML θα είναι ομοιόμορφη συμπεριφορά

                epsilon1 = 50 * epsilon
                epsilon2 = 70 * epsilon

                Dim epsilon3 As Double = 90 * epsilon

                .Add_TwoParameterLastParenthesesPower("Pipe limit class 1 LIM", "1", "50", "", Mod_Math.GREEK_Epsilon, "", "2", Math.Round(epsilon1, 3), "")
                .Add_TwoParameterLastParenthesesPower("Pipe limit class 2 LIM", "2", "70", "", Mod_Math.GREEK_Epsilon, "", "2", Math.Round(epsilon2, 3), "")
                .Add_TwoParameterLastParenthesesPower("Pipe limit class 3 LIM", "3", "90", "", Mod_Math.GREEK_Epsilon, "", "2", Math.Round(epsilon3, 3), "")


                ' E.g. Fy = 355 gives limits 33.10, 46.34 and 59.58; D = 400 with tP = 10 gives
                ' 40, which falls in Class 2.
                Dim myCT As Double = S.D / S.tP
                .Add_TwoParameterFractionExtended("D/tp = C/T", "", "D", "", "", "t", "p", "", Math.Round(myCT, MyI.RoundDX), " ", Math.Round(S.D, MyI.RoundDX), 0, 0, Math.Round(S.tP, MyI.RoundDX))

                'Type Pipe-> D=H  tp=tw

                If myCT > epsilon1 And myCT <= epsilon2 Then
                    EC3_Classify_Pipe = 2
                    .Add_SimpleText("C/T for pipe between class 1 and 2 limits. Pipe section classified as Class 2")


                ElseIf myCT > epsilon2 And myCT <= epsilon3 Then
                    EC3_Classify_Pipe = 3
                    .Add_SimpleText("Pipe C/T between class 2 and 3 limits. Pipe secction classified as Class 3.")
                ElseIf myCT > epsilon3 Then
                    EC3_Classify_Pipe = 4
                    .Add_SimpleText("Pipe C/T greater than class 3 limit. Pipe section classified as Class 4")

                Else
                    ' D/tP at or below the class 1 limit leaves the initial return value of 1.
                    .Add_SimpleText("Pipe C/T smaller than class 1 limit. Pipe section classified as Class 1")

                End If

            End With


        End Function

        ''' <summary>
        ''' Reporting version of the sheet-pile classifier; each decision is written to myxml before
        ''' returning.
        ''' </summary>
        Public Function GetEurocodeClassSheetPile(sp As SheetPile, FyMPA As Double, ByRef myxml As MyXML_Result,
                                                   Optional designPlasticRotation As Double = 0) As Integer

            ' E.g. FyMPA = 355 gives sqrt(0.662) = 0.814, so a flange width over Tf of 30 becomes
            ' 36.87 after division.
            Dim EpsLimit As Double = Math.Sqrt(235 / FyMPA)

            With myxml
                .Add_SimpleEqual(Mod_Math.GREEK_Epsilon, "", "(235/FyMpa)^0.5 = " & Math.Round(EpsLimit, 2), "")
            End With

            Dim b_t As Double = GetSheetPileFlangeWidth(sp) / sp.Tf


            With myxml
                .Add_FractionSimple("flange to thickness ratio m", "bf", "b", "fw", "t", "f", Math.Round(b_t, 2), " ")
            End With

            Dim b_t_eps As Double = b_t / EpsLimit


            With myxml
                .Add_FractionSimple("b", Mod_Math.GREEK_Epsilon,
                                    "m", "bf", Mod_Math.GREEK_Epsilon, "", Math.Round(b_t_eps, 2), "")

            End With

            ' UCase makes the shape match case-insensitive.
            Select Case UCase(sp.Shape)
                Case "Z"
                    With myxml
                        .Add_SimpleText("Examine z section classification criteria:")
                    End With
                    ' Up to 45 the Z section is class 1 or 2; class 1 is given only when a
                    ' positive design rotation is supplied and the rotation capacity reaches it.
                    If b_t_eps <= 45 Then
                        With myxml
                            .Add_SimpleText("Ratio is smaller than 45 examine if section is class 1 or 2")
                        End With
                        If designPlasticRotation > 0 Then
                            If PerformClass1RotationCheck(sp, b_t_eps, designPlasticRotation, "Z") Then
                                With myxml
                                    .Add_SimpleEqual("Class", "sheet", "1", " based on plastic rotation check")
                                End With
                                GetEurocodeClassSheetPile = 1
                            Else
                                With myxml
                                    .Add_SimpleEqual("Class", "sheet", "2", " based on plastic rotation check")
                                End With
                                GetEurocodeClassSheetPile = 2
                            End If
                        Else
                            With myxml
                                .Add_SimpleEqual("Class", "sheet", "2", " based on simplified assumptions")
                            End With
                            GetEurocodeClassSheetPile = 2
                        End If

                        Exit Function
                    End If
                    If b_t_eps <= 66 Then
                        With myxml
                            .Add_SimpleEqual("Class", "sheet", "3", " based on ratio larger than 45 and up to 66")
                        End With
                        GetEurocodeClassSheetPile = 3
                        Exit Function
                    End If
                    ' Z ratios above 66 return class 4 without adding a report line.
                    GetEurocodeClassSheetPile = 4
                    Exit Function
                Case "U"
                    With myxml
                        .Add_SimpleText("Examine U section classification criteria:")
                    End With
                    ' Up to 37 a U section is reported as class 2; no rotation check is made here,
                    ' unlike GetEurocodeClassWithRotationCheck.
                    If b_t_eps <= 37 Then
                        With myxml
                            .Add_SimpleEqual("Class", "sheet", "2",
                            " based on ratio up to 37. Class 1 not permitted for U")
                        End With
                        GetEurocodeClassSheetPile = 2
                        Exit Function
                    End If
                    If b_t_eps <= 49 Then

                        With myxml
                            .Add_SimpleEqual("Class", "sheet", "3", " based on ratio from 37 to 49")
                        End With
                        GetEurocodeClassSheetPile = 3
                        Exit Function
                    End If

                    With myxml
                        .Add_SimpleEqual("Class", "sheet", "4", " based on ratio greater than 49")
                    End With

                    GetEurocodeClassSheetPile = 4
                    Exit Function
                Case Else
                    ' Shapes other than Z and U return class 3 here with no report line, whereas
                    ' GetEurocodeClassWithRotationCheck returns 4.
                    GetEurocodeClassSheetPile = 3
            End Select

        End Function

        Private Function GetSheetPileFlangeWidth(sp As SheetPile) As Double
            ' Tan of (90 - Alpha) degrees gives the horizontal run of the inclined web per unit
            ' height, with Alpha measured from the horizontal; Alpha = 90 gives a run of 0.
            Dim alphaRad As Double = (90 - sp.Alpha) * Math.PI / 180
            Select Case UCase(sp.Shape)
                Case "Z"
                    ' E.g. b = 700, h = 300 and Alpha = 60 give (700 - 173.2)/2 = 263.4 for Z, and
                    ' (700 - 346.4)/2 = 176.8 for U below, which subtracts two web runs.
                    GetSheetPileFlangeWidth = (sp.b - sp.h * Math.Tan(alphaRad)) / 2
                Case "U"
                    GetSheetPileFlangeWidth = (sp.b - sp.h * Math.Tan(alphaRad) * 2) / 2
                Case Else
                    GetSheetPileFlangeWidth = sp.b / 2
            End Select
        End Function
        ''' <summary>
        ''' Same ratio and limits as GetEurocodeClassSheetPile without reporting, but here U
        ''' sections can also reach class 1 through the rotation check.
        ''' </summary>
        Public Function GetEurocodeClassWithRotationCheck(sheetPile As SheetPile, FyMPA As Double, Optional designPlasticRotation As Double = 0) As Integer
            Dim EpsLimit As Double = Math.Sqrt(235 / FyMPA)
            Dim b_t As Double = GetSheetPileFlangeWidth(sheetPile) / sheetPile.Tf
            Dim b_t_eps As Double = b_t / EpsLimit
            Select Case UCase(sheetPile.Shape)
                Case "Z"
                    If b_t_eps <= 45 Then
                        If designPlasticRotation > 0 Then
                            If PerformClass1RotationCheck(sheetPile, b_t_eps, designPlasticRotation, "Z") Then
                                Return 1
                            Else
                                Return 2
                            End If
                        Else
                            Return 2
                        End If
                    ElseIf b_t_eps <= 66 Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case "U"
                    If b_t_eps <= 37 Then
                        If designPlasticRotation > 0 Then
                            If PerformClass1RotationCheck(sheetPile, b_t_eps, designPlasticRotation, "U") Then
                                Return 1
                            Else
                                Return 2
                            End If
                        Else
                            Return 2
                        End If
                    ElseIf b_t_eps <= 49 Then
                        Return 3
                    Else
                        Return 4
                    End If
                Case Else
                    ' Unrecognised shapes fall back to class 4.
                    Return 4
            End Select
        End Function

        Private Function PerformClass1RotationCheck(sheetPile As SheetPile, btEpsilon As Double, designRotation As Double, shape As String) As Boolean

            ' Passes when the capacity interpolated from the width ratio is at least the design
            ' rotation; the sheetPile argument is not used in the comparison.
            Dim plasticRotationCapacity As Double = CalculatePlasticRotationCapacity(btEpsilon, shape)
            Return plasticRotationCapacity >= designRotation

        End Function
        ''' <summary>
        ''' Capacity is 0.15 up to a first ratio limit, falls linearly to 0.05 at the class 1/2
        ''' limit (37 for U, 45 for Z) and is 0 beyond it or for any other shape.
        ''' </summary>
        Private Function CalculatePlasticRotationCapacity(btEpsilon As Double, shape As String) As Double
            Select Case UCase(shape)
                Case "U"
                    If btEpsilon <= 20 Then
                        Return 0.15
                    ElseIf btEpsilon <= 37 Then
                        Return 0.15 - (btEpsilon - 20) * (0.15 - 0.05) / (37 - 20)
                    Else
                        Return 0
                    End If
                Case "Z"
                    If btEpsilon <= 25 Then
                        Return 0.15
                    ElseIf btEpsilon <= 45 Then
                        ' E.g. a Z ratio of 35 gives 0.15 - 10 × 0.1/20 = 0.10.
                        Return 0.15 - (btEpsilon - 25) * (0.15 - 0.05) / (45 - 25)
                    Else
                        Return 0
                    End If
            End Select
            Return 0
        End Function

#Region "STEEL PLANS - RESISTANCES in TENSION or COMPRESSION"
        Private Function EC3_Tension_NplRD(ByRef S As SteelBeam, ByRef MyFy As Double, ByRef C As Steel_Code, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result) As Double
            ' Plastic axial resistance A·Fy/GammaM0, with Fy converted by MyI.ConvFY; the result
            ' is reported rounded to MyI.RoundF places.
            EC3_Tension_NplRD = S.A * MyFy * MyI.ConvFY / C.GammaM0
            MyCalc.Add_FractionTwoByOne("N", "plRD", "A", "", "", "F", "y", "", GREEK_GAMMA, "M0", "", Math.Round(EC3_Tension_NplRD, MyI.RoundF), MyI.UnitF)

        End Function
        Private Function EC3_Comp_NcRD(ByRef S As SteelBeam, ByRef MyFy As Double, ByRef C As Steel_Code, ByRef MyI As ProjectInformation) As Double
            ' Same expression as the tension resistance but with no report line.
            EC3_Comp_NcRD = S.A * MyFy * MyI.ConvFY / C.GammaM0
        End Function

#End Region

        Public Function CalculateDesignPlasticRotation(sheetPile As SheetPile, plasticMoment As Double,
                                               distanceBetweenZeroMoments As Double, bendingStiffness As Double,
                                               Optional shearTransmissionFactor As Double = 1) As Double

            ' Returns 2·Mpl·L/(3·factor·EI), e.g. Mpl = 500, L = 6, EI = 100000 and a factor of 1
            ' give 6000/300000 = 0.02.
            Return 2 * plasticMoment * distanceBetweenZeroMoments / (3 * shearTransmissionFactor * bendingStiffness)

        End Function

    End Class
End Module
