' Classifies a steel section's flange into Eurocode 3 cross-section classes 1 to 4. It compares a
' flange width-to-thickness ratio c/t against limits scaled by ε = √(235/fy), and rescales the 235
' reference stress into the active unit system whenever the unit system is not 2. There are three
' cases: combined compression and biaxial bending for an H flange, using α and ψ taken from corner
' stresses; pure compression; and axial load with weak-axis bending, using a plastic neutral-axis
' position and a buckling factor kσ. Each function appends its steps to MyCalc in calculation
' order so the report reads as a derivation, and then returns the class number.
Imports Clipper2Lib
Imports DeepEx.Combinatorics
Imports DeepEx.GraphEngine
Imports DeepEx.WinForms
Imports DeepExLinkCsharp.Code3D
Imports DevExpress.Office.History
Imports MathNet.Numerics
Imports System.Numerics
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports TriangleNet

Partial Module MOD_SteelBeamCalculator


    Partial Public Class SteelBeamCalculator


#Region "Steel beam code: Eurocode"

        ''' <summary>
        ''' Builds c/t, the compressed fraction α and the stress ratio ψ, then derives the Class 1
        ''' and 2 limits from α and the Class 3 limit from ψ. T is tested against them in ascending
        ''' order: T ≤ LIM1 gives 1, up to LIM2 gives 2, up to LIM3 gives 3, and above that gives 4.
        ''' </summary>
        Private Function EC3_Classify_FlangeHSClass_CompressionAndBending(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef Ned As Double,
                                                                            ByRef MyI As ProjectInformation, ByRef L As BeamLoad, ByRef MyCalc As MyXML_Result) As Integer

            ' Starts at class 1 and is only overwritten by RET at the end.
            EC3_Classify_FlangeHSClass_CompressionAndBending = 1
            Dim RET As Integer = 1
            ' Multiplier applied to both moments when computing corner stresses.
            Dim i2 As Double = 1.0
            Dim Fy2 As Double = Fy

            ' This E is the 235 MPa reference yield stress used in ε, not an elastic modulus.
            Dim E As Double = 235
            Dim pe As Double
            Dim T As Double
            '*)3.1 calculate limits
            'c/t ratio:

            Dim bfi As Double = S.bf - Math.Max(2 * S.tw, 2 * S.k)
            ' T1 first holds the full flange width for the α formula; it is reused later as the
            ' Class 3 limit.
            Dim T1 As Double = S.bf
            ' Example: bf = 200, tw = 8, k = 15 gives bfi = 200 − max(16, 30) = 170; with tf = 10,
            ' T = 17.
            T = bfi / S.tf
            MyCalc.Add_TwoParameterFractionExtended("T/tf = C/t =", "", "T", "", "", "t", "f", "", T.Round(3), " ",
                                                S.T.Round(MyI.RoundDX), 1.0, 1.0, S.tw.Round(MyI.RoundDX))

            ' Scaling 235 by the ratio of stress conversion factors keeps ε dimensionless in
            ' non-default unit systems; Fy2 is converted at the same time for the ψ ratio.
            If MyU <> 2 Then
                E *= UnitConvert(1).fc / UnitConvert(MyU - 1).fc
                i2 = MyI.ConvLD
                Fy2 *= MyI.ConvFY
            End If
            ' i2 is reset to ConvLD whichever unit branch ran, so the moments are always scaled by
            ' it.
            i2 = MyI.ConvLD
            ' Example: Fy = 355 in the default units gives ε = √(235/355) ≈ 0.814.
            pe = Math.Sqrt(E / Fy)

            MyCalc.Add_TwoParameterFractionExtendedWithRoot(GREEK_Epsilon, "", "235 MPa", "", "", "F", "y", "", pe.Round(3), " ",
                                               E.Round(3), 0, 0, Fy.Round(3), 1)

            ' α = (0.5 bf + 0.5 Ned/(tf·fy·ConvFY) − k)/bfi. Axial force shifts the compressed
            ' share of c. Example: Ned = 0, bf = 200, k = 15, bfi = 170 gives α = 85/170 = 0.5.
            Dim AL As Double = 1 / bfi * (T1 * 0.5 + 0.5 * Ned / (S.tf * Fy * MyI.ConvFY) - S.k)

            MyCalc.Add_TwoParametersFractionTimesParameterMinusFractionMinusParameter(GREEK_ALPHA, "", 0, "1", "", "", "T",
                                "", "", 0, "0.5 Bf", "", "", "0.5 N", "ed", "", "t", "f", "", "f", "y", "", "-K", "", AL.Round(3), " ")
            ' The clamp to [0, 1] keeps the limit formulas away from negative α, which would
            ' otherwise produce negative limits.
            AL = Math.Max(Math.Min(AL, 1.0), 0.0)
            MyCalc.Add_SimpleText(GREEK_ALPHA & " between 0 And 1, " & GREEK_ALPHA & " = " & AL.Round(3))

            '------------------------
            MyCalc.Add_SimpleText("Calculate elastic stresses at section edges:")
            ' The four sign combinations of ±My/Wy ±Mz/Wz give the stress at each flange tip; the
            ' lowest of them feeds ψ.
            Dim sK7_2_1 As Double = Ned / S.A + L.Mx * i2 / S.Sxx + L.Myy * i2 / S.Syy
            MyCalc.Add_ThreeFractionsAddSubtract(GREEK_Sigma, "bot.right", "+", 0, "N", "ed", "", "A", "st", "", "+", "0",
                                                 "M", "y", "", "W", "el.y", "", "+", "0", "M", "z", "", "W", "el.z ", "", sK7_2_1.Round(3), MyI.UnitF & "/" & MyI.UnitD & "2")

            Dim sK7_2_2 As Double = Ned / S.A + L.Mx * i2 / S.Sxx - L.Myy * i2 / S.Syy
            MyCalc.Add_ThreeFractionsAddSubtract(GREEK_Sigma, "bot.left", "+", 0, "N", "ed", "", "A", "st", "", "+", "0",
                                                 "M", "y", "", "W", "el.y", "", "-", "0", "M", "z", "", "W", "el.z ", "", sK7_2_2.Round(3), MyI.UnitF & "/" & MyI.UnitD & "2")

            Dim sK7_2_3 As Double = Ned / S.A - L.Mx * i2 / S.Sxx + L.Myy * i2 / S.Syy
            MyCalc.Add_ThreeFractionsAddSubtract(GREEK_Sigma, "top.right", "+", 0, "N", "ed", "", "A", "st", "", "-", "0",
                                                 "M", "y", "", "W", "el.y", "", "+", "0", "M", "z", "", "W", "el.z ", "", sK7_2_3.Round(3), MyI.UnitF & "/" & MyI.UnitD & "2")

            Dim sK7_2_4 As Double = Ned / S.A - L.Mx * i2 / S.Sxx - L.Myy * i2 / S.Syy
            MyCalc.Add_ThreeFractionsAddSubtract(GREEK_Sigma, "top.left", "+", 0, "N", "ed", "", "A", "st", "", "-", "0",
                                                 "M", "y", "", "W", "el.y", "", "-", "0", "M", "z", "", "W", "el.z ", "", sK7_2_4.Round(3), MyI.UnitF & "/" & MyI.UnitD & "2")


            ' The min is capped at 0, so if all four corners are positive it reads as 0.
            Dim sigmin As Double = Math.Min(Math.Min(Math.Min(sK7_2_1, sK7_2_2), Math.Min(sK7_2_3, sK7_2_4)), 0)

            ' T2 and T3 receive the Class 1 and Class 2 limits; which formula applies depends on
            ' α.
            Dim T2 As Double
            Dim T3 As Double

            '*)3.2 classify class
            If AL > 0.5 Then

                MyCalc.Add_SimpleText(GREEK_ALPHA & " greater than 0.5 thus classification limits:")
                ' Example: α = 1 and ε = 1 give LIM1 = 396/12 = 33 and LIM2 = 456/12 = 38.
                T2 = 396.0 * pe / (13.0 * AL - 1.0)
                T3 = 456.0 * pe / (13.0 * AL - 1.0)
                MyCalc.Add_FractionOneByTwoExtended("Limit Class 1: LIM", "1", "396 " & GREEK_Epsilon, "", "", "13 " & GREEK_ALPHA, "", "", "-1", "", "", T2.Round(3), ", Class 1 flange bending/compression",
                                                    (396.0 * pe).Round(4), 0, 0, (13.0 * AL).Round(4), 0, -1)
                MyCalc.Add_FractionOneByTwoExtended("Limit Class 2: LIM", "2", "456 " & GREEK_Epsilon, "", "", "13 " & GREEK_ALPHA, "", "", "-1", "", "", T3.Round(3), ", Class 2 flange bending/compression",
                                                    (456.0 * pe).Round(4), 0, 0, (13.0 * AL).Round(4), 0, -1)
            Else
                ' Example: α = 0.5 and ε = 1 give LIM1 = 36/0.5 = 72 and LIM2 = 41.5/0.5 = 83.
                MyCalc.Add_SimpleText(GREEK_ALPHA & " 0.5 or smaller thus classification limits:")
                ' For α ≤ 0.5 the limits are divided by α, so α = 0 gives infinite Class 1 and 2
                ' limits.
                T2 = 36.0 * pe / AL
                T3 = 41.5 * pe / AL
                MyCalc.Add_TwoParameterFractionExtended("Limit Class 1: LIM", "1", "36 " & GREEK_Epsilon, "", "", GREEK_ALPHA, "", "", T2.Round(3), ", Class 1 flange bending/compression",
                                                    (36.0 * pe).Round(4), 0, 0, AL.Round(4))
                MyCalc.Add_TwoParameterFractionExtended("Limit Class 2: LIM", "2", "41.5 " & GREEK_Epsilon, "", "", GREEK_ALPHA, "", "", T3.Round(3), ", Class 2 flange bending/compression",
                                                    (41.5 * pe).Round(4), 0, 0, AL.Round(4))
            End If
            '------------------------
            Dim VAL As Double = sigmin / Fy2
            ' Because sigmin is capped at 0, ψ is never positive, and a section with no negative
            ' corner gets ψ = 0.
            MyCalc.Add_TwoParameterFractionExtended(GREEK_PSI, "", GREEK_Sigma, "max.Tension", "", "f", "y", "", VAL.Round(3), " ", sigmin.Round(3), 0, 0, Fy2.Round(3))

            '------------------------
            If VAL > -1.0 Then
                ' This limit is used while ψ is above -1.
                T1 = 42.0 * pe / (0.67 + 0.33 * VAL)
                ' Example: ψ = 0 gives 42ε/0.67 ≈ 62.7ε. As ψ nears −1 this formula approaches
                ' about 123.5ε, close to the 124ε the other branch gives at ψ = −1.
                MyCalc.Add_TwoParameterFraction("Limit Class 3: LIM", "3", "42 " & GREEK_Epsilon, "", "0.67 + 0.33 " & GREEK_PSI, "", T1.Round(3), ", Class 3 bending compression")
            Else
                ' This limit is used while ψ is -1 or below.
                T1 = 62.0 * pe * (1 - VAL) * Math.Sqrt(Math.Abs(VAL))
                ' Example: ψ = −2 gives 62ε·3·√2 ≈ 263ε.
                MyCalc.Add_ParameterMultiplyParenthesesTwoParametersTimesLastParameterPower("Limit Class 3: LIM", "3", "62 " & GREEK_Epsilon, "", "1", "", GREEK_PSI, "", "|" & GREEK_PSI & "|", "", "0.5", T1.Round(3), "Class 3 bending compression")

            End If


            '*)3.3 return the result
            If T > T2 And T <= T3 Then
                MyCalc.Add_SimpleText("T/tf between flange class 1 and 2 limits. Flange classified as Class 2")
                RET = 2
            ElseIf T > T3 And T <= T1 Then
                MyCalc.Add_SimpleText("T/tf between flange class 2 and 3 limits. Flange classified as Class 3")
                RET = 3
            ElseIf T > T1 Then
                MyCalc.Add_SimpleText("T/tf greater than flange class 3 limit. Flange classified as Class 4")
                RET = 4
            Else
                ' Reached for T ≤ LIM1, and also when every comparison is false, for instance when
                ' T is NaN, so those cases report Class 1.
                MyCalc.Add_SimpleText("T/tf smaller than flange Class 1 limit. Flange classified as Class 1")
            End If

            ' Sets the function's return value to RET, which is 1 unless one of the checks above
            ' changed it.
            EC3_Classify_FlangeHSClass_CompressionAndBending = RET
        End Function

        ''' <summary>
        ''' Pure-compression flange check with fixed limits of 9ε, 10ε and 14ε. Unlike the function
        ''' above, c is measured from the root radius, using k − tf, and depends on the section
        ''' type.
        ''' </summary>
        Private Function EC3_Classify_FlangeClass_Compression(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer,
                                                                      ByRef MyCalc As MyXML_Result) As Integer
            EC3_Classify_FlangeClass_Compression = 1
            Dim RET As Integer = 1
            Dim E As Double = 235
            Dim pe As Double
            '*)3.1 calculate limits
            MyCalc.Add_SimpleText("Classify flange section for compression:")
            ' Same 235 rescaling as above, so the fixed limits stay consistent across unit
            ' systems.
            If MyU <> 2 Then E *= UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            pe = Math.Sqrt(E / Fy)
            Dim T1 As Double = 9.0 * pe
            Dim T2 As Double = 10.0 * pe
            Dim T3 As Double = 14.0 * pe
            MyCalc.Add_TwoParameterMultiply("Flange limit class 1 LIM", "1F", "9", "", GREEK_Epsilon, "", T1.Round(3), "")
            MyCalc.Add_TwoParameterMultiply("Flange limit class 2 LIM", "2F", "10", "", GREEK_Epsilon, "", T2.Round(3), "")
            MyCalc.Add_TwoParameterMultiply("Flange limit class 3 LIM", "3F", "14", "", GREEK_Epsilon, "", T3.Round(3), "")
            Dim T As Double
            ' Type 3 takes the whole outstand on one side of the web as c, while other types use
            ' half the flange minus half the web. Example H: bf = 200, k = 25, tf = 10, tw = 8
            ' gives (100 − 15 − 4)/10 = 8.1, which is ≤ 9 when ε = 1, so Class 1.
            If S.Type = 3 Then
                T = (S.bf - (S.k - S.tf) - S.tw) / S.tf
                MyCalc.Add_SimpleText("Channel flange C/T= (bf - (k-tf) - tw)/tf = " & T.Round(3))
            Else
                T = (0.5 * S.bf - (S.k - S.tf) - 0.5 * S.tw) / S.tf
                MyCalc.Add_SimpleText("H Section flange C/T= (0.5 bf - (k-tf) - 0.5 tw)/tf = " & T.Round(3))
            End If
            '*)3.2 Calculate T
            If T > T1 And T <= T2 Then
                RET = 2
                MyCalc.Add_SimpleText("Flange C/T between class 1 and 2 limits. Flange classified for compression as Class 2")
            ElseIf T > T2 And T <= T3 Then
                RET = 3
                MyCalc.Add_SimpleText("Flange C/T between class 2 and 3 limits. Flange classified for compression as Class 3")
            ElseIf T > T3 Then
                RET = 4
                MyCalc.Add_SimpleText("Flange C/T greater than class 3 limit. Flange classified for compression as Class 4")
            Else
                MyCalc.Add_SimpleText("Flange C/T smaller than class 1 limit. Flange classified for compression as Class 1")
            End If
            EC3_Classify_FlangeClass_Compression = RET
        End Function

        ''' <summary>
        ''' Classifies the flange under axial load plus weak-axis bending. The compressed fraction
        ''' αc comes from the plastic neutral-axis position returned by
        ''' EC3_Return_Hbeam_WeakNA_Plastic, the Class 1 and 2 limits are divided by αc, and the
        ''' Class 3 limit uses kσ from EC3_Return_FlangeKc. Both helpers receive the section and
        ''' loads; the kσ helper also writes to MyCalc, so its lines appear between the limits.
        ''' </summary>
        Public Function EC3_Classify_FlangeWeakAxialAndBending(ByRef S As SteelBeam, ByRef Fy As Double,
                                                               ByRef Myy As Double, ByRef Mxx As Double, ByRef N As Double, ByRef MyI As ProjectInformation,
                                                               ByRef MyCalc As MyXML_Result) As Integer
            Dim RET As Integer = 1
            Dim i2 As Integer = 1
            MyCalc.Add_SimpleText("Classify flange in axial load and bending:")
            Dim AMIN As Double
            ' ALT is the approximate neutral-axis position; AMIN is passed in for the helper to
            ' use.
            Dim ALT As Double = EC3_Return_Hbeam_WeakNA_Plastic(S, Myy, N, MyI, AMIN)
            MyCalc.Add_SimpleEqual("Approx. location of NA from plastic analysis " & GREEK_ALPHA, "temp", ALT.Round(3), " ")
            Dim AL As Double
            ' Folds the neutral-axis position into the compressed share of the flange outstand.
            ' Example: ALT = 0.7 gives 0.3, ALT = 0.2 gives 0.3, and ALT = 0.5 gives 0.5.
            If ALT >= 0.5 Then
                AL = 1 - ALT
                MyCalc.Add_TwoParameterSubtract("alphatemp greater than 0.5, flange region in compression " &
                                                GREEK_ALPHA, "c", "1", "", GREEK_ALPHA, "temp", AL.Round(3), " Table 5.2")
            Else
                AL = 0.5 - ALT
                MyCalc.Add_TwoParameterSubtract("alphatemp 0.5 or smaller, flange region in compression " &
                                                GREEK_ALPHA, "c", "0.5", "", GREEK_ALPHA, "temp", AL.Round(3), " Table 5.2")
            End If

            Dim T1 As Double
            Dim T2 As Double

            Dim MyU As Integer = MyI.UnitSystem
            Dim E As Double = 235
            ' Same 235 rescaling for non-default unit systems as in the other two functions.
            If MyU <> 2 Then E *= UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            Dim pe As Double = Math.Sqrt(E / Fy)

            'Classify flange
            If i2 Then
                ' Example: αc = 0.3 and ε = 1 give LIM1 = 30 and LIM2 ≈ 33.3. A zero αc would make
                ' both limits infinite, leaving only the Class 3 limit able to separate classes.
                T1 = 9.0 * pe / AL
                T2 = 10.0 * pe / AL
                MyCalc.Add_TwoParameterFractionExtended("Flange class limit 1 LIM", "1F", "9 " & GREEK_Epsilon, "", "",
                                                        GREEK_ALPHA, "c", "", T1.Round(3), " Table 5.2",
                                                        (9.0 * pe).Round(3), 0, 0, AL.Round(4))

                MyCalc.Add_TwoParameterFractionExtended("Flange class limit 2 LIM", "2F", "10 " & GREEK_Epsilon, "", "",
                                                        GREEK_ALPHA, "c", "", T2.Round(3), " Table 5.2",
                                                        (10.0 * pe).Round(3), 0, 0, AL.Round(4))

            Else
                T1 = 9.0 * pe / (AL * Math.Sqrt(AL))
                T2 = 10.0 * pe / (AL * Math.Sqrt(AL))

                MyCalc.Add_FractionOneByTwoExtended("Flange class limit 1 LIM", "1F", "9 " & GREEK_Epsilon, "", "",
                                                        GREEK_ALPHA, "c", "", GREEK_ALPHA, "c", "0.5", T1.Round(3), ", Table 5.2",
                                                        (9.0 * pe).Round(3), 0, 0, AL.Round(3), 0.5, AL.Round(3))

                MyCalc.Add_FractionOneByTwoExtended("Flange class limit 2 LIM", "2F", "10 " & GREEK_Epsilon, "", "",
                                                        GREEK_ALPHA, "c", "", GREEK_ALPHA, "c", "0.5", T2.Round(3), ", Table 5.2",
                                                        (10.0 * pe).Round(3), 0, 0, AL.Round(3), 0.5, AL.Round(3))

            End If

            ' kσ is computed here, after the Class 1 and 2 limits, so its report lines follow
            ' theirs.
            Dim KC As Double = EC3_Return_FlangeKc(S, N, Myy, Mxx, MyI, MyCalc)
            ' Example: kσ = 0.43 and ε = 1 give LIM3 = 21·√0.43 ≈ 13.8.
            Dim T3 As Double = 21 * pe * Math.Sqrt(KC)
            MyCalc.Add_TwoParameterMultiplyLastParenthesesPower("Flange class limit 3 LIM", "3F", "21", "", GREEK_Epsilon, "", "", "", "K",
                                                                GREEK_Sigma, "0.5", T3.Round(3), " ")

            Dim T As Double
            ' c/t uses the same type-dependent geometry as the pure-compression check.
            If S.Type = 3 Then
                T = (S.bf - (S.k - S.tf) - S.tw) / S.tf
                MyCalc.Add_SimpleText("Channel flange C/T= (bf - (k-tf) - tw)/tf = " & T.Round(3))
            Else
                T = (0.5 * S.bf - (S.k - S.tf) - 0.5 * S.tw) / S.tf
                MyCalc.Add_SimpleText("H Section flange C/T= (0.5 bf - (k-tf) - 0.5 tw)/tf = " & T.Round(3))
            End If
            '*)3.2 Calculate T
            If T > T1 And T <= T2 Then
                RET = 2
                MyCalc.Add_SimpleText("Flange C/T between class 1 and 2 limits. Flange classified for axial and bending as Class 2")
            ElseIf T > T2 And T <= T3 Then
                RET = 3
                MyCalc.Add_SimpleText("Flange C/T between class 2 and 3 limits. Flange classified for axial and bending as Class 3")
            ElseIf T > T3 Then
                RET = 4
                MyCalc.Add_SimpleText("Flange C/T greater than class 3 limit. Flange classified for axial and bending as Class 4")
            Else
                MyCalc.Add_SimpleText("Flange C/T smaller than class limit. Flange classified for axial and bending as Class 1")
            End If

            Return RET
        End Function
#End Region

    End Class
End Module
