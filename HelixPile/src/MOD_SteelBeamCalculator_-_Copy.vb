' Runs IS 800 combined axial-and-bending checks for a steel section and writes each step into a
' calculation report through MyCalc as it computes. Every check returns an interaction ratio,
' where a value up to 1 means the combination passes. Each check also writes back, through ByRef
' arguments, the moment and axial capacities left once the other actions are accounted for.
' Section-specific inputs (n, alfa/beta, Klt, ky, kz) are derived before the interaction sum that
' uses them. The compression-buckling check hands its weak-axis interaction to IS800_Check9322_1
' and its strong-axis interaction to IS800_Check9322_2, then keeps the larger ratio.
Imports Microsoft.VisualBasic.Logging
Imports Microsoft.Office.Interop

Partial Module MOD_SteelBeamCalculator


    Partial Class SteelBeamCalculator

        ''' <summary>
        ''' Biaxial interaction for plastic/compact sections: alfa and beta come from the section
        ''' type and the axial ratio n, the ratio is summed as two powered terms, and each reduced
        ''' moment capacity comes from solving that sum for one moment with the other held.
        ''' </summary>
        Private Function IS800_Combined_Check_Class_1_2(ByRef S As SteelBeam, ByRef Ned As Double, ByRef NplRd As Double,
                                                        ByRef MyEd As Double,
                                                        ByRef MnyRd As Double, ByRef MzEd As Double,
                                                        ByRef MnZRD As Double,
                                                        ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef MXdes As Double, ByRef MYdes As Double) As Double

            Dim alfa As Double
            Dim beta As Double
            ' Absolute value, so tension and compression of equal size give the same exponents;
            ' NplRd of zero gives Infinity rather than an error.
            Dim n As Double = Math.Abs(Ned / NplRd)


            'alfa by table 17
            MyCalc.Add_TwoParameterFraction("n", "", "N", "ed", "N", "plRD", Math.Round(n, 3), "")

            ' Section types not matched here leave alfa and beta at 0, so both powered terms below
            ' become 1 and the ratio is 2.
            Select Case S.Type

                Case Is = SteelSectionTypes.DoubleT '=0
                    alfa = 2

                    'beta = 5n(1)
                    beta = (5 * n)
                    ' Lower bound of 1 on beta: n = 0.3 gives 1.5, while n = 0.1 gives 0.5 and is
                    ' lifted to 1.
                    beta = Math.Max(beta, 1)

                    MyCalc.Add_SimpleText("I and H type sections, from Table 17:")
                    MyCalc.Add_SimpleEqual(GREEK_ALPHA, "", "2", "")
                    MyCalc.Add_TwoParameterMaxComma(GREEK_BETA, "", "5 n", "", "1", "", Math.Round(beta, 3), "")

                Case Is = SteelSectionTypes.CompoundHSsection '=2

                    ' n = 0.5 gives 1.66 / (1 - 0.2825) = 2.314; the denominator turns negative
                    ' once 1.13 n² exceeds 1 (n above about 0.94), which the next line maps to 6,
                    ' and a zero denominator gives Infinity, which the cap reduces to 6.
                    alfa = 1.66 / (1 - 1.13 * n ^ 2)
                    If alfa < 0 Then alfa = 6
                    alfa = Math.Min(alfa, 6)
                    beta = alfa
                    MyCalc.Add_SimpleText("HS type sections, from Table 17:")
                    MyCalc.Add_SimpleEqual(GREEK_ALPHA, "", GREEK_BETA, "")
                    MyCalc.Add_TwoParameterFractionExtended(GREEK_ALPHA, "", "1.66", "", "", "1 - 1.13 n", "", "2", Math.Round(alfa, 3), "")

                ' Circle and RHS share one branch, both exponents fixed at 2.
                Case Is = SteelSectionTypes.Circle, SteelSectionTypes.RHS '= 1 and 5
                    alfa = 2
                    beta = 2
                    MyCalc.Add_SimpleText("Pipe section, from  Table 17:")
                    MyCalc.Add_SimpleEqual(GREEK_ALPHA, "", "2", "")
                    MyCalc.Add_SimpleEqual(GREEK_BETA, "", "2", "")
                Case Is = SteelSectionTypes.Channel '=3

                    alfa = 2
                    beta = 1
                    MyCalc.Add_SimpleText("Channel section, from Table 17:")
                    MyCalc.Add_SimpleEqual(GREEK_ALPHA, "", "2", "")
                    MyCalc.Add_SimpleEqual(GREEK_BETA, "", "1", "")

                Case Is = SteelSectionTypes.Angle '=6
                    ' n = 0.5 gives 1.73 + 1.8 × 0.25 = 2.18, used for both exponents.
                    alfa = (1.73 + 1.8 * (n ^ 2))
                    beta = alfa
                    MyCalc.Add_SimpleText("Channel section, from Table 17:")
                    MyCalc.Add_ThreeParameterMerge(GREEK_ALPHA, "", "1.73", "", "", "+", "", "1.8", "", "", "", "n", "", "2", "", Math.Round(alfa, 3), " Table 17")
                    MyCalc.Add_SimpleEqual(GREEK_BETA, "", GREEK_ALPHA, "")

            End Select


            Dim MyEquation(1) As String
            ' The weak-axis term (MyEd/MnyRd) is raised to beta and the strong-axis term
            ' (MzEd/MnZRD) to alfa; ratios 0.5 and 0.6 with beta 1.5 and alfa 2 give 0.354 + 0.36
            ' = 0.714.
            Dim MyFraction As Double = (Math.Abs(MyEd) / MnyRd) ^ beta + ((Math.Abs(MzEd) / MnZRD) ^ alfa)
            Dim MyNumerator(0), MyNumerator2(0), MyNumerator3(0), MyAlpha(0) As String
            Dim MyDenomonator(0), MyDenomonator2(0), MyDenomonator3(0), MyDenAlpha(0) As String

            MyNumerator(0) = "M"
            MyNumerator2(0) = "yEd"
            MyDenomonator(0) = "M"
            MyDenomonator2(0) = "ndy"
            MyNumerator3(0) = GREEK_ALPHA & ".1"
            MyDenomonator3(0) = GREEK_ALPHA & ".1"
            ' Return_FractionGeneric turns the symbol arrays into one report fragment; the arrays
            ' are reused for the second term, so only index 0 is overwritten before the next call.
            MyEquation(0) = MyCalc.Return_FractionGeneric("", "", MyAlpha, MyNumerator, MyNumerator2, MyNumerator3, MyDenAlpha, MyDenomonator, MyDenomonator2, MyNumerator3, GREEK_ALPHA)

            MyNumerator2(0) = "zEd"
            MyDenomonator2(0) = "ndz"
            MyNumerator3(0) = GREEK_ALPHA & ".2"
            MyDenomonator3(0) = GREEK_ALPHA & ".2"
            MyEquation(1) = MyCalc.Return_FractionGeneric("+", "", MyAlpha, MyNumerator, MyNumerator2, MyNumerator3, MyDenAlpha, MyDenomonator, MyDenomonator2, MyNumerator3, GREEK_BETA)

            MyCalc.Add_GenericEquations("Biaxial bending stress check RAT", "bx", MyEquation, Math.Round(MyFraction, 3), " section 9.3.1.1")


            ' Solves the interaction for the weak-axis moment with the strong-axis one held; the
            ' inner Max stops a negative base from giving NaN under the fractional power. MnyRd
            ' 100, z ratio 0.6, alfa 2, beta 1.5: (1 - 0.36)^(1/1.5) = 0.743, so 74.3.
            MYdes = MnyRd * (Math.Max(1 - ((Math.Abs(MzEd) / MnZRD) ^ alfa), 0) ^ (1 / beta))
            MYdes = Math.Max(MYdes, 0)
            MyCalc.Add_SimpleEqual("Weak axis bending capacity, M", "yCAP", Math.Round(MYdes, MyI.RoundM), MyI.UnitM & " section 9.3.1.1")

            ' Mirror of the weak-axis case: the weak-axis term is subtracted and the root taken
            ' with 1/alfa.
            MXdes = MnZRD * (Math.Max(1 - ((Math.Abs(MyEd) / MnyRd) ^ beta), 0) ^ (1 / alfa))
            MXdes = Math.Max(MXdes, 0)
            MyCalc.Add_SimpleEqual("Strong axis bending capacity, M", "zCAP", Math.Round(MXdes, MyI.RoundM), MyI.UnitM & " section 9.3.1.1")


            ' Capacities leave only through MXdes and MYdes; the return value is the ratio alone.
            Return MyFraction
        End Function


        ''' <summary>
        ''' Conservative linear check: the three utilisation ratios are added directly, and each
        ''' capacity is what its own resistance has left after the other two ratios.
        ''' </summary>
        Private Function IS800_CombinedCheck_Simplified(ByRef Ned As Double, ByRef Nd As Double, ByRef Mxx As Double, ByRef Mdy As Double, ByRef Myy As Double, ByRef Mdz As Double, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef MxDES As Double, ByRef MyDES As Double, ByRef FCAPdes As Double) As Double

            ' Any runtime error skips the remaining report output and returns FRACTION as it
            ' stands at that moment.
            On Error GoTo L0


            ' 100 is the value returned if the jump to L0 happens before the sum below is
            ' assigned.
            Dim FRACTION As Double = 100
            ' Ned 200/Nd 1000, Mxx 40/Mdz 200 and Myy 10/Mdy 50 each give 0.2, so the ratio is
            ' 0.6; Mxx is measured against Mdz and Myy against Mdy.
            FRACTION = (Math.Abs(Ned) / Nd + Math.Abs(Mxx) / Mdz + Math.Abs(Myy) / Mdy)



            'assumming that the user wishes to limit the moments funvtion they will need to design with massive amount of axial load

            MxDES = (1 - (Math.Abs(Ned) / Nd) - (Math.Abs(Myy) / Mdy)) * Mdz
            ' With the same numbers, the strong-axis capacity is (1 - 0.2 - 0.2) × 200 = 120, the
            ' weak-axis one (1 - 0.2 - 0.2) × 50 = 30 and the axial one 600; each is clamped at 0
            ' once the other two ratios reach 1.
            MxDES = Math.Max(MxDES, 0)
            MyDES = (1 - (Math.Abs(Ned) / Nd) - (Math.Abs(Mxx) / Mdz)) * Mdy
            MyDES = Math.Max(MyDES, 0)
            FCAPdes = (1 - (Math.Abs(Mxx) / Mdz) - (Math.Abs(Myy) / Mdy)) * Nd
            FCAPdes = Math.Max(FCAPdes, 0)

            ' One report fragment per term; the arrays hold the base letter, subscript and
            ' exponent parts of numerator and denominator.
            Dim MyEquation(2) As String
            Dim MyNumerator(0) As String
            Dim MyNumerator2(0) As String
            Dim MyNumerator3(0) As String
            Dim MyAlpha(0) As String
            Dim MyDenomonator(0) As String
            Dim MyDenomonator2(0) As String
            Dim MyDenomonator3(0) As String
            Dim MyDenAlpha(0) As String


            MyNumerator(0) = "N"
            MyNumerator2(0) = ""
            MyDenomonator(0) = "N"
            MyDenomonator2(0) = "d"
            MyEquation(0) = MyCalc.Return_FractionGeneric("", "", MyAlpha, MyNumerator, MyNumerator2, MyNumerator3, MyDenAlpha, MyDenomonator, MyDenomonator2, MyDenomonator3)

            ' ReDim without Preserve makes fresh arrays with empty slots, so text from the
            ' previous term does not carry into the next fragment.
            ReDim MyNumerator(0)
            ReDim MyNumerator2(0)
            ReDim MyNumerator3(0)
            ReDim MyAlpha(0)
            MyNumerator(0) = "M"
            MyNumerator2(0) = "y"
            ReDim MyDenomonator(0)
            ReDim MyDenomonator2(0)
            ReDim MyDenomonator3(0)
            ReDim MyDenAlpha(0)
            MyDenomonator(0) = "M"
            MyDenomonator2(0) = "dy"
            MyEquation(1) = MyCalc.Return_FractionGeneric("+", "", MyAlpha, MyNumerator, MyNumerator2, MyNumerator3, MyDenAlpha, MyDenomonator, MyDenomonator2, MyDenomonator3)


            MyNumerator(0) = "M"
            MyNumerator2(0) = "z"
            ReDim MyDenomonator(0)
            ReDim MyDenomonator2(0)
            ReDim MyDenomonator3(0)
            ReDim MyDenAlpha(0)
            MyDenomonator(0) = "M"
            MyDenomonator2(0) = "dz"

            MyEquation(2) = MyCalc.Return_FractionGeneric("+", "", MyAlpha, MyNumerator, MyNumerator2, MyNumerator3, MyDenAlpha, MyDenomonator, MyDenomonator2, MyDenomonator3)

            ' First report line shows the check in symbols; the second, below, repeats it with
            ' numbers and the same rounded ratio.
            MyCalc.Add_GenericEquations("Combined stress check RAT", "1", MyEquation, Math.Round(FRACTION, 3), " simple check pg 70")

            ' Cleared again so the numeric pass starts with no symbol subscripts left over.
            ReDim MyNumerator(0)
            ReDim MyNumerator2(0)
            ReDim MyNumerator3(0)
            ReDim MyAlpha(0)
            ReDim MyDenomonator(0)
            ReDim MyDenomonator2(0)
            ReDim MyDenomonator3(0)
            ReDim MyDenAlpha(0)

            ' Values are rounded to the project's force and moment precision and tagged with their
            ' units before being placed in the fractions.
            MyNumerator(0) = Math.Round(Ned, MyI.RoundF) & MyI.UnitF
            MyDenomonator(0) = Math.Round(Nd, MyI.RoundF) & MyI.UnitF
            MyEquation(0) = MyCalc.Return_FractionGeneric("", "", MyAlpha, MyNumerator, MyNumerator2, MyNumerator3, MyDenAlpha, MyDenomonator,
                                                          MyDenomonator2, MyDenomonator3)

            ReDim MyNumerator(0)
            ReDim MyNumerator2(0)
            ReDim MyNumerator3(0)
            ReDim MyAlpha(0)
            MyNumerator(0) = Math.Round(Mxx, MyI.RoundM) & MyI.UnitM
            MyDenomonator(0) = Math.Round(Mdz, 3)
            MyEquation(1) = MyCalc.Return_FractionGeneric("+", "", MyAlpha, MyNumerator, MyNumerator2, MyNumerator3, MyDenAlpha, MyDenomonator,
                                                          MyDenomonator2, MyDenomonator3)


            MyNumerator(0) = Math.Round(Myy, MyI.RoundM) & MyI.UnitM

            ReDim MyDenomonator(0)
            ReDim MyDenomonator2(0)
            ReDim MyDenomonator3(0)
            ReDim MyDenAlpha(0)

            MyDenomonator(0) = Math.Round(Mdy, 3) & MyI.UnitM
            MyEquation(2) = MyCalc.Return_FractionGeneric("+", "", MyAlpha, MyNumerator, MyNumerator2, MyNumerator3, MyDenAlpha, MyDenomonator,
                                                          MyDenomonator2, MyDenomonator3)

            MyCalc.Add_GenericEquations("RAT", "1", MyEquation, Math.Round(FRACTION, 3), " conservative check")


            MyCalc.Add_SimpleEqual("Strong axis moment capacity from above M", "y.cap", Math.Round(MxDES, MyI.RoundM), MyI.UnitM)
            MyCalc.Add_SimpleEqual("Weak axis moment capacity from above M", "z.cap", Math.Round(MyDES, MyI.RoundM), MyI.UnitM)



' Error target: the report may be partial here, but the function still returns normally.
L0:


            Return FRACTION
        End Function


        ''' <summary>
        ''' Member check under combined axial compression, buckling and biaxial bending:
        ''' amplification factors are derived from slenderness and axial ratios, two interaction
        ''' checks are run, and the governing one decides the capacity formulas.
        ''' </summary>
        Private Function IS800_CombinedCheck_CompressionBucklingAndBending_9322(ByRef S As SteelBeam, ByRef MyFy As Double, ByRef SectionClass As Integer, ByRef Ned As Double, ByRef Nrby As Double, ByRef Nrbz As Double, ByRef Mxx As Double, ByRef Mdy As Double, ByRef Myy As Double, ByRef Mdz As Double, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef MxDES As Double, ByRef MyDES As Double, ByRef FCAPdes As Double, ByRef B As Beam_Check, ByRef lamda_y As Double, ByRef lamda_z As Double) As Double

            'The values for Nrby and Nrbz can be taken at the max axial capacity from the main diagram

            'I will try to comply with this tig.british-steel.co.uk/TechnicalInformation/StructuralDesign/StructuralMembers/LateralTorsional/PDF/PG151.pdf


            Dim BETA_FY As Double = MyI.ConvFY * MyI.ConvDX


            ' Signed ratios, unlike the absolute values used in the other checks; Ned 300 against
            ' Nrby 1000 gives ny = 0.3.
            Dim ny As Double = Ned / Nrby
            Dim nz As Double = Ned / Nrbz


            MyCalc.Add_TwoParameterFraction("n", "y", "P", "", "P", "dy", Math.Round(ny, 3), " for weak axis")
            MyCalc.Add_TwoParameterFraction("n", "z", "P", "", "P", "dz", Math.Round(nz, 3), " for strong axis")
            MyCalc.Add_SimpleText("Pdy and Pdz design strength governed by buckling (flexural) for weak and strong axes")
            Dim ZSectionNR As Double

            Dim pDY, pdz, ChmY, ChmX, CB, LamdaLT, Klt As Double

            ' Buckling resistances from the caller serve directly as Pdy and Pdz.
            pDY = Nrby
            pdz = Nrbz


            ' Equivalent-moment factors and Cb come from the Beam_Check settings and feed Klt and
            ' both interaction checks.
            ChmY = B.CmY
            ChmX = B.CmX
            CB = B.Cb


            ' Class 1 and 2 use Zxx, class 3 uses Sxx; any other class leaves the modulus at 0
            ' when it is passed into LamdaLT.
            If SectionClass <= 2 Then
                ZSectionNR = S.Zxx
            ElseIf SectionClass = 3 Then
                ZSectionNR = S.Sxx
            End If

            Dim Mcr As Double


            ' Types 1, 5 and 6 (Circle, RHS, Angle in the enum comments above) skip
            ' lateral-torsional buckling and take Klt = 1.
            If S.Type <> 1 And S.Type <> 6 And S.Type <> 5 Then

                MyCalc.Add_SimpleText("Establish Klt, equations match EC3")
                Mcr = EC3_Mcr_ElasticCritMoment_LateralTorsionalBuckling(S, MyFy, MyI, B, B.Cb, MyCalc)
                'side note, this requires the cm factor, the cb moment factor, the lamda LT factor

                LamdaLT = EC3_LateralTorsional_Buck_LamdaLT(ZSectionNR, MyFy, Mcr, MyI)

                ' Upper limit on the lateral-torsional slenderness, built from Sxx, the unit
                ' factor BETA_FY, fy and Mcr.
                Dim LamdaLTMAX As Double = Math.Sqrt(1.2 * S.Sxx * BETA_FY * MyFy / Mcr)

                MyCalc.Add_ParenthesesTwoParameterFractionExternalPower(GREEK_Lamda, "LT.MAX", "1.2 Fy Z", "ey", "M", "cr", "0.5", Math.Round(LamdaLTMAX, 3), " ")

                LamdaLT = Math.Min(LamdaLT, LamdaLTMAX)

                MyCalc.Add_TwoParameterMinComma(GREEK_Lamda, "LT", GREEK_Lamda, "LT", GREEK_Lamda, "LT.MAX", Math.Round(LamdaLT, 3), " ")


                ' LamdaLT 0.8, ny 0.3 and Cb 1 give 1 - 0.024 / 0.75 = 0.968.
                Klt = 1 - (0.1 * LamdaLT * ny / (CB - 0.25))
                MyCalc.Add_OneParameterMergeTwoParameterFraction("K", "LT", "1", "", "-", "0.1 ny " & GREEK_Lamda, "LT", "Cmlt - 0.25", "", Math.Round(Klt, 3), " factor for lat-torsional buckling")
            Else


                MyCalc.Add_SimpleEqual("K", "LT", "1", " for section not suscceptible to lateral torsional buckling")
                Klt = 1

            End If


            ' Weak-axis amplification: lamda_y 1.2 and ny 0.3 give 1.3, which the next cap of 1 +
            ' 0.8 × 0.3 cuts to 1.24; lamda_y 0.6 gives 1.12 and is kept.
            Dim kY As Double = 1 + ((lamda_y - 0.2) * ny)
            MyCalc.Add_ThreeParameterMerge("K", "y", "1 + (" & GREEK_Lamda, "y", "", "-", "", "0.2)", "", "", "", "n", "y", "", "", Math.Round(kY, 3), " weak axis")

            kY = Math.Min(kY, 1 + (0.8 * ny))
            MyCalc.Add_TwoParameterMinComma("K", "y", "K", "y", "1 + 0.8 n", "y", Math.Round(kY, 3), "")


            ' Same rule for the strong axis, driven by lamda_z and nz.
            Dim kz As Double = 1 + ((lamda_z - 0.2) * nz)
            MyCalc.Add_ThreeParameterMerge("K", "z", "1 + (" & GREEK_Lamda, "z", "", "-", "", "0.2)", "", "", "", "n", "y", "", "", Math.Round(kz, 3), " strong axis")
            kz = Math.Min(kz, 1 + (0.8 * nz))
            MyCalc.Add_TwoParameterMinComma("K", "z", "K", "z", "1 + 0.8 n", "z", Math.Round(kz, 3), "")

            Dim RAT1, RAT2 As Double

            ' The first check pairs Pdy with Klt; the second pairs Pdz with kz and ChmX, and also
            ' receives the weak-axis ky and ChmY.
            RAT1 = IS800_Check9322_1(Ned, pDY, kY, ChmY, Myy, Mdy, Klt, Mxx, Mdz, MyCalc, MyI)
            RAT2 = IS800_Check9322_2(Ned, pdz, kY, ChmY, Myy, Mdy, kz, Mxx, Mdz, MyCalc, MyI, ChmX)

            Dim Frac As Double

            ' Governing ratio; a tie takes the first branch below.
            Frac = Math.Max(RAT1, RAT2)
            If RAT1 >= RAT2 Then
                ' Rearranges the first interaction for the strong-axis moment, dividing by Klt
                ' because Klt multiplies that term.
                MxDES = (1 - ((Math.Abs(Ned) / pDY) + (kY * ChmY * Math.Abs(Myy) / Mdy))) * Mdz / Klt
                MxDES = Math.Max(MxDES, 0)
                MyDES = (1 - (Math.Abs(Ned) / pDY + (Klt * Math.Abs(Mxx) / Mdz))) * Mdy / (kY * ChmY)
                MyDES = Math.Max(MyDES, 0)

                FCAPdes = (1 - ((kY * ChmY * Math.Abs(Myy) / Mdy) + (Klt * Math.Abs(Mxx) / Mdz))) * pDY
                FCAPdes = Math.Max(FCAPdes, 0)
            Else

                ' Second-branch capacities rearrange an interaction in which the weak-axis term
                ' carries 0.6 ky Cmy and the strong-axis term carries kz Cmx, both measured
                ' against Pdz.
                MxDES = (1 - ((Math.Abs(Ned) / pdz) + (0.6 * kY * ChmY * Math.Abs(Myy) / Mdy))) * Mdz / (kz * ChmX)
                MxDES = Math.Max(MxDES, 0)
                MyDES = (1 - (Math.Abs(Ned) / pdz + (ChmX * kz * Math.Abs(Mxx) / Mdz))) * Mdy / (kY * ChmY)
                MyDES = Math.Max(MyDES, 0)
                FCAPdes = (1 - ((0.6 * kY * ChmY * Math.Abs(Myy) / Mdy) + (kz * ChmX * Math.Abs(Mxx) / Mdz))) * pdz
                FCAPdes = Math.Max(FCAPdes, 0)
            End If

            ' The returned ratio is the larger of the two checks, while the capacities come only
            ' from the governing branch.
            Return Frac

        End Function

        ''' <summary>
        ''' Weak-axis interaction for the buckling check: three ratios are summed and reported first
        ''' in symbols, then with numbers.
        ''' </summary>
        Public Function IS800_Check9322_1(ByRef Ned As Double, ByRef Pdy As Double, ByRef Ky As Double, ByRef Cmy As Double, ByRef Myy As Double, ByRef Mdy As Double, ByRef Klt As Double, ByRef Mxx As Double, ByRef Mdz As Double, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Double

            ' Ned is not made absolute here. Ned 200/Pdy 800 = 0.25, plus 1.12 × 0.9 × 20/60 =
            ' 0.336, plus 0.968 × 80/250 = 0.310, gives 0.896.
            Dim Fraction As Double = ((Ned / Pdy) + (Ky * Cmy * Math.Abs(Myy)) / Mdy + (Klt * Math.Abs(Mxx)) / Mdz)



            Dim MyEquation(2) As String
            Dim MyNumerator(0) As String
            Dim MyNumerator2(0) As String
            Dim MyNumerator3(0) As String
            Dim MyAlpha(0) As String
            Dim MyDenomonator(0) As String
            Dim MyDenomonator2(0) As String
            Dim MyDenomonator3(0) As String
            Dim MyDenAlpha(0) As String


            MyNumerator(0) = "N"
            MyNumerator2(0) = "ed"
            MyDenomonator(0) = "P"
            MyDenomonator2(0) = "dy"
            MyEquation(0) = MyCalc.Return_FractionGeneric("", "", MyAlpha, MyNumerator, MyNumerator2, MyNumerator3, MyDenAlpha, MyDenomonator, MyDenomonator2, MyDenomonator3)

            ' Three slots so the numerator prints as the product k_y C_my M_yy.
            ReDim MyNumerator(2)
            ReDim MyNumerator2(2)
            ReDim MyNumerator3(2)
            ReDim MyAlpha(2)
            MyNumerator(0) = "k"
            MyNumerator2(0) = "y"
            MyNumerator(1) = "C"
            MyNumerator2(1) = "my"
            MyNumerator(2) = "M"
            MyNumerator2(2) = "yy"
            ReDim MyDenomonator(0)
            ReDim MyDenomonator2(0)
            ReDim MyDenomonator3(0)
            ReDim MyDenAlpha(0)

            MyDenomonator(0) = "M"
            MyDenomonator2(0) = "dy"
            MyEquation(1) = MyCalc.Return_FractionGeneric("+", "", MyAlpha, MyNumerator, MyNumerator2, MyNumerator3, MyDenAlpha, MyDenomonator, MyDenomonator2, MyDenomonator3)

            ' Two slots for K_LT M_zz; ReDim drops the third factor left from the previous term.
            ReDim MyNumerator(1)
            ReDim MyNumerator2(1)
            ReDim MyNumerator3(1)
            ReDim MyAlpha(1)
            MyNumerator(0) = "K"
            MyNumerator2(0) = "LT"
            MyNumerator(1) = "M"
            MyNumerator2(1) = "zz"
            ReDim MyDenomonator(0)
            ReDim MyDenomonator2(0)
            ReDim MyDenomonator3(0)
            ReDim MyDenAlpha(0)
            MyDenomonator(0) = "M"
            MyDenomonator2(0) = "dz"
            MyEquation(2) = MyCalc.Return_FractionGeneric("+", "", MyAlpha, MyNumerator, MyNumerator2, MyNumerator3, MyDenAlpha, MyDenomonator, MyDenomonator2, MyDenomonator3)


            ' Symbolic line of the report; the numeric line below repeats the same ratio.
            MyCalc.Add_GenericEquations("Combined stress check RAT", "1", MyEquation, Math.Round(Fraction, 3), " pg. 71" & " weak axis check")

            ReDim MyNumerator(0)
            ReDim MyNumerator2(0)
            ReDim MyNumerator3(0)
            ReDim MyAlpha(0)
            ReDim MyDenomonator(0)
            ReDim MyDenomonator2(0)
            ReDim MyDenomonator3(0)
            ReDim MyDenAlpha(0)

            ' Numeric pass: each factor is rounded, forces and moments get their project units,
            ' and ky, Cmy and Klt are shown to 3 decimals.
            MyNumerator(0) = Math.Round(Ned, MyI.RoundF) & MyI.UnitF
            MyDenomonator(0) = Math.Round(Pdy, MyI.RoundF) & MyI.UnitF
            MyEquation(0) = MyCalc.Return_FractionGeneric("", "", MyAlpha, MyNumerator, MyNumerator2, MyNumerator3, MyDenAlpha, MyDenomonator, MyDenomonator2, MyDenomonator3)

            ReDim MyNumerator(2)
            ReDim MyNumerator2(2)
            ReDim MyNumerator3(2)
            ReDim MyAlpha(2)
            MyNumerator(0) = Math.Round(Ky, 3)
            MyNumerator(1) = Math.Round(Cmy, 3)
            MyNumerator(2) = Math.Round(Myy, MyI.RoundM) & MyI.UnitM
            ReDim MyDenomonator(0)
            ReDim MyDenomonator2(0)
            ReDim MyDenomonator3(0)
            ReDim MyDenAlpha(0)

            MyDenomonator(0) = Math.Round(Mdy, MyI.RoundM) & MyI.UnitM
            MyEquation(1) = MyCalc.Return_FractionGeneric("+", "", MyAlpha, MyNumerator, MyNumerator2, MyNumerator3, MyDenAlpha, MyDenomonator, MyDenomonator2, MyDenomonator3)

            ReDim MyNumerator(1)
            ReDim MyNumerator2(1)
            ReDim MyNumerator3(1)
            ReDim MyAlpha(1)
            MyNumerator(0) = Math.Round(Klt, 3)
            MyNumerator(1) = Math.Round(Mxx, MyI.RoundM) & MyI.UnitM
            ReDim MyDenomonator(0)
            ReDim MyDenomonator2(0)
            ReDim MyDenomonator3(0)
            ReDim MyDenAlpha(0)
            MyDenomonator(0) = Math.Round(Mdz, MyI.RoundM) & MyI.UnitM
            MyEquation(2) = MyCalc.Return_FractionGeneric("+", "", MyAlpha, MyNumerator, MyNumerator2, MyNumerator3, MyDenAlpha, MyDenomonator, MyDenomonator2, MyDenomonator3)
            MyCalc.Add_GenericEquations("RAT", "1", MyEquation, Math.Round(Fraction, 3), " ")

            ' Only the ratio is returned, and the caller derives the capacities itself.
            Return Fraction

        End Function


    End Class

End Module
