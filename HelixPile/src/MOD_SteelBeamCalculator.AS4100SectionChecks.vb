' Classifies steel sections by the slenderness of their plate elements against AS4100 limits,
' turns that class into an effective section modulus or area, and derives axial capacities, a
' moment amplification factor and a combined axial-and-bending ratio.
' AS4100_Check_Slenderness_Is_Compact calls AS4100_Slenderness_Lamda and the limit subs, then
' hands back the governing λs, λsp and λsy through ByRef arguments along with a class code of 0, 1
' or 2. Those λ values are the inputs that AS4100_Return_Used_Section_Modulus,
' AS4100_Ns_Compression and AS4100_Nc take. Most steps also append lines to the shared
' MyXML_Result, so the report follows the order of the calls.
Imports System.Numerics
Imports HelixPile.Mod_Math

Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator

        'AS4100 section 5.2.3
        Public Function AS4100_Slenderness_Lamda(ByRef B As Double, ByRef t As Double, ByRef Fy As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef CheckFlange As Boolean) As Double
            Dim L As Double
            ' The reference yield stress of the √(fy/250) factor, in MPa before any unit
            ' conversion.
            Dim Fy_ref As Double = 250 'MPa
            If CheckFlange Then
                MyCalc.Add_SimpleText("Classify section Flange for compression:")
            Else
                MyCalc.Add_SimpleText("Classify section Web for compression:")
            End If
            ' For any other unit system, 250 is rescaled by the ratio of the UnitConvert(1) factor
            ' to the project's UnitConvert(UnitSystem - 1) factor. This puts Fy and Fy_ref in the
            ' same units, so the square root is unitless.
            If MyI.UnitSystem <> 2 Then 'We must convert to KN
                Fy_ref = Fy_ref * UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
            End If
            ' Example: b = 100, t = 10, Fy = 250 gives 10 × 1 = 10, and Fy = 350 gives 10 × √1.4 ≈
            ' 11.83. The caller decides whether B is a flange outstand, a full flange or a web
            ' depth.
            L = B / t * System.Math.Sqrt(Fy / Fy_ref)
            ' The report always shows the literal 250 in the fraction, even when Fy_ref was
            ' converted above.
            MyCalc.Add_OneParameterMergeTwoParameterFraction(GREEK_Lamda, "e", "(b/t)", "", "", "F", "y", "250", "", Math.Round(L, 3), "", 1)
            Return L
        End Function
        'Finished
        'AS4100- Section 3.4 or 4.2.5
        Public Function Check_SteelBeam_AS4100(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByVal P As Double, ByVal Mx As Double, ByVal Myy As Double, ByRef Psd As Double, ByRef MsdXX As Double, ByRef MsdYY As Double, ByRef MyCalc As MOD_XmlResults.MyXML_Result) As Double
            ' 1. Section 3.4 Check combined axial and bending
            MyCalc.Add_SimpleEqual(GREEK_PHI, "bending", "0.9", " for following equation")
            Dim sNa, sMx, sMy_ As Double
            Dim Eq2 As Double
            sNa = Math.Abs(P / MyS.A)
            sNa = 0
            Try
                ' A Double division does not throw, so Psd = 0 gives an infinite term (NaN when P
                ' is also 0), and that term carries into Eq2.
                sNa = P / Psd
            Catch ex As Exception

            End Try

            sMx = 0
            Try
                ' Only the moment terms apply the 0.9 capacity factor here. The axial term uses
                ' Psd as given. Example: Mx = 90 and MsdXX = 200 give 90 / 180 = 0.5.
                sMx = Mx / (0.9 * MsdXX)
            Catch ex As Exception

            End Try

            sMy_ = 0
            Try
                sMy_ = Myy / (0.9 * MsdYY)
            Catch ex As Exception

            End Try

            ' This is a linear interaction sum that the report compares with 1. Each term is taken
            ' as a magnitude, so actions of opposite sign add rather than offset. Example: 0.3
            ' + 0.4 + 0.2 = 0.9.
            Eq2 = Math.Abs(sNa) + Math.Abs(sMx) + Math.Abs(sMy_)

            ' The arrays describe the numerator and denominator symbols of each fraction in the
            ' printed equation. DF holds the three rendered fractions N/Nrd, Mx/φMx and Mz/φMz.
            Dim DF(2) As String : Dim NF(0) As String : Dim UpF(0) As String : Dim DownF(0) As String : Dim UpLimitF(0) As String
            Dim NF2(0) As String : Dim UpF2(0) As String : Dim DownF2(0) As String : Dim UpLimitF2(0) As String

            NF(0) = "N" : UpF(0) = "ed"
            NF2(0) = "N" : UpF2(0) = "rd"
            DF(0) = MyCalc.Return_FractionGeneric("", "", DownF, NF, UpF, UpLimitF, DownF2, NF2, UpF2, UpLimitF2)

            ' ReDim without Preserve replaces each array with a fresh single empty element, so
            ' labels from the previous fraction do not leak into the next.
            ReDim NF(0), UpF(0), UpLimitF(0), DownF(0), NF2(0), UpF2(0), UpLimitF2(0), DownF2(0)
            NF(0) = "M" : UpF(0) = "x,sd"
            NF2(0) = GREEK_PHI & " M" : UpF2(0) = "x,rd"
            ' The "+" operator argument joins this fraction to the previous one. The first
            ' fraction passes "" because nothing comes before it.
            DF(1) = MyCalc.Return_FractionGeneric("+", "", DownF, NF, UpF, UpLimitF, DownF2, NF2, UpF2, UpLimitF2)

            ReDim NF(0), UpF(0), UpLimitF(0), DownF(0), NF2(0), UpF2(0), UpLimitF2(0), DownF2(0)
            NF(0) = "M" : UpF(0) = "z,sd"
            NF2(0) = GREEK_PHI & " M" : UpF2(0) = "z,rd"
            DF(2) = MyCalc.Return_FractionGeneric("+", "", DownF, NF, UpF, UpLimitF, DownF2, NF2, UpF2, UpLimitF2)

            MyCalc.Add_GenericEquations("RAT", "1", DF, Math.Round(Eq2, 3), " ")

            Return Eq2

        End Function

        '3. Section 5.2.2
        Public Function AS4100_Check_Slenderness_Is_Compact(ByRef MyS As SteelBeam, ByRef My_Fy As Double, ByRef Section_Lamda_S As Double, ByRef Section_Lamda_SP As Double, ByRef Section_Lamda_SY As Double, ByRef WebIsCompact As Integer, ByRef WebIsCompactB As Integer, ByRef FlangeIsCompact As Integer, ByRef FlangeIsCompactB As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyCalc As MOD_XmlResults.MyXML_Result) As Integer

            Dim Lamda_F As Double
            Dim Lamda_F_EP As Double
            Dim Lamda_F_EY As Double
            Dim Lamda_W As Double
            Dim Lamda_W_EP As Double
            Dim Lamda_W_EY As Double
            Dim Lamda As Double
            Dim Lamda_EP As Double
            Dim Lamda_EY As Double

            Dim t_F As Double
            Dim t_W As Double
            Dim b_F As Double
            Dim d_W As Double

            ' Open sections, tees, tubes and custom sections share one element-by-element path.
            ' The flange is checked as b/t and the web over the clear depth D − 2tf.
            If MyS.Type = ENUM_SteelSectionType.W_Shape Or MyS.Type = ENUM_SteelSectionType.L_Shape Or MyS.Type = ENUM_SteelSectionType.TS_UniV_Shape _
                    Or MyS.IsCustom Or MyS.Type = ENUM_SteelSectionType.T_Shape Then 'W,TS,T is almost the same as previous case
                'CheckFlange Here Only for check AS compact. For 6.2.5 we donot
                t_F = MyS.tf : t_W = MyS.tw : b_F = MyS.bf : d_W = MyS.D - 2 * t_F
                Dim FlangeIsOutstand As Boolean = MyS.Type = ENUM_SteelSectionType.W_Shape Or MyS.Type = ENUM_SteelSectionType.T_Shape
                If FlangeIsOutstand Then b_F = (MyS.bf - MyS.tw) / 2
                Lamda_F = AS4100_Slenderness_Lamda(b_F, t_F, My_Fy, MyI, MyCalc, True)
                ' True/False selects the hot-rolled/cold-formed limits. An I or T flange is checked
                ' as an outstand supported on one edge; other flanges and the web as elements
                ' supported on both edges.
                If FlangeIsOutstand Then
                    AS_Slenderness_Limits_Flat_One_Edge_Sup_Uniform_Comp(MyS, True, False, Lamda_F_EP, Lamda_F_EY)
                Else
                    AS_Slenderness_Limits_Flat_Both_Edges_Sup_Uniform_Comp(MyS, True, False, Lamda_F_EP, Lamda_F_EY)
                End If

                ' Lamda/Lamda_EY is each element's fraction of its own yield limit, so comparing them picks
                ' the element nearer its yield limit. Example: flange 9/45 = 0.2 and web 36/45 =
                ' 0.8, so the web governs.
                Dim Section_Class_F As Double = Lamda_F / Lamda_F_EY

                ' Codes used throughout: 0 is compact (λ ≤ λep), 1 is non-compact (λep < λ ≤ λey)
                ' and 2 is slender.
                If Lamda_F <= Lamda_F_EP Then
                    FlangeIsCompact = 0
                ElseIf Lamda_F_EP < Lamda_F And Lamda_F <= Lamda_F_EY Then
                    FlangeIsCompact = 1
                Else
                    FlangeIsCompact = 2
                End If
                ' The web is always checked against the both-edges-supported limits, which are 30
                ' and 45 for a section that is not cold-formed.
                Lamda_W = AS4100_Slenderness_Lamda(d_W, t_W, My_Fy, MyI, MyCalc, False)
                AS_Slenderness_Limits_Flat_Both_Edges_Sup_Uniform_Comp(MyS, True, False, Lamda_W_EP, Lamda_W_EY)

                Dim Section_Class_W As Double = Lamda_W / Lamda_W_EY
                If Lamda_W <= Lamda_W_EP Then
                    WebIsCompact = 0
                ElseIf Lamda_W_EP < Lamda_W And Lamda_W <= Lamda_W_EY Then
                    WebIsCompact = 1
                Else
                    WebIsCompact = 2
                End If
                ' When the ratios are equal, the web's λ and limits are taken.
                If Section_Class_F > Section_Class_W Then
                    Lamda_EP = Lamda_F_EP
                    Lamda_EY = Lamda_F_EY
                    Lamda = Lamda_F
                Else
                    Lamda_EP = Lamda_W_EP
                    Lamda_EY = Lamda_W_EY
                    Lamda = Lamda_W
                End If
            End If
            ' A pipe replaces the values from the block above with its single-element d/t
            ' slenderness and the circular hollow section limits. This also holds when the pipe is
            ' flagged as custom.
            If MyS.Type = ENUM_SteelSectionType.Pipe Then 'Is Pipe
                Dim D As Double
                Dim tp As Double
                D = MyS.D
                tp = MyS.tP
                Lamda = AS4100_Slenderness_Lamda_Pipe(D, tp, My_Fy, MyI, MyCalc)
                AS_Slenderness_Limits_Circular_Hollow_Sections(MyS, True, False, Lamda_EP, Lamda_EY)
            End If
            ' This overwrites the per-element codes set above with the governing class, so the
            ' flange and web outputs and their B copies all end up equal. For a type that neither
            ' block matched, λ and both limits stay 0, and 0 ≤ 0 classifies the section as 0.
            If Lamda <= Lamda_EP Then
                WebIsCompact = 0
                FlangeIsCompact = 0
                WebIsCompactB = 0
                FlangeIsCompactB = 0
            ElseIf Lamda_EP < Lamda And Lamda <= Lamda_EY Then
                WebIsCompact = 1
                FlangeIsCompact = 1
                WebIsCompactB = 1
                FlangeIsCompactB = 1
            Else
                WebIsCompact = 2
                FlangeIsCompact = 2
                WebIsCompactB = 2
                FlangeIsCompactB = 2
            End If
            ' These ByRef outputs carry the governing λs, λsp and λsy to
            ' AS4100_Return_Used_Section_Modulus and to the compression functions.
            Section_Lamda_S = Lamda
            Section_Lamda_SP = Lamda_EP
            Section_Lamda_SY = Lamda_EY

            ' Both codes were just set to the same value, so this returns the governing class.
            Return Math.Max(FlangeIsCompact, WebIsCompact)
        End Function

        'Finished
        Public Function AS4100_Return_Used_Section_Modulus(ByRef Beam_Selastic As Double, ByRef Beam_Zplastic As Double, ByRef Section_Lamda_S As Double, ByRef Section_Lamda_SP As Double, ByRef Section_Lamda_SY As Double, ByRef IsCircular As Boolean, ByRef IsUniformCompression As Boolean, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef DirectionSubscript As String) As Double
            'Replace aply to compression only, so, another function would be better to have for aply it also to tension

            MyCalc.Add_SimpleText("Section Modulus calculations according to slenderness:")
            Dim Zc As Double
            ' Compact: the modulus is the smaller of Z and 1.5S. Example: S = 100 and Z = 120 give
            ' 1.5S = 150, so 120 is used.
            If Section_Lamda_S <= Section_Lamda_SP Then
                Zc = 1.5 * Beam_Selastic
                MyCalc.Add_TwoParameterMultiply("Z", "1", "1.5", "", "S", DirectionSubscript, Math.Round(Zc, 6), "")
                AS4100_Return_Used_Section_Modulus = Math.Min(Beam_Zplastic, Zc)
                MyCalc.Add_SimpleText("Section is compact, so, the section modulus will be the lesser of Z" & DirectionSubscript & " and 1.5*S" & DirectionSubscript & "= " & Math.Round(AS4100_Return_Used_Section_Modulus, 5))
            ElseIf Section_Lamda_S > Section_Lamda_SP And Section_Lamda_S <= Section_Lamda_SY Then
                Zc = 1.5 * Beam_Selastic
                Dim Z As Double = Math.Min(Beam_Zplastic, Zc)
                MyCalc.Add_TwoParameterMultiply("Z", "1", "1.5", "", "S", DirectionSubscript, Math.Round(Zc, 6), "")
                MyCalc.Add_SimpleText("Zc lesser of Z" & DirectionSubscript & " and 1.5*S" & DirectionSubscript & "= " & Math.Round(Z, 5))
                ' Non-compact: linear interpolation from S at λsy up to the compact modulus at
                ' λsp. Example: λsy = 45, λsp = 30, λs = 35, S = 100 and Zc = 120 give 100 +
                ' (10/15) × 20 ≈ 113.3.
                AS4100_Return_Used_Section_Modulus = Beam_Selastic + (Section_Lamda_SY - Section_Lamda_S) / (Section_Lamda_SY - Section_Lamda_SP) * (Z - Beam_Selastic)
                MyCalc.Add_OneParameterMergeFractionFourParamTimesTwoParamMerge("Z", "r." & DirectionSubscript, "S", "el." & DirectionSubscript, "+", GREEK_Lamda, "sy", "", "-", GREEK_Lamda, "s", "", GREEK_Lamda, "sy", "", "-", GREEK_Lamda, "sp", "", "Z", "c", "-", "S", "el." & DirectionSubscript, Math.Round(AS4100_Return_Used_Section_Modulus, 5), " Non compact")
                MyCalc.Add_SimpleText("Section is non-compact. The used section modulus in " & DirectionSubscript & " direction will be Z" & DirectionSubscript & "= " & Math.Round(AS4100_Return_Used_Section_Modulus, 5))

            Else
                Dim Z1 As Double
                Dim Z2 As Double
                ' Slender sections reach this branch. The circular case takes the smaller of two
                ' reductions based on λsy/λs, and the other two cases are chosen by the stress
                ' pattern.
                If IsCircular Then
                    '4.2
                    'The circular section is NOT within compact limits, the used section modulus need to calculation

                    Z1 = Beam_Selastic * (Math.Sqrt(Section_Lamda_SY / Section_Lamda_S))
                    '4.3
                    Z2 = Beam_Selastic * (2 * Section_Lamda_SY / Section_Lamda_S) ^ 2
                    MyCalc.Add_OneParameterMergeTwoParameterFractionWithExponent("Z", "1" & DirectionSubscript, "S", "el." & DirectionSubscript, "", GREEK_Lamda, "sy", GREEK_Lamda, "s", Math.Round(Z1, 5), "", "0.5")
                    MyCalc.Add_OneParameterMergeTwoParameterFractionWithExponent("Z", "2" & DirectionSubscript, "2 S", "el." & DirectionSubscript, "", GREEK_Lamda, "sy", GREEK_Lamda, "s", Math.Round(Z2, 5), "", "2")
                    AS4100_Return_Used_Section_Modulus = Math.Min(Z1, Z2)
                    MyCalc.Add_TwoParameterMinComma("Z", "used." & DirectionSubscript, "Z", "1", "Z", "2", Math.Round(AS4100_Return_Used_Section_Modulus, 5), " slender circular section")
                ElseIf IsUniformCompression Then
                    ' Uniform compression reduces S linearly. Example: λsy = 45 and λs = 60 give
                    ' 100 × 0.75 = 75.
                    AS4100_Return_Used_Section_Modulus = Beam_Selastic * Section_Lamda_SY / Section_Lamda_S
                    MyCalc.Add_OneParameterMergeTwoParameterFraction("Z", "used." & DirectionSubscript, "S", "el." & DirectionSubscript, "", GREEK_Lamda, "sy", GREEK_Lamda, "s", Math.Round(AS4100_Return_Used_Section_Modulus, 5), " slender under uniform compression")
                Else
                    ' With maximum compression at the unsupported edge, the ratio is squared. The
                    ' same λ values as above give 100 × 0.5625 = 56.25.
                    AS4100_Return_Used_Section_Modulus = Beam_Selastic * ((Section_Lamda_SY / Section_Lamda_S) ^ 2)
                    MyCalc.Add_OneParameterMergeTwoParameterFractionWithExponent("Z", "used." & DirectionSubscript, "S", "el." & DirectionSubscript, "", GREEK_Lamda, "sy", GREEK_Lamda, "s", Math.Round(AS4100_Return_Used_Section_Modulus, 5), " slender section", "2")
                    MyCalc.Add_SimpleText("Section is slender with maximum compression at unsupported edge. The used section modulus in " & DirectionSubscript & " direction will be Z" & DirectionSubscript & "= " & Math.Round(AS4100_Return_Used_Section_Modulus, 5))
                End If

            End If

        End Function


        'Finished
        ' If kf<=2
        ' AS4100 Table 5.2 - 5.3 Elastic Slenderness Limits for single edge connected Flat Elements Component 5 for sheet and strip members unstiffened elements and elements with stiffeners along one edge sup+ free FIG 3.2 case (a)
        Public Sub AS_Slenderness_Limits_Flat_One_Edge_Sup_Uniform_Comp(ByRef MyS As SteelBeam, ByRef Check_HotRolled_ColdFormed As Boolean, ByRef Check_Heavy_Light_Welded As Boolean, ByRef Lamda_Ep As Double, ByRef Lamda_Ey As Double)
            ' Both limits default to 1, so a call with both flags False returns 1 and 1.
            Dim Lamda1 As Double = 1
            Dim Lamda2 As Double = 1
            ' This is the one-edge-supported, uniform-compression case. Cold-formed sections get 8
            ' and 15, and all other sections get 9 and 16.
            If Check_HotRolled_ColdFormed Then
                If MyS.IsColdFormed Then
                    Lamda1 = 8
                    Lamda2 = 15
                Else
                    Lamda1 = 9
                    Lamda2 = 16
                End If

            End If
            ' The welded check runs second, so when both flags are True its values replace the
            ' ones chosen above. Welded sections get 8 and 14, and all other sections get 8 and
            ' 15.
            If Check_Heavy_Light_Welded Then
                If MyS.IsWelded Then
                    Lamda1 = 8
                    Lamda2 = 14
                Else
                    Lamda1 = 8 : Lamda2 = 15
                End If

            End If
            ' The results go back only through the ByRef arguments. Callers in this file pass True
            ' and False, so only the first branch applies to them.
            Lamda_Ep = Lamda1
            Lamda_Ey = Lamda2
        End Sub

        'AS4100 Table 5.2 - 5.3 Elastic Slenderness Limits for single edge connected Flat Elements Component 5 for sheet and strip members unstiffened elements and elements with stiffeners along one edge sup+ free FIG 3.2 case (a)
        Public Sub AS_Slenderness_Limits_Flat_One_Edge_Sup_Max_Comp_as_unsuported_edge(ByRef MyS As SteelBeam, ByRef Check_HotRolled_ColdFormed As Boolean, ByRef Check_Heavy_Light_Welded As Boolean, ByRef Lamda_Ep As Double, ByRef Lamda_Ey As Double)
            ' This follows the same pattern as the uniform one-edge case, but with higher yield
            ' limits for maximum compression at the free edge: 22 or 25.
            Dim Lamda1 As Double = 1
            Dim Lamda2 As Double = 1
            If Check_HotRolled_ColdFormed Then
                If MyS.IsColdFormed Then
                    Lamda1 = 8
                    Lamda2 = 22
                Else
                    Lamda1 = 9
                    Lamda2 = 25
                End If

            End If
            ' As above, the welded branch overrides the first branch when both flags are set. Here
            ' it gives 8 and 22 whether or not the section is welded.
            If Check_Heavy_Light_Welded Then
                If MyS.IsWelded Then
                    Lamda1 = 8
                    Lamda2 = 22
                Else
                    Lamda1 = 8 : Lamda2 = 22
                End If

            End If
            Lamda_Ep = Lamda1
            Lamda_Ey = Lamda2
        End Sub

        'AS4100 Table 5.2 - 5.3 Elastic Slenderness Limits for Both edges connected Flat Elements Component 9a for Uniform Axial Compression (i) sup+ line FIG 3.2 case (c)
        Public Sub AS_Slenderness_Limits_Flat_Both_Edges_Sup_Uniform_Comp(ByRef MyS As SteelBeam, ByRef Check_HotRolled_ColdFormed As Boolean, ByRef Check_Heavy_Light_Welded As Boolean, ByRef Lamda_Ep As Double, ByRef Lamda_Ey As Double)
            ' Both edges supported, uniform compression. Cold-formed sections get 30 and 40, and
            ' all other sections get 30 and 45. This sub serves both the web check and
            ' non-outstand flanges.
            Dim Lamda1 As Double = 1
            Dim Lamda2 As Double = 1
            If Check_HotRolled_ColdFormed Then
                If MyS.IsColdFormed Then
                    Lamda1 = 30
                    Lamda2 = 40 'Unsuported Flat plate with both edges suported constant stress
                Else
                    Lamda1 = 30
                    Lamda2 = 45
                End If

            End If
            ' With the welded flag set, the values become 30 and 35 for welded sections and 30 and
            ' 40 otherwise, replacing the first branch.
            If Check_Heavy_Light_Welded Then
                If MyS.IsWelded Then
                    Lamda1 = 30
                    Lamda2 = 35
                Else
                    Lamda1 = 30 : Lamda2 = 40
                End If

            End If
            Lamda_Ep = Lamda1
            Lamda_Ey = Lamda2
        End Sub

        ' AS4100 Table 5.2 - 5.3 Elastic Slenderness Limits for Both edges connected Flat Elements Component 9b for Axial Compression and bending sup+ line (i) FIG 3.2 case (c)
        Public Sub AS_Slenderness_Limits_Flat_Both_Edges_Sup_One_Edge_Comp_Other_Tension(ByRef MyS As SteelBeam, ByRef Check_HotRolled_ColdFormed As Boolean, ByRef Check_Heavy_Light_Welded As Boolean, ByRef Lamda_Ep As Double, ByRef Lamda_Ey As Double)
            ' The limits here are fixed at 82 and 115. Neither the section nor the flags affect
            ' them.
            Dim Lamda1 As Double = 1
            Lamda1 = 82
            Dim Lamda2 As Double = 115
            Lamda_Ep = Lamda1
            Lamda_Ey = Lamda2
        End Sub

        'AS4100 5.3.2 Slenderness Limits of Uniform axial compression of Circular hollow sections  
        Public Sub AS_Slenderness_Limits_Circular_Hollow_Sections(ByRef MyS As SteelBeam, ByRef Check_HotRolled_ColdFormed As Boolean, ByRef Check_Heavy_Light_Welded As Boolean, ByRef Lamda_Ep As Double, ByRef Lamda_Ey As Double)
            Dim Lamda1 As Double = 1
            Dim Lamda2 As Double = 1
            ' Circular hollow sections use 50 and 120. The welded flag, checked second, sets the
            ' plasticity limit to 42 whatever the section's own properties are.
            If Check_HotRolled_ColdFormed Then
                Lamda1 = 50
                Lamda2 = 120
            End If
            If Check_Heavy_Light_Welded Then
                Lamda1 = 42
                Lamda2 = 120
            End If
            Lamda_Ep = Lamda1
            Lamda_Ey = Lamda2
        End Sub

        'Finished SIMILAR WITH F_EUROCODE_FLEXURAL_BUCKLING_N_B_RD - F_EN1993_1_1_6_3_1_Compression_Resistance_Left
        'AS4100 6.2.2 Calculation of Ns
        Public Function AS4100_Ns_Compression(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByVal Lamda_Section As Double, ByVal Lamda_Section_SY As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double 'ElasticBuckling is possible only for I_Shapes. 
            ' Scales the factored yield stress 0.9 × Fy × ConvFY by the effective-to-gross area
            ' ratio. Example: Ae/A = 0.8 and Fy × ConvFY = 300 give 0.8 × 300 × 0.9 = 216.
            Return AS4100_Return_Effective_Section_Area(MyS, Lamda_Section, Lamda_Section_SY, MyI) / MyS.A * MyS.Fy * MyI.ConvFY * 0.9
        End Function

        ''' <summary>
        ''' Declared without an As clause, so it returns Object holding the Double 0.9 × Fy ×
        ''' ConvFY.
        ''' </summary>
        Public Function AS4100_NS_Tension(ByRef MyS As SteelBeam, ByRef MyI As MODprojectInfo.ProjectInformation)
            Return MyS.Fy * MyI.ConvFY * 0.9
        End Function

        Private Function AS4100_Tension_NplRD(ByRef S As SteelBeam, ByRef MyFy As Double, ByRef C As Steel_Code, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyCalc As MOD_XmlResults.MyXML_Result) As Double
            ' The capacity is A × Fy × ConvFY divided by the code's GammaM0, rounded only for the
            ' report line.
            Dim Value As Double = (S.A * MyFy * MyI.ConvFY) / C.GammaM0
            MyCalc.Add_FractionTwoByOne("N", "plRD", "A", "", "", "F", "y", "", GREEK_GAMMA, "M0", "", Math.Round(Value, MyI.RoundF), MyI.UnitF)
            Return Value
        End Function

        Private Function AS4100_Comp_NcRD(ByRef S As SteelBeam, ByRef MyFy As Double, ByRef C As Steel_Code, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' Uses the same expression as the tension resistance above but writes nothing to the
            ' report.
            Return (S.A * MyFy * MyI.ConvFY) / C.GammaM0
        End Function

        'probable iteration
        Private Function AS4100_Return_Effective_Section_Area(ByRef MyS As SteelBeam, ByRef Lamda_Section As Double, ByRef Lamda_Section_EY As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double 'This functions the next condition, for simplicity (13.2.4.9)
            Dim bf_ As Double = 0
            Dim D_W As Double = 0
            Dim D_outer As Double = 0
            Dim D_inner As Double = 0
            Dim Area As Double = 0
            ' A ratio λey/λs below 1 shrinks the flange width and depth in proportion, and the
            ' caps keep a non-slender section at full size. Example: ratio 0.75, bf = 200, tf =
            ' 10, D = 400 and tw = 8 give 2 × 150 × 10 + 300 × 8 = 5400.
            If MyS.Type = ENUM_SteelSectionType.W_Shape Then
                bf_ = MyS.bf * (Lamda_Section_EY / Lamda_Section) 'Improved bf,eng
                bf_ = Math.Min(bf_, MyS.bf)
                D_W = MyS.D * (Lamda_Section_EY / Lamda_Section) '(99tf,eng - 2tf)+Dw,eng
                D_W = Math.Min(D_W, MyS.D)
                Area = 2 * (bf_ * MyS.tf) + D_W * MyS.tw
                Area = Math.Min(Area, MyS.A)
            End If
            ' The pipe area is an annulus of reduced outer diameter db with wall tP, capped at the
            ' gross area.
            If MyS.Type = ENUM_SteelSectionType.Pipe Then
                D_outer = Math.Min(MyS.D * Math.Sqrt(Lamda_Section_EY / Lamda_Section), MyS.D)
                D_inner = MyS.D * (3 * Lamda_Section_EY / Lamda_Section) ^ 2
                Dim db As Double = Math.Min(D_outer, D_inner)
                Dim dn As Double = db - 2 * MyS.tP
                Area = (db ^ 2 - dn ^ 2) * Math.PI / 4
                Area = Math.Min(Area, MyS.A)
            End If
            If MyS.Type = ENUM_SteelSectionType.TS_UniV_Shape Or MyS.Type = ENUM_SteelSectionType.T_Shape Then
                bf_ = MyS.bf * (Lamda_Section_EY / Lamda_Section) 'Improved bf,eng
                bf_ = Math.Min(bf_, MyS.bf)
                D_W = MyS.D * (Lamda_Section_EY / Lamda_Section) '(99tf,eng - 2tf)+Dw,eng
                D_W = Math.Min(D_W, MyS.D)
                ' One flange and one web are counted for a tee, two of each for a tube.
                Area = If(MyS.Type = ENUM_SteelSectionType.T_Shape, 1, 2) * ((bf_ * MyS.tf) + (D_W * MyS.tw))
                Area = Math.Min(Area, MyS.A)
            End If
            ' This block runs last, so a custom section's area replaces any shape-based result
            ' above with the gross area scaled by the same ratio.
            If MyS.IsCustom Then
                Area = MyS.A * (Lamda_Section_EY / Lamda_Section)
                Area = Math.Min(Area, MyS.A)
            End If
            Return Area
        End Function

        Private Function AS4100_Return_Moment_Amplification_Factor(ByRef S As SteelBeam, ByRef L As BeamLoad, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef C As Steel_Code, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef MyResult As String, ByRef MyB As Beam_Check) As Double 'Created for AS4100 Limit State 3.5, but apklied to all countires

            'Its a function (NOT Sub) which calculates Moment Amplification Factor. It retursn a The input MyResult is supose to be empty but can contain some texts
            Dim BetaM As Double = -1 'We take the maximum conservative value, so, Beta=0.4: BetaM = 0.6 - 0.4 * Beta - Ignore 1.8 CLAUSE
            Dim Beta_0m As Double = Math.Min(0.6 - 0.4 * BetaM, 1)
            'Calculate Euler Buckling Pcr
            Dim P As Double = L.P
            Dim Pe_x As Double
            Dim Pe_y As Double
            ' The effective lengths are K × L on each axis. They match the lengths AS4100_Nc uses.
            Dim Le_x As Double = MyB.Kx * MyB.Lx
            Dim Le_y As Double = MyB.Ky * MyB.Ly
            Pe_x = AS4100_Return_Euler_Buckling_Load(S.E, S.Ixx, Le_x, MyI, MyCalc, MyResult)
            Pe_y = AS4100_Return_Euler_Buckling_Load(S.E, S.Iyy, Le_y, MyI, MyCalc, MyResult)
            ' Example: P/Pe = 0.25 gives 1 / 0.75 ≈ 1.333. The result is floored at 1.
            Dim Influence_X As Double = Beta_0m / (1 - (P / Pe_x))
            ' When P reaches or passes Pe, the denominator is zero or negative, so the factor is
            ' set to +Infinity rather than a negative or unbounded value.
            Influence_X = If(P >= Pe_x, Double.PositiveInfinity, Math.Max(Influence_X, 1))
            Dim Influence_y As Double = Beta_0m / (1 - (P / Pe_y))
            Influence_y = If(P >= Pe_y, Double.PositiveInfinity, Math.Max(Influence_y, 1))
            ' The larger of the two axis factors governs.
            AS4100_Return_Moment_Amplification_Factor = Math.Max(Influence_X, Influence_y)
        End Function

        ' Finished
        ' Section 6.3.3
        Public Function AS4100_Return_Euler_Buckling_Load(ByRef E As Double, ByRef I_axis As Double, ByRef Le_axis As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef MyResult As String) As Double
            ' π²EI/Le². Example: EI = 1000 and Le = 10 give about 98.7. A Double division by a
            ' zero length gives Infinity rather than an exception.
            Return (System.Math.PI ^ 2) * E * I_axis / Le_axis ^ 2
        End Function

        'Return effective lenght according to Table 4.3
        Public Function AS4100_Return_Effective_Length(ByRef kt As Double, ByRef L As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef MyResult As String) As Double
            ' Only kt and L enter the result.
            Return kt * L
        End Function


        'Nc include flexural buckling
        ' Section 6.2.3  is similar with my own conversion class.
        ' The code to calculate Nc compare the Nc when we consider flexural buckling and when NOT considering
        ' The selection of Nc is lesser value. 
        '6.3.3 Members subject of axial compression 
        Public Function AS4100_Nc(ByRef Ns As Double, ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef Fy As Double, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Lamda_Section As Double, ByRef Lamda_Section_SY As Double) As Double
            '6.3.3(1) without Euler check
            '''_________________________________________________________________________________________________________________________

            Dim Nc_without_euler_X As Double = AS4100_Nc_Axis(Ns, MyB.Kx * MyB.Lx, MyS.rX, Fy, MyCalc, ".xx", MyI, MyS, Lamda_Section, Lamda_Section_SY)
            ' These axis capacities use K × L, as the Euler loads below
            ' do.
            Dim Nc_without_euler_Y As Double = AS4100_Nc_Axis(Ns, MyB.Ky * MyB.Ly, MyS.rY, Fy, MyCalc, ".yy", MyI, MyS, Lamda_Section, Lamda_Section_SY)
            '''_________________________________________________________________________________________________________________________
            Dim Nc_without_euler As Double = Math.Min(Nc_without_euler_X, Nc_without_euler_Y)
            ' The smaller of the two axis member capacities is written to the report before the
            ' Euler limit is applied.
            MyCalc.Add_TwoParameterMinComma("N", "c", "N", "c.x", "N", "c.y", Math.Round(Nc_without_euler, MyI.RoundF) & MyI.UnitF, " without Euler checks")

            '6.3.3(2) with Euler check 
            '''_________________________________________________________________________________________________________________________
            Dim LEX As Double = MyB.Kx * MyB.Lx
            Dim LEY As Double = MyB.Ky * MyB.Ly

            ' These elastic buckling loads come from Euler_Buckling_Load, which also writes its
            ' own report lines, with the same K × L lengths.
            Dim Euler_X As Double = Euler_Buckling_Load(MyS.E, MyS.Ixx, LEX, MyI, MyCalc, ".euler.x", "x", "x", "N")
            Dim Euler_Y As Double = Euler_Buckling_Load(MyS.E, MyS.Iyy, LEY, MyI, MyCalc, ".euler.y", "y", "y", "N")

            Dim Euler As Double = Math.Min(Euler_X, Euler_Y)
            MyCalc.Add_TwoParameterMinComma("N", "euler", "N", "euler.x", "N", "euler.y", Math.Round(Euler, MyI.RoundF) & MyI.UnitF, " ")

            '''_________________________________________________________________________________________________________________________
            Dim Nc_with_euler As Double = Math.Min(0.9 * Euler, Nc_without_euler) 'Important 6.3.3(2)
            MyCalc.Add_TwoParameterMinComma("N", "c", "N", "c", "0.9 N", "euler", Math.Round(Nc_with_euler, MyI.RoundF), "  ")
            AS4100_Nc = Nc_with_euler
        End Function

    End Class

End Module
