' Computes steel member interaction factors and capacities, and writes each step as a number and
' as a formatted equation into a MyXML_Result record. One routine picks the four interaction
' factors by section class and section type and hands them back through ByRef arguments. A second
' runs a full check on one section: it classifies slenderness, takes a compression or tension
' capacity from the sign of the axial stress, works out bending capacities for both axes, runs the
' combined check and builds a plain-text report beside the MyCalc record. A third returns a pipe
' slenderness value, with its constant rescaled to the project's unit system. Equations are built
' from parallel string arrays of text pieces and subscripts, which are resized and refilled before
' most formulas.
Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator


        ''' <summary>
        ''' Fills kyy, kzz, kyz and kzy through their ByRef arguments and logs each with its
        ''' formula. The formulas depend on SectionClass, 1 or 2 versus 3 or 4; any other class
        ''' leaves all four as they were. Every factor divides Ned by Xy*NrK/GammaM1 or
        ''' Xz*NrK/GammaM1. A zero in those terms gives Infinity or NaN instead of an exception,
        ''' because Double division does not throw.
        ''' </summary>
        Private Function EC3_Interaction_Factor_Kii_Method2_Torsion(ByRef S As SteelBeam, ByRef B As Beam_Check, ByRef SectionClass As Integer,
                                                      ByRef MyFy As Double,
                                                      ByRef MyI As ProjectInformation,
                                                      ByRef Ned As Double, ByRef NrK As Double, ByRef Xy As Double, ByRef Xz As Double,
                                                      ByRef GammaM1 As Double,
                                                      ByRef LamdaY As Double, ByRef LamdaZ As Double,
                                                      ByRef kyy As Double, ByRef kzz As Double, ByRef kzy As Double, ByRef kyz As Double,
                                                      ByRef MyCalc As MyXML_Result) As Double
            ' Cy and CmLT are both read from B.CmX, so one input drives both the kyy result and
            ' the kzy denominators.
            Dim Cy As Double = B.CmX
            ' CmLT is the moment factor of the strong axis, the same input as Cy.
            Dim CmLT As Double = B.CmX
            Dim Cz As Double = B.CmY

            ' Each equation goes out as eight parallel arrays. Index by index, MySt/MySd pair a
            ' numerator text piece with the subscript written after it, and MyNt/MyNd do the same
            ' for the denominator. The four sub arrays are only sized, so their entries stay
            ' Nothing.
            Dim MySt() As String
            Dim MyNt() As String
            Dim MySd() As String
            Dim MyNd() As String
            Dim MySsub() As String
            Dim MyNsub() As String
            Dim MySdsub() As String
            Dim MyNdsub() As String
            Dim MySimple(0) As String

            Select Case SectionClass
                Case 1, 2
                    ' Example: Cy = 0.9, λy = 1.5, Ned = 100, Xy = 0.8, NrK = 1000 and GammaM1 =
                    ' 1. Then min(1.3, 0.8) = 0.8 and 100/800 = 0.125, so kyy = 0.9 × (1 + 0.1) =
                    ' 0.99.
                    kyy = Cy * (1 + Math.Min(LamdaY - 0.2, 0.8) * Ned / (Xy * NrK / GammaM1))

                    ' ReDim without Preserve throws away what the previous equation left, so any
                    ' piece not set again is Nothing. Sizes 3 and 2 match the four numerator
                    ' pieces and three denominator pieces set below.
                    ReDim MySt(3)
                    ReDim MySd(3)
                    ReDim MySsub(3)
                    ReDim MySdsub(3)
                    ReDim MyNt(2)
                    ReDim MyNd(2)
                    ReDim MyNsub(2)
                    ReDim MyNdsub(2)


                    MySt(0) = "C"
                    MySd(0) = "my"
                    MySt(1) = "(1+ min(" & GREEK_Lamda
                    MySd(1) = "y"
                    MySt(2) = "- 0.2, 0.8)"
                    MySd(2) = ""
                    MySt(3) = "N"
                    MySd(3) = "ed"

                    MyNt(0) = "X"
                    MyNd(0) = "y"
                    MyNt(1) = "N"
                    MyNd(1) = "rK"
                    MyNt(2) = "/ " & GREEK_GAMMA
                    MyNd(2) = "M1"

                    MySimple(0) = MyCalc.Return_FractionGeneric(" ", "",
                                                         MySdsub, MySt, MySd, MySsub,
                                                         MyNdsub, MyNt, MyNd, MyNsub)


                    MyCalc.Add_GenericEquations("K", "yy", MySimple,
                                            Math.Round(kyy, 3), " Table B.1, B.2")

                    ' Only these types take the steeper 2λz − 0.6 term, capped at 1.4. With λz =
                    ' 1.2 the term is 1.8, capped to 1.4; the other branch would give min(1.0,
                    ' 0.8) = 0.8.
                    If S.Type = 0 Or S.Type = 3 Then 'I, HSS
                        kzz = Cz * (1 + Math.Min(2 * LamdaZ - 0.6, 1.4) * Ned / (Xz * NrK / GammaM1))

                        ReDim MySt(3)
                        ReDim MySd(3)
                        ReDim MySsub(3)
                        ReDim MySdsub(3)
                        ReDim MyNt(2)
                        ReDim MyNd(2)
                        ReDim MyNsub(2)
                        ReDim MyNdsub(2)


                        MySt(0) = "C"
                        MySd(0) = "mz"
                        MySt(1) = "(1+ min(2 " & GREEK_Lamda
                        MySd(1) = "z"
                        MySt(2) = "- 0.6, 1.4)"
                        MySd(2) = ""
                        MySt(3) = "N"
                        MySd(3) = "ed"

                        MyNt(0) = "X"
                        MyNd(0) = "z"
                        MyNt(1) = "N"
                        MyNd(1) = "rK"
                        MyNt(2) = "/ " & GREEK_GAMMA
                        MyNd(2) = "M1"

                        MySimple(0) = MyCalc.Return_FractionGeneric(" ", "",
                                                             MySdsub, MySt, MySd, MySsub,
                                                             MyNdsub, MyNt, MyNd, MyNsub)
                        MyCalc.Add_GenericEquations("K", "zz", MySimple,
                                                Math.Round(kzz, 3), " Table B.1, B.2")

                    Else
                        ' Every other section type uses the same λz − 0.2 form, capped at 0.8, as
                        ' kyy.
                        kzz = Cz * (1 + Math.Min(LamdaZ - 0.2, 0.8) * Ned / (Xz * NrK / GammaM1))

                        ReDim MySt(3)
                        ReDim MySd(3)
                        ReDim MySsub(3)
                        ReDim MySdsub(3)
                        ReDim MyNt(2)
                        ReDim MyNd(2)
                        ReDim MyNsub(2)
                        ReDim MyNdsub(2)


                        MySt(0) = "C"
                        MySd(0) = "mz"
                        MySt(1) = "(1+ min(" & GREEK_Lamda
                        MySd(1) = "z"
                        MySt(2) = "- 0.2, 0.8)"
                        MySd(2) = ""
                        MySt(3) = "N"
                        MySd(3) = "ed"

                        MyNt(0) = "X"
                        MyNd(0) = "z"
                        MyNt(1) = "N"
                        MyNd(1) = "rK"
                        MyNt(2) = "/ " & GREEK_GAMMA
                        MyNd(2) = "M1"

                        MySimple(0) = MyCalc.Return_FractionGeneric(" ", "",
                                                             MySdsub, MySt, MySd, MySsub,
                                                             MyNdsub, MyNt, MyNd, MyNsub)
                        MyCalc.Add_GenericEquations("K", "zz", MySimple,
                                                Math.Round(kzz, 3), " Table B.1, B.2")
                    End If

                    ' kyz comes from whichever kzz branch ran, so it has to follow the kzz block.
                    kyz = 0.6 * kzz
                    MyCalc.Add_TwoParameterMultiply("K", "yz", "0.6", "", "K", "zz",
                                                Math.Round(kyz, 3), " Table B.1, B.2")

                    ' Below λz = 0.4, kzy starts at 0.6 + λz and ends as the smaller of that and
                    ' Kzy_min. With λz = 0.3, CmLT = 0.9, Ned = 100, Xz = 0.5, NrK = 1000 and
                    ' GammaM1 = 1, the start is 0.9. Kzy_min = 1 − 10/325 ≈ 0.969, so kzy = 0.9.
                    If LamdaZ < 0.4 Then
                        kzy = 0.6 + LamdaZ

                        ' CmLT − 0.25 sits in the denominator. At CmLT = 0.25 it is zero, and
                        ' below that the subtracted term turns negative, which pushes the value
                        ' above 1.
                        Dim Kzy_min As Double = 1 - 0.1 * Ned / ((CmLT - 0.25) * Xz * NrK / GammaM1)

                        ReDim MySt(2)
                        ReDim MySd(2)
                        ReDim MySsub(2)
                        ReDim MySdsub(2)
                        ReDim MyNt(4)
                        ReDim MyNd(4)
                        ReDim MyNsub(4)
                        ReDim MyNdsub(4)


                        ' The numerator and the five-piece denominator follow the layout used for
                        ' the kzy formula in the other branch, without the λz factor.
                        MySt(0) = "0.1"
                        MySd(0) = ""
                        MySt(1) = "N"
                        MySt(2) = "ed"

                        MyNt(0) = "(C"
                        MyNd(0) = "mLT"
                        MyNt(1) = " -0.25)"
                        MyNt(2) = "X"
                        MyNd(2) = "z"
                        MyNt(3) = "N"
                        MyNd(3) = "rK"
                        MyNt(4) = "/ " & GREEK_GAMMA
                        MyNd(4) = "M1"

                        MySimple(0) = MyCalc.Return_FractionGeneric("1 -", "",
                                                             MySdsub, MySt, MySd, MySsub,
                                                             MyNdsub, MyNt, MyNd, MyNsub)

                        MyCalc.Add_GenericEquations("max K", "zy", MySimple,
                                                Math.Round(Kzy_min, 3), " Table B.2")
                        kzy = Math.Min(kzy, Kzy_min)

                        MyCalc.Add_SimpleEqual("K", "zy", Math.Round(kzy, 3), " Table B.2")
                    Else
                        ' From λz = 0.4 up, the λz-scaled formula is used and then raised to at
                        ' least the same formula without λz. With the numbers above and λz = 0.5,
                        ' kzy = 1 − 5/325 ≈ 0.985 against a minimum of 0.969, so kzy = 0.985. At
                        ' λz = 1 the two are equal.
                        MyCalc.Add_SimpleEqual(GREEK_Lamda, "z", Math.Round(LamdaZ, 3), " 0.4 or greater")
                        kzy = 1 - 0.1 * LamdaZ * Ned / ((CmLT - 0.25) * Xz * NrK / GammaM1)

                        ReDim MySt(2)
                        ReDim MySd(2)
                        ReDim MySsub(2)
                        ReDim MySdsub(2)
                        ReDim MyNt(4)
                        ReDim MyNd(4)
                        ReDim MyNsub(4)
                        ReDim MyNdsub(4)


                        MySt(0) = "0.1 " & GREEK_Lamda
                        MySd(0) = "z"
                        MySt(1) = "N"
                        MySt(2) = "ed"

                        MyNt(0) = "(C"
                        MyNd(0) = "mLT"
                        MyNt(1) = " -0.25)"
                        MyNt(2) = "X"
                        MyNd(2) = "z"
                        MyNt(3) = "N"
                        MyNd(3) = "rK"
                        MyNt(4) = "/ " & GREEK_GAMMA
                        MyNd(4) = "M1"

                        MySimple(0) = MyCalc.Return_FractionGeneric("1 -", "",
                                                             MySdsub, MySt, MySd, MySsub,
                                                             MyNdsub, MyNt, MyNd, MyNsub)

                        MyCalc.Add_GenericEquations("K", "zy", MySimple,
                                                Math.Round(kzy, 3), " Table B.2")

                        ' Only the first numerator piece changes, which turns the logged kzy
                        ' formula into the λz-free minimum. The other arrays keep their contents
                        ' because no ReDim comes between.
                        MySt(0) = "0.1"
                        MySd(0) = ""
                        MySimple(0) = MyCalc.Return_FractionGeneric("1 -", "",
                                                             MySdsub, MySt, MySd, MySsub,
                                                             MyNdsub, MyNt, MyNd, MyNsub)
                        Dim Kzy_min As Double = 1 - 0.1 * Ned / ((CmLT - 0.25) * Xz * NrK / GammaM1)
                        MyCalc.Add_GenericEquations("min K", "zy", MySimple,
                                                Math.Round(Kzy_min, 3), " Table B.2")
                        kzy = Math.Max(kzy, Kzy_min)

                        MyCalc.Add_SimpleEqual("K", "zy", Math.Round(kzy, 3), " Table B.2")
                    End If

                ' Classes 3 and 4 use 0.6λ capped at 0.6 on both axes, with no split by section
                ' type. Example: λy = 0.5, Cy = 0.9 and the ratio 0.125 give 0.9 × (1 + 0.3 ×
                ' 0.125) ≈ 0.934.
                Case 3, 4

                    kyy = Cy * (1 + Math.Min(0.6 * LamdaY, 0.6) * Ned / (Xy * NrK / GammaM1))
                    'calculation
                    ReDim MySt(3)
                    ReDim MySd(3)
                    ReDim MySsub(3)
                    ReDim MySdsub(3)
                    ReDim MyNt(2)
                    ReDim MyNd(2)
                    ReDim MyNsub(2)
                    ReDim MyNdsub(2)

                    MySt(0) = "C"
                    MySd(0) = "my"
                    MySt(1) = "(1+ min(0.6 "
                    MySt(2) = GREEK_Lamda
                    MySd(2) = "y"
                    MySt(3) = "0.6) N"
                    MySd(3) = "ed"

                    MyNt(0) = "X"
                    MyNd(0) = "y"
                    MyNt(1) = "N"
                    MyNd(1) = "rK"
                    MyNt(2) = "/ " & GREEK_GAMMA
                    MyNd(2) = "M1"

                    MySimple(0) = MyCalc.Return_FractionGeneric(" ", "",
                                                         MySdsub, MySt, MySd, MySsub,
                                                         MyNdsub, MyNt, MyNd, MyNsub)

                    MyCalc.Add_GenericEquations("K", "yy", MySimple,
                                            Math.Round(kyy, 3), " Table B.1, B.2")

                    kzz = Cz * (1 + Math.Min(0.6 * LamdaZ, 0.6) * Ned / (Xz * NrK / GammaM1))

                    ' The kzz equation reuses the kyy arrays and swaps only three subscripts, so
                    ' the text reads Cmz, λz and Xz. This relies on there being no ReDim between
                    ' the two equations.
                    MySd(0) = "mz"
                    MySd(2) = "z"
                    MyNd(0) = "z"
                    MySimple(0) = MyCalc.Return_FractionGeneric(" ", "",
                                                         MySdsub, MySt, MySd, MySsub,
                                                         MyNdsub, MyNt, MyNd, MyNsub)

                    MyCalc.Add_GenericEquations("K", "zz", MySimple,
                                            Math.Round(kzz, 3), " Table B.1, B.2")

                    ' Here kyz equals kzz rather than 0.6·kzz, so logging kzz records the same
                    ' number.
                    kyz = kzz
                    MyCalc.Add_TwoParameterMultiply("K", "yz", "K", "zz", "", "",
                                                Math.Round(kzz, 3), " Table B.1, B.2")

                    ' Same shape as the class 1/2 formula, with 0.05 in place of 0.1 and no λz <
                    ' 0.4 branch. With λz = 0.5 and the earlier numbers, 1 − 2.5/325 ≈ 0.992 beats
                    ' the minimum 1 − 5/325 ≈ 0.985, so kzy = 0.992.
                    kzy = 1 - 0.05 * LamdaZ * Ned / ((CmLT - 0.25) * Xz * NrK / GammaM1)

                    ReDim MySt(2)
                    ReDim MySd(2)
                    ReDim MySsub(2)
                    ReDim MySdsub(2)
                    ReDim MyNt(4)
                    ReDim MyNd(4)
                    ReDim MyNsub(4)
                    ReDim MyNdsub(4)

                    MySt(0) = "0.05 " & GREEK_Lamda
                    MySd(0) = "z"
                    MySt(1) = "N"
                    MySt(2) = "ed"

                    MyNt(0) = "(C"
                    MyNd(0) = "mLT"
                    MyNt(1) = " -0.25)"
                    MyNt(2) = "X"
                    MyNd(2) = "z"
                    MyNt(3) = "N"
                    MyNd(3) = "rK"
                    MyNt(4) = "/ " & GREEK_GAMMA
                    MyNd(4) = "M1"

                    MySimple(0) = MyCalc.Return_FractionGeneric("1 -", "",
                                                         MySdsub, MySt, MySd, MySsub,
                                                         MyNdsub, MyNt, MyNd, MyNsub)


                    MyCalc.Add_GenericEquations("K", "zy", MySimple,
                                            Math.Round(kzy, 3), " Table B.2")

                    ' Dropping λz from the first piece again turns the logged formula into the
                    ' minimum.
                    MySt(0) = "0.05"
                    MySd(0) = ""
                    MySimple(0) = MyCalc.Return_FractionGeneric("1 -", "",
                                                         MySdsub, MySt, MySd, MySsub,
                                                         MyNdsub, MyNt, MyNd, MyNsub)


                    Dim Kzy_min As Double = 1 - 0.05 * Ned / ((CmLT - 0.25) * Xz * NrK / GammaM1)
                    MyCalc.Add_GenericEquations("min K", "zy", MySimple,
                                            Math.Round(Kzy_min, 3), " Table B.2")
                    kzy = Math.Max(kzy, Kzy_min)

                    MyCalc.Add_SimpleEqual("K", "zy", Math.Round(kzy, 3), " Table B.2")

            End Select

        End Function

        ''' <summary>
        ''' Checks one member and hands back a plain-text report through MyResult, while MyCalc gets
        ''' the step-by-step record. MyB is updated in place with Pa, Fa, MaX, MaY and StressCheck.
        ''' The text report and the MyCalc record are built side by side but do not carry the same
        ''' lines.
        ''' </summary>
        Private Sub AS4100_Analyze(ByRef MyS As SteelBeam, ByRef MyC As Steel_Code,
                           ByRef MyL As BeamLoad,
                           ByRef MyB As Beam_Check,
                           ByRef MyI As ProjectInformation,
                           ByRef MyCalc As MyXML_Result,
                           ByRef MyResult As String)


            Dim MyStr As String = ""

            ' Each axis moment is the sum of the absolute values of its two inputs, so opposite
            ' signs cannot cancel. For example, Mx = −40 and MxDL = 15 give 55.
            Dim Mx As Double = Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL)
            Dim MyY As Double = Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL)

            ' Fa is P divided by area. Its sign later picks compression (zero included) or
            ' tension.
            Dim Fa As Double = MyL.P / MyS.A 'axial force
            Dim Fy As Double = MyS.Fy

            Dim MyText As String = "SECTION: " & MyS.DES & vbNewLine
            ' Only types 0, 1 and 2 get a description line here. Custom is reported separately, so
            ' a custom section can get two lines.
            If MyS.Type = 0 Then
                MyText = MyText & "Section is W or I beam" & vbNewLine
            End If
            ' PipeSection is passed to the section modulus routine for both axes.
            Dim PipeSection As Boolean = False
            If MyS.Type = 1 Then
                PipeSection = True
                MyText = MyText & "Section is pipe" & vbNewLine
            End If
            If MyS.Type = 2 Then
                MyText = MyText & "Section is hollow" & vbNewLine
            End If
            If MyS.IsCustom = True Then
                MyText = MyText & "Section is custom" & vbNewLine
            End If
            MyText = MyText & MyS.Section & vbNewLine
            MyCalc.Add_SimpleText(MyText)
            MyStr = MyStr & MyText & vbNewLine
            MyText = "Dead Load Moments: MxDL= " & Math.Round(MyL.MxDL, 2) & MyI.UnitM & ", MyDL= " & Math.Round(MyL.MyDL, 2) & " " & MyI.UnitM
            MyStr = MyStr & MyText & vbNewLine

            ' The classification call fills lamda_out, Lamdasp and Lamdasy and sets the web and
            ' flange compactness fields on MyS. Everything below reads those values, so the call
            ' has to run first.
            Dim lamda_out As Double
            Dim Lamdasp As Double
            Dim Lamdasy As Double

            'compression member
            '   clasify section
            AS4100_Check_Slenderness_Is_Compact(MyS, Fy, lamda_out, Lamdasp, Lamdasy, MyS.WebIsCompact, MyS.WebIsCompactB, MyS.FlangeIsCompact, MyS.FlangeIsCompactB, MyI, MyCalc)
            MyCalc.Add_SimpleText("Slenderness limits:")
            MyCalc.Add_SimpleText("Plasticity limit: " & GREEK_Lamda & "sp = " & Lamdasp)
            MyCalc.Add_SimpleText("Yield limit: " & GREEK_Lamda & "sy = " & Lamdasy)

            ' Web and flange classes are reported for types 0, 3 and 10 and for custom sections.
            ' Type 1 reports only its web value, as the pipe class. Type 2 reports neither.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Or MyS.Type = 10 Then

                Select Case MyS.WebIsCompact
                    Case 0
                        MyText = "Section has compact web in compression"
                    Case 1
                        MyText = "Section has noncompact web in compression"
                    Case 2
                        MyText = "Section has slender web in compression"
                End Select
                MyCalc.Add_SimpleText(MyText)
                MyStr = MyStr & MyText & vbNewLine


                Select Case MyS.FlangeIsCompact
                    Case 0
                        MyText = "Section has compact flange in compression"
                    Case 1
                        MyText = "Section has noncompact flange in compression"
                    Case 2
                        MyText = "Section has slender flange in compression"
                End Select
                MyCalc.Add_SimpleText(MyText)
                MyStr = MyStr & MyText & vbNewLine
            End If
            If MyS.Type = 1 Then
                Select Case MyS.WebIsCompact
                    Case 0
                        MyText = "Pipe is compact"
                        MyCalc.Add_SimpleText("Pipe is compact")
                    Case 1
                        MyText = "Pipe is noncompact"
                        MyCalc.Add_SimpleText("Pipe is noncompact")
                    Case 2
                        MyText = "Pipe is slender"
                        MyCalc.Add_SimpleText("Pipe is slender")
                End Select
                MyStr = MyStr & MyText & vbNewLine
            End If


            ' Zero stress counts as compression. Math.Abs keeps the printed magnitude positive in
            ' both branches.
            If Fa >= 0 Then
                MyStr = MyStr & "Axial Compression Stress, fa= " & Math.Round(Math.Abs(Fa), 2) & MyI.UnitFy & vbNewLine
                MyCalc.Add_SimpleText("Axial Compression Stress, fa= " & Math.Round(Math.Abs(Fa), 2) & MyI.UnitF & "/" & MyI.UnitA)

            Else 'tensile stress
                MyStr = MyStr & "Axial Tensile Stress, fa= " & Math.Round(Math.Abs(Fa), 2) & MyI.UnitFy & vbNewLine
                MyCalc.Add_SimpleText("Axial Tensile Stress, fa= " & Math.Round(Math.Abs(Fa), 2) & MyI.UnitF & "/" & MyI.UnitA)
            End If

            If Fa >= 0 Then
                ' The compression routine's result times area becomes a force. Pa is the smaller
                ' of that section capacity and the member capacity NCxx derived from it, and Fa is
                ' turned back into a stress.
                Dim Nsxx = AS4100_Ns_Compression(MyS, MyB, MyC, lamda_out, Lamdasy, MyI) * MyS.A
                Dim NCxx = AS4100_Nc(Nsxx, MyS, MyB, MyS.Fy, MyCalc, MyI, lamda_out, Lamdasy)
                MyB.Pa = Math.Min(NCxx, Nsxx)
                MyB.Fa = MyB.Pa / MyS.A
                MyStr = MyStr & "Ult. Compression Cap. f Pn= " & Math.Round(MyB.Pa, 2) & MyI.UnitF & vbNewLine
                MyCalc.Add_SimpleText("Ult. Compression Cap. f Pn= " & Math.Round(MyB.Pa, 2) & MyI.UnitF)
            Else
                ' In tension the order reverses: the routine returns a stress, and Pa is that
                ' stress times area.
                MyB.Fa = AS4100_NS_Tension(MyS, MyI)
                MyB.Pa = MyB.Fa * MyS.A
                MyStr = MyStr & "All. Tension Cap f Pn= " & Math.Round(MyB.Pa, 2) & MyI.UnitF & vbNewLine
                MyCalc.Add_SimpleText("Ult. Tension Cap. f Pn= " & Math.Round(MyB.Pa, 2) & MyI.UnitF)
            End If

            ' The modulus picked from Sxx or Zxx by the slenderness values, times Fy and the two
            ' unit factors, gives a moment. The text report labels this value, before any
            ' adjustment, as nominal.
            MyB.MaX = AS4100_Return_Used_Section_Modulus(MyS.Sxx, MyS.Zxx, lamda_out, Lamdasp, Lamdasy, PipeSection, True, MyCalc, "xx") * MyS.Fy * MyI.ConvFY * MyI.ConvDX
            MyStr = MyStr & "Nominal. Bending Cap. Mnx= " & Math.Round(MyB.MaX, 2) & MyI.UnitM & vbNewLine
            ' For types 0, 2, 3 and 4 the major-axis capacity is multiplied by alpha_s. The -1
            ' passed here differs from the MyB.Ky * MyB.Ly passed for the weak axis.
            If MyS.Type = 0 Or MyS.Type = 2 Or MyS.Type = 3 Or MyS.Type = 4 Then
                MyCalc.Add_SimpleText("Adjustment factor for main axis bending I, Channel, HS sections:")
                Dim alpha_s = AS4100_alpha_s(MyS, MyB, MyI, MyB.MaX, MyCalc, -1)

                MyCalc.Add_SimpleEqual(GREEK_ALPHA, "sx", Math.Round(alpha_s, 3), " Eq. 5.6.1.1 (2)")

                MyB.MaX *= alpha_s

                MyCalc.Add_TwoParameterMultiply("M", "nx", GREEK_ALPHA, "sx", "M", "nx", Math.Round(MyB.MaX, 2) & MyI.UnitM, " adjusted moment capacity")

            End If

            MyCalc.Add_SimpleText("Ult. Bending Cap. Mnx= " & Math.Round(MyB.MaX, 2) & MyI.UnitM)

            MyB.MaY = AS4100_Return_Used_Section_Modulus(MyS.Syy, MyS.Zyy, lamda_out, Lamdasp, Lamdasy, PipeSection, True, MyCalc, "yy") * MyS.Fy * MyI.ConvDX * MyI.ConvFY
            MyStr = MyStr & "Ult. Bending Cap. Mny= " & Math.Round(MyB.MaY, 2) & MyI.UnitM & vbNewLine
            MyCalc.Add_SimpleText("Ult. Bending Cap. Mny= " & Math.Round(MyB.MaY, 2) & MyI.UnitM)

            ' Only types 2 and 3 get the weak-axis factor, which receives MyB.Ky * MyB.Ly.
            If MyS.Type = 2 Or MyS.Type = 3 Then
                MyCalc.Add_SimpleText("Adjustment factor for weak axis bending Channel, HS sections:")

                Dim alpha_s = AS4100_alpha_s(MyS, MyB, MyI, MyB.MaY, MyCalc, MyB.Ky * MyB.Ly)

                MyCalc.Add_SimpleEqual(GREEK_ALPHA, "sy", Math.Round(alpha_s, 3), " Eq. 5.6.1.1 (2)")

                MyB.MaY *= alpha_s

                MyCalc.Add_TwoParameterMultiply("M", "ny", GREEK_ALPHA, "sy", "M", "ny", Math.Round(MyB.MaY, 2) & MyI.UnitM, " adjusted moment capacity")

            End If


            'calculate beam-column strength checl
            MyB.StressCheck = Math.Round(Check_SteelBeam_AS4100(MyS, MyB, MyC, MyL.P, Mx, MyY, MyB.Pa, MyB.MaX, MyB.MaY, MyCalc), 3)
            ' StressCheck was rounded to three places before this test, so a ratio such as 1.0004
            ' reads as 1 and is reported adequate.
            Dim MyText3 As String
            If MyB.StressCheck > 1 Then
                MyText3 = "Section not adequate."
            Else
                MyText3 = "Section adequate."
            End If

            ' The 0.9 factor comes after the check, so Check_SteelBeam_AS4100 received the
            ' unfactored capacities. From here on MyB holds the factored values.
            MyB.MaY *= 0.9
            MyB.MaX *= 0.9
            MyCalc.Add_TwoParameterMultiply(GREEK_PHI & "M", "nx", "0.9", "", "M", "nx", Math.Round(MyB.MaX, 2) & MyI.UnitM, "")
            MyCalc.Add_TwoParameterMultiply(GREEK_PHI & "M", "ny", "0.9", "", "M", "ny", Math.Round(MyB.MaY, 2) & MyI.UnitM, "")

            MyStr = MyStr & "Combined Stress Check= " & MyB.StressCheck & " " & MyText3 & vbNewLine
            MyCalc.Add_SimpleText("Combined Stress Check= " & MyB.StressCheck)

            MyCalc.Add_SimpleText(MyText3)


            ' MyResult is written only at the end, so an exception above leaves the caller's
            ' string as it was.
            MyResult = MyStr

        End Sub


        ''' <summary>
        ''' Returns B/t scaled by Fy/C1 for a pipe, with C1 starting at 250, and logs the steps
        ''' under a compression heading.
        ''' </summary>
        Public Function AS4100_Slenderness_Lamda_Pipe(ByRef B As Double, ByRef t As Double, ByRef Fy As Double, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result) As Double
            Dim C1 As Double = 250
            MyCalc.Add_SimpleText("Classify Pipe Section for compression:")

            ' 250 is kept unchanged only for unit system 2, whose entry is UnitConvert(1), since
            ' entries sit at index UnitSystem − 1. Any other system rescales it by the ratio of
            ' the two fc values.
            If MyI.UnitSystem <> 2 Then
                C1 *= UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
            End If
            ' Example: B = 200, t = 10 and Fy = 300 in system 2 give 20 × 1.2 = 24. A zero t gives
            ' Infinity.
            Dim lamdas_out As Double = B / t * (Fy / C1)
            ' The logged equation uses fixed labels d, t, Fy and 250; only the result reflects a
            ' rescaled C1.
            MyCalc.Add_FractionTwoByTwo(GREEK_Lamda, "s", "d", "0", "", "F", "y", "", "t", "", "", "250", "", "", Math.Round(lamdas_out, 3), "")

            Return lamdas_out
        End Function


    End Class
End Module
