Imports System.Math

Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver

        'EC2
        Public Function Return_Fctm(ByRef MyCE As ConcreteSection, ByRef MyI As ProjectInformation) As Double
            Dim tempFck As Double = MyCE.Fc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            Dim tempFcm As Double = Return_Fcm(MyCE, MyI)
            ' Fcm gets the same conversion, so Return_Fcm is treated as returning project units.
            tempFcm = tempFcm * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            Dim tempFctm As Double

            ' The test is strict, so fck equal to 50 takes the logarithmic branch. Example: fck =
            ' 30 gives 0.3 · 30^(2/3) = 2.896. fck = 60 with fcm = 68 gives 2.12 · ln(7.8) =
            ' 4.355.
            If tempFck < 50 Then
                tempFctm = 0.3 * tempFck ^ (2 / 3)
            Else
                tempFctm = 2.12 * Log(1 + tempFcm / 10)
            End If

            tempFctm = tempFctm * UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc

            tempFctm = Math.Round(tempFctm, 3)

            Return tempFctm
        End Function
        'Return the b with of the concrete section. - EC2 and ACI
        Public Function Return_b(ByRef MyCE As ConcreteSection, ByRef IsTopReinforcement As Boolean) As Double
            Dim tempb As Double
            Dim IsTop As Boolean = True
            ' A zero flange width is overwritten with Tw on the caller's section. The change
            ' persists after the call, not just for this width.
            If MyCE.Bf = 0 Then
                MyCE.Bf = MyCE.Tw 'convert section to rectangular
            End If

            ' Types 0, 1 and 3 take the flange width for bottom and the web for top; Type 2
            ' reverses this. Any other Type returns 0.
            Select Case MyCE.Type
                Case 0, 1, 3
                    ' IsTop is always True, so "Case Not IsTop" matches bottom reinforcement and
                    ' "Case IsTop" matches top.
                    Select Case IsTopReinforcement
                        Case Not IsTop
                            tempb = MyCE.Bf
                        Case IsTop
                            tempb = MyCE.Tw
                    End Select
                Case 2
                    Select Case IsTopReinforcement
                        Case Not IsTop
                            tempb = MyCE.Tw
                        Case IsTop
                            tempb = MyCE.Bf
                    End Select
            End Select

            Return tempb
        End Function
        'EC2 = EC8
        'Return fcd or Fd
        'tempCode_g is the material factor
        'tempCode_acc is the creep coefficient
        'TempCode_kt is a factor for the load duration and the effect of the moisture content - 
        'The value of Concrete shrinkage has to be calculated first. Effects of creep should be taken into account.
        'For durations less than 1 day and higher than 7 days kt is defined in NA.
        'For the long-term duration kt = 0,4
        'For the short-term duration kt = 0,85
        'Partial factor for concrete
        Public Function Return_Fcd(ByRef MyCE As ConcreteSection, ByRef tempCode_g As Double, ByRef tempCode_acc As Double, ByRef tempCode_kt As Double) As Double

            ' fcd = kt · acc · fck / γc, rounded to 3 places. Example: kt = 1, acc = 0.85, fck =
            ' 30, γc = 1.5 gives 17.0.
            Return Math.Round(tempCode_kt * tempCode_acc * MyCE.Fc / tempCode_g, 3)

        End Function
        'Return fcd or Fd
        'tempCode_kt is a factor for the load duration and the effect of the moisture content - 
        'The value of Concrete shrinkage has to be calculated first. Eeffects of creep should be taken into account.
        'For durations less than 1 day and higher than 7 days kt is defined in NA.
        'For the long-term duration kt = 0,4
        'For the short-term duration kt = 0,85
        'Partial factor for concrete
        'December 2011
        ''' <summary>
        ''' Returns the designvalue of concrete strength fcd according to EC2-1 to TBEC 2012. The concrete strength fcd [MPa] 
        ''' is divided by the factor of safety for concrete γc, which can take into account specific materials and load effects.
        ''' The recommended value for γc=1.5 for main reinforcement and for persistent and transient design situations.
        ''' </summary>
        ''' <param name="MyCE"></param>
        ''' <returns>Returns the concrete strength fcd [MPa].</returns>
        Public Function Return_Fcd(ByRef MyCE As ConcreteSection, ByRef tempCode_g As Double, ByRef tempCode_acc As Double, ByRef tempCode_kt As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            ' This overload keeps 4 decimals in the returned value but shows 3 in the report. It
            ' can therefore differ slightly from the other Return_Fcd overloads.
            Dim tempfcd As Double = tempCode_kt * tempCode_acc * MyCE.Fc / tempCode_g
            tempfcd = Math.Round(tempfcd, 4)
            'Add XML - UnitFy has to change to UnitF, because it refers to conc and steel
            MyXML.Add_FractionTwoByOne("f", "cd", "kt acc", "", "", "f", "ck", "", GREEK_GAMMA, "c", "", Math.Round(tempfcd, 3), MyI.UnitFy)

            Return tempfcd
        End Function
        ''' <summary>
        ''' Set version of the sub Return_Fcd. This function also writes at the end the result.
        ''' </summary>
        ''' <param name="MyCE">The concrete element</param>
        ''' <param name="Section_index">The index of the section. For beams from 0 to 2</param>
        ''' <returns>The design value fcd.</returns>
        Public Function Return_Fcd_with_string(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer, ByRef tempCode_g As Double, ByRef tempCode_acc As Double, ByRef tempCode_kt As Double, ByRef MyXML As MyXML_Result) As Double
            Dim tempFcd As Double = tempCode_kt * tempCode_acc * MyCE.Sections(Section_index).Fc / tempCode_g
            tempFcd = Math.Round(tempFcd, 3)

            'XML
            If Version_Show_Equations Then
                Dim xml_eq As String = "<row>" &
                     "<c><x v='f'/><s v='cd'/><x v=' = kt · acc · '/></c>" &
                     "<f v='0'><n><x v='fck'/></n><d><x v='γc'/></d></f>" &
                     "<c><x v=' = " & Math.Round(tempFcd, 3) & " MPa'/></c>" &
                     "</row>"
                MyXML.MyRow.Add(xml_eq)
            End If

            Return tempFcd
        End Function
        Public Function Return_Fcd(ByVal Fc As Double, ByRef tempCode_g As Double, ByRef tempCode_acc As Double, ByRef tempCode_kt As Double) As Double
            Return Math.Round(tempCode_kt * tempCode_acc * Fc / tempCode_g, 3)

        End Function
        'Return yielding stress
        'This is a calculation choice, the sub should return the design value yielding stress
        'fyd = fyk/gammas
        Public Function Return_Fyd(ByRef CC As ConcreteCode, ByRef MyCE As ConcreteSection, ByRef tempCode_g As Double, ByRef MyI As ProjectInformation) As Double
            Return Return_Fyd_base(CC, MyCE.Fy, tempCode_g, MyI)
        End Function
        Public Function Return_Fyd(ByRef CC As ConcreteCode, ByRef Fy As Double, ByRef tempCode_g As Double, ByRef MyI As ProjectInformation) As Double
            Return Return_Fyd_base(CC, Fy, tempCode_g, MyI)
        End Function
        ''' <summary>
        ''' This overload always divides by the given factor and never applies the code-specific γs.
        ''' </summary>
        Public Function Return_Fyd(ByRef Fy As Double, ByRef tempCode_g As Double) As Double
            Return Math.Round(Fy / tempCode_g, 3)
        End Function
        Public Function Return_Fyd_base(ByRef CC As ConcreteCode, ByRef Fy As Double, ByRef tempCode_g As Double, ByRef MyI As ProjectInformation) As Double
            Dim mygammaS As Double = tempCode_g
            ' For this code γs depends on Fy, so the tempCode_g argument has no effect.
            If CC.Index = Code_CN Then
                mygammaS = CC.Return_gammaSteel(Fy, MyI)
            End If
            Return Math.Round(Fy / mygammaS, 3)
        End Function
        Public Function Return_Fyd(ByRef CC As ConcreteCode, ByRef Fy As Double, ByRef tempCode_g As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim tempfyd As Double = Return_Fyd_base(CC, Fy, tempCode_g, MyI)
            'Add XML
            MyXML.Add_TwoParameterFraction("f", "yd", "f", "y", GREEK_GAMMA, "s", Math.Round(tempfyd, 3), MyI.UnitFy)
            Return tempfyd
        End Function
        Public Function Return_Fyd_with_string(ByRef CC As ConcreteCode, ByRef MyCE As ConcreteElement, ByRef Section_index As Integer, ByRef tempCode_g As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim tempFyd As Double = Return_Fyd_base(CC, MyCE.Sections(Section_index).Fy, tempCode_g, MyI)

            'XML
            If Version_Show_Equations Then
                Dim xml_eq As String = "<row>" &
                     "<c><x v='f'/><s v='yd'/><x v=' = '/></c>" &
                     "<f v='0'><n><x v='fyk'/></n><d><x v='γs'/></d></f>" &
                     "<c><x v=' = " & Math.Round(tempFyd, 3) & " MPa'/></c>" &
                     "</row>"
                MyXML.MyRow.Add(xml_eq)
            End If

            Return tempFyd
        End Function
        'Return K
        Public Function Return_K(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyCode As ConcreteCode, ByRef Calcs_resulted As Boolean, ByRef MyXML As MyXML_Result, ByRef M As Double, ByRef IsTopReinforcement As Boolean, ByRef MyI As ProjectInformation) As Double
            Dim tempb, tempD As Double

            Dim tempFcd As Double = Return_Fcd(MyCE, MyCode.gConc, MyCode.accBending, MyCode.kt)

            tempb = Return_b(MyCE, IsTopReinforcement)
            tempD = Return_D(MyCE)

            ' Abs drops the sign of M, so hogging and sagging moments give the same K. ConvLD and
            ' ConvFY bring M, b, d and fcd into matching units. Example: M = 100e6, b = 300, d =
            ' 450, fcd = 17 gives K = 100e6 / (300 · 450² · 17) = 0.097. The trace line shows M
            ' before conversion.
            Dim tempK As Double = Abs(M * MyI.ConvLD) / (tempb * tempD ^ 2 * tempFcd * MyI.ConvFY)
            TempS = TempS + "K = M/(b*d^2*Fcd)= " & Abs(M) & "/(" & tempb & "*" & tempD & "^2*" & tempFcd & ")= " & Math.Round(tempK, 3) & vbCrLf

            'XML
            If Version_Show_Equations Then
                Dim xml_eq As String = "<row>" &
                    "<c><x v='K = '/></c>" &
                    "<f v='0'><n><x v='M'/></n><d><x v='b · d'/><e v='2'/><x v=' · f'/><s v='cd'/></d></f>"
                xml_eq = xml_eq & "<c><x v=' = '/></c>" &
                    "<f v='0'><n><x v='" & Abs(M) & "'/></n><d><x v='" & tempb & " · " & tempD & "'/><e v='2'/><x v=' · " & tempFcd & "'/></d></f>" &
                    "<c><x v='= " & Math.Round(tempK, 3) & "'/></c></row>"
                MyXML.MyRow.Add(xml_eq)
            End If

            ' K above 0.28 marks the section as not resulting. Callers skip the reinforcement step
            ' on that flag rather than on the returned K.
            If tempK < 0 Or tempK > 0.28 Then
                Calcs_resulted = False
            Else
                Calcs_resulted = True
            End If

            Return tempK
        End Function
        Public Function Return_Beam_M(ByRef MyCE As ConcreteElement, ByRef Section_Index As Integer) As Double

            ' Section indexes other than 0 to 2 fall through and return 0.
            Select Case Section_Index
                Case 0
                    Return MyCE.Load_Max(0).Mxx
                Case 1
                    Return MyCE.Load_Max(1).Mxx
                Case 2
                    Return MyCE.Load_Max(2).Mxx
            End Select

        End Function

        Public Function Return_D(ByRef MyCE As ConcreteElement, ByRef section_index As Integer) As Double
            Dim tempD As Double
            Dim tempCover As Double

            ' d = H minus the cover of RStop(0). The same d is used for top and bottom
            ' reinforcement, and RStop must hold at least one entry.
            tempD = MyCE.Sections(section_index).H
            tempCover = MyCE.Sections(section_index).RStop(0).C
            Return tempD - tempCover
        End Function
        Public Function Return_D(ByRef MyCE As ConcreteSection) As Double
            Dim tempD As Double
            Dim tempCover As Double

            tempD = MyCE.H
            tempCover = MyCE.RStop(0).C
            Return tempD - tempCover
        End Function


        Public Sub Temp_Beam_longit_reinforcement_calc(ByRef MyCE As ConcreteSection, ByRef MyVal As Double, ByRef TempS As String,
                    ByRef MyCode As ConcreteCode, ByRef Calcs_resulted As Boolean,
                    ByRef MyXML As MyXML_Result, ByRef M As Double, ByRef IsTopReinforcement As Boolean, ByRef MyI As ProjectInformation)
            ' Return_K sets Calcs_resulted, and that flag alone decides whether MyVal is written.
            Dim tempK = Return_K(MyCE, TempS, MyCode, Calcs_resulted, MyXML, M, IsTopReinforcement, MyI)
            If Calcs_resulted = False Then
                Exit Sub
            Else
                ' This quadratic fit turns K into the mechanical ratio used for As. Example: K =
                ' 0.1 gives -0.005553 + 0.10129 + 0.0004 = 0.096. On failure MyVal is left
                ' untouched and keeps whatever the caller passed in.
                MyVal = -0.5553 * tempK ^ 2 + 1.0129 * tempK + 0.0004
                MyVal = Math.Round(MyVal, 3)
            End If
        End Sub
        Public Function Return_As_calc(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation,
         ByRef MyCode As ConcreteCode, ByRef Calcs_resulted As Boolean,
         ByRef MyXML As MyXML_Result, ByRef M As Double, ByRef IsTopReinforcement As Boolean, Optional IgnoreMinColReinforcement As Boolean = False) As Double
            Dim tempx, tempb, tempD, tempFcd, tempFyd, tempAs As Double

            'Create K & x
            If MyCE.Type <> 4 Then
                Temp_Beam_longit_reinforcement_calc(MyCE, tempx, TempS, MyCode, Calcs_resulted, MyXML, M, IsTopReinforcement, MyI)
            Else
                Calc_As_col_req(MyCE, tempx, TempS, MyI, MyCode, Calcs_resulted, MyXML, 0.0, 0.0, M, 1, IgnoreMinColReinforcement)
            End If

            ' A failed K check returns 0 and writes no As line to the trace or report.
            If Calcs_resulted = False Then
                tempAs = 0.0
            Else
                ' Here fcd uses accBending, as Return_K does. K and As are therefore
                ' based on the same fcd value.
                tempFcd = Return_Fcd(MyCE, MyCode.gConc, MyCode.accBending, MyCode.kt)
                tempb = Return_b(MyCE, IsTopReinforcement)
                tempD = Return_D(MyCE)
                tempFyd = Return_Fyd(MyCode, MyCE, MyCode.gSteel, MyI)

                If MyCE.Type <> 4 Then
                    ' As = x · b · d · fcd / fyd. Example: x = 0.096, b = 300, d = 450, fcd = 17,
                    ' fyd = 434.8 gives 506.7.
                    tempAs = tempx * tempb * tempD * tempFcd / tempFyd
                Else
                    ' For Type 4, Calc_As_col_req already returns an area in tempx, so it is used
                    ' as As directly.
                    tempAs = tempx
                End If

                'Multiply by 1/0.85
                If MyCode.IsACI Then
                    tempAs *= 1 / 0.85
                ElseIf MyCode.IsEC2 Then
                    '30-10-2014 - We changed the formula as we were incorrect
                    tempAs *= 1 / MyCode.kt

                End If
                tempAs = Math.Round(tempAs, 3)

                TempS = TempS + "Required longitudinal reinforcement" & vbCrLf
                TempS = TempS + "As_calc= " & tempAs & " " & MyI.UnitA & vbCrLf

                'XML
                If Version_Show_Equations Then
                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6102) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,calc'/>" &
                  "<x v=' = " & tempAs & " " & MyI.UnitD & "'/><e v='2'/></c>" &
                  "</row>")
                End If
            End If

            Return tempAs

        End Function

        ''' <summary>
        ''' Return the minimum required longitudinal reinforcement
        ''' </summary>
        ''' <param name="MyCE"></param>
        ''' <param name="TempS"></param>
        ''' <param name="IsTopReinforcement"></param>
        ''' <returns>Return the minimum required longitudinal reinforcement</returns>
        Public Function Return_As_min_calc(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef IsTopReinforcement As Boolean) As Double
            Dim tempx, tempb, tempfy, tempfctm, tempd As Double
            tempb = Return_b(MyCE, IsTopReinforcement)
            tempfy = MyCE.Fy
            tempfctm = Return_Fctm(MyCE, MyI)
            tempd = Return_D(MyCE)
            ' The characteristic Fy is used here, not fyd. Example: fctm = 2.896, b = 300, d =
            ' 450, fy = 500 gives 0.26 · 2.896 · 300 · 450 / 500 = 203.3.
            tempx = 0.26 * tempfctm * tempb * tempd / tempfy

            tempx = Math.Round(tempx, 3)
            'Trace Code
            TempS = TempS + "Calculated minimum longitudinal reinforcement:" & vbCrLf
            TempS = TempS + "As_min_calc = 0.26 * Fctm * b * d / Fyk= " & tempx & " " & MyI.UnitA & vbCrLf
            'XML
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6101) & "'/></c></row>")
                MyXML.MyRow.Add("<row>" &
                  "<c><x v='A'/><s v='s,min,calc'/><x v=' = 0.26 · f'/><s v='ctm'/><x v=' · b · '/></c>" &
                  "<f v='0'><n><x v='d'/></n><d><x v='f'/><s v='yk'/></d></f>" &
                  "<c><x v=' = " & tempx & " " & MyI.UnitD & "'/><e v='2'/></c></row>")
            End If

            Return tempx

        End Function

        ''' <summary>
        ''' Return the mininum geometric reinforcement ratio. 
        ''' </summary>
        ''' <param name="MyCE"></param>
        ''' <param name="TempS"></param>
        ''' <param name="IsTopReinforcement"></param>
        ''' <returns>Returns the min ρmin for beams EC2</returns>
        Public Function Return_pmin(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyXML As MyXML_Result, ByRef IsTopReinforcement As Boolean, ByRef IsMiddleSection As Boolean, ByRef MyI As ProjectInformation) As Double
            ' A middle section returns 0 and adds nothing to the trace or report.
            If IsMiddleSection = True Then Return Nothing

            Dim tempx, tempb, tempfy, tempfctm, tempd As Double

            tempfy = MyCE.Fy
            tempfctm = Return_Fctm(MyCE, MyI)
            tempb = Return_b(MyCE, IsTopReinforcement)
            tempd = Return_D(MyCE)

            ' Example: fctm = 2.896, fy = 500 gives 0.0015, which shows as 0.00151 after rounding to
            ' 5 places.
            tempx = 0.26 * tempfctm / tempfy
            tempx = Math.Round(tempx, 5)

            'Trace Code
            TempS = TempS + "Minimum geometric reinforcement ratio:" & vbCrLf
            TempS = TempS + "pmin = 0.26 * Fctm / Fyk= " & tempx & vbCrLf

            'XML
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6100) & "'/></c></row>")
                MyXML.MyRow.Add("<row>" &
                   "<c><x v='p'/><s v='min'/><x v='0.26 · '/></c>" &
                   "<f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yk'/></d></f>" &
                   "<c><x v=' = " & tempx & "'/></c></row>")
            End If

            Return tempx

        End Function

        ''' <summary>
        ''' Returns the nominal minimum longitudinal reinforcement.
        ''' </summary>
        ''' <param name="MyCE"></param>
        ''' <param name="TempS"></param>
        ''' <param name="IsTopReinforcement"></param>
        ''' <returns>Return the mininum required longitudinal reinforcement (independently of the slab support)</returns>
        Public Function Return_As_min_nom(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef IsTopReinforcement As Boolean) As Double
            Dim tempx, tempb, tempd As Double

            tempb = Return_b(MyCE, IsTopReinforcement)
            tempd = Return_D(MyCE)

            ' Example: b = 300, d = 450 gives 0.0013 · 135000 = 175.5.
            tempx = 0.0013 * tempb * tempd

            tempx = Math.Round(tempx, 3)

            'Trace Code
            TempS = TempS + "Required reinforcement independently of the slab support:" & vbCrLf
            TempS = TempS + "As_min_nom = 0.0013 * b  * d= " & tempx & " " & MyI.UnitA & vbCrLf
            'XML
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6103) & "'/></c></row>")
                MyXML.MyRow.Add("<row>" &
                                "<c><x v='A'/><s v='s,min,nom'/><x v=' = 0.0013 · b · d = " & tempx & " " & MyI.UnitD & "'/><e v='2'/></c>" &
                                "</row>")
            End If

            Return tempx

        End Function

        ''' <summary>
        ''' Return the minimum required longitudinal reinforcement
        ''' </summary>
        ''' <param name="MyCE"></param>
        ''' <param name="TempS"></param>
        ''' <param name="IsTopReinforcement"></param>
        ''' <returns>Return the minimum required longitudinal reinforcement</returns>
        Public Function EC2_Return_As_min(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef IsTopReinforcement As Boolean) As Double
            Dim tempASReq, tempAs_minNom As Double

            ' The nominal value is computed first, so its trace lines come before the calculated
            ' ones.
            tempAs_minNom = Return_As_min_nom(MyCE, TempS, MyI, MyXML, IsTopReinforcement)
            ' The larger of the two minimums governs. Example: max(203.3, 175.5) = 203.3, then
            ' rounded to RoundA decimals.
            tempASReq = Math.Max(Return_As_min_calc(MyCE, TempS, MyI, MyXML, IsTopReinforcement), tempAs_minNom)
            tempASReq = Math.Round(tempASReq, MyI.RoundA)
            'Trace Code
            TempS = TempS + "Minimum longitudinal reinforcement:" & vbCrLf
            TempS = TempS + "So, As_min= " & tempASReq & " " & MyI.UnitA & vbCrLf
            'XML
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6104) & "'/></c></row>")
                MyXML.MyRow.Add("<row>" &
                                "<c><x v='So, A'/><s v='s,min'/><x v=' = " & tempASReq & " " & MyI.UnitD & "'/><e v='2'/></c>" &
                                "</row>")
            End If

            Return tempASReq

        End Function
        ''' <summary>
        ''' Returns the maxmimum required longitudinal reinforcement
        ''' </summary>
        ''' <param name="MyCE"></param>
        ''' <param name="TempS"></param>
        ''' <returns>The maximum required longitudinal reinforcement. (9.2.1.1(3)).</returns>
        Public Function EC2_Return_As_max(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef IsTopReinforcement As Boolean) As Double
            Dim tempAsmax, tempB, tempD As Double
            tempB = Return_b(MyCE, IsTopReinforcement)
            tempD = Return_D(MyCE)

            ' Example: b = 300, d = 450 gives 0.04 · 135000 = 5400.
            tempAsmax = 0.04 * tempB * tempD
            tempAsmax = Math.Round(tempAsmax, 3)

            'Trace Code
            TempS = TempS + "Maximum longitudinal reinforcement:" & vbCrLf
            TempS = TempS + "As_max = 0.04 * b * d= " & tempAsmax & " " & MyI.UnitA & vbCrLf
            'XML
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6105) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,max'/><x v=' = 0.04 · b · d = " & tempAsmax & " " & MyI.UnitD & "'/><e v='2'/></c></row>")
            End If

            Return tempAsmax

        End Function


        ''' <summary>
        ''' Returns the minimum required longitudinal reinforcement for slabs.
        ''' </summary>
        ''' <param name="MyCE"></param>
        ''' <param name="TempS"></param>
        ''' <returns>Returns the minimum required longitudinal reinforcement for slabs.</returns>
        Public Function EC2_Return_As_minSlab(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result,
                                              ByRef IsTopReinforcement As Boolean) As Double
            ' The slab minimum is the ratio from Return_pmin_slab times the gross area A, not b ·
            ' d.
            Return Return_pmin_slab(MyCE, TempS, MyI, MyXML) * MyCE.A
        End Function


    End Class


End Module
