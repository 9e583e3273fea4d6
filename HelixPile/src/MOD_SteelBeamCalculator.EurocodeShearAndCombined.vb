' Eurocode 3 strength checks for a steel member: a biaxial bending interaction, plastic shear
' resistance, shear areas about each axis, the moment reduction for high shear, and the general
' axial-plus-bending interaction. Each method computes its value and also appends formatted
' equation lines to the MyXML_Result report, rounding with the ProjectInformation settings. The
' shear-area functions produce the Av that EC3_Shear_VplRD takes, and its VplRD is the input the
' shear-reduction function compares against. The two interaction checks also hand back remaining
' moment (and axial) capacities through ByRef arguments, so callers read those after the call.
Imports HelixPile.MOD_SteelBeamCalculator

Partial Module MOD_SteelBeamCalculator


    Partial Public Class SteelBeamCalculator


        Private Function EC3_Combined_Check_Class_1_2(ByRef S As SteelBeam, ByRef Ned As Double, ByRef NplRd As Double, ByRef MyEd As Double, ByRef MnyRd As Double, ByRef MzEd As Double, ByRef MnZRD As Double, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef MXdes As Double, ByRef MYdes As Double) As Double

            Dim Alpha As Double
            Dim Beta As Double
            ' n is taken as an absolute value, so tension and compression give the same exponents.
            ' A zero NplRd makes the Double division give Infinity or NaN rather than throw.
            Dim EpsY As Double = Math.Abs(Ned / NplRd)

            MyCalc.Add_TwoParameterFraction("n", "", "N", "ed", "N", "plRD", Math.Round(EpsY, 3), "")

            'SELECT TYPE
            Select Case S.Type
                Case SteelBeamType.I_Section, SteelBeamType.H_Section 'I or H
                    Alpha = 2
                    Beta = 5 * EpsY
                    ' β is floored at 1, so at low axial load (n = 0.1 gives 0.5) the weak-axis
                    ' term stays linear.
                    Beta = Math.Max(Beta, 1)
                    MyCalc.Add_SimpleText("I and H type sections, from paragraph 6.2.9.1 (6):")
                    MyCalc.Add_SimpleEqual(GREEK_ALPHA, "", "2", "")
                    MyCalc.Add_TwoParameterMaxComma(GREEK_BETA, "", "5 n", "", "1", "", Math.Round(Beta, 3), "")

                Case SteelBeamType.HS_Section 'rectangular hollow section HS
                    ' α rises steeply as n grows. At n = 0.5 it is 1.66 / 0.7175 = 2.314. Past
                    ' about n = 0.8 it would exceed 6, and past n ≈ 0.94 the denominator turns
                    ' negative, so both cases are clamped to 6.
                    Alpha = 1.66 / (1 - 1.13 * EpsY ^ 2)
                    If Alpha < 0 Or Alpha > 6 Then Alpha = 6
                    Beta = Alpha
                    MyCalc.Add_SimpleText("HS type sections, from paragraph 6.2.9.1 (6):")
                    MyCalc.Add_SimpleEqual(GREEK_ALPHA, "", GREEK_BETA, "")
                    MyCalc.Add_TwoParameterFractionExtended(GREEK_ALPHA, "", "1.66", "", "", "1 - 1.13 n", "", "2", Math.Round(Alpha, 3), "")


                ' Sheet piles share the pipe exponents α = β = 2.
                Case SteelBeamType.Pipe_Section, SteelBeamType.SheetPile
                    Alpha = 2
                    Beta = 2
                    MyCalc.Add_SimpleText("Pipe section, from paragraph 6.2.9.1 (6):")
                    MyCalc.Add_SimpleEqual(GREEK_ALPHA, "", "2", "")
                    MyCalc.Add_SimpleEqual(GREEK_BETA, "", "2", "")

                Case SteelBeamType.U_Section_RvalueUsed
                    Alpha = 2
                    Beta = 1
                    MyCalc.Add_SimpleText("Channel section, from paragraph 6.2.9.1 (6):")
                    MyCalc.Add_SimpleEqual(GREEK_ALPHA, "", "2", "")
                    MyCalc.Add_SimpleEqual(GREEK_BETA, "", "1", "")
            End Select


            'Calculate combined check
            Dim NumParts(1) As String
            ' Moments enter as absolute values, so moment sign never changes the ratio.
            Dim Ans As Double = (Math.Abs(MyEd) / MnyRd) ^ Alpha + (Math.Abs(MzEd) / MnZRD) ^ Beta
            Dim Numerator(0) As String
            Dim Numerator_First_Subscript(0) As String
            Dim Numerator_Second_Subscript(0) As String
            Dim Numerator_Extension(0) As String
            Dim Denominator(0) As String
            Dim Denominator_First_Subscript(0) As String
            Dim Denominator_Extension(0) As String

            Numerator(0) = "M"
            Numerator_First_Subscript(0) = "yEd"
            Denominator(0) = "M"
            Denominator_First_Subscript(0) = "NyRd"
            ' One set of arrays builds both terms. Only the first subscripts change for the
            ' weak-axis term, and the exponent symbol passed last is what differs between them.
            NumParts(0) = MyCalc.Return_FractionGeneric("", "", Numerator_Extension, Numerator, Numerator_First_Subscript, Numerator_Second_Subscript, Denominator_Extension, Denominator, Denominator_First_Subscript, Numerator_Second_Subscript, GREEK_ALPHA)
            Numerator_First_Subscript(0) = "zEd"
            Denominator_First_Subscript(0) = "NzRd"
            NumParts(1) = MyCalc.Return_FractionGeneric("+", "", Numerator_Extension, Numerator, Numerator_First_Subscript, Numerator_Second_Subscript, Denominator_Extension, Denominator, Denominator_First_Subscript, Numerator_Second_Subscript, GREEK_BETA)

            MyCalc.Add_GenericEquations("Biaxial bending stress check RAT", "bx", NumParts, Math.Round(Ans, 3), " Eq. 6.41")

            ' GET THE DESIGN BENDING MOMENT STRENGTH
            MXdes = MnyRd * Math.Max(1 - (Math.Abs(MzEd) / MnZRD) ^ Beta, 0) ^ (1 / Alpha)
            ' The strong-axis capacity is the My that makes Eq. 6.41 exactly 1 for the current Mz.
            ' The inner Max prevents a negative base when Mz alone already exceeds its resistance.
            ' With MnyRd = 100, an Mz ratio of 0.4, β = 1.5 and α = 2: (1 − 0.253)^0.5 = 0.864,
            ' giving 86.4.
            MXdes = Math.Max(MXdes, 0)
            MyCalc.Add_SimpleEqual("Strong axis bending capacity, M", "yCAP", Math.Round(MXdes, MyI.RoundM), MyI.UnitM & " from Eq. 6.41")

            ' This mirrors the strong-axis case with the roles swapped: the weak-axis capacity
            ' assumes the present My and solves for Mz with exponent 1/β.
            MYdes = MnZRD * Math.Max(1 - (Math.Abs(MyEd) / MnyRd) ^ Alpha, 0) ^ (1 / Beta)
            MYdes = Math.Max(MYdes, 0)
            MyCalc.Add_SimpleEqual("Weak axis bending capacity, M", "zCAP", Math.Round(MYdes, MyI.RoundM), MyI.UnitM & " from Eq. 6.41")

            Return Ans

        End Function


        ''' <summary>
        ''' Plastic shear resistance Av·fy·ConvFY / (√3·γM0). ConvFY brings the yield stress into
        ''' the force units used with Av. For example, Av·fy·ConvFY = 1000 with γM0 = 1.0 gives
        ''' 577.4. SUBsc only labels the axis in the report.
        ''' </summary>
        Public Function EC3_Shear_VplRD(ByRef Av As Double, ByRef MyFy As Double, ByRef C As Steel_Code, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result, ByRef SUBsc As String) As Double

            Dim Answer As Double = Av * MyFy * MyI.ConvFY / (Math.Sqrt(3) * C.GammaM0)

            MyCalc.Add_FractionTwoByOneExtended("Shear capacity V", "pl." & SUBsc & "RD", "A", "v" & SUBsc, "", "F", "y", "", "(3)^0.5 " & GREEK_GAMMA, "M0", "", Math.Round(Answer, MyI.RoundF), " Eq. 6.18", Math.Round(Av, MyI.RoundA), 1, 1, Math.Round(MyFy, 3), 1, Math.Round(Math.Sqrt(3) * C.GammaM0, 3))

            Return Answer

        End Function

        ''' <summary>Calculates the shear area Avx/vy for noncircular slender elements in shear.
        ''' Assumes that MySheet is already converted to the required unit system (cm, kN, etc). It returns with m^2 or the unit used in the length of the <paramref name="MySheet"/></summary>
        ''' <param name="S"></param>
        ''' <param name="MyCalc"></param>
        ''' <param name="MyI"></param>
        ''' <param name="MySheet"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function EC3_ShearArea_Avx(ByRef S As SteelBeam, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, Optional ByRef MySheet As SheetPile = Nothing) As Double
            ' ans stays 0 for any section type not listed below.
            Dim ans As Double
            Select Case S.Type
                Case SteelBeamType.I_Section
                    ' The I-section area removes both full flanges from the gross area, then adds
                    ' back a flange-thickness strip of width tw + 2(k − tf) around the web.
                    ans = S.A - 2 * S.bf * S.tf + (S.tw + 2 * (S.k - S.tf)) * S.tf
                    MyCalc.Add_ThreeParameterAdd("Section shear area A", "vy", "A", "st", "", "-", "2 bf tf", "", "", "+", "[tw + 2(k - tf)] tf", "", "", Math.Round(S.A, MyI.RoundA), Math.Round(2 * S.bf * S.tf, MyI.RoundA), Math.Round((S.tw + 2 * (S.k - S.tf)) * S.tf, MyI.RoundA), Math.Round(ans, MyI.RoundA), " ")
                    ' The shear area never drops below the web strip tw·T.
                    ans = Math.Max(ans, S.tw * S.T)
                    MyCalc.Add_TwoParameterMultiply("A", "vy", "greater than t", "w", "T", "", Math.Round(ans, MyI.RoundA), "")


                Case SteelBeamType.U_Section_RvalueUsed
                    ' A channel has a single web-to-flange junction, so only one (k − tf) is added
                    ' back.
                    ans = S.A - 2 * S.bf * S.tf + (S.tw + (S.k - S.tf)) * S.tf
                    MyCalc.Add_ThreeParameterAdd("Section shear area A", "vy", "A", "st", "", "-", "2 bf tf", "", "", "+", "[tw + (k - tf)] tf", "", "", Math.Round(S.A, MyI.RoundA), Math.Round(2 * S.bf * S.tf, MyI.RoundA), Math.Round((S.tw + (S.k - S.tf)) * S.tf, MyI.RoundA), Math.Round(ans, MyI.RoundA), " ")
                    ans = Math.Max(ans, S.tw * S.T)
                    MyCalc.Add_TwoParameterMultiply("A", "vy", "greater than t", "w", "T", "", Math.Round(ans, MyI.RoundA), "")

                ' H sections use the hollow section ratio here, but have their own formula in
                ' EC3_ShearArea_Avy.
                Case SteelBeamType.HS_Section, SteelBeamType.H_Section 'rectangular hollow section HS
                    ' Hollow and H sections take the share of gross area in proportion D / (bf +
                    ' D).
                    ans = S.A * S.D / (S.bf + S.D)
                    MyCalc.Add_TwoParameterFraction("HS section shear area A", "vy", "D x A", "st", "D + b", "f", Math.Round(ans, MyI.RoundA), "")

                Case SteelBeamType.Pipe_Section
' Jump target for sheet piles that have no flange thickness or width, so they fall back to the
' pipe rule.
Pipe_Section_Shear:
                    ' 2A/π is the circular-section shear area.
                    ans = 2 * S.A / Math.PI
                    MyCalc.Add_TwoParameterFraction("Pipe section shear area A", "vy", "2 A", "st", GREEK_PI, "", Math.Round(ans, MyI.RoundA), "")

                Case SteelBeamType.SheetPile
                    ' For SheetPile types MySheet must be supplied; left at Nothing, reading its
                    ' Tf throws a NullReferenceException.
                    If MySheet.Tf = 0 Or MySheet.b = 0 Then
                        GoTo Pipe_Section_Shear
                    End If

                    ' Starts from the sheet's web area h·Tw, before scaling to the member.
                    ans = MySheet.h * MySheet.Tw

                    ' This ratio of member area to sheet area is reported as the wall spacing.
                    Dim Fraction As Double = S.A / MySheet.A

                    MyCalc.Add_TwoParameterMultiply("Sheet shear area A", "vx", "h", "sheet", "t", "w", Math.Round(ans, MyI.RoundA), " flange over sheet pile spacing b")

                    MyCalc.Add_SimpleEqual("Wall spacing s", "wall", Math.Round(Fraction, 3), MyI.UnitL)

                    ' The web area is scaled by the spacing over the sheet width b, with ConvDX
                    ' converting b to the length units. For example, 50 × 1.2 / 0.6 = 100.
                    ans *= Fraction / (MySheet.b * MyI.ConvDX)

                    MyCalc.Add_FractionTwoByOne("A", "vx", "A", "vx", "", "s", "wall", "", "sheet", "b", "", Math.Round(ans, MyI.RoundA), MyI.UnitA)
            End Select

            Return ans

        End Function

        ''' <summary>
        ''' Shear area about the other axis. It returns 0 for unlisted types and uses the same
        ''' report style as EC3_ShearArea_Avx.
        ''' </summary>
        Private Function EC3_ShearArea_Avy(ByRef S As SteelBeam, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim ans As Double
            Select Case S.Type
                Case SteelBeamType.I_Section
                    ans = S.A - S.T * S.tw
                    MyCalc.Add_TwoParameterSubtract("Shear area A", "vz", "A", "st", "T t", "w", Math.Round(ans, MyI.RoundA), " ")

                Case SteelBeamType.H_Section
                    ans = S.A - 2 * S.T * S.tw
                    MyCalc.Add_TwoParameterSubtract("Shear area A", "vz", "A", "st", "2 T t", "w", Math.Round(ans, MyI.RoundA), " ")

                Case SteelBeamType.U_Section_RvalueUsed
                    ans = S.A - S.T * S.tw
                    MyCalc.Add_TwoParameterSubtract("Shear area A", "vz", "A", "st", "T t", "w", Math.Round(ans, MyI.RoundA), " ")

                Case SteelBeamType.HS_Section
                    ' Hollow sections use the complementary share bf / (bf + D) of the gross area
                    ' here.
                    ans = S.A * S.bf / (S.bf + S.D)
                    MyCalc.Add_TwoParameterFraction("HS section shear area A", "vz", "D x A", "st", "D + b", "f", Math.Round(ans, MyI.RoundA), "")

                Case SteelBeamType.Pipe_Section, SteelBeamType.SheetPile
                    ans = 2 * S.A / Math.PI
                    MyCalc.Add_TwoParameterFraction("Pipe section shear area A", "vz", "2 A", "st", GREEK_PI, "", Math.Round(ans, MyI.RoundA), "")
            End Select
            Return ans
        End Function


        ''' <summary>
        ''' Returns the Eq. 6.29 reduction factor ρ. It is 0 while Ved is below half of VplRD, and
        ''' otherwise (2Ved/VplRD − 1)². For example, Ved = 0.75·VplRD gives 0.25, and Ved = VplRD
        ''' gives 1. Ved is not made absolute, so a negative value always takes the zero branch.
        ''' </summary>
        Private Function EC3_ReductionInMomentCap_DueToShear(ByRef Ved As Double, ByRef VplRD As Double, ByRef MyCalc As MyXML_Result, ByRef subsc As String) As Double
            Dim Answer As Double = 0

            MyCalc.Add_SimpleText("Examine if strength needs to be reduced due to shear forces:")
            If Ved < 0.5 * VplRD Then
                Answer = 0
                MyCalc.Add_TwoParameterMultiply("Shear force V", "ed." & subsc, " smaller than 0.5", "", "V", "pl." & subsc & ".RD", 0, "")
            Else
                Answer = (2 * Ved / VplRD - 1) ^ 2
                MyCalc.Add_ParenthesesTwoParameterFractionMergeParameterParPower("Reduction in steel strength due to shear RED", "v." & subsc, "2 V", "ed." & subsc, "", "V", "pl." & subsc & "RD", "", "-", "1", "", "2", Math.Round(Answer, 3), "Eq. 6.29")
            End If

            Return Answer
        End Function


        Private Function EC3_CombinedCheck_General_EQ_661(ByRef Ned As Double, ByRef Xy As Double, ByRef Nrk As Double, ByRef Kyy As Double, ByRef MyED As Double, ByRef DMyED As Double, ByRef Xlt As Double, ByRef MyRK As Double, ByRef Kyz As Double, ByRef MzEd As Double, ByRef DMzED As Double, ByRef MzRK As Double, ByRef GammaM1 As Double, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef MxDES As Double, ByRef MyDES As Double, ByRef FCAPdes As Double) As Double

            ' Any runtime error jumps to L0, and the function then returns whatever value it holds
            ' at that moment. Because 100 is assigned first, a failure while evaluating the ratio
            ' returns 100, and the ByRef capacities may be left untouched.
            On Error GoTo L0
            EC3_CombinedCheck_General_EQ_661 = 100

            ' The ratio is the sum of three terms: axial load over χy·Nrk/γM1, Kyy times the
            ' strong-axis moment (including its ΔM shift) over χLT·MyRK/γM1, and Kyz times the
            ' weak-axis moment over MzRK/γM1. For example, terms of 0.3 + 0.4 + 0.2 give 0.9.
            EC3_CombinedCheck_General_EQ_661 = Math.Abs(Ned) / (Xy * Nrk / GammaM1) + Kyy * Math.Abs(MyED + DMyED) / (Xlt * MyRK / GammaM1) + Kyz * Math.Abs(MzEd + DMzED) / (MzRK / GammaM1)

            ' GET THE DESIGN BENDING MOMENT STRENGTH
            MxDES = (1 - (Math.Abs(Ned) / (Xy * Nrk / GammaM1)) - Kyz * Math.Abs(MzEd + DMzED) / (MzRK / GammaM1)) * (Xlt * MyRK / GammaM1) / Kyy
            ' Strong-axis capacity is the share of the ratio left after the axial and weak-axis
            ' terms, converted back to a moment. For example, (1 − 0.3 − 0.2) × 200 / Kyy with Kyy
            ' = 1 gives 100. Negative results are clamped to 0.
            MxDES = Math.Max(MxDES, 0)

            ' Weak-axis capacity works the same way, keeping the axial and strong-axis terms.
            MyDES = (1 - (Math.Abs(Ned) / (Xy * Nrk / GammaM1)) - Kyy * Math.Abs(MyED + DMyED) / (Xlt * MyRK / GammaM1)) * (MzRK / GammaM1) / Kyz
            MyDES = Math.Max(MyDES, 0)

            ' Axial capacity keeps both bending terms and converts the remaining share into a
            ' force through χy·Nrk/γM1.
            FCAPdes = (1 - (Kyy * Math.Abs(MyED + DMyED) / (Xlt * MyRK / GammaM1)) - Kyz * Math.Abs(MzEd + DMzED) / (MzRK / GammaM1)) * (Xy * Nrk / GammaM1)
            FCAPdes = Math.Max(FCAPdes, 0)

            ' Symbol arrays for the three report fractions. Each index is one printed piece, with
            ' its subscripts stored at the same index.
            Dim NumParts(2) As String
            Dim Numerator(0) As String
            Dim Numerator_Extension(0) As String
            Dim Numerator_First_Subscript(0) As String
            Dim Numerator_Second_Subscript(0) As String
            Dim Denominator(2) As String
            Dim Denominator_Extension(2) As String
            Dim Denominator_First_Subscript(2) As String
            Dim Denominator_Second_Subscript(2) As String


            Numerator(0) = "N"
            Numerator_First_Subscript(0) = "ed"
            Denominator(0) = "X"
            Denominator_First_Subscript(0) = "y"
            Denominator(1) = "N"
            Denominator_First_Subscript(1) = "rk"
            Denominator(2) = "/" & GREEK_GAMMA
            Denominator_First_Subscript(2) = "M1"

            NumParts(0) = MyCalc.Return_FractionGeneric("", "", Numerator_Extension, Numerator, Numerator_First_Subscript, Numerator_Second_Subscript, Denominator_Extension, Denominator, Denominator_First_Subscript, Denominator_Second_Subscript)

            ' ReDim without Preserve empties the numerator arrays and resizes them to four pieces
            ' for K(M + ΔM).
            ReDim Numerator(3)
            ReDim Numerator_First_Subscript(3)
            ReDim Numerator_Second_Subscript(3)
            ReDim Numerator_Extension(3)

            Numerator(0) = "K"
            Numerator_First_Subscript(0) = "yy"
            Numerator(1) = "(M"
            Numerator_First_Subscript(1) = "yED"
            Numerator(2) = "+ " & GREEK_DELTA_CAP & "M"
            Numerator_First_Subscript(2) = "yED"
            Numerator(3) = ")"

            ' Only indices 0 and 1 are overwritten, so index 2 still holds "/γM1" from the first
            ' term and the strong-axis denominator prints as χLT·MyRK/γM1.
            Denominator(0) = "X"
            Denominator_First_Subscript(0) = "LT"
            Denominator(1) = "M"
            Denominator_First_Subscript(1) = "yRK"

            NumParts(1) = MyCalc.Return_FractionGeneric("+", "", Numerator_Extension, Numerator, Numerator_First_Subscript, Numerator_Second_Subscript, Denominator_Extension, Denominator, Denominator_First_Subscript, Denominator_Second_Subscript)

            Numerator(0) = "K"
            Numerator_First_Subscript(0) = "yz"
            Numerator(1) = "(M"
            Numerator_First_Subscript(1) = "zED"
            Numerator(2) = "+ " & GREEK_DELTA_CAP & "M"
            Numerator_First_Subscript(2) = "zED"
            Numerator(3) = ")"

            ' Shrinking to two slots drops the χ piece, because the weak-axis term has no
            ' reduction factor.
            ReDim Denominator(1)
            ReDim Denominator_First_Subscript(1)
            ReDim Denominator_Second_Subscript(1)
            ReDim Denominator_Extension(1)

            Denominator(0) = "M"
            Denominator_First_Subscript(0) = "zRK"
            Denominator(1) = "/" & GREEK_GAMMA
            Denominator_First_Subscript(1) = "M1"

            NumParts(2) = MyCalc.Return_FractionGeneric("+", "", Numerator_Extension, Numerator, Numerator_First_Subscript, Numerator_Second_Subscript, Denominator_Extension, Denominator, Denominator_First_Subscript, Denominator_Second_Subscript)

            MyCalc.Add_GenericEquations("Combined stress check RAT", "1", NumParts, Math.Round(EC3_CombinedCheck_General_EQ_661, 3), " Eq. 6.61")

            ' A second pass prints the same three fractions with the numeric values substituted
            ' for the symbols.
            ReDim Numerator(0)
            ReDim Numerator_First_Subscript(0)
            ReDim Numerator_Second_Subscript(0)
            ReDim Numerator_Extension(0)
            ReDim Denominator(2)
            ReDim Denominator_First_Subscript(2)
            ReDim Denominator_Second_Subscript(2)
            ReDim Denominator_Extension(2)

            ' Rounded numbers are joined with their unit strings through implicit string
            ' conversion.
            Numerator(0) = Math.Round(Ned, MyI.RoundF) & MyI.UnitF

            Denominator(0) = Math.Round(Xy, 3)
            Denominator(1) = Math.Round(Nrk, MyI.RoundF) & MyI.UnitF
            Denominator(2) = "/" & Math.Round(GammaM1, 3)

            NumParts(0) = MyCalc.Return_FractionGeneric("", "", Numerator_Extension, Numerator, Numerator_First_Subscript, Numerator_Second_Subscript, Denominator_Extension, Denominator, Denominator_First_Subscript, Denominator_Second_Subscript)

            ReDim Numerator(3)
            ReDim Numerator_First_Subscript(3)
            ReDim Numerator_Second_Subscript(3)
            ReDim Numerator_Extension(3)

            Numerator(0) = Math.Round(Kyy, 3)
            Numerator(1) = "(" & Math.Round(MyED, MyI.RoundM) & MyI.UnitM
            Numerator(2) = "+ " & Math.Round(DMyED, MyI.RoundM) & MyI.UnitM
            Numerator(3) = ")"

            ' As in the symbolic pass, Denominator(2) keeps the "/γM1" value set for the axial
            ' term.
            Denominator(0) = Math.Round(Xlt, 3)
            Denominator(1) = Math.Round(MyRK, MyI.RoundM) & MyI.UnitM

            NumParts(1) = MyCalc.Return_FractionGeneric("+", "", Numerator_Extension, Numerator, Numerator_First_Subscript, Numerator_Second_Subscript, Denominator_Extension, Denominator, Denominator_First_Subscript, Denominator_Second_Subscript)

            Numerator(0) = Math.Round(Kyz, 3)
            Numerator(1) = "(" & Math.Round(MzEd, MyI.RoundM) & MyI.UnitM
            Numerator(2) = "+ " & Math.Round(DMzED, MyI.RoundM) & MyI.UnitM
            Numerator(3) = ")"

            ReDim Denominator(1)
            ReDim Denominator_First_Subscript(1)
            ReDim Denominator_Second_Subscript(1)
            ReDim Denominator_Extension(1)
            Denominator(0) = Math.Round(MzRK, MyI.RoundM) & MyI.UnitM
            Denominator(1) = "/" & Math.Round(GammaM1, 3)

            NumParts(2) = MyCalc.Return_FractionGeneric("+", "", Numerator_Extension, Numerator, Numerator_First_Subscript, Numerator_Second_Subscript, Denominator_Extension, Denominator, Denominator_First_Subscript, Denominator_Second_Subscript)

            ' The same ratio is printed again, now with the numeric breakdown.
            MyCalc.Add_GenericEquations("RAT", "1", NumParts, Math.Round(EC3_CombinedCheck_General_EQ_661, 3), " Eq. 6.61")

            MyCalc.Add_SimpleEqual("Strong axis moment capacity from 6.61 M", "y.cap.61", Math.Round(MxDES, MyI.RoundM), MyI.UnitM)

            MyCalc.Add_SimpleEqual("Weak axis moment capacity from 6.61 M", "z.cap.61", Math.Round(MyDES, MyI.RoundM), MyI.UnitM)

' Reached both after normal completion and from the error handler.
L0:
        End Function


    End Class


End Module
