' Computes passive earth pressure coefficients (Kp) for soil layers and records how each one was
' worked out. Lancellota_Kp adds horizontal and vertical acceleration factors (Ax, Ay) through an
' equivalent angle Betaeq. The EC7_Kp and EC7_Kp_Orr pairs use a closed log-spiral form; in each
' pair, one overload also writes the steps to a MOD_XmlResults.MyXML_Result. Every calculator
' copies its ByRef angle inputs into locals and converts degrees only when IsRad is False, so the
' caller's values are not changed. GetKpString and GetKaString build labels for the results, and
' ResetSoilsToRankine refills a soil's coefficients using Rankine_Ka and Rankine_Kp.
Partial Module MODsoils

    'Own configuration
    'WARNING REDUCE OF SOIL STRENGTH/CAPACITY MIGHT DROP UNEXPECTED RESULTS - CHECK CAREFULLY

    '******************************************************************************************************
    '*******************EUROCODE 7. APPENDIX C****************************************************
    '******************************************************************************************************


    Public Function Lancellota_Kp(ByRef MyFR As Double,
                               ByRef Asur As Double,
                               ByRef DFR As Double,
                               ByRef IsRad As Boolean,
                               ByRef GetToHorizontal As Boolean,
                               ByRef Ax As Double, ByRef Ay As Double,
                               ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
        'LANCELLOTA
        Dim Kp As Double
        ' Inputs are copied to locals so the ByRef arguments are not modified. DELTA holds the
        ' surface angle Asur and DF holds DFR.
        Dim FR As Double = MyFR
        Dim DELTA As Double = Asur
        Dim DF As Double = DFR
        Dim Film_Kp As Double
        ' Betaeq comes only from the accelerations, so it is in radians from the start and is
        ' never converted below. Abs drops the signs. Example: Ax = 0.2 and Ay = 0 give atan(0.2)
        ' = 0.197 rad, or 11.31 degrees. Ay = 1 with a nonzero Ax gives pi/2, and Ax = 0 with Ay =
        ' 1 gives NaN.
        Dim Betaeq As Double = Math.Atan(Math.Abs(Ax) / Math.Abs(1 - Ay))
        '_______________________ XML
        With MyXML
            ' The XML record shows Betaeq in degrees, rounded to 2 places.
            .Add_OneParameterMergeTwoParameterFraction(GREEK_BETA, "eq", "atan ", "", "", GREEK_ALPHA, "x", "1 - " & GREEK_ALPHA, "y", Math.Round(Betaeq * 180 / Math.PI, 2), " deg.")
        End With
        '_______________________


        'Eq (1)
        If Not IsRad Then
            ' Only the three input angles need conversion here, because Betaeq is already in
            ' radians.
            FR = FR * (Math.PI / 180)
            DELTA = DELTA * (Math.PI / 180)
            DF = DF * (Math.PI / 180)
        End If

        'NO SUPERWEIGHT CASE
        'ORIGINAL PAPER APPLIES UP TO 2 Ksi surcharge
        If DELTA < 0 Then
            ' DELTA is clamped into [-FR, FR] so the surface angle cannot exceed the friction
            ' angle in either direction.
            DELTA = Math.Max(DELTA, -FR)
        Else
            DELTA = Math.Min(DELTA, FR)
        End If
        ' DF is capped only from above, so a negative DF passes through unchanged.
        DF = Math.Min(DF, FR)

        'Eq (3)
        Dim xi As Double
        ' Example: with FR = 30 degrees and every other angle and acceleration zero, both Asin
        ' terms and the sum are 0, so xi = 0. Asin returns NaN once |sin(DELTA - Betaeq)| exceeds
        ' sin(FR), which Betaeq can cause even after clamping.
        xi = Math.Asin(Math.Sin(DF) / Math.Sin(FR)) + Math.Asin(Math.Sin(DELTA - Betaeq) / Math.Sin(FR)) + (DF + (DELTA - Betaeq) + 2 * Betaeq)


        'Eq (4)
        Dim ef As Double
        ' A NaN xi would make ef NaN. The fallback to 1 removes the exponential factor instead of
        ' stopping the calculation.
        ef = Math.Exp((xi * Math.Tan(FR)))
        If Double.IsNaN(ef) Then
            ef = 1
        End If

        ' The three pieces render the two arcsin terms and the trailing angle sum of xi for the
        ' XML record.
        Dim frac(2) As String
        '*************XML
        frac(0) = MyXML.Return_OneParameterMergeTwoParameterFraction("", "sin", "", "", "sin(" & GREEK_DELTA & ")", "", "sin(" & GREEK_PHI & ")", "", "", "-1")
        frac(1) = MyXML.Return_OneParameterMergeTwoParameterFraction("+", "sin", "", "", "sin(" & GREEK_ALPHA & "- " & GREEK_BETA & "eq)", "", "sin(" & GREEK_PHI & ")", "", "", "-1")
        frac(2) = MyXML.Return_OneParameter("+ " & GREEK_DELTA & " + (" & GREEK_ALPHA & " - " & GREEK_BETA & "eq) + 2 " & GREEK_BETA & "eq", "", "")
        With MyXML
            ' xi is recorded as 2 theta, in degrees.
            .Add_GenericEquations("Where 2" & GREEK_THETA, "", frac, Math.Round(xi * 180 / Math.PI, 2), "deg.")
        End With
        '************************************

        'Eq (2)
        Film_Kp = Math.Cos(DF) * (Math.Cos(DF) + Math.Sqrt(Math.Sin(FR) ^ 2 - Math.Sin(DF) ^ 2)) / (Math.Cos(DELTA - Betaeq) - Math.Sqrt(Math.Sin(FR) ^ 2 - Math.Sin(DELTA - Betaeq) ^ 2)) * ef
        '**********************XML
        Dim fr1(7) As String : Dim fr2(7) As String : Dim fr3(7) As String : Dim fr4(7) As String
        ' fr2 and frp2 carry the text of the two expression parts. fr4 and frp4 carry the exponent
        ' at the same index; for example, fr2(0) "cos" with fr4(0) "2" renders cos squared. fr1,
        ' fr3, frp and frp3 are passed empty.
        Dim frp(5) As String : Dim frp2(5) As String : Dim frp3(5) As String : Dim frp4(5) As String

        fr2(0) = "cos" : fr4(0) = "2" : fr2(1) = "(" & GREEK_DELTA & ")"
        fr2(2) = "+ [sin" : fr4(2) = "2" : fr2(3) = "(" & GREEK_PHI & ")"
        fr2(4) = "- sin" : fr4(4) = "2" : fr2(5) = "(" & GREEK_DELTA & ")"
        fr2(6) = "]" : fr4(6) = "0.5" : fr2(7) = "e" : fr4(7) = "2 " & GREEK_THETA & " tan(" & GREEK_PHI & ")"

        frp2(0) = "cos(" & GREEK_ALPHA & " - " & GREEK_BETA & "eq)"
        frp2(1) = "-[sin" : frp4(1) = "2"
        frp2(2) = "(" & GREEK_PHI & ")"
        frp2(3) = " - sin" : frp4(3) = "2"
        frp2(4) = "(" & GREEK_ALPHA & " - " & GREEK_BETA & "eq)"
        frp2(5) = "]" : frp4(5) = "0.5"

        With MyXML
            ' Kpe is logged before the NaN check below. A NaN therefore appears in the record even
            ' though the calculation continues with 1. Example of Eq (2): FR = 30 degrees with
            ' zero angles gives (1 + 0.5) / (1 - 0.5) * 1 = 3.
            .Add_FractionGeneric("K", "pe", fr1, fr2, fr3, fr4, frp, frp2, frp3, frp4, Math.Round(Film_Kp, 3), " per Lancellotta.")
        End With
        '******************************

        'control if NaN
        If Double.IsNaN(Film_Kp) Then
            ' After this fallback, the acceleration and cosine factors below still scale the value
            ' of 1.
            Film_Kp = 1
        End If

        'Eq (6)
        Film_Kp = Film_Kp * Math.Sqrt((1 - Ay) ^ 2 + (Ax ^ 2))

        'xml
        Dim BR As Double = Math.Sqrt((1 - Ay) ^ 2 + (Ax ^ 2))
        ' BR repeats the Eq (6) factor only so it can be logged. Example: Ax = 0.2 and Ay = 0 give
        ' sqrt(1 + 0.04) = 1.020.
        With MyXML
            .Add_ThreeParameterMergeExternalPower(GREEK_GAMMA, "dash", "[(1-" & GREEK_ALPHA & "y)", "", "2", "", "", "+", "", "", "", GREEK_ALPHA, "x", "2", "]", "0.5", Math.Round(BR, 3), " eq. 7")
        End With

        'Eq (7)
        Film_Kp = Film_Kp * Math.Cos(DELTA - Betaeq)

        'xml
        With MyXML
            ' Kph = Kpe * BR * cos(DELTA - Betaeq). With zero accelerations and DELTA = 0, both
            ' factors are 1, so Kph equals Kpe.
            .Add_ThreeParameterMultiply("K", "ph", "K", "pe", GREEK_GAMMA, "dash", "cos(" & GREEK_ALPHA & " - " & GREEK_BETA & "eq)", "", Math.Round(Film_Kp, 3), "")
        End With

        'for inclined walls
        If Not GetToHorizontal Then
            ' exceptional 23 Jun 2016
            Film_Kp = Film_Kp * (1 / Math.Cos(-Kp + DF))
            ' The divisor used above is cos(-Kp + DF). Kp keeps its default of zero in this
            ' function, so the value is divided by cos(DF); for example, DF = 20 degrees
            ' multiplies it by 1.064.
            With MyXML
                .Add_TwoParameterMultiply("K", "p.nonhorizontal", "K", "ph", "cos(" & GREEK_DELTA & ")", "", Math.Round(Film_Kp, 3), " ")
            End With
        End If

        ' The coefficient is dimensionless. The angles are not converted back, because only the
        ' locals were changed.
        Lancellota_Kp = Film_Kp
    End Function
    ''' <summary>
    ''' Closed-form log-spiral passive coefficient without an XML record. The math matches the XML
    ''' overload below. Example in degrees: FR = 30, Asur = 0, DFR = 0 and Awall = 90 give EPSILON =
    ''' 0, ZETA = ETA = pi/6, and kp = (1 + 0.5) / (1 - 0.5) * e^0 = 3.
    ''' </summary>
    Public Function EC7_Kp(ByRef MyFR As Double,
                            ByRef Asur As Double,
                            ByRef Awall As Double,
                            ByRef DFR As Double,
                            ByRef IsRad As Boolean,
                            ByRef GetToHorizontal As Boolean) As Double

        '_* SEE EUROCODE 7: GEOTECHNICAL DESIGN (DS/EN 1997-1-2010) APPENDIX C
        '_* SEE JGS 1521-2003 APPENDIX 2-5. (referred by 2nd page of JAPANES ROAD ASSOCIATION 2015)

        'INTRODUCTION OF ROUGH WALL ANGLE ALL OVER THE SYSTEM, EPSILON
        'LOGSPRIAL SOIL SLIP BOUNDARY AUTOMATICALLY INTRODUCED TO THIS EQUATION
        'EPSILON can be drived as in JGS 1521 appendix 2.5 OR BY ASKING EUROCODE 3 APPENDIX C1
        'EPSON value is drived zero at appendix c.1
        'FR is soil friction angle
        'Awall is soil-wall friction angle
        '--------------------------------------------------------------------------------------------------

        Dim kp As Double
        ' Locals keep the ByRef inputs unchanged. EPSILON is set from Awall next.
        Dim FR As Double = MyFR, DELTA As Double = Asur, EPSILON As Double
        Dim DF As Double = DFR

        '*** EQUATION C.3

        'EQ(C.1) and (C.2)
        EPSILON = Math.PI / 2 - Awall

        'CONVERT TO PI
        If Not IsRad Then
            ' In degree mode, EPSILON is recomputed from RAD(Awall). In radian mode, it keeps the
            ' value computed above from Awall as given.
            FR = RAD(MyFR)
            DELTA = RAD(DELTA)
            DF = RAD(DF)
            EPSILON = Math.PI / 2 - RAD(Awall)
        End If

        'EQ(C.4)
        Dim n As Double = 1 / 2
        Dim ZETA, ETA As Double
        ' Unlike Lancellota_Kp, nothing clamps the angles here. The ArcCos argument stays within
        ' [-1, 1] only while |sin(DELTA)| <= sin(FR).
        ZETA = n * (ArcCos(-Math.Sin(DELTA) / Math.Sin(FR)) - FR - DELTA)

        'EQ(C.5)
        n = 1 / 2
        ' ETA subtracts DELTA, the surface angle. This is the only arithmetic difference from
        ' EC7_Kp_Orr, which subtracts DF.
        ETA = n * (ArcCos(Math.Sin(DF) / Math.Sin(FR)) - FR - DELTA)

        'EQ(C.3)
        kp = (1 + Math.Sin(FR) * Math.Sin(2 * ETA + FR)) / (1 - Math.Sin(FR) * Math.Sin(2 * ZETA + FR)) * Math.Exp(2 * (ZETA + DELTA - ETA - EPSILON) * Math.Tan(FR))
        ' The optional division by cos(DF) is applied after Eq (C.3). DF = 0 leaves kp unchanged.
        If Not GetToHorizontal Then kp = kp * (1 / Math.Cos(DF))

        EC7_Kp = kp
    End Function

    ''' <summary>
    ''' Same steps as EC7_Kp, except that ETA subtracts DF instead of DELTA. With DF = DELTA, both
    ''' functions return the same value.
    ''' </summary>
    Public Function EC7_Kp_Orr(ByRef MyFR As Double,
                            ByRef Asur As Double,
                            ByRef Awall As Double,
                            ByRef DFR As Double,
                            ByRef IsRad As Boolean,
                            ByRef GetToHorizontal As Boolean) As Double
        '_* M&S (2017) MULTIGEO: A COMPUTER PROGRAM FOR ESTIMATING EARTH PRESSRE IN MULTILAYERED SOIL(S)

        Dim kp As Double
        Dim FR As Double = MyFR, DELTA As Double = Asur, EPSILON As Double
        Dim DF As Double = DFR

        '*** EQUATION C.3

        'EQ(C.1) and (C.2)
        EPSILON = Math.PI / 2 - Awall

        'CONVERT TO PI
        If Not IsRad Then
            FR = RAD(MyFR)
            DELTA = RAD(DELTA)
            DF = RAD(DF)
            EPSILON = Math.PI / 2 - RAD(Awall)
        End If

        'EQ(C.4)
        Dim n As Double = 1 / 2
        Dim ZETA, ETA As Double
        ZETA = n * (ArcCos(-Math.Sin(DELTA) / Math.Sin(FR)) - FR - DELTA)

        'EQ(C.5)
        n = 1 / 2
        ' Because DF is subtracted here, ETA depends on the surface angle only through the
        ' exponent term of Eq (C.3).
        ETA = n * (ArcCos(Math.Sin(DF) / Math.Sin(FR)) - FR - DF)

        'EQ(C.3)
        kp = (1 + Math.Sin(FR) * Math.Sin(2 * ETA + FR)) / (1 - Math.Sin(FR) * Math.Sin(2 * ZETA + FR)) * Math.Exp(2 * (ZETA + DELTA - ETA - EPSILON) * Math.Tan(FR))
        If Not GetToHorizontal Then kp = kp * (1 / Math.Cos(DF))

        EC7_Kp_Orr = kp
    End Function
    ''' <summary>
    ''' Same arithmetic as the first EC7_Kp overload, plus a step-by-step record in MyXL. The record
    ''' follows this order: title, a1, a2, mt, mw, m1, horizontal kp, and then the inclined kp when
    ''' one is requested.
    ''' </summary>
    Public Function EC7_Kp(ByRef MyFR As Double,
                            ByRef Asur As Double,
                            ByRef Awall As Double,
                            ByRef DFR As Double,
                            ByRef IsRad As Boolean,
                            ByRef GetToHorizontal As Boolean,
                            ByRef MyXL As MOD_XmlResults.MyXML_Result) As Double

        '_* SEE EUROCODE 7: GEOTECHNICAL DESIGN (DS/EN 1997-1-2010) APPENDIX C
        '_* SEE JAPANESE ROAD ASSOCIATION 2015, pait II, chapter 3, sub-chapter 3.3.2.4; see JGS 1521-2003 APPENDIX 2-5.

        'INTRODUCTION OF ROUGH WALL ANGLE ALL OVER THE SYSTEM, EPSILON
        'LOGSPRIAL SOIL SLIP BOUNDARY AUTOMATICALLY INTRODUCED TO THIS EQUATION
        'EPSILON can be drived as in JGS 1521 appendix 2.5 OR BY ASKING EUROCODE 3 APPENDIX C1
        'EPSON value is drived zero at appendix c.1
        'FR is soil friction angle
        'Awall is soil-wall friction angle
        '--------------------------------------------------------------------------------------------------

        Dim kp As Double
        Dim FR As Double = MyFR, DELTA As Double = Asur, EPSILON As Double
        Dim DF As Double = DFR

        '*** EQUATION C.3

        'EQ(C.1) and (C.2)
        EPSILON = Math.PI / 2 - Awall

        'CONVERT TO PI
        If Not IsRad Then
            FR = RAD(MyFR)
            DELTA = RAD(DELTA)
            DF = RAD(DF)
            EPSILON = Math.PI / 2 - RAD(Awall)
        End If

        'EQ(C.4)
        Dim n As Double = 1 / 2
        Dim ZETA, ETA As Double
        ZETA = n * (ArcCos(-Math.Sin(DELTA) / Math.Sin(FR)) - FR - DELTA)

        'EQ(C.5)
        n = 1 / 2
        ' Like the overload without a record, this subtracts DELTA; the mw label logged below
        ' matches that.
        ETA = n * (ArcCos(Math.Sin(DF) / Math.Sin(FR)) - FR - DELTA)

        'EQ(C.3)
        kp = (1 + Math.Sin(FR) * Math.Sin(2 * ETA + FR)) / (1 - Math.Sin(FR) * Math.Sin(2 * ZETA + FR)) * Math.Exp(2 * (ZETA + DELTA - ETA - EPSILON) * Math.Tan(FR))

        '_* START XLM
        With MyXL
            ' All logging happens after kp is computed, so the record shows final values rather
            ' than intermediate ones.
            .Add_SimpleText("Kp calculation with EC7 analytical procedure, Appendix c")
        End With
        With MyXL
            .Add_TwoParameterFraction("a", "1", "-sin(" & GREEK_BETA & ")", "", "sin(" & GREEK_PHI & ")", "", Math.Round(-Math.Sin(DELTA) / Math.Sin(FR), 3), " ")
        End With
        With MyXL
            .Add_TwoParameterFraction("a", "2", "sin(" & GREEK_DELTA & ")", "", "sin(" & GREEK_PHI & ")", "", Math.Round(Math.Sin(DF) / Math.Sin(FR), 3), " ")
        End With
        With MyXL
            .Add_ThreeParameterMerge("m", "t", "0.5 arccos(a", "1", "", "", "", "-" & GREEK_PHI, "", "", "", "-" & GREEK_BETA & ")", "", "", "", Math.Round(ZETA, 3), " ")
        End With
        With MyXL
            .Add_ThreeParameterMerge("m", "w", "0.5 arccos(a", "2", "", "", "", GREEK_PHI, "", "", "", "-" & GREEK_BETA & ")", "", "", "", Math.Round(ETA, 3), " ")
        End With
        With MyXL
            ' m1 is the exponent term ZETA + DELTA - ETA - EPSILON. It and its four parts are
            ' logged in radians, rounded to 3 places.
            .Add_FourParameterAdd("m", "1", "m", "t", "", "+", GREEK_BETA, "", "", "-", "m", "w", "", "-", GREEK_THETA,
                                  "", "", Math.Round(ZETA, 3), Math.Round(DELTA, 3), Math.Round(ETA, 3), Math.Round(EPSILON, 3), Math.Round(ZETA + DELTA - ETA - EPSILON, 3), " (parameters in radians)")
        End With
        With MyXL
            ' This logs the coefficient before any inclined adjustment, which is why it is
            ' labelled as the normal direction.
            .Add_ParenthesesTwoParameterFractionMergeOneParameterPower("k", "P.h", "1 + sin(" & GREEK_PHI & ") sin(2 mw + " & GREEK_PHI & ")", "", "", "1 - sin(" & GREEK_PHI & ") sin(2 mt + " & GREEK_PHI & ")", "", "", "", "e", "", " 2 m1 tan(" & GREEK_PHI & ")", Math.Round(kp, 3), " normal direction.")
        End With

        If Not GetToHorizontal Then
            ' The division by cos(DF) happens after the horizontal value is logged, so the record
            ' shows both values.
            kp = kp * (1 / Math.Cos(DF))
            With MyXL
                .Add_FractionSimple("K", "p.inclined", "", "K", "p.h", "", "", "cos(" & GREEK_DELTA & ")", "", "", "", Math.Round(kp, 3), " at direction of wall friction")
            End With
        End If


        EC7_Kp = kp
    End Function

    ''' <summary>
    ''' Orr variant with a record: same log as EC7_Kp's XML overload, with ETA subtracting DF
    ''' instead of DELTA.
    ''' </summary>
    Public Function EC7_Kp_Orr(ByRef MyFR As Double,
                            ByRef Asur As Double,
                            ByRef Awall As Double,
                            ByRef DFR As Double,
                            ByRef IsRad As Boolean,
                            ByRef GetToHorizontal As Boolean,
                            ByRef MyXL As MOD_XmlResults.MyXML_Result) As Double
        '_* M&S (2017) MULTIGEO: A COMPUTER PROGRAM FOR ESTIMATING EARTH PRESSRE IN MULTILAYERED SOIL(S

        '_* SEE EUROCODE 7: GEOTECHNICAL DESIGN (DS/EN 1997-1-2010) APPENDIX C
        '_* SEE JGS 1521-2003 APPENDIX 2-5. (referred by 2nd page of JAPANES ROAD ASSOCIATION 2015)

        'INTRODUCTION OF ROUGH WALL ANGLE ALL OVER THE SYSTEM, EPSILON
        'LOGSPRIAL SOIL SLIP BOUNDARY AUTOMATICALLY INTRODUCED TO THIS EQUATION
        'EPSILON can be drived as in JGS 1521 appendix 2.5 OR BY ASKING EUROCODE 3 APPENDIX C1
        'EPSON value is drived zero at appendix c.1
        'FR is soil friction angle
        'Awall is soil-wall friction angle
        '--------------------------------------------------------------------------------------------------

        Dim kp As Double
        Dim FR As Double = MyFR, DELTA As Double = Asur, EPSILON As Double
        Dim DF As Double = DFR

        '*** EQUATION C.3

        'EQ(C.1) and (C.2)
        EPSILON = Math.PI / 2 - Awall

        'CONVERT TO PI
        If Not IsRad Then
            FR = RAD(MyFR)
            DELTA = RAD(DELTA)
            DF = RAD(DF)
            EPSILON = Math.PI / 2 - RAD(Awall)
        End If

        'EQ(C.4)
        Dim n As Double = 1 / 2
        Dim ZETA, ETA As Double
        ZETA = n * (ArcCos(-Math.Sin(DELTA) / Math.Sin(FR)) - FR - DELTA)

        'EQ(C.5)
        n = 1 / 2
        ' Subtracting DF here is what distinguishes the Orr result from EC7_Kp.
        ETA = n * (ArcCos(Math.Sin(DF) / Math.Sin(FR)) - FR - DF)

        'EQ(C.3)
        kp = (1 + Math.Sin(FR) * Math.Sin(2 * ETA + FR)) / (1 - Math.Sin(FR) * Math.Sin(2 * ZETA + FR)) * Math.Exp(2 * (ZETA + DELTA - ETA - EPSILON) * Math.Tan(FR))

        '_* START XLM
        With MyXL
            .Add_SimpleText("Kp calculation with EC7 modified by Orr 2017")
        End With
        With MyXL
            .Add_TwoParameterFraction("a", "1", "-sin(" & GREEK_BETA & ")", "", "sin(" & GREEK_PHI & ")", "", Math.Round(-Math.Sin(DELTA) / Math.Sin(FR), 3), " ")
        End With
        With MyXL
            .Add_TwoParameterFraction("a", "2", "sin(" & GREEK_DELTA & ")", "", "sin(" & GREEK_PHI & ")", "", Math.Round(Math.Sin(DF) / Math.Sin(FR), 3), " ")
        End With
        With MyXL
            .Add_ThreeParameterMerge("m", "t", "0.5 arccos(a", "1", "", "", "", "-" & GREEK_PHI, "", "", "", "-" & GREEK_BETA & ")", "", "", "", Math.Round(ZETA, 3), " ")
        End With
        With MyXL
            ' The mw label shows minus delta, matching the DF term used for ETA in this variant.
            .Add_ThreeParameterMerge("m", "w", "0.5 arccos(a", "2", "", "", "", GREEK_PHI, "", "", "", "-" & GREEK_DELTA & ")", "", "", "", Math.Round(ETA, 3), " ")
        End With
        With MyXL
            .Add_FourParameterAdd("m", "1", "m", "t", "", "+", GREEK_BETA, "", "", "-", "m", "w", "", "-", GREEK_THETA,
                                  "", "", Math.Round(ZETA, 3), Math.Round(DELTA, 3), Math.Round(ETA, 3), Math.Round(EPSILON, 3), Math.Round(ZETA + DELTA - ETA - EPSILON, 3), " (parameters in radians)")
        End With
        With MyXL
            .Add_ParenthesesTwoParameterFractionMergeOneParameterPower("k", "P.h", "1 + sin(" & GREEK_PHI & ") sin(2 mw + " & GREEK_PHI & ")", "", "", "1 - sin(" & GREEK_PHI & ") sin(2 mt + " & GREEK_PHI & ")", "", "", "", "e", "", " 2 m1 tan(" & GREEK_PHI & ")", Math.Round(kp, 3), " normal direction.")
        End With

        If Not GetToHorizontal Then
            kp = kp * (1 / Math.Cos(DF))
            With MyXL
                .Add_FractionSimple("K", "p.inclined", "", "K", "p.h", "", "", "cos(" & GREEK_DELTA & ")", "", "", "", Math.Round(kp, 3), " at direction of wall friction")
            End With
        End If

        EC7_Kp_Orr = kp
    End Function

    ''' <summary>
    ''' Builds a readable label for a Kp result. Example: METHOD "EC7", FR 30, DFR 20, Asur 35, Ax
    ''' 0.1, Ay 0 and IsHorizontal True give "EC7Kph(deg FR= 30, DFR= 20, Asur= 35, Ax= 0.1g)"
    ''' followed by the warning, because 35 exceeds 30.
    ''' </summary>
    Public Function GetKpString(ByRef METHOD As String,
                           ByRef FR As Double,
                           ByRef DFR As Double,
                           ByRef Asur As Double,
                           ByRef Ax As Double, ByRef Ay As Double,
                           ByRef IsHorizontal As Boolean) As String

        Dim GetKp As String
        Dim sax, say, Horizontal As String
        Try
            ' Horizontal, sax and say stay Nothing when their conditions fail. The & operator
            ' joins Nothing as an empty string, so those parts simply drop out.
            If IsHorizontal Then Horizontal = "h"

            If Not Ax = 0 Then sax = ", Ax= " & Math.Round(Ax, 3) & "g"
            If Not Ay = 0 Then say = ", Ay= " & Math.Round(Ay, 3) & "g"

            GetKp = METHOD & "Kp" & Horizontal & "(deg FR= " & Math.Round(FR, 3) & ", DFR= " & Math.Round(DFR, 3) & ", Asur= " & Math.Round(Asur, 3) & sax & say & ")"
            ' Both sides are rounded to 3 places first, so differences below 0.0005 do not trigger
            ' the warning. The sign of Asur is ignored.
            If Math.Round(Math.Abs(Asur), 3) > Math.Round(FR, 3) Then
                GetKp = GetKp & "(WARNING: SURFACE ANGLE EXCEEDS SOIL FRICTION. EQUATION MAY BE UNCONSERVATIVE)"
            End If

        Catch ex As Exception

        End Try
        ' If an exception occurs before GetKp is assigned, the function returns Nothing.
        Return GetKp

    End Function

    ''' <summary>
    ''' Same format and warning rule as GetKpString, with "Ka" in place of "Kp".
    ''' </summary>
    Public Function GetKaString(ByRef METHOD As String,
                            ByRef FR As Double,
                            ByRef DFR As Double,
                            ByRef Asur As Double,
                            ByRef Ax As Double, ByRef Ay As Double,
                            ByRef IsHorizontal As Boolean) As String

        Dim GetKa As String
        Dim sax, say, Horizontal As String
        Try
            If IsHorizontal Then Horizontal = "h"

            If Not Ax = 0 Then sax = ", Ax= " & Math.Round(Ax, 3) & "g"
            If Not Ay = 0 Then say = ", Ay= " & Math.Round(Ay, 3) & "g"

            GetKa = METHOD & "Ka" & Horizontal & "(deg FR= " & Math.Round(FR, 3) & ", DFR= " & Math.Round(DFR, 3) & ", Asur= " & Math.Round(Asur, 3) & sax & say & ")"
            If Math.Round(Math.Abs(Asur), 3) > Math.Round(FR, 3) Then
                GetKa = GetKa & "(WARNING: SURFACE ANGLE EXCEEDS SOIL FRICTION. EQUATION MAY BE UNCONSERVATIVE)"
            End If

        Catch ex As Exception

        End Try
        Return GetKa

    End Function

    ''' <summary>
    ''' Applies the single-soil overload to each list item. A Nothing list throws on Count, the
    ''' exception is caught, and no soil changes.
    ''' </summary>
    Public Sub ResetSoilsToRankine(ByRef SL As List(Of Soil))
        Try
            For i As Integer = 0 To SL.Count - 1
                ' The single-soil overload catches its own exceptions, so a failing item does not
                ' stop the loop.
                ResetSoilsToRankine(SL(i))
            Next
        Catch ex As Exception

        End Try

    End Sub

    Public Sub ResetSoilsToRankine(ByRef SL As Soil)
        ' Soils with SoilType 1 get peak coefficients from FRpeak and constant-volume ones from
        ' FRcv. Every other type uses FR, and its constant-volume values copy the peak ones. Each
        ' Rankine call passes False as its second argument.
        Try
            '**************Ka
            If Not SL.SoilType = 1 Then SL.KaP = MODsoils.Rankine_Ka(SL.FR, False) Else SL.KaP = MODsoils.Rankine_Ka(SL.FRpeak, False)
            ' For soils other than type 1, KaCV is copied from the just-set KaP. KaP must
            ' therefore be assigned first; the same order holds for KpP before KpCV.
            If Not SL.SoilType = 1 Then SL.KaCV = SL.KaP Else SL.KaCV = MODsoils.Rankine_Ka(SL.FRcv, False)

            '**************Kp
            If Not SL.SoilType = 1 Then SL.KpP = MODsoils.Rankine_Kp(SL.FR, False) Else SL.KpP = MODsoils.Rankine_Kp(SL.FRpeak, False)
            If Not SL.SoilType = 1 Then SL.KpCV = SL.KpP Else SL.KpCV = MODsoils.Rankine_Kp(SL.FRcv, False)

        Catch ex As Exception

        End Try
    End Sub

End Module
