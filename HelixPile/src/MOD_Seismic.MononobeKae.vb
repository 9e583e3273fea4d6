' Computes the seismic active earth pressure coefficient Kae for a retaining wall in two ways, and
' both follow the same path. Each converts the angles to radians when IsRad is false and derives
' the seismic inertia angle from Kh and Kv, scaled for a submerged backfill. It then picks either
' a reduced expression or the full one with the square-root term, and can optionally project the
' result onto the horizontal. When OptRecordXML is set, each intermediate value is appended to
' MyXML in the order it is computed. An exception inside either Try block makes the function
' return 1 with IsValid cleared.
Imports System.Math

Partial Module MOD_Seismic
    Partial Public Class SeismicWallResultCalculator
        ''' <summary>
        ''' BetaWall is the wall angle shown as psi in the report, and B is the backfill surface
        ''' angle. Angles are in degrees unless IsRad is true. IsValid is the only ByRef argument
        ''' that gets assigned. FR, DFR and B are ByVal, so converting them to radians changes only
        ''' local copies.
        ''' </summary>
        Public Shared Function Mononobe_Kae(ByRef Kh As Double, ByRef Kv As Double, ByRef IsPervious As Boolean, ByRef IsBelowWaterB As Boolean, ByRef gammaTotal As Double, ByRef gammaDry As Double, ByRef gammaW As Double, ByVal BetaWall As Double, ByVal FR As Double, ByVal DFR As Double, ByVal B As Double, ByVal IsRad As Boolean, ByRef ToHorizontalB As Boolean, ByRef IsValid As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result) As Double
            Dim Beta As Double = BetaWall
            If Not IsRad Then
                Beta *= Math.PI / 180
                FR *= Math.PI / 180
                DFR *= Math.PI / 180
                B *= Math.PI / 180
            End If

            If OptRecordXML Then
                ' The report shows degrees rounded to two decimals whatever the input unit,
                ' because each value is converted back from radians.
                MyXML.Add_SimpleEqual(Mod_Math.GREEK_PSI, "", Math.Round(Beta * 180 / Math.PI, 2), " deg")
                MyXML.Add_SimpleEqual(Mod_Math.GREEK_PHI, "", Math.Round(FR * 180 / Math.PI, 2), " deg")
                MyXML.Add_SimpleEqual(Mod_Math.GREEK_DELTA, "", Math.Round(DFR * 180 / Math.PI, 2), " deg")
                MyXML.Add_SimpleEqual(Mod_Math.GREEK_BETA, "", Math.Round(B * 180 / Math.PI, 2), " deg")
            End If

            Dim M, N, D, Theta, A, Kae As Double

            Try
                'M----------------------
                If Not IsBelowWaterB Then
                    'Above the water table
                    A = Kh / (1 - Kv)
                    ' A is the tangent of the inertia angle. For example, Kh = 0.2 and Kv = 0 give
                    ' A = 0.2 and Theta ≈ 11.31°.
                    If OptRecordXML Then MyXML.Add_TwoParameterFractionExtended("tan(" & GREEK_THETA & ")", "", "A", "x", "", "1 - A", "z", "", Math.Round(A, 3), " (above water table)")
                Else
                    'Below the water table
                    Dim TextB(1) As String
                    If Not IsPervious Then
                        'Impervious
                        A = (gammaTotal / (gammaTotal - gammaW)) * (Kh / (1 - Kv))

                        If OptRecordXML Then
                            TextB(0) = MyXML.Return_FractionOneByTwo("", GREEK_GAMMA, "t", GREEK_GAMMA, "t", "", " - " & GREEK_GAMMA, "w", "")
                            TextB(1) = MyXML.Return_TwoParameterFraction("", "A", "x", "1 - A", "z")
                            MyXML.Add_GenericEquations("tan(" & GREEK_THETA & ")", "", TextB, Math.Round(A, 3), " (below water table, impervious behavior)")
                        End If

                    Else
                        'Pervious
                        A = (gammaDry / (gammaTotal - gammaW)) * (Kh / (1 - Kv))

                        If OptRecordXML Then
                            TextB(0) = MyXML.Return_FractionOneByTwo("", GREEK_GAMMA, "dry", GREEK_GAMMA, "t", "", " - " & GREEK_GAMMA, "w", "")
                            TextB(1) = MyXML.Return_TwoParameterFraction("", "A", "x", "1 - A", "z")
                            MyXML.Add_GenericEquations("tan(" & GREEK_THETA & ")", "", TextB, Math.Round(A, 3), " (below water table, dynamically pervious (highly pervious))")
                        End If
                    End If
                End If
                ' Theta is in radians, matching the converted angles it is combined with below.
                Theta = Atan(A) 'solamente si el sismo no es demasiado grande esta ecuacion sirve

                If OptRecordXML Then MyXML.Add_SimpleEqual(Mod_Math.GREEK_THETA, "", Math.Round(Theta * 180 / Math.PI, 3), " ")
                'N----------------
                If B > FR - Theta Then
                    'Mononobe
                    Kae = Sin(Beta + FR - Theta) ^ 2 / (Cos(Theta) * Sin(Beta) ^ 2 * Sin(Beta - Theta - DFR))
                    If OptRecordXML Then MyXML.Add_TwoParameterFractionExtended("K", "ae", "sin(" & GREEK_PSI & " + " & GREEK_PHI & " - " & GREEK_THETA & ")", "", "2", "cos(" & GREEK_THETA & ") sin(" & GREEK_PSI & " - " & GREEK_THETA & " - " & GREEK_DELTA & ") sin(" & GREEK_PSI & ")", "", "2", Math.Round(Kae, 3), " (" & GREEK_BETA & " greater than " & GREEK_PHI & " - " & GREEK_THETA & ")")

                    IsValid = True
                Else
                    'Mononobe con rotura
                    M = (Sin(Beta + FR - Theta)) ^ 2  'Mononobe
                    N = Cos(Theta) * (Sin(Beta) ^ 2) * Sin(Beta - Theta - DFR)
                    ' D is the squared (1 + sqrt(z)) factor, and the same ratio is recomputed as z
                    ' for the report. Worked case with Beta = 90°, FR = 30°, DFR = 20°, B = 0 and
                    ' Theta ≈ 11.31°: z ≈ 0.2455 / 0.8544 ≈ 0.287 and D ≈ 2.359.
                    D = (1 + Sqrt(((Sin(FR + DFR) * Sin(FR - B - Theta)) / (Sin(Beta - Theta - DFR) * Sin(Beta + B))))) ^ 2
                    ' Continuing that case, M ≈ 0.897 and N ≈ 0.838, so Kae ≈ 0.897 / (0.838 ×
                    ' 2.359) ≈ 0.454.
                    Kae = M / (N * D)

                    If OptRecordXML Then
                        Dim z As Double = ((Sin(FR + DFR) * Sin(FR - B - Theta)) / (Sin(Beta - Theta - DFR) * Sin(Beta + B)))
                        MyXML.Add_TwoParameterFraction("m", "d", "sin(" & GREEK_PHI & " + " & GREEK_DELTA & ") sin(" & GREEK_PHI & " - " & GREEK_BETA & " - " & GREEK_THETA & ")", "", "sin(" & GREEK_PSI & " - " & GREEK_THETA & " - " & GREEK_DELTA & ") sin(" & GREEK_PSI & " + " & GREEK_BETA & ")", "", Math.Round(z, 3), " ")

                        Dim TextA(0) As String
                        Dim TextInC(0) As String
                        Dim TextOutC(0) As String
                        Dim TextPowerC(0) As String
                        Dim TextB(2) As String
                        Dim TextInD(2) As String
                        Dim TextOutD(2) As String
                        Dim TextPowerD(2) As String

                        TextInC(0) = "[sin(" & GREEK_PSI & " + " & GREEK_PHI & " - " & GREEK_THETA & ")]"
                        TextPowerC(0) = "2"

                        ' Only the In and Power arrays are filled. TextA, TextOutC and TextB go to
                        ' Add_FractionGeneric empty.
                        TextInD(0) = "cos(" & GREEK_THETA & ") sin(" & GREEK_PSI & " - " & GREEK_THETA & " - " & GREEK_DELTA & ") [sin(" & GREEK_PSI & ")]"
                        TextPowerD(0) = "2"

                        ' The denominator is passed in three parts, each with its own power. The
                        ' trig product is squared, "(1 + m" with the d label is raised to 0.5, and
                        ' a closing bracket is squared, so the report reads as the product times
                        ' (1 + sqrt(m d))².
                        TextInD(1) = "(1 + m"
                        TextOutD(1) = "d"
                        TextPowerD(1) = "0.5"


                        TextInD(2) = ")"
                        TextPowerD(2) = "2"

                        MyXML.Add_FractionGeneric("K", "ae", TextA, TextInC, TextOutC, TextPowerC, TextB, TextInD, TextOutD, TextPowerD, Math.Round(Kae, 3), " ")
                    End If

                End If


                If ToHorizontalB Then
                    ' Multiplying by cos(pi/2 - Beta + DFR) gives the horizontal component. For a
                    ' vertical wall (Beta = 90°) with DFR = 20°, the factor is cos 20° ≈ 0.940, so
                    ' 0.454 becomes about 0.427.
                    Kae *= Cos(Math.PI / 2 - Beta + DFR)
                    If OptRecordXML Then MyXML.Add_TwoParameterMultiply("K", "ae.h", "K", "ae", "cos(0.5" & GREEK_PI & " - " & GREEK_PSI & " + " & GREEK_DELTA & ")", "", Math.Round(Kae, 3), " ")
                End If
                IsValid = True

            Catch ex As Exception
                ' The fallback of 1 applies to any exception in the Try block, including ones
                ' raised by the report calls, so a valid result can only be told apart from it
                ' through IsValid.
                Kae = 1
                IsValid = False
                If OptRecordXML Then MyXML.Add_SimpleEqual("MO method not valid K", "ae", "1", " value set by program")
            End Try

            Return Kae
        End Function

        ''' <summary>
        ''' Mononobe-Okabe formulation using NAVFAC ITL-92-11 report formulas
        ''' </summary>
        ''' <param name="Kh">Horizontal seismic coefficient</param>
        ''' <param name="Kv">Vertical Seismic coefficient</param>
        ''' <param name="BetaWall">angle between the wall and the horizontal</param>
        ''' <param name="FR">angle of friction of the soil</param>
        ''' <param name="DFR">angle of friction between the soil and the wall</param>
        ''' <param name="B">angle of the soil with the horizontal in the backfill</param>
        Public Shared Function Mononobe_Kae_KramerEquation(ByRef Kh As Double, ByRef Kv As Double, ByRef IsPervious As Boolean, ByRef IsBelowWaterB As Boolean, ByRef gammaTotal As Double, ByRef gammaDry As Double, ByRef gammaW As Double, ByVal BetaWall As Double, ByVal FR As Double, ByVal DFR As Double, ByVal B As Double, ByVal IsRad As Boolean, ByRef ToHorizontalB As Boolean, ByRef IsValid As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result) As Double
            Dim Beta As Double = BetaWall
            ' The parameters and returned value match Mononobe_Kae. The difference is that the
            ' full expression and the report are written with the wall angle measured from the
            ' vertical.
            Dim ThetaWall As Double = BetaWall
            If Not IsRad Then
                Beta *= Math.PI / 180
                FR *= Math.PI / 180
                DFR *= Math.PI / 180
                B *= Math.PI / 180
                ThetaWall *= Math.PI / 180
            End If

            'Conversion to trigonometric wall angle (from fan)
            ThetaWall = Math.PI / 2 - Beta
            'beta=theta'+90


            If OptRecordXML Then
                MyXML.Add_SimpleText("NAVFAC ITL-92-11 MO formulation (Kraemer)")
                ' The report lists ThetaWall instead of the BetaWall input, so a reader sees the
                ' angle from the vertical.
                MyXML.Add_SimpleEqual(Mod_Math.GREEK_THETA, "", Math.Round(ThetaWall * 180 / Math.PI, 2), " deg wall inclination from vertical")
                MyXML.Add_SimpleEqual(Mod_Math.GREEK_PHI, "", Math.Round(FR * 180 / Math.PI, 2), " deg")
                MyXML.Add_SimpleEqual(Mod_Math.GREEK_DELTA, "", Math.Round(DFR * 180 / Math.PI, 2), " deg")
                MyXML.Add_SimpleEqual(Mod_Math.GREEK_BETA, "", Math.Round(B * 180 / Math.PI, 2), " deg surface angle")
            End If

            Dim M, N, D, Psi, A, Kae As Double

            Try
                'M----------------------
                If Not IsBelowWaterB Then
                    'Above the water table
                    A = Kh / (1 - Kv)
                    If OptRecordXML Then MyXML.Add_TwoParameterFractionExtended("tan(" & GREEK_PSI & ")", "", "A", "x", "", "1 - A", "z", "", Math.Round(A, 3), " (above water table)")
                Else
                    'Below the water table
                    Dim TextB(1) As String
                    If Not IsPervious Then
                        'Impervious
                        A = (gammaTotal / (gammaTotal - gammaW)) * (Kh / (1 - Kv))

                        If OptRecordXML Then
                            TextB(0) = MyXML.Return_FractionOneByTwo("", GREEK_GAMMA, "t", GREEK_GAMMA, "t", "", " - " & GREEK_GAMMA, "w", "")
                            TextB(1) = MyXML.Return_TwoParameterFraction("", "A", "x", "1 - A", "z")
                            MyXML.Add_GenericEquations("tan(" & GREEK_PSI & ")", "", TextB, Math.Round(A, 3), " (below water table, impervious behavior)")
                        End If

                    Else
                        'Pervious
                        A = (gammaDry / (gammaTotal - gammaW)) * (Kh / (1 - Kv))

                        If OptRecordXML Then
                            TextB(0) = MyXML.Return_FractionOneByTwo("", GREEK_GAMMA, "dry", GREEK_GAMMA, "t", "", " - " & GREEK_GAMMA, "w", "")
                            TextB(1) = MyXML.Return_TwoParameterFraction("", "A", "x", "1 - A", "z")
                            MyXML.Add_GenericEquations("tan(" & GREEK_PSI & ")", "", TextB, Math.Round(A, 3), " (below water table, dynamically pervious (highly pervious))")
                        End If
                    End If
                End If
                ' Psi here is the inertia angle, the same quantity as Theta in Mononobe_Kae.
                Psi = Atan(A) 'solamente si el sismo no es demasiado grande esta ecuacion sirve

                If OptRecordXML Then MyXML.Add_SimpleEqual(Mod_Math.GREEK_PSI, "", Math.Round(Psi * 180 / Math.PI, 3), " deg seismic angle")
                'N----------------
                If B > FR - Psi Then
                    'Mononobe
                    Kae = Sin(Beta + FR - Psi) ^ 2 / (Cos(Psi) * Sin(Beta) ^ 2 * Sin(Beta - Psi - DFR))
                    If OptRecordXML Then MyXML.Add_TwoParameterFractionExtended("K", "ae", "sin(" & GREEK_THETA & ".wall.v + " & GREEK_PHI & " - " & GREEK_PSI & ")", "", "2", "cos(" & GREEK_PSI & ") sin(" & GREEK_THETA & ".wall.v - " & GREEK_PSI & " - " & GREEK_DELTA & ") sin(" & GREEK_THETA & ".wall.v)", "", "2", Math.Round(Kae, 3), " (" & GREEK_BETA & " greater than " & GREEK_PHI & " - " & GREEK_THETA & ")")

                    IsValid = True
                Else
                    'Mononobe con rotura
                    M = Cos(FR - Psi - ThetaWall) ^ 2  'Mononobe
                    N = Cos(Psi) * (Cos(ThetaWall) ^ 2) * Cos(Psi + ThetaWall + DFR)
                    D = (1 + Sqrt(((Sin(FR + DFR) * Sin(FR - Psi - B)) / (Cos(DFR + Psi + ThetaWall) * Cos(B - ThetaWall))))) ^ 2
                    Kae = M / (N * D)

                    If OptRecordXML Then
                        Dim z As Double = ((Sin(FR + DFR) * Sin(FR - Psi - B)) / (Cos(DFR + Psi + ThetaWall) * Cos(B - ThetaWall)))
                        MyXML.Add_TwoParameterFraction("m", "d", "sin(" & GREEK_PHI & " + " & GREEK_DELTA & ") sin(" & GREEK_PHI & " - " & GREEK_PSI & " - " & GREEK_BETA & ")", "", "cos(" & GREEK_DELTA & " + " & GREEK_PSI & " + " & GREEK_THETA & ") cos(" & GREEK_BETA & " - " & GREEK_THETA & ")", "", Math.Round(z, 3), " ")

                        Dim TextA(0) As String
                        Dim TextInC(0) As String
                        Dim TextOutC(0) As String
                        Dim TextPowerC(0) As String
                        Dim TextB(2) As String
                        Dim TextInD(2) As String
                        Dim TextOutD(2) As String
                        Dim TextPowerD(2) As String

                        TextInC(0) = "[cos(" & GREEK_PHI & " - " & GREEK_PSI & " - " & GREEK_THETA & ")]"
                        TextPowerC(0) = "2"

                        TextInD(0) = "cos(" & GREEK_PSI & ") cos(" & GREEK_PSI & " + " & GREEK_THETA & " + " & GREEK_DELTA & ") [cos(" & GREEK_THETA & ")]"
                        TextPowerD(0) = "2"

                        TextInD(1) = "(1 + m"
                        TextOutD(1) = "d"
                        TextPowerD(1) = "0.5"


                        TextInD(2) = ")"
                        TextPowerD(2) = "2"

                        MyXML.Add_FractionGeneric("K", "ae", TextA, TextInC, TextOutC, TextPowerC, TextB, TextInD, TextOutD, TextPowerD, Math.Round(Kae, 3), " ")
                    End If

                End If


                If ToHorizontalB Then
                    ' cos(ThetaWall + DFR) equals cos(pi/2 - Beta + DFR), so the horizontal
                    ' projection matches that of Mononobe_Kae.
                    Kae *= Cos(ThetaWall + DFR)
                    If OptRecordXML Then MyXML.Add_TwoParameterMultiply("K", "ae.h", "K", "ae", "cos(" & GREEK_THETA & " + " & GREEK_DELTA & ")", "", Math.Round(Kae, 3), " ")
                End If
                IsValid = True

            Catch ex As Exception
                ' As in the first function, any exception inside the Try block returns 1 with
                ' IsValid set to False.
                Kae = 1
                IsValid = False
                If OptRecordXML Then MyXML.Add_SimpleEqual("MO method not valid K", "ae", "1", " value set by program")
            End Try

            Return Kae
        End Function
    End Class

End Module
