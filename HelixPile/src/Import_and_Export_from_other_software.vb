' Computes required tension steel for concrete sections and turns it into a count of bars, writing
' each step both to a text log and to XML report rows. For a beam,
' Calculate_Beam_longitudinal_As_req runs the per-section calculation for the left, right and
' middle sections. It then finds the largest bars used, copies them onto the compression side, and
' raises any bar below the resulting minimum diameter. The bar-count helpers round the required
' area up to whole bars and, for ACI, to the count the maximum spacing demands.
' ConcreteSectionDirect_Calculate_As_req handles a single section and point load, adding bars
' until the section's moment capacity covers the load.
Partial Module MOD_RCsolver_Calculations
Partial Public Class RCsolver

    ''' <summary>
    ''' Works on one section of a beam element. Section_index 1 is the middle section and 0 and 2
    ''' are the ends. The design area comes from Return_As_calc, then the code selected by
    ''' MyCode.GeneralType sets the minimum and maximum. The result is spread into bars, and each
    ''' step is added to TempS and MyXML. A failed calculation or an area above the maximum sets
    ''' Calc_resulted to False and leaves early.
    ''' </summary>
    Sub ConcreteSection_Calculate_As_req(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer, ByRef As_req As Double,
                                         ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode,
                                         ByRef Calc_resulted As Boolean, ByRef MyXML As MyXML_Result)

        Dim AsMax As Double, AsMin As Double, As_design As Double
        Dim N_bars As Integer, As_bar As Double, As_dif As Double
        Dim Reinf_name As String
        Dim IsSagging As Boolean
        ' A negative minimum moment marks the section as sagging for the area and minimum-steel
        ' routines.
        If (MyCE.Load_Min(Section_index).Mxx < 0) Then
            IsSagging = True
        End If



        ' End sections also count as sagging at exactly zero moment. For example, Mxx = 0 gives
        ' True at index 0 or 2 but stays False at index 1.
        If (Section_index = 0 Or Section_index = 2) AndAlso MyCE.Load_Min(Section_index).Mxx <= 0 Then
            IsSagging = True
        End If

        ' The middle section has its own path, which returns before the end-section logic below.
        ' It reports As_design and stores the bar count on the section, leaving As_req as it was
        ' passed in.
        If Section_index = 1 Then
            As_design = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode,
                                        Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, IsSagging, False)
            TempS = TempS & lstr(6121) & "As_req= " &
                CStr(As_design) & " " & MyI.UnitA & vbCrLf
            If Calc_resulted = False Then Exit Sub
            ' Only codes 1, 0 and 3 are handled here. For any other GeneralType the design area
            ' from Return_As_calc is used without a minimum or maximum.
            Select Case MyCode.GeneralType
                Case 1 'ACI
                    AsMin = ACI_BeamMinReinforcement(As_dif, As_design, MyCE.Sections(Section_index).Fc,
                                                     MyCE.Sections(Section_index).Fy,
                                                     MyCE.Sections(Section_index),
                                                     MyXML, IsSagging, MyCode, MyI)
                    If AsMin > As_design Then
                        As_design = AsMin
                    End If
                Case 0 'EC2
                    AsMax = EC2_Return_As_max(MyCE.Sections(Section_index), TempS, MyI, MyXML, IsSagging)
                    AsMin = EC2_Return_As_min(MyCE.Sections(Section_index), TempS, MyI, MyXML, IsSagging)
                    If AsMin > As_design Then
                        As_design = AsMin
                    End If
                    ' Under EC2 an area above the maximum is rejected, not capped, so the caller
                    ' sees Calc_resulted = False.
                    If As_design > AsMax Then
                        Calc_resulted = False
                        Exit Sub
                    End If
                Case 3 'AS3600_2018
                    AsMin = AS3600_2018_Return_As_min(MyCE.Sections(Section_index), TempS, MyI, MyXML, IsSagging)
                    If AsMin > As_design Then
                        As_design = AsMin
                    End If
                    If As_design > AsMax Then
                        Calc_resulted = False
                        Exit Sub
                    End If

            End Select
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6121) & "A'/><s v='s,req'/><x v=' = " & As_design & " cm'/><e v='2'/></c></row>")
            ' This picks the bar from the first top or bottom layer, rounds the count up and
            ' writes it onto that layer of the section.
            Beams_Return_Number_of_placed_bars(MyCE, Section_index, N_bars, As_bar,
                                               Reinf_name, As_design, MyCode, MyXML, MyI)
            ' The count may not fall below the number of stirrup legs, so that each leg has a
            ' longitudinal bar at its corner. The helper above already applies the same floor.
            If N_bars < MyCE.Sections(Section_index).N_stirrup_legs Then
                N_bars = MyCE.Sections(Section_index).N_stirrup_legs
            End If

            ' The provided area is the whole bar count times one bar's area, rounded to three
            ' decimals. For example, 4 × 2.011 = 8.044.
            As_dif = N_bars * As_bar
            As_dif = Math.Round(As_dif, 3)
            TempS = TempS & "Provided tensile reinforcement: " & N_bars & Reinf_name &
                " ( " & As_dif & " " & MyI.UnitA & " )" & vbCrLf
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6149) & N_bars & Reinf_name & " ( " & As_dif & " cm'/><e v='2'/><x v=' )'/></c></row>")

            Exit Sub
        End If


        'treatment for top section
        Select Case MyCode.GeneralType
            Case 1 ' ACI
                AsMin = ACI_BeamMinReinforcement(As_dif, As_design, MyCE.Sections(Section_index).Fc,
                                                 MyCE.Sections(Section_index).Fy,
                                                 MyCE.Sections(Section_index),
                                                 MyXML, IsSagging, MyCode, MyI)

                ' The minimum is computed first, but clamping only happens after the design area
                ' is known. A failed Return_As_calc leaves As_req untouched.
                As_design = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode,
                                           Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, IsSagging, False)
                If Calc_resulted = False Then Exit Sub

                ' For ACI the maximum is taken as 8% of the gross area. For example, A = 1200
                ' gives AsMax = 96.
                AsMax = 0.08 * MyCE.Sections(Section_index).A
                ' Min is applied before Max, so when AsMin exceeds AsMax the minimum wins. For
                ' example, with As_design = 100, AsMax = 96 and AsMin = 4, the result is 96.
                As_req = Math.Min(As_design, AsMax)
                As_req = Math.Max(As_req, AsMin)
                As_req = Math.Round(As_req, 3)


            Case 0 'EC2
                ' Code_Selected_Str chooses between plain EC2 limits ("0") and the EC8-based
                ' minimum with a bar-diameter check ("1"). Any other value leaves As_req
                ' unchanged.
                Select Case Code_Selected_Str
                    Case CStr(0) 'if not selected force codal provisions to estimate minimum reinforcement
                        'estimate minimum and maximum reinforcement as per codes
                        AsMax = EC2_Return_As_max(MyCE.Sections(Section_index), TempS, MyI, MyXML, IsSagging)
                        AsMin = EC2_Return_As_min(MyCE.Sections(Section_index), TempS, MyI, MyXML, IsSagging)
                        As_design = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode,
                                                   Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, IsSagging, False)
                        If Calc_resulted = False Then Exit Sub

                        ' Here too an excess over AsMax fails the calculation instead of being
                        ' capped, so the following Min only rounds off the normal case.
                        If As_design > AsMax Then
                            Calc_resulted = False
                            Exit Sub
                        End If

                        As_req = Math.Min(As_design, AsMax)
                        As_req = Math.Max(As_req, AsMin)
                        As_req = Math.Round(As_req, 3)
                    Case CStr(1) 'Selected code
                        ' The EC8 path has no maximum check. Its minimum is refined by
                        ' Calc_Final_pmin_EC8, and the beam's largest allowed bar diameter is
                        ' worked out from the columns and joints before the design area is
                        ' computed.
                        AsMin = Return_As_min_calc_EC8(MyCE.Sections(Section_index), TempS, MyI, MyXML, True, False)
                        Calc_Final_pmin_EC8(MyCE.Sections(Section_index), AsMin, MyXML, IsSagging)
                        Calc_maximun_bar_diameter_for_Beam(MyCE, Elements_Columns, Joints, MyCode, TempS, MyXML, MyI)
                        As_design = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode,
                               Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, IsSagging, False)
                        If Calc_resulted = False Then Exit Sub
                        ' The required area is the larger of design and minimum, rounded to three
                        ' decimals.
                        As_req = Math.Max(As_design, AsMin)
                        As_req = Math.Round(As_req, 3)
                End Select


            Case 3 'AS3600_2018
                AsMin = AS3600_2018_Return_As_min(MyCE.Sections(Section_index), TempS, MyI, MyXML, IsSagging)

                As_design = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode,
                   Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, IsSagging, False)
                If Calc_resulted = False Then Exit Sub
                If As_design > AsMax Then
                    Calc_resulted = False
                    Exit Sub
                End If

                As_req = Math.Min(As_design, AsMax)
                As_req = Math.Max(As_req, AsMin)
                As_req = Math.Round(As_req, 3)
        End Select

        'calculation summary and reporting
        TempS = TempS & "So, As_req= " & CStr(As_req) & MyI.UnitA & vbCrLf
        MyXML.MyRow.Add("<row><c><x v='" & lstr(6121) & "A'/><s v='s,req'/><x v=' = " & As_req & " cm'/><e v='2'/></c></row>")
        ' This runs for every end-section code path. It rounds As_req up to whole bars and stores
        ' the count on the top or bottom first layer.
        Beams_Return_Number_of_placed_bars(MyCE, Section_index, N_bars, As_bar,
                                           Reinf_name, As_req, MyCode, MyXML, MyI)
        As_dif = N_bars * As_bar
        As_dif = Math.Round(As_dif, 3)
        TempS = TempS & "Provided tensile reinforcement: " & N_bars & Reinf_name &
            " ( " & As_dif & " " & MyI.UnitA & " )" & vbCrLf
        MyXML.MyRow.Add("<row><c><x v='" & lstr(6149) & N_bars & Reinf_name & " ( " & As_dif & " cm'/><e v='2'/><x v=' )'/></c></row>")
    End Sub


    ''' <summary>
    ''' Turns a required area into bars for one section of a beam element and writes the result back
    ''' onto the element. It first records in IsTopReinforcement whether the section's tension face
    ''' is the top. pass_reinf_to_compressed_section later relies on that flag, so this must run for
    ''' each section before it.
    ''' </summary>
    Sub Beams_Return_Number_of_placed_bars(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer,
                                           ByRef N_bars As Integer, ByRef As_bar As Double,
                                           ByRef Reinf_name As String, ByRef As_req As Double,
                                           ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result,
                                           ByRef MyI As ProjectInformation)

        'check if top or region of middle
        MyCE.IsTopReinforcement(Section_index) = Get_If_Top_Reinforcement(MyCE.Load_Max(Section_index).Mxx)
        ' Only the first layer (index 0) of top or bottom steel is used for the bar size and name.
        If MyCE.IsTopReinforcement(Section_index) = False Then
            As_bar = MyCE.Sections(Section_index).RSbot(0).R.Ast
            Reinf_name = MyCE.Sections(Section_index).RSbot(0).R.Name
        Else
            As_bar = MyCE.Sections(Section_index).RStop(0).R.Ast
            Reinf_name = MyCE.Sections(Section_index).RStop(0).R.Name
        End If

        ' Ceiling division of area by bar area. For example, 7.5 / 2.01 = 3.73 gives 4 bars, while
        ' an exact 6.03 / 2.01 = 3 stays 3. A zero bar area makes X infinite or NaN.
        Dim X As Double = As_req / As_bar
        If Int(X) = X Then
            N_bars = Int(X)
        Else
            N_bars = Int(X) + 1
        End If

        ' ACI also limits bar spacing, so the count is at least the number of maximum spacings
        ' across the clear width. The larger of the two counts wins.
        If CC.IsACI Then
            'restriction from spacing of main reinforcements
            Dim Cmain As Double
            Dim Smax As Double
            If MyCE.IsTopReinforcement(Section_index) = False Then
                Cmain = MyCE.Sections(Section_index).RSbot(0).C
                Smax = ACI_MaxTensileBarSpacing(MyCE.Sections(Section_index).Fy, Cmain, MyCE.Sections(Section_index).RSbot(0).R, MyXML, MyI)
            Else
                Cmain = MyCE.Sections(Section_index).RStop(0).C
                Smax = ACI_MaxTensileBarSpacing(MyCE.Sections(Section_index).Fy, Cmain, MyCE.Sections(Section_index).RStop(0).R, MyXML, MyI)
            End If

            ' The number of bars is driven by the clear width Tw - 2*Cmain divided by the ACI
            ' maximum spacing. A non-integer ratio is rounded up to the next whole number.
            ' For example, (30 - 2*5) / 8 = 2.5 becomes 3.
            Dim X2 As Double = ((MyCE.Sections(Section_index).Tw) - 2 * Cmain) / Smax
            X2 = Math.Ceiling(X2)
            N_bars = Math.Max(N_bars, X2)
        End If
        ' The stirrup-leg floor is applied after the spacing rule, so it can raise either count.
        If N_bars < MyCE.Sections(Section_index).N_stirrup_legs Then
            N_bars = MyCE.Sections(Section_index).N_stirrup_legs
        End If
        ' The final count is written only to the tension-side layer chosen above.
        If MyCE.IsTopReinforcement(Section_index) = False Then
            MyCE.Sections(Section_index).RSbot(0).N = N_bars
        Else
            MyCE.Sections(Section_index).RStop(0).N = N_bars
        End If

    End Sub

    ''' <summary>
    ''' Does the same bar count as Beams_Return_Number_of_placed_bars for a bare section. The caller
    ''' supplies IsTop instead of it being derived from loads, and nothing is written to the
    ''' section; the count is returned. The stirrup-leg floor applies only when OptCheckStirrupsB is
    ''' True.
    ''' </summary>
    Function ConcreteSection_Return_Number_of_placed_bars(ByRef MySEC As ConcreteSection, ByRef MyP As PointLoading,
                                       ByRef As_bar As Double, ByRef Reinf_name As String, ByRef As_req As Double,
                                       ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result,
                                       ByRef IsTop As Boolean, ByRef OptCheckStirrupsB As Boolean,
                                       ByRef MyI As ProjectInformation) As Integer
        Dim N_bars As Integer
        'check if top or region of middle

        If IsTop = False Then
            As_bar = MySEC.RSbot(0).R.Ast
            Reinf_name = MySEC.RSbot(0).R.Name
        Else
            As_bar = MySEC.RStop(0).R.Ast
            Reinf_name = MySEC.RStop(0).R.Name
        End If
        ' Rounds up to whole bars as above. For example, 5.2 / 1.13 = 4.6 gives 5.
        Dim X As Double = As_req / As_bar
        If Int(X) = X Then
            N_bars = Int(X)
        Else
            N_bars = Int(X) + 1
        End If

        ' For ACI the count is the larger of the area count and the ceiling of the clear width Tw
        ' − 2·cover over the maximum spacing.
        If CC.IsACI Then
            'restriction from spacing of main reinforcements
            Dim Cmain As Double
            Dim Smax As Double
            If IsTop = False Then
                Cmain = MySEC.RSbot(0).C
                Smax = ACI_MaxTensileBarSpacing(MySEC.Fy, Cmain, MySEC.RSbot(0).R, MyXML, MyI)
            Else
                Cmain = MySEC.RStop(0).C
                Smax = ACI_MaxTensileBarSpacing(MySEC.Fy, Cmain, MySEC.RStop(0).R, MyXML, MyI)
            End If

            Dim X2 As Double = ((MySEC.Tw) - 2 * Cmain) / Smax
            X2 = Math.Ceiling(X2)
            N_bars = Math.Max(N_bars, X2)
        End If
        If OptCheckStirrupsB = True Then
            If N_bars < MySEC.N_stirrup_legs Then
                N_bars = MySEC.N_stirrup_legs
            End If
        End If

        ' The caller multiplies this count by As_bar to get the provided area.
        Return N_bars
    End Function

    ''' <summary>
    ''' Ceiling of As_Req / As_Bar as a whole bar count. For example, 3.0 / 1.5 = 2 exactly, while
    ''' 3.1 / 1.5 = 2.07 gives 3.
    ''' </summary>
    Function Return_Nbars(ByRef As_Req As Double, ByRef As_Bar As Double) As Integer
        Dim X As Double = As_Req / As_Bar
        If Int(X) = X Then
            Return Int(X)
        Else
            Return Int(X) + 1
        End If
    End Function
    ''' <summary>
    ''' Gives every section the element-wide largest top and bottom bars. The compression-side
    ''' layer's count is set to the number of stirrup legs. It depends on IsTopReinforcement and on
    ''' RmaxTOP/RmaxBOT, so it must follow Beams_Return_Number_of_placed_bars and
    ''' Find_maximum_minimum_Rebar_diameter.
    ''' </summary>
    Sub pass_reinf_to_compressed_section(ByRef MyCE As ConcreteElement)
        Dim I As Integer
        For I = 0 To MyCE.Sections.GetUpperBound(0)
            ' When tension is at the top, the bottom layer is the compression side and gets only
            ' the stirrup-leg count. The tension-side count set earlier is kept.
            If MyCE.IsTopReinforcement(I) = True Then
                MyCE.Sections(I).RStop(0).R = MyCE.RmaxTOP
                MyCE.Sections(I).RSbot(0).R = MyCE.RmaxBOT
                MyCE.Sections(I).RSbot(0).N = MyCE.Sections(I).N_stirrup_legs
            Else
                MyCE.Sections(I).RSbot(0).R = MyCE.RmaxBOT
                MyCE.Sections(I).RStop(0).R = MyCE.RmaxTOP
                MyCE.Sections(I).RStop(0).N = MyCE.Sections(I).N_stirrup_legs
            End If
        Next
    End Sub
    ''' <summary>
    ''' Scans the left, middle and right sections for the largest first-layer top and bottom bars.
    ''' From these it sets Rmax to the bar of the overall largest diameter and Rmin to the bar
    ''' looked up for a diameter 0.2 smaller.
    ''' </summary>
    Sub Find_maximum_minimum_Rebar_diameter(ByRef MyCE As ConcreteElement)
        ' Resetting the diameters to zero lets the first section's bars replace them in the loop.
        MyCE.RmaxTOP.D = 0
        MyCE.RmaxBOT.D = 0


        Dim I As Integer
        ' Only indices 0 to 2 are scanned, so the element is expected to have at least three
        ' sections.
        For I = 0 To 2 'left-middle-right
            If MyCE.Sections(I).RStop(0).R.D > MyCE.RmaxTOP.D Then MyCE.RmaxTOP = MyCE.Sections(I).RStop(0).R
            If MyCE.Sections(I).RSbot(0).R.D > MyCE.RmaxBOT.D Then MyCE.RmaxBOT = MyCE.Sections(I).RSbot(0).R
        Next
        Dim Dmax, Dmin As Double


        Dmax = Math.Max(MyCE.RmaxBOT.D, MyCE.RmaxTOP.D)
        ' For example, a largest diameter of 1.6 gives Dmin = 1.4, and RebarFromDiameter(Rebars,
        ' 1.4) becomes Rmin.
        Dmin = Dmax - 0.2
        MyCE.Rmax = RebarFromDiameter(Rebars, Dmax)
        MyCE.Rmin = RebarFromDiameter(Rebars, Dmin)
    End Sub
    ''' <summary>
    ''' Raises every layer of every section whose bar is thinner than Rmin up to Rmin. It must run
    ''' after Find_maximum_minimum_Rebar_diameter has set Rmin; bar counts are not changed.
    ''' </summary>
    Sub Recheck_All_Sections_And_Pass_Minimum_Diameter_if_less_than_Minimum(ByRef MyCE As ConcreteElement)

        For I = 0 To MyCE.Sections.GetUpperBound(0)
            For II = 0 To MyCE.Sections(I).RStop.GetUpperBound(0)
                If MyCE.Sections(I).RStop(II).R.D < MyCE.Rmin.D Then
                    MyCE.Sections(I).RStop(II).R = MyCE.Rmin
                End If
            Next
            For II = 0 To MyCE.Sections(I).RSbot.GetUpperBound(0)
                If MyCE.Sections(I).RSbot(II).R.D < MyCE.Rmin.D Then
                    MyCE.Sections(I).RSbot(II).R = MyCE.Rmin
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Runs the longitudinal design of a three-section beam in the order left (0), right (2), then
    ''' middle (1). Each section's log goes into its own progress string, while all three share
    ''' MyXML and the same Calcs_Resulted variable. The bar-unification steps follow only once all
    ''' three sections are done.
    ''' </summary>
    Sub Calculate_Beam_longitudinal_As_req(ByRef MyCE As ConcreteElement, ByRef Calcs_Resulted As Boolean,
                                           ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode,
                                           ByRef MyI As ProjectInformation)
        Try
            'create a data string for all beam sections for future reference
            Create_input_data_string_for_Single_beam(MyCE, MyI, False, MyXML, MyCode)

            ' Each progress string is restarted with assignment rather than appended to, so a
            ' rerun replaces the previous log for that section.
            Calc_progress_S_Beam_Left = "***************************************" & vbCrLf
            Calc_progress_S_Beam_Left = Calc_progress_S_Beam_Left & "Longitudinal Reinforcement Calculations" & vbCrLf
            Calc_progress_S_Beam_Left = Calc_progress_S_Beam_Left & "***************************************" & vbCrLf
            Calc_progress_S_Beam_Left = Calc_progress_S_Beam_Left & " " & vbCrLf

            Calc_progress_S_Beam_Left = Calc_progress_S_Beam_Left & "Beam calculations at left edge" & vbCrLf
            Calc_progress_S_Beam_Left = Calc_progress_S_Beam_Left & "---------------------------" & vbCrLf
            Calc_progress_S_Beam_Left = Calc_progress_S_Beam_Left & " " & vbCrLf

            MyXML.MyRow.Add("<row><c><x v='" & lstr(6122) & "'/></c></row>")

            MyXML.MyRow.Add("<row><c><x v='*************************************************'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")

            MyXML.MyRow.Add("<row><c><x v='" & lstr(6123) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='-----------------------------------------'/></c></row>")

            'detailed calculations are saved at object Calc_progress_S_Beam_Left string
            Beams_Calculate_As_req(MyCE, 0, MyCE.As_required_start,
                                   Calc_progress_S_Beam_Left, MyI, MyCode, Calcs_Resulted, MyXML)

            ' Right edge is index 2 and is calculated before the middle span.
            Calc_progress_S_Beam_Right = " " & vbCrLf
            Calc_progress_S_Beam_Right = Calc_progress_S_Beam_Right & "Beam calculations at right edge" & vbCrLf
            Calc_progress_S_Beam_Right = Calc_progress_S_Beam_Right & "--------------------------------" & vbCrLf
            Calc_progress_S_Beam_Right = Calc_progress_S_Beam_Right & " " & vbCrLf
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6124) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='-----------------------------------------'/></c></row>")

            'detailed calculations about are saved at object Calc_progress_S_Beam_Right string
            Beams_Calculate_As_req(MyCE, 2, MyCE.As_required_End,
                                   Calc_progress_S_Beam_Right, MyI, MyCode, Calcs_Resulted, MyXML)

            Calc_progress_S_Beam_Middle = " " & vbCrLf
            Calc_progress_S_Beam_Middle = Calc_progress_S_Beam_Middle & "Beam Span Calculations" & vbCrLf
            Calc_progress_S_Beam_Middle = Calc_progress_S_Beam_Middle & "-----------------------" & vbCrLf
            Calc_progress_S_Beam_Middle = Calc_progress_S_Beam_Middle & " " & vbCrLf
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6125) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='---------------------------------'/></c></row>")

            'detailed calculations about are saved at object Calc_progress_S_Beam_Middle string
            Beams_Calculate_As_req(MyCE, 1, MyCE.As_required_middle,
                                   Calc_progress_S_Beam_Middle, MyI, MyCode, Calcs_Resulted, MyXML)

            ' Order matters here. The largest bars must be known before they are copied to
            ' compression sides, and Rmin must be set before the minimum-diameter recheck.
            Find_maximum_minimum_Rebar_diameter(MyCE)
            pass_reinf_to_compressed_section(MyCE)
            Recheck_All_Sections_And_Pass_Minimum_Diameter_if_less_than_Minimum(MyCE)
        Catch ex As Exception
            ' Any exception is shown in a message box and swallowed, so the caller continues with
            ' whatever Calcs_Resulted and section data were set before the failure.
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Designs one section for a point load. It finds the design area and applies code minimums and
    ''' maximums. It starts with the bar count from the area, then checks the section's moment
    ''' capacity with that many bars, adding one bar at a time until the capacity covers the moment.
    ''' The return value and As_req reflect the accepted arrangement, and MsgBack explains a
    ''' rejection.
    ''' </summary>
    Function ConcreteSectionDirect_Calculate_As_req(ByRef MySEC As ConcreteSection,
                                         ByRef TempS As String, ByRef MyI As ProjectInformation,
                                         ByRef MyCode As ConcreteCode, ByRef MyP As PointLoading,
                                         ByRef MyXML As MyXML_Result, ByRef OptCheckStirrupNoBars As Boolean,
                                         ByRef IsTopB As Boolean, ByRef MsgBack As String, ByRef As_req As Double,
                                         ByRef MyConcCodeIndex As Integer, ByRef RebarSteel() As StructuralMaterial,
                                         ByRef Concrete() As StructuralMaterial, ByRef MyGeneralInfo As ProjectInformation,
                                         Optional TreatAsSlab As Boolean = False, Optional AdditionalAmin As Double = -1,
                                         Optional IgnoreMinReinforcement As Boolean = False) As Boolean


        ' -1 marks "no result". As_req is only overwritten when the capacity loop accepts a bar
        ' count.
        As_req = -1

        Dim As_design As Double, As_prov As Double
        ' A zero Fcd means design strengths were not yet set, so they are filled from the code
        ' before any area calculation.
        If MySEC.Fcd = 0 Then MySEC.Pass_Fcd_Fyd(MyCode)

        Dim CalcResulted As Boolean
        ' With no moment, no flexural steel is needed and the minimum rules below set the area.
        If MyP.Mxx <> 0 Then
            As_design = Return_As_calc(MySEC, TempS, MyI, MyCode,
                CalcResulted, MyXML, MyP.Mxx, IsTopB, IgnoreMinReinforcement)
        Else
            As_design = 0
            CalcResulted = True 'results should be checked in all other cases, currently assumed OK if no load (for adjacent columns)
        End If

        TempS = TempS & lstr(6121) & "As_req= " &
            CStr(As_design) & " " & MyI.UnitA & vbCrLf

        ' CalcResulted is cleared here and only set True again when the capacity loop succeeds, so
        ' limit checks and iteration both must pass.
        If CalcResulted = True Then
            CalcResulted = False
            Dim As_min, As_max As Double
            ' Each code branch derives As_min and, where given, As_max. It then lifts As_design to
            ' As_min. AdditionalAmin only takes effect when positive, so the default −1 leaves the
            ' code minimum.
            If MyCode.IsACI Then
                If TreatAsSlab = False Then
                    'beam reinforcement check
                    As_min = ACI_BeamMinReinforcement(As_prov, As_design, MySEC.Fc,
                                                      MySEC.Fy,
                                                      MySEC,
                                                      MyXML, IsTopB, MyCode,
                                                      MyGeneralInfo)
                Else
                    'slab reinforcement check
                    As_min = ACI_Slab_ShrinkageReinforcement(MySEC.Fy, MySEC.Bf, MySEC.H, MyXML, MyGeneralInfo)
                End If

                If AdditionalAmin > 0 Then
                    'provided by the user or for crack control
                    As_min = Math.Max(As_min, AdditionalAmin)
                End If
                ' 8% of the gross area. For example, A = 900 gives As_max = 72.
                As_max = 0.08 * MySEC.A
                If As_min > As_design Then
                    As_design = As_min
                End If
            ElseIf MyCode.IsEC2 Then
                ' Circular sections skip the EC2 limits, and the maximum check below is also
                ' skipped for them.
                If MySEC.Type <> SectionType.Circular_Beam Then
                    If TreatAsSlab = False Then
                        As_min = EC2_Return_As_min(MySEC, TempS, MyI, MyXML, IsTopB)
                    Else
                        As_min = EC2_Return_As_minSlab(MySEC, TempS, MyI, MyXML, IsTopB)
                    End If
                    If AdditionalAmin > 0 Then
                        'rebar for crack control, shrinkage, temp., etc
                        As_min = Math.Max(As_min, AdditionalAmin)
                    End If

                    As_max = EC2_Return_As_max(MySEC, TempS, MyI, MyXML, IsTopB)
                    If As_min > As_design Then
                        As_design = As_min
                    End If
                End If

            ElseIf MyCode.IsAS3600_2018 Then
                If MySEC.Type <> SectionType.Circular_Beam Then
                    As_min = AS3600_2018_Return_As_min(MySEC, TempS, MyI, MyXML, IsTopB)
                    If AdditionalAmin > 0 Then
                        'rebar for crack control, shrinkage, temp., etc
                        As_min = Math.Max(As_min, AdditionalAmin)
                    End If
                    If As_min > As_design Then
                        As_design = As_min
                    End If
                End If
            ElseIf MyCode.IsCSA() Then
                'temporary minimum reinforcements
                If TreatAsSlab = False Then As_min = 0.02 * MySEC.A Else As_min = 0.02 * MySEC.A
                If AdditionalAmin > 0 Then
                    'rebar for crack control, shrinkage, temp., etc
                    As_min = Math.Max(As_min, AdditionalAmin)
                End If
                As_max = 0.08 * MySEC.A
                If As_min > As_design Then
                    As_design = As_min
                End If
            End If

            ' An area above the maximum stops the design with a message, and no bars are placed.
            If MySEC.Type <> SectionType.Circular_Beam AndAlso As_design > As_max Then
                CalcResulted = False
                MsgBack = "Initial calculated area exceeds maximum permitted area of steel: AsMax = " & CStr(Math.Round(As_max, 4)) & MyI.UnitA
            Else
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6121) & "A'/><s v='s,req'/><x v=' = " & As_design & " cm'/><e v='2'/></c></row>")

                Dim N_bars As Integer
                Dim As_bar As Double
                Dim Rbar As String = ""
                ' The starting count is the rounded-up area count, with ACI spacing and, if
                ' requested, the stirrup-leg floor.
                N_bars = ConcreteSection_Return_Number_of_placed_bars(MySEC, MyP, As_bar, Rbar, As_design, MyCode, MyXML, IsTopB, OptCheckStirrupNoBars, MyGeneralInfo)

                ' Provided area of the starting count, rounded to three decimals, for the text
                ' log. The iteration below can add bars.
                As_prov = N_bars * As_bar
                As_prov = Math.Round(As_prov, 3)
                TempS = TempS & "Provided tensile reinforcement: " & N_bars & Rbar &
                    " ( " & As_prov & " " & MyI.UnitA & " )" & vbCrLf


                'update section with reinforcement to calculate capacity
                Dim MySEC2 As New ConcreteSection(0)
                Dim MyDS As New ConcreteDetailedSection
                ' Bar counts are set on MySEC2 during the iteration and not on MySEC.
                MySEC.Copy(MySEC2)

                Dim I As Integer
                Const MaxIterations As Integer = 10
                Dim CC As Double, As_provided As Double
                For I = 0 To MaxIterations
                    ' Reaching the limit leaves CalcResulted False and As_req at −1, with the last
                    ' tried count in MsgBack.
                    If I = 10 Then
                        MsgBack = "Maximum number of iterations for optimization reached. Nbars= " & CStr(N_bars)

                        Exit For
                    End If
                    ' Only the tension-side first layer's count is changed between iterations.
                    If IsTopB = True Then
                        MySEC2.RStop(0).N = N_bars
                    Else
                        MySEC2.RSbot(0).N = N_bars
                    End If

                    Dim MyDSp As New ConcreteDetailedSection
                    ' Design strengths are recomputed from the code factors before building the
                    ' detailed section from MySEC2.
                    MySEC2.Fcd = Return_Fcd(MySEC2, MyCode.gConc, MyCode.acc, MyCode.kt)
                    MySEC2.Fyd = Return_Fyd(MyCode, MySEC2, MyCode.gSteel, MyI)
                    MyDSp.SetFromConcreteSection(MySEC2, 0, True, True, True, 0, True, 1, Concrete, RebarSteel, MyI)
                    Dim PHI_Rx As Double = MOD_GRPD_Design_Codes.GFRP_DesignCode.Return_PHI_MAT(True, True)
                    MyDSp.GenerateEnvelope(RebarSteel, Concrete, MySEC2, MyCode, PHI_Rx, MyGeneralInfo, False, False, 0)
                    Dim Mp, Mn As Double
                    ' Allowable positive and negative moments are read from the envelope at the
                    ' load's axial force N.
                    MyDSp.DetermineAllowableMomentsFromEnvelope(Mp, Mn, MyP.N, True)
                    ' CC is the demand-to-capacity ratio. The default of 100 means a zero capacity
                    ' counts as failing and adds a bar. Top steel is checked against the negative
                    ' capacity Mn and bottom steel against Mp.
                    CC = 100
                    If IsTopB = True Then
                        If Math.Abs(Mn) > 0 Then CC = Math.Abs(MyP.Mxx) / Math.Abs(Mn)
                    Else
                        If Math.Abs(Mp) > 0 Then CC = Math.Abs(MyP.Mxx) / Math.Abs(Mp)
                    End If
                    ' For example, a moment of 50 with capacity 45 gives CC = 1.11, so a bar is
                    ' added. If the next count gives capacity 60, CC = 0.83 and is accepted, with
                    ' As_req = bar area × count.
                    If CC <= 1 Then
                        If IsTopB = True Then
                            As_provided = MySEC2.RStop(0).R.Ast * N_bars
                        Else
                            As_provided = MySEC2.RSbot(0).R.Ast * N_bars
                        End If
                        As_req = As_provided
                        CalcResulted = True
                        Exit For
                    Else
                        N_bars = N_bars + 1
                    End If
                Next

            End If
        End If

        ' True only when the limits were met and some bar count within the iteration limit carried
        ' the moment.
        Return CalcResulted

    End Function


End Class

End Module
