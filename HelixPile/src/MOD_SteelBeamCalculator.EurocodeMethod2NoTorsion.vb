' Computes the buckling quantities used in the combined bending and compression check, and records
' each step's formula and value in the MyXML_Result report passed in. One routine gets the
' uniform-bending slenderness: it builds the moment factor for Psi = 1, passes it to the elastic
' critical moment routine, and converts that moment into a slenderness using the section modulus
' chosen by section class. A second routine gives the torsional buckling load from the section's
' radii and its torsion and warping constants. The third computes kyy, kzz, kyz and kzy and hands
' them back through its ByRef arguments.
Partial Module MOD_SteelBeamCalculator




    Partial Public Class SteelBeamCalculator

#Region "Interaction Formula"

        ''' <summary>
        ''' Returns the lateral torsional slenderness for uniform bending, and appends the working
        ''' to MyCalc as it goes. NcrY is found first because the moment factor depends on Ned /
        ''' NcrY. That factor is then passed to EC3_Mcr_ElasticCritMoment_LateralTorsionalBuckling,
        ''' and the resulting moment is converted by EC3_LateralTorsional_Buck_LamdaLT.
        ''' </summary>
        Private Function EC3_LateralTorsional_Lamda0(ByRef S As SteelBeam, ByRef MyFy As Double, ByRef B As Beam_Check, ByRef SectionClass As Integer, ByRef MyI As ProjectInformation, ByRef Ned As Double, ByRef MyCalc As MyXML_Result) As Double
            Dim MyCalc2 As New MyXML_Result

            'Elastic critical buckling load
            Dim LkCr As Double = B.Lx * B.Kx
            ' The buckling length is B.Lx scaled by B.Kx. For example, Lx = 6 and Kx = 0.7 give
            ' 4.2, and that length is used with S.Ixx for the load about y.
            Dim NcrY As Double = Euler_Buckling_Load(S.E, S.Ixx, LkCr, MyI, MyCalc, "criY", "y", "yy", "N")

            'cross sectional resistance for uniform bending
            Dim Wy As Double
            ' Class 1 and 2 sections use S.Zxx, which the report labels plastic. Class 3 uses
            ' S.Sxx, which the report labels elastic. The chosen Wy is the modulus passed to the
            ' final slenderness call.
            If SectionClass <= 2 Then
                Wy = S.Zxx
                MyCalc.Add_ThreeParameterMerge("Class 1 or 2, W", "y", "W", "pl.y", "", "", "", "", "", "", "", "", "", "", "", Math.Round(Wy, MyI.RoundSX), MyI.UnitSxx)
            ElseIf SectionClass = 3 Then
                Wy = S.Sxx
                MyCalc.Add_ThreeParameterMerge("Class 3, W", "y", "W", "el.y", "", "", "", "", "", "", "", "", "", "", "", Math.Round(Wy, MyI.RoundSX), MyI.UnitSxx)
            End If

            Dim LambLT As Integer
            Dim AlphaLT As Double
            ' The buckling curve number and its imperfection factor are looked up here and written
            ' to the report.
            LambLT = EC3_ReturnLateralTorsionalBucklingCurve(S, MyCalc)
            AlphaLT = EC3_LateralTorsional_ImperfectionFactor_AlphaLT(LambLT)

            MyCalc.Add_SimpleEqual("Based on lateral torsional buckling curve for " & GREEK_Lamda & "0 , imperfection factor " & GREEK_ALPHA, "LT", Math.Round(AlphaLT, 3), " Table 6.3")

            Dim Lamb0 As Double

            ' Lamda0 is the slenderness under uniform bending, so the end moment ratio Psi is 1.
            Dim Psi As Double = 1


            ' For example, Psi = 1 and Ned/NcrY = 0.2 gives 0.79 + 0.21 + 0.36 * 0.67 * 0.2 =
            ' 1.048.
            Lamb0 = 0.79 + 0.21 * Psi + 0.36 * (Psi - 0.33) * Ned / NcrY

            ' Reports the factor with Psi shown symbolically. The value is the Lamb0 computed just
            ' above.
            MyCalc.Add_OneParameterMergeTwoParameterFraction("C", "m0", "0.79 + 0.21" & GREEK_PSI, "", "+", "0.36(" & GREEK_PSI & " - 0.33) N", "ed", "N", "cri", Math.Round(Lamb0, 3), " Table A.2")

            'Elastic buckling moment for lateral torsinal buckling with compression
            Dim Mcre As Double = EC3_Mcr_ElasticCritMoment_LateralTorsionalBuckling(S, MyFy, MyI, B, Lamb0, MyCalc)

            ' Converts the critical moment into a slenderness using the class-dependent Wy and
            ' MyFy.
            EC3_LateralTorsional_Lamda0 = EC3_LateralTorsional_Buck_LamdaLT(Wy, MyFy, Mcre, MyI)

        End Function

        ''' <summary>
        ''' Torsional buckling aka NcrT
        ''' </summary>
        Private Function EC3_TorsiolalBuckling_NcrT(ByRef S As SteelBeam, ByRef B As Beam_Check, ByRef G As Double, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result) As Double
            ' rX and rY are squared here, so i0 already holds the squared polar radius. NcrT below
            ' divides by it directly without squaring again.
            Dim i0 As Double = S.rX ^ 2 + S.rY ^ 2
            MyCalc.Add_ThreeParameterMergePower("i", "0", "2", "r", "2", "2", "+", "", "r", "z", "2", "", "", "", "", "", Math.Round(i0, MyI.RoundDX), "")
            ' ConvLD scales Lb before the warping term squares it, and ConvFY scales the whole
            ' result. For example, with G J = 100, π² E Cw / Lb² = 20, i0 = 4 and both factors
            ' equal to 1, NcrT = (100 + 20) / 4 = 30.
            EC3_TorsiolalBuckling_NcrT = 1 / i0 * MyI.ConvFY * (G * S.J + Math.PI ^ 2 * S.E * S.Cw / (MyI.ConvLD * B.Lb) ^ 2)
            MyCalc.Add_SimpleEqual("N", "crT", "1/i0^2 (G J + " & GREEK_PI & "^2 E Cw / Lb^2)= " & Math.Round(EC3_TorsiolalBuckling_NcrT, MyI.RoundF), MyI.UnitF)
        End Function

        ''' <summary>
        ''' Interaction Factor Kii Method 2
        ''' </summary>
        Private Function EC3_Interaction_Factor_Kii_Method2_NoTorsion(ByRef S As SteelBeam, ByRef B As Beam_Check, ByRef SectionClass As Integer, ByRef MyFy As Double, ByRef MyI As ProjectInformation, ByRef Ned As Double, ByRef NrK As Double, ByRef Xy As Double, ByRef Xz As Double, ByRef GammaM1 As Double, ByRef LamdaY As Double, ByRef LamdaZ As Double, ByRef kyy As Double, ByRef kzz As Double, ByRef kzy As Double, ByRef kyz As Double, ByRef MyCalc As MyXML_Result) As Double
            ' Computes the four interaction factors and writes them into the caller's kyy, kzz,
            ' kyz and kzy through ByRef. Each formula divides Ned by Xy * NrK / GammaM1 or by Xz *
            ' NrK / GammaM1.
            Dim iy2 As Double
            ' The beam's CmX feeds the y-direction factor and its CmY feeds the z-direction
            ' factor, so the beam's x and y axes map to y and z here.
            Dim Cmy As Double = B.CmX
            Dim CmZ As Double = B.CmY
            Dim NumText(), DenText(), NumSub(), DenSub(), NumSup(), DenSup(), NumPre(), DenPre() As String
            ' Eq is a single-element array that holds the fraction text built for each factor
            ' before it is handed to Add_GenericEquations.
            Dim Eq(0) As String

            ' A class outside 1 to 4 matches no case. In that case the four k factors keep
            ' whatever values the caller passed in.
            Select Case SectionClass
                Case 1, 2
                    MyCalc.Add_SimpleText("Class 1 or 2 interaction factors considered:")
                    ' The slenderness term is capped at 0.8, which is reached once LamdaY is 1.0
                    ' or more. For example, Cmy = 0.9, LamdaY = 0.5 and an axial ratio of 0.4 give
                    ' 0.9 * (1 + 0.3 * 0.4) = 1.008.
                    kyy = Cmy * (1 + Math.Min(LamdaY - 0.2, 0.8) * Ned / (Xy * NrK / GammaM1))

                    ReDim NumText(3)
                    ReDim NumSub(3)
                    ReDim NumSup(3)
                    ReDim NumPre(3)
                    ReDim DenText(2)
                    ReDim DenSub(2)
                    ReDim DenSup(2)
                    ReDim DenPre(2)
                    NumText(0) = "C"
                    NumSub(0) = "my"
                    NumText(1) = "(1+ min(" & GREEK_Lamda
                    NumSub(1) = "y"
                    NumText(2) = "- 0.2, 0.8)"
                    NumSub(2) = ""
                    NumText(3) = "N"
                    NumSub(3) = "ed"
                    DenText(0) = "X"
                    DenSub(0) = "y"
                    DenText(1) = "N"
                    DenSub(1) = "rK"
                    DenText(2) = "/ " & GREEK_GAMMA
                    DenSub(2) = "M1"
                    Eq(0) = MyCalc.Return_FractionGeneric(" ", "", NumPre, NumText, NumSub, NumSup, DenPre, DenText, DenSub, DenSup)
                    MyCalc.Add_GenericEquations("K", "yy", Eq, Math.Round(kyy, 3), " Table B.1")

                    ' Sections with S.Type 1 or 2 use the same form as kyy. Every other type uses
                    ' 2 LamdaZ - 0.6, capped at 1.4. At LamdaZ = 0.5, the term is 0.3 for types 1
                    ' and 2 and 0.4 for other types.
                    If S.Type = 2 Or S.Type = 1 Then
                        kzz = CmZ * (1 + Math.Min(LamdaZ - 0.2, 0.8) * Ned / (Xz * NrK / GammaM1))
                        ReDim NumText(3)
                        ReDim NumSub(3)
                        ReDim NumSup(3)
                        ReDim NumPre(3)
                        ReDim DenText(2)
                        ReDim DenSub(2)
                        ReDim DenSup(2)
                        ReDim DenPre(2)
                        NumText(0) = "C"
                        NumSub(0) = "mz"
                        NumText(1) = "(1+ min(" & GREEK_Lamda
                        NumSub(1) = "z"
                        NumText(2) = "- 0.2, 0.8)"
                        NumSub(2) = ""
                        NumText(3) = "N"
                        NumSub(3) = "ed"
                        DenText(0) = "X"
                        DenSub(0) = "z"
                        DenText(1) = "N"
                        DenSub(1) = "rK"
                        DenText(2) = "/ " & GREEK_GAMMA
                        DenSub(2) = "M1"
                        Eq(0) = MyCalc.Return_FractionGeneric(" ", "", NumPre, NumText, NumSub, NumSup, DenPre, DenText, DenSub, DenSup)
                        MyCalc.Add_GenericEquations("K", "zz", Eq, Math.Round(kzz, 3), " Table B.1")
                    Else
                        kzz = CmZ * (1 + Math.Min(2 * LamdaZ - 0.6, 1.4) * Ned / (Xz * NrK / GammaM1))
                        ReDim NumText(3)
                        ReDim NumSub(3)
                        ReDim NumSup(3)
                        ReDim NumPre(3)
                        ReDim DenText(2)
                        ReDim DenSub(2)
                        ReDim DenSup(2)
                        ReDim DenPre(2)
                        NumText(0) = "C"
                        NumSub(0) = "mz"
                        NumText(1) = "(1+ min(2 " & GREEK_Lamda
                        NumSub(1) = "z"
                        NumText(2) = "- 0.6, 1.4)"
                        NumSub(2) = ""
                        NumText(3) = "N"
                        NumSub(3) = "ed"
                        DenText(0) = "X"
                        DenSub(0) = "z"
                        DenText(1) = "N"
                        DenSub(1) = "rK"
                        DenText(2) = "/ " & GREEK_GAMMA
                        DenSub(2) = "M1"
                        Eq(0) = MyCalc.Return_FractionGeneric(" ", "", NumPre, NumText, NumSub, NumSup, DenPre, DenText, DenSub, DenSup)
                        MyCalc.Add_GenericEquations("K", "zz", Eq, Math.Round(kzz, 3), " Table B.1")
                    End If
                    ' kyz and kzy are derived from the finished kzz and kyy, so these lines must
                    ' stay after both of those are computed. The factor is 0.6 for class 1 and 2.
                    kyz = 0.6 * kzz
                    MyCalc.Add_TwoParameterMultiply("K", "yz", "0.6", "", "K", "zz", Math.Round(kyz, 3), " Table B.1")
                    kzy = 0.6 * kyy
                    MyCalc.Add_TwoParameterMultiply("K", "zy", "0.6", "", "K", "yy", Math.Round(kzy, 3), " Table B.1")
                Case 3, 4
                    MyCalc.Add_SimpleText("Class 3 or 4 interaction factors considered:")
                    ' For class 3 and 4, the slenderness term is 0.6 LamdaY capped at 0.6, reached
                    ' at LamdaY = 1. For example, LamdaY = 0.5 gives 0.3.
                    kyy = Cmy * (1 + Math.Min(0.6 * LamdaY, 0.6) * Ned / (Xy * NrK / GammaM1))
                    ReDim NumText(3)
                    ReDim NumSub(3)
                    ReDim NumSup(3)
                    ReDim NumPre(3)
                    ReDim DenText(2)
                    ReDim DenSub(2)
                    ReDim DenSup(2)
                    ReDim DenPre(2)
                    NumText(0) = "C"
                    NumSub(0) = "my"
                    NumText(1) = "(1+ min(0.6 "
                    NumText(2) = GREEK_Lamda
                    NumSub(2) = "y"
                    NumText(3) = "0.6) N"
                    NumSub(3) = "ed"
                    DenText(0) = "X"
                    DenSub(0) = "y"
                    DenText(1) = "N"
                    DenSub(1) = "rK"
                    DenText(2) = "/ " & GREEK_GAMMA
                    DenSub(2) = "M1"
                    Eq(0) = MyCalc.Return_FractionGeneric(" ", "", NumPre, NumText, NumSub, NumSup, DenPre, DenText, DenSub, DenSup)
                    MyCalc.Add_GenericEquations("K", "yy", Eq, Math.Round(kyy, 3), " Table B.1")

                    ' The kzz report reuses the arrays filled for kyy and changes only the
                    ' subscripts. Any change to the kyy text layout therefore also changes the kzz
                    ' line.
                    kzz = CmZ * (1 + Math.Min(0.6 * LamdaZ, 0.6) * Ned / (Xz * NrK / GammaM1))
                    NumSub(0) = "mz"
                    NumSub(2) = "z"
                    DenSub(0) = "z"
                    Eq(0) = MyCalc.Return_FractionGeneric(" ", "", NumPre, NumText, NumSub, NumSup, DenPre, DenText, DenSub, DenSup)
                    MyCalc.Add_GenericEquations("K", "zz", Eq, Math.Round(kzz, 3), " Table B.1")

                    ' In class 3 and 4, kyz equals kzz with no reduction, and kzy is 0.8 kyy
                    ' instead of 0.6 kyy.
                    kyz = kzz
                    MyCalc.Add_TwoParameterMultiply("K", "yz", "K", "zz", "", "", Math.Round(kzz, 3), " Table B.1")
                    kzy = 0.8 * kyy
                    MyCalc.Add_TwoParameterMultiply("K", "zy", "0.8", "", "K", "yy", Math.Round(kzy, 3), " Table B.1")


            End Select
            Return iy2
        End Function

#End Region

    End Class
End Module
