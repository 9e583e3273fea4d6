' Computes AISC 360-22 slenderness limits and the compressive critical stress for steel sections,
' and appends each step as a row to a MyXML_Result so the report shows the working. The three
' lambda functions branch on MyS.Type: Type 2 uses a coefficient times the square root of E/Fy,
' and every other type uses a coefficient times E/Fy itself. AISC_360_22_Fcr_E3_E4 first finds a
' flexural buckling stress from klr. For Types 0, 3, 4 and 7 it then finds an E4 torsional stress
' and returns the smaller of the two, leaving the governing equation label in MyEQ. Rows are
' appended as the functions run, so they appear in the report in call order.
Imports HelixPile.MOD_SteelBeams
Imports HelixPile.MOD_XmlResults

Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' Returns the compression slenderness limit. With E = 29000 and Fy = 50 ksi, E/Fy = 580,
        ''' so Type 2 gives 3 × 24.08 = 72.25 and other types give 0.19 × 580 = 110.2. The unrounded
        ''' value is returned; only the reported figure is rounded to three places.
        ''' </summary>
        Public Function AISC_360_22_Composite_LamdaR_Compression(ByRef MyS As SteelBeam, ByRef MyXML As MyXML_Result) As Double
            Dim lamdaR As Double

            Select Case MyS.Type
                Case 2
                    lamdaR = 3 * Math.Sqrt(MyS.E / MyS.Fy) ' Lamda_r
                    MyXML.Add_OneParameterMergeTwoParameterFractionWithExponent(GREEK_Lamda, "r.comp", "3", "", "", "E", "", "f", "y", Math.Round(lamdaR, 3), " ", "0.5")
                Case Else
                    lamdaR = 0.19 * MyS.E / MyS.Fy ' Lamda_r
                    MyXML.Add_OneParameterMergeTwoParameterFraction(GREEK_Lamda, "r.comp", "0.19", "", "", "E", "", "f", "y", Math.Round(lamdaR, 3), " ")
            End Select
            Return lamdaR
        End Function

        ''' <summary>
        ''' Returns the bending lambda_p limit. LookAtWeb only chooses between the web coefficient 3
        ''' and the flange coefficient 2.26 for Type 2; for other types it is ignored and 0.09 E/Fy
        ''' is used. Both Type 2 branches report under the same "p.f" subscript and differ only in
        ''' the trailing note.
        ''' </summary>
        Public Function AISC_360_22_Composite_LamdaP_Bending(ByRef MyS As SteelBeam, LookAtWeb As Boolean, ByRef MyXML As MyXML_Result) As Double
            Dim LamdaP_B As Double

            Select Case MyS.Type
                Case 2
                    If LookAtWeb = True Then
                        LamdaP_B = 3 * Math.Sqrt(MyS.E / MyS.Fy) ' Lamda_p
                        MyXML.Add_OneParameterMergeTwoParameterFractionWithExponent(GREEK_Lamda, "p.f", "3", "", "", "E", "", "f", "y", Math.Round(LamdaP_B, 3), " For web", "0.5")
                    Else
                        LamdaP_B = 2.26 * Math.Sqrt(MyS.E / MyS.Fy) ' Lamda_p
                        MyXML.Add_OneParameterMergeTwoParameterFractionWithExponent(GREEK_Lamda, "p.f", "2.26", "", "", "E", "", "f", "y", Math.Round(LamdaP_B, 3), " For flange", "0.5")
                    End If
                Case Else
                    LamdaP_B = 0.09 * MyS.E / MyS.Fy ' Lamda_p
                    MyXML.Add_OneParameterMergeTwoParameterFraction(GREEK_Lamda, "p.f", "0.09", "", "", "E", "", "f", "y", Math.Round(LamdaP_B, 3), " ")
            End Select
            Return LamdaP_B
        End Function

        ''' <summary>
        ''' Branches the same way as the lambda_p function. Type 2 uses 5.7 for the web and 3 for
        ''' the flange, and other types use 0.31 E/Fy whatever LookAtWeb is. With E/Fy = 580 these
        ''' give 137.3, 72.25 and 179.8.
        ''' </summary>
        Public Function AISC_360_22_Composite_LamdaR_Bending(ByRef MyS As SteelBeam, LookAtWeb As Boolean, ByRef MyXML As MyXML_Result) As Double
            Dim lamdaR As Double

            Select Case MyS.Type
                Case 2
                    If LookAtWeb = True Then
                        lamdaR = 5.7 * Math.Sqrt(MyS.E / MyS.Fy) ' Lamda_r
                        MyXML.Add_OneParameterMergeTwoParameterFractionWithExponent(GREEK_Lamda, "r.f", "5.7", "", "", "E", "", "f", "y", Math.Round(lamdaR, 3), " For web", "0.5")
                    Else
                        lamdaR = 3 * Math.Sqrt(MyS.E / MyS.Fy) ' Lamda_r
                        MyXML.Add_OneParameterMergeTwoParameterFractionWithExponent(GREEK_Lamda, "r.f", "3", "", "", "E", "", "f", "y", Math.Round(lamdaR, 3), " For flange", "0.5")
                    End If
                Case Else
                    lamdaR = 0.31 * MyS.E / MyS.Fy ' Lamda_r
                    MyXML.Add_OneParameterMergeTwoParameterFraction(GREEK_Lamda, "r.f", "0.31", "", "", "E", "", "f", "y", Math.Round(lamdaR, 3), " ")
            End Select
            Return lamdaR
        End Function

        ''' <summary>
        ''' MyEQ is overwritten with the label of the equation used last, and CodeString goes into
        ''' that label. RLcy is only read for Type 3; RLcx and RLcz are not read.
        ''' </summary>
        Public Function AISC_360_22_Fcr_E3_E4(ByRef klr As Double, ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyEQ As String, ByRef MyXML As MyXML_Result, ByRef RLcx As Double, ByRef RLcy As Double, ByRef RLcz As Double, Optional CodeString As String = "22") As Double
            ' Only Kx and Lb are read from MyB, and klr is read but never assigned, although it is
            ' passed ByRef.
            Dim Fcr As Double
            Dim EqText As String
            ' Slenderness limit between the inelastic and elastic cases; E = 29000 and Fy = 50 ksi
            ' give 4.71 × 24.08 ≈ 113.4.
            Dim Lamda_r As Double = 4.71 * ((MyS.E / MyS.Fy) ^ 0.5)
            ' For klr = 80, Fe = 9.87 × 29000 / 6400 ≈ 44.7 ksi. If klr is 0, the Double division
            ' gives infinity, Fy/Fe becomes 0, and E3-2 returns Fy.
            Dim Fe As Double = Math.PI ^ 2 * MyS.E / (klr ^ 2)

            ' Values are concatenated into raw row markup, so the rounding to two places affects
            ' the display only.
            MyXML.MyRow.Add("<row><c><x v='F'/><s v='e'/><x v='=" & GREEK_PI & "'/><e v='2'/></c><f v='0'><n><x v='E'/></n><d><x v='(kL/r)'/><e v='2'/></d></f><c><x v=' = " & Math.Round(Fe, 2) & "ksi, Eq. E3-4'/></c></row>")

            If klr <= Lamda_r Then
                EqText = "kL/r smaller than " & Math.Round(Lamda_r, 2) & ", Equation E3-2 applies."
                MyXML.MyRow.Add("<row><c><x v='" & EqText & "'/></c></row>")
                ' Continuing klr = 80: Fy/Fe ≈ 1.12 and 0.658^1.12 ≈ 0.626, so Fcr ≈ 31.3 ksi.
                Fcr = 0.658 ^ (MyS.Fy / Fe) * MyS.Fy
                MyXML.MyRow.Add("<row><c><x v='F'/><s v='cr'/><x v='= 0.658'/><e v='(Fy/Fe)'/></c><x v='F'/><s v='y'/><c><x v=' = " & Math.Round(Fcr, 2) & "ksi, Eq. E3-2'/></c></row>")
                MyEQ = "AISC 360-" & CodeString & ": E3-2"
            Else
                EqText = "kL/r greater than " & Math.Round(Lamda_r, 2) & ", Equation E3-3 applies."
                MyXML.MyRow.Add("<row><c><x v='" & EqText & "'/></c></row>")
                ' Elastic case: klr = 150 gives Fe ≈ 12.7 ksi and Fcr ≈ 11.2 ksi.
                Fcr = 0.877 * Fe
                EqText = "Fcr= 0.877 Fe= " & Math.Round(Fcr, 2) & "ksi, Eq. E3-3."
                MyXML.MyRow.Add("<row><c><x v='" & EqText & "'/></c></row>")
                MyEQ = "AISC 360-" & CodeString & ": E3-3"
            End If
            ' end E3 check

            Dim R_TorsionalFlexureBuckling As Boolean
            ' Any type not set here leaves the flag at its default False, so it skips E4 and
            ' returns the flexural Fcr unchanged.
            If MyS.Type = 0 Then R_TorsionalFlexureBuckling = True ' check E4: doubly symmetric members, both I and box 
            If MyS.Type = 3 Then R_TorsionalFlexureBuckling = True ' check E4: singly symmetric I shapes slender and nonslender webs doubly symmetric I-shapes with slender webs
            If MyS.Type = 4 Then R_TorsionalFlexureBuckling = True ' check E4: singly symmetric HSS-section
            If MyS.Type = 7 Then R_TorsionalFlexureBuckling = True ' check E4: Single angles

            If R_TorsionalFlexureBuckling = True Then
                EqText = "Examine torsional-flexural buckling, Section E4"
                MyXML.MyRow.Add("<row><c><x v='" & EqText & "'/></c></row>")
                ' This single length, Kx times Lb, drives the warping term in both E4 branches.
                Dim KxLx As Double = MyB.Kx * MyB.Lb * 12 ' feet to inch
                ' Scales G from E in the ratio 11200/29000, so E = 29000 ksi gives G = 11200 ksi.
                Dim G As Double = MyS.E * 11200 / 29000
                Dim Fe2 As Double
                Select Case MyS.Type
                    Case 0
                        ' Type 0 divides the warping plus torsion term by Ixx + Iyy.
                        Fe2 = ((((Math.PI ^ 2 * MyS.E * MyS.Cw) / (KxLx ^ 2)) + (G * MyS.J)) * (1 / (MyS.Ixx + MyS.Iyy)))
                        EqText = "Fe2= (" & GREEK_PI & "^2 E Cw/ Lt^2 + G J) /(Ixx+Iyy)" & Math.Round(Fe2, 2) & " ksi Eq. E4-2"
                        MyXML.MyRow.Add("<row><c><x v='" & EqText & "'/></c></row>")
                    Case 3, 4, 7
                        ' RLcy is squared the way klr is in Fe, so it is treated as a slenderness
                        ' ratio, not a length.
                        Dim Fey As Double = (((Math.PI ^ 2) * MyS.E) / (RLcy ^ 2))
                        ' Uses the same torsion numerator as Type 0 but divides it by A·rT²
                        ' instead of Ixx + Iyy.
                        Dim Fez As Double = ((((Math.PI ^ 2) * MyS.E * MyS.Cw) / (KxLx ^ 2)) + (G * MyS.J)) * (1) / (MyS.A * (MyS.rT ^ 2))

                        Dim Hflex As Double
                        ' With Hflex fixed at 1, 4·Fey·Fez/(Fey+Fez)² never exceeds 1 for positive
                        ' Fey and Fez, so the square root stays real.
                        Hflex = 1
                        ' With Hflex = 1 this reduces to the smaller of Fey and Fez. For Fey = 40
                        ' and Fez = 60, the root is √(1 − 0.96) = 0.2, so Fe2 = 50 × 0.8 = 40 ksi.
                        Fe2 = ((Fey + Fez) / (2 * Hflex) * (1 - (System.Math.Sqrt(1 - ((4 * Fey * Fez * Hflex) / ((Fey + Fez) ^ 2))))))
                        EqText = "Fe2= (Fey + Fez) / 2Hflex * (1 - Sqrt(1 - 4 * Fey * Fez * Hflex / (Fey + Fez) ^ 2))" & Math.Round(Fe2, 2) & " ksi, Eq. E4-3"
                        MyXML.MyRow.Add("<row><c><x v='" & EqText & "'/></c></row>")
                End Select

                EqText = "Use Fe2 in equations E3-2 or E3-3"
                ' Fe is overwritten here, so the flexural elastic stress is lost from this point
                ' on; only Fcr still holds the flexural result.
                Fe = Fe2
                ' Saves the flexural label, because the block below overwrites MyEQ even when the
                ' torsional stress does not govern.
                Dim MyEQFlex As String = MyEQ
                MyXML.MyRow.Add("<row><c><x v='" & EqText & "'/></c></row>")

                Dim Fcr2 As Double
                ' The choice between E3-2 and E3-3 rests on Fy/Fe2.
                If MyS.Fy / Fe <= 2.25 Then
                    ' The 2.25 limit on Fy/Fe matches the 4.71√(E/Fy) limit on kL/r above, since
                    ' 4.71²/π² ≈ 2.25. Both checks therefore split the inelastic and elastic cases
                    ' at the same point.
                    EqText = "Fy/Fe2 not greater than 2.25, Equation E3-2 applies."
                    MyXML.MyRow.Add("<row><c><x v='" & EqText & "'/></c></row>")
                    ' Applies the same E3-2 formula as the flexural check, now fed with Fe2.
                    Fcr2 = 0.658 ^ (MyS.Fy / Fe) * MyS.Fy
                    MyXML.MyRow.Add("<row><c><x v='F'/><s v='cr2T'/><x v='= 0.658'/><e v='(Fy/Fe)'/></c><x v='F'/><s v='y'/><c><x v=' = " & Math.Round(Fcr2, 2) & "ksi, Eq. E3-2'/></c></row>")
                    MyEQ = "AISC 360-" & CodeString & ": E3-2"
                Else
                    EqText = "Fy/Fe2 greater than 2.25, Equation E3-3 applies."
                    MyXML.MyRow.Add("<row><c><x v='" & EqText & "'/></c></row>")
                    Fcr2 = 0.877 * Fe
                    EqText = "Fcr2T= 0.877 Fe= " & Math.Round(Fcr2, 2) & "ksi, Eq. E3-3."
                    MyXML.MyRow.Add("<row><c><x v='" & EqText & "'/></c></row>")
                    MyEQ = "AISC 360-" & CodeString & ": E3-3"
                End If

                ' The lower of the flexural and torsional stresses governs. Fcr is replaced only
                ' when Fcr2 is smaller; otherwise the flexural label is restored.
                If Fcr2 < Fcr Then
                    Fcr = Fcr2
                    EqText = "Fcr2T controls design."
                    MyXML.MyRow.Add("<row><c><x v='" & EqText & "'/></c></row>")
                Else
                    MyEQ = MyEQFlex
                End If
            End If

            ' When E4 ran, this is the smaller of the two stresses, in the units of Fy. On a tie,
            ' the flexural value and its label are kept, because the comparison is strict.
            Return Fcr
        End Function

    End Class
End Module
