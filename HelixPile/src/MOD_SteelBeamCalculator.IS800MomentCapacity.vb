' Computes design bending capacities about the weak and strong axes, reduced for axial force, and
' a moment reduction factor for high shear. Each result is also written step by step into the
' MyXML_Result report passed in, so the order of the Add_ calls is the order of lines in the
' report. The two axis functions share one structure. They find the axial capacity Nd and the
' ratio n, then choose a formula by section class and section type, clip the result where needed
' and return it. None of the ByRef parameters is reassigned, so callers' values stay unchanged.
Imports DeepEx
Imports HelixPile.MOD_Geometry
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_SteelBeams
Imports HelixPile.MOD_SteelCodes
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MODprojectInfo
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
        'In this part of class I can create calculator modules for other codes.

        Private Function IS800_Moment_Mndy_weakAxis(ByRef S As SteelBeam, ByRef MyFy As Double, ByRef MyFyM As Double, ByRef C As Steel_Code,
                                                    ByRef MyI As ProjectInformation, ByRef MySectionClass As Integer, ByRef GammaM0 As Double, ByRef MyCalc As MyXML_Result,
                                                    ByRef Mdy As Double, ByRef Naxial As Double) As Double
            Dim V As Double
            MyCalc.Add_SimpleText("For weak axis determine Mndy")
            ' Product of the two project conversion factors. It is used only in the elastic paths,
            ' where section modulus times stress must come out in moment units.
            Dim MyF9 As Double = MyI.ConvFY * MyI.ConvDX 'kN/cm2
            ' Nd is computed and reported for every class, but only the class 1–2 branch uses it,
            ' through n.
            Dim Npl As Double = S.A * MyFy * MyI.ConvFY / GammaM0
            MyCalc.Add_FractionTwoByOne("N", "d", "A", "", "", "f", "y", "", GREEK_GAMMA, "m0", "", CStr(Math.Round(Npl, MyI.RoundF)), MyI.UnitF)
            Dim n As Double
            If MySectionClass <= 2 Then 'class 1 or class 2
                MyCalc.Add_SimpleText("For plastic and compact sections, Mdny:")
                ' The absolute value makes tension and compression reduce the capacity alike. If
                ' Nd is zero, Double division gives Infinity, or NaN when Naxial is also zero,
                ' rather than raising an error.
                n = Math.Abs(Naxial / Npl) 'Naxial is in kN, so conversion is not needed, df is in N/m2 and A in cm2.
                MyCalc.Add_FractionSimple("n", "", "", "N", "axial", "", "", "N", "d", "", "", CStr(Math.Round(n, 3)), " ")
                Select Case S.Type
                    Case MOD_SteelBeams.CrossSectionType.Massiva_Plocha,
                     MOD_SteelBeams.CrossSectionType.Deska
                        MyCalc.Add_SimpleText("Plate section 9.3.1.2-a")
                        ' 1 - n² never exceeds 1, so no cap is applied here. For example, n = 0.5
                        ' gives 0.75 Mdy, and n above 1 would give a negative capacity.
                        V = Mdy * (1 - n ^ 2)
                        MyCalc.Add_ThreeParameterMerge("M", "ndy", "M", "dy", "", "", "(", "1", "", "", "-", "n", "", "2", ")", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                    Case MOD_SteelBeams.CrossSectionType.IPE
                        If S.IsWelded Then
                            MyCalc.Add_SimpleText("Welded I or H follow section 9.3.1.2-b")
                            ' This is the flange-based alpha, held in V. For example, A = 100, bf
                            ' = 20 and tf = 1 give (100 - 40) / 100 = 0.6, which the next step
                            ' clips to 0.5.
                            V = (S.A - 2 * S.bf * S.tf) / S.A 'Rf is 0.5, but here I am calculating it according to 9.3.1.2-b
                            MyCalc.Add_FractionTwoByOne(GREEK_ALPHA, "", "A -", "", "", "b t", "f", "", "A", "", "", CStr(Math.Round(V, 3)), "")
                            V = Math.Min(V, 0.5) 'Unit n cannot be greater than 0.5.
                            MyCalc.Add_TwoParameterMinComma(GREEK_ALPHA, "", GREEK_ALPHA, "", "0.5", "", CStr(Math.Round(V, 3)), "")
                            ' Raising n to at least alpha makes (n - alpha) zero whenever the
                            ' axial ratio is below alpha, so the formula then returns the full
                            ' Mdy. With alpha = 0.4 and n = 0.7, it gives Mdy·(1 - (0.3/0.6)²) =
                            ' 0.75 Mdy.
                            n = Math.Max(n, V) 'But n can be greater than 0.2
                            MyCalc.Add_TwoParameterMaxComma("n", "", "n", "", GREEK_ALPHA, "", CStr(Math.Round(n, 3)), "")
                            V = Mdy * (1 - ((n - V) / (1 - V)) ^ 2)
                            MyCalc.Add_OneParameterMergeOneParamMergeTwoParameterFraction("M", "ndy", "M", "dy", "1", "", "-", "", "n - " & GREEK_ALPHA, "", "1 - " & GREEK_ALPHA, "", "2", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                            ' The cap keeps the reported reduced capacity from exceeding Mdy.
                            V = Math.Min(V, Mdy)
                            MyCalc.Add_TwoParameterMinComma("M", "ndy", "M", "ndy", "M", "dy", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                        Else
                            MyCalc.Add_SimpleText("Rolled I or H follow section 9.3.1.2-c")
                            ' Up to n = 0.2 no reduction is applied. The formula in the other
                            ' branch gives 1.56·0.8·0.8 = 0.998 Mdy at n = 0.2, so the two
                            ' branches nearly meet. For example, n = 0.5 gives 1.56·0.5·1.1 =
                            ' 0.858 Mdy.
                            If n <= 0.2 Then
                                V = Mdy
                                MyCalc.Add_SimpleEqual("M", "ndy", "Mdy = " & CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM & " for n=0.2 or smaller")
                            Else
                                V = 1.56 * Mdy * (1 - n) * (n + 0.6)
                                MyCalc.Add_ThreeParameterMerge("M", "ndy", "1.56 M", "dy", "", "", "", "(1-n)", "", "", "", "(n+0.6)", "", "", "", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM & " for n greater than 0.2")
                            End If
                        End If
                    Case MOD_SteelBeams.CrossSectionType.Rura 'Rura
                        MyCalc.Add_SimpleText("Pipe sections follow section 9.3.1.2-e")
                        ' The 1.04 factor lifts the formula above Mdy at small n, so the result is
                        ' capped at Mdy. n = 0.5 gives 1.04·(1 - 0.308), about 0.72 Mdy.
                        V = 1.04 * Mdy * (1 - n ^ 1.7)
                        MyCalc.Add_ThreeParameterMerge("M", "ndy", "M", "dy", "", "", "(", "1", "", "", "-", "n", "", "1.7", ")", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                        V = Math.Min(V, Mdy)
                        MyCalc.Add_TwoParameterMinComma("M", "ndy", "M", "ndy", "M", "dy", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                    Case MOD_SteelBeams.CrossSectionType.Tenkostenny_Caisson
                        MyCalc.Add_SimpleText("Box sections follow section 9.3.1.2-d")
                        ' For the weak axis the web term uses the section depth S.D, while the
                        ' strong-axis box case uses the flange width bf.
                        Dim Rf As Double = (S.A - 2 * S.D * S.tf) / S.A
                        MyCalc.Add_FractionTwoByOne(GREEK_ALPHA, "f", "A -", "", "", "H t", "f", "", "A", "", "", CStr(Math.Round(Rf, 3)), "")
                        Rf = Math.Min(Rf, 0.5) 'Unit n cannot be greater than 0.5.
                        MyCalc.Add_TwoParameterMinComma(GREEK_ALPHA, "f", GREEK_ALPHA, "", "0.5", "", CStr(Math.Round(Rf, 3)), "")
                        ' For example, n = 0.4 and alpha = 0.5 give 0.6 / 0.75 = 0.8 Mdy. The
                        ' result is capped at Mdy, which n = 0 would otherwise exceed at 1.33 Mdy.
                        V = Mdy * (1 - n) / (1 - 0.5 * Rf)
                        MyCalc.Add_OneParameterMergeTwoParameterFraction("M", "ndy", "M", "dy", "", "1-n", "", "1-0.5 " & GREEK_ALPHA, "f", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                        V = Math.Min(V, Mdy)
                        MyCalc.Add_TwoParameterMinComma("M", "ndy", "M", "ndy", "M", "dy", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                    Case MOD_SteelBeams.CrossSectionType.U
                        MyCalc.Add_SimpleText("Channels treated as class 3")
                        ' Channels skip the axial reduction and n entirely. They get the elastic
                        ' capacity from Syy, as class 3 sections do.
                        V = S.Syy * MyFyM * MyF9 / GammaM0
                        MyCalc.Add_FractionTwoByOneExtended("M", "ndy", "W", "el.y", "", "F", "y", "", GREEK_GAMMA, "M0", "", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM & " ",
                                                            Math.Round(S.Syy, MyI.RoundSX), 1, 1, Math.Round(MyFy, MyI.RoundF), 1, Math.Round(GammaM0, 3))
                End Select
            ElseIf MySectionClass = 3 Then 'Class 3
                ' Class 3 uses the elastic modulus Syy with the fy passed as MyFyM, and it applies
                ' no reduction for axial force.
                V = S.Syy * MyFyM * MyF9 / GammaM0
                MyCalc.Add_FractionTwoByOneExtended("M", "ndy", "W", "el.y", "", "F", "ym", "", GREEK_GAMMA, "M0", "", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM & " ",
                                                    Math.Round(S.Syy, MyI.RoundSX), 1, 1, Math.Round(MyFy, MyI.RoundF), 1, Math.Round(GammaM0, 3))
            Else
                ' Class 4 sections get zero capacity here, and the report line says so.
                V = 0
                MyCalc.Add_SimpleEqual("M", "ndy", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM & " Class 4.")
            End If
            Return V
        End Function
        Private Function IS800_Moment_Mndz_StrongAxis(ByRef S As SteelBeam, ByRef MyFy As Double, ByRef MyFyM As Double, ByRef C As Steel_Code,
                                                     ByRef MyI As ProjectInformation, ByRef MySectionClass As Integer, ByRef GammaM0 As Double, ByRef MyCalc As MyXML_Result,
                                                     ByRef Mdz As Double, ByRef Naxial As Double) As Double
            Dim V As Double
            MyCalc.Add_SimpleText("For strong axis determine Mndz")
            Dim MyF9 As Double = MyI.ConvFY * MyI.ConvDX 'kN/cm2
            Dim Npl As Double = S.A * MyFy * MyI.ConvFY / GammaM0
            MyCalc.Add_FractionTwoByOne("N", "d", "A", "", "", "f", "y", "", GREEK_GAMMA, "m0", "", CStr(Math.Round(Npl, MyI.RoundF)), MyI.UnitF)
            Dim n As Double
            If MySectionClass <= 2 Then 'class 1 or class 2
                MyCalc.Add_SimpleText("For plastic and compact sections, Mdnz:")
                ' Same ratio as for the weak axis. Both functions recompute n from their own Nd,
                ' so they agree when given the same inputs.
                n = Math.Abs(Naxial / Npl) 'Naxial is in kN, so conversion is not needed, df is in N/m2 and A in cm2.
                MyCalc.Add_FractionSimple("n", "", "", "N", "axial", "", "", "N", "d", "", "", CStr(Math.Round(n, 3)), " ")
                Select Case S.Type
                    Case MOD_SteelBeams.CrossSectionType.Massiva_Plocha,
                     MOD_SteelBeams.CrossSectionType.Deska
                        MyCalc.Add_SimpleText("Plate section 9.3.1.2-a")
                        V = Mdz * (1 - n ^ 2)
                        MyCalc.Add_ThreeParameterMerge("M", "ndz", "M", "dz", "", "", "(", "1", "", "", "-", "n", "", "2", ")", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                    Case MOD_SteelBeams.CrossSectionType.IPE
                        If S.IsWelded Then
                            MyCalc.Add_SimpleText("Welded I or H follow section 9.3.1.2-b")
                            Dim Rf As Double = (S.A - 2 * S.bf * S.tf) / S.A 'Rf is 0.5, but here I am calculating it according to 9.3.1.2-b
                            MyCalc.Add_FractionTwoByOne(GREEK_ALPHA, "", "A -", "", "", "b t", "f", "", "A", "", "", CStr(Math.Round(Rf, 3)), "")
                            Rf = Math.Min(Rf, 0.5) 'Unit n cannot be greater than 0.5.
                            MyCalc.Add_TwoParameterMinComma(GREEK_ALPHA, "", GREEK_ALPHA, "", "0.5", "", CStr(Math.Round(Rf, 3)), "")
                            V = Mdz * (1 - n) / (1 - 0.5 * Rf)
                            MyCalc.Add_FractionTwoByOne("M", "ndz", "M", "dz", "", "(1-n)", "", "", "1 - " & GREEK_ALPHA, "", "", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                            V = Math.Min(V, Mdz)
                            MyCalc.Add_TwoParameterMinComma("M", "ndz", "M", "ndz", "M", "dz", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                        Else
                            MyCalc.Add_SimpleText("Rolled I or H follow section 9.3.1.2-c")
                            ' The factor 1.11 exceeds Mdz for n below about 0.1, which the
                            ' following Min removes. For example, n = 0.3 gives 1.11·0.7 = 0.777
                            ' Mdz.
                            V = 1.11 * Mdz * (1 - n)
                            MyCalc.Add_TwoParameterMultiply("M", "ndz", "1.11 M", "dz", "(1-n)", "", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                            V = Math.Min(V, Mdz)
                            MyCalc.Add_TwoParameterMinComma("M", "ndz", "M", "ndz", "M", "dz", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                        End If
                    Case MOD_SteelBeams.CrossSectionType.Rura 'Rura
                        MyCalc.Add_SimpleText("Pipe sections follow section 9.3.1.2-e")
                        V = 1.04 * Mdz * (1 - n ^ 1.7)
                        MyCalc.Add_ThreeParameterMerge("M", "ndz", "M", "dz", "", "", "(", "1", "", "", "-", "n", "", "1.7", ")", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                        V = Math.Min(V, Mdz)
                        MyCalc.Add_TwoParameterMinComma("M", "ndz", "M", "ndz", "M", "dz", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                    Case MOD_SteelBeams.CrossSectionType.Tenkostenny_Caisson
                        MyCalc.Add_SimpleText("Box sections follow section 9.3.1.2-d")
                        Dim Rf As Double = (S.A - 2 * S.bf * S.tf) / S.A
                        MyCalc.Add_FractionTwoByOne(GREEK_ALPHA, "f", "A -", "", "", "b t", "f", "", "A", "", "", CStr(Math.Round(Rf, 3)), "")
                        Rf = Math.Min(Rf, 0.5) 'Unit n cannot be greater than 0.5.
                        MyCalc.Add_TwoParameterMinComma(GREEK_ALPHA, "f", GREEK_ALPHA, "", "0.5", "", CStr(Math.Round(Rf, 3)), "")
                        V = Mdz * (1 - n) / (1 - 0.5 * Rf)
                        MyCalc.Add_OneParameterMergeTwoParameterFraction("M", "ndz", "M", "dz", "", "1-n", "", "1-0.5 " & GREEK_ALPHA, "f", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                        V = Math.Min(V, Mdz)
                        MyCalc.Add_TwoParameterMinComma("M", "ndz", "M", "ndz", "M", "dz", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM)
                    Case MOD_SteelBeams.CrossSectionType.U
                        MyCalc.Add_SimpleText("Channels treated as class 3")
                        ' The strong-axis elastic capacity uses Sxx, and axial force is ignored as
                        ' in the weak-axis channel case.
                        V = S.Sxx * MyFyM * MyF9 / GammaM0
                        MyCalc.Add_FractionTwoByOneExtended("M", "ndz", "W", "el.z", "", "F", "y", "", GREEK_GAMMA, "M0", "", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM & " ",
                                                            Math.Round(S.Sxx, MyI.RoundSX), 1, 1, Math.Round(MyFy, MyI.RoundF), 1, Math.Round(GammaM0, 3))
                End Select
            ElseIf MySectionClass = 3 Then
                V = S.Sxx * MyFyM * MyF9 / GammaM0
                MyCalc.Add_FractionTwoByOneExtended("M", "ndz", "W", "el.z", "", "F", "ym", "", GREEK_GAMMA, "M0", "", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM & " ",
                                                    Math.Round(S.Sxx, MyI.RoundSX), 1, 1, Math.Round(MyFy, MyI.RoundF), 1, Math.Round(GammaM0, 3))
            Else
                V = 0
                MyCalc.Add_SimpleEqual("M", "ndz", CStr(Math.Round(V, MyI.RoundM)), MyI.UnitM & " Class 4.")
            End If
            Return V
        End Function
        ''' <summary>
        ''' Returns a shear reduction factor instead of a moment. It is zero below 0.6·VplRD and
        ''' (2·Ved/VplRD - 1)² from there on. subsc only builds the report labels, for example the
        ''' axis letter.
        ''' </summary>
        Private Function IS800_ReductionInMomentCap_DueToShear(ByRef Ved As Double, ByRef VplRD As Double, ByRef MyCalc As MyXML_Result, ByRef subsc As String) As Double
            'Check shear forces - reduce the moment capacity if VZ,Ed > 0.6VplJ.RD where J can 'x' or 'y'
            Dim V As Double = 0
            MyCalc.Add_SimpleText("Examine if strength needs to be reduced due to shear forces:")
            ' The strict comparison means Ved equal to 0.6·VplRD already gets a reduction. The
            ' factor jumps from 0 straight to (1.2 - 1)² = 0.04 at that point.
            If Ved < 0.6 * VplRD Then 'No need to reduce the moment capacity
                V = 0
                MyCalc.Add_TwoParameterMultiply("Shear force V", "ed." & subsc, " smaller than 0.6", "", "V", "pl." & subsc & ".RD", CStr(0), "")
            Else
                ' For example, Ved = 0.8·VplRD gives (1.6 - 1)² = 0.36, and Ved = VplRD gives 1.
                ' Values of Ved above VplRD push the factor past 1, because nothing clips it.
                V = (2 * Ved / VplRD - 1) ^ 2 '9.2.2
                MyCalc.Add_ParenthesesTwoParameterFractionMergeParameterParPower(
                     "Reduction in steel strength due to shear RED", "v." & subsc, "2 V", "ed." & subsc, "", "V", "pl." & subsc & "RD", "",
                     "-", "1", "", "2", CStr(Math.Round(V, 3)), " Section 9.2.2")
            End If
            Return V
        End Function

    End Class
End Module
