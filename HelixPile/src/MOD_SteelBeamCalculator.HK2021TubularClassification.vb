' Sorts the walls of circular and rectangular hollow steel sections into classes 1 to 4, then
' picks the section modulus that matches that class. Each classifier works out an epsilon factor
' from a reference stress of 275. It compares a width-to-thickness ratio of the section with
' limits scaled by that factor, writes every step to the MyCalc report and returns the class as an
' Integer. HK2021_ZxxEff and HK2021_ZyyEff take such a class as input and return a modulus for it.
' The classifiers share no state, so they can be called in any order.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator

#Region "HK2021_Cross_section_Strength"

#Region "Classification of tubular section"

        'Classifying RHS and SHS walls
        'Pipe
        Private Function HK2021_Classify_PipeBending(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Integer
            'results
            Dim dClass1 As Double 'class 1 limit
            Dim dClass2  As Double 'class 2 limit
            Dim dClass3 As Double 'class 3 limit
            ' Starts at 1 so that a ratio at or below the class 1 limit falls through to the final
            ' Else and keeps class 1.
            Dim dClass As Integer = 1 'class of web
            Dim d As Double
            '1. Section classification - Part 7.1.3 P 35
            '(2) Cross-sections that contain thin walls are more susceptible to local buckling than those that are compact
            Dim esp As Double = 275
            ' The 275 reference is kept as is only when MyU is 2. For any other MyU it is scaled
            ' by the ratio of the fc factors at UnitConvert(1) and UnitConvert(MyU - 1), so that
            ' it matches the unit of Fy. MyU must be at least 2 for that index to be valid.
            If Not MyU = 2 Then 'Not in newtons
                esp = esp * (UnitConvert(1).fc / UnitConvert(MyU - 1).fc)
            End If
            ' For pipes, e is the plain ratio esp / Fy, with no square root taken. With MyU = 2
            ' and Fy = 355, e = 275 / 355 = 0.7746.
            Dim e As Double = esp / Fy
            ' The report row shows the square root of the ratio, rounded to 3 places. The limits
            ' below are still scaled by the unrooted e.
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "235 MPa", "", "", "F", "y", "", Math.Round(Math.Sqrt(e), 3), " ", Math.Round(esp, 3), 0, 0, Math.Round(Fy, 3), 1)
            '(2) Tables 7.1 and 7.2
            dClass1 = 40 * e
            dClass2 = 50 * e
            dClass3 = 140 * e
            ' Each limit row is written with its computed value rounded to 3 decimals.
            MyCalc.Add_TwoParameterLastParenthesesPower("Pipe limit class 1 LIM", "1", "50", "", GREEK_Epsilon, "", "2", Math.Round(dClass1, 3), "")
            MyCalc.Add_TwoParameterLastParenthesesPower("Pipe limit class 2 LIM", "2", "70", "", GREEK_Epsilon, "", "2", Math.Round(dClass2, 3), "")
            MyCalc.Add_TwoParameterLastParenthesesPower("Pipe limit class 3 LIM", "3", "90", "", GREEK_Epsilon, "", "2", Math.Round(dClass3, 3), "")

            '2. pipe section classification
            d = S.D / S.tP
            MyCalc.Add_TwoParameterFractionExtended("D/tp = C/T", "", "D", "", "", "t", "p", "", Math.Round(d, MyI.RoundDX), " ", Math.Round(S.D, MyI.RoundDX), 0, 0, Math.Round(S.tP, MyI.RoundDX))
            ' The ranges are tested from class 2 upward, and each upper bound is inclusive. Using
            ' the limits above, D/tP = 323.9 / 10 = 32.39 is above 30.99 and not above 38.73, so
            ' the pipe is class 2.
            If d > dClass1 And d <= dClass2 Then
                dClass = 2
                MyCalc.Add_SimpleText("C/T for pipe between class 1 and 2 limits. Pipe section classified as Class 2")
            ElseIf d > dClass2 And d <= dClass3 Then
                dClass = 3
                MyCalc.Add_SimpleText("Pipe C/T between class 2 and 3 limits. Pipe secction classified as Class 3.")
            ElseIf d > dClass3 Then
                dClass = 4
                MyCalc.Add_SimpleText("Pipe C/T greater than class 3 limit. Pipe section classified as Class 4")
            Else
                ' Reached when d is at or below the class 1 limit, so dClass keeps its starting
                ' value of 1.
                MyCalc.Add_SimpleText("Pipe C/T smaller than class 1 limit. Pipe section classified as Class 1")
            End If
            ' The caller receives only the class number. The wording of the result is left in
            ' MyCalc.
            Return dClass
        End Function
        'Compression
        Private Function HK2021_Classify_PipeCompression(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Integer
            'results
            Dim dClass3 As Double 'class 3 limit
            ' Only class 3 or class 4 can come out of this method, so the starting value of 1 is
            ' always overwritten.
            Dim dClass As Integer = 1 'class of web
            Dim d As Double
            '1. Section classification - Part 7.1.3 P 35
            '(2) Cross-sections that contain thin walls are more susceptible to local buckling than those that are compact
            Dim esp As Double = 275
            ' This is the same unit scaling of the 275 reference as in the bending check, keyed on
            ' MyU.
            If Not MyU = 2 Then 'Not in newtons
                esp = esp * (UnitConvert(1).fc / UnitConvert(MyU - 1).fc)
            End If
            ' As in the bending check, e is the unrooted ratio. With Fy = 355 and MyU = 2 it is
            ' 0.7746.
            Dim e As Double = esp / Fy
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "235 MPa", "", "", "F", "y", "", Math.Round(Math.Sqrt(e), 3), " ", Math.Round(esp, 3), 0, 0, Math.Round(Fy, 3), 1)
            '(2) Tables 7.1 and 7.2 
            dClass3 = 80 * e
            MyCalc.Add_TwoParameterLastParenthesesPower("Pipe compression limit class 3 LIM", "3", "90", "", GREEK_Epsilon, "", "2", Math.Round(dClass3, 3), "")
            '2. pipe section classification
            d = S.D / S.tP
            MyCalc.Add_TwoParameterFractionExtended("D/tp", "", "D", "", "", "t", "p", "", Math.Round(d, MyI.RoundDX), " ", Math.Round(S.D, MyI.RoundDX), 0, 0, Math.Round(S.tP, MyI.RoundDX))
            ' There is one cut-off. A D/tP above 80e gives class 4, and anything at or below it,
            ' however stocky, gives class 3.
            If d > dClass3 Then
                dClass = 4
                MyCalc.Add_SimpleText("Pipe D/t greater than class 3 limit. Pipe section classified as Class 4")
            Else
                dClass = 3
                MyCalc.Add_SimpleText("Pipe D/t smaller than class 3 limits. Pipe secction classified as Class 3.")
            End If
            Return dClass
        End Function
        'Web
        Private Function HK2021_Classify_RHS_WebClass(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef IsColdFormed As Boolean) As Integer
            'results
            Dim dClass1 As Double 'class 1 limit
            Dim dClass2 As Double 'class 2 limit
            Dim dClass3 As Double 'class 3 limit
            ' Holds 1 unless a branch below raises it.
            Dim dClass As Integer = 1 'class of web
            Dim d As Double
            '1. Section classification - Part 7.1.3 P 35
            '(2) Cross-sections that contain thin walls are more susceptible to local buckling than those that are compact
            Dim esp As Double = 275
            If Not MyU = 2 Then 'Not in newtons
                esp = esp * (UnitConvert(1).fc / UnitConvert(MyU - 1).fc)
            End If
            ' Here epsilon is the square root of the stress ratio. With Fy = 355 and MyU = 2 it is
            ' sqrt(275 / 355) = 0.880.
            Dim e As Double = Math.Sqrt(esp / Fy)
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "275 MPa", "", "", "F", "y", "", Math.Round(e, 3), " ", Math.Round(esp, 3), 0, 0, Math.Round(Fy, 3), 1)
            ' IsColdFormed selects one of two sets of factors. Cold-formed webs use 56, 70 and
            ' 105, and the other webs use 64, 80 and 120.
            If IsColdFormed Then
                '(2) Tables 7.1 and 7.2
                dClass1 = 56 * e
                dClass2 = 70 * e
                dClass3 = 105 * e
                MyCalc.Add_TwoParameterMultiply("Web class 1 limit, LIM", "1", "56", "", GREEK_Epsilon, "", Math.Round(dClass1, 3), ", CF Table 7.2")
                MyCalc.Add_TwoParameterMultiply("Web class 2 limit, LIM", "2", "70", "", GREEK_Epsilon, "", Math.Round(dClass2, 3), ", CF Table 7.2")
                MyCalc.Add_TwoParameterMultiply("Web class 3 limit, LIM", "3", "105", "", GREEK_Epsilon, "", Math.Round(dClass3, 3), ", CF Table 7.2")
            Else
                '(2) Tables 7.1 and 7.2
                dClass1 = 64 * e
                dClass2 = 80 * e
                dClass3 = 120 * e
                MyCalc.Add_TwoParameterMultiply("Web class 1 limit, LIM", "1", "64", "", GREEK_Epsilon, "", Math.Round(dClass1, 3), ", HF Table 7.2")
                MyCalc.Add_TwoParameterMultiply("Web class 2 limit, LIM", "2", "80", "", GREEK_Epsilon, "", Math.Round(dClass2, 3), ", HF Table 7.2")
                MyCalc.Add_TwoParameterMultiply("Web class 3 limit, LIM", "3", "120", "", GREEK_Epsilon, "", Math.Round(dClass3, 3), ", HF Table 7.2")
            End If
            '2. crosssection classification
            d = S.T / S.tw
            MyCalc.Add_TwoParameterFractionExtended("T/tw", "", "T", "", "", "t", "w", "", Math.Round(d, 3), " ", Math.Round(S.T, MyI.RoundDX), 1, 1, Math.Round(S.tw, MyI.RoundDX))
            ' Same decision ladder as the pipe check: each upper bound is inclusive, and a ratio
            ' at or below the class 1 limit stays at class 1.
            If d > dClass1 And d <= dClass2 Then
                dClass = 2
                MyCalc.Add_SimpleText("T/tw between Web class 1 and 2 limits. Web classified as Class 2")
            ElseIf d > dClass2 And d <= dClass3 Then
                dClass = 3
                MyCalc.Add_SimpleText("T/tw between Web class 2 and 3 limits. Web classified as Class 3")
            ElseIf d > dClass3 Then
                dClass = 4
                MyCalc.Add_SimpleText("T/tw greater than Web class 3 limit. Web classified as Class 4")
            Else
                MyCalc.Add_SimpleText("T/tw smaller than Web Class 1 limit. Web classified as Class 1")
            End If
            Return dClass
        End Function
        'FLANGES
        Private Function HK2021_Classify_RHS_FlangeClass(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByVal IsColdFormed As Boolean) As Integer
            'results
            Dim dClass1 As Double 'class 1 limit
            Dim dClass2 As Double 'class 2 limit
            Dim dClass3 As Double 'class 3 limit
            Dim dClass As Integer = 1 'class of web
            ' d1 and d2 are ceilings worked out from D/tw. They can lower the class 1 and class 2
            ' limits, but never raise them.
            Dim d1 As Double 'class 1 limit
            Dim d2 As Double 'class 2 limit
            Dim d As Double
            '1. Section classification - Part 7.1.3 P 35
            '(2) Cross-sections that contain thin walls are more susceptible to local buckling than those that are compact
            Dim esp As Double = 275
            If Not MyU = 2 Then 'Not in newtons
                esp = esp * (UnitConvert(1).fc / UnitConvert(MyU - 1).fc)
            End If
            ' This is the same rooted epsilon as in the web check, so it is 0.880 for Fy = 355.
            Dim e As Double = Math.Sqrt(esp / Fy)
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "275 MPa", "", "", "F", "y", "", Math.Round(e, 3), " ", Math.Round(esp, 3), 0, 0, Math.Round(Fy, 3), 1)
            ' Cold-formed flanges start from 26e, 28e and 40e...
            If IsColdFormed Then
                '(2) Tables 7.1 and 7.2
                dClass1 = 26 * e
                dClass2 = 28 * e
                dClass3 = 35 * e
                MyCalc.Add_TwoParameterMultiply("Flange class 1 limit, LIM", "1", "26", "", GREEK_Epsilon, "", Math.Round(dClass1, 3), ", Table 7.2")
                MyCalc.Add_TwoParameterMultiply("Flange class 2 limit, LIM", "2", "28", "", GREEK_Epsilon, "", Math.Round(dClass2, 3), ", Table 7.2")
                MyCalc.Add_TwoParameterMultiply("Flange class 3 limit, LIM", "3", "35", "",  GREEK_Epsilon, "", Math.Round(dClass3, 3), ", Table 7.2")
                'External element
                d1 = 72 * e - S.D / S.tw
                d2 = 54 * e - 0.5 * S.D / S.tw
                ' These three rows repeat the class 1, 2 and 3 limit values computed above. They
                ' are written before any capping is applied.
                MyCalc.Add_TwoParameterMultiply("Flange class 1 limit, LIM", "1", "28", "",  GREEK_Epsilon, "", Math.Round(dClass1, 3), ", Table 7.2")
                MyCalc.Add_TwoParameterMultiply("Flange class 2 limit, LIM", "2", "32", "",  GREEK_Epsilon, "", Math.Round(dClass2, 3), ", Table 7.2")
                MyCalc.Add_TwoParameterMultiply("Flange class 3 limit, LIM", "3", "40", "",  GREEK_Epsilon, "", Math.Round(dClass3, 3), ", Table 7.2")
                ' Only a ceiling lower than the table limit replaces it. With D = 600 and tw = 10,
                ' d1 = 63.36 - 60 = 3.36, so the class 1 limit drops from 22.88 to 3.36. The class
                ' 3 limit is never capped.
                If dClass1 > d1 Then
                    dClass1 = d1
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("Flange class 1 limited to, LIM", "1", "72" & GREEK_Epsilon, "", "-", "D", "", "t", "w", Math.Round(dClass1, 3), ", Table 7.2")
                End If
                If dClass2 > d2 Then
                    dClass2 = d2
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("Flange class 2 limited to, LIM", "2", "54" & GREEK_Epsilon, "", "-", "0.5 D", "", "t", "w", Math.Round(dClass2, 3), ", Table 7.2")
                End If
            Else
                '(2) Tables 7.1 and 7.2
                dClass1 = 28 * e
                dClass2 = 32 * e
                dClass3 = 40 * e
                ' The ceilings here use 80e and 62e. With D = 200 and tw = 10 they are 70.40 - 20
                ' = 50.40 and 54.56 - 10 = 44.56.
                d1 = 80 * e - S.D / S.tw
                d2 = 62 * e - 0.5 * S.D / S.tw
                MyCalc.Add_TwoParameterMultiply("Flange class 1 limit, LIM", "1", "28", "",  GREEK_Epsilon, "", Math.Round(dClass1, 3), ", Table 7.2")
                MyCalc.Add_TwoParameterMultiply("Flange class 2 limit, LIM", "2", "32", "",  GREEK_Epsilon, "", Math.Round(dClass2, 3), ", Table 7.2")
                MyCalc.Add_TwoParameterMultiply("Flange class 3 limit, LIM", "3", "40", "",  GREEK_Epsilon, "", Math.Round(dClass3, 3), ", Table 7.2")
                ' The replaced limit is reported with its formula in place of the table factor.
                If dClass1 > d1 Then
                    dClass1 = d1
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("Flange class 1 limited to, LIM", "1", "80" & GREEK_Epsilon, "", "-", "D", "", "t", "w", Math.Round(dClass1, 3), ", Table 7.2")
                End If
                If dClass2 > d2 Then
                    dClass2 = d2
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("Flange class 2 limited to, LIM", "2", "62" & GREEK_Epsilon, "", "-", "0.5 D", "", "t", "w", Math.Round(dClass2, 3), ", Table 7.2")
                End If
            End If
            '2. crosssection classification
            d = S.bf / S.tf
            MyCalc.Add_TwoParameterFractionExtended("b/tf", "", "B", "", "", "t", "f", "", Math.Round(d, 3), " ", Math.Round(S.bf, MyI.RoundDX), 1, 1, Math.Round(S.tf, MyI.RoundDX))
            ' Branches are checked in order and the first match wins. Because capping can lower
            ' the class 1 or class 2 limit, the limits are used exactly as they stand after
            ' capping, with no reordering.
            If d > dClass1 And d <= dClass2 Then
                dClass = 2
                MyCalc.Add_SimpleText("T/tw between Web class 1 and 2 limits. Web classified as Class 2")
            ElseIf d > dClass2 And d <= dClass3 Then
                dClass = 3
                MyCalc.Add_SimpleText("T/tw between Web class 2 and 3 limits. Web classified as Class 3")
            ElseIf d > dClass3 Then
                dClass = 4
                MyCalc.Add_SimpleText("T/tw greater than Web class 3 limit. Web classified as Class 4")
            Else
                MyCalc.Add_SimpleText("T/tw smaller than Web Class 1 limit. Web classified as Class 1")
            End If
            Return dClass
        End Function

#End Region

#Region "Equations derived from Table 6.11 - Derivation of equivalent axis properties PP78-82"

        'effective Zxx same as eneuro
        Private Function HK2021_ZxxEff(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef SectionClass As Integer, ByVal IsInternalElement As Boolean, ByVal IsWelded As Boolean) As Double
            ' Class 3 modulus depends on the shape. Classes 1 and 2 take S.Zxx, and class 4 gives
            ' zero.
            If SectionClass = 3 Then
                Select Case S.Type
                    Case SectionType.BSection
                        'Part 12.2.3 PP-98-101
                        'Eq(6.66) P 105
                        Return HK2021_ZxEff_Isection_Class3(S, Fy, MyI.UnitSystem, MyCalc, MyI, IsInternalElement, IsWelded)

                    Case SectionType.RectBox
                        ' Box sections use the stored S.Sxx directly, with no helper call.
                        Return S.Sxx
                    Case SectionType.RectSolid
                        Return HK2021_ZxEff_RSSsection_Class3(S, Fy, MyI.UnitSystem, MyCalc, MyI)
                    Case SectionType.RndSolid
                        Return HK2021_ZxEff_CHSsection_Class3(S, Fy, MyI.UnitSystem, MyCalc, MyI)
                End Select
            ElseIf SectionClass < 3 Then
                Return S.Zxx
            ElseIf SectionClass = 4 Then
                ' Class 4 yields zero. Any class outside 1 to 4 also ends with the default of 0.
                Return 0
            End If
        End Function

        'effective Zyy same as eneuro
        Private Function HK2021_ZyyEff(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef SectionClass As Integer, ByRef IsInternalElement As Boolean, ByRef IsWelded As Boolean) As Double
            ' Mirrors HK2021_ZxxEff for the other axis, using S.Syy for boxes, S.Zyy for classes 1
            ' and 2, and the Zy helpers for class 3.
            If SectionClass = 3 Then
                Select Case S.Type
                    Case SectionType.BSection
                        'Part 12.2.3 PP-98-101
                        'Eq(6.67) P105
                        Return HK2021_ZyEff_Isection_Class3(S, Fy, MyI.UnitSystem, MyCalc, MyI, IsInternalElement, IsWelded)

                    Case SectionType.RectBox
                        Return S.Syy
                    Case SectionType.RectSolid
                        Return HK2021_ZyEff_RSSsection_Class3(S, Fy, MyI.UnitSystem, MyCalc, MyI)
                    Case SectionType.RndSolid
                        Return HK2021_ZyEff_CHSsection_Class3(S, Fy, MyI.UnitSystem, MyCalc, MyI)
                End Select
            ElseIf SectionClass < 3 Then
                Return S.Zyy
            ElseIf SectionClass = 4 Then
                ' Class 4 gives zero here as well, and any value outside 1 to 4 returns the
                ' default of 0.
                Return 0
            End If
        End Function

#End Region

#End Region

#Region "HK2021_Processing_Calculations"

#End Region

    End Class
End Module
