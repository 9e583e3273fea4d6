' Computes BS 5950 bending and shear resistances for steel beam sections and writes each
' intermediate value as a formatted line into the MyXML_Result report passed in. The class 3
' effective-modulus functions for RHS and CHS sections return a modulus that the caller passes to
' BS5950_Moment_Mb_XX or BS5950_Moment_Mb_YY as ZxEff or ZyEFF. The shear-area functions pick a
' formula by section type, and their result feeds BS5950_Shear_VplRD. That capacity, together with
' the design shear, then goes to BS5950_ReductionInMomentCap_DueToShear to obtain the reduction
' factor rho. Apart from reading UnitConvert, the functions share no state; everything flows
' through parameters and return values.
Imports System.Math
Imports HelixPile.ModMain

Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' Function calculates effective section modulus for class 3 RHS section under pure bending
        ''' </summary>
        ''' <param name="S">Steel section</param>
        ''' <param name="Fy"></param>
        ''' <param name="MyU">Unit system</param>
        ''' <param name="MyCalc">XML output results</param>
        ''' <param name="MyI">Project Information</param>
        ''' <returns>Effective section Z modulus in [m3]</returns>
        ''' <remarks></remarks>
        Private Function BS5950_ZyEff_RSSsection_Class3(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Double

            ' The effective modulus is interpolated linearly in b/T between the elastic modulus
            ' Syy at the class 3 limit (40 epsilon) and the plastic modulus Zyy at the class 2
            ' limit (32 epsilon).
            Dim lamda1, lamda2, lamdap, K1, K2, Zeffy As Double
            Dim Epsilon As Double = 275

            ' The 275 reference strength is used as given when MyU is 2. For any other unit system
            ' it is rescaled by the ratio of the UnitConvert fc factors at indices 1 and MyU - 1,
            ' so it is in the same units as Fy before the square root is taken.
            If MyU <> 2 Then Epsilon *= UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            ' Example: with MyU = 2 and Fy = 355, EpsilonRatio = sqrt(275 / 355) ≈ 0.880, giving
            ' limits of 32 x 0.880 ≈ 28.2 and 40 x 0.880 ≈ 35.2.
            Dim EpsilonRatio As Double = Math.Sqrt(Epsilon / Fy)

            MyCalc.Add_SimpleText("Effective weak axis plastic section modulus according tto 3.5.6.3 for RHS:")

            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "275 MPa", "", "", "F", "y", "", Round(EpsilonRatio, 3), " ", Round(Epsilon, 3), 0, 0, Round(Fy, 3), 1)
            MyCalc.Add_SimpleText("Notations: S = Elastic moduli, Z= plastic in software")

            '32 x epsi
            lamda1 = 32 * EpsilonRatio
            '40 x epsi
            lamda2 = 40 * EpsilonRatio
            MyCalc.Add_TwoParameterMultiply("Flange class 2 limit " & GREEK_BETA, "2f", "32", "", GREEK_Epsilon, "", Round(lamda1, 3), ", Table 11")
            MyCalc.Add_TwoParameterMultiply("Flange class 3 limit " & GREEK_BETA, "3f", "40", "", GREEK_Epsilon, "", Round(lamda2, 3), ", Table 11")

            ' The flange width-to-thickness ratio drives the interpolation below.
            lamdap = S.bf / S.tf

            MyCalc.Add_TwoParameterFractionExtended("b/T = bf/tf", "", "b", "f", "", "t", "w", "", Round(lamdap, 3), " ", Round(S.T, MyI.RoundDX), 1, 1, Round(S.tw, MyI.RoundDX))

            ' K1 is zero when b/T equals the class 3 limit and equals K2 when b/T equals the class
            ' 2 limit.
            K1 = lamda2 / lamdap - 1
            ' K2 is always 40/32 - 1 = 0.25 because the epsilon factor cancels, so K1 / K2 runs
            ' from 0 to 1 across the class 3 band.
            K2 = lamda2 / lamda1 - 1

            ' Example: with limits 28.2 and 35.2 and b/T = 30, K1 = 35.2/30 - 1 ≈ 0.174 and K1/K2
            ' ≈ 0.70, so Zeffy = Syy + 0.70 (Zyy - Syy). For b/T at or below the class 2 limit the
            ' ratio is 1 or more, and Min caps the result at Zyy.
            Zeffy = Min(S.Syy + (S.Zyy - S.Syy) * K1 / K2, S.Zyy)

            Return Zeffy

        End Function

        ''' <summary>
        ''' Computes a class 3 effective strong-axis modulus for circular hollow sections from the
        ''' D/t ratio. The result equals Sxx at D/t = 140 epsilon squared and grows toward the
        ''' plastic Zxx for stockier tubes. Nothing is written to the report.
        ''' </summary>
        Private Function BS5950_ZxEff_CHSsection_Class3(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Double

            Dim lamdaef As Double
            Dim Epsilon As Double = 275

            If MyU <> 2 Then Epsilon *= UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            Dim EpsilonRatio As Double = Math.Sqrt(Epsilon / Fy)

            lamdaef = S.D / S.tP

            ' Example: with EpsilonRatio = 1 and D/t = 100, sqrt(1.4) - 1 ≈ 0.183, and 1.485 x
            ' 0.183 ≈ 0.272, so the result is Sxx + 0.272 (Zxx - Sxx). Min keeps it from exceeding
            ' Zxx.
            Return Min(S.Sxx + 1.485 * ((140 / lamdaef) ^ 0.5 * EpsilonRatio - 1) * (S.Zxx - S.Sxx), S.Zxx)

        End Function

        ''' <summary>
        ''' Applies the same rule as the strong-axis CHS function to the weak-axis moduli Syy and
        ''' Zyy. Both axes of a circular tube share one D/t, so the interpolation factor is
        ''' identical.
        ''' </summary>
        Private Function BS5950_ZyEff_CHSsection_Class3(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Double

            Dim lamdaef As Double
            Dim Epsilon As Double = 275

            If MyU <> 2 Then Epsilon *= UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            Dim EpsilonRatio As Double = Math.Sqrt(Epsilon / Fy)

            lamdaef = S.D / S.tP

            Return Min(S.Syy + 1.485 * ((140 / lamdaef) ^ 0.5 * EpsilonRatio - 1) * (S.Zyy - S.Syy), S.Zyy)

        End Function

        ''' <summary>
        ''' Returns the strong-axis moment capacity as modulus times strength times the ConvFY x
        ''' ConvDX product, divided by GammaM0. The section class chooses which modulus is used.
        ''' </summary>
        Private Function BS5950_Moment_Mb_XX(ByRef S As SteelBeam, ByRef MyFy As Double, ByRef C As Steel_Code, ByRef MyI As ProjectInformation,
                                        ByRef MySectionClass As Integer, ByRef GammaM0 As Double, ByRef MyCalc As MyXML_Result, ByRef subscr As String, subcr2 As String,
                                        ByRef ZxEff As Double) As Double

            Dim Mcx, Epsilon As Double
            Epsilon = MyI.ConvFY * MyI.ConvDX

            ' Classes 1 and 2 use the full plastic modulus Zxx, and class 3 uses the effective
            ' modulus the caller computed beforehand. Any higher class returns zero capacity and
            ' writes a class 4 note to the report.
            If MySectionClass <= 2 Then
                Mcx = S.Zxx * MyFy * Epsilon / GammaM0
                MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".x" & subcr2, "W", "pl.x", "", "p", "b", "", GREEK_GAMMA, "M0", "", Round(Mcx, MyI.RoundM), MyI.UnitM & " Eq. 6.13", Round(S.Zxx, MyI.RoundSX), 1, 1, Round(MyFy, MyI.RoundF), 1, Round(GammaM0, 3))
            ElseIf MySectionClass = 3 Then
                Mcx = ZxEff * MyFy * Epsilon / GammaM0
                MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".x" & subcr2, "W", "el.x.eff", "", "p", "b", "", GREEK_GAMMA, "M0", "", Round(Mcx, MyI.RoundM), MyI.UnitM & " Eq. 6.13", Round(ZxEff, MyI.RoundSX), 1, 1, Round(MyFy, MyI.RoundF), 1, Round(GammaM0, 3))
            Else
                Mcx = 0
                MyCalc.Add_SimpleEqual("M", subscr & ".x" & subcr2, Round(Mcx, MyI.RoundM), MyI.UnitM & " Class 4.")
            End If
            Return Mcx

        End Function

        ''' <summary>
        ''' Weak-axis counterpart of BS5950_Moment_Mb_XX. It uses Zyy for classes 1 and 2 and the
        ''' caller's ZyEFF for class 3, and any other class yields zero.
        ''' </summary>
        Private Function BS5950_Moment_Mb_YY(ByRef S As SteelBeam, ByRef MyFy As Double, ByRef C As Steel_Code, ByRef MyI As ProjectInformation,
                                       ByRef MySectionClass As Integer, ByRef GammaM0 As Double, ByRef MyCalc As MyXML_Result, ByRef subscr As String, ByRef subcr2 As String,
                                       ByRef ZyEFF As Double) As Double

            Dim Mcz, Epsilon As Double
            Epsilon = MyI.ConvFY * MyI.ConvDX

            If MySectionClass <= 2 Then
                Mcz = S.Zyy * MyFy * Epsilon / GammaM0

                MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".y" & subcr2, "W", "pl.y", "", "p", "b", "", GREEK_GAMMA, "M0", "", Round(Mcz, MyI.RoundM), MyI.UnitM & " Eq. 6.13", Round(S.Zyy, MyI.RoundSX), 1, 1, Round(MyFy, MyI.RoundF), 1, Round(GammaM0, 3))
            ElseIf MySectionClass = 3 Then
                Mcz = ZyEFF * MyFy * Epsilon / GammaM0
                MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".y" & subcr2, "W", "el.y.eff", "", "p", "b", "", GREEK_GAMMA, "M0", "", Round(Mcz, MyI.RoundM), MyI.UnitM & " Eq. 6.13", Round(S.Syy, MyI.RoundSX), 1, 1, Round(MyFy, MyI.RoundF), 1, Round(GammaM0, 3))
            Else
                Mcz = 0
                MyCalc.Add_SimpleEqual("M", subscr & ".z" & subcr2, Round(Mcz, MyI.RoundM), MyI.UnitM & " Class 4.")
            End If

            Return Mcz

        End Function

        ''' <summary>
        ''' Rd-ult,v = 0,6 x Av x fy / YMo ……………………3.6.1
        ''' </summary>
        ''' <param name="Av">Av is the shear area as defined in section 4.2.6 with allowance for the presence of holes, 
        ''' if any. The determination of Av is thus based on dimensions rather than areas (see 4.2.6).</param>
        ''' <param name="MyFy"></param>
        ''' <param name="C"></param>
        ''' <param name="MyI"></param>
        ''' <param name="MyCalc"></param>
        ''' <param name="SUBsc"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function BS5950_Shear_VplRD(ByRef Av As Double, ByRef MyFy As Double, ByRef C As Steel_Code, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result, ByRef SUBsc As String) As Double

            '  VplRd =V,plRd

            Dim Vcx As Double

            ' Example: Av = 2000 and MyFy = 275 give 0.6 x 2000 x 275 = 330000 before scaling by
            ' ConvFY.
            Vcx = 0.6 * Av * MyFy * MyI.ConvFY

            MyCalc.Add_TwoParameterMultiply("Shear capacity P", "v." & SUBsc, "0.6 A", "v" & SUBsc, "F", "y", Round(Vcx, MyI.RoundF), " Sec. 4.2.3", Round(0.6 * Av, MyI.RoundA), Round(MyFy, 3))

            Return Vcx
        End Function


        ''' <summary>
        ''' Chooses the strong-axis shear area by section type. Types not listed leave Avx at its
        ''' default of zero, so any shear capacity built from it is also zero.
        ''' </summary>
        Public Function BS5950_ShearArea_Avx(ByRef S As SteelBeam, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Double

            Dim Avx As Double
            Select Case S.Type
                Case SteelSection.RHS
                    ' Removes both flanges from the gross area and adds back a strip tf deep and
                    ' tw + 2(k - tf) wide. The Max that follows keeps the area from falling below
                    ' tw x T.
                    Avx = S.A - 2 * S.bf * S.tf + (S.tw + 2 * (S.k - S.tf)) * S.tf

                    MyCalc.Add_ThreeParameterAdd("Section shear area A", "vy", "A", "st", "", "-", "2 bf tf", "", "", "+", "[tw + 2(k - tf)] tf", "", "", Round(S.A, MyI.RoundA), Round(2 * S.bf * S.tf, MyI.RoundA), Round((S.tw + 2 * (S.k - S.tf)) * S.tf, MyI.RoundA), Round(Avx, MyI.RoundA), " ")

                    Avx = Max(Avx, S.tw * S.T)
                    MyCalc.Add_TwoParameterMultiply("A", "vy", "greater than t", "w", "T", "", Round(Avx, MyI.RoundA), "")


                Case SteelSection.SHS

                    ' Uses the same construction as RHS but subtracts four flange strips instead
                    ' of two.
                    Avx = S.A - 4 * S.bf * S.tf + (S.tw + 2 * (S.k - S.tf)) * S.tf
                    MyCalc.Add_ThreeParameterAdd("Section shear area A", "vy", "A", "st", "", "-", "4 bf tf", "", "", "+", "[tw + 2(k - tf)] tf", "", "", Round(S.A, MyI.RoundA), Round(2 * S.bf * S.tf, MyI.RoundA), Round((S.tw + 2 * (S.k - S.tf)) * S.tf, MyI.RoundA), Round(Avx, MyI.RoundA), " ")
                    Avx = Max(Avx, S.tw * S.T)
                    MyCalc.Add_TwoParameterMultiply("A", "vy", "greater than t", "w", "T", "", Round(Avx, MyI.RoundA), "")

                Case SteelSection.WELDED_BOX
                    ' Welded boxes add back only one (k - tf) allowance instead of two.
                    Avx = S.A - 2 * S.bf * S.tf + (S.tw + (S.k - S.tf)) * S.tf
                    MyCalc.Add_ThreeParameterAdd("Section shear area A", "vy", "A", "st", "", "-", "2 bf tf", "", "", "+", "[tw + (k - tf)] tf", "", "", Round(S.A, MyI.RoundA), Round(2 * S.bf * S.tf, MyI.RoundA), Round((S.tw + (S.k - S.tf)) * S.tf, MyI.RoundA), Round(Avx, MyI.RoundA), " ")
                    Avx = Max(Avx, S.tw * S.T)
                    MyCalc.Add_TwoParameterMultiply("A", "vy", "greater than t", "w", "T", "", Round(Avx, MyI.RoundA), "")

                Case SteelSection.HS
                    ' Splits the gross area in proportion to depth. For example, A = 1000, D = 200
                    ' and bf = 100 give 1000 x 200 / 300 ≈ 667, and BS5950_ShearArea_Avy assigns
                    ' the remaining 333 to the other axis.
                    Avx = S.A * S.D / (S.bf + S.D)
                    MyCalc.Add_TwoParameterFraction("HS section shear area A", "vy", "D x A", "st", "D + b", "f", Round(Avx, MyI.RoundA), "")

                Case SteelSection.CHS 'pipe (3.5.5)
                    ' Circular tubes take 60 percent of the gross area for this axis.
                    Avx = 0.6 * S.A
                    MyCalc.Add_TwoParameterMultiply("Pipe section shear area A", "vy", "0.6", "", "A", "st", Round(Avx, MyI.RoundA), "")

            End Select

            Return Avx


        End Function

        ''' <summary>
        ''' Weak-axis counterpart that removes the web area T x tw from the gross area, twice for
        ''' SHS. Unlisted types return zero.
        ''' </summary>
        Private Function BS5950_ShearArea_Avy(ByRef S As SteelBeam, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Double

            Dim Avy As Double
            Select Case S.Type
                Case SteelSection.RHS 'From 3.5.7 related to BS 5950-1, Clause 4.2.6 Av = A - Σh tw
                    Avy = S.A - S.T * S.tw
                    MyCalc.Add_TwoParameterSubtract("Shear area A", "vz", "A", "st", "T t", "w", Round(Avy, MyI.RoundA), " ")

                Case SteelSection.WELDED_BOX
                    Avy = S.A - S.T * S.tw
                    MyCalc.Add_TwoParameterSubtract("Shear area A", "vz", "A", "st", "T t", "w", Round(Avy, MyI.RoundA), " ")

                Case SteelSection.SHS
                    Avy = S.A - 2 * S.T * S.tw
                    MyCalc.Add_TwoParameterSubtract("Shear area A", "vz", "A", "st", "2 T t", "w", Round(Avy, MyI.RoundA), " ")

                Case SteelSection.HS
                    Avy = S.A * S.bf / (S.bf + S.D)
                    MyCalc.Add_TwoParameterFraction("HS section shear area A", "vz", "D x A", "st", "D + b", "f", Round(Avy, MyI.RoundA), "")

                Case SteelSection.CHS
                    ' On this axis the pipe area is 2A/π, about 0.637 A, rather than the 0.6 A
                    ' used for the strong axis.
                    Avy = 2 * S.A / (Math.PI)
                    MyCalc.Add_TwoParameterMultiply("Pipe section shear area A", "vy", "0.6", "", "A", "st", Round(Avy, MyI.RoundA), "")

            End Select


            Return Avy

        End Function


        ''' <summary>
        '''  8.2.3 Reduction in moment capacity due to shear
        ''' If V,Ed &lt;= 0.6 Pv, no reduction in the design moment resistance is required (due to shear).
        ''' </summary>
        ''' <param name="Ved"></param>
        ''' <param name="VplRD"></param>
        ''' <param name="MyCalc"></param>
        ''' <param name="subsc"></param>
        ''' <returns></returns>
        ''' <remarks>
        ''' </remarks>
        Private Function BS5950_ReductionInMomentCap_DueToShear(ByRef Ved As Double, ByRef VplRD As Double,
                                             ByRef MyCalc As MyXML_Result, ByRef subsc As String) As Double

            ' Returns the factor rho rather than a reduced moment; a value of zero means no
            ' reduction.
            Dim RHO As Double = 0
            MyCalc.Add_SimpleText("Examine if strength needs to be reduced due to shear forces:")

            ' The comparison is inclusive, so Ved exactly equal to 0.6 VplRD still gives rho = 0.
            If Ved <= 0.6 * VplRD Then

                'no reduction in the design moment resistance is required (due to shear). Section 4.2.5.2 BS5950
                RHO = 0

                MyCalc.Add_TwoParameterMultiply("Shear force V", "ed." & subsc, " smaller than 0.6", "", "P", "v." & subsc, 0, "")

            Else
                'If V > 0.6Pv, the reduction in strength due to shear (Cl. 4.2.5.2 BS5950) is taken as the strength of the section based on A = min[ Av , (A - h x tw )], where Av is the area of the shear zone (usually taken as D X tw) and "A" is the gross area of the section.
                'PMC = (1 – ρ) x Pyldc
                'fm = (1 – ρ) x fy
                'ρ = [2V / Pvldc – 1]2          
                RHO = (2 * Ved / VplRD - 1) ^ 2
                ' Example: Ved = 0.8 VplRD gives (1.6 - 1)^2 = 0.36. Just above the 0.6 threshold
                ' rho starts at 0.04, and it reaches 1 when Ved equals VplRD.
                MyCalc.Add_ParenthesesTwoParameterFractionMergeParameterParPower("Reduction in steel strength due to shear RED", "v." & subsc, "2 V", "ed." & subsc, "", "P", "v." & subsc, "", "-", "1", "", "2", Round(RHO, 3), " Sec. 4.2.5.3")

            End If

            Return RHO

        End Function

    End Class
End Module
