' Sizes the stirrup spacing of every reinforced concrete column under seismic rules and then lays
' the stirrups out along the column. The entry point hands each column to the per-column routine.
' That routine combines several checks: the clear height, the critical length, the capacity shear,
' a confinement spacing from a quadratic, a strength spacing and code maxima. It keeps the
' smallest spacing, writes it into sections 0 and 1, then sets the drawing offsets and fills the
' stirrup position table, in that order. Module-level settings such as Ductility,
' Version_Show_Equations, Joints and q_behavior steer the branches, and report rows are appended
' to MyXML.MyRow as it goes.
Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver


        ''' <summary>
        ''' Treats the shear diagram as a straight line from +|Vclose| at the near end to −|Vfar| at
        ''' the far end over Lclear. Because (1 + VRatio) / VRatio equals (|Vclose| + |Vfar|) /
        ''' |Vclose|, the result reduces to |Vclose| − Lcrit·(|Vclose| + |Vfar|) / Lclear, the
        ''' diagram value at distance Lcrit.
        ''' </summary>
        Public Function Return_V_in_Lcrit_distance_from_shear_diagram(ByRef Vclose As Double, ByRef Vfar As Double, ByRef Lcrit As Double, ByRef Lclear As Double) As Double
            Dim VRatio As Double

            ' This assumes Vfar is nonzero. For example, Vclose = 10, Vfar = 5, Lcrit = 0.5 and
            ' Lclear = 3 give a ratio of 2 and a result of 10 − 10·0.5·3 / (2·3) = 7.5.
            VRatio = Math.Abs(Vclose) / Math.Abs(Vfar)

            Return Math.Abs(Vclose) - Math.Abs(Vclose) * Lcrit * (1 + VRatio) / (VRatio * Lclear)
        End Function

        ''' <summary>
        ''' Spacing at which one stirrup set of area Asw delivers the required ratio preq over width
        ''' b when inclined at angle a. For example, Asw = 1, preq = 0.005, b = 30 and a = 90 give 1
        ''' / 0.15 ≈ 6.67.
        ''' </summary>
        Public Function Return_sw_calc_EC8(ByRef Asw As Double,
                                           ByRef preq As Double,
                                           ByRef b As Double,
                                           ByRef a As Double) As Double
            'Asw -> Aswkatakoryfhs mias katakoryfhs
            'preq-> apaitoumenh katakoryfh
            'b->platos katakoryfhs
            'a->gwnia katakoryfhs se moires
            Dim aRad As Double
            ' The angle arrives in degrees and Math.Sin needs radians, so 90 becomes π/2 and sin
            ' gives 1 for vertical stirrups.
            aRad = a * Math.PI / 180

            Return Asw / (preq * b * Math.Sin(aRad)) 'm

        End Function

        ''' <summary>
        ''' Required shear reinforcement ratio |V| / (0.9·b·d·fywd·ConvFY), where 0.9·d is the
        ''' internal lever arm and ConvFY brings the strength into the force unit of V. For example,
        ''' V = 100, b = 0.3, d = 0.5, fywd = 400 and ConvFY = 1 give 100 / 54 ≈ 1.85.
        ''' </summary>
        Public Function Return_pw_req_beam_EC8(ByRef V_design As Double,
                                               ByRef MyBeam As ConcreteElement,
                                               ByRef b As Double,
                                               ByRef d As Double,
                                               ByRef fywd As Double,
                                               ByRef MyCode As ConcreteCode,
                                               ByRef MyXML As MyXML_Result,
                                               ByRef MyGeneralInfo As ProjectInformation) As Double
            Dim RES As Double
            Dim Cline As String

            'RES= poso tou shear opliismou pou apaitatai symfwna me ton kanonismo
            RES = Math.Abs(V_design) / (0.9 * b * d * fywd * MyGeneralInfo.ConvFY)

            ' The equation row is only appended when equations are shown, and the returned value
            ' does not depend on it.
            If Version_Show_Equations = True Then
                Cline = "<row><c><x v='p'/><s v='w,req'/><x v=' = '/></c><f v='0'>" &
                "<n><x v='V'/></n><d><x v='b'/><s v='w'/><x v=' · d · f'/><s v='ywd'/><x v=' = '/></d>" &
                "</f><c><x v=' = " & Math.Round(RES, 3) & "'/></c></row>"
                MyXML.MyRow.Add(Cline)
            End If
            '----------------------
            Return RES

        End Function

        ''' <summary>
        ''' Capacity-design shear for a beam: the end moment resistances, each reduced where the
        ''' column is weaker than the beams, summed over the clear span and scaled by GRD, plus
        ''' V_eq. V_cap is also written back to the caller. For example, column 150 against beam sum
        ''' 200 gives 0.75 on the left, and 300 against 200 caps at 1 on the right. Then GRD = 1.1,
        ''' beam moments 100 and 120, L_clear = 5 and V_eq = 20 give 1.1·195/5 + 20 = 62.9.
        ''' </summary>
        Public Function Return_Shear_Capacity_Design_V_for_beam_EC8(ByRef MyBeam As ConcreteElement,
                                                                    ByRef L_clear As Double,
                                                                    ByRef V_cap As Double,
                                                                    ByRef V_norm As Double,
                                                                    ByRef V_eq As Double,
                                                                    ByRef MRD_beam_Left As Double,
                                                                    ByRef MRD_beam_Right As Double,
                                                                    ByRef Sum_MRD_beam_Left As Double,
                                                                    ByRef Sum_MRD_beam_Right As Double,
                                                                    ByRef MRD_Col_Left As Double,
                                                                    ByRef MRD_Col_Right As Double,
                                                                    ByRef MyCode As ConcreteCode,
                                                                    ByRef GRD As Double) As Double

            Dim ALeft As Double, ARight As Double, RES As Double

            ' Min with 1 keeps the factor from raising the beam moment. A zero beam sum with a
            ' positive column moment yields +Infinity in Double arithmetic, which the Min also
            ' caps at 1.
            ALeft = Math.Min(1, MRD_Col_Left / Sum_MRD_beam_Left)
            ARight = Math.Min(1, MRD_Col_Right / Sum_MRD_beam_Right)

            V_cap = GRD * (ALeft * MRD_beam_Left + ARight * MRD_beam_Right) / L_clear + V_eq
            ' The design value is whichever magnitude is larger, the capacity shear or the
            ' analysis shear V_norm.
            RES = Math.Max(Math.Abs(V_cap), Math.Abs(V_norm))

            Return RES
        End Function


        Public Sub Calculate_shear_reinf_for_ALL_columns_EC8(ByRef MyCols() As ConcreteElement,
                                                             ByRef MyBeams() As ConcreteElement,
                                                             ByRef Calcs_resulted As Boolean,
                                                             ByRef MyCode As ConcreteCode,
                                                             ByRef OptUseFrameRes As Boolean,
                                                             ByRef MyXML As MyXML_Result,
                                                             ByRef MCONC() As StructuralMaterial,
                                                             ByRef MREB() As StructuralMaterial,
                                                             ByRef MyGeneralInfo As ProjectInformation,
                                                             ByRef P3 As Project3D_Deep)

            Dim i As Integer
            Dim GI As ProjectInformation
            GI = MyGeneralInfo
            ' With no column array nothing is computed. Otherwise each column index from 0 to the
            ' upper bound is sized in turn.
            If MyCols IsNot Nothing Then
                For i = 0 To MyCols.GetUpperBound(0)

                    ' MyGeneralInfo is passed twice, once as MyI through the local GI and once
                    ' under its own name, so both parameters of the callee refer to the same
                    ' project information.
                    Calculate_Shear_Reinforcement_for_One_Column_EC8(MyCols, i, MyBeams, Calcs_resulted, MyCode, GI, OptUseFrameRes, MyXML, MCONC, MREB, MyGeneralInfo, P3)

                Next
            End If


        End Sub

        ''' <summary>
        ''' Clear height of a column: its length minus the deepest beam framing into its top node
        ''' (Node_index2). Beams are found by matching the joint's Beam_indexes against each beam's
        ''' Member_Index in the shared Joints array. For example, L = 3.0 with beams 0.5 and 0.6
        ''' deep and ConvDX = 1 gives 2.4.
        ''' </summary>
        Public Function Return_Hclear(ByRef MyCol As ConcreteElement,
                                     ByRef Mybeams() As ConcreteElement,
                                     ByRef MyGeneralInfo As ProjectInformation) As Double

            Dim i As Integer, hi As Integer, CounterBeams As Integer
            Dim Max_h_Beams() As Double, Max_H, H As Double
            Dim JointBeams As Integer, Counter As Integer
            Max_H = 0
            CounterBeams = -1
            JointBeams = -1
            hi = Mybeams.GetUpperBound(0)
            ' JointBeams stays −1 when the top joint lists no beams, which sends control to the
            ' branch that returns the full length.
            If Joints(MyCol.Node_index2).Beam_indexes IsNot Nothing Then JointBeams = Joints(MyCol.Node_index2).Beam_indexes.GetUpperBound(0)

            If JointBeams > -1 Then
                For i = 0 To hi
                    For Counter = 0 To JointBeams
                        ' Every beam is checked against every joint entry, so a beam matched by
                        ' more than one entry adds its height more than once. Only the maximum is
                        ' used afterwards, so duplicates do not change the result.
                        If Joints(MyCol.Node_index2).Beam_indexes(Counter).index = Mybeams(i).Member_Index Then

                            CounterBeams = CounterBeams + 1
                            ReDim Preserve Max_h_Beams(CounterBeams)
                            Max_h_Beams(CounterBeams) = Mybeams(i).Sections(0).H
                        End If

                    Next
                Next

                ' Max_H starts at 0, so if the joint lists beams but none appear in Mybeams,
                ' nothing is subtracted.
                For hi = 0 To CounterBeams
                    Max_H = Math.Max(Max_H, Max_h_Beams(hi))
                Next

                ' Beam depth is in section units and is scaled by ConvDX into the unit of the
                ' column length before subtraction.
                H = MyCol.L - Max_H * MyGeneralInfo.ConvDX

            Else
                H = MyCol.L
            End If

            Return H
        End Function

        ''' <summary>
        ''' Sizes the stirrups of one column. The limiting spacing is the smallest of three: a
        ''' confinement spacing from a quadratic, a strength spacing from the design shear, and code
        ''' maxima. The result goes into Sh and Sh_crit of sections 0 and 1, then the bar drawing
        ''' lengths and stirrup positions are built from it. If the quadratic gives no positive
        ''' root, everything from the spacing step onward is skipped and the column keeps its
        ''' previous spacings and positions.
        ''' </summary>
        Public Sub Calculate_Shear_Reinforcement_for_One_Column_EC8(ByRef MyCols() As ConcreteElement,
                                                                    ByRef Column_Index As Integer,
                                                                    ByRef MyBeams() As ConcreteElement,
                                                                    ByRef calcs_resulted As Boolean,
                                                                    ByRef MyCode As ConcreteCode,
                                                                    ByRef MyI As ProjectInformation,
                                                                    ByRef OptUseFrameRes As Boolean,
                                                                    ByRef MyXML As MyXML_Result,
                                                                    ByRef MCONC() As StructuralMaterial,
                                                                    ByRef MREB() As StructuralMaterial,
                                                                    ByRef MyGeneralInfo As ProjectInformation,
                                                                    ByRef P3 As Project3D_Deep)

            Dim Lclear As Double
            Dim b0 As Double, h0 As Double
            Dim Asw As Double, fcd As Double, fywd As Double, fyd As Double
            Dim V_norm As Double, V_eq As Double
            Dim V_cap_x, V_cap_y, Vshx As Double
            Dim GRD As Double
            Dim topos_ideiothtas_plastikhs_arthrwshs As Boolean
            Dim mf, vd, esyd, a_w_req_start As Double
            Dim Parameter_A1, temp_A2_parameter_Shear, Aswd, Lwd, Lwd_sum, TC As Double
            Dim TB, TD, AG As Double
            Dim Slength_dia, Smax_start, Smax_End As Double
            Dim pw As Double
            Dim dummy As String
            Dim Sstart, S_end As Double
            Dim Ltot_temp_crit, Luprightbar, Lstandartbar As Double
            Dim temp As Double, Z As Double

            V_cap_y = 0
            V_cap_x = 0


            With MyCols(Column_Index)
                Z = Return_Z(MyCols(Column_Index), 0, dummy, MyI, MyXML)

                ' GRD is 1.1 for Ductility 0 or 1 and 1.3 for 2. Any other value leaves it at 0,
                ' which zeroes the moment part of the capacity shear.
                Select Case Ductility
                    Case 0, 1
                        'ductility=0
                        GRD = 1.1
                    Case 2
                        'ductility=1
                        GRD = 1.3
                End Select

                Asw = Return_Asw(MyCols(Column_Index).Sections(0), dummy, MyI, MyXML)
                fcd = Return_Fcd(MyCols(Column_Index).Sections(0).Fc, MyCode.gConc, MyCode.acc, MyCode.kt)
                fywd = Return_Fyd(MyCode, MyCols(Column_Index).Sections(0).Fy, MyCode.gSteel, MyI)
                ' fywd and fyd come from identical calls, so stirrup and longitudinal steel share
                ' one design strength here.
                fyd = Return_Fyd(MyCode, MyCols(Column_Index).Sections(0).Fy, MyCode.gSteel, MyI)

                ' Lclear must come before the critical length, since Hclear/5 is one of the bounds
                ' in Return_Column_Lctit_EC8.
                Lclear = Return_Hclear(MyCols(Column_Index), MyBeams, MyGeneralInfo)

                'Shear capacity estimation and candidate plastic hinge zones.

                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6431) & MyCols(Column_Index).Name_Elem & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='-------------------------------'/></c></row>")

                MyCols(Column_Index).Lcrit_Start = Return_Column_Lctit_EC8(MyCols(Column_Index), Lclear, MyGeneralInfo)
                ' Both column ends get the same critical length, and the stirrup layout later
                ' assumes this by using Lcrit_Start at both ends.
                MyCols(Column_Index).Lcrit_End = MyCols(Column_Index).Lcrit_Start

                ' A type 4 (circular) section uses half its H for both dimensions, so later
                ' b0·h0·π is the circle's area. For rectangles, a rotation that rounds to zero at
                ' 4 decimals keeps Tw as width and H as depth, and any other rotation swaps them.
                If MyCols(Column_Index).Sections(0).Type = 4 Then
                    'Circular column
                    b0 = MyCols(Column_Index).Sections(0).H / 2
                    h0 = b0
                Else
                    If Math.Round(MyCols(Column_Index).Rotation, 4) = 0 Then
                        b0 = MyCols(Column_Index).Sections(0).Tw
                        h0 = MyCols(Column_Index).Sections(0).H
                    Else
                        b0 = MyCols(Column_Index).Sections(0).H
                        h0 = MyCols(Column_Index).Sections(0).Tw
                    End If
                End If

                If Version_Show_Equations = True Then
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6432) & "'/></c></row>")
                    '-----------------
                End If

                ' Fills V_cap_x and V_cap_y by reference. Both were reset to 0 above, so a callee
                ' that leaves one untouched still gives a defined value.
                Column_Shear_Capacity_Design(MyCols, MyBeams, Column_Index, V_cap_x, V_cap_y, Lclear, GRD, MyCode, OptUseFrameRes, MCONC, MREB, MyGeneralInfo, P3)

                If Version_Show_Equations = True Then
                    MyXML.MyRow.Add("<row><c><x v='V'/><s v='cap,X'/><x v=' =" & Math.Round(V_cap_x, 3) & " " & MyGeneralInfo.UnitF & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='V'/><s v='cap,Y'/><x v=' =" & Math.Round(V_cap_y, 3) & " " & MyGeneralInfo.UnitF & "'/></c></row>")
                End If
                ' Each design shear is the larger magnitude of capacity shear and envelope load,
                ' so neither can fall below the analysis shear Vxx or Vyy.
                V_norm = Math.Max(Math.Abs(V_cap_x), Math.Abs(.Load_Max(0).Vxx))
                V_eq = Math.Max(Math.Abs(V_cap_y), Math.Abs(.Load_Max(0).Vyy))

                ' For Ductility 0 or 1 the flag is true only when the top node index is 0 or 1.
                ' For Ductility 2 both branches set it true. The flag is only written to the
                ' report and does not affect any spacing.
                Select Case Ductility
                    Case 0, 1
                        'ductility=0
                        If .Node_index2 = 0 Or .Node_index2 = 1 Then
                            topos_ideiothtas_plastikhs_arthrwshs = True
                        Else
                            topos_ideiothtas_plastikhs_arthrwshs = False
                        End If

                    Case 2
                        'ductility=1
                        If .Node_index2 = 0 Or .Node_index2 = 1 Then
                            topos_ideiothtas_plastikhs_arthrwshs = True
                        Else
                            topos_ideiothtas_plastikhs_arthrwshs = True
                        End If


                End Select

                If Version_Show_Equations = True Then
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6437) & topos_ideiothtas_plastikhs_arthrwshs & "'/></c></row>")
                End If

                ' TC from the spectrum feeds mf. TB, TD and AG are filled but not used further in
                ' this routine.
                Calculate_TB_TC_TD_S_Spectrum_parameters(SoilClass, SpectrumType, TB, TC, AG, TD)
                mf = Return_mf_EC8(TC)
                ' vd uses the design axial force over the section area and fcd. esyd uses the same
                ' fywd as the stirrups over the section's elastic modulus.
                vd = Return_vd_col_EC8(MyCols(Column_Index), h0, b0, fcd, MyGeneralInfo)
                esyd = Return_esyd_EC8(fywd, MyCols(Column_Index).Sections(0).E)

                ' Aswd is the depth inside the stirrups, measured from h0 with the bottom bar
                ' cover. Lwd is the width inside the stirrups, measured from b0 with the left bar
                ' cover. Both feed the confinement terms below.
                Aswd = Return_Section_Length_in_stirrups(MyCols(Column_Index), h0, MyCols(Column_Index).Sections(0).RSbot(0).C, MyCols(Column_Index).Sections(0).Rv.D, MyCols(Column_Index).Sections(0).N_stirrup_legs)
                Lwd = Return_Section_Length_in_stirrups(MyCols(Column_Index), b0, MyCols(Column_Index).Sections(0).RSleft(0).C, MyCols(Column_Index).Sections(0).Rv.D, MyCols(Column_Index).Sections(0).N_stirrup_legs)

                ' Argument order maps b0 to bc and Lwd to the callee's b0, so the ratio used is
                ' outer width over confined width.
                a_w_req_start = Return_a_w_required_EC8(mf, vd, esyd, b0, Lwd)

                Lwd_sum = Return_L_wd(MyCols(Column_Index).Sections(0).N_stirrup_legs, MyCols(Column_Index).Sections(0).N_stirrup_legs, Lwd, Aswd)

                ' The callee's parameters are filled positionally: Lwd_sum as its Lwd, Asw as
                ' Aswd, fywd as fyd, Lwd as b0 and Aswd as h0. Its result is therefore
                ' Lwd_sum·Asw·fywd / (Lwd·Aswd·fcd), times 1/π for circular sections.
                temp_A2_parameter_Shear = Return_temp_A2_parameter_Shear_EC8(MyCols(Column_Index), Lwd_sum, Asw, fywd, Lwd, Aswd, fcd)
                Parameter_A1 = Return_Temp_A1_parameter_shear_EC8(Lwd, Aswd, MyCols(Column_Index).Sections(0).N_stirrup_legs, MyCols(Column_Index).Sections(0).N_stirrup_legs)

                ' temp is the required confinement term divided by the product of the two shape
                ' parameters. It becomes the coefficient that ties the unknown spacing to the
                ' quadratic below.
                temp = a_w_req_start / (Parameter_A1 * temp_A2_parameter_Shear)
                Dim a1, b1, c1, x1, x2 As Double
                a1 = 1
                ' The quadratic is s² − (4·Aswd·Lwd·temp + 2·Lwd + 2·Aswd)·s + 4·Aswd·Lwd = 0 in
                ' the spacing s. Its roots multiply to 4·Aswd·Lwd, which is positive, so real
                ' roots share a sign.
                b1 = -(4 * Aswd * Lwd * temp + 2 * Lwd + 2 * Aswd)
                c1 = 4 * Aswd * Lwd
                If Mod_Math.Solve_Quadratic(x1, x2, a1, b1, c1) = True Then
                    ' The smaller positive root is taken as the confinement spacing. If no real
                    ' root exists or neither is positive, control jumps to Calculation_Skip and
                    ' nothing below is assigned.
                    If x1 > 0 And x2 > 0 Then
                        a_w_req_start = Math.Min(x1, x2)
                    ElseIf x1 > 0 And x2 <= 0 Then
                        a_w_req_start = x1
                    ElseIf x1 <= 0 And x2 > 0 Then
                        a_w_req_start = x2
                    Else
                        GoTo Calculation_Skip
                    End If
                    ' Math.Round with zero digits rounds a .5 to the nearest even whole number, so
                    ' 12.5 becomes 12.
                    a_w_req_start = Math.Round(a_w_req_start, 0)
                    ' The callee fills its Smax into Smax_start and its Smax_crit into Smax_End,
                    ' and receives Lwd and Aswd as the dimensions whose minimum it limits.
                    Calc_Smax_Column_EC8(MyCols(Column_Index), Smax_start, Smax_End, Lwd, Aswd, MyGeneralInfo)

                    ' Both maxima are printed times 10, a unit scaling for display only, and the
                    ' stored values stay unscaled.
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6433) & MyCols(Column_Index).Sections(0).Rv.Name & "/" & Smax_End * 10 & " '/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6434) & MyCols(Column_Index).Sections(0).Rv.Name & "/" & Smax_start * 10 & " '/></c></row>")

                    'upologismos pw required
                    Vshx = Math.Max(Math.Abs(V_norm), Math.Abs(V_eq))
                    ' The strength check receives the larger of the two design shears and returns
                    ' its spacing in Slength_dia. pw is overwritten here and again by Return_pw
                    ' below.
                    Calc_Req_shear_reinf_col_from_loads_EC8(MyCols(Column_Index), 0, pw, Vshx, Slength_dia, h0, b0, MyCode, Asw, MyI, fyd, dummy, MyXML)

                    ' Int truncates toward minus infinity, so 14.8 becomes 14 and the strength
                    ' spacing is never rounded up.
                    Slength_dia = Int(Slength_dia)

                    ' Sstart is limited by the general maximum and S_end by the critical-zone
                    ' maximum. For example, confinement 12, strength 15, Smax_start 25 and
                    ' Smax_End 10 give Sstart = 12 and S_end = 10.
                    Sstart = Math.Min(a_w_req_start, Slength_dia)
                    Sstart = Math.Min(Sstart, Smax_start)
                    S_end = Math.Min(a_w_req_start, Slength_dia)
                    S_end = Math.Min(S_end, Smax_End)


                    ' Sh holds the spacing outside the critical zones and Sh_crit holds it inside
                    ' them. Sections 1 and 0 get the same values because the position table reads
                    ' Sh_crit from both.
                    MyCols(Column_Index).Sections(1).Sh = Sstart
                    MyCols(Column_Index).Sections(1).Sh_crit = S_end
                    MyCols(Column_Index).Sections(0).Sh = Sstart
                    MyCols(Column_Index).Sections(0).Sh_crit = S_end

                    If Version_Show_Equations = True Then
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(6141) & MyCols(Column_Index).Sections(0).Rv.Name & "/" & MyCols(Column_Index).Sections(0).Sh_crit & " '/></c></row>")
                    End If
                    '-----------------------------
                    pw = Return_pw(MyCols(Column_Index).Sections(0), Asw, MyCols(Column_Index).Sections(0).Sh_crit, b0, Z, dummy, MyI, MyXML)

                    ' The ratio is computed and shown first for the critical spacing, then
                    ' recomputed for the general spacing, and only the second value remains in pw.
                    If Version_Show_Equations = True Then
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(6439) & Math.Round(pw * 100, 2) & " %'/></c></row>")
                    End If

                    If Version_Show_Equations = True Then
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(6142) & MyCols(Column_Index).Sections(0).Rv.Name & "/" & MyCols(Column_Index).Sections(0).Sh * 10 & " '/></c></row>")
                    End If
                    '--------------------------------------------------------------


                    pw = Return_pw(MyCols(Column_Index).Sections(0), Asw, MyCols(Column_Index).Sections(0).Sh, b0, Z, dummy, MyI, MyXML)

                    If Version_Show_Equations = True Then
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(6439) & Math.Round(pw * 100, 2) & " %'/></c></row>")
                    End If

                    'Ftiaxnw ta kainourgia Shear_Spacing kai Shear_Spacing_Critical sta sections se akeraies times
                    MyCols(Column_Index).Sections(1).Shear_Spacing = Int(MyCols(Column_Index).Sections(1).Sh)
                    ' The whole-number copies are kept alongside the unrounded Sh values that the
                    ' position table uses.
                    MyCols(Column_Index).Sections(1).Shear_Spacing_Critical = Int(MyCols(Column_Index).Sections(1).Sh_crit)

                    MyCols(Column_Index).Sections(0).Shear_Spacing = Int(MyCols(Column_Index).Sections(0).Sh)
                    MyCols(Column_Index).Sections(0).Shear_Spacing_Critical = Int(MyCols(Column_Index).Sections(0).Sh_crit)

                    ' The non-critical spacing read by the position table comes from section 1.
                    MyCols(Column_Index).ShearReinfSpacing_NotCritical = MyCols(Column_Index).Sections(1).Sh

                    '---------------------
                    Define_Reinf_Drawing_Lengths_for_Column(MyCols(Column_Index), MyBeams, MyGeneralInfo)
                    ' Define_Reinf_Drawing_Lengths_for_Column has to run first, because
                    ' Lstandartbar subtracts the offsets it sets.
                    Ltot_temp_crit = MyCols(Column_Index).L
                    Luprightbar = MyCols(Column_Index).Lcrit_Start
                    ' The middle zone is what remains after two critical zones, both offsets and
                    ' both first-bar lengths. For example, L = 3, Lcrit = 0.6, offsets 0 and 0.5
                    ' and first bars of 0.05 each give 3 − 1.2 − 0.5 − 0.1 = 1.2.
                    Lstandartbar = Ltot_temp_crit - 2 * Luprightbar - MyCols(Column_Index).L_offser_Start - MyCols(Column_Index).L_offset_End - MyCols(Column_Index).L_first_bar_End - MyCols(Column_Index).L_first_bar_Start

                    Calculate_shear_reinf_possition_table_columns(MyCols(Column_Index), Ltot_temp_crit, Luprightbar, Lstandartbar, MyGeneralInfo)

' The jump target lies inside the If, so a skipped column only misses this block and the With
' still closes normally.
Calculation_Skip:
                End If

            End With


        End Sub


        ''' <summary>
        ''' Sets how far the stirrup drawing stops short of the top joint. It finds the deepest beam
        ''' whose either node is the column's top node, then makes the end offset that depth in
        ''' length units minus the first-bar length at the end. For example, beams 0.5 and 0.6 deep,
        ''' ConvDX = 1 and a first bar of 0.05 give 0.55.
        ''' </summary>
        Public Sub Define_Reinf_Drawing_Lengths_for_Column(ByRef MyCol As ConcreteElement,
                                                           ByRef MyBeams() As ConcreteElement,
                                                           ByRef MyGeneralInfo As ProjectInformation)

            Dim i As Integer
            Dim Max_L As Double, Max_L_values() As Double, Max_L_index As Integer


            Max_L_index = -1
            ' Beams are matched here by node indexes, not through the Joints table that
            ' Return_Hclear uses.
            For i = 0 To MyBeams.GetUpperBound(0)
                If MyCol.Node_index2 = MyBeams(i).Node_index1 Or MyCol.Node_index2 = MyBeams(i).Node_index2 Then
                    Max_L_index = Max_L_index + 1
                    ReDim Preserve Max_L_values(Max_L_index)
                    Max_L_values(Max_L_index) = MyBeams(i).Sections(0).H
                End If
            Next

            ' If no beam meets the top node, Max_L keeps its default 0 and the end offset becomes
            ' minus the first-bar length.
            If Max_L_index >= 0 Then
                Max_L = Max_L_values(0)

                'stirup sto box kathws an vrei kai megalutero mhkos megisto
                For i = 0 To Max_L_index
                    If Max_L_values(i) > Max_L Then Max_L = Max_L_values(i)
                Next
            End If

            'Reinf. drawing distances from joints.
            MyCol.L_offser_Start = -0
            MyCol.L_offset_End = (Max_L * MyGeneralInfo.ConvDX) - MyCol.L_first_bar_End

        End Sub

        ''' <summary>
        ''' Builds the ordered stirrup positions along the column in three zones: the start critical
        ''' zone, the middle zone and the end critical zone. Each zone's stirrup count comes from
        ''' its length over its spacing, and the gap is then evened out so the stirrups fill the
        ''' zone exactly. Positions start at L_first_bar_Start, and each entry adds one gap to the
        ''' previous one.
        ''' </summary>
        Public Sub Calculate_shear_reinf_possition_table_columns(ByRef MyCol As ConcreteElement,
                                                                 ByRef Ltot As Double,
                                                                 ByRef Ltemp_crit As Double,
                                                                 ByRef Ltemp_rest As Double,
                                                                 ByRef MyGeneralInfo As ProjectInformation)
            Dim i As Integer, Spacing As Integer
            Dim Nstandartbars As Integer, Nbeambar_area As Integer, Nbeambar_start As Integer
            Dim Crit_zone_start_length As Double, Crit_Zone_End_length As Double, Standart_zone_length As Double
            Dim S_Crit_Start As Double, S_end As Double, S_rest As Double

            ' Spacings are stored in section units and are scaled by ConvDX into the unit of the
            ' lengths before dividing.
            S_Crit_Start = MyCol.Sections(0).Sh_crit * MyGeneralInfo.ConvDX
            ' Adding 2 to the truncated count means the start zone gets at least one gap more than
            ' the plain fit. For example, a zone over spacing of 6.4 gives 8 stirrups and 7 equal
            ' gaps of length/7.
            Nbeambar_start = Int((Ltemp_crit + MyCol.L_offser_Start) / S_Crit_Start) + 2
            If Nbeambar_start > 0 Then
                Crit_zone_start_length = (Ltemp_crit + MyCol.L_offser_Start) / (Nbeambar_start - 1)
            Else
                Crit_zone_start_length = 0
            End If

            S_end = MyCol.Sections(1).Sh_crit * MyGeneralInfo.ConvDX
            ' The end zone adds only 1 and divides by the count itself, so 6.4 there gives 7 gaps
            ' of length/7 added after the middle zone.
            Nbeambar_area = Int((Ltemp_crit + (MyCol.L_offset_End)) / S_end) + 1

            Crit_Zone_End_length = (Ltemp_crit + (MyCol.L_offset_End)) / Nbeambar_area

            ' The middle zone uses the unrounded non-critical spacing with the same plus-one rule.
            ' A 1.2 zone at spacing 0.25 gives Int(4.8)+1 = 5 gaps of 0.24.
            S_rest = MyCol.ShearReinfSpacing_NotCritical * MyGeneralInfo.ConvDX
            Nstandartbars = Int((Ltemp_rest) / S_rest) + 1
            Standart_zone_length = (Ltemp_rest) / Nstandartbars

            ' Spacing is the last index, not a gap. The array holds Nbeambar_start + Nstandartbars
            ' + Nbeambar_area entries, with one starting position followed by every zone's gaps.
            Spacing = Nbeambar_start + Nstandartbars + Nbeambar_area - 1

            ReDim MyCol.ShearReinfPosition(Spacing)
            MyCol.ShearReinfPosition(0) = MyCol.L_first_bar_Start
            For i = 1 To Nbeambar_start - 1
                MyCol.ShearReinfPosition(i) = MyCol.ShearReinfPosition(i - 1) + Crit_zone_start_length
            Next

            ' Each loop continues from the last position of the previous zone, so the order of the
            ' three loops sets the layout.
            For i = Nbeambar_start To Nbeambar_start + Nstandartbars - 1
                MyCol.ShearReinfPosition(i) = MyCol.ShearReinfPosition(i - 1) + Standart_zone_length
            Next

            For i = Nbeambar_start + Nstandartbars To Spacing
                MyCol.ShearReinfPosition(i) = MyCol.ShearReinfPosition(i - 1) + Crit_Zone_End_length
            Next

        End Sub

        ''' <summary>
        ''' Strength-based stirrup spacing for a column. It gets the required ratio from the design
        ''' shear and then the spacing that gives that ratio with stirrup area Asw at the section's
        ''' inclination Alpha. The full depth Hc is used as the effective depth.
        ''' </summary>
        Public Sub Calc_Req_shear_reinf_col_from_loads_EC8(ByRef MyCol As ConcreteElement,
                                                           ByRef SectionIndex As Double,
                                                           ByRef pw_req As Double,
                                                           ByRef V As Double,
                                                           ByRef S_calc As Double,
                                                           ByRef Hc As Double,
                                                           ByRef bc As Double,
                                                           ByRef MyCode As ConcreteCode,
                                                           ByRef Asw As Double,
                                                           ByRef MyI As ProjectInformation,
                                                           ByRef fywd As Double,
                                                           ByRef TempS As String,
                                                           ByRef MyXML As MyXML_Result)

            Dim temp, d0 As Double
            Dim Cline As String

            d0 = Hc

            'pinakas BA.1 gia th rhgmash sto stirup
            pw_req = Return_pw_req_beam_EC8(V, MyCol, bc, d0, fywd, MyCode, MyXML, MyI)
            ' S_calc goes back by reference and is the value the caller truncates and compares
            ' against the other limits.
            S_calc = Return_sw_calc_EC8(Asw, pw_req, bc, MyCol.Sections(SectionIndex).Alpha)
            If Version_Show_Equations = True Then
                ' The printed spacing is truncated the same way the caller truncates it, while the
                ' row above shows it to 3 decimals.
                temp = Int(S_calc)
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6135) & "S = " & Math.Round(S_calc, 3) & " cm'/></c></row>")
                Cline = "<row><c><x v='" & lstr(6136) & MyCol.Sections(SectionIndex).Rv.Name & "/" & temp & "'/></c></row>"
                MyXML.MyRow.Add(Cline)
            End If


        End Sub


        ''' <summary>
        ''' Maximum stirrup spacings for the critical zone and for the rest of the column, from the
        ''' bottom bar diameter, the smaller core dimension and fixed limits scaled by convert_D.
        ''' For example, dmax = 1.6, core 24, convert_D = 1 and ductility 0 give critical min(12.8,
        ''' 12, 17.5) = 12 and general min(32, 24, 40) = 24.
        ''' </summary>
        Public Sub Calc_Smax_Column_EC8(ByRef MyCol As ConcreteElement,
                                      ByRef Smax As Double,
                                      ByRef Smax_crit As Double,
                                      ByRef b0 As Double,
                                      ByRef h0 As Double,
                                      ByRef MyGeneralInfo As ProjectInformation)
            Dim dmax As Double, temp As Double
            Dim convert_D As Double

            temp = Math.Min(b0, h0)
            dmax = MyCol.Sections(0).RSbot(0).R.D

            ' convert_D rescales the fixed 17.5, 12.5 and 40 limits from the length unit of entry
            ' 1 of UnitConvert to that of the project's unit system.
            convert_D = ModMain.UnitConvert(1).D / ModMain.UnitConvert(MyGeneralInfo.UnitSystem - 1).D

            ' The critical limit is tighter for Ductility 2 (6 bar diameters, a third of the core,
            ' 12.5). For any other value Smax_crit keeps the value it came in with.
            Select Case Ductility
                Case 0, 1
                    'ductility=0
                    Smax_crit = Math.Min(8 * dmax, temp / 2)
                    Smax_crit = Math.Min(Smax_crit, 17.5 * convert_D)

                Case 2
                    'ductility=1
                    Smax_crit = Math.Min(6 * dmax, temp / 3)
                    Smax_crit = Math.Min(Smax_crit, 12.5 * convert_D)

            End Select
            Smax = Math.Min(20 * dmax, temp)
            Smax = Math.Min(Smax, 40 * convert_D)
            ' Both limits are truncated to whole numbers, so they never exceed the computed
            ' bounds.
            Smax = Int(Smax)
            Smax_crit = Int(Smax_crit)
        End Sub

        ''' <summary>
        ''' Shape factor for a confined core: 1 minus a third of the summed side-to-side ratios over
        ''' the leg gaps. For example, b0 = h0 = 20 with 3 legs each way gives 1 − (0.5 + 0.5)/3 ≈
        ''' 0.667. A finite result needs more than one leg in each direction.
        ''' </summary>
        Public Function Return_Temp_A1_parameter_shear_EC8(ByRef b0 As Double, ByRef h0 As Double, ByRef nn As Double, ByRef nb As Double) As Double
            'Pref 1422 (12)
            Return 1 - (b0 / (nn - 1) / h0 + h0 / (nb - 1) / b0) / 3
        End Function

        ''' <summary>
        ''' Stirrup force over concrete force, Lwd·Aswd·fyd / (b0·h0·fcd). For type 4 sections the
        ''' denominator has an extra π, because b0 and h0 are both half the diameter and b0·h0·π is
        ''' then the circle's area.
        ''' </summary>
        Public Function Return_temp_A2_parameter_Shear_EC8(ByRef MyCol As ConcreteElement, ByRef Lwd As Double, ByRef Aswd As Double, ByRef fyd As Double, ByRef b0 As Double, ByRef h0 As Double, ByRef fcd As Double) As Double
            If MyCol.Sections(0).Type = 4 Then
                Return Lwd * Aswd * fyd / (b0 * h0 * Math.PI * fcd)
            Else
                Return Lwd * Aswd * fyd / (b0 * h0 * fcd)
            End If
        End Function

        ''' <summary>
        ''' Total stirrup leg length in the section, nb legs of length b0 plus nn legs of length h0.
        ''' For example, 2 legs each of 20 and 25 give 90.
        ''' </summary>
        Public Function Return_L_wd(ByRef nb As Double, ByRef nn As Double, ByRef b0 As Double, ByRef h0 As Double) As Double
            Return nb * b0 + nn * h0
        End Function


        ''' <summary>
        ''' Required confinement value 30·mf·vd·esyd·bc/b0 − 0.035. For example, mf = 7, vd = 0.2,
        ''' esyd = 0.002 and bc/b0 = 1.25 give 0.105 − 0.035 = 0.07. It turns negative whenever the
        ''' product is below 0.035.
        ''' </summary>
        Public Function Return_a_w_required_EC8(ByRef mf As Double, ByRef vd As Double, ByRef esyd As Double,
                                                ByRef bc As Double, ByRef b0 As Double) As Double
            'pref 1422 (11)
            Return 30 * mf * vd * esyd * bc / b0 - 0.035
        End Function

        ''' <summary>
        ''' Core length inside the stirrups. Rectangles lose cover and stirrup diameter on both
        ''' faces, for example 30 − 2·2.5 − 2·0.8 = 23.4. Circular sections, whose hc is already a
        ''' radius, lose each only once.
        ''' </summary>
        Public Function Return_Section_Length_in_stirrups(ByRef MyCol As ConcreteElement, ByRef hc As Double, ByRef C As Double, ByRef Dw As Double, ByRef N_stirrups As Integer) As Double
            If MyCol.Sections(0).Type = 4 Then
                Return hc - C - Dw
            Else
                Return hc - 2 * C - 2 * Dw
            End If
        End Function

        ''' <summary>
        ''' Normalised axial force |N| / (area·fcd·ConvFY), using the first envelope load. For
        ''' example, N = 1000, hc = bc = 0.4, fcd = 20000 and ConvFY = 1 give 0.3125. For type 4 the
        ''' area is hc·bc·π with both equal to the radius.
        ''' </summary>
        Public Function Return_vd_col_EC8(ByRef MyCol As ConcreteElement, ByRef hc As Double, ByRef bc As Double, ByRef fcd As Double, ByRef MyGeneralInfo As ProjectInformation) As Double
            If MyCol.Sections(0).Type = 4 Then
                Return Math.Abs(MyCol.Load_Max(0).N / (hc * bc * Math.PI * fcd * MyGeneralInfo.ConvFY))
            Else
                Return Math.Abs(MyCol.Load_Max(0).N / (hc * bc * fcd * MyGeneralInfo.ConvFY))
            End If

        End Function

        ''' <summary>
        ''' Both branches meet at TC = T_in_Frame_plane, where 1 + 2(q − 1) equals 2q − 1. The
        ''' factor is therefore continuous and grows with TC above that period.
        ''' </summary>
        Public Function Return_mf_EC8(ByRef TC As Double) As Double
            ' For example, q = 3, T = 0.4 and TC = 0.6 give 1 + 4·1.5 = 7. When TC ≤ T, the
            ' result is 5.
            If TC > T_in_Frame_plane Then
                Return 1 + 2 * (q_behavior - 1) * TC / T_in_Frame_plane
            Else
                Return 2 * q_behavior - 1
            End If
        End Function


        ''' <summary>
        ''' Design yield strain of the steel, for example 400 / 200000 = 0.002.
        ''' </summary>
        Public Function Return_esyd_EC8(ByRef Fyd As Double, ByRef Es As Double) As Double
            Return Fyd / Es
        End Function

        ''' <summary>
        ''' Critical length at the column ends is the largest of the section sides, a fixed minimum
        ''' and a fifth of the clear height, rounded to 3 decimals. Ductility 2 uses 1.5 times the
        ''' sides and the 0.6 minimum. For example, H = 0.4, Tw = 0.3 and Hclear = 2.6 give 0.52 for
        ''' Ductility 0 and 0.6 for Ductility 2.
        ''' </summary>
        Public Function Return_Column_Lctit_EC8(ByRef MyCol As ConcreteElement, ByRef Hclear As Double, ByRef MyGeneralInfo As ProjectInformation) As Double
            Dim Lcrt, temp1, temp2 As Double
            'Table A2 for 1422

            If MyGeneralInfo.UnitSystem = 1 Then
                ' In unit system 1 the fixed minimums are divided by ft_m and rounded to 3
                ' decimals so that they match the project's length unit.
                temp1 = Math.Round(0.45 / ft_m, 3)
                temp2 = Math.Round(0.6 / ft_m, 3)
            Else
                temp1 = 0.45
                temp2 = 0.6
            End If


            ' A Ductility value other than 0, 1 or 2 leaves Lcrt at 0 and returns a zero critical
            ' length.
            Select Case Ductility
                Case 0, 1
                    'ductility=0
                    Lcrt = Math.Max(MyCol.Sections(0).H * MyGeneralInfo.ConvDX, MyCol.Sections(0).Tw * MyGeneralInfo.ConvDX)
                    Lcrt = Math.Max(Lcrt, temp1)
                    Lcrt = Math.Max(Lcrt, Hclear / 5)

                Case 2
                    'ductility=1
                    Lcrt = Math.Max(1.5 * MyCol.Sections(0).H * MyGeneralInfo.ConvDX, 1.5 * MyCol.Sections(0).Tw * MyGeneralInfo.ConvDX)
                    Lcrt = Math.Max(Lcrt, temp2)
                    Lcrt = Math.Max(Lcrt, Hclear / 5)

            End Select
            Return Math.Round(Lcrt, 3)

        End Function

    End Class
End Module
