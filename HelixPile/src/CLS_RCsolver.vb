' Computes shear (stirrup) reinforcement for concrete beam and column sections and writes each
' step into a plain-text report string passed ByRef as TempS and into MyXML rows. For beams,
' Calculate_Shear_Reinforcement_for_Beam gathers forces for end sections 0 and 2 (and, under ACI,
' the middle section). It hands each section to Calculate_Shear_Reinforcement_for_Beam_Section,
' which dispatches by design code, then derives section spacings and critical lengths before
' building the stirrup positions table. The spacing helpers chain: required Asw/s from the force,
' spacing from Asw, the minimum-ratio spacing and the 0.75 d limit, then the smallest of these
' floored to whole units. Many results return through ByRef arguments and section fields, so
' callers must read them after the call.
Option Explicit On

Partial Module MOD_RCsolver_Calculations
Partial Public Class RCsolver
    ''' <summary>
    ''' Report text for the left end, middle section and right end of a beam. The beam routine
    ''' reassigns Left and Right at the start of each run and passes each field ByRef to the section
    ''' routine.
    ''' </summary>
    Public Calc_progress_S_Beam_Shear_Left, Calc_progress_S_Beam_Shear_Middle, Calc_progress_S_Beam_Shear_Right As String

    ''' <summary>
    ''' Writes into myVal the stirrup area needed per unit length, VED / (z · Fyd · ConvFY · (cot θ
    ''' + cot α) · sin α), with Theta and Alpha read from the section in degrees; TempS is not
    ''' written. Example with θ = 45° and α = 90°: cot θ = 1, cot α is practically 0 and sin α = 1,
    ''' so VED = 200, z = 0.5 and Fyd · ConvFY = 400000 give myVal = 200 / 200000 = 0.001.
    ''' </summary>
    Sub Temp_Val_For_Shear_Reinf_Calculations(ByRef MyCE As ConcreteSection, ByRef z As Double, ByRef VED As Double, ByRef myVal As Double, ByRef TempS As String, ByRef MyGamma As Double, ByRef CC As ConcreteCode, ByRef MyI As ProjectInformation)
        Dim Fyd As Double = 0
        Fyd = Return_Fyd(CC, MyCE, MyGamma, MyI)
        Dim tht, ai As Double
        tht = MyCE.Theta
        ai = MyCE.Alpha
        ' Math.Tan and Math.Sin take radians, so both angles are converted here; an angle of 0
        ' makes 1 / Math.Tan infinite for Double and myVal becomes 0.
        tht = tht * Math.PI / 180
        ai = ai * Math.PI / 180
        myVal = VED / (z * Fyd * (MyI.ConvFY) * (1 / Math.Tan(tht) + 1 / Math.Tan(ai)) * Math.Sin(ai))
    End Sub
    ''' <summary>
    ''' Spacing at which the section's own stirrup area just carries VED: Sv = Asw / myVal, with
    ''' MyCode.gSteel passed as the partial factor for Fyd. Continuing the example above, Asw =
    ''' 0.0001 gives Sv = 0.1.
    ''' </summary>
    Function Return_S_Rv(ByRef MyCE As ConcreteSection, ByRef z As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef VED As Double, ByRef MyCode As ConcreteCode) As Double
        Dim asw, Sv, myVal As Double
        asw = Return_Asw(MyCE, TempS, MyI, MyXML)
        Temp_Val_For_Shear_Reinf_Calculations(MyCE, z, VED, myVal, TempS, MyCode.gSteel, MyCode, MyI)
        Sv = asw / myVal
        TempS += "The calculated spacing of the shear reinforcement is S= " & Math.Round(Sv, 3) & " " & MyI.UnitD & vbNewLine
        ' The XML equation row is added only when Version_Show_Equations is set, and it carries a
        ' literal cm label while the text report uses MyI.UnitD.
        If Version_Show_Equations = True Then
            'Write the same result augmenting the value and in a full equation way. Useful for MathML display
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6135) & "S = " & Math.Round(Sv, 3) & " cm'/></c></row>")
        End If
        Return Sv
    End Function

    ''' <summary>
    ''' Design shear for one section. Beams use the absolute Vyy of Load_Min at index 0 or 2; any
    ''' other Section_index, including 1, matches no Case and the function returns the Double
    ''' default 0. Columns take the larger absolute value of Vyy and Vxx from Load_Max(1) whatever
    ''' Section_index is. Any other element type also returns 0.
    ''' </summary>
    Function Return_VED(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer) As Double
        Select Case MyCE.Type
            Case ConcreteElement.ElementType.Beam
                Select Case Section_index
                    Case 0 'End_1 Section
                        Return Math.Abs(MyCE.Load_Min(0).Vyy)
                    Case 2 'End_2 Section
                        Return Math.Abs(MyCE.Load_Min(2).Vyy)
                End Select
            Case ConcreteElement.ElementType.Column
                Return Math.Max(Math.Abs(MyCE.Load_Max(1).Vyy), Math.Abs(MyCE.Load_Max(1).Vxx))
        End Select
    End Function
    ''' <summary>
    ''' Computes S_Rv through Return_S_Rv, floors it to a multiple of UnitSpac and hands that
    ''' floored value back to the caller through the ByRef S_Rv before building the label.
    ''' </summary>
    Function Return_Calculated_Spacing_String(ByRef MyCE As ConcreteSection, ByRef z As Double, ByRef S_Rv As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef VED As Double, ByRef MyCode As ConcreteCode) As String
        Dim Calc_Rv_String As String
        S_Rv = Return_S_Rv(MyCE, z, TempS, MyI, MyXML, VED, MyCode)

        Dim UnitSpac As Double = 10
        If MyI.UnitSystem = ProjectInformation.UnitSystems.MillimetersNewtons Then
            UnitSpac = 1
        ElseIf MyI.UnitSystem = ProjectInformation.UnitSystems.CentimetersKiloNewtons Then
            UnitSpac = 10
        Else
            ' For systems other than millimetres and centimetres, the step of 10 is scaled by the
            ' ratio of the UnitConvert length factors of entry 1 and of the current system's entry
            ' (UnitSystem - 1).
            UnitSpac = 10 * UnitConvert(1).D / UnitConvert(MyI.UnitSystem - 1).D
        End If
        S_Rv = Int(S_Rv / (UnitSpac)) * (UnitSpac)

        ' The printed value is the floored S_Rv multiplied by UnitSpac once more. With
        ' centimetres, S_Rv = 23.7 becomes Int(2.37) · 10 = 20 and Srv = 200; with millimetres
        ' both keep only the whole part, so 237.4 gives 237.
        Dim Srv As Double = S_Rv * UnitSpac
        Calc_Rv_String = "Calculated shear reinforcement: " & (MyCE.Rv.Name) & " / " & CStr(Srv)
        TempS += Calc_Rv_String & vbNewLine

        Dim str As String
        str = "<row><c><x v='" & lstr(6136) & "'/></c>"
        str += "<f v='0'><n><x v='" & MyCE.Rv.Name & "'/></n>"
        str += "<d><x v='" & CStr(Srv) & "'/></d></f></row>"
        ' This row is added whether or not Version_Show_Equations is set.
        MyXML.MyRow.Add(str)
        Return Calc_Rv_String
    End Function
    ''' <summary>
    ''' Minimum stirrup ratio 0.08 √fck / fy, taking Fy and Fc straight from the section. Example:
    ''' fck = 25 and fy = 500 give 0.08 · 5 / 500 = 0.0008, which the report shows as 0.001 after
    ''' rounding to three decimals.
    ''' </summary>
    Function Return_pw_min(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
        Dim fyd, fck, pw_min As Double
        fyd = MyCE.Fy
        fck = MyCE.Fc
        ' Strengths are used as stored for the centimetre-kilonewton system; for every other
        ' system both are scaled by one ratio of UnitConvert fc factors, current system entry over
        ' entry 1.
        If Not MyI.UnitSystem = ProjectInformation.UnitSystems.CentimetersKiloNewtons Then
            Dim ConvFc As Double = UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            fyd = fyd * ConvFc
            fck = fck * ConvFc
        End If
        pw_min = 0.08 * Math.Sqrt(fck) / (fyd)

        TempS += "Minimum shear reinforcement ratio:" & vbNewLine
        TempS += "ρw,min = 0.08 √fck (MPa) / fyk (MPa) = " & Math.Round(pw_min, 3) & vbNewLine

        If Version_Show_Equations = True Then
            'Write the same result augmenting the value and in a full equation way. Useful for MathML display
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6137) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='ρ'/><s v='w,min'/><x v=' = 0.08'/></c><f v='2'><n><x v='fck (MPa)'/></n><d><x v='fyk (MPa)'/></d></f><c><x v=' = " & Math.Round(pw_min, 3) & "'/></c></row>")
        End If
        Return pw_min
    End Function
    ''' <summary>
    ''' Provided stirrup ratio Asw / (S · bw · sin α). Example: Asw = 1.0, S = 20, bw = 30 and α =
    ''' 90° give 1 / 600 = 0.00167, reported as 0.002. A zero S, bw or α divides by zero, which for
    ''' Double yields infinity rather than an exception.
    ''' </summary>
    Function Return_pw(ByRef MyCE As ConcreteSection, ByRef Asw As Double, ByRef S As Double, ByRef bw As Double, ByRef z As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
        Dim pw, al As Double
        al = MyCE.Alpha
        al = al * Math.PI / 180

        pw = Asw / (S * bw * Math.Sin(al))

        TempS += "Provided shear reinforcement ratio:" & vbNewLine
        TempS += "ρw = Αsw / (s bw sinα) = " & Math.Round(pw, 3) & vbNewLine

        If Version_Show_Equations = True Then
            'Write the same result augmenting the value and in a full equation way. Useful for MathML display
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6138) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='ρ'/><s v='w'/><x v=' = '/></c><f v='0'><n><x v='Asw'/></n><d><x v='s · b'/><s v='w'/><x v=' · sinα'/></d></f><c><x v=' = " & Math.Round(pw, 3) & "'/></c></row>")
        End If
        Return pw
    End Function
    ''' <summary>
    ''' Solves the minimum-ratio rule for spacing: the largest s at which Asw still reaches ρw,min.
    ''' Example: Asw = 1.0, ρw,min = 0.0008, bw = 30 and α = 90° give 1 / 0.024 = 41.67.
    ''' </summary>
    Function Return_Calculated_maximum_Spacing(ByRef MyCE As ConcreteSection, ByRef Asw As Double, ByRef bw As Double, ByRef pw_min As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
        Dim sd As Double
        Dim al As Double
        al = MyCE.Alpha
        al = al * Math.PI / 180
        sd = (Asw / (pw_min * bw * Math.Sin(al)))
        TempS += "Resulting maximum distance between stirrups:" & vbNewLine
        TempS += "s'= Αsw / (ρw,min bw sinα) = " & Math.Round(sd, 3) & " " & MyI.UnitD & vbNewLine
        If Version_Show_Equations = True Then
            'Write the same result augmenting the value and in a full equation way. Useful for MathML display
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6139) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='s'/><e v='|'/></c><f v='0'><n><x v='Asw'/></n><d><x v='ρ'/><s v='w,min'/><x v=' · b'/><s v='w'/><x v=' · sinα'/></d></f><c><x v=' = " & Math.Round(sd, 3) & " cm'/></c></row>")
        End If
        Return sd
    End Function
    ''' <summary>
    ''' Upper spacing limit of 0.75 times the effective depth from Return_D, so d = 45 gives 33.75.
    ''' </summary>
    Function Return_Maximum_Spacing(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
        Dim d, Smax As Double
        d = Return_D(MyCE)
        Smax = 0.75 * d
        TempS += "Maximum distance between stirrups:" & vbNewLine
        TempS += "Smax = 0.75 d = " & Math.Round(Smax, 3) & vbNewLine
        If Version_Show_Equations = True Then
            'Write the same result augmenting the value and in a full equation way. Useful for MathML display
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6140) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='S'/><s v='max'/><x v=' = 0.75 · d = " & Math.Round(Smax, 3) & MyI.UnitD & "'/></c></row>")
        End If
        Return Smax
    End Function
    ''' <summary>
    ''' Takes the smallest of the strength-based spacing S_calc, the minimum-ratio spacing and 0.75
    ''' d. Example: 23.7, 41.67 and 33.75 give 23.7. Both helpers run first and both append to
    ''' TempS, so their report lines appear even when S_calc governs.
    ''' </summary>
    Function Return_Final_Spacing(ByRef MyCE As ConcreteSection, ByRef Asw As Double, ByRef bw As Double, ByRef pw_min As Double, ByRef S_calc As Double, ByRef z As Double, ByRef TempS As String, ByRef Myi As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
        'Calculate S_Rv Control as minimum of 3 possible values
        Dim S_res, Sd, Smax As Double
        Sd = Return_Calculated_maximum_Spacing(MyCE, Asw, bw, pw_min, TempS, Myi, MyXML)
        Smax = Return_Maximum_Spacing(MyCE, TempS, Myi, MyXML)
        S_res = Math.Min(S_calc, Sd)
        S_res = Math.Min(Smax, S_res)
        ' The cap of 60 is a bare constant, applied the same way in every unit system.
        S_res = Math.Min(S_res, 60) 'and no more than 60 cm
        Return S_res
    End Function
    ''' <summary>
    ''' Column spacing: the smaller of 20 bar diameters and 40, then of S_calc · 10, with 60 % of it
    ''' inside the critical length. The section stores these values in tenths (Sh, Sh_crit), while
    ''' the report shows them scaled by 10.
    ''' </summary>
    Function Return_Final_Spacing_Columns(ByRef MyCE As ConcreteSection, ByRef Asw As Double, ByRef bw As Double, ByRef pw_min As Double, ByRef S_calc As Double, ByRef z As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
        Dim UnitSpac As Double = 10
        If MyI.UnitSystem = ProjectInformation.UnitSystems.MillimetersNewtons Then
            UnitSpac = 1
        ElseIf MyI.UnitSystem = ProjectInformation.UnitSystems.CentimetersKiloNewtons Then
            UnitSpac = 10
        Else
            UnitSpac = 10 * UnitConvert(1).D / UnitConvert(MyI.UnitSystem - 1).D
        End If

        'use the diameter of maximum reinforcement of the section
        Dim dmax As Double
        ' Only the diameter of the first bottom rebar group RSbot(0) is used, so RSbot must hold
        ' at least one entry.
        dmax = MyCE.RSbot(0).R.D
        Dim Sout As Double

        ' Example: D = 1.6 and S_calc = 15 give Min(32, 40) = 32, then Min(150, 32) = 32. Sh = 3.2
        ' and Sh_crit = Int(19.2) / 10 = 1.9, reported as 19 inside and 32 outside the critical
        ' length.
        Sout = Math.Min(20 * dmax, 40)
        Sout = Math.Min(S_calc * 10, Sout)
        ' Sh keeps only the whole part of Sout, while the returned and printed Sout is not
        ' truncated.
        MyCE.Sh = Int(Sout) / 10

        MyCE.Sh_crit = Int(0.6 * (Sout)) / 10
        Dim Sh_crit = MyCE.Sh_crit * 10

        Dim TempOut, tempIn As String
        Dim TempF As String
        TempOut = MyCE.Rv.Name & " / " & CStr(Sout)
        tempIn = MyCE.Rv.Name & " / " & CStr(Sh_crit)
        TempF = "Provided shear reinf. inside the critical length: " & tempIn & vbNewLine
        TempF += "Provided shear reinf. outside the critical length: " & TempOut & vbNewLine
        TempS += TempF

        'Writes results to xml
        Dim TempXml As String
        ' Both XML rows are written regardless of Version_Show_Equations.
        TempXml = "<row><c><x v='" & lstr(6141) & "'/></c>"
        TempXml += "<f v='0'><n><x v='" & MyCE.Rv.Name & "'/></n><d><x v='" & CStr(Sh_crit) & "'/></d></f></row>"
        MyXML.MyRow.Add(TempXml)
        TempXml = "<row><c><x v='" & lstr(6142) & "'/></c>"
        TempXml += "<f v='0'><n><x v='" & MyCE.Rv.Name & "'/></n><d><x v='" & CStr(Sout) & "'/></d></f></row>"
        MyXML.MyRow.Add(TempXml)

        Return Sout
    End Function
    ''' <summary>
    ''' Beams get their final spacing from Return_Final_Spacing, which is also stored unrounded in
    ''' Sv_crit. Columns write their own report and XML through Return_Final_Spacing_Columns and
    ''' leave with Exit Function, so the function returns Nothing for them. An ElementType that
    ''' matches neither case leaves S_res at 0.
    ''' </summary>
    Function Return_Placed_Shear_Reinf_String(ByRef MyCE As ConcreteSection, ByRef Asw As Double, ByRef bw As Double, ByRef pw_min As Double, ByRef S_calc As Double, ByRef z As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef ElementType As Integer) As String
        Dim S_res As Double
        Select Case ElementType
            Case ConcreteElement.ElementType.Beam
                S_res = Return_Final_Spacing(MyCE, Asw, bw, pw_min, S_calc, z, TempS, MyI, MyXML)       'Final spacing for beam in units length*10
                MyCE.Sv_crit = S_res
            Case ConcreteElement.ElementType.Column
                S_res = Return_Final_Spacing_Columns(MyCE, Asw, bw, pw_min, S_calc, z, TempS, MyI, MyXML)  'Final spacing for column in units length*10
                Exit Function
        End Select

        'Round Spacing So external reinforcement is continuous
        S_res = Int(S_res)
        ' S_res is floored to a whole number and printed scaled by 10, while the ByRef S_calc
        ' receives the floored value. Example: 23.7 becomes 23, prints as Rv / 230, and S_calc
        ' returns 23.
        S_res = S_res * 10
        S_calc = S_res / 10

        Dim TotalStr As String
        TotalStr = MyCE.Rv.Name & " / " & CStr(S_res)

        TempS += "Provided shear reinforcement: " & TotalStr & vbNewLine
        If Version_Show_Equations = True Then
            'Write the same result augmenting the value and in a full equation way. Useful for MathML display
            Dim TempXml As String
            TempXml = "<row><c><x v='" & lstr(6143) & "'/></c>"
            TempXml += "<f v='0'><n><x v='" & MyCE.Rv.Name & "'/></n><d><x v='" & CStr(S_res) & "'/></d></f></row>"
            MyXML.MyRow.Add(TempXml)
        End If

        Return TotalStr
    End Function
    ''' <summary>
    ''' Minimum column stirrups from bar diameter alone: spacing is the smaller of 20 · D · 10 and
    ''' 400, with 60 % of it inside the critical length. Both are floored to whole units and
    ''' returned through the ByRef S_max and Smax_crit. Example: D = 1.6 gives Min(320, 400) = 320
    ''' and 192, so S_max = 32 and Smax_crit = 19, printed as Rv / 190 inside and Rv / 320 outside.
    ''' </summary>
    Function Return_minimum_shear_reinf_String_Columns(ByRef MyCE As ConcreteSection, ByRef Asw As Double, ByRef bw As Double, ByRef S_max As Double, ByRef Smax_crit As Double, ByRef z As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As String
        Dim TempOut, tempIn As String
        Dim dmax As Double
        dmax = MyCE.RSbot(0).R.D * 10
        S_max = Math.Min(20 * dmax, 400)    'Longitudional distance between the rebars (units length * 10)
        Smax_crit = 0.6 * S_max             'Longitudional distance between the rebars (units length * 10)

        S_max = Int(S_max / 10)                         'Longitudional distance between the rebars outside critical areas (units length)
        Smax_crit = Int(Smax_crit / 10)                 'Longitudional distance between the rebars in critical areas (units length)

        TempOut = (MyCE.Rv.Name) & " / " & CStr(S_max * (10))
        tempIn = MyCE.Rv.Name & " / " & CStr(Smax_crit * 10)

        TempS += "Provided shear reinf. inside the critical length: " & tempIn & vbNewLine
        TempS += "Provided shear reinf. outside the critical length: " & TempOut & vbNewLine
        If Version_Show_Equations = True Then
            'Write the same result augmenting the value and in a full equation way. Useful for MathML display
            Dim TempXml As String
            TempXml = "<row><c><x v='" & lstr(6144) & "'/></c>"
            TempXml += "<f v='0'><n><x v='" & MyCE.Rv.Name & "'/></n><d><x v='" & CStr(Smax_crit * 10) & "'/></d></f></row>"
            MyXML.MyRow.Add(TempXml)
            TempXml = "<row><c><x v='" & lstr(6145) & "'/></c>"
            TempXml += "<f v='0'><n><x v='" & MyCE.Rv.Name & "'/></n><d><x v='" & CStr(S_max * 10) & "'/></d></f></row>"
            MyXML.MyRow.Add(TempXml)
        End If
        ' Only the inside-critical-length label is returned; the outside label goes only to the
        ' report and the XML.
        Return tempIn
    End Function
    ''' <summary>
    ''' Same scheme for beams, but both spacings equal 0.75 d scaled by ConvDX / ConvDC, so the
    ''' inside and outside labels are identical. Example: if that product is 337.5, both become
    ''' Int(33.75) = 33 and print as Rv / 330.
    ''' </summary>
    Function Return_minimum_shear_reinf_String_Beams(ByRef MyCE As ConcreteSection, ByRef S_max As Double, ByRef Smax_crit As Double, ByRef z As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As String
        Dim TempOut, tempIn As String

        Dim d As Double
        d = Return_D(MyCE)
        S_max = 0.75 * d * MyI.ConvDX / (MyI.ConvDC)    'distance between the rebars outside critical areas (units length * 10)
        Smax_crit = S_max               'distance between the rebars in critical areas (units length * 10)

        S_max = Int(S_max / 10)  'distance between the rebars outside critical areas (units length)
        Smax_crit = Int(Smax_crit / 10)  'distance between the rebars in critical areas (units length)

        TempOut = (MyCE.Rv.Name) & " / " & CStr(S_max * (10))
        tempIn = MyCE.Rv.Name & " / " & CStr(Smax_crit * 10)

        TempS += "Provided shear reinf. inside the critical length: " & tempIn & vbNewLine
        TempS += "Provided shear reinf. outside the critical length: " & TempOut & vbNewLine
        ' Only the inside row is written to XML, under the same lstr(6143) label used by
        ' Return_Placed_Shear_Reinf_String.
        If Version_Show_Equations = True Then
            'Write the same result augmenting the value and in a full equation way. Useful for MathML display
            Dim TempXml As String
            TempXml = "<row><c><x v='" & lstr(6143) & "'/></c>"
            TempXml += "<f v='0'><n><x v='" & MyCE.Rv.Name & "'/></n><d><x v='" & CStr(Smax_crit * 10) & "'/></d></f></row>"
            MyXML.MyRow.Add(TempXml)
        End If
        Return tempIn
    End Function
    ''' <summary>
    ''' Runs the whole beam shear design in order: end sections 0 and 2, the middle section, the
    ''' adequacy check, critical lengths, then the stirrup positions table. The headers below
    ''' reassign Calc_progress_S_Beam_Shear_Left, so report text from a previous run is dropped.
    ''' </summary>
    Sub Calculate_Shear_Reinforcement_for_Beam(ByRef MyCE As ConcreteElement, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode, ByRef MyI As ProjectInformation)
        'Frist include the report and shear reinforcement for beam
        Calc_progress_S_Beam_Shear_Left = "***************************************" & vbNewLine
        Calc_progress_S_Beam_Shear_Left += "Shear Reinforcement Calculations" & vbNewLine
        Calc_progress_S_Beam_Shear_Left += "***********************************" & vbNewLine & " " & vbNewLine
        Calc_progress_S_Beam_Shear_Left += "Left Beam Edge Calculations" & vbNewLine
        Calc_progress_S_Beam_Shear_Left += "---------------------------" & vbNewLine & " " & vbNewLine
        MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
        MyXML.MyRow.Add("<row><c><x v='" & lstr(6146) & "'/></c></row>")
        MyXML.MyRow.Add("<row><c><x v='*********************************************'/></c></row>")
        MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
        MyXML.MyRow.Add("<row><c><x v='" & lstr(6147) & "'/></c></row>")
        MyXML.MyRow.Add("<row><c><x v='-------------------------------'/></c></row>")

        ' One flag per section, indexes 0 to 2. Each starts False and is set only by the
        ' code-specific routine, or directly for the non-ACI middle section.
        Dim SectionIsAdequateForShearB(2) As Boolean


        Dim myNed_0, myVED_0, myV1_0, myMC_0 As Double
        Dim TopReinforcement As Boolean = True
        myNed_0 = Return_Ned(MyCE, 0)
        myVED_0 = Return_VED(MyCE, 0)
        myV1_0 = Return_VE1(MyCE, 0)
        myMC_0 = Return_MedZ(MyCE, 0)

        ' Section 0 is always designed with top reinforcement, using the axial force, shear, VE1
        ' and moment taken from the element for index 0.
        Calculate_Shear_Reinforcement_for_Beam_Section(MyCE.Sections(0), Calc_progress_S_Beam_Shear_Left, MyI, MyCode, MyXML, SectionIsAdequateForShearB(0), TopReinforcement, myNed_0, myVED_0, myV1_0, MyCE.Type, myMC_0)

        Dim myNed_2, myVED_2, myV1_2, myMc_2 As Double
        Calc_progress_S_Beam_Shear_Right = "Right Beam Edge Calculations" & vbNewLine
        MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
        MyXML.MyRow.Add("<row><c><x v='" & lstr(6148) & "'/></c></row>")
        MyXML.MyRow.Add("<row><c><x v='---------------------------------'/></c></row>")
        Dim TopReinforcement2 As Boolean = True
        myNed_2 = Return_Ned(MyCE, 2)
        myVED_2 = Return_VED(MyCE, 2)
        myV1_2 = Return_VE1(MyCE, 2)
        myMc_2 = Return_MedZ(MyCE, 2)
        Calculate_Shear_Reinforcement_for_Beam_Section(MyCE.Sections(2), Calc_progress_S_Beam_Shear_Right, MyI, MyCode, MyXML, SectionIsAdequateForShearB(2), TopReinforcement2, myNed_2, myVED_2, myV1_2, MyCE.Type, myMc_2)

        'Check is Middle Section with Larger Shear Reinforcement than End Sections
        MyCE.Sections(0).Shear_Spacing = Int(MyCE.Sections(0).Sv)
        ' These lines read Sv and Sv_crit from the end sections, so they must follow the two
        ' section calculations; Int floors them, so 23.7 becomes 23.
        MyCE.Sections(0).Shear_Spacing_Critical = Int(MyCE.Sections(0).Sv_crit)
        MyCE.Sections(2).Shear_Spacing = Int(MyCE.Sections(2).Sv)
        MyCE.Sections(2).Shear_Spacing_Critical = Int(MyCE.Sections(2).Sv_crit)

        'FIND MIDDLE SECTION REINFORCEMENT FOR ACI ONLY
        MyCE.Load_Min(1).Vyy = 0
        ' Load_Min(1).Vyy is zeroed first, so for non-ACI codes the middle load set carries no
        ' shear. ACI overwrites it with the shear at the beam centre and designs the middle
        ' section with VE1 = 0 and the right-end moment myMc_2.
        If MyCode.IsACI = True Then
            Dim V_Center As Double = Beam_ShearForce_AtCenter(MyCE)
            Dim Naxial_1, VED_1 As Double
            Dim TopReinforcement1 As Boolean = False
            Naxial_1 = Return_Ned(MyCE, 1)
            MyCE.Load_Min(1).Vyy = V_Center
            VED_1 = Math.Abs(MyCE.Load_Min(1).Vyy)
            Calculate_Shear_Reinforcement_for_Beam_Section(MyCE.Sections(1), Calc_progress_S_Beam_Shear_Middle, MyI, MyCode, MyXML, SectionIsAdequateForShearB(1), TopReinforcement1, Naxial_1, VED_1, 0, MyCE.Type, myMc_2)
            MyCE.Sections(1).Shear_Spacing = Int(MyCE.Sections(1).Sv)
        Else
            ' Outside ACI, the middle spacing is the tighter of the two end spacings, and the
            ' middle section is marked adequate without a check.
            MyCE.Sections(1).Shear_Spacing = Math.Min(MyCE.Sections(0).Shear_Spacing, MyCE.Sections(2).Shear_Spacing)
            SectionIsAdequateForShearB(1) = True
        End If

        Dim Le As Double 'External Element length
        Le = MyCE.L

        ' Critical lengths and offsets are reset before the adequacy check, so they read 0 if the
        ' method exits early; the first bar sits 0.05 from each end.
        MyCE.Lcrit_Start = 0
        MyCE.Lcrit_End = 0

        MyCE.L_first_bar_Start = 0.05
        MyCE.L_first_bar_End = 0.05

        MyCE.L_offser_Start = 0
        MyCE.L_offset_End = 0

        Dim All_Sections_OK As Boolean = True
        Dim count As Integer = 0
        For count = 0 To SectionIsAdequateForShearB.GetUpperBound(0)
            If SectionIsAdequateForShearB(count) = False Then All_Sections_OK = False
        Next
        ' Any inadequate section stops the design and clears ShearReinfPosition. If MyCode is none
        ' of ACI, EC2 or AS3600, the end flags are never set and this exit is taken.
        If All_Sections_OK = False Then
            MyXML.Add_SimpleText("Section is not adequate for shear, area of concrete must be increased.")
            MyXML.Add_SimpleText("Shear reinforcement not placed.")
            MyCE.ShearReinfPosition = Nothing
            Exit Sub
        End If
        '*********************************************************
        'Find critical  lengths for ACI codes
        '*********************************************************
        Dim d As Double
        Dim Lcrit_start As Double
        Dim Lcrit_end As Double
        Dim MyStep As Double
        Dim Ln_notcrit As Double

        MyStep = 0.1

        d = Return_D(MyCE, 0)
        'If ACI code then limit central section to Ln/2 (d at each end section)
        If MyCode.IsACI = True Then
            MyXML.Add_SimpleText("Determine where minimum shear reinforcement can be placed (at beam center)")
            ' Lcrit_start and Lcrit_end come back as positions along the beam bounding the central
            ' zone where minimum stirrups suffice; an empty or inverted zone gives Ln_notcrit = 0.
            ACI_ShearBeam_ReturnCriticalCenterLengths(MyCE, Lcrit_start, Lcrit_end, MyXML, MyI)
            Ln_notcrit = Lcrit_end - Lcrit_start
            Ln_notcrit = Math.Max(Ln_notcrit, 0)
            If Ln_notcrit > 0 Then
                MyCE.Lcrit_Start = Lcrit_start
                ' Lcrit_End is turned from a position into a length measured from the right end.
                MyCE.Lcrit_End = MyCE.L - Lcrit_end
                MyCE.Lcrit_Start = Math.Max(MyCE.Lcrit_Start, 0)
                MyCE.Lcrit_End = Math.Max(MyCE.Lcrit_End, 0)
                ' Each length is rounded up to the next 0.1 step, and one step is added even when
                ' the length is already a whole multiple. Example: 1.23 gives Int(12.3) + 1 = 13
                ' steps, i.e. 1.3. Ln_notcrit is then recomputed from the rounded ends.
                MyCE.Lcrit_Start = MyStep * (Int(MyCE.Lcrit_Start / MyStep) + 1)
                MyCE.Lcrit_End = MyStep * (Int(MyCE.Lcrit_End / MyStep) + 1)
                MyXML.Add_SimpleEqual("Critical shear length on left rounded to L", "cr.L", Math.Round(MyCE.Lcrit_Start, 3), MyI.UnitL)
                MyXML.Add_SimpleEqual("Critical shear length on right rounded to L", "cr.R", Math.Round(MyCE.Lcrit_End, 3), MyI.UnitL)
                Ln_notcrit = MyCE.L - MyCE.Lcrit_Start - MyCE.Lcrit_End
            Else
                ' With no central zone the critical lengths stay 0, and the middle spacing falls
                ' back to the tighter end spacing.
                MyCE.Sections(1).Shear_Spacing = Math.Min(MyCE.Sections(0).Shear_Spacing, MyCE.Sections(2).Shear_Spacing)
            End If
        Else
            MyCE.Sections(1).Shear_Spacing = Math.Min(MyCE.Sections(0).Shear_Spacing, MyCE.Sections(2).Shear_Spacing)
            ' Non-ACI: the non-critical length is the span minus d at each end, so Le = 6 and d =
            ' 0.5 give 5.
            Ln_notcrit = Le - 2 * d
        End If
        MyCE.Sections(1).Shear_Spacing_Critical = 0
        MyCE.ShearReinfSpacing_NotCritical = Int(MyCE.Sections(1).Shear_Spacing)

        ' The two overloads differ in their end lengths: non-ACI passes d for both ends, while ACI
        ' passes the rounded critical lengths.
        If Not MyCode.IsACI Then
            Calculate_Shear_reinf_possitions_Table_Beams(MyCE, Le, d, Ln_notcrit, MyI)
        Else
            Calculate_Shear_reinf_possitions_Table_Beams(MyCE, Le, MyCE.Lcrit_Start, MyCE.Lcrit_End, Ln_notcrit, MyI)
        End If
    End Sub
    ''' <summary>
    ''' Dispatches to the ACI, EC2 or AS3600 routine, testing ACI first. ACI receives VED twice and
    ''' is not given IsTopReinforcement. The EC2 adequacy flag is set True after its call. AS3600
    ''' gets the inverse of IsTopReinforcement. With no matching code nothing runs and the flag
    ''' keeps its value.
    ''' </summary>
    Sub Calculate_Shear_Reinforcement_for_Beam_Section(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef SectionIsAdequateForShearB As Boolean, ByRef IsTopReinforcement As Boolean, ByRef Naxial As Double, ByRef VED As Double, ByRef VE1 As Double, ByRef ElementType As Integer, ByRef Mu As Double)

        If MyCode.IsACI Then
            Calculate_Shear_Reinforcement_for_Beam_Section_ACI(MyCE, TempS, MyI, MyCode, SectionIsAdequateForShearB, MyXML, False, VED, VE1, Naxial, Mu, VED)
        ElseIf MyCode.IsEC2 = True Then
            Calculate_Shear_Reinforcement_for_Beam_Section_EC2(MyCE, TempS, MyI, MyCode, MyXML, IsTopReinforcement, Naxial, VED, VE1, ElementType)
            SectionIsAdequateForShearB = True
        ElseIf MyCode.IsAS3600 = True Then
            Calculate_Shear_Reinforcement_for_Beam_Section_AS3600(MyCE, TempS, MyI, MyCode, SectionIsAdequateForShearB, MyXML, False, Naxial, Mu, VED, VE1, Not IsTopReinforcement, False)
        End If
    End Sub
End Class
End Module
