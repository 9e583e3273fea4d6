' Works out the four interaction factors kyy, kyz, kzy and kzz by EC3 method 1, Table A.1, for a
' member under axial force and bending about both axes, and adds each step to the MyCalc report as
' it is computed. It first computes the section ratios wy and wz, the amplification terms ny and
' nz, Npl, ay and bLT. Lamda0 is then recomputed by EC3_LateralTorsional_Lamda0 and compared with
' a limit to pick Cmy_, Cmz_ and CmLT. Those values feed the auxiliary terms ky_yy, ky_yz, ky_zy
' and ky_zz, each with a lower bound, and SectionClass then selects the plain formulas (3, 4) or
' the ones divided by those terms (1, 2). Results leave through the ByRef factor parameters, and
' the report lines are added in the same order as the arithmetic.
Imports HelixPile.MOD_SteelBeams
Imports System.Math

Partial Module MOD_SteelBeamCalculator


    Partial Public Class SteelBeamCalculator

#Region "EC3 Eurocode Stability Calculations"

        ''' <summary>
        ''' The factors come back through the ByRef kyy, kyz, kzy and kzz. Lamda0 is also ByRef and
        ''' is overwritten partway through, so afterwards the caller's variable holds the recomputed
        ''' value.
        ''' </summary>
        Private Function EC3_Interaction_Factor_Kii_Method1(ByRef S As SteelBeam, ByRef B As Beam_Check, ByRef SectionClass As Integer, ByRef MyFy As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Nedinit As Double, ByRef NcrY As Double, ByRef NcrZ As Double, ByRef NcrT As Double, ByRef NrK As Double, ByRef Xy As Double, ByRef Xz As Double, ByRef Xlt As Double, ByRef GammaM1 As Double, ByRef GammaM0 As Double, ByRef MyEd As Double, ByRef MzEd As Double, ByRef MplyRd As Double, ByRef MplzRd As Double, ByRef Lamda0 As Double, ByRef LamdaY As Double, ByRef LamdaZ As Double, ByRef kyy As Double, ByRef kzz As Double, ByRef kzy As Double, ByRef kyz As Double, ByRef MyCalc As MOD_XmlResults.MyXML_Result) As Double

            'for method 1:
            MyCalc.Add_SimpleText("Calculate interaction factors according to method 1, Table A.1:")

            ' Only the magnitude of the axial force is used, so tension and compression of equal
            ' size give the same factors. With i = 0, every (1 - i/Ncr) term becomes 1.
            Dim i As Double = Math.Abs(Nedinit)

            '1. Intermediate terms:
            Dim Cm0y = B.CmX
            ' Cm0y and Cm0z are read straight from the beam check's CmX and CmY rather than
            ' computed here.
            Dim Cm0z = B.CmY
            MyCalc.Add_SimpleEqual("C", "my0", Math.Round(Cm0y, 3), " user input")
            MyCalc.Add_SimpleEqual("C", "mz0", Math.Round(Cm0z, 3), " user input")

            ' Lamdamax is the larger of the two flexural slendernesses and feeds all four
            ' auxiliary C terms; for example, LamdaY = 0.8 and LamdaZ = 1.3 give 1.3.
            Dim Lamdamax As Double = Math.Max(LamdaY, LamdaZ)
            MyCalc.Add_TwoParameterMaxComma(GREEK_Lamda, "max", GREEK_Lamda, "y", GREEK_Lamda, "z", Math.Round(Lamdamax, 3), " ")

            ' This is the ratio of plastic to elastic modulus per axis, capped at 1.5. For
            ' example, Zxx = 114 and Sxx = 100 give wy = 1.14, while a ratio of 1.7 would be cut
            ' to 1.5. With w = 1, the (w - 1) factor makes the matching C term exactly 1 before
            ' its floor.
            Dim wy As Double = Math.Min(S.Zxx / S.Sxx, 1.5)
            Dim wz As Double = Math.Min(S.Zyy / S.Syy, 1.5)
            MyCalc.Add_OperatorTwoParameterFractionCommaValue("w", "y", "Min", "W", "pl.y", "W", "el.y", "1.5", Math.Round(wy, 3), " auxiliary term Table A.1")
            MyCalc.Add_OperatorTwoParameterFractionCommaValue("w", "z", "Min", "W", "pl.z", "W", "el.z", "1.5", Math.Round(wz, 3), " auxiliary term Table A.1")

            ' These string arrays only carry the text pieces handed to Add_FractionGeneric for the
            ' report. Entries left unset stay Nothing, and none of the arrays takes part in the
            ' numbers.
            Dim UwzY(2) As String
            Dim UpNY(2) As String
            Dim LwzY(2) As String
            Dim LpNY(2) As String

            Dim UwzZ(3) As String
            Dim UpNZ(3) As String
            Dim LwzZ(3) As String
            Dim LpNZ(3) As String

            LwzY(1) = "-"
            LwzY(2) = "/"

            UpNZ(1) = "-"
            UpNZ(3) = "/"


            UwzY(0) = "1"
            UwzY(1) = "N"
            UpNY(1) = "ed"
            UwzY(2) = "N"
            UpNY(2) = "crY"

            UwzZ(0) = "1"
            UwzZ(1) = "X"
            LwzZ(1) = "y"
            UwzZ(2) = "N"
            LwzZ(2) = "ed"
            UwzZ(3) = "N"
            LwzZ(3) = "crY"

            ' ny = (1 - i/NcrY)/(1 - Xy i/NcrY). For example, i = 500, NcrY = 2000 and Xy = 0.8
            ' give 0.75/0.8 = 0.9375, and i = 0 gives 1. Double arithmetic does not throw, so NcrY
            ' = 0 or Xy i = NcrY yields infinity or NaN.
            Dim ny As Double = (1 - i / NcrY) / (1 - Xy * i / NcrY)
            MyCalc.Add_FractionGeneric(GREEK_M, "y", LwzY, UwzY, UpNY, LpNY, UpNZ, UwzZ, LwzZ, LpNZ, Math.Round(ny, 3), " auxiliary term Table A.1")

            Dim nz As Double = (1 - i / NcrZ) / (1 - Xz * i / NcrZ)
            ' The label arrays used for ny are reused, and overwriting only the critical-force and
            ' chi entries turns the printed formula into the z version. This is why ny must be
            ' reported before this point.
            UpNY(2) = "crZ"
            LwzZ(1) = "Z"
            LwzZ(3) = "crZ"
            MyCalc.Add_FractionGeneric(GREEK_M, "z", LwzY, UwzY, UpNY, LpNY, UpNZ, UwzZ, LwzZ, LpNZ, Math.Round(nz, 3), " auxiliary term Table A.1")

            'n=
            Dim Npl As Double = i / (NrK / GammaM1)
            ' Npl = i/(NrK/GammaM1). For example, i = 500, NrK = 2000 and GammaM1 = 1.0 give 0.25.
            ' Npl multiplies the axial bracket in every C term, so i = 0 removes that part.
            MyCalc.Add_FractionOneByTwo("n", "pl", "N", "ed", "", "N", "rK", "", "/" & GREEK_GAMMA, "M1", "", Math.Round(Npl, 3), " auxiliary term Table A.1")

            ' ay = 1 - J/Ixx, floored at 0; for example, J = 50 and Ixx = 5000 give 0.99. When ay
            ' is 0, bLT, dLT, emy and emz are zero, and in the higher-slenderness branch Cmy_
            ' stays at CmX.
            Dim ay As Double = Math.Max(1 - S.J / S.Ixx, 0)
            MyCalc.Add_TwoParameterMaxComma(GREEK_ALPHA, "LT", "1 - J/I", "yy", "0", "", Math.Round(ay, 3), " auxiliary term Table A.1")

            ' bLT is built from the Lamda0 passed in, since Lamda0 is only replaced further down.
            ' It is zero whenever MyEd or MzEd is zero, and it is subtracted outside the Npl
            ' product in ky_yy.
            Dim bLT As Double = 0.5 * ay * Lamda0 ^ 2 * (MyEd * MzEd / (Xlt * MplyRd * MplzRd))

            Dim Ubeta(3) As String
            Dim LbetaUp(3) As String
            Dim LbetaLo(3) As String
            Dim UbetaLo(3) As String

            Dim UBetaFrACT(2) As String
            Dim LBetaFrACT(2) As String
            Dim LBetaFrACTLo(2) As String
            Dim UBetaFrACTLo(2) As String


            Ubeta(0) = "0.5 " & GREEK_ALPHA
            LbetaUp(0) = "LT"
            Ubeta(1) = GREEK_Lamda
            LbetaUp(1) = "0"
            LbetaLo(1) = "2"
            Ubeta(2) = "M"
            LbetaUp(2) = "yEd"
            Ubeta(3) = "M"
            LbetaUp(3) = "zEd"

            UBetaFrACT(0) = "X"
            LBetaFrACT(0) = "LT"
            UBetaFrACT(1) = "M"
            LBetaFrACT(1) = "plyRD"
            UBetaFrACT(2) = "M"
            LBetaFrACT(2) = "plzRD"


            MyCalc.Add_FractionGeneric(GREEK_BETA, "LT", UbetaLo, Ubeta, LbetaUp, LbetaLo, UBetaFrACTLo, UBetaFrACT, LBetaFrACT, LBetaFrACTLo, Math.Round(bLT, 3), " auxiliary term Table A.1")


            ' Cmy_ starts as B.Cb and is reported with that value here, but both branches of the
            ' slenderness check below overwrite it before any factor uses it.
            Dim Cmy_ As Double = B.Cb
            MyCalc.Add_SimpleEqual("C", "my", Math.Round(Cmy_, 3), " defined by user, must be in accordance with Table A.2")


            '2. Then Check Maximum "m" values:
            Lamda0 = EC3_LateralTorsional_Lamda0(S, MyFy, B, SectionClass, MyI, i, MyCalc)
            ' The limit is 0.2 sqrt(Cb) ((1 - i/NcrZ)(1 - i/NcrT))^0.25, and it is compared with
            ' the freshly recomputed Lamda0. For example, Cb = 1 and i = 0 give 0.2. If i exceeds
            ' just one of NcrZ or NcrT, the product is negative, the fourth root is NaN, the If
            ' test is false and the Else branch runs.
            Dim LamdaLo As Double = 0.2 * Math.Sqrt(B.Cb) * ((1 - i / NcrZ) * (1 - i / NcrT)) ^ 0.25
            MyCalc.Add_SimpleEqual("Limit check for " & GREEK_Lamda, "LT0", "0.2 Cb^0.5 [(1 - Ned/NcrZ)(1 - Ned/NcrT))^0.25 = " & Math.Round(LamdaLo, 3), " Table A.1 cont.")

            Dim Cmz_ As Double
            Dim CmLT As Double

            'Mod_Math.GREEK_Lamda0 check:
            If Lamda0 <= LamdaLo Then

                ' In the low-slenderness case there is no lateral-torsional term, so CmLT is fixed
                ' at 1 and Cmy_ and Cmz_ take the user's CmX and CmY.
                MyCalc.Add_SimpleText(GREEK_Lamda & "0 = " & Math.Round(Lamda0, 3) & " is smaller than limit " & GREEK_GAMMA & ".LT0, thus:")

                '2.1: 
                Cmy_ = B.CmX
                Cmz_ = B.CmY
                CmLT = 1
                MyCalc.Add_SimpleEqual("C", "my", Math.Round(Cmy_, 3), "= Cmy0 user input")
                MyCalc.Add_SimpleEqual("C", "mz", Math.Round(Cmz_, 3), "= Cmz0 user input")
                MyCalc.Add_SimpleEqual("C", "mLT", Math.Round(CmLT, 3), " ")

            Else

                ' In the high-slenderness case Cmy_ moves from CmX towards 1 as Mydy and ay grow.
                ' CmLT is then derived from Cmy_ and kept at least 1.
                MyCalc.Add_SimpleText(GREEK_Lamda & "0 = " & Math.Round(Lamda0, 3) & " is greater than limit " & GREEK_GAMMA & ".LT0, thus:")

                '2.2: mLT >= 1.0
                'intermediate term:
                Dim Mydy As Double = If(i = 0, If(MyEd = 0, 0.0, Double.PositiveInfinity), Math.Abs(MyEd) / i * S.A / S.Sxx)
                ' Example: MyEd = 50, Ned = 500, A = 100, Wel.y = 20 gives epsilon y = 0.1 * 5 =
                ' 0.5. The magnitude of MyEd is used, and zero axial force with a moment gives an
                ' unbounded epsilon y.
                MyCalc.Add_FractionTwoByTwo(GREEK_Epsilon, "y", "M", "yEd", "", "A", "", "", "N", "ed", "", "W", "el.y", "", Math.Round(Mydy, 4), " Table A.1 cont.")

                ' An infinite Mydy would make the general formula infinity/infinity or infinity
                ' times 0, which is NaN, so its limit is used directly. The fraction tends to 1
                ' and Cmy_ to 1 when ay > 0; with ay = 0 the fraction is 0 and Cmy_ stays CmX.
                If Double.IsPositiveInfinity(Mydy) Then
                    Cmy_ = If(ay > 0, 1.0, B.CmX)
                Else
                    ' For example, CmX = 0.6, Mydy = 0.5 and ay = 0.99 give sqrt(0.5) times 0.99 =
                    ' 0.700 and 0.700/1.700 = 0.412, so Cmy_ = 0.6 + 0.4 times 0.412 = 0.765. The
                    ' fraction x/(1 + x) lies in [0, 1), so the result stays between CmX and 1.
                    Cmy_ = B.CmX + (1 - B.CmX) * Math.Sqrt(Mydy) * ay / (1 + Math.Sqrt(Mydy) * ay)
                End If
                MyCalc.Add_SimpleEqual("C", "my", "CmY,0 + (1 - CmY,0) " & GREEK_Epsilon & "Y^0.5 " & GREEK_ALPHA & "LT /(1 + " & GREEK_Epsilon & "Y^0.5 " & GREEK_ALPHA & "LT)= " & Math.Round(Cmy_, 3), "Table A.1 cont.")

                Cmz_ = B.CmY
                MyCalc.Add_SimpleEqual("C", "mz", Math.Round(Cmz_, 3), "= Cmz0 user input")

                ' For example, Cmy_ = 0.765, ay = 0.99 and i = 0 give 0.585 times 0.99 = 0.579,
                ' which the next step raises to 1. A negative product under the root gives NaN,
                ' and Math.Max keeps NaN.
                CmLT = Cmy_ ^ 2 * ay / Math.Sqrt((1 - i / NcrZ) * (1 - i / NcrT))
                MyCalc.Add_SimpleEqual("C", "mLT", "CmY,0^2 " & GREEK_ALPHA & "LT /[(1 -Ned/NcrZ) (1 - Ned/NcrT)]^0.5 = " & Math.Round(CmLT, 3), "Table A.1 cont.")

                CmLT = Math.Max(CmLT, 1)
                MyCalc.Add_SimpleEqual("C", "mLT", Math.Round(CmLT, 3), " greater or equal to 1.")

            End If

            'yy:
            Dim ky_yy As Double = 1 + (wy - 1) * ((2 - 1.6 / wy * Cmy_ ^ 2 * Lamdamax - 1.6 / wy * Cmy_ ^ 2 * Lamdamax ^ 2) * Npl - bLT)
            ' ky_yy scales (the axial bracket times Npl, minus bLT) by (wy - 1). For example, i =
            ' 0 and MzEd = 0 make Npl and bLT zero, so ky_yy = 1. This report line shows the value
            ' before the floor.
            MyCalc.Add_SimpleEqual("C", "yy", "1 + (wY - 1)((2 - 1.6/wY  Cmy^2 " & Mod_Math.GREEK_Lamda & ".MAX - 1.6/wY Cmy^2 " & Mod_Math.GREEK_Lamda & ".MAX^2) nPL - " & GREEK_BETA & "LT) = " & Math.Round(ky_yy, 3), " Table A.1")
            ' The floor is Sxx/Zxx, the elastic-to-plastic ratio; for example, wy = 1.14 gives a
            ' floor of 0.877.
            ky_yy = Math.Max(ky_yy, S.Sxx / S.Zxx)
            MyCalc.Add_TwoParameterMaxComma("But C", "yy", "C", "yy", "Wel.y/Wpl.y", "", Math.Round(ky_yy, 3), " auxiliary term Table A.1")

            ' dLT uses the recomputed Lamda0 squared and LamdaZ to the fourth, and it enters only
            ' ky_yz. For example, ay = 0.99, Lamda0 = 1, LamdaZ = 1 and MyEd/(Cmy_ Xlt MplyRd) =
            ' 0.5 give 10 times 0.99/6 times 0.5 = 0.825.
            Dim dLT As Double = 10 * ay * Lamda0 ^ 2 / (5 + LamdaZ ^ 4) * (MyEd / (Cmy_ * Xlt * MplyRd))

            Dim Ud(2) As String
            Dim LdRp(2) As String
            Dim LdLo(2) As String
            Dim UDLo(2) As String

            Dim UdFrAC(3) As String
            Dim LDFrAC(3) As String
            Dim LDFrACLo(3) As String
            Dim UDFrACLo(3) As String

            Ud(0) = "10 " & GREEK_ALPHA
            LdRp(0) = "LT"
            Ud(1) = GREEK_Lamda
            LdRp(1) = "0"
            LdLo(1) = "2"
            Ud(2) = "M"
            LdRp(2) = "yEd"


            UdFrAC(0) = "(5 + " & Mod_Math.GREEK_Lamda
            LDFrAC(0) = "z"
            LDFrACLo(0) = "4"
            UdFrAC(1) = ") C"
            LDFrAC(1) = "my"
            UdFrAC(2) = "X"
            LDFrAC(2) = "LT"
            UdFrAC(3) = "M"
            LDFrAC(3) = "plzRd"


            MyCalc.Add_FractionGeneric("C", "LT", UDLo, Ud, LdRp, LdLo, UDFrACLo, UdFrAC, LDFrAC, LDFrACLo, Math.Round(dLT, 3), " auxiliary term Table A.1")

            ' ky_yz follows the ky_yy pattern on the z axis, using wz, Cmz_ and dLT. With wz = 1
            ' it is exactly 1 before the floor below.
            Dim ky_yz As Double = 1 + (wz - 1) * ((2 - 14 * Cmz_ ^ 2 * Lamdamax ^ 2 / wz ^ 5) * Npl - dLT)
            MyCalc.Add_SimpleEqual("C", "yz", " 1 + (wZ - 1)[(2 - 14 Cmz^2 " & Mod_Math.GREEK_Lamda & ".MAX^2 /wZ^5) nPL - Clt]= " & Math.Round(ky_yz, 3), " auxiliary term Table A.1")

            'yz
            Dim ky_yz_2 As Double = 0.6 * Math.Sqrt(wz / wy) * (S.Syy / S.Zyy)
            ' Floor at 0.6 sqrt(wz/wy) Wel.z/Wpl.z. Example: wy = 1.14, wz = 1.5, Syy/Zyy = 1/1.5
            ' gives 0.6 * 1.147 * 0.667 = 0.459. The max is taken before the report lines, so both
            ' show the bounded value.
            ky_yz = Math.Max(ky_yz, ky_yz_2)


            Dim UyZ(2) As String
            Dim LyZUp(2) As String
            Dim LyZLo(2) As String
            Dim LyZUpLo(2) As String


            Dim UyZFr(1) As String
            Dim LyZFr(1) As String
            Dim LyZFrLo(1) As String
            Dim LyZFrUpLo(1) As String




            UyZ(0) = "0.6 w"
            LyZUp(0) = "z"
            LyZLo(0) = "0.5"
            UyZ(1) = "W"
            LyZUp(1) = "el.z"

            UyZFr(0) = "w"
            LyZFr(0) = "y"
            LyZFrLo(0) = "0.5"
            UyZFr(1) = "W"
            LyZFr(1) = "pl.yz"

            ' Both this line and the next report ky_yz after the floor has been applied, so they
            ' show the same number.
            MyCalc.Add_FractionGeneric("min C", "yz", LyZUpLo, UyZ, LyZUp, LyZLo, LyZFrUpLo, UyZFr, LyZFr, LyZFrLo, Math.Round(ky_yz, 3), " auxiliary term Table A.1")

            MyCalc.Add_SimpleEqual("C", "yz", Math.Round(ky_yz, 3), " ")

            'zy
            Dim emy As Double = 2 * ay * (Lamda0 / (0.1 + LamdaZ ^ 4)) * (MyEd / (Cmy_ * Xlt * MplyRd)) * (MzEd / (Cmz_ * MplzRd))

            Dim UBetaEm(3) As String
            Dim LbetaUpEm(3) As String
            Dim LbetaLoEm(3) As String
            Dim UbetaLoEm(3) As String

            Dim UBetaFrACTm(5) As String
            Dim LBetaFrACTm(5) As String
            Dim LBetaFrACTLom(5) As String
            Dim UBetaFrACTLom(5) As String


            UBetaEm(0) = "2 " & GREEK_ALPHA
            LbetaUpEm(0) = "LT"
            UBetaEm(1) = GREEK_Lamda
            LbetaUpEm(1) = "0"
            UBetaEm(2) = "M"
            LbetaUpEm(2) = "yEd"
            UBetaEm(3) = "M"
            LbetaUpEm(3) = "zEd"


            UBetaFrACTm(0) = "(0.1 + " & GREEK_Lamda
            LBetaFrACTm(0) = "z"
            LBetaFrACTLom(0) = "4"
            UBetaFrACTm(1) = ") C"
            LBetaFrACTm(1) = "my"
            UBetaFrACTm(2) = "X"
            LBetaFrACTm(2) = "LT"
            UBetaFrACTm(3) = "M"
            LBetaFrACTm(3) = "plyRd"
            UBetaFrACTm(4) = "C"
            LBetaFrACTm(4) = "mz"
            UBetaFrACTm(5) = "M"
            LBetaFrACTm(5) = "plzRd"


            ' emy multiplies both moment ratios, so it is zero when MyEd, MzEd or ay is zero, and
            ' here Lamda0 enters unsquared. For example, ay = 0.99, Lamda0 = 1, LamdaZ = 1 and
            ' both ratios at 0.5 give 2 times 0.99/1.1 times 0.25 = 0.45.
            MyCalc.Add_FractionGeneric("D", "LT", UbetaLoEm, UBetaEm, LbetaUpEm, LbetaLoEm, UBetaFrACTLom, UBetaFrACTm, LBetaFrACTm, LBetaFrACTLom, Math.Round(emy, 3), " auxiliary term Table A.1")


            ' For example, wy = 1.14, Cmy_ = 1, Lamdamax = 1, Npl = 0.25 and emy = 0.45 give
            ' 14/1.14^5 = 7.27 and (2 - 7.27) times 0.25 - 0.45 = -1.77. Multiplied by 0.14 this
            ' is -0.248, so ky_zy = 0.752 before the floor.
            Dim ky_zy As Double = 1 + (wy - 1) * ((2 - 14 * Cmy_ ^ 2 * Lamdamax ^ 2 / wy ^ 5) * Npl - emy)
            MyCalc.Add_SimpleEqual("C", "zy", " 1 + (wY - 1)[(2 - 14 Cmy^2 " & Mod_Math.GREEK_Lamda & ".MAX^2 /wY^5) nPL - dLT]= " & Math.Round(ky_zy, 3), " auxiliary term Table A.1")

            'zy _0
            Dim ky_zy_2 As Double = 0.6 * Math.Sqrt(wy / wz) * (S.Sxx / S.Zxx)

            Dim UdzY(2) As String
            Dim LdzYUp(2) As String
            Dim LdzYLo(2) As String
            Dim LdzYUpLo(2) As String


            Dim UdzYFr(1) As String
            Dim LdzYFr(1) As String
            Dim LdzYFrLo(1) As String
            Dim LdzYFrUpLo(1) As String




            UdzY(0) = "0.6 w"
            LdzYUp(0) = "y"
            LdzYLo(0) = "0.5"
            UdzY(1) = "W"
            LdzYUp(1) = "el.y"

            UdzYFr(0) = "w"
            LdzYFr(0) = "z"
            LdzYFrLo(0) = "0.5"
            UdzYFr(1) = "W"
            LdzYFr(1) = "pl.y"

            ' This report receives ky_zy before the Max below, so it can show a smaller value than
            ' the final line. For the floor, wy = 1.14, wz = 1.5 and Sxx/Zxx = 1/1.14 give 0.6
            ' times 0.872/1.14 = 0.459.
            MyCalc.Add_FractionGeneric("min C", "zy", LdzYUpLo, UdzY, LdzYUp, LdzYLo, LdzYFrUpLo, UdzYFr, LdzYFr, LdzYFrLo, Math.Round(ky_zy, 3), " auxiliary term Table A.1")


            ' ky_zy keeps the larger of the formula value and ky_zy_2; in the example above, 0.752
            ' stays.
            ky_zy = Max(ky_zy, ky_zy_2)

            MyCalc.Add_SimpleEqual("C", "zy", Math.Round(ky_zy, 3), " ")

            'zz
            Dim emz As Double = 1.7 * ay * Lamda0 / (0.1 + LamdaZ ^ 4) * (MyEd / (Cmy_ * Xlt * MplyRd))

            Dim UBetaEe(2) As String
            Dim LbetaUpEe(2) As String
            Dim LbetaLoEe(2) As String
            Dim UbetaLoEe(2) As String

            Dim UBetaFrACTe(4) As String
            Dim LBetaFrACTe(4) As String
            Dim LBetaFrACTLoe(4) As String
            Dim UBetaFrACTLoe(4) As String


            UBetaEe(0) = "1.7 " & GREEK_ALPHA
            LbetaUpEe(0) = "LT"
            UBetaEe(1) = GREEK_Lamda
            LbetaUpEe(1) = "0"
            UBetaEe(2) = "M"
            LbetaUpEe(2) = "yEd"

            UBetaFrACTe(0) = "(0.1 + " & GREEK_Lamda
            LBetaFrACTe(0) = "z"
            LBetaFrACTLoe(0) = "4"
            UBetaFrACTe(1) = ") C"
            LBetaFrACTe(1) = "my"
            UBetaFrACTe(2) = "X"
            LBetaFrACTe(2) = "LT"
            UBetaFrACTe(3) = "M"
            LBetaFrACTe(3) = "plyRd"
            UBetaFrACTe(4) = "C"
            LBetaFrACTe(4) = "mz"


            ' emz has no MzEd ratio, so MyEd alone makes it nonzero. For example, ay = 0.99,
            ' Lamda0 = 1, LamdaZ = 1 and MyEd/(Cmy_ Xlt MplyRd) = 0.5 give 1.7 times 0.99/1.1
            ' times 0.5 = 0.765.
            MyCalc.Add_FractionGeneric("e", "LT", UbetaLoEe, UBetaEe, LbetaUpEe, LbetaLoEe, UBetaFrACTLoe, UBetaFrACTe, LBetaFrACTe, LBetaFrACTLoe, Math.Round(emz, 3), " auxiliary term Table A.1")

            ' Here emz sits inside the bracket that Npl multiplies. So with i = 0, ky_zz is 1
            ' before the floor, whatever the moments are.
            Dim ky_zz As Double = 1 + (wz - 1) * (2 - 1.6 / wz * Cmz_ ^ 2 * Lamdamax - 1.6 / wz * Cmz_ ^ 2 * Lamdamax ^ 2 - emz) * Npl
            MyCalc.Add_SimpleEqual("C", "zz", " 1 + (wY - 1)[(2 - 1.6/wZ Cmz^2 " & Mod_Math.GREEK_Lamda & ".MAX - 1.6 /wZ Cmz^2 " & Mod_Math.GREEK_Lamda & ".MAX) nPL - eLT]= " & Math.Round(ky_zz, 3), " auxiliary term Table A.1")


            ' The floor is Syy/Zyy; for example, wz = 1.5 gives 0.667.
            ky_zz = Max(ky_zz, S.Syy / S.Zyy)
            MyCalc.Add_TwoParameterMaxComma("C", "zz", "C", "zz", "Wel.z/Wpl.z", "", Math.Round(ky_zz, 3), "")

            ' Classes 3 and 4 use the formulas without the C divisors, and classes 1 and 2 divide
            ' by ky_yy, ky_yz, ky_zy and ky_zz. Any other SectionClass skips both cases and leaves
            ' the four ByRef factors as passed in.
            Select Case SectionClass
                Case 3, 4
                    'use table:
                    kyy = Cmy_ * CmLT * ny / (1 - i / NcrY)

                    Dim UkYY(2) As String
                    Dim LkYYUp(2) As String
                    Dim LkYYLo(2) As String
                    Dim UkYYLo(2) As String

                    Dim UkFr(1) As String
                    Dim LkFr(1) As String
                    Dim LkFrLo(1) As String
                    Dim UkFrLo(1) As String

                    UkYY(0) = "C"
                    LkYYUp(0) = "my"
                    UkYY(1) = "C"
                    LkYYUp(1) = "mLT"
                    UkYY(2) = GREEK_M
                    LkYYUp(2) = "y"

                    UkFr(0) = "1 - N"
                    LkFr(0) = "ed"
                    UkFr(1) = "/N"
                    LkFr(1) = "crY"

                    ' kyy = Cmy_ CmLT ny/(1 - i/NcrY). For example, Cmy_ = CmLT = 1, ny = 0.9375
                    ' and i/NcrY = 0.25 give 1.25, and i = 0 gives Cmy_ CmLT.
                    MyCalc.Add_FractionGeneric("k", "yy", UkYYLo, UkYY, LkYYUp, LkYYLo, UkFrLo, UkFr, LkFr, LkFrLo, Math.Round(kyy, 3), " interaction factor Table A.1")

                    ' kyz pairs ny with NcrZ and uses Cmz_ without CmLT; for example, Cmz_ = 0.9
                    ' and i = 0 give 0.9.
                    kyz = Cmz_ * ny / (1 - i / NcrZ)

                    Dim UkYZ(1) As String
                    Dim LkYZUp(1) As String
                    Dim LkYZLo(1) As String
                    Dim UkYZLo(1) As String

                    UkYZ(0) = "C"
                    LkYZUp(0) = "my"
                    UkYZ(1) = GREEK_M
                    LkYZUp(1) = "y"
                    ' The kyy denominator arrays are reused with only the critical-force label
                    ' switched to crZ, so kyy must already be reported.
                    LkFr(1) = "crZ"

                    MyCalc.Add_FractionGeneric("k", "yz", UkYZLo, UkYZ, LkYZUp, LkYZLo, UkFrLo, UkFr, LkFr, LkFrLo, Math.Round(kyz, 3), " interaction factor Table A.1")

                    ' kzy takes nz over the NcrY term and keeps both Cmy_ and CmLT.
                    kzy = Cmy_ * CmLT * nz / (1 - i / NcrY)

                    Dim UkZY(2) As String
                    Dim LkZYUp(2) As String
                    Dim LkZYLo(2) As String
                    Dim UkZYLo(2) As String

                    Dim UkZYFr(1) As String
                    Dim LkZYFr(1) As String
                    Dim LkZYFrLo(1) As String
                    Dim UkZYFrLo(1) As String

                    LkZYUp(0) = "my"
                    UkZY(1) = "C"
                    LkZYUp(1) = "mLT"
                    UkZY(2) = GREEK_M
                    LkZYUp(2) = "Z"

                    UkZYFr(0) = "1 - N"
                    LkZYFr(0) = "ed"
                    UkZYFr(1) = "/N"
                    LkZYFr(1) = "crY"

                    MyCalc.Add_FractionGeneric("k", "zy", UkZYLo, UkZY, LkZYUp, LkZYLo, UkZYFrLo, UkZYFr, LkZYFr, LkZYFrLo, Math.Round(kzy, 3), " interaction factor Table A.1")

                    ' kzz = Cmz_ nz/(1 - i/NcrZ), which equals Cmz_ when i = 0.
                    kzz = Cmz_ * nz / (1 - i / NcrZ)

                    Dim UkZZ(1) As String
                    Dim LkZZUp(1) As String
                    Dim LkZZLo(1) As String
                    Dim UkZZLo(1) As String

                    UkZZ(0) = "C"
                    LkZZUp(0) = "my"
                    UkZZ(1) = GREEK_M
                    LkZZUp(1) = "y"
                    ' The kzy denominator arrays are reused with only the critical-force label
                    ' changed, so kzy must be reported first.
                    LkZYFr(1) = "crZ"

                    MyCalc.Add_FractionGeneric("k", "zz", UkZZLo, UkZZ, LkZZUp, LkZZLo, UkZYFrLo, UkZYFr, LkZYFr, LkZYFrLo, Math.Round(kzz, 3), " interaction factor Table A.1")
                Case 1, 2

                    ' This is the class 3 and 4 expression divided by ky_yy. For example, 1.25
                    ' with ky_yy = 0.95 gives 1.316.
                    kyy = Cmy_ * CmLT * ny / (1 - i / NcrY) * 1 / ky_yy

                    Dim UpYY(2) As String
                    Dim LpYYUp(2) As String
                    Dim LpYYLo(2) As String
                    Dim UpYYLo(2) As String

                    Dim UpYYFr(3) As String
                    Dim LpYYFr(3) As String
                    Dim LpYYFrLo(3) As String
                    Dim UpYYFrLo(3) As String

                    UpYY(0) = "C"
                    LpYYUp(0) = "my"
                    UpYY(1) = "C"
                    LpYYUp(1) = "mLT"
                    UpYY(2) = " " & GREEK_M
                    LpYYUp(2) = "y"

                    UpYYFr(0) = "C"
                    LpYYFr(0) = "yy"
                    UpYYFr(1) = "(1 - N"
                    LpYYFr(1) = "ed"
                    UpYYFr(2) = "/N"
                    LpYYFr(2) = "crY"
                    UpYYFr(3) = ")"

                    MyCalc.Add_FractionGeneric("k", "yy", UpYYLo, UpYY, LpYYUp, LpYYLo, UpYYFrLo, UpYYFr, LpYYFr, LpYYFrLo, Math.Round(kyy, 3), " interaction factor Table A.1")

                    ' kyz adds the factor 0.6 sqrt(wz/wy) and divides by ky_yz. For example, 0.9
                    ' with wz = 1.5, wy = 1.14 and ky_yz = 1 gives 0.9 times 0.6 times 1.147 =
                    ' 0.619.
                    kyz = Cmz_ * ny / (1 - i / NcrZ) * (1 / ky_yz) * 0.6 * Math.Sqrt(wz / wy)

                    Dim UpYZ(2) As String
                    Dim LpYZUp(2) As String
                    Dim LpYZLo(2) As String
                    Dim UpYZLo(2) As String

                    Dim UpYZFr(4) As String
                    Dim LpYZFr(4) As String
                    Dim LpYZFrLo(4) As String
                    Dim UpYZFrLo(4) As String

                    UpYZ(0) = "0.6 C"
                    LpYZUp(0) = "mz"
                    UpYZ(1) = GREEK_M
                    LpYZUp(1) = "y"
                    UpYZ(2) = "w"
                    LpYZUp(2) = "z"
                    LpYZLo(2) = "0.5"

                    UpYZFr(0) = "C"
                    LpYZFr(0) = "yz"
                    UpYZFr(1) = "(1 - N"
                    LpYZFr(1) = "ed"
                    UpYZFr(2) = "/N"
                    LpYZFr(2) = "crZ"
                    UpYZFr(3) = ")"
                    UpYZFr(4) = "w"
                    LpYZFr(4) = "y"
                    LpYZFrLo(4) = "0.5"

                    MyCalc.Add_FractionGeneric("k", "yz", UpYZLo, UpYZ, LpYZUp, LpYZLo, UpYZFrLo, UpYZFr, LpYZFr, LpYZFrLo, Math.Round(kyz, 3), " interaction factor Table A.1")

                    ' kzy uses 0.6 sqrt(wy/wz) and divides by ky_zy, so a smaller ky_zy raises it.
                    ' For example, 1.0 with wy = 1.14, wz = 1.5 and ky_zy = 0.752 gives
                    ' 0.523/0.752 = 0.696.
                    kzy = Cmy_ * CmLT * nz / (1 - i / NcrY) * (1 / ky_zy) * 0.6 * Math.Sqrt(wy / wz)

                    Dim UpZY(3) As String
                    Dim LpZYUp(3) As String
                    Dim LpZYLo(3) As String
                    Dim UpZYLo(3) As String

                    Dim UpZYFr(4) As String
                    Dim LpZYFr(4) As String
                    Dim LpZYFrLo(4) As String
                    Dim UpZYFrLo(4) As String

                    UpZY(0) = "0.6 C"
                    LpZYUp(0) = "my"
                    UpZY(1) = "C"
                    LpZYUp(1) = "mLT"
                    UpZY(2) = GREEK_M
                    LpZYUp(2) = "y"
                    UpZY(3) = "w"
                    LpZYUp(3) = "y"
                    LpZYLo(3) = "0.5"

                    UpZYFr(0) = "C"
                    LpZYFr(0) = "yz"
                    UpZYFr(1) = "(1 - N"
                    LpZYFr(1) = "ed"
                    UpZYFr(2) = "/N"
                    LpZYFr(2) = "crY"
                    UpZYFr(3) = ")"
                    UpZYFr(4) = "w"
                    LpZYFr(4) = "z"
                    LpZYFrLo(4) = "0.5"

                    MyCalc.Add_FractionGeneric("k", "zy", UpZYLo, UpZY, LpZYUp, LpZYLo, UpZYFrLo, UpZYFr, LpZYFr, LpZYFrLo, Math.Round(kzy, 3), " interaction factor Table A.1")

                    ' kzz only divides by ky_zz, with no width factor; for example, Cmz_ = 0.9, nz
                    ' = 1, i = 0 and ky_zz = 1 give 0.9.
                    kzz = Cmz_ * nz / (1 - i / NcrZ) * (1 / ky_zz)

                    Dim UpZZ(1) As String
                    Dim LpZZUp(1) As String
                    Dim LpZZLo(1) As String
                    Dim UpZZLo(1) As String

                    Dim UpZZFr(3) As String
                    Dim LpZZFr(3) As String
                    Dim LpZZFrLo(3) As String
                    Dim UpZZFrLo(3) As String

                    UpZZ(0) = "C"
                    LpZZUp(0) = "mz"
                    UpZZ(1) = GREEK_M
                    LpZZUp(1) = "Z"

                    UpZZFr(0) = "C"
                    LpZZFr(0) = "zz"
                    UpZZFr(1) = "(1 - N"
                    LpZZFr(1) = "ed"
                    UpZZFr(2) = "/N"
                    LpZZFr(2) = "crZ"
                    UpZZFr(3) = ")"

                    MyCalc.Add_FractionGeneric("k", "zz", UpZZLo, UpZZ, LpZZUp, LpZZLo, UpZZFrLo, UpZZFr, LpZZFr, LpZZFrLo, Math.Round(kzz, 3), " interaction factor Table A.1")

            End Select


        End Function

#End Region

    End Class

End Module
