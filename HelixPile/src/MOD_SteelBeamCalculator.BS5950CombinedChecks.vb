' Computes combined axial-plus-bending interaction ratios for steel members and, from each ratio,
' solves back for the moment or axial load that would bring it to exactly 1. The three Private
' checks also write their working into the shared MyXML_Result. Each writes the formula once with
' symbols and once with rounded numbers, then records the spare moment capacities. The Public
' H-section checks return only the ratio and fill ByRef capacities, with no report output.
' BS5950_Mbx_Buckling supplies a bending resistance that is cut down only when slenderness exceeds
' its limit.
Imports System.Math
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_XmlResults

Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' Combined stress check at Table 19 - compound  less than 28 deg.
        ''' </summary>
        Private Function BS5950_CombinedCheck_General_1(ByRef Ned As Double,
                                                        ByRef Nrk As Double,
                                                        ByRef mmxx As Double, ByRef Mxx As Double, ByRef MxRK As Double,
                                                        ByRef mmyy As Double, ByRef Myy As Double, ByRef MyRK As Double,
                                                        ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation,
                                                        ByRef MxDES As Double, ByRef MyDES As Double, ByRef FCAPdes As Double,
                                                        ByRef Fy As Double, ByRef WelXX As Double, ByRef WelYY As Double) As Double


            ' Any runtime error jumps to L0 and leaves the function. The return value is whatever
            ' was assigned last: 100 if the ratio line never completed, or the ratio with part of
            ' the report unwritten. The ByRef outputs may also be only partly updated.
            On Error GoTo L0
            ' Check rit 4.8.3.3

            BS5950_CombinedCheck_General_1 = 100
            ' A) Member under compressive loading
            BS5950_CombinedCheck_General_1 = Abs(Ned) / Nrk + mmxx * Abs(Mxx) / MxRK + mmyy * Abs(Myy) / MyRK
            ' Solves the interaction equation for the strong-axis moment, holding the axial and
            ' weak-axis terms fixed. Example: N=100, Nrk=500 (0.2); my=1, My=10, MyRK=100 (0.1);
            ' MxRK=200, mx=0.8 gives (1-0.2-0.1)*200/0.8 = 175.
            MxDES = (1 - Abs(Ned) / Nrk - mmyy * Abs(Myy) / MyRK) * MxRK / mmxx
            ' When the other two terms already reach 1 or more, the solved capacity is negative,
            ' so it is clamped to zero.
            MxDES = System.Math.Max(MxDES, 0)
            ' Same back-solve for the weak axis, with the axial and strong-axis terms held fixed.
            MyDES = (1 - Abs(Ned) / Nrk - mmxx * Abs(Mxx) / MxRK) * MyRK / mmyy
            MyDES = System.Math.Max(MyDES, 0)
            ' Axial capacity left when both moment terms are held. With the figures above it is
            ' (1-0.2-0.1)*500 = 350.
            FCAPdes = (1 - mmxx * Abs(Mxx) / MxRK - mmyy * Abs(Myy) / MyRK) * Nrk
            FCAPdes = System.Math.Max(FCAPdes, 0)


            ' Holds the three fraction strings (axial, strong-axis and weak-axis terms) that are
            ' passed together to Add_GenericEquations as one sum.
            Dim Index(2) As String
            Dim Symbol(), Subscript(), Superscript(), Prefix() As String
            Dim NumSymbol(), NumSubscript(), NumSuperscript(), NumPrefix() As String

            ' ReDim without Preserve empties the arrays, so Prefix and Superscript stay blank for
            ' every term built after this.
            ReDim Symbol(0), Subscript(0), Superscript(0), Prefix(0)
            ReDim NumSymbol(0), NumSubscript(0), NumSuperscript(0), NumPrefix(0)

            Symbol(0) = "F" : Subscript(0) = "c"
            NumSymbol(0) = "P" : NumSubscript(0) = "c"
            ' The first term has an empty leading operator; the following terms pass "+" so that
            ' the rendered fractions read as a sum.
            Index(0) = MyCalc.Return_FractionGeneric("", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)

            ' Two numerator slots give the product of the moment factor and the moment.
            ' Re-dimensioning clears the subscripts left over from the axial term.
            ReDim Symbol(1), Subscript(1), Superscript(1), Prefix(1)
            Symbol(0) = "m" : Subscript(0) = "x"
            Symbol(1) = "M" : Subscript(1) = "xx"
            ReDim NumSymbol(1), NumSubscript(1), NumSuperscript(1), NumPrefix(1)
            NumSymbol(0) = "p" : NumSubscript(0) = "y"
            ' The denominator is shown as py times Wel, while the computed ratio divides by MxRK.
            NumSymbol(1) = "W" : NumSubscript(1) = "el.x"
            Index(1) = MyCalc.Return_FractionGeneric("+", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)

            ' Symbol and Subscript are reused without ReDim, because both slots are overwritten
            ' for the weak-axis term.
            Symbol(0) = "m" : Subscript(0) = "y"
            Symbol(1) = "M" : Subscript(1) = "yy"
            ReDim NumSymbol(1), NumSubscript(1), NumSuperscript(1), NumPrefix(1)
            NumSymbol(0) = "p" : NumSubscript(0) = "y"
            NumSymbol(1) = "W" : NumSubscript(1) = "el.y"
            Index(2) = MyCalc.Return_FractionGeneric("+", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)


            ' Records the symbolic form of the equation with the ratio rounded to 3 decimals.
            MyCalc.Add_GenericEquations("Combined stress check RAT", "1", Index, Math.Round(BS5950_CombinedCheck_General_1, 3), " 4.8.3.3.1, pg. 102")


            ' Second pass: the same three fractions rebuilt from rounded numeric values with
            ' units, reusing Index.
            ReDim Symbol(0), Subscript(0), Superscript(0), Prefix(0)
            ReDim NumSymbol(1), NumSubscript(1), NumSuperscript(1), NumPrefix(1)
            Symbol(0) = Math.Round(Ned, MyI.RoundF) & MyI.UnitF
            ' The denominator array has two slots, and the second holds a single space beside the
            ' resistance value.
            NumSymbol(0) = Math.Round(Nrk, MyI.RoundF) & MyI.UnitF : NumSymbol(1) = " "
            Index(0) = MyCalc.Return_FractionGeneric("", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)

            ' This ReDim clears Subscript, so the numeric terms carry no subscripts. Numbers are
            ' concatenated with unit strings and converted implicitly to String.
            ReDim Symbol(1), Subscript(1), Superscript(1), Prefix(1)
            Symbol(0) = Math.Round(mmxx, 3) : Symbol(1) = Math.Round(Mxx, MyI.RoundM) & MyI.UnitM

            NumSymbol(0) = Math.Round(Fy, 3) & MyI.UnitFy
            NumSymbol(1) = Math.Round(WelXX, MyI.RoundSX) & MyI.UnitSxx
            Index(1) = MyCalc.Return_FractionGeneric("+", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)

            ' Symbol is overwritten in place. Subscript is still empty from the ReDim above.
            Symbol(0) = Math.Round(mmyy, 3) : Symbol(1) = Math.Round(Myy, MyI.RoundM) & MyI.UnitM

            ReDim NumSymbol(1), NumSubscript(1), NumSuperscript(1), NumPrefix(1)
            NumSymbol(0) = Math.Round(Fy, 3) & MyI.UnitFy
            NumSymbol(1) = Math.Round(WelYY, MyI.RoundSX) & MyI.UnitSxx
            Index(2) = MyCalc.Return_FractionGeneric("+", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)

            ' The numeric rendering is labelled "RAT" with index "1", which pairs it with the
            ' symbolic line above.
            MyCalc.Add_GenericEquations("RAT", "1", Index, Math.Round(BS5950_CombinedCheck_General_1, 3), " 4.8.3.3.1")

            ' The "x.cap.1" and "y.cap.1" keys keep these capacities apart from the "2" and "61"
            ' entries written by the other checks.
            MyCalc.Add_SimpleEqual("Strong axis moment capacity from above M", "x.cap.1", Math.Round(MxDES, MyI.RoundM), MyI.UnitM)
            MyCalc.Add_SimpleEqual("Weak axis moment capacity from above M", "y.cap.1", Math.Round(MyDES, MyI.RoundM), MyI.UnitM)

L0:

        End Function

        ''' <summary>
        ''' Combined stress check at Table 19 - Slander  greater than 28 deg and Moment less than Mb
        ''' </summary>
        Private Function BS5950_CombinedCheck_General_2(ByRef Ned As Double,
                                                        ByRef Nrky As Double,
                                                        ByRef Mxx As Double, ByRef mLT As Double, ByRef MbRK As Double,
                                                        ByRef mmyy As Double, ByRef Myy As Double, ByRef MyRK As Double,
                                                        ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation,
                                                        ByRef MxDES As Double, ByRef MyDES As Double, ByRef FCAPdes As Double,
                                                        ByRef Fy As Double, ByRef WelXX As Double, ByRef WelYY As Double) As Double


            ' The error handling matches the first check: an early failure returns 100, and a
            ' later one returns the ratio with partial output.
            On Error GoTo L0
            ' Check rit 4.8.3.3

            BS5950_CombinedCheck_General_2 = 100
            ' A) Member under compressive loading

            BS5950_CombinedCheck_General_2 = Abs(Ned) / Nrky + mLT * Abs(Mxx) / MbRK + mmyy * Abs(Myy) / MyRK
            ' Lateral-torsional form: the strong-axis term uses mLT and MbRK in place of mx and
            ' MxRK. Example: N/Nrky=0.3, my*My/MyRK=0.2, MbRK=150, mLT=0.9 gives (1-0.5)*150/0.9 ≈
            ' 83.3.
            MxDES = (1 - Abs(Ned) / Nrky - mmyy * Abs(Myy) / MyRK) * MbRK / mLT
            MxDES = System.Math.Max(MxDES, 0)
            MyDES = (1 - Abs(Ned) / Nrky - mLT * Abs(Mxx) / MbRK) * MyRK / mmyy
            MyDES = System.Math.Max(MyDES, 0)
            ' The axial capacity is measured against Nrky, so it is limited by the same resistance
            ' used in the ratio.
            FCAPdes = (1 - mLT * Abs(Mxx) / MbRK - mmyy * Abs(Myy) / MyRK) * Nrky
            FCAPdes = System.Math.Max(FCAPdes, 0)


            Dim Index(2) As String
            Dim Symbol(), Subscript(), Superscript(), Prefix() As String
            Dim NumSymbol(), NumSubscript(), NumSuperscript(), NumPrefix() As String

            ReDim Symbol(0), Subscript(0), Superscript(0), Prefix(0)
            ReDim NumSymbol(0), NumSubscript(0), NumSuperscript(0), NumPrefix(0)

            Symbol(0) = "F" : Subscript(0) = "c"
            NumSymbol(0) = "P" : NumSubscript(0) = "cy"
            Index(0) = MyCalc.Return_FractionGeneric("", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)

            ReDim Symbol(1), Subscript(1), Superscript(1), Prefix(1)
            Symbol(0) = "m" : Subscript(0) = "LT"
            Symbol(1) = "M" : Subscript(1) = "LT"
            ' The strong-axis denominator is a single symbol here, so only one slot is allocated.
            ReDim NumSymbol(0), NumSubscript(0), NumSuperscript(0), NumPrefix(0)
            NumSymbol(0) = "M" : NumSubscript(0) = "b"
            Index(1) = MyCalc.Return_FractionGeneric("+", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)

            Symbol(0) = "m" : Subscript(0) = "y"
            Symbol(1) = "M" : Subscript(1) = "yy"
            ReDim NumSymbol(1), NumSubscript(1), NumSuperscript(1), NumPrefix(1)
            NumSymbol(0) = "p" : NumSubscript(0) = "y"
            NumSymbol(1) = "W" : NumSubscript(1) = "el.y"
            Index(2) = MyCalc.Return_FractionGeneric("+", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)


            MyCalc.Add_GenericEquations("Combined stress check RAT", "1", Index, Math.Round(BS5950_CombinedCheck_General_2, 3), " 4.8.3.3.1, pg. 102")


            ReDim Symbol(0), Subscript(0), Superscript(0), Prefix(0)
            ' The numeric axial term uses one-slot denominators, so it has no blank second slot.
            ReDim NumSymbol(0), NumSubscript(0), NumSuperscript(0), NumPrefix(0)
            Symbol(0) = Math.Round(Ned, MyI.RoundF) & MyI.UnitF
            NumSymbol(0) = Math.Round(Nrky, MyI.RoundF) & MyI.UnitF
            Index(0) = MyCalc.Return_FractionGeneric("", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)

            ReDim Symbol(1), Subscript(1), Superscript(1), Prefix(1)
            Symbol(0) = Math.Round(mLT, 3) : Symbol(1) = Math.Round(Mxx, MyI.RoundM) & MyI.UnitM

            ' NumSymbol still has the single slot from the ReDim above, which matches the
            ' one-value Mb denominator.
            NumSymbol(0) = Math.Round(MbRK, MyI.RoundM) & MyI.UnitM
            Index(1) = MyCalc.Return_FractionGeneric("+", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)

            Symbol(0) = Math.Round(mmyy, 3) : Symbol(1) = Math.Round(Myy, MyI.RoundM) & MyI.UnitM

            ReDim NumSymbol(1), NumSubscript(1), NumSuperscript(1), NumPrefix(1)
            NumSymbol(0) = Math.Round(Fy, 3) & MyI.UnitFy
            NumSymbol(1) = Math.Round(WelYY, MyI.RoundSX) & MyI.UnitSxx
            Index(2) = MyCalc.Return_FractionGeneric("+", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)

            ' Index "2" and the keys "x.cap.2" and "y.cap.2" separate this check's output from the
            ' first check's.
            MyCalc.Add_GenericEquations("RAT", "2", Index, Math.Round(BS5950_CombinedCheck_General_2, 3), " 4.8.3.3.1")
            MyCalc.Add_SimpleEqual("Strong axis moment capacity from above M", "x.cap.2", Math.Round(MxDES, MyI.RoundM), MyI.UnitM)
            MyCalc.Add_SimpleEqual("Weak axis moment capacity from above M", "y.cap.2", Math.Round(MyDES, MyI.RoundM), MyI.UnitM)

L0:

        End Function

        ''' <summary>
        ''' Combined stress CH6.1 for tension elements
        ''' </summary>
        Private Function BS5950_CombinedCheck_General_Tension(ByRef Ned As Double,
                                                        ByRef Nrk As Double,
                                                        ByRef MyED As Double, ByRef DMyED As Double, ByRef MyRK As Double,
                                                        ByRef MzEd As Double, ByRef DMzED As Double, ByRef MzRK As Double,
                                                        ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation,
                                                        ByRef MxDES As Double, ByRef MyDES As Double, ByRef FCAPdes As Double) As Double


            ' The same error exit as the other checks: the function returns 100 if the failure
            ' comes before the ratio is assigned.
            On Error GoTo L0
            ' Check rit 6.1 &  Eq. 6.61

            BS5950_CombinedCheck_General_Tension = 100
            ' No moment factors enter the result. Each moment is summed with its increment before
            ' the absolute value is taken, so opposite signs can cancel.
            BS5950_CombinedCheck_General_Tension = Abs(Ned) / Nrk + Abs(MyED + DMyED) / MyRK + Abs(MzEd + DMzED) / MzRK
            ' MxDES holds the strong-axis (y) capacity. Example: N/Nrk=0.4, |Mz+ΔMz|/MzRK=0.1,
            ' MyRK=120 gives (1-0.5)*120 = 60.
            MxDES = (1 - Abs(Ned) / Nrk - Abs(MzEd + DMzED) / MzRK) * MyRK
            MxDES = System.Math.Max(MxDES, 0)
            ' MyDES holds the weak-axis (z) capacity, with the axial and strong-axis terms held
            ' fixed.
            MyDES = (1 - Abs(Ned) / Nrk - Abs(MyED + DMyED) / MyRK) * MzRK
            MyDES = System.Math.Max(MyDES, 0)
            FCAPdes = (1 - Abs(MyED + DMyED) / MyRK - Abs(MzEd + DMzED) / MzRK) * Nrk
            FCAPdes = System.Math.Max(FCAPdes, 0)


            Dim Index(2) As String
            Dim Symbol(), Subscript(), Superscript(), Prefix() As String
            Dim NumSymbol(), NumSubscript(), NumSuperscript(), NumPrefix() As String


            ReDim Symbol(0), Subscript(0), Superscript(0), Prefix(0)
            ReDim NumSymbol(2), NumSubscript(2), NumSuperscript(2), NumPrefix(2)

            Symbol(0) = "N" : Subscript(0) = "ed"
            NumSymbol(0) = "X" : NumSubscript(0) = "y"
            NumSymbol(1) = "N" : NumSubscript(1) = "rk"
            ' The γM1 divisor and the reduction factors shown in the symbolic text do not appear
            ' in the computed ratio.
            NumSymbol(2) = "/" & GREEK_GAMMA : NumSubscript(2) = "M1"
            Index(0) = MyCalc.Return_FractionGeneric("", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)


            ' Four slots build "K (M + ΔM)": the factor, an opening bracket with the moment, the
            ' increment, and the closing bracket.
            ReDim Symbol(3), Subscript(3), Superscript(3), Prefix(3)
            Symbol(0) = "K" : Subscript(0) = "yy"
            Symbol(1) = "(M" : Subscript(1) = "yED"
            Symbol(2) = "+ " & GREEK_DELTA_CAP & "M" : Subscript(2) = "yED"
            Symbol(3) = ")"
            NumSymbol(0) = "X" : NumSubscript(0) = "LT"
            NumSymbol(1) = "M" : NumSubscript(1) = "yRK"
            Index(1) = MyCalc.Return_FractionGeneric("+", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)


            Symbol(0) = "K" : Subscript(0) = "yz"
            Symbol(1) = "(M" : Subscript(1) = "zED"
            Symbol(2) = "+ " & GREEK_DELTA_CAP & "M" : Subscript(2) = "zED"
            Symbol(3) = ")"
            ' The weak-axis denominator is cut to two slots, the resistance and the γM1 divisor.
            ReDim NumSymbol(1), NumSubscript(1), NumSuperscript(1), NumPrefix(1)
            NumSymbol(0) = "M" : NumSubscript(0) = "zRK"
            NumSymbol(1) = "/" & GREEK_GAMMA : NumSubscript(1) = "M1"
            Index(2) = MyCalc.Return_FractionGeneric("+", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)
            MyCalc.Add_GenericEquations("Combined stress check RAT", "1", Index, Math.Round(BS5950_CombinedCheck_General_Tension, 3), " Eq. 6.61")


            ReDim Symbol(0), Subscript(0), Superscript(0), Prefix(0)
            ReDim NumSymbol(2), NumSubscript(2), NumSuperscript(2), NumPrefix(2)
            Symbol(0) = Math.Round(Ned, MyI.RoundF) & MyI.UnitF
            ' The factor and divisor slots are left empty, so the numeric fraction keeps the same
            ' slot layout as the symbolic one.
            NumSymbol(0) = "" : NumSymbol(1) = Math.Round(Nrk, MyI.RoundF) & MyI.UnitF : NumSymbol(2) = ""
            Index(0) = MyCalc.Return_FractionGeneric("", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)

            ReDim Symbol(3), Subscript(3), Superscript(3), Prefix(3)
            ' The empty first slot stands in for the K factor, keeping the bracketed moment sum in
            ' the same position.
            Symbol(0) = "" : Symbol(1) = "(" & Math.Round(MyED, MyI.RoundM) & MyI.UnitM : Symbol(2) = "+ " & Math.Round(DMyED, MyI.RoundM) & MyI.UnitM : Symbol(3) = ")"
            NumSymbol(0) = "" : NumSymbol(1) = Math.Round(MyRK, MyI.RoundM) & MyI.UnitM
            Index(1) = MyCalc.Return_FractionGeneric("+", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)

            Symbol(0) = "" : Symbol(1) = "(" & Math.Round(MzEd, MyI.RoundM) & MyI.UnitM : Symbol(2) = "+ " & Math.Round(DMzED, MyI.RoundM) & MyI.UnitM : Symbol(3) = ")"
            ReDim NumSymbol(1), NumSubscript(1), NumSuperscript(1), NumPrefix(1)
            NumSymbol(0) = Math.Round(MzRK, MyI.RoundM) & MyI.UnitM : NumSymbol(1) = ""
            Index(2) = MyCalc.Return_FractionGeneric("+", "", Prefix, Symbol, Subscript, Superscript, NumPrefix, NumSymbol, NumSubscript, NumSuperscript)


            MyCalc.Add_GenericEquations("RAT", "1", Index, Math.Round(BS5950_CombinedCheck_General_Tension, 3), " Eq. 6.61")

            ' Keys use "61" so that these capacities do not overwrite those from the compression
            ' checks.
            MyCalc.Add_SimpleEqual("Strong axis moment capacity from 6.61 M", "y.cap.61", Math.Round(MxDES, MyI.RoundM), MyI.UnitM)
            MyCalc.Add_SimpleEqual("Weak axis moment capacity from 6.61 M", "z.cap.61", Math.Round(MyDES, MyI.RoundM), MyI.UnitM)

L0:

        End Function

        ''' <summary>
        ''' Column buckling resistance classes H & I
        ''' Pc flange see. 4.8.3.2 pag. 101
        ''' </summary>
        Public Function BS5950_CombinedCheck_Hsection_aXX_1(ByRef Ned As Double, ByRef Pcx As Double, ByRef mmxx As Double, ByRef Mxx As Double,
                                                        ByRef Mcx As Double, ByRef MxDES As Double, ByRef Ndes As Double) As Double


            ' Check rit 4.8.3.3

            Dim mRES As Double

            ' A) Member under compressive loading
            mRES = Abs(Ned / Pcx) + mmxx * Abs(Mxx) / Mcx * (1 + 0.5 * Abs(Ned) / Pcx)
            ' Solves n + mx*M/Mcx*(1+0.5n) = 1 for M, where n = |N|/Pcx. Example: N=200, Pcx=1000
            ' gives n=0.2; with Mcx=300 and mx=1, MxDES = 0.8/1.1*300 ≈ 218.2.
            MxDES = (1 - Abs((Ned) / Pcx)) / (1 + 0.5 * Abs(Ned) / Pcx) * Mcx / mmxx
            MxDES = System.Math.Max(MxDES, 0)

            ' The amplifier (1+0.5n) is kept at the current axial load, so Ndes does not re-solve
            ' the non-linear term.
            Ndes = (1 - mmxx * Abs(Mxx) / Mcx * (1 + 0.5 * Abs(Ned) / Pcx)) * Pcx
            Ndes = System.Math.Max(Ndes, 0)


            ' There is no error handler or report output here; a caller that needs the working has
            ' to record it.
            Return mRES

        End Function

        ''' <summary>
        ''' Column buckling resistance classes H & I  (Y - Y) 
        ''' </summary>
        Public Function BS5950_CombinedCheck_Hsection_aXX_2(ByRef Ned As Double, ByRef Pcy As Double, ByRef Mxx As Double, ByRef Mb As Double, ByRef mLT As Double,
                                                        ByRef MxDES As Double, ByRef Ndes As Double) As Double


            ' Check rit 4.8.3.3
            Dim mRES As Double

            ' B) Member under compressive loading
            mRES = Abs(Ned / Pcy) + mLT * Abs(Mxx) / Mb
            ' Linear form: (1-n)*Mb/mLT. Example: N=300 and Pcy=600 give n=0.5; with Mb=200 and
            ' mLT=0.6 this is 0.5*200/0.6 ≈ 166.7.
            MxDES = (1 - Abs((Ned) / Pcy)) * Mb / mLT
            MxDES = System.Math.Max(MxDES, 0)

            ' Axial capacity left after the lateral-torsional moment term; it is clamped to zero
            ' when that term reaches 1.
            Ndes = (1 - mLT * Abs(Mxx) / Mb) * Pcy
            Ndes = System.Math.Max(Ndes, 0)

            Return mRES

        End Function

        ''' <summary>
        '''Buckling resistance moment for Table 20 Graph
        '''Return the Moment Buckling & Moment MODIFIED by compression at EUROCODE 3-1.3  5.5.2 (11)
        ''' </summary>
        Private Function BS5950_Mbx_Buckling(ByRef S As SteelBeam, ByRef SectionClass As Integer,
                                             ByRef Fy As Double, ByRef Leff As Double, ByRef ZxEff As Double,
                                             ByRef MyI As ProjectInformation) As Double
            ' Holds the slenderness value returned by BS5950_LamdaLT, which is compared against
            ' the limit below.
            Dim BucklingCurve As Double

            'Compute the Lamda LT and Lamda Lo to check whether buckling curve is greater than

            BucklingCurve = BS5950_LamdaLT(S, Leff, MyI, SectionClass, ZxEff)

            ' Compute limit reduced slenderness for which lateral torsional buckling may be ignored
            Dim Lamdalim As Double
            ' The limiting slenderness depends on Fy and on the project unit system.
            Lamdalim = BS5950_LamdaL0(Fy, MyI.UnitSystem)
            ' Defaults to the full yield strength, which is used whenever slenderness is at or
            ' below the limit.
            Dim FY_Design As Double = Fy

            ' A design strength from BS5950_Return_Buckling_Fy replaces Fy only when slenderness
            ' exceeds the limit.
            If BucklingCurve > Lamdalim Then FY_Design = BS5950_Return_Buckling_Fy(BucklingCurve, Fy, MyI)

            ' Moment = effective modulus × design strength, with the two project conversion
            ' factors applied to express it in the project's moment units.
            Return ZxEff * FY_Design * MyI.ConvFY * MyI.ConvDX
        End Function

    End Class

End Module
