' Builds the column design report and works out the longitudinal and shear reinforcement of
' concrete columns. Calculate_Column_longitudinal_As_req drives the flow. It writes the input
' block, then runs Calc_As_col_req for the top section (Sections(1), load index 1) and then for
' the bottom (Sections(0), load index 0). It then sizes bars for both sections from the larger of
' the two required areas. Every step appends rows to the shared MyXML report and lines to a
' progress text string. Find_maximum_minimum_Rebar_diameter_Columns must run before
' Recheck_All_Sections_And_Pass_Minimum_Diameter_if_less_than_Minimum_Columns, because it sets the
' Rmin that the recheck reads.
Imports System.Math

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver
        'For code

        'For national annex

        'Column Design Main Module

        Public Sub Create_input_data_string_for_Single_Column(ByRef MyCe As ConcreteElement, ByRef MyI As ProjectInformation, ByRef Is_part_of_frame As Boolean,
                                               ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode)
            ' kt is computed once here and passed on to the fcd step below, so the printed fcd and
            ' the kt row use the same value.
            Dim kt As Double
            kt = Return_kt(MyI, MyCode)

            ' A stand-alone column gets the full header: title, material factors for the active
            ' code, kt and eRu. A column that belongs to a frame skips all of these and is
            ' identified by its two joint names instead.
            If Is_part_of_frame = False Then
                If Version_Show_Equations = False Then
                    MyXML.MyRow.Add("<row><c><x v='" + lstr(6156) + "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" + lstr(6157) + "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                End If
                MyXML.MyRow.Add("<row><c><x v='" + lstr(6210) + "'/></c></row>") 'Material Properties
                MyXML.MyRow.Add("<row><c><x v='" + lstr(6107) + Code_Selected_Str + lstr(6108) + National_Annex_Selected_Str + "'/></c></row>") 'Material Properties
                If MyCode.IsEC2 Then
                    MyXML.MyRow.Add("<row><c><x v=' γc = " & MyCode.gConc & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v=' γs = " & MyCode.gSteel & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v=' acc = " & MyCode.acc & "'/></c></row>")
                End If
                If MyCode.IsACI Then
                    MyXML.Add_SimpleEqual("Pure bending " & GREEK_PHI, "b", System.Math.Round(MyCode.Fb, 3), " ACI 318-11")
                    MyXML.Add_SimpleEqual("Compression ties " & GREEK_PHI, "a", System.Math.Round(MyCode.Fa, 3), " ACI 318-11")
                    MyXML.Add_SimpleEqual("Compression spiral " & GREEK_PHI, "as", System.Math.Round(MyCode.FaSpriral, 3), " ACI 318-11")
                    MyXML.Add_SimpleEqual("Shear " & GREEK_PHI, "v", System.Math.Round(MyCode.Fv, 3), " ACI 318-11")
                    MyXML.Add_SimpleEqual("Concrete strain at failure " & GREEK_Epsilon, "c", "0.003", " ACI 318-11")
                End If

                MyXML.MyRow.Add("<row><c><x v='" + lstr(6152) & kt & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' eRu = " & MyCode.eTension & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" + lstr(6109) + "'/></c></row>") 'Column Dimensions
            End If
            If Is_part_of_frame = True Then
                ' Node_index1 and Node_index2 index straight into the global Joints array, so both
                ' must be valid joint indices for a frame member.
                MyXML.MyRow.Add("<row><c><x v='" + lstr(6443) + MOD_ConcreteSections.Joints(MyCe.Node_index1).Name + lstr(6422) + MOD_ConcreteSections.Joints(MyCe.Node_index2).Name + "'/></c></row>")
            End If
            MyXML.MyRow.Add("<row><c><x v='" + lstr(6211) + "L = " & MyCe.L & " " + MyI.UnitL + "'/></c></row>") 'L = 
            ' Dimensions are printed only for custom rectangular and circular sections; any other
            ' section type prints no dimension row.
            Select Case MyCe.Sections(0).Type
                Case ConcreteSection.EN_Section_Type.ReCUSTOM
                    MyXML.MyRow.Add("<row><c><x v='" + lstr(6212) + "b = " & MyCe.Sections(0).Bf & " " + MyI.UnitL + " , h = " & MyCe.Sections(0).H & " " + MyI.UnitL + "'/></c></row>") 'b = , h =
                Case ConcreteSection.EN_Section_Type.ReCIRCULAR
                    MyXML.MyRow.Add("<row><c><x v='" + lstr(6213) + "D = " & MyCe.Sections(0).H & " " + MyI.UnitL + "'/></c></row>") '	D = 
            End Select
            MyXML.MyRow.Add("<row><c><x v='" + lstr(6214) + "'/></c></row>") 'Internal Forces and Moments

            ' The top row prints Load_Max(1) and the next row prints Load_Max(0), matching the
            ' top/bottom load indices used in Calculate_Column_longitudinal_As_req. Myy is
            ' labelled M_y and Mxx M_z, while Vyy is labelled V_y and Vxx V_z.
            MyXML.MyRow.Add("<row><c><x v='" + lstr(6215) + "M'/><s v='y'/><x v=' = " & MyCe.Load_Max(1).Myy & " " + MyI.UnitM + " , M'/><s v='z'/><x v=' = " & MyCe.Load_Max(1).Mxx & " " + MyI.UnitM + " , V'/><s v='y'/><x v=' = " & MyCe.Load_Max(1).Vyy & " " + MyI.UnitF + " , V'/><s v='z'/><x v=' = " & MyCe.Load_Max(1).Vxx & " " + MyI.UnitF + " , N = " & MyCe.Load_Max(1).N & " " + MyI.UnitF + "'/></c></row>") 'Mb = , Mt = , V = , N =
            MyXML.MyRow.Add("<row><c><x v='" + lstr(6216) + "M'/><s v='y'/><x v=' = " & MyCe.Load_Max(0).Myy & " " + MyI.UnitM + " , M'/><s v='z'/><x v=' = " & MyCe.Load_Max(0).Mxx & " " + MyI.UnitM + " , V'/><s v='y'/><x v=' = " & MyCe.Load_Max(0).Vyy & " " + MyI.UnitF + " , V'/><s v='z'/><x v=' = " & MyCe.Load_Max(0).Vxx & " " + MyI.UnitF + " , N = " & MyCe.Load_Max(0).N & " " + MyI.UnitF + "'/></c></row>") 'Mb = , Mt = , V = , N =


            If MyCode.IsEC2 Then
                MyXML.MyRow.Add("<row><c><x v=' fck = " & MyCe.Sections(0).Fc & " MPa'/></c></row>")
                ' The material values always come from Sections(0); the top section's own Fc and
                ' Fy are not printed separately.
                Return_Fcd_with_string(MyCe, 0, MyCode.gConc, MyCode.acc, kt, MyXML)
                MyXML.MyRow.Add("<row><c><x v=' fyk = " & MyCe.Sections(0).Fy & " MPa'/></c></row>")
                Return_Fyd_with_string(MyCode, MyCe, 0, MyCode.gSteel, MyXML, MyI)
            End If
            If MyCode.IsACI Then
                ' Under ACI the strengths are printed rounded to MyI.RoundF decimals in MyI.UnitFy
                ' units.
                MyXML.Add_SimpleEqual("f", "c", System.Math.Round(MyCe.Sections(0).Fc, MyI.RoundF), MyI.UnitFy)
                MyXML.Add_SimpleEqual("f", "y", System.Math.Round(MyCe.Sections(0).Fy, MyI.RoundF), MyI.UnitFy)
            End If
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>") 'Empty Line

            If Is_part_of_frame = False Then
                MyXML.MyRow.Add("<row><c><x v='" + lstr(6120) + "'/></c></row>") 'Reinforcement Calculation
            End If
        End Sub

        Public Sub Calc_As_col_req(ByRef MyCE As ConcreteSection, ByRef As_req As Double, ByRef tempS As String, ByRef myI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef Resulted As Boolean,
                                    ByRef MyXML As MyXML_Result, ByRef Ned As Double, ByRef Mey As Double, ByRef Mez As Double, ByRef Column_Reinf_Type As Integer,
                                    ByRef IgnoreMinReinforcement As Boolean)

            ' As_col_min stays at its default of 0 unless one of the minimum branches below
            ' assigns it, and a value of 0 means no lower floor is applied.
            Dim As_col_min, As_col_max, As_col_req2 As Double
            Dim kt As Double
            kt = Return_kt(myI, MyCode)
            Dim fcd As Double
            fcd = Return_Fcd(MyCE, MyCode.gConc, MyCode.acc, kt)
            Dim b_cl, h_cl As Double
            ' For a circular section the half-dimension H/2 is used for both sides, so D = 600
            ' gives b_cl = h_cl = 300. A rectangular section uses the web width Tw and the height
            ' H.
            If MyCE.Type = ConcreteSection.EN_Section_Type.ReCIRCULAR Then
                b_cl = MyCE.H / 2
                h_cl = MyCE.H / 2
            Else
                b_cl = MyCE.Tw
                h_cl = MyCE.H
            End If
            Dim D, Bst As Double
            D = Return_D(MyCE)
            Bst = Return_B_st(MyCE)
            Dim fyd As Double
            fyd = Return_Fyd(MyCode, MyCE, MyCode.gSteel, myI)
            Dim fck, fyk As Double
            fck = MyCE.Fc
            fyk = MyCE.Fy
            Dim d_div_h As Double
            ' The depth ratio and the normalised axial force are needed as inputs to the chart
            ' lookup below, so they are computed before the moments.
            d_div_h = Return_d_div_h(MyCE, h_cl, tempS, Version_Show_Equations, MyXML)

            Dim v_col As Double
            v_col = Return_v_col(MyCE, Ned, b_cl, h_cl, fcd, tempS, Version_Show_Equations, MyXML, myI)

            ' These extra moment steps run only for circular sections, before the normalised
            ' moments are worked out.
            If MyCE.Type = ConcreteSection.EN_Section_Type.ReCIRCULAR Then
                Return_Comp_Moment(Mey, Mez, myI, MyXML)
                Return_mm_circ_col(Mey, b_cl, h_cl, fcd, tempS, MyXML, myI)
            End If

            Dim mmy_col, mmz_col As Double
            mmy_col = Return_mmy_col(MyCE, Mey, b_cl, h_cl, fcd, tempS, Version_Show_Equations, MyXML, myI)
            mmz_col = Return_mmz_col(MyCE, Mez, b_cl, h_cl, fcd, tempS, Version_Show_Equations, MyXML, myI)

            Dim omega_p As Double
            ' The normalised axial force is passed with its sign flipped. If no omega can be read
            ' from the charts, Resulted is set to False and the sub returns with As_req unchanged.
            If Return_Graph_Omega(MyCE, Column_Reinf_Type, mmy_col, mmz_col, -v_col, d_div_h, omega_p, tempS) = False Then
                MyXML.Add_SimpleText("Required omega could not be determined.")
                Resulted = False
                Exit Sub
            End If
            MyXML.Add_SimpleEqual("Required omega", "", System.Math.Round(omega_p, 5), " from charts.")
            Dim reduction_multiplier As Double
            ' The multiplier depends on both the chart omega and v_col and scales the steel area
            ' that Return_As_Rot_Req works out.
            reduction_multiplier = Return_reduction_multiplier(omega_p, v_col, MyCode)
            As_col_req2 = Return_As_Rot_Req(MyCE, omega_p, b_cl, h_cl, fcd, fyd, tempS, myI, reduction_multiplier, MyXML)

            ' Normally the code minimum applies. With IgnoreMinReinforcement set, the minimum is
            ' replaced by 1.333 × the calculated area, and only when the calculated area falls
            ' below the code minimum. For example, a calculated area of 900 against a code minimum
            ' of 1200 gives 1199.7. Otherwise As_col_min stays 0 and no floor applies.
            If IgnoreMinReinforcement = False Then
                As_col_min = Return_As_col_min(MyCE, b_cl, h_cl, fyd, Ned, tempS, myI, MyXML, MyCode)
            Else
                Dim As_col_min_less As Double
                As_col_min_less = Return_As_col_min(MyCE, b_cl, h_cl, fyd, Ned, tempS, myI, MyXML, MyCode)
                If As_col_req2 < As_col_min_less Then
                    As_col_min = As_col_req2 * 1.333
                    MyXML.Add_SimpleText("Min area set to 1.33 As_calc")
                End If
            End If

            ' The maximum is always enforced, even when the minimum is relaxed.
            As_col_max = Return_As_col_max(MyCE, b_cl, h_cl, tempS, myI, MyXML, MyCode)
            As_req = As_col_req2

            ' The minimum is applied first and the maximum last, so if the minimum exceeds the
            ' maximum the result ends up at the maximum. For example, required 500, minimum 800
            ' and maximum 700 gives As_req = 800, then 700.
            If As_req < As_col_min Then
                As_req = As_col_min
                MyXML.Add_SimpleText("Required col. reinforcement is smaller than min. Min. req. steel placed.")
            End If
            If As_req > As_col_max Then
                As_req = As_col_max
                MyXML.Add_SimpleText("Required col. reinforcement is greater than max. Max. permitted steel placed.")
            End If

            ' The value is rounded to 3 decimals for both the log line and the report row; the
            ' stored As_req keeps full precision.
            tempS = tempS + "The required Reinforcement is As_req = " & System.Math.Round(As_req, 3) & " " + myI.UnitA + ControlChars.NewLine
            Dim resTT As String
            ' The report row and the text log both use myI.UnitA.
            resTT = "<row><c><x v='" + lstr(6217) + "A'/><s v='s,req'/><x v=' = " & System.Math.Round(As_req, 3) & " " + myI.UnitA + "'/></c></row>"
            MyXML.MyRow.Add(resTT)
            ' Resulted is True only on this path, after As_req has been clamped and reported.
            Resulted = True
        End Sub

        Public Sub Calculate_Column_Provided_As(ByRef MyCe As ConcreteElement, ByRef As_req_Start As Double, ByRef As_req_End As Double,
                                                ByRef tempS As String, ByRef myI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result)

            Dim TotalBars As Integer
            Dim As_available As Double
            Dim rebar_name As String
            Dim ressT As String

            Dim As_req_MAX As Double
            'Calculate the max of the start and end 
            As_req_MAX = Max(MyCe.As_required_start, MyCe.As_required_End)
            'Create rebars based on the As needed for both start and end of the beam.
            MyCe.SetBarsFromAutoDesign(True, As_req_MAX, MyCe.Sections(0), Me, myI)
            MyCe.SetBarsFromAutoDesign(True, As_req_MAX, MyCe.Sections(1), Me, myI)

            ' The count, area and bar name reported all come from Sections(0) and its first bar
            ' group RStop(0).
            TotalBars = MyCe.Sections(0).ReturnNumberOfBars
            As_available = MyCe.Sections(0).ReturnTotalLongBarArea
            ' Rounding to 3 decimals is for display only and matches the precision of the
            ' required-area rows.
            As_available = Math.Round(As_available, 3)
            rebar_name = MyCe.Sections(0).RStop(0).R.Name

            tempS = tempS + "Provided tensile reinforcement: " & TotalBars & rebar_name + " ( " & As_available & " " + myI.UnitA + " )" + ControlChars.NewLine
            ressT = "<row><c><x v='" + lstr(6149) & TotalBars & rebar_name + " ( " & As_available & " " + myI.UnitA + " )'/></c></row>"

            MyXML.MyRow.Add(ressT)
        End Sub

        Public Sub Calculate_Column_longitudinal_As_req(ByRef MyCE As ConcreteElement, ByRef Calcs_Resulted As Boolean, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode, ByRef MyI As ProjectInformation)
            Create_input_data_string_for_Single_Column(MyCE, MyI, False, MyXML, MyCode)
            ' Assignment with = clears any earlier top-section log before the new run; the bottom
            ' log is reset the same way further down.
            Calc_progress_S_Column_top = "***************************************" & ControlChars.NewLine
            Calc_progress_S_Column_top += "Longitudinal Reinforcement Calculations" & ControlChars.NewLine
            Calc_progress_S_Column_top += "***************************************" & ControlChars.NewLine
            Calc_progress_S_Column_top += " " & ControlChars.NewLine
            Calc_progress_S_Column_top += "Top Column Calculations" & ControlChars.NewLine
            Calc_progress_S_Column_top += "-----------------------" & ControlChars.NewLine
            Calc_progress_S_Column_top += " " & ControlChars.NewLine
            MyXML.MyRow.Add("<row><c><x v='" + lstr(6218) + "'/></c></row>")

            MyXML.MyRow.Add("<row><c><x v='*************************************************'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")

            MyXML.MyRow.Add("<row><c><x v='" + lstr(6219) + "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='---------------------------------'/></c></row>")

            'Top Section
            Dim Ned, Mey, Mez As Double
            ' Index 1 selects the top-end forces, matching Sections(1), and the top result is
            ' written into As_required_start.
            Ned = Return_Ned(MyCE, 1)
            Mey = Return_MedY(MyCE, 1)
            Mez = Return_MedZ(MyCE, 1)

            ' The top is Sections(1) with load index 1, and its result is stored in
            ' As_required_start. After both calls Calcs_Resulted reflects both sections.
            Dim Top_Resulted As Boolean
            ' The final argument False means the code minimum reinforcement is never relaxed in
            ' this design path.
            Calc_As_col_req(MyCE.Sections(1), MyCE.As_required_start, Calc_progress_S_Column_top, MyI, MyCode, Top_Resulted, MyXML, Ned, Mey, Mez, MyCE.Column_Reinf_Type, False)
            Calc_progress_S_Column_bot = " " & ControlChars.NewLine
            Calc_progress_S_Column_bot += "Bottom Column Calculations" & ControlChars.NewLine
            Calc_progress_S_Column_bot += "--------------------------" & ControlChars.NewLine
            Calc_progress_S_Column_bot += " " & ControlChars.NewLine
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            'Bot Section
            MyXML.MyRow.Add("<row><c><x v='" + lstr(6220) + "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='---------------------------------'/></c></row>")

            Dim Ned2, Mey2, Mez2 As Double
            ' Index 0 selects the bottom-end forces for Sections(0), and the bottom result is
            ' written into As_required_End.
            Ned2 = Return_Ned(MyCE, 0)
            Mey2 = Return_MedY(MyCE, 0)
            Mez2 = Return_MedZ(MyCE, 0)
            Calc_As_col_req(MyCE.Sections(0), MyCE.As_required_End, Calc_progress_S_Column_bot, MyI, MyCode, Calcs_Resulted, MyXML, Ned2, Mey2, Mez2, MyCE.Column_Reinf_Type, False)
            Calcs_Resulted = Calcs_Resulted And Top_Resulted

            Dim As_req_MAX As Double
            'Calculate the max of the start and end 
            As_req_MAX = Math.Max(MyCE.As_required_start, MyCE.As_required_End)
            'Create rebars based on the As needed for both start and end of the beam.
            MyCE.SetBarsFromAutoDesign(True, As_req_MAX, MyCE.Sections(0), Me, MyI)
            MyCE.SetBarsFromAutoDesign(True, As_req_MAX, MyCE.Sections(1), Me, MyI)
            ' The provided-bar line is appended to the bottom-section log, since that string is
            ' the one passed here.
            Calculate_Column_Provided_As(MyCE, MyCE.As_required_start, MyCE.As_required_End, Calc_progress_S_Column_bot, MyI, MyCode, MyXML)

            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
        End Sub

        Public Sub Find_maximum_minimum_Rebar_diameter_Columns(ByRef MyCE As ConcreteElement)
            Dim check_diam As Double
            ' Resetting the diameter to 0 lets the first bar group with any positive diameter
            ' become the largest.
            MyCE.RmaxTOP.D = 0.0#
            MyCE.RmaxBOT.D = 0.0#
            Dim t As Integer
            ' Only sections 0 and 1 and only the first bar group of each are compared when picking
            ' the largest diameter.
            For t = 0 To 1
                If MyCE.Sections(t).RStop(0).R.D > MyCE.RmaxTOP.D Then
                    MyCE.RmaxTOP = MyCE.Sections(t).RStop(0).R
                End If
            Next t

            check_diam = MyCE.RmaxTOP.D
            Dim check_diam_min_less As Double
            ' Rmin is looked up from a diameter 0.2 smaller than the largest one found; for
            ' example, a largest diameter of 16 gives a lookup at 15.8.
            check_diam_min_less = check_diam - 0.2
            MyCE.Rmax = MOD_Concrete.RebarFromDiameter(MOD_3D_Project.Rebars(), check_diam)
            MyCE.Rmin = MOD_Concrete.RebarFromDiameter(MOD_3D_Project.Rebars(), check_diam_min_less)

        End Sub

        ''' <summary>
        ''' Rmin must already be set by Find_maximum_minimum_Rebar_diameter_Columns. Every bar group
        ''' in every section whose diameter is below Rmin.D is replaced by Rmin, and larger groups
        ''' are left unchanged.
        ''' </summary>
        Public Sub Recheck_All_Sections_And_Pass_Minimum_Diameter_if_less_than_Minimum_Columns(ByRef MyCE As ConcreteElement)
            ''for column
            Dim j, jr As Integer
            For j = 0 To MyCE.Sections.GetUpperBound(0)
                For jr = 0 To MyCE.Sections(j).RStop.GetUpperBound(0)
                    If MyCE.Sections(j).RStop(jr).R.D < MyCE.Rmin.D Then
                        MyCE.Sections(j).RStop(jr).R = MyCE.Rmin
                    End If
                Next jr
            Next j
        End Sub


        ''For Columns
        Public Sub Calculate_Shear_Reinforcement_for_Column_Section(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode, ByRef MyI As ProjectInformation,
                                                            ByRef SectionIsAdequateForShearB As Boolean, ByRef VE2 As Double, ByRef VE1 As Double, ByRef Naxial As Double, ByRef ElementType As Integer,
                                                            ByRef Mu As Double)

            ' ACI and CSA both use the beam routine with its column flag set to True. The design
            ' shear passed is the larger absolute end shear, so VE2 = -120 and VE1 = 80 give 120.
            ' Exit Sub prevents the EC2 branch from also running.
            If MyCode.IsACI Or MyCode.IsCSA Then
                Calculate_Shear_Reinforcement_for_Beam_Section_ACI(MyCE, TempS, MyI, MyCode, SectionIsAdequateForShearB, MyXML, True, VE2, VE1, Naxial, Mu, Math.Max(Math.Abs(VE2), Math.Abs(VE1)))
                Exit Sub
            End If

            ' If the active code is none of ACI, CSA or EC2, no shear check runs and the report
            ' gets no shear rows.
            If MyCode.IsEC2 Then
                Calculate_Shear_Reinforcement_for_Column_Section_EC2(MyCE, TempS, MyI, MyCode, MyXML, VE2, VE1, Naxial, ElementType)
            End If

        End Sub

    End Class

End Module
