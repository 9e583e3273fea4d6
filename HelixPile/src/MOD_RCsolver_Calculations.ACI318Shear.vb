' Computes ACI 318 shear checks for reinforced concrete sections, writing each step as a formatted
' equation line into the MyXML result and returning the number to the caller. Stress and area
' inputs are converted through the UnitConvert table, indexed by MyI.UnitSystem - 1, into the
' ksi/psi form the ACI formulas need. Results are then converted back with the inverse ratio, so
' callers pass and receive values in project units. A typical chain runs from the permitted stress
' vc and the shear area Avc to phi Vc, then to the required steel strength, and then to the steel
' resistance or the tie spacing and its limits. The methods keep no state of their own between
' calls.
Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver


        Public Function ACI_318_2011_Shear_stress_vc(ByRef fc As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' Works on a local copy so the caller's ByRef fc is left in project units. The input
            ' is converted only for UnitSystem above 1, so system 1 is treated as already being in
            ' ksi.
            Dim value As Double
            'in Psi
            value = fc
            If MyI.UnitSystem > 1 Then 'US unit system
                value *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            Else
            End If
            ' Example: fc = 4 ksi becomes 4000 psi, so vc = 2·√4000 / 1000 = 0.1265 ksi, which the
            ' report shows as 126.5 psi.
            value *= 1000 'It is KSI

            Call MyXML.Add_SimpleEqual("converted f", "c", Math.Round(value, 2), " psi")
            Dim vc As Double ' in ACI psi
            vc = 2.0# * Math.Sqrt(value) / 1000.0#
            Call MyXML.Add_TwoParameterLastParenthesesPower("Permitted concrete shear stress f", "v", "2", "", "f", "c", "0.5", CStr(Math.Round(vc * 1000.0#, 1)), " psi")
            ' The back-conversion runs for every unit system. For UnitSystem 1 it divides
            ' UnitConvert(0).fc by itself, a ratio of 1, so it agrees with the one-sided input
            ' conversion above.
            vc *= UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            Call MyXML.Add_SimpleEqual("Thus f", "vc", Math.Round(vc, MyI.RoundF), MyI.UnitFy)

            Return vc
        End Function
        ''' <summary>
        ''' Same steps as the fixed-factor version, with mOnFc in place of 2, so vc =
        ''' mOnFc·√fc(psi)/1000 in ksi before back-conversion. AddSubscript is appended to the vc
        ''' subscript in the report so that several factored results can be told apart.
        ''' </summary>
        Public Function ACI_318_Shear_stress_vc_times_Factor(ByRef fc As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef mOnFc As Double, ByVal AddSubscript As String) As Double
            Dim value As Double
            'in Psi
            value = fc
            If MyI.UnitSystem > 1 Then 'US unit system
                value *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            Else
            End If
            value *= 1000 'It is KSI

            Call MyXML.Add_SimpleEqual("converted f", "c", Math.Round(value, 2), " psi")
            Dim vc As Double ' in ACI psi
            vc = mOnFc * Math.Sqrt(value) / 1000.0#
            Call MyXML.Add_TwoParameterLastParenthesesPower("Permitted concrete shear stress f", "v", mOnFc, "", "f", "c", "0.5", CStr(Math.Round(vc * 1000.0#, 1)), " psi")
            vc *= UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            Call MyXML.Add_SimpleEqual("Thus f", "vc" & AddSubscript, Math.Round(vc, MyI.RoundF), MyI.UnitFy)
            Return vc
        End Function
        ''' <summary>
        ''' Both fc and Avc are copied to locals and converted with their own ratios (fc and A), so
        ''' the caller's ByRef values are untouched.
        ''' </summary>
        Public Function ACI_318_Shear_stress_MaxSteelForce(ByRef fc As Double, ByRef Avc As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'in Psi
            Dim fc1 As Double = fc
            Dim Avc1 As Double = Avc
            If MyI.UnitSystem > 1 Then 'US unit system
                fc1 *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
                Avc1 *= UnitConvert(MyI.UnitSystem - 1).A / UnitConvert(0).A
            Else
            End If
            fc1 *= 1000 'It is KSI

            Call MyXML.Add_SimpleEqual("converted f", "c", Math.Round(fc1, 2), " psi")

            Dim vc As Double ' in ACI psi
            vc = 2.0# * Math.Sqrt(fc1) / 1000.0#
            Call MyXML.Add_TwoParameterLastParenthesesPower("Permitted concrete shear stress f", "v", "2", "", "f", "c", "0.5", CStr(Math.Round(vc * 1000.0#, 1)), " psi")

            Dim Fmax As Double
            ' Fmax is formed while vc is still in ksi and the area is in UnitConvert(0) units, so
            ' it needs only the single force-ratio conversion below. Moving this line after the vc
            ' back-conversion would mix units. Example: vc = 0.1265 and Avc1 = 100 give
            ' 4·0.1265·100 = 50.6.
            Fmax = 4.0# * vc * Avc1

            vc *= UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            Call MyXML.Add_SimpleEqual("Thus f", "vc", Math.Round(vc, MyI.RoundF), MyI.UnitFy)

            Fmax *= UnitConvert(0).F / UnitConvert(MyI.UnitSystem - 1).F
            Call MyXML.Add_TwoParameterMultiply("Max. steel reinforcorcement force V", "s.max", "4 f", "vc", "A", "vc", CStr(Math.Round(Fmax, 3)), MyI.UnitF)

            Return Fmax
        End Function

        Public Function ACI_318_square_root_fc(ByRef fc As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'in Psi
            Dim value As Double = fc

            If MyI.UnitSystem > 1 Then 'US unit system
                value *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            Else
            End If
            value *= 1000 'It is KSI
            ' Returns √fc(psi)/1000 in project stress units and writes nothing to the report.
            ' Example: fc = 4 ksi gives √4000/1000 = 0.0632.
            Return Math.Sqrt(value) / 1000.0# * (UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc)
        End Function

        ''' <summary>
        ''' Circular and pipe sections use the full or net circle area regardless of direction.
        ''' Other types use Tw times (H minus the cover c of the first top-bar row), or H times (Tw
        ''' reduced by c on both sides), depending on LookAtX.
        ''' </summary>
        Public Function ACI_ReturnConcreteShearArea(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef LookAtX As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'in Psi
            'LookatX -> True = X direction, otherwise Y direction
            Dim Av As Double
            Select Case C.Type
                Case enumSectionType.RCircle
                    Av = 0.25 * PI * (C.H ^ 2)
                    Call MyXML.Add_TwoParameterLastParenthesesPower("Area For shear A", "vc", "0.25 " & GREEK_PI, "", "Diam", "", "2", CStr(Math.Round(Av, MyI.RoundA)), MyI.UnitA)
                Case enumSectionType.RPipeOutside
                    ' Dinside is the inner diameter, squared and subtracted from H squared.
                    Av = 0.25 * PI * (C.H ^ 2 - C.Dinside ^ 2)
                    Call MyXML.Add_TwoParameterLastParenthesesPower("Area For shear A", "vc", "0.25 " & GREEK_PI, "", "(Diam-Di)", "", "2", CStr(Math.Round(Av, MyI.RoundA)), MyI.UnitA)
                Case enumSectionType.RHS
                    ' Evaluates 2^3·H²·cos(HalfPI/8)·sin(HalfPI/8), which by the double-angle
                    ' identity equals 4·H²·sin(HalfPI/4).
                    Av = 2 ^ 3 * (1 * C.H * Math.Cos(HalfPI / (2 * 4)) * C.H * Math.Sin(HalfPI / (2 * 4)))
                Case Else
                    If LookAtX = False Then 'Looking at Y-Direction
                        ' Example: H = 20, Tw = 12, c = 2.5 gives 12·(20 − 2.5) = 210, while the X
                        ' branch below gives 20·(12 − 5) = 140.
                        Av = C.Tw * (C.H - C.RStop(0).c)
                        Call MyXML.Add_ThreeParameterMerge("Area For shear A", "vc", "B", "", "", "", "(", "H", "", "", "-", "c", "", "", ")", CStr(Math.Round(Av, MyI.RoundA)), MyI.UnitA)
                    Else 'Looking at X direction 
                        Av = C.H * (C.Tw - 2.0 * C.RStop(0).c)
                        Call MyXML.Add_ThreeParameterMerge("Area For shear A", "vc", "H", "", "", "", "(", "B", "", "", "-", "c", "", "", ")", CStr(Math.Round(Av, MyI.RoundA)), MyI.UnitA)

                    End If
            End Select

            Return Av

        End Function
        ''' <summary>
        ''' Overload in which OptLookAtBot picks the cover of the first bottom row (RSbot) instead
        ''' of the top row (RStop). Its direction flag runs the opposite way from the first
        ''' overload: LookAtXUS = True gives Tw·(H − c), which the first overload produces for
        ''' LookAtX = False.
        ''' </summary>
        Public Function ACI_ReturnConcreteShearArea(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef LookAtXUS As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, OptLookAtBot As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'in Psi
            Dim Av As Double
            Select Case C.Type
                Case enumSectionType.RCircle
                    Av = 0.25 * PI * (C.H ^ 2)
                    Call MyXML.Add_TwoParameterLastParenthesesPower("Area For shear A", "vc", "0.25 " & GREEK_PI, "", "Diam", "", "2", CStr(Math.Round(Av, MyI.RoundA)), MyI.UnitA)
                Case enumSectionType.RPipeOutside
                    Av = 0.25 * PI * (C.H ^ 2 - C.Dinside ^ 2)
                    Call MyXML.Add_TwoParameterLastParenthesesPower("Area For shear A", "vc", "0.25 " & GREEK_PI, "", "(Diam-Di)", "", "2", CStr(Math.Round(Av, MyI.RoundA)), MyI.UnitA)
                Case enumSectionType.RHS
                    Av = 2 ^ 3 * (1 * C.H * Math.Cos(HalfPI / (2 * 4)) * C.H * Math.Sin(HalfPI / (2 * 4)))
                Case Else
                    If LookAtXUS = True Then 'Looking at X-Direction
                        If OptLookAtBot = False Then
                            Av = C.Tw * (C.H - C.RStop(0).c)
                            Call MyXML.Add_ThreeParameterMerge("Area For shear A", "vc", "B", "", "", "", "(", "H", "", "", "-", " cTop", "", "", ")", CStr(Math.Round(Av, MyI.RoundA)), MyI.UnitA)
                        Else
                            Av = C.Tw * (C.H - C.RSbot(0).c)
                            Call MyXML.Add_ThreeParameterMerge("Area For shear A", "vc", "B", "", "", "", "(", "H", "", "", "-", " cBot", "", "", ")", CStr(Math.Round(Av, MyI.RoundA)), MyI.UnitA)
                        End If
                    Else 'Looking at Y direction 
                        If OptLookAtBot = False Then
                            Av = C.H * (C.Tw - 2.0 * C.RStop(0).c)
                            Call MyXML.Add_ThreeParameterMerge("Area For shear A", "vc", "H", "", "", "", "(", "B", "", "", "-", "2 cTop", "", "", ")", CStr(Math.Round(Av, MyI.RoundA)), MyI.UnitA)
                        Else
                            Av = C.H * (C.Tw - 2.0 * C.RSbot(0).c)
                            Call MyXML.Add_ThreeParameterMerge("Area For shear A", "vc", "H", "", "", "", "(", "B", "", "", "-", "2 cBot", "", "", ")", CStr(Math.Round(Av, MyI.RoundA)), MyI.UnitA)
                        End If

                    End If
            End Select

            Return Av

        End Function
        Public Function ACI_Return_PHI_Vc(ByRef Ac As Double, ByRef PHI As Double, ByRef fvc As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'fvc -> in Psi
            Dim PHIvc As Double = Ac * fvc * PHI * MyI.ConvFY
            Call MyXML.Add_ThreeParameterMultiply(GREEK_PHI & "V", "c", GREEK_PHI, "", "A", "vc", "f", "vc", Math.Round(PHI, 3), Math.Round(Ac, MyI.RoundA), Math.Round(fvc, MyI.RoundF), CStr(Math.Round(PHIvc, MyI.RoundF)), MyI.UnitF)
            Return PHIvc
        End Function

        Public Function ACI_Shear_Required_SteelResistance_PHI_Vs(ByRef PHI As Double, ByRef fVc As Double, ByRef Vdes As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'Vs = Structure required steel shear resistance with PHI
            Dim Vservice As Double = (Vdes - 0.5 * fVc) / PHI
            Call MyXML.Add_FractionTwoByOne("Required steel strength V", "st", "V", "des", "", "- 0.5 " & GREEK_PHI & " V", "c", "", GREEK_PHI, "", "", CStr(Math.Round(Vservice, MyI.RoundF)), MyI.UnitF)
            ' Floors the result at 0.5·fVc, so a small or negative demand still returns a positive
            ' requirement. For example, Vdes = 10 gives −6.67 before the floor and 15 after it.
            ' The report line above shows the unfloored value and the line below shows the floored
            ' one.
            Vservice = Math.Max(Vservice, 0.5 * fVc)

            Call MyXML.Add_TwoParameterMaxComma("V", "st", "V", "s", "0.5 " & GREEK_PHI & " V", "c", CStr(Math.Round(Vservice, MyI.RoundF)), MyI.UnitF)
            Return Vservice
        End Function

        Public Function ACI_Shear_ResistanceSteel(ByRef PHI As Double, ByRef Astw As Double, ByRef Fy As Double, ByRef s As Double, ByRef d As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'Astw -> area of shear-tie per spacing s 
            Dim Fmax As Double = 60 'ksi
            ' The 60 ksi cap is converted for every system other than 1, a different test from the
            ' UnitSystem > 1 used for the fc input conversions above.
            If MyI.UnitSystem <> 1 Then
                Fmax *= UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            End If
            Dim Vs As Double
            ' Yield stresses above the cap count only as the cap, so 75 ksi steel is used as 60
            ' ksi.
            Dim steelFy As Double = Math.Min(Fy, Fmax)
            Call MyXML.Add_SimpleEqual("60 ksi max. steel strength For shear F", "y.vmax", Math.Round(Fmax, MyI.RoundF), MyI.UnitFy)

            Call MyXML.Add_SimpleEqual("Steel strength For shear F", "yv", Math.Round(steelFy, MyI.RoundF), MyI.UnitFy)
            ' A zero or negative spacing returns zero resistance instead of dividing by zero or
            ' giving a negative value. Example: PHI 0.75, Astw 0.22, Fy 60, d 17.5, s 6, ConvFY 1
            ' gives 28.88.
            If s > 0.0# Then
                Vs = PHI * Astw * steelFy * d * MyI.ConvFY / s
            Else
                Vs = 0.0#
            End If
            Call MyXML.Add_ThreeParameterMerge("Available steel shear strength " & GREEK_PHI & " V", "r.st", GREEK_PHI & " d A", "stw", "", "", "", "F", "yv", "", "/", "s", "", "", "", CStr(Math.Round(Vs, MyI.RoundF)), MyI.UnitF)
            Return Vs
        End Function

        Public Function ACI_MaxShearReinforcementStrength(ByRef fVc As Double, ByRef PHI As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'Vmax -> structure Required steel shear resistance with PHI 'AISC page 6-155
            Dim Vmax As Double = 4 * fVc / PHI

            Call MyXML.Add_TwoParameterFractionExtended("Max. permitted shear strengh On steel V", "s.max", "4 " & GREEK_PHI & " V", "c", "", GREEK_PHI, "", "", CStr(Math.Round(Vmax, MyI.RoundF)), MyI.UnitF)
            Return Vmax
        End Function


        Public Function ACI_ShearReinforcementSpacing(ByRef Vst As Double, ByRef d As Double, ByRef Astw As Double, ByRef Fy As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'Vs = Structure required steel shear resistance with PHI
            Dim Smax1 As Double = 24 'in  --> max spacing    
            ' Despite its name, Smax2 holds the 60 ksi yield-stress cap, converted with the fc
            ' ratio, while Smax1 is the 24 in length converted with the Dx ratio.
            Dim Smax2 As Double 'ksi
            Dim S As Double
            If MyI.UnitSystem <> 1 Then
                Smax1 *= UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
            End If
            Call MyXML.Add_SimpleEqual("Max. shear reinforcement spacing S", "max.1", Math.Round(Smax1, MyI.RoundDX), MyI.UnitD)
            ' d/2 is only reported here. It is enforced by the Min inside the force branch or by
            ' the zero-force fallback below.
            Call MyXML.Add_SimpleEqual("Max. shear reinforcement spacing S", "max.2", Math.Round(d / 2.0#, MyI.RoundDX), MyI.UnitD)

            Smax2 = 60 'ksi
            If MyI.UnitSystem <> 1 Then
                Smax2 *= UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            End If
            Dim steelFymax As Double = Math.Min(Fy, Smax2)
            Call MyXML.Add_SimpleEqual("60 ksi max. steel strength For shear F", "y.vmax", Math.Round(Smax2, MyI.RoundF), MyI.UnitFy)


            Call MyXML.Add_SimpleEqual("Steel strength For shear F", "yv", Math.Round(steelFymax, MyI.RoundF), MyI.UnitFy)

            ' The absolute value makes a negative required force give the same spacing as its
            ' magnitude. Zero demand skips the division and falls back to d/2.
            If (Math.Abs(Vst) > 0.0#) Then
                S = Astw * steelFymax * d * MyI.ConvFY / Math.Abs(Vst)
                Call MyXML.Add_ThreeParameterMerge("Required shear bar spacing S", "v", "d A", "stw", "", "", "", "F", "yv", "", "/", "V", "st", "", "", CStr(Math.Round(S, MyI.RoundDX)), MyI.UnitD)
                ' Example: Astw = 0.22, Fy = 60, d = 17.5, ConvFY = 1, Vst = 33.33 gives 231/33.33
                ' = 6.93, which is below d/2 = 8.75 and below 24, so 6.93 is returned.
                S = Math.Min(S, d / 2)
            Else
                S = d / 2.0#
            End If
            ' The Smax1 cap applies on both branches, so the result never exceeds min(d/2, Smax1)
            ' whatever Vst is.
            S = Math.Min(S, Smax1)

            Call MyXML.Add_SimpleText("Shear bar spacing must be smaller than Smax1, Smax2. Therefore: ")
            Call MyXML.Add_SimpleEqual("Shear bar spacing S", "v", CStr(Math.Round(S, MyI.RoundDX)), MyI.UnitD)
            Return S
        End Function

        ''' <summary>
        ''' Spacing without a force term: the smaller of d/2 and the converted 24 in limit. Example:
        ''' d = 17.5 gives 8.75, and d = 60 gives 24.
        ''' </summary>
        Public Function ACI_ShearReinforcementSpacingMinReinf(ByRef d As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim S As Double
            Dim Smax1 As Double = 24 'in  --> max spacing    
            If MyI.UnitSystem <> 1 Then
                Smax1 *= UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
            End If
            Call MyXML.Add_SimpleEqual("Max. shear reinforcement spacing S", "max.1", Math.Round(Smax1, MyI.RoundDX), MyI.UnitD)
            Call MyXML.Add_SimpleEqual("Max. shear reinforcement spacing d/2= S", "max.2", Math.Round(d / 2.0#, MyI.RoundDX), MyI.UnitD)

            S = d / 2.0#
            S = Math.Min(S, Smax1)

            Call MyXML.Add_SimpleText("Shear bar spacing must be smaller than Smax1, Smax2. Therefore: ")
            Call MyXML.Add_SimpleEqual("Shear bar spacing S", "v", CStr(Math.Round(S, MyI.RoundDX)), MyI.UnitD)
            Return S
        End Function

        Public Function ACI_Column_ShearTies_MaxSpacing(ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef rv As MOD_Concrete.Rebar, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'ACI section 7.10.5.2
            Call MyXML.Add_SimpleText("Max. column tie spacing according to section 7.10.5.2:")
            ' The three limits are 48 tie diameters, 16 diameters of the bar in the first top row,
            ' and the least section dimension. The smallest of them is returned.
            Dim s1, s2, s3, sFinal As Double
            s1 = rv.D * 48.0#
            Call MyXML.Add_TwoParameterMultiply("From shear bars S", "max.rv", "48", "", rv.Name & ".diam", "", CStr(Math.Round(s1, MyI.RoundDX)), MyI.UnitD)

            s2 = S.RStop(0).R.D * 16.0#
            Call MyXML.Add_TwoParameterMultiply("From long bars S", "max.rlong", "16", "", S.RStop(0).R.Name & ".diam", "", CStr(Math.Round(s2, MyI.RoundDX)), MyI.UnitD)

            ' Circular sections use H alone. Rectangular and all other types use the smaller of H
            ' and Tw, so the Rectangular case gives the same result as Case Else.
            Select Case S.Type
                Case enumSectionType.Rectangular
                    s3 = Math.Min(S.H, S.Tw)
                Case enumSectionType.RCircle
                    s3 = S.H
                Case Else
                    s3 = Math.Min(S.H, S.Tw)
            End Select
            Call MyXML.Add_SimpleEqual("From smallest column dimension S", "max.dim", Math.Round(s3, MyI.RoundDX), MyI.UnitD)

            ' Example: a 0.375 tie gives 18, a 1.0 longitudinal bar gives 16, and a 12 × 20
            ' section gives 12, so 12 is returned.
            sFinal = Math.Min(s1, s2)
            sFinal = Math.Min(sFinal, s3)
            Call MyXML.Add_SimpleEqual("Thus maximum tie spacing S", "max.tie", CStr(Math.Round(sFinal, MyI.RoundDX)), MyI.UnitD)

            Return sFinal
        End Function

        ''' <summary>
        ''' Passes X = L/2, y = 0, the Vyy of Load_Min entries 0 and 2, and L to Find_VALinBetweenX.
        ''' It writes nothing to the report and needs Load_Min to hold at least three entries.
        ''' </summary>
        Public Function Beam_ShearForce_AtCenter(ByRef MyCE As MOD_ConcreteElements.ConcreteElement) As Double
            Dim X As Double = MyCE.L / 2.0#
            Dim y As Double = 0.0#
            Return Find_VALinBetweenX(X, y, MyCE.Load_Min(0).Vyy, MyCE.L, MyCE.Load_Min(2).Vyy)
        End Function

    End Class
End Module
