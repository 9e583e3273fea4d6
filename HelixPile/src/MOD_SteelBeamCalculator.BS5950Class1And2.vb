' Computes axial-reduced plastic moment capacities for class 1-2 steel sections and then a biaxial
' bending interaction ratio, and writes each step to a MyCalc report. The first method takes the
' absolute axial ratio Ned/NplRD, branches on the section type, and returns the strong and weak
' axis capacities through the ByRef MnyRD and MnzRD. The second method raises the
' design-to-resisting moment ratios to section-dependent exponents and sums them. It returns that
' sum and writes the remaining capacity on each axis into MXdes and MYdes. Both methods append
' their report lines in calculation order, so the sequence of MyCalc calls fixes the report
' layout.
Imports HelixPile.Mod_Math
Imports System.Math
Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

        ''' <summary> Class 1-2 sections, moment capacity CALCULATIONS in STRONG and WEAK axis, 
        ''' RESISTING  moment about y-y and z-z
        ''' </summary> 
        Public Sub BS5950_Moment_Class_1_2_MnyRD_XX(ByRef S As SteelBeam, ByRef MyFy As Double, ByRef C As Steel_Code, ByRef MyI As ProjectInformation, ByRef MplyRD As Double, ByRef MplzRD As Double, ByRef Ned As Double, ByRef NplRD As Double, ByRef MnyRD As Double, ByRef MnzRD As Double, ByRef MyCalc As MyXML_Result)
            ' myRat holds the absolute axial utilisation that every section branch below uses.
            Dim myRat As Double
            Dim MystringA As Double
            Dim MystringB As Double

            ' Zeroing both outputs first means the early exit, and any section type with no
            ' matching Case, returns zero capacities rather than the caller's old values.
            MnyRD = 0
            MnzRD = 0

            MyCalc.Add_SimpleText("Examine resisting moment for class 1-2 section:")
            ' A non-positive axial capacity would make the ratio divide by zero or flip its sign,
            ' so the method stops here with both capacities at zero.
            If (NplRD <= 0) Then
                MyCalc.Add_SimpleEqual("Moment capacity check skipped because axial capacity N", "plRD", 0, MyI.UnitF)
                Exit Sub
            End If
            ' Abs treats tension and compression alike, so Ned = -300 with NplRD = 1200 gives
            ' 0.25.
            myRat = Abs(Ned / NplRD)

            MyCalc.Add_TwoParameterFraction("N", "rat", "N", "ed", "N", "cRD", Math.Round(myRat, 3), "")

            '*** Eq. 6.33-6.34-6.35-6.36
            Select Case S.Type
                '####################################################################################
                Case SteelBeam.SectionType.Channel                'Channel section            C  <-----------------------------------------
                    '  Eq. 6.33
                    '    Eq. 6.34
                    '     Eq. 6.36
                    '      Eq. 6.37
                    '       Eq. 6.38
                    MyCalc.Add_SimpleText("BS5950 does not contain specific Channel method, use EC3:")
                    MyCalc.Add_SimpleText("Warning: Channel section (double, EC3 has no standard recommendations)")
                    MyCalc.Add_SimpleText("Approximating with equations for beams, since double braced channels are always used in the program:")
                    ' The first limit is a quarter of the axial capacity; the second scales half
                    ' the depth times web thickness times Fy by ConvFY.
                    Dim MyNccheck As Double = 0.25 * NplRD
                    Dim MyNccheck2 As Double = 0.5 * S.T * S.tw * MyFy * MyI.ConvFY

                    MyCalc.Add_TwoParameterMultiply("Axial N", "LIM1", "0.25", "", "N", "plRD", Math.Round(MyNccheck, MyI.RoundF), MyI.UnitF & " Eq. 6.33")
                    MyCalc.Add_ThreeParameterMultiply("Axial N", "LIM2", "0.5 T", "", "t", "w", "F", "y",
                        Math.Round(0.5 * S.T, MyI.RoundDX), Math.Round(S.tw, MyI.RoundDX), Math.Round(MyFy, MyI.RoundF), Math.Round(MyNccheck2, MyI.RoundF), MyI.UnitF & " Eq. 6.34")
                    ' This is the web area fraction. For example, A = 5000, bf = 100 and tf = 10
                    ' give (5000 - 2000) / 5000 = 0.6, which is then capped at 0.5.
                    Dim Myaw As Double = (S.A - 2 * S.bf * S.tf) / S.A
                    MyCalc.Add_TwoParameterFraction(GREEK_ALPHA, "w", "A - 2 bf tf", "", "A", "", Math.Round(Myaw, 3), " but smaller than 0.5.")
                    If (Myaw > 0.5) Then
                        Myaw = Min(Myaw, 0.5)
                        MyCalc.Add_SimpleEqual(GREEK_ALPHA, "w", "0.5", "")
                    End If

                    ' The strong axis moment is left unreduced only when the force is within both
                    ' limits; exceeding either one sends it to Eq. 6.36.
                    If ((Abs(Ned) <= MyNccheck And Abs(Ned) <= MyNccheck2)) Then
                        MyCalc.Add_SimpleText("Design axial force Ned smaller than Nlimit1 and Nlimit2, no reduction required in strong axis:")

                        'strong axis
                        MnyRD = MplyRD

                        MyCalc.Add_TwoParameterMultiply("M", "nyRD", "", "", "M", "plyRD", Math.Round(MnyRD, MyI.RoundF), MyI.UnitM)
                    Else
                        ' For example, myRat = 0.4 and aw = 0.5 give MplyRD × 0.6 / 0.75 = 0.8
                        ' MplyRD.
                        MyCalc.Add_SimpleText("Design axial force Ned greater than Nlimit1 or Nlimit2, reduction required in strong axis Eq. 6.36:")
                        'eq. 6.36
                        MnyRD = (MplyRD * (1 - myRat)) / (1 - 0.5 * Myaw)
                        MyCalc.Add_OneParameterMergeTwoParameterFraction("M", "nyRD", "M", "plyRD", "", "1 - N", "rat", "1 - 0.5" & GREEK_ALPHA, "w", Math.Round(MnyRD, MyI.RoundF), MyI.UnitM & " Eq. 6.36")
                        ' A small ratio can lift the formula above the plastic moment: myRat = 0.1
                        ' with aw = 0.5 gives 0.9 / 0.75 = 1.2 MplyRD, so the result is capped
                        ' back to MplyRD.
                        If (MplyRD < MnyRD) Then
                            MnyRD = Min(MnyRD, MplyRD)
                            MyCalc.Add_SimpleEqual("But must be smaller than MplyRD, thus M", "nyRD", Math.Round(MnyRD, MyI.RoundF), MyI.UnitM)

                        End If
                    End If
                    ' MyNccheck is reused for the weak axis limit, which is twice the second
                    ' strong axis limit because it drops the 0.5 factor.
                    MyNccheck = S.T * S.tw * MyFy * MyI.ConvFY

                    MyCalc.Add_ThreeParameterMultiply("Weak axis Axial N", "LIM3", "T", "", "t", "w", "F", "y",
                        Math.Round(S.T, MyI.RoundDX), Math.Round(S.tw, MyI.RoundDX), Math.Round(MyFy, MyI.RoundF), Math.Round(MyNccheck, MyI.RoundF), MyI.UnitF)

                    If Abs(Ned) <= MyNccheck Then
                        'weak axis
                        MnzRD = MplzRD
                        MyCalc.Add_SimpleText("Design axial force Ned smaller than Nlimit3 no reduction required in weak axis:")
                        MyCalc.Add_TwoParameterMultiply("M", "nzRD", "", "", "M", "plzRD", Math.Round(MnzRD, MyI.RoundF), MyI.UnitM)

                    Else
                        ' Above the weak axis limit, no reduction applies while the ratio stays at
                        ' or below aw; only the excess beyond aw reduces the weak axis moment.
                        If (myRat <= Myaw) Then
                            ' Eq. 6.37 - Weak axis
                            MyCalc.Add_SimpleEqual("N", "rat", Math.Round(myRat, 3), " smaller than " & GREEK_ALPHA & "w, therefore 6.37 applies:")

                            MnzRD = MplzRD
                            MyCalc.Add_TwoParameterMultiply("M", "nzRD", "", "", "M", "plzRD", Math.Round(MnzRD, MyI.RoundF), MyI.UnitM & " Eq. 6.37")

                        Else
                            '  Eq. 6.38 - Weak axis
                            MyCalc.Add_SimpleEqual("N", "rat", Math.Round(myRat, 3), " greater than " & GREEK_ALPHA & "w, therefore 6.38 applies:")
                            ' For example, myRat = 0.7 and aw = 0.5 give ((0.2) / 0.5)² = 0.16, so
                            ' MnzRD = 0.84 MplzRD. Because aw is capped at 0.5, the denominator
                            ' cannot reach zero.
                            MnzRD = MplzRD * (1 - ((myRat - Myaw) / (1 - Myaw)) ^ 2)
                            ' A ratio above 1 pushes the squared term past 1 and would give a
                            ' negative moment, so the result is floored at zero.
                            MnzRD = Max(MnzRD, 0)
                            MyCalc.Add_OneParameterMergeOneParamMergeTwoParameterFraction("M", "nzRD", "M", "plzRD", "1", "", "-", "", "Nrat - " & GREEK_ALPHA, "w", "1 - " & GREEK_ALPHA, "w", "2", Math.Round(MnzRD, MyI.RoundF), MyI.UnitM & " Eq. 6.38, but greater than 0")
                        End If
                    End If

                ' This branch ignores MplyRD and MplzRD. It reduces the plastic moduli Zxx and Zyy
                ' directly from the section geometry and then multiplies by Fy and the unit
                ' conversions.
                Case SteelBeam.SectionType.IorHorI_Section, SteelBeam.SectionType.PlateSection
                    ' section I.2.1.
                    ' Eq. 4.26  
                    ' Eq. 4.27
                    MystringA = S.tw * (S.D - 2 * S.tf) / S.A
                    ' MystringB is the weak axis threshold that picks between the two minor axis
                    ' expressions below.
                    MystringB = S.tw * S.D / S.A       ' Revised from Book, D/bf changed in D/tw
                    MyCalc.Add_TwoParameterFraction("Lim", "x", "tw (A - 2 tf)", "", "A", "", Math.Round(MystringA, 3), " Section I.2.1")

                    Dim MyMcxL As Double
                    ' Below the threshold, the modulus loss grows with the square of the ratio.
                    ' For example, A = 5000, tw = 10 and myRat = 0.2 remove 25,000,000 / 40 × 0.04
                    ' = 25,000 from Zxx.
                    If (myRat <= MystringA) Then
                        MyMcxL = S.Zxx - (S.A ^ 2) / (4 * S.tw) * myRat ^ 2
                    Else
                        MyMcxL = (S.A ^ 2) / (4 * S.bf) * (2 * S.bf * S.D / S.A - 1 + myRat) * (1 - myRat)
                    End If
                    ' For ratios above 1 the (1 - myRat) factor turns negative, so the reduced
                    ' modulus is floored at zero.
                    MyMcxL = Max(MyMcxL, 0)
                    ' ConvFY and ConvDX convert the stress-times-modulus product into the moment
                    ' unit used for reporting.
                    MnyRD = MyFy * MyMcxL * MyI.ConvFY * MyI.ConvDX

                    Dim MyMcyL As Double
                    If (myRat <= MystringB) Then
                        MyMcyL = S.Zyy - (S.A ^ 2) / (4 * S.D) * myRat ^ 2
                    Else
                        MyMcyL = (S.A ^ 2) / (8 * S.tf) * (4 * S.bf * S.tf / S.A - 1 + myRat) * (1 - myRat)
                    End If
                    MyMcyL = Max(MyMcyL, 0)
                    MnzRD = MyFy * MyMcyL * MyI.ConvFY * MyI.ConvDX

                    '****************************************************************
                Case SteelBeam.SectionType.RectHS  'Rectangular hollow section
                    MyCalc.Add_SimpleText("BS5950 does not contain specific RHS method, use EC3:")
                    ' Both area fractions use the wall thickness tP and are capped at 0.5, which
                    ' bounds each denominator between 0.75 and 1.
                    Dim myAw As Double = (S.A - 2 * S.bf * S.tP) / S.A
                    myAw = Min(myAw, 0.5)
                    MyCalc.Add_TwoParameterFraction("Web " & GREEK_ALPHA, "w", "A - 2 bf tf", "", "A", "", Math.Round(myAw, 3), " but smaller than 0.5.")
                    Dim myAf As Double = (S.A - 2 * S.D * S.tP) / S.A
                    myAf = Min(myAf, 0.5)
                    MyCalc.Add_TwoParameterFraction("Flange " & GREEK_ALPHA, "F", "A - 2 D tp", "", "A", "", Math.Round(myAf, 3), " but smaller than 0.5.")
                    MnyRD = (MplyRD * (1 - myRat)) / (1 - 0.5 * myAw)
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("M", "nyRD", "M", "plyRD", "", "1 - N", "rat", "1 - 0.5" & GREEK_ALPHA, "w", Math.Round(MnyRD, MyI.RoundM), MyI.UnitM & " Eq. 6.39")

                    ' As in the channel branch, a low ratio can push the formula above the plastic
                    ' moment, so each axis is clamped between zero and its plastic capacity.
                    MnyRD = Min(MnyRD, MplyRD)
                    MnyRD = Max(MnyRD, 0)
                    ' Weak axis
                    MnzRD = (MplzRD * (1 - myRat)) / (1 - 0.5 * myAf)
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("M", "nzRD", "M", "plzRD", "", "1 - N", "rat", "1 - 0.5" & GREEK_ALPHA, "f", Math.Round(MnzRD, MyI.RoundM), MyI.UnitM & " Eq. 6.40")

                    MnzRD = Min(MnzRD, MplzRD)
                    MnzRD = Max(MnzRD, 0)
                    '****************************************************************
                Case SteelBeam.SectionType.Circ_Hollow_Sect
                    '*****  Circular hollow section
                    MyCalc.Add_SimpleText("BS5950 does not contain specific CHS method, use EC3:")
                    Dim myAf As Double = (S.A - 2 * S.D * S.tP) / S.A

                    'Eq. 6.39 
                    Dim MyMfyRD As Double = MplyRD * (1 - myRat ^ (1.7))
                    ' For example, myRat = 0.5 gives 0.5^1.7 ≈ 0.308, so the capacity is about
                    ' 0.692 MplyRD. A ratio above 1 would go negative, hence the floor at zero.
                    ' The weak axis repeats the same curve.
                    MyMfyRD = Max(MyMfyRD, 0)
                    MnyRD = MyMfyRD
                    MyCalc.Add_ThreeParameterMerge("M", "nyRD", "M", "plyRD", "", "", "(", "1", "", "", "-", "N", "rat", "1.7", ")", Math.Round(MplyRD, MyI.RoundM), 1, Math.Round((myRat) ^ (1.7), 3), Math.Round(MnyRD, MyI.RoundM), MyI.UnitM & " refer to corrections.")

                    Dim MyMfzRD As Double = MplzRD * (1 - myRat ^ (1.7))
                    MyMfzRD = Max(MyMfzRD, 0)

                    MnzRD = MyMfzRD
                    MyCalc.Add_ThreeParameterMerge("M", "nzRD", "M", "plzRD", "", "", "(", "1", "", "", "-", "N", "rat", "1.7", ")", Math.Round(MplzRD, MyI.RoundM), 1, Math.Round((myRat) ^ (1.7), 3), Math.Round(MnzRD, MyI.RoundM), MyI.UnitM & " refer to corrections.")

            End Select

        End Sub



        ''' <summary>
        ''' Returns the biaxial interaction sum. Mrx and Mry act as divisors, so the caller must
        ''' pass non-zero resisting moments.
        ''' </summary>
        Private Function BS5950_Combined_Check_Class_1_2(ByRef S As SteelBeam, ByRef Ned As Double, ByRef NplRd As Double, ByRef MyEd As Double, ByRef Mrx As Double, ByRef MzEd As Double, ByRef Mry As Double, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef MXdes As Double, ByRef MYdes As Double) As Double

            Dim myRat As Double = Math.Abs(Ned / NplRd)
            MyCalc.Add_TwoParameterFraction("n", "", "N", "ed", "N", "plRD", Math.Round(myRat, 3), "")
            ' Both exponents default to 1, which gives a plain linear sum for any section type not
            ' listed below.
            Dim p As Double = 1
            Dim k As Double = 1

            Select Case S.Type

                '*****  I and H sections 
                Case SteelBeam.SectionType.IorHorI_Section
                    p = 2
                    k = 1
                    MyCalc.Add_SimpleText("I and H type sections, from paragraph 4.8.2.3:")

                    '*****  Rectangular box section 
                Case SteelBeam.SectionType.RectHS, SteelBeam.SectionType.PlateSection
                    p = 5 / 3
                    k = 5 / 3
                    MyCalc.Add_SimpleText("HS type sections, from paragraph 4.8.2.3:")
                    MyCalc.Add_SimpleEqual(GREEK_ALPHA, "", GREEK_BETA, "")

                    '*****  Circular hollow section 
                Case SteelBeam.SectionType.Circ_Hollow_Sect
                    p = 2
                    k = 2
                    MyCalc.Add_SimpleText("Pipe section, from paragraph 4.8.2.3:")

                    '***** CHANNEL sections 
                Case SteelBeam.SectionType.Channel
                    p = 1
                    k = 1
                    MyCalc.Add_SimpleText("Channel section, from paragraph 4.8.2.3:")
                    MyCalc.Add_SimpleEqual(GREEK_ALPHA, "", "2", "")
                    MyCalc.Add_SimpleEqual(GREEK_BETA, "", "1", "")

            End Select

            MyCalc.Add_SimpleEqual("z", "1", Math.Round(p, 3), "")
            MyCalc.Add_SimpleEqual("z", "2", Math.Round(k, 3), "")

            Dim Myrisp(1) As String

            Dim Mybx As Double = (Math.Abs(MyEd) / Mrx) ^ p + (Math.Abs(MzEd) / Mry) ^ k

            Dim MyMsXy(0) As String
            Dim MyMsXy4(0) As String
            Dim MyMsXr(0) As String
            Dim MyMsXr4(0) As String

            Dim MyMsYy(0) As String
            Dim MyMsYy4(0) As String
            Dim MyMsYr(0) As String
            Dim MyMsYr4(0) As String

            ' These one-element arrays are the label pieces for the report fractions. They are
            ' relabelled between the two Return_FractionGeneric calls, so each edit must stay
            ' before the call that uses it.
            MyMsXy(0) = "M"
            MyMsXy4(0) = "yEd"
            MyMsYy(0) = "M"
            MyMsYy4(0) = "rx"

            Myrisp(0) = MyCalc.Return_FractionGeneric("", "", MyMsXr4, MyMsXy, MyMsXy4, MyMsXr, MyMsYr4, MyMsYy, MyMsYy4, MyMsXr, GREEK_ALPHA)

            MyMsXy4(0) = "zEd"
            MyMsYy4(0) = "ry"
            Myrisp(1) = MyCalc.Return_FractionGeneric("+", "", MyMsXr4, MyMsXy, MyMsXy4, MyMsXr, MyMsYr4, MyMsYy, MyMsYy4, MyMsXr, GREEK_BETA)

            MyCalc.Add_GenericEquations("Biaxial bending stress check RAT", "bx", Myrisp, Math.Round(Mybx, 3), " exact method 4.8.2.3")
            ' The strong axis capacity left over after the actual weak axis moment is taken out.
            ' With the numbers above, (1 - 0.4)^(1/2) ≈ 0.775 gives 77.5. The inner Max keeps the
            ' fractional power away from a negative base.
            MXdes = Mrx * Max(1 - (Math.Abs(MzEd) / Mry) ^ k, 0) ^ (1 / p)
            ' A weak axis moment above Mry makes the bracket negative, so it is floored
            ' at zero.
            MXdes = Max(MXdes, 0)
            MyCalc.Add_SimpleEqual("Strong axis bending capacity, M", "xCAP", Math.Round(MXdes, MyI.RoundM), MyI.UnitM & " exact method 4.8.2.3")
            ' The same inversion for the weak axis: 1 - 0.6² = 0.64 raised to the power 1 gives 32
            ' for the example.
            MYdes = Mry * Max(1 - (Math.Abs(MyEd) / Mrx) ^ p, 0) ^ (1 / k)
            MYdes = Max(MYdes, 0)
            MyCalc.Add_SimpleEqual("Weak axis bending capacity, M", "yCAP", Math.Round(MYdes, MyI.RoundM), MyI.UnitM & " exact method 4.8.2.3")

            ' The function result is the unrounded interaction sum; the report shows it rounded to
            ' three places.
            BS5950_Combined_Check_Class_1_2 = Mybx

        End Function


    End Class

End Module
