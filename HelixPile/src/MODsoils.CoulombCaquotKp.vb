' Computes lateral earth pressure coefficients: a Coulomb active coefficient, several Coulomb
' passive coefficients that can include the Ax and Ay terms, a Caquot-Kerisel passive coefficient
' built from fitted polynomial corrections, and a passive coefficient in Lancellota_Kp. Each
' function converts its angles to one unit (radians on the Coulomb and Lancellota paths, degrees
' on the Caquot path). Each then clamps the surface angle to plus or minus the soil friction angle
' and the wall friction angle to at most the soil friction angle, and evaluates a closed-form
' expression. The overloads taking a MyXML_Result also write inputs and intermediates to that
' report object, so they need a usable report. Kp_CaquotKerisel takes its baseline from the
' non-reporting Coulomb_Kp and, for sloping surfaces, a multiplier from
' Caquot_KpCorrectForBetaSurface.
Partial Module MODsoils

#Region "Kp"


    ''' <summary>
    ''' Returns the Coulomb active coefficient, where Bwall = 90 degrees gives sin(Bwall) = 1.
    ''' Angles are degrees unless IsRad is True, and they are ByVal, so conversions and clamps stay
    ''' local. Example in degrees with Bwall 90, FR 30, DFR 0, aSUR 0: sin²(120)/(1 +
    ''' sqrt(sin30·sin30))² = 0.75/2.25 = 0.333.
    ''' </summary>
    Function Coulomb_Ka(FR As Double,
                                   Bwall As Double,
                                   aSUR As Double,
                                   DFR As Double,
                                     IsRad As Boolean,
                                    ToHorizontalB As Boolean,
                                     ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
        ' From here on all four angles are radians; the report lines below convert back to degrees
        ' only for display.
        If IsRad = False Then
            FR = FR * (Math.PI / 180)
            DFR = DFR * (Math.PI / 180)
            Bwall = Bwall * (Math.PI / 180)

            aSUR = aSUR * (Math.PI / 180)
        End If

        With MyXML
            .Add_SimpleText("Calculate Ka according to Coulomb, with")
            .Add_SimpleEqual("Wall inclination " & GREEK_BETA, "", Math.Round(Bwall * 180 / Math.PI, 3), "deg")
            .Add_SimpleEqual("Friction angle of soil " & GREEK_PHI, "", Math.Round(FR * 180 / Math.PI, 3), "deg")
            .Add_SimpleEqual("Wall friction angle " & GREEK_DELTA, "", Math.Round(DFR * 180 / Math.PI, 3), "deg")
            .Add_SimpleEqual("Surface angle " & GREEK_ALPHA, "", Math.Round(aSUR * 180 / Math.PI, 3), "deg")
            ' The inputs are reported before clamping. The surface angle is then limited to
            ' -FR..FR so that Sin(FR - aSUR) under the root cannot go negative; e.g. FR 30° and
            ' aSUR 40° becomes 30°, which makes the root term zero.
            If aSUR < 0 Then
                aSUR = Math.Max(aSUR, -FR)
                .Add_SimpleEqual("Surface angle " & GREEK_ALPHA, "", Math.Round(aSUR * 180 / Math.PI, 3), "deg, limited by - friction angle.")
            Else
                aSUR = Math.Min(aSUR, FR)
                .Add_SimpleEqual("Surface angle " & GREEK_ALPHA, "", Math.Round(aSUR * 180 / Math.PI, 3), "deg, limited by + friction angle.")
            End If

        End With

        ' The wall friction is clamped only after it has been reported, so the report shows the
        ' unclamped DFR while the formula uses at most FR.
        DFR = Math.Min(DFR, FR)
        Coulomb_Ka = (Math.Sin(Bwall + FR) ^ 2) / (Math.Sin(Bwall) ^ 2 * (Math.Sin(Bwall - DFR)) * (1 + Math.Sqrt(Math.Sin(FR + DFR) * Math.Sin(FR - aSUR) / (Math.Sin(Bwall - DFR) * Math.Sin(Bwall + aSUR)))) ^ 2)

        ' Formula pieces for Add_FractionGeneric, passed as four parallel arrays for each part;
        ' unset entries stay Nothing. Strings such as "2" and "0.5" sit in the slot of the term
        ' they raise (square, square root).
        Dim TABNUMERATOR(0 To 1) As String
        Dim TABNUMDEN(0 To 1) As String
        Dim TABDENOMERATOR(0 To 1) As String
        Dim TABDENOMDEN(0 To 1) As String

        Dim TABNUMA(0 To 3) As String
        Dim TABNUMAden(0 To 3) As String
        Dim TABDENA(0 To 3) As String
        Dim TABdenden(0 To 3) As String

        TABNUMDEN(0) = "sin(" & GREEK_BETA & " + " & GREEK_PHI & ")"
        TABNUMDEN(1) = TABNUMDEN(0)
        TABNUMAden(0) = "[Sin(" & GREEK_BETA & ")]"
        TABdenden(0) = "2"

        TABNUMAden(1) = "sin(" & GREEK_BETA & " - " & GREEK_DELTA & ") [1 + "
        TABNUMAden(2) = "[sin(" & GREEK_PHI & " + " & GREEK_DELTA & ") sin(" & GREEK_PHI & " - " & GREEK_ALPHA & ")/sin(" & GREEK_BETA & " - " & GREEK_DELTA & ") sin(" & GREEK_BETA & "+" & GREEK_ALPHA & ")]"
        TABdenden(2) = "0.5"
        TABNUMAden(3) = "]"
        TABdenden(3) = "2"

        With MyXML

            ' The fraction is logged with the coefficient before any horizontal projection.
            .Add_FractionGeneric("Coulomb K", "a", TABNUMERATOR, TABNUMDEN, TABDENOMERATOR, TABDENOMDEN, TABNUMA, TABNUMAden, TABDENA, TABdenden, Math.Round(Coulomb_Ka, 3), " Ref. DAS pg. 288")

            ' The horizontal projection multiplies by sin(Bwall - DFR); with Bwall 90° and DFR 20°
            ' the factor is sin 70° ≈ 0.940.
            If ToHorizontalB = True Then
                Coulomb_Ka = Coulomb_Ka * Math.Sin(Bwall - DFR)
                .Add_TwoParameterMultiply("K", "a.h", "K", "a.coulomb", "sin(" & GREEK_BETA & " - " & GREEK_DELTA & ")", "", Math.Round(Coulomb_Ka, 3), " in horizontal direction.")
            End If
        End With
    End Function
    ''' <summary>
    ''' Updated 20170609
    ''' Originaly created to hef Shear Force on pile.
    ''' </summary>
    ''' <param name="MyFR"></param>
    ''' <param name="Asur"></param>
    ''' <param name="Awall"></param>
    ''' <param name="DFR"></param>
    ''' <param name="IsRad"></param>
    ''' <param name="GetToHorizontal"></param>
    ''' <param name="Ax"></param>
    ''' <param name="Ay"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Coulomb_Kp(ByRef MyFR As Double,
                        ByRef Asur As Double,
                        ByRef Awall As Double,
                        ByRef DFR As Double,
                                         ByRef IsRad As Boolean,
                                         ByRef GetToHorizontal As Boolean, ByRef Ax As Double, ByRef Ay As Double) As Double
        '
        Dim Fr As Double = MyFR
        ' Inputs are copied into locals and the ByRef arguments are never written back, so callers
        ' such as Kp_CaquotKerisel can pass literals.
        Dim a As Double = Asur
        Dim Bwall As Double
        Dim d As Double = DFR
        Dim Beq As Double
        ' Beq is the angle whose tangent is |Ax/(1 - Ay)|; with Ax = Ay = 0 it is 0 and the
        ' expression reduces to the static Coulomb form. With Ay = 1 the Double division yields
        ' infinity (Beq = pi/2), or NaN when Ax is also 0.
        Try
            Beq = Math.Atan(Math.Abs(Ax / (1 - Ay)))
        Catch ex As Exception
            Beq = 0
        End Try
        ' The formula's wall angle is Bwall = 90° - Awall, so Awall 90° gives Bwall 0 and
        ' cos(Bwall) = 1. The degree branch overwrites this line and converts Awall first.
        Bwall = Math.PI / 2 - Awall
        If IsRad = False Then
            Bwall = Math.PI / 2 - (Awall * Math.PI / 180)
            Fr = Fr * (Math.PI / 180)
            a = a * (Math.PI / 180)
            d = d * (Math.PI / 180)
        End If
        ' Surface angle is held within -Fr..Fr and wall friction at most Fr, both in radians by
        ' now.
        If a < 0 Then
            a = Math.Max(a, -Fr)
        Else
            a = Math.Min(a, Fr)
        End If
        d = Math.Min(d, Fr)

        ' Example in degrees with Awall 90, Fr 30, a = d = Ax = Ay = 0: cos²30/(1·1·1·(1 -
        ' sqrt(sin30·sin30))²) = 0.75/0.25 = 3.0.
        Dim Kp As Double = Math.Cos(Bwall + Fr - Beq) ^ 2 / (((Math.Cos(Bwall)) ^ 2) * (Math.Cos(Beq)) ^ 2 * Math.Cos(d - Bwall + Beq) * (1 - Math.Sqrt(Math.Sin(Fr + d) * Math.Sin((Fr + a) - Beq) / (Math.Cos(d - Bwall + Beq) * Math.Cos(a - Bwall)))) ^ 2)

        ' A negative value under the square root makes Kp NaN; Kp then becomes 1 before the Ay and
        ' horizontal factors are applied.
        If Double.IsNaN(Kp) Then Kp = 1
        ' A nonzero Ay scales the result by (1 - Ay); e.g. Ay 0.1 turns 3.0 into 2.7.
        If Not Ay = 0 Then
            Kp *= (1 - Ay)
        End If
        ' The horizontal component multiplies by cos(d - Bwall); with d 20° and Bwall 0 the factor
        ' is cos 20° ≈ 0.940.
        If GetToHorizontal = True Then
            Kp = Kp * Math.Cos((-Bwall) + d)
        End If
        Return Kp
    End Function
    ''' <summary>
    ''' Originaly created to Shear Force on pile.
    ''' </summary>
    ''' <param name="MyFR"></param>
    ''' <param name="Asur"></param>
    ''' <param name="Awall"></param>
    ''' <param name="DFR"></param>
    ''' <param name="IsRad"></param>
    ''' <param name="GetToHorizontal"></param>
    ''' <param name="Ax"></param>
    ''' <param name="Ay"></param>
    ''' <param name="MyXML"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Coulomb_Kp(ByRef MyFR As Double,
                        ByRef Asur As Double,
                        ByRef Awall As Double,
                        ByRef DFR As Double,
                                         ByRef IsRad As Boolean,
                                         ByRef GetToHorizontal As Boolean,
                        ByRef Ax As Double, ByRef Ay As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
        '
        Dim Fr As Double = MyFR
        ' Follows the steps of the first Coulomb_Kp overload while writing Beq, the wall angle,
        ' the formula, m and the horizontal factor to MyXML.
        Dim a As Double = Asur
        Dim Bwall As Double
        Dim d As Double = DFR
        Dim Beq As Double
        Try
            Beq = Math.Atan(Math.Abs(Ax / (1 - Ay)))
            ' Beq is logged inside the Try, so an exception from the report call also resets Beq
            ' to 0.
            With MyXML
                .Add_OneParameterMergeTwoParameterFraction(GREEK_BETA, "eq", "atan ", "", "", GREEK_ALPHA, "x", "1 - " & GREEK_ALPHA, "y", Math.Round(Beq * 180 / Math.PI, 2), " deg.")
            End With
        Catch ex As Exception
            Beq = 0
        End Try

        Bwall = Math.PI / 2 - Awall
        If IsRad = False Then
            Bwall = Math.PI / 2 - (Awall * Math.PI / 180)
            Fr = Fr * (Math.PI / 180)
            a = a * (Math.PI / 180)
            d = d * (Math.PI / 180)
        End If
        If a < 0 Then
            a = Math.Max(a, -Fr)
        Else
            a = Math.Min(a, Fr)
        End If
        d = Math.Min(d, Fr)

        With MyXML
            ' The reported wall angle θ is Bwall, i.e. 90° minus the Awall argument, not Awall
            ' itself.
            .Add_SimpleEqual("Wall angle " & GREEK_THETA, "", Math.Round(Bwall * 180 / Math.PI, 3), " deg.")
        End With

        Dim Kp As Double = Math.Cos(Bwall + Fr - Beq) ^ 2 / (((Math.Cos(Bwall)) ^ 2) * Math.Cos(Beq) * Math.Cos(d - Bwall + Beq) * (1 - Math.Sqrt(Math.Sin(Fr + d) * Math.Sin((Fr + a) - Beq) / (Math.Cos(d - Bwall + Beq) * Math.Cos(a - Bwall)))) ^ 2)

        ' The NaN fallback and the (1 - Ay) factor are applied before the fraction is logged, so
        ' the logged value already includes them.
        If Double.IsNaN(Kp) Then Kp = 1
        If Not Ay = 0 Then
            Kp *= (1 - Ay)
        End If

        ' Display strings for the logged fraction. Index slots pair text pieces with the strings
        ' placed beside them, such as "2" for squares, "eq" after β and "0.5" for the root of m.
        Dim TABNUMERATOR(0 To 3) As String
        Dim TABNUMDEN(0 To 3) As String
        Dim TABDENOMERATOR(0 To 3) As String
        Dim TABDENOMDEN(0 To 3) As String

        Dim TABNUMA(0 To 5) As String
        Dim TABNUMAden(0 To 5) As String
        Dim TABDENA(0 To 5) As String
        Dim TABdenden(0 To 5) As String

        TABNUMDEN(0) = "cos"
        TABDENOMDEN(0) = "2"
        TABNUMDEN(1) = "(" & GREEK_PHI & " + " & GREEK_THETA & " - " & GREEK_BETA & "eq) (1 - "
        TABNUMDEN(2) = GREEK_ALPHA
        TABDENOMERATOR(2) = "y"
        TABNUMDEN(3) = ")"
        TABNUMAden(0) = "cos"
        TABdenden(0) = "2"
        TABNUMAden(1) = "(" & GREEK_THETA & ")"
        TABNUMAden(2) = "cos"
        TABdenden(2) = ""
        TABNUMAden(3) = "(" & GREEK_BETA
        TABDENA(3) = "eq"
        TABNUMAden(4) = ") cos(" & GREEK_DELTA & " - " & GREEK_THETA & " + " & GREEK_BETA & "eq) [1 - m"
        TABdenden(4) = "0.5"
        TABNUMAden(5) = "]"
        TABdenden(5) = "2"

        With MyXML
            .Add_FractionGeneric("Coulomb K", "p", TABNUMERATOR, TABNUMDEN, TABDENOMERATOR, TABDENOMDEN, TABNUMA, TABNUMAden, TABDENA, TABdenden, Math.Round(Kp, 3), " in wall friction direction")
        End With

        ' m is the ratio under the square root in the Kp expression, recomputed from the clamped
        ' angles so the report's [1 - m^0.5]² term has a value; it does not feed back into Kp.
        Dim m As Double  'coefficient of Curvature of the rupture line.
        Dim BetaWEIGHTMINUSPhiSoil As Double = (Fr + a - Beq)
        Dim Numerator As Double = Math.Sin(Fr + d) * Math.Sin(BetaWEIGHTMINUSPhiSoil)
        Dim Denom As Double = Math.Cos(d - Bwall + Beq) * Math.Cos(a - Bwall)
        m = Numerator / Denom


        With MyXML
            .Add_TwoParameterFraction("where m", "", "sin(" & GREEK_DELTA & " + " & GREEK_PHI & ") sin(" & GREEK_PHI & " + " & GREEK_ALPHA & " - " & GREEK_BETA & "eq)", "", "cos(" & GREEK_ALPHA & " - " & GREEK_BETA & "eq) cos(" & GREEK_ALPHA & " - " & GREEK_THETA & ")", "", Math.Round(m, 4), " ")


            ' The horizontal factor is applied after m is logged, so only this last report line
            ' shows the projected value.
            If GetToHorizontal = True Then
                Kp *= Math.Cos((-Bwall) + d)
                .Add_TwoParameterMultiply("Coulomb horizontal K", "p.h", "cos(" & GREEK_DELTA & " - " & GREEK_THETA & ")", "", "K", "p.Coulomb", Math.Round(Kp, 3), " ")
            End If
        End With
        Return Kp
    End Function
    ''' <summary>
    '''  Coulomb Kp ... fixed. Original generate axulary DivByzero error. 
    ''' </summary>
    ''' <param name="MyFR"></param>
    ''' <param name="Asur"></param>
    ''' <param name="Awall"></param>
    ''' <param name="DFR"></param>
    ''' <param name="IsRad"></param>
    ''' <param name="GetToHorizontal"></param>
    ''' <param name="Ax"></param>
    ''' <param name="Ay"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Coulomb_Kp_DAS(ByRef MyFR As Double,
                        ByRef Asur As Double,
                        ByRef Awall As Double,
                        ByRef DFR As Double,
                                         ByRef IsRad As Boolean,
                                         ByRef GetToHorizontal As Boolean, ByRef Ax As Double, ByRef Ay As Double) As Double
        '
        Dim Fr As Double = MyFR
        ' Locals keep the ByRef inputs unchanged; all further work happens on Fr, a, d and Bwall.
        Dim a As Double = Asur
        Dim Bwall As Double
        Dim d As Double = DFR
        Dim Beq As Double
        ' With Ax = Ay = 0, Beq = 0 and the result matches the static passive value, e.g. 3.0 for
        ' Fr 30°, a vertical wall (Awall 90) and no wall friction.
        Try    'VBdivByzero when Ax > Ay fixed!
            Beq = Math.Atan(Math.Abs(Ax / (1 - Ay)))
        Catch ex As Exception
            Beq = 0
        End Try

        Bwall = Math.PI / 2 - Awall
        If IsRad = False Then
            Bwall = Math.PI / 2 - (Awall * Math.PI / 180)
            Fr = Fr * (Math.PI / 180)
            a = a * (Math.PI / 180)
            d = d * (Math.PI / 180)
        End If
        If a < 0 Then
            a = Math.Max(a, -Fr)
        Else
            a = Math.Min(a, Fr)
        End If
        d = Math.Min(d, Fr)


        ' Here cos(Beq) enters the denominator squared.
        Dim Kp As Double = Math.Cos(Bwall + Fr - Beq) ^ 2 / (((Math.Cos(Bwall)) ^ 2) * (Math.Cos(Beq)) ^ 2 * Math.Cos(d - Bwall + Beq) * (1 - Math.Sqrt(Math.Sin(Fr + d) * Math.Sin((Fr + a) - Beq) / (Math.Cos(d - Bwall + Beq) * Math.Cos(a - Bwall)))) ^ 2)

        ' A NaN from a negative root argument is replaced by 1, so the caller never receives NaN
        ' from this branch.
        If Double.IsNaN(Kp) Then Kp = 1

        ' Applied after the NaN fallback: a NaN case with Ay 0.2 returns 0.8 rather than 1.
        If Not Ay = 0 Then
            Kp *= (1 - Ay)
        End If

        ' Returns the horizontal part via cos(d - Bwall) only when requested; otherwise the value
        ' is along the wall friction direction.
        If GetToHorizontal = True Then
            Kp = Kp * Math.Cos((-Bwall) + d)
        End If
        Return Kp
    End Function
    ''' <summary>
    '''  Coulomb Kp according to DAS
    ''' </summary>
    ''' <param name="MyFR"></param>
    ''' <param name="Asur"></param>
    ''' <param name="Awall"></param>
    ''' <param name="DFR"></param>
    ''' <param name="IsRad"></param>
    ''' <param name="GetToHorizontal"></param>
    ''' <param name="Ax"></param>
    ''' <param name="Ay"></param>
    ''' <param name="MyXML"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Coulomb_Kp_DAS3(ByRef MyFR As Double,
                        ByRef Asur As Double,
                        ByRef Awall As Double,
                        ByRef DFR As Double,
                                         ByRef IsRad As Boolean,
                                         ByRef GetToHorizontal As Boolean,
                        ByRef Ax As Double, ByRef Ay As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
        '
        Dim Fr As Double = MyFR
        ' Reporting counterpart of Coulomb_Kp_DAS. Angles follow IsRad, and MyXML receives each
        ' step in the same order as the Coulomb_Kp report overload.
        Dim a As Double = Asur
        Dim Bwall As Double
        Dim d As Double = DFR
        Dim Beq As Double
        Try    'VBdivByzero when Ax > Ay fixed!
            ' If the division or the report call throws, Beq falls back to 0 and the static form
            ' is used.
            Beq = Math.Atan(Math.Abs(Ax / (1 - Ay)))
            With MyXML
                .Add_OneParameterMergeTwoParameterFraction(GREEK_BETA, "eq", "atan ", "", "", GREEK_ALPHA, "x", "1 - " & GREEK_ALPHA, "y", Math.Round(Beq * 180 / Math.PI, 2), " deg.")
            End With
        Catch ex As Exception
            Beq = 0
        End Try

        Bwall = Math.PI / 2 - Awall
        If IsRad = False Then
            Bwall = Math.PI / 2 - (Awall * Math.PI / 180)
            Fr = Fr * (Math.PI / 180)
            a = a * (Math.PI / 180)
            d = d * (Math.PI / 180)
        End If
        If a < 0 Then
            a = Math.Max(a, -Fr)
        Else
            a = Math.Min(a, Fr)
        End If
        d = Math.Min(d, Fr)


        ' The wall angle is logged after the unit conversion and clamps, as θ in degrees.
        With MyXML
            .Add_SimpleEqual("Wall angle " & GREEK_THETA, "", Math.Round(Bwall * 180 / Math.PI, 3), " deg.")
        End With
        ' Same structure as the line in Coulomb_Kp_DAS, including the squared cos(Beq); the NaN
        ' and Ay steps follow in the same order.
        Dim Kp As Double = Math.Cos(Bwall + Fr - Beq) ^ 2 / (((Math.Cos(Bwall)) ^ 2) * (Math.Cos(Beq)) ^ 2 * Math.Cos(d - Bwall + Beq) * (1 - Math.Sqrt(Math.Sin(Fr + d) * Math.Sin((Fr + a) - Beq) / (Math.Cos(d - Bwall + Beq) * Math.Cos(a - Bwall)))) ^ 2)

        If Double.IsNaN(Kp) Then Kp = 1

        If Not Ay = 0 Then
            Kp *= (1 - Ay)
        End If

        ' Four arrays each describe the numerator and denominator of the logged fraction; index
        ' slots that are never set stay Nothing.
        Dim TABNUMERATOR(0 To 3) As String
        Dim TABNUMDEN(0 To 3) As String
        Dim TABDENOMERATOR(0 To 3) As String
        Dim TABDENOMDEN(0 To 3) As String

        Dim TABNUMA(0 To 5) As String
        Dim TABNUMAden(0 To 5) As String
        Dim TABDENA(0 To 5) As String
        Dim TABdenden(0 To 5) As String

        TABNUMDEN(0) = "cos"
        TABDENOMDEN(0) = "2"
        TABNUMDEN(1) = "(" & GREEK_PHI & " + " & GREEK_THETA & " - " & GREEK_BETA & "eq) (1 - "
        TABNUMDEN(2) = GREEK_ALPHA
        TABDENOMERATOR(2) = "y"
        TABNUMDEN(3) = ")"
        TABNUMAden(0) = "cos"
        TABdenden(0) = "2"
        TABNUMAden(1) = "(" & GREEK_THETA & ")"
        TABNUMAden(2) = "cos"
        TABdenden(2) = "2"
        TABNUMAden(3) = "(" & GREEK_BETA
        TABDENA(3) = "eq"
        TABNUMAden(4) = ") cos(" & GREEK_DELTA & " - " & GREEK_THETA & " + " & GREEK_BETA & "eq) [1 - m"
        TABdenden(4) = "0.5"
        TABNUMAden(5) = "]"
        TABdenden(5) = "2"

        With MyXML
            .Add_FractionGeneric("Coulomb K", "p", TABNUMERATOR, TABNUMDEN, TABDENOMERATOR, TABDENOMDEN, TABNUMA, TABNUMAden, TABDENA, TABdenden, Math.Round(Kp, 3), " in wall friction direction")
        End With

        ' m reuses the clamped a, d, Fr and Beq, so it shows the same quantity that sits under the
        ' root in Kp.
        Dim m As Double  'coefficient of Curvature of the rupture line.
        Dim BetaWEIGHTMINUSPhiSoil As Double = (Fr + a - Beq)
        Dim Numerator As Double = Math.Sin(Fr + d) * Math.Sin(BetaWEIGHTMINUSPhiSoil)
        Dim Denom As Double = Math.Cos(d - Bwall + Beq) * Math.Cos(a - Bwall)
        m = Numerator / Denom
        With MyXML
            .Add_TwoParameterFraction("where m", "", "sin(" & GREEK_DELTA & " + " & GREEK_PHI & ") sin(" & GREEK_PHI & " + " & GREEK_ALPHA & " - " & GREEK_BETA & "eq)", "", "cos(" & GREEK_ALPHA & " - " & GREEK_BETA & "eq) cos(" & GREEK_ALPHA & " - " & GREEK_THETA & ")", "", Math.Round(m, 4), " ")


            ' The projection is the last change to Kp, so the returned value equals the last
            ' logged value when GetToHorizontal is True.
            If GetToHorizontal = True Then
                Kp = Kp * Math.Cos((-Bwall) + d)
                .Add_TwoParameterMultiply("Coulomb horizontal K", "p.h", "cos(" & GREEK_DELTA & " - " & GREEK_THETA & ")", "", "K", "p.Coulomb", Math.Round(Kp, 3), " ")
            End If
        End With
        Return Kp
    End Function


    ''' <summary>
    ''' Forwards its arguments unchanged to Kp_CaquotKerisel; beta is the surface angle and the
    ''' units follow IsRad.
    ''' </summary>
    Function Caquot_Kp(ByRef Fr As Double, ByRef d As Double, beta As Double, IsRad As Boolean, ByRef GetToHorizontalB As Boolean) As Double
        Return Kp_CaquotKerisel(Fr, d, beta, IsRad, GetToHorizontalB)

    End Function
    ''' <summary>
    ''' Correction of Caquot Kp/Ka value for Beta (surcharge) using Tabular values. from 1st to 6th degree.
    ''' Goodness of fit equals to R2(Beta = -1:30)=1. Required B and FR in Radians.
    ''' </summary>
    ''' <param name="FR">Ka in Radians</param>
    ''' <param name="Bsurface">beta of Surface slope in Radians>Max= Fr</param>
    ''' <returns>correction factor</returns>
    ''' <remarks>20140926</remarks>
    Function Caquot_KpCorrectForBetaSurface(ByRef FR As Double, ByRef Bsurface As Double, IsRad As Boolean) As Double
        ' Returns a multiplier for a sloping surface. Six coefficients and a constant are each a
        ' sixth-degree polynomial in the friction angle in degrees, and the result is a
        ' sixth-degree polynomial in the ratio of slope to friction angle. So the same slope gives
        ' different factors for different friction angles.
        Dim FR_Rad As Double
        Dim FR_DEG As Double
        Dim Bwall_Rad As Double
        FR_Rad = FR
        FR_DEG = FR
        Bwall_Rad = Bsurface


        ' Whatever unit comes in, FR_DEG ends in degrees and FR_Rad/Bwall_Rad end in radians; with
        ' IsRad False, FR is already degrees.
        Select Case IsRad
            Case True
                FR_DEG = FR * (180 / Math.PI)
            Case Else
                Bwall_Rad = Bsurface * Math.PI / 180
                FR_Rad = FR * Math.PI / 180
        End Select

        ' The sign test uses Bsurface as passed. For positive FR the clamp keeps the slope within
        ' -FR..FR, so the ratio below stays between -1 and 1; a zero Bsurface leaves Bwall_Rad at
        ' 0.
        Select Case Bsurface
            Case Is > 0
                Bwall_Rad = Math.Min(FR_Rad, Bwall_Rad)
            Case Is < 0
                Bwall_Rad = Math.Max(Bwall_Rad, -FR_Rad)
        End Select

        Dim Bsur As Double

        Dim ANGLE As Double

        Dim FrFit As Double

        Dim A, B, C, D, E, F As Double
        FrFit = FR_DEG
        ' For positive FR the polynomial variable is the clamped ratio, e.g. a 15° slope with 30°
        ' friction gives 0.5. A zero or negative FR uses Atan of the radian slope instead, which
        ' avoids dividing by FR_Rad.
        If FR > 0 Then
            Bsur = Bwall_Rad / FR_Rad
        Else
            Bsur = Math.Atan(Bwall_Rad)
        End If
        A = 0.00000000004541 * FrFit ^ 6 - 0.00000008600316 * FrFit ^ 5 + (0.00001172420977 * FrFit ^ 4) - (0.00066912684305 * FrFit ^ 3) + (0.01835887300003 * FrFit ^ 2) - (0.23552460330458 * FrFit) + 1.30259789749584
        B = 0.00000000327909 * FrFit ^ 6 - 0.00000044133282 * FrFit ^ 5 + (0.00001965440054 * FrFit ^ 4) - (0.00026442513222 * FrFit ^ 3) - (0.00286328067879 * FrFit ^ 2) + (0.08524287035693 * FrFit) - 0.64563946762888
        C = 0.00000000020649 * FrFit ^ 6 + 0.00000009203991 * FrFit ^ 5 - (0.00001549333758 * FrFit ^ 4) + (0.00094818316932 * FrFit ^ 3) - (0.02722169505764 * FrFit ^ 2) + (0.36854907502548 * FrFit) - 2.01042415021932
        D = -0.00000000602948 * FrFit ^ 6 + 0.00000080719858 * FrFit ^ 5 - (0.00003495266605 * FrFit ^ 4) + (0.00045257211529 * FrFit ^ 3) + (0.00484550567036 * FrFit ^ 2) - (0.14464707446248 * FrFit) + 1.00601955646536
        E = -0.00000000412923 * FrFit ^ 6 + 0.00000057654282 * FrFit ^ 5 - (0.00002836033375 * FrFit ^ 4) + (0.00058225443163 * FrFit ^ 3) - (0.00263504889796 * FrFit ^ 2) - (0.05774409184039 * FrFit) + 0.42958261322385
        F = -0.00000000024871 * FrFit ^ 6 + 0.00000002099645 * FrFit ^ 5 + 0.0000000442638 * FrFit ^ 4 - (0.00004451044562 * FrFit ^ 3) + (0.00207032595232 * FrFit ^ 2) - (0.00641872254348 * FrFit) + 0.08307030416303
        ANGLE = 0.0000000002595 * FrFit ^ 6 - 0.00000004610119 * FrFit ^ 5 + 0.00000302215523 * FrFit ^ 4 - 0.00008951493514 * FrFit ^ 3 + (0.00114220335299 * FrFit ^ 2) - (0.00368971839732 * FrFit) + 0.98108639258786
        ' FrFit is reused: after the coefficients are built from the friction angle it holds the
        ' slope ratio, and at ratio 0 the result is just the ANGLE term.
        FrFit = Bsur
        Return A * FrFit ^ 6 + B * FrFit ^ 5 + C * FrFit ^ 4 + D * FrFit ^ 3 + E * FrFit ^ 2 + F * FrFit + ANGLE
    End Function

    ''' <summary>
    ''' Caquot-Kerisel (1948).. Coef Passive y correctos
    ''' </summary>
    ''' <param name="x">fr friction angle soil in degrees</param>
    ''' <param name="d">d friction angle wall in degrees</param>
    ''' <param name="b">angle of surface to horizontal</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Kp_CaquotKerisel(x As Double, d As Double, b As Double, IsRAD As Boolean, ByRef GetToHorizontalB As Boolean) As Double
        ' Works in degrees: radian inputs are converted first, and the Coulomb baseline is always
        ' requested with IsRad False.
        Dim Kp As Double
        ' Friction angles from 0 up to below this value in degrees come from Kp_ButteeTable
        ' instead of the polynomial fit.
        Dim XcriticoIntervaloApproximoCaprice As Double = 10
        If IsRAD = True Then
            x = x * 180 / Math.PI
            b = b * 180 / Math.PI
            d = d * 180 / Math.PI
        End If

        ' With no wall friction the result is the Coulomb passive value for Awall 90 (Bwall 0), a
        ' flat surface and no Ax/Ay, e.g. 3.0 for x = 30. The slope then enters only through the
        ' beta correction below.
        If d = 0 Then
            Kp = Coulomb_Kp(x, 0, 90, 0, False, False, 0, 0)

        Else
            ' Clamps use degrees here: wall friction at most x, surface angle within -x..x.
            d = Math.Min(d, x)

            If b < 0 Then
                b = Math.Max(b, -x)
            Else
                b = Math.Min(b, x)
            End If
            Dim AA, Bb, Cc, Dd, Ee, CoefKESAR As Double
            ' The fit uses the ratio of wall to soil friction, e.g. d 20 and x 30 give 0.667. The
            ' baseline Kp is still the zero-wall-friction Coulomb value, which CoefKESAR then
            ' scales.
            Dim DIVISIONPARCIAL As Double = d / x
            Kp = Coulomb_Kp(x, 0, 90, 0, False, False, 0, 0)

            If DIVISIONPARCIAL >= 0 Then
                ' For x in [0, 10) the table value jumps to Final, so neither CoefKESAR nor the
                ' beta correction is applied, only the horizontal factor.
                If x >= 0 And x < XcriticoIntervaloApproximoCaprice Then
                    Kp = Kp_ButteeTable(b, d, x, False, False) ' It Gives the correct 
                    GoTo Final
                Else
                    'Capricho personal: los coeficientes se mantienen para ciertos intervalos

                    AA = -0.0000015382 * DIVISIONPARCIAL ^ 4 + (0.0000081871 * DIVISIONPARCIAL ^ 3) + (0.0000003963 * DIVISIONPARCIAL ^ 2) + (0.0000006167 * DIVISIONPARCIAL) - 0.0000000743
                    Bb = 0.0003593689 * DIVISIONPARCIAL ^ 4 - 0.0010542323 * DIVISIONPARCIAL ^ 3 + (0.0001767172 * DIVISIONPARCIAL ^ 2) - (0.0000729831 * DIVISIONPARCIAL) + 0.0000093026
                    Cc = -0.0172618319 * DIVISIONPARCIAL ^ 4 + (0.0422789695 * DIVISIONPARCIAL ^ 3) - (0.0105393332 * DIVISIONPARCIAL ^ 2) + (0.0038295457 * DIVISIONPARCIAL) - 0.0003798247
                    Dd = 0.2663709673 * DIVISIONPARCIAL ^ 4 - 0.6128676471 * DIVISIONPARCIAL ^ 3 + (0.1679924879 * DIVISIONPARCIAL ^ 2) - (0.0353455285 * DIVISIONPARCIAL) + 0.0059899845
                    Ee = -1.7435939015 * DIVISIONPARCIAL ^ 4 + (3.5965396573 * DIVISIONPARCIAL ^ 3) - (1.1721894842 * DIVISIONPARCIAL ^ 2) + (0.2931687971 * DIVISIONPARCIAL) + 0.9667260496
                    CoefKESAR = AA * x ^ 4 + Bb * x ^ 3 + Cc * x ^ 2 + Dd * x + Ee  'CoefKESAR<1

                End If
            Else
                ' A negative ratio, such as negative d with positive x, leaves the baseline
                ' unchanged.
                CoefKESAR = 1
            End If

            Kp = Kp * CoefKESAR
            Coulomb_Kp(x, 0, 90, d, False, False, 0, 0)

        End If

        '****2013 PATCH CORRECT FOR BETA!!!! *****
        Dim CoefBETA As Double = 1
        ' A sloping surface multiplies Kp by the fitted correction; b is in degrees, hence IsRad
        ' False.
        If b <> 0 Then
            CoefBETA = Caquot_KpCorrectForBetaSurface(x, b, False)     '3.28.14
        End If

        Kp = Kp * CoefBETA
        '*******

Final:
        Dim ANGULO_PLANO = Math.Abs(b)
        Dim PHI = x

        ' The horizontal factor is cos(d) with d in degrees, applied on every path including the
        ' table path; e.g. d 20 gives about 0.940.
        If GetToHorizontalB = True Then Kp *= Math.Cos(d * Math.PI / 180)

        Return Kp
    End Function
    ''' <summary>
    ''' Updated 20170609
    ''' Originaly created to hef Shear Force on pile.
    ''' </summary>
    ''' <param name="MyFR"></param>
    ''' <param name="Asur"></param>
    ''' <param name="DFR"></param>
    ''' <param name="IsRad"></param>
    ''' <param name="GetToHorizontal"></param>
    ''' <param name="Ax"></param>
    ''' <param name="Ay"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Lancellota_Kp(ByRef MyFR As Double, ByRef Asur As Double, ByRef DFR As Double, ByRef IsRad As Boolean, ByRef GetToHorizontal As Boolean, ByRef Ax As Double, ByRef Ay As Double) As Double
        ' Builds a passive coefficient from a closed form with an exponential factor Jq. PsiEq
        ' shifts the surface angle by the Ax and Ay terms, and the result is then scaled by their
        ' magnitude.
        Dim Kp As Double
        Dim Beq As Double
        Dim Fr As Double = MyFR
        Dim a As Double = Asur
        Dim d As Double = DFR
        ' PsiEq is computed before the unit conversion because Atan already returns radians; with
        ' Ax = Ay = 0 it is 0, and Ay = 1 with nonzero Ax gives pi/2.
        Dim PsiEq As Double = Math.Atan(Math.Abs(Ax) / Math.Abs(1 - Ay))
        If IsRad = False Then
            Fr = Fr * (Math.PI / 180)
            a = a * (Math.PI / 180)
            d = d * (Math.PI / 180)
        End If
        ' The clamps use the shifted values only later; here the raw surface angle is limited to
        ' -Fr..Fr and d to at most Fr.
        If a < 0 Then
            a = Math.Max(a, -Fr)
        Else
            a = Math.Min(a, Fr)
        End If
        d = Math.Min(d, Fr)

        ' The exponent is (asin(sin d/sin Fr) + asin(sin(a - PsiEq)/sin Fr) + d + a + PsiEq)·tan
        ' Fr; with d = a = PsiEq = 0 it is 0 and Jq = 1. If an asin argument leaves [-1, 1], Jq is
        ' NaN and is replaced by 1.
        Dim Jq As Double = Math.Exp((Math.Asin(Math.Sin(d) / Math.Sin(Fr)) + Math.Asin(Math.Sin(a - PsiEq) / Math.Sin(Fr)) + (d + (a - PsiEq) + (2 * PsiEq))) * Math.Tan(Fr))
        If Double.IsNaN(Jq) Then Jq = 1

        ' Example with Fr 30° and all other angles 0: 1·(1 + sqrt(0.25))/(1 - sqrt(0.25)) =
        ' 1.5/0.5 = 3.0, matching the Coulomb value for the same case.
        Kp = (((Math.Cos(d)) * (Math.Cos(d) + Math.Sqrt((Math.Sin(Fr) ^ 2) - (Math.Sin(d)) ^ 2))) / ((Math.Cos(a - PsiEq)) - Math.Sqrt((Math.Sin(Fr) ^ 2) - Math.Sin(a - PsiEq) ^ 2))) * Jq
        If Double.IsNaN(Kp) Then Kp = 1
        ' The result is scaled by the length of the vector (1 - Ay, Ax) and then by cos(a -
        ' PsiEq); both factors are 1 when Ax, Ay and a are 0, leaving 3.0 in the example.
        Kp *= Math.Sqrt(((1 - Ay) ^ 2) + (Ax) ^ 2)
        Kp = Kp * Math.Cos(a - PsiEq)

        ' The test is the reverse of the Coulomb functions: the value is changed when
        ' GetToHorizontal is False, by dividing by a cosine that includes the wall friction d.
        If Not GetToHorizontal Then
            Kp *= (1 / (Math.Cos((-Beq) + d)))
        End If
        Return Kp
    End Function

#End Region 'Kp

End Module
