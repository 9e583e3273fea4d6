Imports System.Math
Imports HelixPile.MOD_Math
Imports CBIOS4NET
Imports HelixPile.MOD_XmlResults
Partial Module MOD_Footings



    Partial Public Class Footing


#Region "EN1997 Method"
        'find Qu for footing based on the general bearing capacity equation






        Public Function BearingCapacityEquation_qU(ByRef MyScratch As ScratchWriter, ByVal B As Double, ByVal L As Double, ByVal IsStrip As Boolean, ByVal IsCircle As Boolean,
                   ByRef Df As Double, ByRef BetaDeg As Double,
                   ByRef gAVE As Double, ByRef C As Double, ByRef FR As Double, ByRef q As Double,
                   ByRef Nc As Double, ByRef Nq As Double, ByRef Ng As Double,
                   ByRef Fcs As Double, ByRef Fqs As Double, ByRef Fgs As Double,
                   ByRef Fcd As Double, ByRef Fqd As Double, ByRef Fgd As Double,
                   ByRef Fci As Double, ByRef Fqi As Double, ByRef Fgi As Double,
                  ByRef a_c_cotPHI As Double, ByRef Fx As Double, ByRef Nres As Double,
                  ByRef BC_EQUATION As Integer, ByRef MyXML As MyXML_Result,
                                       Optional ByVal bq As Double = 1, Optional ByVal bg As Double = 1) As Double

            'this function calculates the total bearing resistance based
            'on the general bearing capacity equation for balanced loads.

            'for the vertically loaded footings, see Das page 137
            'for inclined loads, decumented in the user manual

            'INPUTS /OUTPUTS
            'B = footing effective dimension
            'L = footing effective width (use 1 for strip footings)
            'ISSTRIP = true for strip footings
            'Df = footing depth below ground level
            'BeataDeg = slope angle of the ground near the footing, given in degrees
            'gAVE = weight of soil above footing level
            'C = cohesion from the bearing capacity soil layer
            'FR = friction angle of the soil layer that carries the load (aka bc see 5.5.2.1)
            'q = effective overburden pressure of the soil above the bearing capacity layer
            'Nc, Nq and Ng, Fcs, Fqs and Fgs, Fcd, Fqd and Fgd, Fci, Fqi and Fgi factors

            'a_c_cotPHI = the anhoder constant a times C times coth(FR)
            'a_c_cotPHI is used to tringulate the load to the load plane like Das pg 791
            'load inclination factors (Vesic), we need the horizontal
            'component of the load the soil layer plane (Das pg. 779)

            'Fx = the horinzontal component of the load that falls on the soil layer
            'which is carrying the load
            'Nres is the vertical component of the load perpendicular to the
            'the soil strength layer
            'calculate BC_EQUATION, the load capacity factor equation based on
            'myCASE dimensions and loads




            'is MyCase= myLOADCASE_EQ6_ULS or MyLOADCASE_EQ6_SLS -->(n+1) check will be performed
            'BC_EQUATION = 0 for n check, BC_EQUATION = 1 for (n+1) check

            Dim Adhesion As Double = a_c_cotPHI * Tan(FR * PI / 180)
            ' Theta is the load inclination from the normal, in radians, with a·c·cotφ added to
            ' the normal load. Example: Fx = 30, Nres = 100 and a_c_cotPHI = 20 give Atan(30/120)
            ' = 0.245 rad (14.0 deg). If Fx, Nres and a_c_cotPHI are all zero, the ratio is 0/0
            ' and Theta is NaN.
            Dim Theta As Double = Atan(Abs(Fx) / (Abs(Nres) + a_c_cotPHI))
            ' The same code goes to every factor function, but each function maps it to its own
            ' method. FOOT_Ng uses 0 De Beer, 1 Meyerhof, 2 Hansen. FOOT_Fcs and FOOT_Fgs use 0
            ' Vesic, 1 Meyerhof, 2 Hansen, 3 EC7, 7 De Beer. FOOT_Fqs uses 0 De Beer, 1 Meyerhof.
            Dim MyCase As Integer = BC_EQUATION
            Dim Beff As Double = B

            ' Beff goes only to the inclination factors. The shape factors, the depth factors and
            ' the gamma term keep the full B.
            If IsStrip Then
                Beff = 0
            End If

            ' Nc and Nq are needed before the shape and depth factors, which take both as
            ' arguments. FR is in degrees throughout.
            Nc = FOOT_Nc(FR)
            Nq = FOOT_Nq(FR)
            ' FOOT_Ng returns Object, so its result is converted with CDbl. This overload handles
            ' only codes 0 to 2. Any other code leaves Ng at 0, which drops the gamma term from
            ' Qu.
            Ng = CDbl(FOOT_Ng(MyCase, FR))

            Fcs = FOOT_Fcs(MyCase, B, L, IsStrip, FR, Nq, Nc)
            Fqs = FOOT_Fqs(MyCase, B, L, IsStrip, FR)
            Fgs = FOOT_Fgs(MyCase, B, L, IsStrip, FR)

            ' This runs after FOOT_Fgs, so it overrides whichever method was chosen. It is also
            ' applied when IsStrip is true.
            If IsCircle Then
                Fgs = 0.6
            End If

            Fcd = FOOT_Fcd(MyCase, B, Df, IsStrip, FR, Nq, Nc)
            Fqd = FOOT_Fqd(MyCase, B, Df, FR)
            Fgd = FOOT_Fgd(MyCase, B, Df, FR)

            ' Fqi has to be computed first because FOOT_Fci takes it as an input.
            Fqi = FOOT_Fqi(MyCase, BetaDeg, Theta, Beff, L, Fx, Nres, a_c_cotPHI)
            Fci = FOOT_Fci(MyCase, BetaDeg, Fqi, Nq, FR, Adhesion, Fx, Beff, L, Nc)
            Fgi = FOOT_Fgi(MyCase, BetaDeg, FR, Beff, L, Theta, Fx, Nres, a_c_cotPHI)

            ' The scratch sheet is optional. Passing Nothing skips all output but still runs the
            ' calculation.
            If MyScratch IsNot Nothing Then
                MyScratch.WriteMSG("    ")

                ' The printed formula mirrors the expression that sets the result below, so the
                ' two must be changed together.
                MyScratch.WriteMSG("     Qu = Nc * Fcs * Fcd * Fci * C + Nq * q * Fqs * Fqd * Fqi * bq + Ng * 0.5 * gAVE * B * Fgs * Fgd * Fgi * bg , where: ")


                MyScratch.WriteMSG("    ")

                MyScratch.WriteMSG("     Nc = " & Round(Nc, 3))
                MyScratch.WriteMSG("     Fcs = " & Round(Fcs, 3))
                MyScratch.WriteMSG("     Fcd = " & Round(Fcd, 3))
                MyScratch.WriteMSG("     Fci = " & Round(Fci, 3))
                MyScratch.WriteMSG("     C = " & Round(C, 3))
                MyScratch.WriteMSG("     FR = " & Round(FR, 3) & " deg")
                MyScratch.WriteMSG("     Nq = " & Round(Nq, 3))
                MyScratch.WriteMSG("     q = " & Round(q, 3))
                MyScratch.WriteMSG("     Fqs = " & Round(Fqs, 3))
                MyScratch.WriteMSG("     Fqd = " & Round(Fqd, 3))
                MyScratch.WriteMSG("     Fqi = " & Round(Fqi, 3))
                MyScratch.WriteMSG("     Ng = " & Round(Ng, 3))
                MyScratch.WriteMSG("     gAVE = " & Round(gAVE, 3))
                MyScratch.WriteMSG("     B = " & Round(B, 3))
                MyScratch.WriteMSG("     Fgs = " & Round(Fgs, 3))
                MyScratch.WriteMSG("     Fgd = " & Round(Fgd, 3))
                MyScratch.WriteMSG("     Fgi = " & Round(Fgi, 3))
                MyScratch.WriteMSG("     bq = " & Round(bq, 3) & " factor for tilted footing")
                MyScratch.WriteMSG("     bg = " & Round(bg, 3) & " factor for tilted footing")

            End If


            ' bq and bg default to 1. Example: FR = 0 gives Nc = 5.14, Nq = 1 and Ng = 0, so Qu =
            ' 5.14 C Fcs Fcd Fci + q Fqs Fqd Fqi bq.
            BearingCapacityEquation_qU = Nc * Fcs * Fcd * Fci * C + Nq * q * Fqs * Fqd * Fqi * bq + Ng * 0.5 * gAVE * B * Fgs * Fgd * Fgi * bg

            If MyScratch IsNot Nothing Then
                MyScratch.WriteMSG("    ")
                MyScratch.WriteMSG("     So, Qu = " & Round(BearingCapacityEquation_qU, 3))
            End If

        End Function

#End Region

#Region "Nq, Nc, Ng"


        Public Function FOOT_Nq(ByRef FR As Double) As Double
            Dim FRrad As Double

            FRrad = FR * PI / 180
            ' Example: FR = 30 gives tan²(60°) = 3 and Exp(π tan 30°) = 6.13, so Nq = 18.40. FR =
            ' 0 gives exactly 1.
            FOOT_Nq = (Tan((PI / 4) + (FRrad / 2))) ^ 2 * Exp(PI * Tan(FRrad))

        End Function

        Public Function FOOT_Nq(ByRef FR As Double, ByRef MyXML As MyXML_Result) As Double
            Dim FRrad As Double

            FRrad = FR * PI / 180

            Dim Qmes As Double = (Tan((PI / 4) + (FRrad / 2))) ^ 2 * Exp(PI * Tan(FRrad))

            MyXML.Add_SimpleEqual("N", "q", "Tan(45 + FR/2))^ 2 (Exp(PI Tan(FR)))= " & Round(Qmes, 3), " Vesic 1973 (DAS pg 143)")

            FOOT_Nq = Qmes

        End Function


        Public Function FOOT_Nc(ByRef FR As Double) As Double

            Dim FRrad As Double

            FRrad = FR * PI / 180

            ' At FR = 0, Sin(0) = 0 would make the general formula 0/0, so the φ→0 limit π + 2 ≈
            ' 5.14 is used instead. Example: FR = 30 gives (18.40 - 1) * cot 30° = 30.14.
            If FR = 0 Then
                FOOT_Nc = 5.14
            Else
                FOOT_Nc = (FOOT_Nq(FR) - 1) * Cos(FRrad) / Sin(FRrad)
            End If

        End Function

        Public Function FOOT_Nc(ByRef FR As Double, ByRef MyXML As MyXML_Result) As Double

            Dim FRrad As Double

            FRrad = FR * PI / 180

            ' At FR = 0 this line gives NaN, which is replaced just below. The call to FOOT_Nq
            ' with MyXML also writes the Nq step to the report, so Nq appears there before Nc.
            Dim Qmes As Double = (FOOT_Nq(FR, MyXML) - 1) * Cos(FRrad) / Sin(FRrad)

            If FR = 0 Then
                Qmes = 5.14
            End If

            MyXML.Add_FractionTwoByOne("N", "c", "N", "q", "", "-1) cos(" & GREEK_PHI & ")", "", "", "sin(" & GREEK_PHI & ")", "", "", Round(Qmes, 3), " Vesic 1973")

            FOOT_Nc = Qmes

        End Function

        ''' <summary>
        ''' FR is in degrees. Codes are 0 De Beer, 1 Meyerhof and 2 Hansen; any other code returns
        ''' 0. Example: FR = 30 (Nq = 18.40) gives 22.40, 15.67 and 15.07 for the three codes in
        ''' that order.
        ''' </summary>
        Public Function FOOT_Ng(ByVal MyCase As Integer, ByRef FR As Double) As Object
            Dim FRrad As Double
            Dim N_q As Double
            Dim Ng As Double

            FRrad = FR * PI / 180
            N_q = FOOT_Nq(FR)
            Select Case MyCase
                Case 0
                    'De Beer (1970)
                    Ng = 2 * (N_q + 1) * Tan(FRrad)
                Case 1
                    'Meyerhof (1963)
                    Ng = (N_q - 1) * Tan(1.4 * FRrad)
                Case 2
                    'Hansen (1970)
                    Ng = 1.5 * (N_q - 1) * Tan(FRrad)
            End Select

            Return Ng

        End Function

        ''' <summary>
        ''' This works like the overload above, plus code 3 (EC7), which gives 2(Nq - 1)tanφ = 20.09
        ''' at FR = 30. Any other code returns 0 and writes nothing.
        ''' </summary>
        Public Function FOOT_Ng(ByVal MyCase As Integer, ByRef FR As Double, ByRef MyXML As MyXML_Result) As Object
            Dim FRrad As Double
            Dim N_q As Double
            Dim Ng As Double

            FRrad = FR * PI / 180
            N_q = FOOT_Nq(FR)
            Select Case MyCase
                Case 0
                    'De Beer (1970)
                    Ng = 2 * (N_q + 1) * Tan(FRrad)
                    MyXML.Add_TwoParameterMultiply("N", "g", "2 (N", "q", " +1) tan(" & GREEK_PHI & ")", "", Round(Ng, 3), " Vesic 1973")

                Case 1
                    'Meyerhof (1963)
                    Ng = (N_q - 1) * Tan(1.4 * FRrad)
                    MyXML.Add_TwoParameterMultiply("N", "g", "(N", "q", " -1) tan(1.4 " & GREEK_PHI & ")", "", Round(Ng, 3), " Meyerhof 1963")


                Case 2
                    'Hansen (1970)
                    Ng = 1.5 * (N_q - 1) * Tan(FRrad)
                    MyXML.Add_TwoParameterMultiply("N", "g", "1.5 (N", "q", " -1) tan(" & GREEK_PHI & ")", "", Round(Ng, 3), " Hansen 1970")

                Case 3
                    'EC7-1996
                    Ng = 2 * (N_q - 1) * Tan(FRrad)
                    MyXML.Add_TwoParameterMultiply("N", "g", "2 (N", "q", " -1) tan(" & GREEK_PHI & ")", "", Round(Ng, 3), " EC7-1996")

            End Select

            Return Ng

        End Function

        ''' <summary>
        ''' When isRad is False, FR is read as degrees; when it is True, FR is read as radians. The
        ''' result is an Object, so callers convert it with CDbl.
        ''' </summary>
        Public Function FOOT_Nq(ByRef FR As Double,
                                         ByRef isRad As Boolean) As Object
            Dim FRrad As Double
            FRrad = FR
            If isRad = False Then
                FRrad = FRrad * (PI / 180)
            End If

            FOOT_Nq = (Tan((PI / 4) + (FRrad / 2))) ^ 2 * Exp(PI * Tan(FRrad))

        End Function

        Public Function FOOT_Nc(ByRef FR As Double,
                                       ByRef IsRad As Boolean) As Double

            Dim FRrad As Double

            FRrad = FR
            If IsRad = False Then

                FRrad = FRrad * (PI / 180)
            End If


            ' This checks FR rather than FRrad, which works because zero is zero in either unit.
            If FR = 0 Then

                FOOT_Nc = 5.14

            Else
                ' IsRad is passed on so that Nq reads FR in the same unit.
                FOOT_Nc = (CDbl(FOOT_Nq(FR, IsRad)) - 1) * Cos(FRrad) / Sin(FRrad)

            End If

        End Function

        Public Function FOOT_Ng(ByVal MyCase As Integer, ByRef FR As Double,
                                         ByRef IsRAD As Boolean) As Object
            Dim FRdegree As Double
            FRdegree = FR
            ' The two-argument FOOT_Ng expects degrees, so radians are converted back. Through
            ' this path code 3 also returns 0.
            If IsRAD = True Then FRdegree = FRdegree * (180 / PI)

            Return CDbl(FOOT_Ng(MyCase, FRdegree))

        End Function

#End Region
#Region "Shape Factors"

        ''' <summary>
        ''' Strip footings return 1 before any method is chosen, and an unknown code also returns 1.
        ''' </summary>
        Public Function FOOT_Fcs(ByVal MyCase As Integer, ByRef B As Double, ByRef L As Double,
                                ByVal IsStrip As Boolean, FR As Double, ByRef Nq As Double,
                                ByRef Nc As Double) As Double

            'based on Das pg 143
            '0:Vesic (1973)
            '1:Mayerhof (1963)     Modified Meyerhof shape factor
            '2:Hansen (1970)    bFsCs = 1 + B / L * sin(gPhiRAD)
            '3:EC7
            '7:De Beer(1970) independent from Nc (Braja M. Das (2000) )

            Dim FRrad As Double

            Dim Fcs As Double

            Fcs = 1

            If IsStrip = True Then
                Return Fcs
            End If

            Select Case MyCase

                Case 7
                    'De Beer (1970)
                    Fcs = 1 + B * Nq / (L * Nc)
                    Return Fcs
                Case 2
                    'Hansen (1970)
                    FRrad = FR
                    FRrad = FRrad * (PI / 180)
                    ' Example: a square footing at FR = 30 gives 1.5.
                    Fcs = 1 + B / L * Sin(FRrad)
                    Return Fcs
                Case 1
                    'Meyerhof (1953)
                    If FR < 10 Then

                        ' this formula is a modification proposed by L.D.Wesley(1977)
                        ' eliminating the abrupt change at FR=10 deg
                        Fcs = 1 + 0.2 * B / L
                        Return Fcs

                    End If

                    ' FRrad first holds the angle 45 + φ/2 in degrees and is converted to radians
                    ' on the next line. Example: FR = 30 gives tan²(60°) = 3, so a square footing
                    ' gets Fcs = 1.6.
                    FRrad = 45 + FR / 2 ' FR is passed in degrees, not in radians
                    FRrad = FRrad * (PI / 180)
                    Fcs = 1 + 0.2 * (B / L) * (Tan(FRrad)) ^ 2
                    Return Fcs

                ' FR = 0 is caught first because Nq = 1 would make (Sq Nq - 1)/(Nq - 1) divide by
                ' zero. Example: a square footing at FR = 30 gives Sq = 1.5 and Fcs = (27.60 -
                ' 1)/17.40 = 1.53.
                Case 3
                    ' EC7
                    If FR = 0 Then
                        Fcs = 1 + 0.2 * B / L
                        Return Fcs
                    End If

                    FRrad = FR
                    FRrad = FRrad * (PI / 180)
                    Dim Sq As Double = 1 + B * Sin(FRrad) / L
                    Fcs = (Sq * Nq - 1) / (Nq - 1)
                    Return Fcs

                ' This is the same expression as code 7. Example: a square footing at FR = 30
                ' gives 1 + 18.40/30.14 = 1.61.
                Case 0
                    'Vesic (1973)
                    Fcs = 1 + Nq * B / (Nc * L)
                    Return Fcs

            End Select

            Return Fcs

        End Function

        ''' <summary>
        ''' This returns the same values as the overload above. Each branch also writes its step to
        ''' MyXML, and an unknown code writes Fcs = 1.
        ''' </summary>
        Public Function FOOT_Fcs(ByVal MyCase As Integer, ByRef B As Double, ByRef L As Double,
            ByVal IsStrip As Boolean, FR As Double, ByRef Nq As Double, ByRef Nc As Double, ByRef MyXML As MyXML_Result) As Double

            'based on Das pg 143
            '0:Vesic (1973)
            '1:Mayerhof (1963)     Modified Meyerhof shape factor
            '2:Hansen (1970)    bFsCs = 1 + B / L * sin(gPhiRAD)
            '3:EC7
            '7:De Beer(1970) independent from Nc (Braja M. Das (2000) )

            Dim FRrad As Double

            Dim Fcs As Double

            Fcs = 1

            If IsStrip = True Then
                Return Fcs
            End If

            Select Case MyCase

                Case 7
                    'De Beer (1970)
                    Fcs = 1 + B * Nq / (L * Nc)
                    MyXML.Add_OneParameterMergeTwoParameterFraction("F", "cs", "1", "", "+", "B N", "q", "L N", "c", Round(Fcs, 3), " De Beer 1970")

                    Return Fcs
                Case 2
                    'Hansen (1970)
                    FRrad = FR
                    FRrad = FRrad * (PI / 180)
                    Fcs = 1 + B / L * Sin(FRrad)
                    MyXML.Add_OneParameterMergeTwoParameterFraction("F", "cs", "1", "", "+", "B sin(" & GREEK_PHI & ")", "", "L", "", Round(Fcs, 3), " Hansen 1970")

                    Return Fcs
                Case 1
                    'Meyerhof (1953)
                    If FR < 10 Then

                        ' this formula is a modification proposed by L.D.Wesley(1977)
                        ' eliminating the abrupt change at FR=10 deg
                        Fcs = 1 + 0.2 * B / L
                        MyXML.Add_OneParameterMergeTwoParameterFraction("F", "cs", "1", "", "+", "0.2 B", "", "L", "", Round(Fcs, 3), " Meyerhof 1963 for friction angle smaller than 10 deg")

                        Return Fcs
                    End If

                    FRrad = 45 + FR / 2 ' FR is passed in degrees, not in radians
                    FRrad = FRrad * (PI / 180)
                    Fcs = 1 + 0.2 * (B / L) * (Tan(FRrad)) ^ 2

                    MyXML.Add_OneParameterMergeTwoParameterFraction("F", "cs", "1", "", "+", " 0.2 B tan(45 + " & GREEK_PHI & "/2)^2", "", "L", "", Round(Fcs, 3), " Meyerhof 1963 for friction 10 deg+")
                    Return Fcs

                Case 3
                    ' EC7
                    If FR = 0 Then
                        Fcs = 1 + 0.2 * B / L
                        MyXML.Add_OneParameterMergeTwoParameterFraction("F", "cs", "1", "", "+", "0.2 B", "", "L", "", Round(Fcs, 3), " EC7 for zero friction angle")

                        Return Fcs
                    End If

                    FRrad = FR
                    FRrad = FRrad * (PI / 180)
                    Dim Sq As Double = 1 + B * Sin(FRrad) / L
                    MyXML.Add_OneParameterMergeTwoParameterFraction("S", "q", "1", "", "+", "B sin(" & GREEK_PHI & ")", "", "L", "", Round(Sq, 3), " EC7")

                    Fcs = (Sq * Nq - 1) / (Nq - 1)
                    MyXML.Add_FractionTwoByTwo("F", "cs", "Sq N", "q", "", "-1", "", "", "N", "q", "", "-1", "", "", Round(Fcs, 3), " EC7 for friction angle>0")
                    Return Fcs

                Case 0
                    'Vesic (1973)
                    Fcs = 1 + Nq * B / (Nc * L)
                    MyXML.Add_OneParameterMergeTwoParameterFraction("F", "cs", "1", "", "+", "B N", "q", "L N", "c", Round(Fcs, 3), " Vesic 1973")

                    Return Fcs

                Case Else
                    MyXML.Add_SimpleEqual("F", "cs", "1", " ")
                    Return Fcs

            End Select
        End Function

        ''' <summary>
        ''' Only codes 0 and 1 change the factor. Every other code, including 2 and 3, returns 1,
        ''' and strip footings also return 1.
        ''' </summary>
        Public Function FOOT_Fqs(ByVal MyCase As Integer, ByRef B As Double, ByRef L As Double,
            ByVal IsStrip As Boolean, FR As Double) As Double

            '0:De Beer (1970)
            '1:Mayerhof (1953)
            '2:Hansen and Vesic

            Dim FRrad As Double
            Dim Fqs As Double

            Fqs = 1

            If IsStrip = True Then
                Return Fqs
            End If

            FRrad = FR
            FRrad = FRrad * PI / 180

            Select Case MyCase
                Case 0
                    ' Example: a square footing at FR = 30 gives 1 + tan 30° = 1.58.
                    Fqs = 1 + B * Tan(FRrad) / L
                    Return Fqs

                Case 1
                    'Meyerhof (1953)
                    ' this formula is a modification proposed by L.D.Wesley(1977)
                    ' eliminating the abrupt change at FR=10 deg
                    If FR < 10 Then
                        Fqs = 1
                        Return Fqs
                    End If
                    FRrad = 45 + FR / 2   ' FR is passed in degrees, not in radians
                    FRrad = FRrad * (PI / 180)
                    ' Example: a square footing at FR = 30 gives 1 + 0.1 × 3 = 1.3.
                    Fqs = 1 + 0.1 * (B / L) * (Tan(FRrad)) ^ 2
                    Return Fqs

                Case Else
                    Return Fqs
            End Select

        End Function


        ''' <summary>
        ''' This returns the same values as the overload above and writes each branch to MyXML.
        ''' </summary>
        Public Function FOOT_Fqs(ByVal MyCase As Integer, ByRef B As Double, ByRef L As Double,
            ByVal IsStrip As Boolean, FR As Double, ByRef MyXML As MyXML_Result) As Double

            '0:De Beer (1970)
            '1:Meyerhof (1953)
            '2:Hansen and Vesic

            Dim FRrad As Double
            Dim Fqs As Double

            Fqs = 1

            If IsStrip = True Then

                Return Fqs

            End If

            FRrad = FR
            FRrad = FRrad * PI / 180

            Select Case MyCase
                Case 0
                    Fqs = 1 + B * Tan(FRrad) / L
                    MyXML.Add_OneParameterMergeTwoParameterFraction("F", "qs", "1", "", "+", "B tan(" & GREEK_PHI & ")", "", "L", "", Round(Fqs, 3), " De Beer 1970")

                    Return Fqs

                Case 1
                    'Meyerhof (1953)
                    ' this formula is a modification proposed by L.D.Wesley(1977)
                    ' eliminating the abrupt change at FR=10 deg
                    If FR < 10 Then
                        Fqs = 1
                        MyXML.Add_SimpleEqual("F", "qs", "1", " Meyerhof 1953 for friction smaller than 10 deg")
                        Return Fqs
                    End If
                    FRrad = 45 + FR / 2   ' FR is passed in degrees, not in radians
                    FRrad = FRrad * (PI / 180)
                    Fqs = 1 + 0.1 * (B / L) * (Tan(FRrad)) ^ 2

                    MyXML.Add_OneParameterMergeTwoParameterFraction("F", "qs", "1", "", "+", " 0.1 B tan(45 + " & GREEK_PHI & "/2)^2", "", "L", "", Round(Fqs, 3), " Meyerhof 1963 for friction 10 deg+")
                    Return Fqs


                Case Else
                    MyXML.Add_SimpleEqual("F", "qs", "1", " ")
                    Return Fqs

            End Select

        End Function

        ''' <summary>
        ''' FR is in degrees. Strip footings and unknown codes return 1, and
        ''' BearingCapacityEquation_qU later sets 0.6 for circles.
        ''' </summary>
        Public Function FOOT_Fgs(ByVal MyCase As Integer, ByRef B As Double,
                    ByRef L As Double, ByVal IsStrip As Boolean, FR As Double) As Double
            '0:Vesic (1973)
            '1:Meyerhof (1963)
            '2:Hansen (1970)
            '3:EC7
            '7:De Beer (1970)

            Dim FRrad As Double
            Dim Fgs As Double

            Fgs = 1

            If IsStrip = True Then
                Return Fgs
            End If

            FRrad = FR
            FRrad = FRrad * PI / 180

            Select Case MyCase

                ' With B = L this gives 0.6.
                Case 7
                    'De Beer (1970)
                    Fgs = 1 - 0.4 * B / L
                    Return Fgs

                Case 1
                    'Meyerhof (1963)
                    ' this formula is a modification proposed by L.D.Wesley(1977)
                    ' eliminating the abrupt change at FR=10 deg
                    If FR < 10 Then
                        Fgs = 1
                        Return Fgs
                    End If

                    FRrad = 45 + FR / 2 ' FR is passed in degrees, not in radians
                    FRrad = FRrad * (PI / 180)
                    Fgs = 1 + 0.1 * (B / L) * (Tan(FRrad)) ^ 2
                    Return Fgs

                ' The 0.6 floor is reached once B/L is 1 or more, so a square footing gets 0.6.
                Case 0, 2
                    'Hansen (1970)
                    'Vesic (1973)
                    Fgs = Math.Max(1 - 0.4 * B / L, 0.6) 'May 2014
                    Return Fgs

                ' Example: a square footing gives 0.7.
                Case 3
                    'EC7
                    Fgs = 1 - 0.3 * B / L
                    Return Fgs

            End Select

            Return Fgs

        End Function

#End Region

    End Class

End Module
