' Computes the correction factors that scale the terms of a footing bearing-capacity equation. It
' covers a shape factor for the soil-weight term, base-tilt factors, depth factors for the
' cohesion, surcharge and weight terms, and load-inclination factors for the cohesion and
' surcharge terms. Most factors come in pairs: a plain overload returning the number and an
' overload that runs the same formulas and also writes each formula and its rounded value to a
' MyXML_Result report. The integer MyCase picks the formula set; cases the code does not handle
' leave the factor at 1. The methods keep no state between calls, but FOOT_Fci for cases 0, 2 and
' 3 with friction needs Fqi and Nq, so FOOT_Fqi has to run first.
Partial Module MOD_Footings

    Partial Public Class Footing

        '####################################################################################
        '###########################  BEARING FACTORS  ######################################
        '####################################################################################

        ' FGS: SHAPE FACTOR

        Public Function FOOT_Fgs(ByVal MyCase As Integer, ByRef B As Double, ByRef L As Double, ByVal IsStrip As Boolean, ByVal FR As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            ' Strip footings skip the Select entirely, so they return 1 and add nothing to the
            ' report.
            FOOT_Fgs = 1
            If IsStrip = False Then
                Dim FRrad = FR * Math.PI / 180
                Select Case MyCase
                    Case 7 'EN1997

                        ' Example: B=2, L=4 give 0.8.
                        FOOT_Fgs = 1 - 0.4 * B / L
                        MyXML.Add_OneParameterMergeTwoParameterFraction("F", "gs", "1", "", "-", "0.4 B", "", "L", "", Math.Round(FOOT_Fgs, 3), " De Beer 1970")

                    Case 1
                        ' For Meyerhof, friction below 10 degrees gives no shape correction at
                        ' all.
                        If FR < 10 Then
                            FOOT_Fgs = 1
                            MyXML.Add_SimpleEqual("F", "gs", "1", " Meyerhof 1953 for friction smaller than 10 deg")
                        Else
                            ' The angle 45 + FR/2 is built in degrees and only then converted, so
                            ' FR = 30 gives 60 degrees, whose tangent squared is 3.
                            FRrad = 45 + FR / 2
                            FRrad *= Math.PI / 180

                            ' Worked: FR = 30, B = 1, L = 2 gives 1 + 0.1 x 0.5 x 3 = 1.15.
                            FOOT_Fgs = 1 + 0.1 * (B / L) * Math.Tan(FRrad) ^ 2
                            MyXML.Add_OneParameterMergeTwoParameterFraction("F", "gs", "1", "", "+", " 0.1 B tan(45 + " & GREEK_PHI & "/2)^2", "", "L", "", Math.Round(FOOT_Fgs, 3), " Meyerhof 1963 for friction 10 deg+")
                        End If

                    Case 0, 2        'Hansen 1970, Vesic 1973
                        ' The 0.6 floor binds once B/L reaches 1: B = L gives exactly 0.6, and B/L
                        ' = 0.5 gives 0.8.
                        FOOT_Fgs = Math.Max(1 - 0.4 * B / L, 0.6)
                        MyXML.Add_OneParameterMergeTwoParameterFraction("F", "qs", "1", "", "-", "0.3 B", "", "L", "", Math.Round(FOOT_Fgs, 3), " not smaller than 0.6 (Hansen 1960, Vesic 1973)")

                    Case 3
                        ' For B = L this gives 0.7, with no lower bound applied.
                        FOOT_Fgs = 1 - 0.3 * B / L
                        MyXML.Add_OneParameterMergeTwoParameterFraction("F", "cs", "1", "", "-", "0.3 B", "", "L", "c", Math.Round(FOOT_Fgs, 3), " EC7")
                    ' Any other MyCase keeps 1 and writes a bare "F gs = 1" line.
                    Case Else
                        MyXML.Add_SimpleEqual("F", "gs", "1", " ")
                End Select
            End If
        End Function


        ' Base inclination factors

        Public Function Foot_bq(ByRef thetaBaseRAD As Double, ByRef FRrad As Double)
            '  Obtains the foundation inclination factor for EC7 method using the equations given in the attached paper. if I = load angle, B= foot inclination, B=0 is downwards.
            Return Math.Exp(-2 * thetaBaseRAD * Math.Tan(FRrad))
        End Function
        ''' <summary>
        ''' Both angles are in radians. With the 2.7 coefficient this factor is never above Foot_bq
        ''' for a positive tilt and friction. Worked: a tilt of 0.1 rad with 30 degrees friction
        ''' gives exp(-0.156), about 0.856, against 0.891 for Foot_bq. A zero tilt gives 1.
        ''' </summary>
        Public Function Foot_bg(ByRef thetaBaseRAD As Double, ByRef FRrad As Double)
            Return Math.Exp(-2.7 * thetaBaseRAD * Math.Tan(FRrad))
        End Function
        ''' <summary>
        ''' Same formula as the plain Foot_bq. The report line shows the value rounded to three
        ''' places.
        ''' </summary>
        Public Function Foot_bq(ByRef thetaBaseRAD As Double, ByRef FRrad As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result)
            ' FILE NAME        :   Foot_bq
            ' CODE TYPE        :   FUNCTION
            ' PURPOSE          :   Obtains the foundation inclination factor for EC7 method 
            '                      using the equations given in the attached paper.
            '                      if I = load angle, B= foot inclination, B=0 is downwards.
            '------------------------------------------------------------------------
            Dim bq As Double = Math.Exp(-2 * thetaBaseRAD * Math.Tan(FRrad))

            'XML =====================================================
            MyXML.Add_SimpleEqual("b", "q", "e^[-2 " & GREEK_THETA & ".base.rad tan(" & GREEK_PHI & ")]" & " = " & Math.Round(bq, 3), " Hansen 1970, Vesic 1975")

            ' Only the report text is rounded; the caller receives the full-precision value.
            Return bq
        End Function
        ''' <summary>
        ''' Same formula as the plain Foot_bg, with the formula and rounded value written to the
        ''' report.
        ''' </summary>
        Public Function Foot_bg(ByRef thetaBaseRAD As Double, ByRef FRrad As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result)
            ' FILE NAME        :   Foot_bg
            ' CODE TYPE        :   FUNCTION
            ' PURPOSE          :   Obtains the foundation inclination factor for EC7 method 
            '                      using the equations given in the attached paper.
            '                      if I = load angle, B= foot inclination, B=0 is downwards.
            '------------------------------------------------------------------------
            Dim bg As Double = Math.Exp(-2.7 * thetaBaseRAD * Math.Tan(FRrad))

            'XML =====================================================
            MyXML.Add_SimpleEqual("b", "q", "e^[-2.7 " & GREEK_THETA & ".base.rad tan(" & GREEK_PHI & ")]" & " = " & Math.Round(bg, 3), " Hansen 1970, Vesic 1975")

            Return bg
        End Function



#Region "Fcd fqd fgd fci fqi"

        '#############################################################################
        '##########################   DEPTH AND INCLINATION FACTORS FOR FOOTINGS  ####
        '#############################################################################

        ' Fcd: DEPTH FACTOR BASED ON FOUNDATION EMBEDMENT


        Public Function FOOT_Fcd(ByVal MyCase As Integer, ByRef B As Double, ByRef Df As Double, ByVal IsStrip As Boolean, ByVal FR As Double, ByRef Nq As Double, ByRef Nc As Double) As Double
            ' The factor stays 1 for strip footings and for any unmatched MyCase, and this
            ' overload writes no report.
            FOOT_Fcd = 1
            If IsStrip = False Then
                Dim FRrad As Double

                Select Case MyCase
                    Case 0, 2, 3 'Hansen 1970, Vesic 1973 Eurocode
                        ' Up to Df/B = 1 the factor grows linearly. Beyond that it uses the
                        ' arctangent of the ratio in radians, which tends to pi/2, so the factor
                        ' never exceeds about 1.628. Worked: Df = 1, B = 2 gives 1.2; Df = 4, B =
                        ' 2 gives 1 + 0.4 x 1.107 = 1.443. A zero B with positive Df makes the
                        ' ratio infinite and lands on that 1.628 limit.
                        If Df / B <= 1 Then
                            FOOT_Fcd = 1 + 0.4 * Df / B
                        Else
                            FOOT_Fcd = 1 + 0.4 * Math.Atan(Df / B)
                        End If

                    Case 1

                        ' Below 10 degrees of friction the Meyerhof depth term has no friction
                        ' part.
                        If FR < 10 Then
                            FOOT_Fcd = 1 + 0.2 * Df / B
                        Else
                            FRrad = 45 + FR / 2
                            FRrad *= Math.PI / 180
                            ' Worked: FR = 30 gives tan 60 = 1.732, so Df/B = 0.5 gives 1 + 0.2 x
                            ' 0.5 x 1.732 = 1.173.
                            FOOT_Fcd = 1 + 0.2 * (Df / B) * Math.Tan(FRrad)
                        End If
                End Select
            End If
        End Function
        ''' <summary>
        ''' Uses the same formulas as the plain overload and adds a report line per branch. Strip
        ''' footings still return 1 without any report line.
        ''' </summary>
        Public Function FOOT_Fcd(ByVal MyCase As Integer, ByRef B As Double, ByRef Df As Double, ByVal IsStrip As Boolean, ByVal FR As Double, ByRef Nq As Double, ByRef Nc As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            FOOT_Fcd = 1
            If IsStrip = False Then
                Dim FRrad As Double

                Select Case MyCase
                    Case 0, 2, 3 'Hansen 1970, Vesic 1973 Eurocode
                        If Df / B <= 1 Then
                            FOOT_Fcd = 1 + 0.4 * Df / B
                            MyXML.Add_OneParameterMergeTwoParameterFraction("F", "cd", "1", "", "+", "0.4 D", "f", "B", "", Math.Round(FOOT_Fcd, 3), " Hansen 1970, Vesic 1973, EC7 for Df/B 1 or smaller")
                        Else
                            FOOT_Fcd = 1 + 0.4 * Math.Atan(Df / B)
                            MyXML.Add_OneParameterMergeTwoParameterFraction("F", "cd", "1", "", "+0.4 atan", "D", "f", "B", "", Math.Round(FOOT_Fcd, 3), " Hansen 1970, Vesic 1973, EC7 for Df/B greater than 1")
                        End If

                    Case 1

                        If FR < 10 Then
                            FOOT_Fcd = 1 + 0.2 * Df / B
                            MyXML.Add_OneParameterMergeTwoParameterFraction("F", "cd", "1", "", "+", "0.2 D", "f", "B", "", Math.Round(FOOT_Fcd, 3), " Meyerhof 1963 PHI smaller than 10 deg")
                        Else
                            FRrad = 45 + FR / 2
                            FRrad *= Math.PI / 180
                            FOOT_Fcd = 1 + 0.2 * (Df / B) * Math.Tan(FRrad)
                            MyXML.Add_OneParameterMergeTwoParameterFraction("F", "cd", "1", "", "+", " 0.2 Df tan(45 + " & GREEK_PHI & "/2)", "", "B", "", Math.Round(FOOT_Fcd, 3), " Meyerhof 1963 for friction 10 deg+")
                        End If

                    ' Unmatched cases log 1 so the report still lists the factor.
                    Case Else
                        MyXML.Add_SimpleEqual("F", "cd", "1", " ")

                End Select
            End If
        End Function


        ' Fqd: depth factor for the surcharge term
        Public Function FOOT_Fqd(ByVal MyCase As Integer, ByRef B As Double, ByRef Df As Double, ByVal FR As Double) As Double
            ' Unlike FOOT_Fcd and FOOT_Fgs, this factor takes no strip flag, so strip footings get
            ' a depth correction too.
            FOOT_Fqd = 1

            ' Cases 0, 2 and 3 use this radian value directly; case 1 replaces it with its own 45
            ' + FR/2 angle.
            Dim FRrad As Double = FR * Math.PI / 180
            Select Case MyCase
                Case 0, 2, 3 'Hansen 1970, Vesic 1973 Eurocode

                    If Df / B <= 1 Then
                        ' Worked: FR = 30 gives tan 0.577 and (1 - 0.5)^2 = 0.25, so the friction
                        ' part is 0.289, and Df/B = 0.5 gives 1.144.
                        FOOT_Fqd = 1 + 2 * (Df / B) * Math.Tan(FRrad) * (1 - Math.Sin(FRrad)) ^ 2
                    Else
                        ' With the arctangent capped at pi/2, FR = 30 keeps this branch below 1 +
                        ' 0.289 x 1.571, about 1.453.
                        FOOT_Fqd = 1 + 2 * Math.Atan(Df / B) * Math.Tan(FRrad) * (1 - Math.Sin(FRrad)) ^ 2
                    End If

                Case 1

                    ' The Meyerhof surcharge factor uses 0.2 without friction below 10 degrees but
                    ' only 0.1 with the tangent term above it.
                    If FR < 10 Then
                        FOOT_Fqd = 1 + 0.2 * Df / B
                    Else
                        FRrad = 45 + FR / 2
                        FRrad *= Math.PI / 180
                        ' Worked: FR = 30, Df/B = 0.5 gives 1 + 0.1 x 0.5 x 1.732 = 1.087.
                        FOOT_Fqd = 1 + 0.1 * (Df / B) * Math.Tan(FRrad)
                    End If

            End Select
        End Function
        ''' <summary>
        ''' Logging twin of the plain FOOT_Fqd with identical branch choices; unmatched cases log a
        ''' value of 1.
        ''' </summary>
        Public Function FOOT_Fqd(ByVal MyCase As Integer, ByRef B As Double, ByRef Df As Double, ByVal FR As Double, ByRef MYXML As MOD_XmlResults.MyXML_Result) As Double
            FOOT_Fqd = 1

            Dim FRrad As Double = FR * Math.PI / 180
            Select Case MyCase
                Case 0, 2, 3 'Hansen 1970, Vesic 1973 Eurocode

                    If Df / B <= 1 Then
                        FOOT_Fqd = 1 + 2 * (Df / B) * Math.Tan(FRrad) * (1 - Math.Sin(FRrad)) ^ 2
                        MYXML.Add_FourParameterAdd("F", "qd", "1", "", "", "+", "2 (Df/B)", "", "", "", "tan(" & GREEK_PHI & ")", "", "", "", "(1-sin(" & GREEK_PHI & ")", "", "2", Math.Round(FOOT_Fqd, 3), " Hansen 1970, Vesic 1973, EC7 for Df/B 1 or smaller")
                    Else
                        FOOT_Fqd = 1 + 2 * Math.Atan(Df / B) * Math.Tan(FRrad) * (1 - Math.Sin(FRrad)) ^ 2
                        MYXML.Add_FourParameterAdd("F", "qd", "1", "", "", "+", "2 atan(Df/B)", "", "", "", "tan(" & GREEK_PHI & ")", "", "", "", "(1-sin(" & GREEK_PHI & ")", "", "2", Math.Round(FOOT_Fqd, 3), " Hansen 1970, Vesic 1973, EC7 for Df/B greater than 1")
                    End If

                Case 1
                    If FR < 10 Then
                        FOOT_Fqd = 1 + 0.2 * Df / B
                        MYXML.Add_OneParameterMergeTwoParameterFraction("F", "qd", "1", "", "+", "0.2 D", "f", "B", "", Math.Round(FOOT_Fqd, 3), " Meyerhof 1963 PHI smaller than 10 deg")
                    Else
                        FRrad = 45 + FR / 2
                        FRrad *= Math.PI / 180
                        FOOT_Fqd = 1 + 0.1 * (Df / B) * Math.Tan(FRrad)
                        MYXML.Add_OneParameterMergeTwoParameterFraction("F", "qd", "1", "", "+", " 0.1 Df tan(45 + " & GREEK_PHI & "/2)", "", "B", "", Math.Round(FOOT_Fqd, 3), " Meyerhof 1963 for friction 10 deg+")
                    End If

                Case Else
                    MYXML.Add_SimpleEqual("F", "qd", "1", " ")
            End Select
        End Function


        ' Fgd: depth factor for the soil weight term
        Public Function FOOT_Fgd(ByVal MyCase As Integer, ByRef B As Double, ByRef Df As Double, ByVal FR As Double) As Double
            ' Only cases 0 and 1 are handled. Case 0 is explicitly 1, and cases 2 and 3 fall
            ' through with 1, so only Meyerhof above 10 degrees changes the weight term.
            FOOT_Fgd = 1
            Dim FRrad = FR * Math.PI / 180

            Select Case MyCase
                Case 0

                    FOOT_Fgd = 1

                Case 1

                    If FR < 10 Then
                        FOOT_Fgd = 1
                    Else
                        FRrad = 45 + FR / 2
                        FRrad *= Math.PI / 180
                        ' Same form as the Meyerhof surcharge factor: FR = 30, Df/B = 0.5 gives
                        ' 1.087.
                        FOOT_Fgd = 1 + 0.1 * (Df / B) * Math.Tan(FRrad)
                    End If
            End Select
        End Function
        ''' <summary>
        ''' Logging twin of the plain FOOT_Fgd, with a report line in every branch including
        ''' unmatched cases.
        ''' </summary>
        Public Function FOOT_Fgd(ByVal MyCase As Integer, ByRef B As Double, ByRef Df As Double, ByVal FR As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            FOOT_Fgd = 1
            Dim FRrad = FR * Math.PI / 180

            Select Case MyCase
                Case 0
                    FOOT_Fgd = 1
                    MyXML.Add_SimpleEqual("F", "qd", "1", " Hansen 1970")
                Case 1

                    If FR < 10 Then
                        FOOT_Fgd = 1
                        MyXML.Add_SimpleEqual("F", "qd", "1", " Meyerhof 1963 for friction smaller than 10 deg")
                    Else
                        FRrad = 45 + FR / 2
                        FRrad *= Math.PI / 180
                        FOOT_Fgd = 1 + 0.1 * (Df / B) * Math.Tan(FRrad)
                        MyXML.Add_OneParameterMergeTwoParameterFraction("F", "gd", "1", "", "+", " 0.1 Df tan(45 + " & GREEK_PHI & "/2)", "", "B", "", Math.Round(FOOT_Fgd, 3), " Meyerhof 1963 for friction 10 deg+")
                    End If

                Case Else
                    MyXML.Add_SimpleEqual("F", "gd", "1", " ")
            End Select
        End Function


        'FOOT_Fci_EC7

        Public Function FOOT_Fci(ByVal MyCase As Integer, ByRef Bdeg As Double _
                                 , ByRef Fqi As Double _
                                 , ByRef Nq As Double _
                                 , ByRef PHI As Double _
                                 , ByRef FXc As Double _
                                 , ByRef Fx As Double _
                                 , ByRef B As Double, ByRef L As Double, ByRef Nc As Double) As Double
            ' The zero-friction branch is chosen by exact equality with 0, so a tiny non-zero PHI
            ' takes the Nq form instead.
            FOOT_Fci = 1
            If PHI = 0 Then
                Select Case MyCase
                    Case 0, 2, 3
                        ' Nq is 1 here, so the Nq form (Fqi Nq - 1) / (Nq - 1) is taken at its
                        ' limit: 1 for a vertical load (Fqi = 1), 0 for any inclination.
                        FOOT_Fci = If(Fqi < 1, 0, 1)
                    Case 1
                        ' Meyerhof reduces by the load inclination in degrees in both branches: 10
                        ' degrees gives (1 - 0.111)^2 = 0.790, and 90 degrees gives 0.
                        FOOT_Fci = (1 - Bdeg / 90) ^ 2
                End Select
            Else
                Select Case MyCase
                    Case 0, 2, 3
                        ' Fqi and Nq must already be computed. Worked: Fqi = 0.8, Nq = 18.4 gives
                        ' (14.72 - 1)/17.4 = 0.788. A vertical load (Fqi = 1) gives 1.
                        FOOT_Fci = (Fqi * Nq - 1) / (Nq - 1)
                    Case 1
                        FOOT_Fci = (1 - Bdeg / 90) ^ 2
                End Select
            End If
            ' Negative results from any formula are floored at 0.
            FOOT_Fci = Math.Max(FOOT_Fci, 0)
        End Function
        Public Function FOOT_Fci(ByVal MyCase As Integer, ByRef Bdeg As Double _
                                 , ByRef Fqi As Double _
                                 , ByRef Nq As Double _
                                 , ByRef PHI As Double _
                                 , ByRef FXc As Double _
                                 , ByRef Fx As Double _
                                 , ByRef B As Double, ByRef L As Double, ByRef Nc As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            FOOT_Fci = 1
            ' With zero friction this overload has its own Vesic and Hansen formulas. For EC7, and
            ' in the overload without logging for 0, 2 and 3, the Nq form is taken at its limit.
            If PHI = 0 Then
                MyXML.Add_SimpleText("For zero friction angle Fci:")
                Select Case MyCase
                    ' The report shows the general Nq fraction even though the value comes from
                    ' the limit rule.
                    Case 3
                        FOOT_Fci = If(Fqi < 1, 0, 1)
                        MyXML.Add_FractionTwoByTwo("F", "ci", "Fqi N", "q", "", "-1", "", "N", "q", "", "", "-1", "", "", Math.Round(FOOT_Fci, 3), "  EC7 1996")
                    Case 2

                        Try
                            ' The result never exceeds 0.5: Fx = FXc gives 0.5, Fx = 0.75 FXc
                            ' gives 0, and Fx = 0 gives -0.5, which the final clamp raises to 0.
                            FOOT_Fci = 0.5 - Math.Sqrt(1 - (Fx / FXc))
                            ' Math.Sqrt of a negative number returns NaN instead of throwing, so
                            ' the NaN is turned into an exception to reach the catch and force 0
                            ' when Fx exceeds FXc.
                            If Double.IsNaN(FOOT_Fci) Then Throw New ArithmeticException()
                            MyXML.Add_SimpleEqual("F", "ci", "0.5 - (1-Fx/Fxc)^0.5=" & Math.Round(FOOT_Fci, 3), " Hansen 1970 factor error")
                        Catch ex As Exception
                            FOOT_Fci = 0
                            MyXML.Add_SimpleEqual("F", "ci", "0", " Hansen 1970 factor error")
                        End Try

                    Case 0

                        ' m = 1 + 1/(1 + B/L), so for positive B and L it lies above 1 and at most
                        ' 2: B = L gives 1.5, and a long footing approaches 2.
                        Dim m As Double = (2 + B / L) / (1 + B / L)
                        MyXML.Add_SimpleEqual("m", "", "(2 + B / L) / (1 + B / L)=" & Math.Round(m, 3), " Vesic 1973")
                        ' Double division by zero yields infinity rather than an exception. A zero
                        ' FXc x Nc with positive Fx therefore gives negative infinity here, which
                        ' the final clamp turns into 0.
                        Try
                            ' Worked: m = 1.5, Fx/FXc = 0.2, Nc = 5.14 gives 1 - 0.6/5.14 = 0.883.
                            FOOT_Fci = 1 - (2 * m * Fx / (FXc * Nc))

                            MyXML.Add_OneParameterMergeTwoParameterFraction("F", "ci", "1", "", "-2 m", "F", "x", "Fxc N", "c", Math.Round(FOOT_Fci, 3), "  Vesic 1973")

                        Catch ex As Exception
                            FOOT_Fci = 0
                        End Try

                    Case 1
                        ' Same Meyerhof rule as the friction branch, so the zero-friction case
                        ' changes nothing for this method.
                        FOOT_Fci = (1 - Bdeg / 90) ^ 2
                        MyXML.Add_SimpleEqual("F", "ci", "(1 - " & GREEK_BETA & "/90)^2" & Math.Round(FOOT_Fci, 3), " Meyerhof 1963")
                    Case Else
                        MyXML.Add_SimpleEqual("F", "ci", "1", " ")
                End Select

            Else
                Select Case MyCase

                    Case 0, 2, 3
                        '   Hansen 1970
                        '   Vesic 1973
                        '   Eurocode
                        FOOT_Fci = (Fqi * Nq - 1) / (Nq - 1)
                        ' Must be fed the Fqi from FOOT_Fqi for the same MyCase, or the cohesion
                        ' and surcharge inclinations disagree.
                        MyXML.Add_FractionTwoByTwo("F", "ci", "-1 + F", "qi", "", "N", "q", "", "N", "q", "", "-1", "", "", Math.Round(FOOT_Fci, 3), " Vesic 1973, Hansen 1970, EC7")
                    Case 1
                        'B Meyerhof 1953
                        FOOT_Fci = (1 - Bdeg / 90) ^ 2
                        MyXML.Add_SimpleEqual("F", "ci", "(1 - " & GREEK_BETA & "/90)^2" & Math.Round(FOOT_Fci, 3), " Meyerhof 1963")
                    Case Else
                        MyXML.Add_SimpleEqual("F", "ci", "1", " ")
                End Select
            End If

            ' Flooring at 0 keeps the Hansen and Vesic zero-friction forms from returning negative
            ' factors.
            FOOT_Fci = Math.Max(FOOT_Fci, 0)
        End Function


        ' Fqi: load inclination factor for the surcharge term
        Public Function FOOT_Fqi(ByVal MyCase As Integer, ByRef Bdeg As Double _
                                 , ByRef THrad As Double, ByRef B As Double, ByRef L As Double, ByRef Fx As Double _
                                  , ByRef Fy As Double, ByRef AcCotPHI As Double) As Double

            ' Unmatched cases return 1, meaning no inclination reduction.
            FOOT_Fqi = 1

            Select Case MyCase
                Case 0
                    Dim m As Double = (2 + B / L) / (1 + B / L)
                    ' Worked: a 10 degree load angle (tan 0.176) with B = L gives m = 1.5 and
                    ' 0.824^1.5 = 0.748.
                    FOOT_Fqi = (1 - Math.Tan(THrad)) ^ m

                Case 2 'Hansen 70
                    Dim m As Double = (2 + B / L) / (1 + B / L)
                    ' Because (2 + r)/(1 + r) is at most 2 for any non-negative B/L, the Max
                    ' always pins m at 2 there, and the upper bound of 5 never binds.
                    m = Math.Min(Math.Max(m, 2), 5)
                    ' Worked: a 10 degree load angle gives (1 - 0.088)^2 = 0.832.
                    FOOT_Fqi = (1 - 0.5 * Math.Tan(THrad)) ^ m

                ' Meyerhof uses the same squared reduction as FOOT_Fci, so both inclination
                ' factors match for case 1.
                Case 1
                    ' B Meyerhof 1953
                    FOOT_Fqi = (1 - Bdeg / 90) ^ 2

                Case 3 'EC7
                    ' Eurocode
                    Dim m As Double = (2 + B / L) / (1 + B / L)
                    ' The inner Max stops a negative base when the horizontal load exceeds Fy +
                    ' AcCotPHI. Worked: Fx = 100, Fy = 400, AcCotPHI = 100, B = L gives 0.8^1.5 =
                    ' 0.716. A zero denominator with positive Fx gives an infinite ratio, so the
                    ' base and the result become 0.
                    FOOT_Fqi = (Math.Max(1 - Fx / (Fy + AcCotPHI), 0)) ^ m

            End Select
            ' Math.Max passes NaN through unchanged, so the clamp alone cannot catch a NaN power
            ' result.
            FOOT_Fqi = Math.Max(FOOT_Fqi, 0)

            ' NaN arises when a negative base meets a non-integer m, such as a load angle above 45
            ' degrees in case 0; it is reported as 0.
            If Double.IsNaN(FOOT_Fqi) Then FOOT_Fqi = 0
        End Function
        Public Function FOOT_Fqi(ByVal MyCase As Integer, ByRef Bdeg As Double _
                                 , ByRef THrad As Double, ByRef B As Double, ByRef L As Double, ByRef Fx As Double _
                                  , ByRef Fy As Double, ByRef AcCotPHI As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double

            ' Logging twin of the plain FOOT_Fqi; every branch writes m, where used, and the final
            ' factor.
            FOOT_Fqi = 1
            Select Case MyCase
                Case 0
                    Dim m As Double = (2 + B / L) / (1 + B / L)
                    FOOT_Fqi = (1 - Math.Tan(THrad)) ^ m
                    MyXML.Add_SimpleEqual("m", "", "(2 + B / L) / (1 + B / L)=" & Math.Round(m, 3), " Vesic 1973")
                    MyXML.Add_SimpleEqual("F", "qi", "(1-tan(" & GREEK_THETA & ")^m =" & Math.Round(FOOT_Fqi, 3), " Vesic 1973")
                Case 2 'Hansen 70
                    Dim m As Double = (2 + B / L) / (1 + B / L)
                    ' The clamp runs before logging, so the report shows m = 2 rather than the raw
                    ' ratio.
                    m = Math.Min(Math.Max(m, 2), 5)
                    MyXML.Add_SimpleEqual("m", "", "(2 + B / L) / (1 + B / L)= " & Math.Round(m, 3), " Hansen 1970 (but between 2 and 5)")
                    FOOT_Fqi = (1 - 0.5 * Math.Tan(THrad)) ^ m
                    MyXML.Add_SimpleEqual("F", "qi", "(1-tan(" & GREEK_THETA & ")^m =" & Math.Round(FOOT_Fqi, 3), " Hansen 1970")
                Case 1
                    ' B Meyerhof 1953
                    FOOT_Fqi = (1 - Bdeg / 90) ^ 2
                    MyXML.Add_SimpleEqual("F", "qi", "(1- " & GREEK_BETA & "(deg) /90)^2 =" & Math.Round(FOOT_Fqi, 3), " Meyerhof 1963")
                Case 3 'EC7
                    ' Eurocode

                    Dim m As Double = (2 + B / L) / (1 + B / L)
                    MyXML.Add_SimpleEqual("m", "", "(2 + B / L) / (1 + B / L)=" & Math.Round(m, 3), " EC7")
                    ' The logged ratio is the raw Fx/(Fy + AcCotPHI) before the floor at 0 is
                    ' applied.
                    MyXML.Add_FractionOneByTwo("m", "1", "F", "x", "", "F", "y", "", GREEK_ALPHA, "c.cotPHI", "", Math.Round(Fx / (Fy + AcCotPHI), 3), " EC7")
                    FOOT_Fqi = (Math.Max(1 - Fx / (Fy + AcCotPHI), 0)) ^ m
                    MyXML.Add_SimpleEqual("F", "qi", "[max(1-m1,0)]^m = " & Math.Round(FOOT_Fqi, 3), " EC7")
                Case Else
                    MyXML.Add_SimpleEqual("F", "qi", "1", " ")

            End Select
            ' Same floor at 0 as the plain overload, with the NaN check after it for the same
            ' reason.
            FOOT_Fqi = Math.Max(FOOT_Fqi, 0)

            If Double.IsNaN(FOOT_Fqi) Then FOOT_Fqi = 0
        End Function

#End Region


    End Class

End Module
