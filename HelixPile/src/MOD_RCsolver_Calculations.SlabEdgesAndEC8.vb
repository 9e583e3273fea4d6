' Slab-edge and seismic beam checks for the reinforced-concrete solver; each routine both computes
' a value and writes the matching report text, into the plain-text accumulator TempS and/or as
' rows in MyXML. The edge routine sizes edge bars from the main slab section's spacing and
' compares them with the demand from As_req_slab. The shear check compares a single capacity
' against the largest shear entry. The EC8 routines chain together: Return_As_min_calc_EC8 calls
' Return_pmin_beams_EC8, and Calc_Final_pmin_EC8 turns the chosen minimum area back into a ratio
' for display. Several results depend on the shared Ductility value and on the
' Version_Show_Equations flag, which decides whether equation rows are emitted.
Imports HelixPile.MOD_5_Point_System_Printing
Imports HelixPile.MODprojectInfo
Imports HelixPile.MySteelSections

Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver

        ''' <summary>
        ''' Direction 0 checks the left and right edges (Sections 3 and 4, y-bars S_y/Ry, moments
        ''' Mx(0) and Mx(2)); Direction 1 checks the bottom and top edges (Sections 2 and 1, x-bars
        ''' S_x/Rx, moments Myy(2) and Myy(0)); any other value does nothing. Sections must hold at
        ''' least five entries, and Sections(0) spacing must already be set, because every edge
        ''' spacing is derived from it. Results are written back into MyCE and appended to TempS and
        ''' MyXML.
        ''' </summary>
        Public Sub EC2_Calculate_Extra_Reinf_For_edges(ByRef MyCE As Slab_RC, ByRef Direction As Integer, ByRef As_min As Double, ByRef TempS As String,
                                                       ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef RebarSteel() As StructuralMaterial)
            ' Index 0 holds the first edge of the chosen direction and index 1 the second; Vev
            ' receives a value from As_req_slab and signals excess tensile demand.
            Dim As_prov(1) As Double, As_req(1) As Double, Vev(1) As Double

            Select Case Direction
                Case 0  'X direction edges
                    '''''''''''''''''' For left edge
                    TempS = TempS & "Left Edge Calculations" & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6327) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    ' The edge's base bars are taken at twice the main spacing. For example, a
                    ' main S_y of 15 gives an edge spacing of 30, which then sets the provided
                    ' area below.
                    MyCE.Sections(3).S_y(0) = MyCE.Sections(0).S_y(0) * 2
                    ' The provided area comes from the edge's own spacing and bar entry, so the
                    ' doubled spacing must be stored first.
                    As_prov(0) = Return_As_prov_from_spacing(MyCE.Sections(3).S_y(0), MyCE.Sections(3).Ry(0), MyI)
                    Return_As_prov_String_from_spacing(MyCE.Sections(3).S_y(0), MyCE.Sections(3).Ry(0), As_prov(0), TempS, MyI, MyXML)


                    ' The True flag and the left-edge moment Mx(0) go to As_req_slab. As_min acts
                    ' as the lower bound passed along, and Vev(0) is filled by the call.
                    As_req(0) = As_req_slab(MyCE, 3, MyCE.Mx(0), As_min, TempS, True, MyI, MyCode, MyXML, Vev(0), RebarSteel)
                    ' A positive Vev only adds warning text; the provided versus required
                    ' comparison below still runs.
                    If Vev(0) > 0 Then
                        MyXML.Add_SimpleText("*** WARNING : SLAB NOT ADEQUATE")
                        MyXML.Add_SimpleText("Moment loads on left edge X-X direction exceed max. permitted tensile reinforcement requirements.")
                        MyXML.Add_SimpleText("Compressive reinforcement required but current version does not place compression reinforcement on slabs")
                        MyXML.Add_SimpleText("Please increase slab thickness!")
                    End If
                    ' Equality counts as adequate, so no extra bars are recorded when provided
                    ' exactly matches required.
                    If As_prov(0) >= As_req(0) Then
                        TempS = TempS & "No Extra reinforcement is needed for left edge" & vbCrLf
                        TempS = TempS & vbCrLf
                        MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6328) & "'/></c></row>")
                        MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    Else
                        ' Extra bars are recorded at the same doubled spacing as the base edge
                        ' bars. S_add keeps its earlier value when no extra bars are needed.
                        MyCE.Sections(3).S_add(0) = MyCE.Sections(3).S_y(0)
                        Return_Extra_reinf_String(MyCE.Sections(3).S_add(0), MyCE.Sections(3).Ry(0), TempS, MyXML)
                        TempS = TempS & vbCrLf
                    End If
                    '''''''''''''''''' For right edge
                    TempS = TempS & "Right Edge Calculations" & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6329) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    ' Same derivation as the left edge: twice the main-section y spacing.
                    MyCE.Sections(4).S_y(0) = MyCE.Sections(0).S_y(0) * 2
                    As_prov(1) = Return_As_prov_from_spacing(MyCE.Sections(4).S_y(0), MyCE.Sections(4).Ry(0), MyI)
                    Return_As_prov_String_from_spacing(MyCE.Sections(4).S_y(0), MyCE.Sections(4).Ry(0), As_prov(1), TempS, MyI, MyXML)
                    ' The right edge uses the moment Mx(2), not Mx(0).
                    As_req(1) = As_req_slab(MyCE, 4, MyCE.Mx(2), As_min, TempS, True, MyI, MyCode, MyXML, Vev(1), RebarSteel)
                    If Vev(1) > 0 Then
                        MyXML.Add_SimpleText("*** WARNING : SLAB NOT ADEQUATE")
                        MyXML.Add_SimpleText("Moment loads on right edge X-X direction exceed max. permitted tensile reinforcement requirements.")
                        MyXML.Add_SimpleText("Compressive reinforcement required but current version does not place compression reinforcement on slabs")
                        MyXML.Add_SimpleText("Please increase slab thickness!")
                    End If
                    If As_prov(1) >= As_req(1) Then
                        TempS = TempS & "No Extra reinforcement is needed for right edge" & vbCrLf
                        TempS = TempS & vbCrLf
                        MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6330) & "'/></c></row>")
                        MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    Else
                        ' Same rule as the left edge: the extra set copies the edge's doubled y
                        ' spacing.
                        MyCE.Sections(4).S_add(0) = MyCE.Sections(4).S_y(0)
                        Return_Extra_reinf_String(MyCE.Sections(4).S_add(0), MyCE.Sections(4).Ry(0), TempS, MyXML)
                        TempS = TempS & vbCrLf
                    End If

                Case 1 'Y direction 
                    '''''''''''''''''' For bottom edge
                    TempS = TempS & "Bottom Edge Calculations" & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6323) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    ' For the Y direction, the x-bar spacing S_x of Sections(0) is doubled instead
                    ' of S_y.
                    MyCE.Sections(2).S_x(0) = MyCE.Sections(0).S_x(0) * 2
                    As_prov(0) = Return_As_prov_from_spacing(MyCE.Sections(2).S_x(0), MyCE.Sections(2).Rx(0), MyI)
                    Return_As_prov_String_from_spacing(MyCE.Sections(2).S_x(0), MyCE.Sections(2).Rx(0), As_prov(0), TempS, MyI, MyXML)


                    ' The bottom edge (Section 2) is paired with Myy(2). The top edge below uses
                    ' Myy(0) with Section 1.
                    As_req(0) = As_req_slab(MyCE, 2, MyCE.Myy(2), As_min, TempS, True, MyI, MyCode, MyXML, Vev(0), RebarSteel)
                    If Vev(0) > 0 Then
                        MyXML.Add_SimpleText("*** WARNING : SLAB NOT ADEQUATE")
                        MyXML.Add_SimpleText("Moment loads on bottom edge Y-Y direction exceed max. permitted tensile reinforcement requirements.")
                        MyXML.Add_SimpleText("Compressive reinforcement required but current version does not place compression reinforcement on slabs")
                        MyXML.Add_SimpleText("Please increase slab thickness!")
                    End If
                    If As_prov(0) >= As_req(0) Then
                        TempS = TempS & "No Extra reinforcement is needed for bottom edge" & vbCrLf
                        TempS = TempS & vbCrLf
                        MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6324) & "'/></c></row>")
                        MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    Else
                        ' The extra bottom-edge bars repeat the doubled S_x spacing.
                        MyCE.Sections(2).S_add(0) = MyCE.Sections(2).S_x(0)
                        Return_Extra_reinf_String(MyCE.Sections(2).S_add(0), MyCE.Sections(2).Rx(0), TempS, MyXML)
                        TempS = TempS & vbCrLf
                    End If
                    '''''''''''''''''' For top edge
                    TempS = TempS & "Top Edge Calculations" & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6325) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    ' Top-edge spacing is likewise twice the main S_x.
                    MyCE.Sections(1).S_x(0) = MyCE.Sections(0).S_x(0) * 2
                    As_prov(1) = Return_As_prov_from_spacing(MyCE.Sections(1).S_x(0), MyCE.Sections(1).Rx(0), MyI)
                    Return_As_prov_String_from_spacing(MyCE.Sections(1).S_x(0), MyCE.Sections(1).Rx(0), As_prov(1), TempS, MyI, MyXML)
                    As_req(1) = As_req_slab(MyCE, 1, MyCE.Myy(0), As_min, TempS, True, MyI, MyCode, MyXML, Vev(1), RebarSteel)
                    If Vev(1) > 0 Then
                        MyXML.Add_SimpleText("*** WARNING : SLAB NOT ADEQUATE")
                        MyXML.Add_SimpleText("Moment loads on top edge Y-Y direction exceed max. permitted tensile reinforcement requirements.")
                        MyXML.Add_SimpleText("Compressive reinforcement required but current version does not place compression reinforcement on slabs")
                        MyXML.Add_SimpleText("Please increase slab thickness!")
                    End If
                    If As_prov(1) >= As_req(1) Then
                        TempS = TempS & "No Extra reinforcement is needed for top edge" & vbCrLf
                        TempS = TempS & vbCrLf
                        MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6326) & "'/></c></row>")
                        MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    Else
                        ' The extra top-edge bars repeat the doubled S_x spacing of Section 1.
                        MyCE.Sections(1).S_add(0) = MyCE.Sections(1).S_x(0)
                        Return_Extra_reinf_String(MyCE.Sections(1).S_add(0), MyCE.Sections(1).Rx(0), TempS, MyXML)
                        TempS = TempS & vbCrLf
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Dispatches on the concrete code. EC2 uses the main spacing S_y, while ACI ignores it. If
        ''' neither flag is set, the function falls through and returns the Double default of 0.
        ''' </summary>
        Public Function Slab_MaxSecondaryReinforcementSpacing(ByRef MyCE As Slab_Section, ByRef S_y As Double, ByRef MyI As ProjectInformation,
                                                              ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode) As Double
            If MyCode.IsEC2 Then
                Return EC2_Slab_MaxSecondaryReinforcementSpacing(MyCE, S_y, MyI, MyXML)
            ElseIf MyCode.IsACI Then
                Return ACI_Slab_MaxReinforcementSpacing(MyCE, MyI, MyXML)
            End If
        End Function

        ''' <summary>
        ''' The limit is the smallest of three values: five times the main spacing, 3.5 times the
        ''' slab depth h, and a fixed 45. Each term and the result are written to MyXML, rounded to
        ''' RoundDX.
        ''' </summary>
        Public Function EC2_Slab_MaxSecondaryReinforcementSpacing(ByRef MyCE As Slab_Section, ByRef S_y As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            'here we check the maximum secondary reinforcement spacing.
            Dim tempDouble1, tempDouble2, TempDouble3 As Double, TempDouble As Double = 45

            ' The fixed 45 is scaled into the project unit system by the ratio of the Dx factors
            ' whenever UnitSystem is not 2.
            If MyI.UnitSystem <> 2 Then TempDouble *= CDbl(UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx)


            tempDouble1 = 5 * S_y
            MyXML.Add_TwoParameterMultiply("Max. secondary reinf. spacing S", "2max.1", "5", "", "main reinf. spacing", "", CStr(Math.Round(tempDouble1, MyI.RoundDX)), MyI.UnitD)

            tempDouble2 = 3.5 * MyCE.h
            MyXML.Add_TwoParameterMultiply("Max. secondary reinf. spacing S", "2max.2", "3.5", "", "h", "", CStr(Math.Round(tempDouble2, MyI.RoundDX)), MyI.UnitD)
            MyXML.Add_TwoParameterMultiply("Max. secondary reinf. spacing S", "2max.3", "45", "", "cm", "", CStr(Math.Round(TempDouble, MyI.RoundDX)), MyI.UnitD)

            ' Worked example with S_y = 15 and h = 20: 5·15 = 75, 3.5·20 = 70, and min(70, 45) =
            ' 45, so min(75, 45) returns 45.
            TempDouble3 = Math.Min(tempDouble2, TempDouble)
            tempDouble1 = Math.Min(tempDouble1, TempDouble3)
            MyXML.Add_SimpleEqual("Thus maximum secondary reinf. spacing S", "2max", CStr(Math.Round(tempDouble1, MyI.RoundDX)), MyI.UnitD)
            Return tempDouble1
        End Function

        ''' <summary>
        ''' Uses the ACI slab shear capacity of Sections(0) for every code and compares it with the
        ''' largest Vx or Vy entry. The outcome is reported only; nothing is returned or stored.
        ''' </summary>
        Public Sub Slab_Examine_Shear(ByRef MyCE As Slab_RC, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode)
            Dim TempDouble As Double
            ' Starting the running maximum at 0 means negative shear entries never raise it. If
            ' both arrays are Nothing, the demand stays 0 and any non-negative capacity passes.
            Dim tempDouble2 As Double = 0

            TempDouble = ACI_Slab_ShearCap(MyCE.Sections(0), MyCode, False, MyI, MyXML)

            Dim i As Integer
            If MyCE.Vx IsNot Nothing Then
                For i = 0 To MyCE.Vx.GetUpperBound(0)
                    ' Signed values are compared, not magnitudes. For example, Vx = {12, -30} and
                    ' Vy = {18} give a maximum of 18.
                    tempDouble2 = Math.Max(tempDouble2, MyCE.Vx(i))
                Next i
            End If

            If MyCE.Vy IsNot Nothing Then
                For i = 0 To MyCE.Vy.GetUpperBound(0)
                    tempDouble2 = Math.Max(tempDouble2, MyCE.Vy(i))
                Next i
            End If


            MyXML.Add_SimpleEqual("Maximum shear force on slab, V", "max", CStr(Math.Round(tempDouble2, MyI.RoundF)), MyI.UnitF & "/" & MyI.UnitL)
            ' Equality counts as adequate.
            If TempDouble >= tempDouble2 Then
                MyXML.Add_SimpleText("Slab shear capacity is greater than maximum shear force.")
            Else
                MyXML.Add_SimpleText("WARNING: Slab shear capacity is smaller than maximum shear force.")
                MyXML.Add_SimpleText("Slab is not adequate for shear.")
            End If
        End Sub

        ''' <summary>
        ''' Computes 0.5·Fctm divided by the section's Fy, rounded to three decimals. For example,
        ''' Fctm = 2.9 and Fy = 500 give 0.0029, which rounds to 0.003. When IsMiddlePoint is True,
        ''' nothing is computed or written and 0 is returned.
        ''' </summary>
        Public Function Return_pmin_beams_EC8(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyXML As MyXML_Result, ByRef IsTopB As Boolean, ByRef IsMiddlePoint As Boolean, ByRef MyI As ProjectInformation) As Double
            Dim tempdouble As Double
            If IsMiddlePoint = False Then

                Dim Fck As Double = MyCE.Fy, Fctm As Double, b As Double, d As Double
                Fctm = Return_Fctm(MyCE, MyI)
                b = Return_b(MyCE, IsTopB)
                d = Return_D(MyCE)
                tempdouble = 0.5 * Fctm / Fck
                ' Rounding happens before the value is reported and returned, so callers get the
                ' three-decimal ratio.
                tempdouble = Math.Round(tempdouble, 3)
                TempS = TempS & "Minimum geometric reinforcement ratio:" & vbCrLf
                TempS = TempS & "pmin = 0.5 * Fctm / Fyk= " & tempdouble & vbCrLf
                If Version_Show_Equations Then
                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6100) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='p'/><s v='min'/><x v='0.5 · '/></c><f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yk'/></d></f><c><x v=' = " & tempdouble & "'/></c></row>")
                End If
                Return tempdouble
            End If
            Return_pmin_beams_EC8 = tempdouble
        End Function

        ''' <summary>
        ''' Multiplies the EC8 minimum ratio by b·d, with b depending on whether the top or bottom
        ''' face is meant (IsTopB). When Ductility is 2, the result is raised to at least a fixed
        ''' area. When IsMiddlePoint is True, the function returns its own unassigned result, which
        ''' is 0.
        ''' </summary>
        Public Function Return_As_min_calc_EC8(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef IsTopB As Boolean, ByRef IsMiddlePoint As Boolean) As Double
            If IsMiddlePoint = False Then
                Dim P_min_calc, Fck As Double, b As Double, d As Double
                P_min_calc = Return_pmin_beams_EC8(MyCE, TempS, MyXML, IsTopB, IsMiddlePoint, MyI)
                b = Return_b(MyCE, IsTopB)
                Fck = MyCE.Fy
                d = Return_D(MyCE)
                Dim As_min_calc As Double, As_min_2, tempdouble As Double
                ' Example: a ratio of 0.003 with b = 25 and d = 46 gives 3.45, rounded to three
                ' decimals.
                As_min_calc = P_min_calc * b * d
                As_min_calc = Math.Round(As_min_calc, 3)
                TempS = TempS & "Calculated minimum longitudinal reinforcement:" & vbCrLf
                TempS = TempS & "As_min_calc = pmin * b * d = " & As_min_calc & " " & MyI.UnitA & vbCrLf
                If Version_Show_Equations Then
                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6101) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,min,calc'/><x v=' = pmin · b · d'/></c><c><x v=' = " & As_min_calc & " " & MyI.UnitD & "'/><e v='2'/></c></row>")
                End If
                ' Repeats the outer test, so inside the outer block this is always true.
                If IsMiddlePoint = False Then
                    If Ductility = 2 Then
                        ' A fixed area, labelled 2Φ14 in the report row. It is converted by the
                        ' ratio of area factors and rounded to RoundA when UnitSystem is not 2.
                        As_min_2 = 3.08
                        If MyI.UnitSystem <> 2 Then
                            As_min_2 *= CDbl(UnitConvert(1).A / UnitConvert(MyI.UnitSystem - 1).A)
                            As_min_2 = Math.Round(As_min_2, MyI.RoundA)
                        End If
                        If Version_Show_Equations Then
                            MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,min,2'/><x v=' = " & As_min_2 & MyI.UnitD & "'/><e v='2'/><x v=' (2Φ14)'/></c></row>")
                        End If
                        ' Example: with 3.45 calculated and 3.08 fixed, 3.45 is returned. With
                        ' 2.10 calculated, the fixed 3.08 governs.
                        tempdouble = Math.Max(As_min_calc, As_min_2)
                        If Version_Show_Equations Then
                            MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,min'/><x v=' = max{A'/><s v='s,min,1'/><x v=', A'/><s v='s,min,2'/><x v='}'/></c></row>")
                        End If
                    Else
                        tempdouble = As_min_calc
                    End If
                    Return tempdouble
                End If
            End If
            Return Return_As_min_calc_EC8
        End Function

        ''' <summary>
        ''' Converts the chosen minimum area back into a ratio, Asmin/(b·d), using the same b and d
        ''' helpers as the area calculation. The ratio is only displayed, rounded to seven digits.
        ''' Nothing is returned and the ByRef arguments are left unchanged. A zero b or d yields an
        ''' infinite or NaN ratio rather than an error.
        ''' </summary>
        Public Sub Calc_Final_pmin_EC8(ByRef MyCE As ConcreteSection, ByRef Asmin As Double, ByRef MyXML As MyXML_Result, ByRef IsTopReinforcement As Boolean)
            Dim p_min_final As Double, b As Double, d As Double
            b = Return_b(MyCE, IsTopReinforcement)
            Dim fyk As Double = MyCE.Fy
            d = Return_D(MyCE)
            p_min_final = Asmin / (b * d)
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='p'/><s v='min'/><x v=' = " & Math.Round(p_min_final, 7) & " %'/></c></row>")
            End If
        End Sub

        ''' <summary>
        ''' Gets the simulation uncertainty factor according to the ductility class
        ''' </summary>
        ''' <param name="MyXML"></param>
        ''' <returns></returns>
        Public Function Return_simulation_uncertainty_factor(ByRef MyXML As MyXML_Result) As Double
            ' Reads the shared Ductility value: 1 gives a factor of 1, and any other value, not
            ' only 2, gives 1.12.
            Dim tempDouble As Double
            If Ductility = 1 Then
                tempDouble = 1
                If Version_Show_Equations Then
                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6402) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6406) & " => Factor = " & tempDouble & "'/></c></row>")
                End If
            Else
                tempDouble = 1.12
                If Version_Show_Equations Then
                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6402) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6407) & " => Factor = " & tempDouble & "'/></c></row>")
                End If
            End If
            Return tempDouble
        End Function

        ''' <summary>
        ''' Gets the value kD: for an interior joint it depends on the ductility class (1 for high, 0.666667 for medium)
        '''                    =0 if this is an exterior joint
        ''' </summary>
        ''' <param name="TempDuctilityClass"></param>
        ''' <param name="Selected_joint"></param>
        ''' <param name="MyXML"></param>
        ''' <returns></returns>
        Public Function Return_Factor_KD(ByRef TempDuctilityClass As Integer, ByRef Selected_joint As Joint, ByRef MyXML As MyXML_Result) As Double
            ' Interior joints: class 1 gives 1, class 2 gives 0.666667, and any other class leaves
            ' the Double default of 0. Exterior joints always return 0; their report row appears
            ' only when equations are shown.
            Dim tempDouble As Double
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6404) & "'/></c></row>")
            End If
            If Not Selected_joint.Is_External_joint Then
                Select Case TempDuctilityClass
                    Case 1 'ductility Class High
                        tempDouble = 1
                        If Version_Show_Equations Then
                            MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6406) & " => K'/><s v='Rd'/><x v=' = " & tempDouble & "'/></c></row>")
                        End If
                    Case 2 'ductility Class Medium
                        tempDouble = 0.666667
                        If Version_Show_Equations Then
                            MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6407) & " => K'/><s v='Rd'/><x v=' = " & tempDouble & "'/></c></row>")
                        End If
                End Select
            Else
                If Version_Show_Equations Then
                    ' The assignment sits inside the display test, but the result is 0 either way
                    ' because tempDouble starts at 0.
                    tempDouble = 0
                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6401) & " => K'/><s v='Rd'/><x v=' = 0'/></c></row>")
                End If
            End If
            Return tempDouble
        End Function

        ''' <summary>
        ''' Class 1 gives 1/0.16 = 6.25, class 2 gives 0.666667, and any other class returns 0. The
        ''' joint argument does not affect the result.
        ''' </summary>
        Public Function Return_Factor_K1(ByRef TempDuctilityClass As Integer, ByRef Selected_joint As Joint, ByRef MyXML As MyXML_Result) As Double
            Dim tempDouble As Double
            If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6404) & "'/></c></row>")
            Select Case TempDuctilityClass
                Case 1 'ductility Class High
                    tempDouble = 1 / 0.16
                    If Version_Show_Equations Then
                        MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6406) & " => K'/><s v='Rd'/><x v=' = " & tempDouble & "'/></c></row>")
                    End If
                Case 2 'ductility Class Medium
                    tempDouble = 0.666667
                    If Version_Show_Equations Then
                        MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6407) & " => K'/><s v='Rd'/><x v=' = " & tempDouble & "'/></c></row>")
                    End If
            End Select
            Return tempDouble
        End Function

        ''' <summary>
        ''' Gets the coefficient K2 according the EC2 article 6.5.4.(4)
        ''' </summary>
        ''' <param name="KD"></param>
        ''' <param name="MyXML"></param>
        ''' <returns></returns>
        Public Function Return_Factor_K2(ByRef KD As Double, ByRef MyXML As MyXML_Result) As Double
            ' Computes 1 + 0.375·KD, with the ratio shown in the report formula entering as the
            ' constant 0.5. For example, KD = 1 gives 1.375, KD = 0.666667 gives 1.25, and KD = 0
            ' gives 1.
            Dim tempDouble As Double
            tempDouble = 1 + 0.75 * KD * 0.5
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6408) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='K'/><s v='2'/><x v=' = 1 + 0.75 · K'/><s v='D'/><x v=' · '/></c><f v='0'><n><x v='p'/></n><d><x v='p'/><s v='max'/></d></f><c><x v=' = " & tempDouble & "'/></c></row>")
            End If
            Return tempDouble
        End Function


    End Class
End Module
