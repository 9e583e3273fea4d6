' Turns EC8 (Eurocode 8) capacity-design rules into numbers for a reinforced concrete frame. It
' covers the largest beam bar diameter allowed at column joints, column end moments shared out
' from the resisting moments of the beams meeting at a joint, the longitudinal reinforcement of a
' column read from an omega chart and clamped to minimum and maximum areas, and the clear beam
' span between column faces. Results go back through ByRef arguments onto ConcreteElement, Joint
' and output variables. Equation rows are appended to MyXML.MyRow whenever Version_Show_Equations
' is set.
Partial Module MOD_RCsolver_Calculations

    Partial Class RCsolver

        ''' <summary>
        ''' Finds the largest beam bar diameter allowed by each end column and writes it to that
        ''' column's joint, then reports the smaller end limit. For example, gConc = 1.5, H = 0.5,
        ''' Vcol = 0.2, fcm = 2.9, fyd = 435 and K2 = 1 give 5 · 0.5 · 1.16 · 2.9 / 435 ≈ 0.0193, in
        ''' whatever units the inputs carry.
        ''' </summary>
        Public Sub Calc_maximun_bar_diameter_for_Beam(ByRef MyBeam As ConcreteElement, ByRef MyCols() As ConcreteElement, ByRef joints() As Joint, ByRef MyCode As ConcreteCode, ByRef TempS As String, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)
            Dim i, Number_of_Joints, Number_of_Cols As Integer
            Number_of_Joints = joints.GetUpperBound(0)
            Number_of_Cols = MyCols.GetUpperBound(0)
            Dim fi_max1, fi_max2, Vcol1, Vcol2, D, B, kt, Fcd, fcm, fyd, d2, K2, KD, AvoVr As Double
            Dim D_left_col, D_right_col, Tw1, Tw2, H1, H2 As Double
            ' kt, fcm and fyd depend only on the project, the code and the beam section, so they
            ' are computed once before the loop; Fcd belongs to each column and is computed inside
            ' it.
            kt = Return_kt(MyI, MyCode)
            fcm = Return_Fcm(MyBeam.Sections(0), MyI)
            fyd = Return_Fyd(MyCode, MyBeam.Sections(0), MyCode.gSteel, MyI)
            Dim D_max As Double
            For i = 0 To Number_of_Cols
                Fcd = Return_Fcd(MyCols(i).Sections(0), MyCode.gConc, MyCode.acc, kt)
                ' For a circular column both dimensions passed to Return_v_col are half of H;
                ' otherwise they are the section's Tw and H.
                If MyCols(i).Sections(0).Type = enumSectionType.ST_CIRCULAR Then
                    Tw1 = MyCols(i).Sections(0).H / 2
                    Tw2 = MyCols(i).Sections(0).H / 2
                Else
                    Tw1 = MyCols(i).Sections(0).Tw
                    Tw2 = MyCols(i).Sections(0).H
                End If
                ' The column's axial force at section 0 sets the normalized axial load that raises
                ' the limit through the factor (1 + 0.8 · v).
                D = Return_Ned(MyCols(i), 0)
                'calculate for left column 
                If MyCols(i).Node_index1 = MyBeam.Node_index1 Then
                    ' A column is the left one when its first node is the beam's first node. Every
                    ' column is tested against both ends, so if several columns share a node, the
                    ' last one in the array sets that end's limit.
                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & lstr(6403) & MyCols(i).Node_index1 & " (" & lstr(6409) & ")'/></c></row>")
                    Vcol1 = Return_v_col(MyCols(i).Sections(0), D, Tw1, Tw2, Fcd, TempS, False, MyXML, MyI)
                    KD = Return_Factor_KD(Ductility, joints(MyCols(i).Node_index1), MyXML)
                    K2 = Return_Factor_K2(KD, MyXML)
                    ' The limit grows with the beam depth and the column's axial load ratio, and
                    ' falls as fyd or K2 grows. K2 comes from the ductility-dependent KD of the
                    ' joint.
                    D_left_col = 7.5 / MyCode.gConc * MyBeam.Sections(0).H * (1 + 0.8 * Vcol1) * fcm / (fyd * K2)
                    ' The limit is stored on the joint itself, so later readers of
                    ' Max_bar_diameter see this value whether or not the final minimum is used.
                    joints(MyCols(i).Node_index1).Max_bar_diameter = D_left_col
                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='d'/><s v='DL,left'/><x v=' = '/></c><f v='0'><n><x v='7.5'/></n><d><x v='γ'/><s v='RD'/></d></f><c><x v=' · '/></c><f v='0'><n><x v='h'/><s v='c'/></n><d><x v='K'/><s v='2'/></d></f><c><x v=' · (1 + 0.8 · v'/><s v='d'/><x v=') · '/></c><f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & D_left_col & "'/></c></row>")
                End If
                'calculate for right column 
                If MyCols(i).Node_index1 = MyBeam.Node_index2 Then
                    ' Right end: the column's first node matches the beam's second node. The same
                    ' formula is applied with this column's own axial ratio.
                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & lstr(6403) & MyCols(i).Node_index1 & " (" & lstr(6410) & ")'/></c></row>")
                    Vcol2 = Return_v_col(MyCols(i).Sections(0), D, Tw1, Tw2, Fcd, TempS, False, MyXML, MyI)
                    KD = Return_Factor_KD(Ductility, joints(MyCols(i).Node_index1), MyXML)
                    K2 = Return_Factor_K2(KD, MyXML)
                    D_right_col = 7.5 / MyCode.gConc * MyBeam.Sections(0).H * (1 + 0.8 * Vcol2) * fcm / (fyd * K2)
                    joints(MyCols(i).Node_index1).Max_bar_diameter = D_right_col
                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='d'/><s v='DL,right'/><x v=' = '/></c><f v='0'><n><x v='7.5'/></n><d><x v='γ'/><s v='RD'/></d></f><c><x v=' · '/></c><f v='0'><n><x v='h'/><s v='c'/></n><d><x v='K'/><s v='2'/></d></f><c><x v=' · (1 + 0.8 · v'/><s v='d'/><x v=') · '/></c><f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & D_right_col & "'/></c></row>")
                End If
            Next
            ' The smaller end limit governs. An end with no matching column keeps its limit at 0,
            ' and then the other end's limit is taken.
            If D_left_col = 0 Then
                D_max = D_right_col
            ElseIf D_right_col = 0 Then
                D_max = D_left_col
            Else
                D_max = Math.Min(D_left_col, D_right_col)
            End If
            If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='d'/><s v='DL,max'/><x v=' = " & D_max & "'/></c></row>")
        End Sub
        ''' <summary>
        ''' Uses the same per-column calculation as Calc_maximun_bar_diameter_for_Beam and also
        ''' writes Max_bar_diameter to the joints. It returns the governing end limit, which is 0
        ''' when no column touches either beam node.
        ''' </summary>
        Public Function Return_maximun_bar_diameter_for_Beam(ByRef MyBeam As ConcreteElement, ByRef MyCols() As ConcreteElement, ByRef joints() As Joint, ByRef MyCode As ConcreteCode, ByRef TempS As String, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim i, Number_of_Joints, Number_of_Cols As Integer
            Number_of_Joints = joints.GetUpperBound(0)
            Number_of_Cols = MyCols.GetUpperBound(0)
            Dim fi_max1, fi_max2, Vcol1, Vcol2, D, B, kt, Fcd, fcm, fyd, d2, K2, KD, AvoVr As Double
            Dim D_left_col, D_right_col, Tw1, Tw2, H1, H2 As Double
            kt = Return_kt(MyI, MyCode)
            fcm = Return_Fcm(MyBeam.Sections(0), MyI)
            fyd = Return_Fyd(MyCode, MyBeam.Sections(0), MyCode.gSteel, MyI)
            Dim D_max As Double
            For i = 0 To Number_of_Cols
                Fcd = Return_Fcd(MyCols(i).Sections(0), MyCode.gConc, MyCode.acc, kt)
                If MyCols(i).Sections(0).Type = enumSectionType.ST_CIRCULAR Then
                    Tw1 = MyCols(i).Sections(0).H / 2
                    Tw2 = MyCols(i).Sections(0).H / 2
                Else
                    Tw1 = MyCols(i).Sections(0).Tw
                    Tw2 = MyCols(i).Sections(0).H
                End If
                D = Return_Ned(MyCols(i), 0)
                'calculate for left column 
                If MyCols(i).Node_index1 = MyBeam.Node_index1 Then
                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & lstr(6403) & MyCols(i).Node_index1 & " (" & lstr(6409) & ")'/></c></row>")
                    Vcol1 = Return_v_col(MyCols(i).Sections(0), D, Tw1, Tw2, Fcd, TempS, False, MyXML, MyI)
                    KD = Return_Factor_KD(Ductility, joints(MyCols(i).Node_index1), MyXML)
                    K2 = Return_Factor_K2(KD, MyXML)
                    D_left_col = 7.5 / MyCode.gConc * MyBeam.Sections(0).H * (1 + 0.8 * Vcol1) * fcm / (fyd * K2)
                    joints(MyCols(i).Node_index1).Max_bar_diameter = D_left_col
                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='d'/><s v='DL,left'/><x v=' = '/></c><f v='0'><n><x v='7.5'/></n><d><x v='γ'/><s v='RD'/></d></f><c><x v=' · '/></c><f v='0'><n><x v='h'/><s v='c'/></n><d><x v='K'/><s v='2'/></d></f><c><x v=' · (1 + 0.8 · v'/><s v='d'/><x v=') · '/></c><f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & D_left_col & "'/></c></row>")
                End If
                'calculate for right column 
                If MyCols(i).Node_index1 = MyBeam.Node_index2 Then
                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & lstr(6403) & MyCols(i).Node_index1 & " (" & lstr(6410) & ")'/></c></row>")
                    Vcol2 = Return_v_col(MyCols(i).Sections(0), D, Tw1, Tw2, Fcd, TempS, False, MyXML, MyI)
                    KD = Return_Factor_KD(Ductility, joints(MyCols(i).Node_index1), MyXML)
                    K2 = Return_Factor_K2(KD, MyXML)
                    D_right_col = 7.5 / MyCode.gConc * MyBeam.Sections(0).H * (1 + 0.8 * Vcol2) * fcm / (fyd * K2)
                    joints(MyCols(i).Node_index1).Max_bar_diameter = D_right_col
                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='d'/><s v='DL,right'/><x v=' = '/></c><f v='0'><n><x v='7.5'/></n><d><x v='γ'/><s v='RD'/></d></f><c><x v=' · '/></c><f v='0'><n><x v='h'/><s v='c'/></n><d><x v='K'/><s v='2'/></d></f><c><x v=' · (1 + 0.8 · v'/><s v='d'/><x v=') · '/></c><f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & D_right_col & "'/></c></row>")
                End If
                ' The governing limit is recomputed after every column, so it reflects only the
                ' ends matched so far, and a row is written on each pass. The last pass sees both
                ' ends.
                If D_left_col = 0 Then
                    D_max = D_right_col
                ElseIf D_right_col = 0 Then
                    D_max = D_left_col
                Else
                    D_max = Math.Min(D_left_col, D_right_col)
                End If
                If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='d'/><s v='DL,max'/><x v=' = " & D_max & "'/></c></row>")
            Next
            ' Returns the smaller nonzero end limit, or the one that is nonzero. When neither end
            ' matched, 0 is returned.
            Return D_max
        End Function

        ''' <summary>
        ''' Takes the largest top and bottom bar among the element's first three sections, then
        ''' combines that with the joint limit to set Rmax and Rmin. Sections 0 to 2 must exist, and
        ''' each must have at least one top and one bottom layer.
        ''' </summary>
        Public Sub Find_maximum_minimum_Rebar_diameter_EC8(ByRef MyCE As ConcreteElement, ByRef Dmax_Joints As Double)
            ' Resetting the diameters to 0 lets any real bar in the scan below replace the
            ' previous maximum.
            MyCE.RmaxTOP.D = 0
            MyCE.RmaxBOT.D = 0

            Dim i As Integer
            For i = 0 To 2
                ' Only the first layer (index 0) of each section's top and bottom reinforcement is
                ' examined. The whole rebar object is copied, not just its diameter.
                If MyCE.Sections(i).RStop(0).R.D > MyCE.RmaxTOP.D Then MyCE.RmaxTOP = MyCE.Sections(i).RStop(0).R
                If MyCE.Sections(i).RSbot(0).R.D > MyCE.RmaxBOT.D Then MyCE.RmaxBOT = MyCE.Sections(i).RSbot(0).R
            Next
            Dim Dmax_no_filter, Dmax_final, Dmin_final As Double

            Dmax_no_filter = Math.Max(MyCE.RmaxBOT.D, MyCE.RmaxTOP.D)
            ' The larger of the bar diameter and the joint value is kept. For example, top 16,
            ' bottom 20 and joints 18 give 20.
            Dmax_final = Math.Max(Dmax_no_filter, Dmax_Joints)
            ' The minimum diameter sits 0.2 below the maximum in the same units, so the example
            ' above gives 19.8. Both values are then matched against the Rebars() table.
            Dmin_final = Dmax_final - 0.2
            MyCE.Rmax = RebarFromDiameter(Rebars(), Dmax_final)
            MyCE.Rmin = RebarFromDiameter(Rebars(), Dmin_final)
        End Sub

        Public Function Return_BeamSection_MRD(ByRef MyCE As ConcreteElement) As Double

        End Function

        Public Function Return_K_Capacity_design_EC8(ByRef MyCE As ConcreteElement) As Double

        End Function

        Public Function Return_a_for_long_cols_EC8(ByRef MyCE As ConcreteElement) As Double

        End Function

        ''' <summary>
        ''' Computes omega for every load combination of one section, with one axial force and
        ''' paired moments MSD_X(i) and MSD_Y(i). Omega and MSD_Y need at least as many entries as
        ''' MSD_X, whose bound drives every loop.
        ''' </summary>
        Public Sub Calculate_omega_for_top_and_bot_all_combinations(ByRef MyCE As ConcreteSection, ByRef Omega() As Double, ByRef MSD_X() As Double, ByRef MSD_Y() As Double, ByRef N_load As Double, ByRef Resulted As Boolean, ByRef Fyd As Double, ByRef Fck As Double, ByRef Fyk As Double, ByRef Fcd As Double, ByRef MyXML As MyXML_Result,
                                                              ByRef Column_Reinf_Type As Integer, ByRef MyI As ProjectInformation)
            Dim d_div_h, Vcol, mmz_col, mmy_col, B, D, Tw1, Tw2 As Double
            Dim i, n, index1, index2, index3, index4 As Integer
            Dim Comment As String
            ' Only the upper bound of MSD_X is used to size the temporary arrays and the loops
            ' below.
            n = Omega.GetUpperBound(0)
            index1 = MSD_X.GetUpperBound(0)
            index2 = MSD_X.GetUpperBound(0)
            index3 = MSD_X.GetUpperBound(0)
            index4 = MSD_X.GetUpperBound(0)
            Dim MSDx_top_C(index1), MSDx_bot_C(index1), MSDy_top_C(index1), MSDy_bot_C(index1) As Double

            Tw1 = MyCE.Tw
            Tw2 = MyCE.H
            D = Return_D(MyCE)
            B = Return_B_st(MyCE)
            d_div_h = Return_d_div_h(MyCE, Tw2, Comment, False, MyXML)

            ' N_load is the same for all combinations, so the normalized axial ratio is computed
            ' once and reused for every omega lookup.
            Vcol = Return_v_col(MyCE, N_load, Tw1, Tw2, Fcd, Comment, False, MyXML, MyI)
            'Calculate normalized moment, to be used to calculate omega 
            For i = 0 To index1
                mmz_col = Return_mmz_col(MyCE, MSD_X(i), Tw1, Tw2, Fcd, Comment, False, MyXML, MyI)
                MSDx_bot_C(i) = mmz_col
            Next
            For i = 0 To index1
                mmy_col = Return_mmy_col(MyCE, MSD_Y(i), Tw1, Tw2, Fcd, Comment, False, MyXML, MyI)
                MSDy_bot_C(i) = mmy_col
            Next
            For i = 0 To index1
                ' The first combination that the chart cannot resolve sets Resulted to False and
                ' stops, leaving later Omega entries unchanged. On full success Resulted is left
                ' as the caller set it.
                If Return_Graph_Omega(MyCE, Column_Reinf_Type, MSDy_bot_C(i), MSDx_bot_C(i), -Vcol, d_div_h, Omega(i), Comment) = False Then
                    Resulted = False
                    Exit Sub
                End If
            Next
        End Sub

        ''' <summary>
        ''' Shares the column design moment at a joint between the column above and below. The beam
        ''' resisting moments are projected onto the checked direction, scaled by 1.3 and split in
        ''' the ratio of the two axial forces.
        ''' </summary>
        Public Sub Calc_MSDy_for_each_column(ByRef Ntop_C As Double, ByRef Nbot_C As Double, ByRef MSDtop As Double, ByRef MSDbot As Double, ByRef MR_beams() As Double, ByRef Beam_angles() As Double, ByRef Check_X_dir As Boolean)
            Dim sum_MRX, betta As Double
            sum_MRX = 0
            Dim i, n As Integer
            n = MR_beams.GetUpperBound(0)
            ' Beam angles go straight into Math.Cos or Math.Sin, so they must be in radians. The X
            ' check uses the cosine component and the other direction uses the sine.
            If Check_X_dir Then
                For i = 0 To n
                    sum_MRX = sum_MRX + MR_beams(i) * Math.Cos(Beam_angles(i))
                Next
            Else
                For i = 0 To n
                    sum_MRX = sum_MRX + MR_beams(i) * Math.Sin(Beam_angles(i))
                Next
            End If
            ' A zero bottom axial force would make the ratio undefined, so the moment is split
            ' evenly.
            If Nbot_C <> 0 Then
                betta = Ntop_C / Nbot_C
            Else
                betta = 1
            End If
            ' The two column moments together always equal 1.3 · sum_MRX. For example, sum_MRX =
            ' 200, Ntop = 300 and Nbot = 600 give betta = 0.5, MSDbot ≈ 173.3 and MSDtop ≈ 86.7.
            MSDbot = 1.3 * sum_MRX / (betta + 1)
            MSDtop = betta * MSDbot

        End Sub

        ''' <summary>
        ''' Returns a beam's top and bottom resisting moments at the end that lies on NodeIndex.
        ''' Node_index1 reads the first entry and Node_index2 the last. If NodeIndex matches neither
        ''' node, MRDtop and MRDbot stay as passed in.
        ''' </summary>
        Public Sub Calc_MRDtop_MRDbot_for_each_beam(ByRef MyCE As ConcreteElement, ByRef NodeIndex As Integer, ByRef MRDtop As Double, ByRef MRDbot As Double, ByRef OptGetFromFrameRes As Boolean)
            Dim n As Integer
            n = MyCE.DetailSec.GetUpperBound(0)
            ' Without frame results, the moments come from the envelope of the first or last
            ' detailing section.
            If OptGetFromFrameRes = False Then
                Select Case NodeIndex
                    Case MyCE.Node_index1
                        MyCE.DetailSec(0).DetermineAllowableMomentsFromEnvelope(MRDbot, MRDtop, 0, True)
                    Case MyCE.Node_index2
                        MyCE.DetailSec(n).DetermineAllowableMomentsFromEnvelope(MRDbot, MRDtop, 0, True)
                End Select
            Else
                ' n is re-read from Frame_Res because that array may hold a different number of
                ' entries than DetailSec.
                n = MyCE.Frame_Res.GetUpperBound(0)
                Select Case NodeIndex
                    Case MyCE.Node_index1
                        ' Absolute values are taken because the stored frame moments may carry a
                        ' sign. Callers such as Calc_MSDy_for_each_column add them as magnitudes.
                        MRDbot = Math.Abs(MyCE.Frame_Res(0).Mrd_Bot)
                        MRDtop = Math.Abs(MyCE.Frame_Res(0).Mrd_Top)
                    Case MyCE.Node_index2
                        MRDbot = Math.Abs(MyCE.Frame_Res(n).Mrd_Bot)
                        MRDtop = Math.Abs(MyCE.Frame_Res(n).Mrd_Top)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Designs the longitudinal steel of a column at one end section. The result is stored as
        ''' both As_required_start and As_required_End, and bars are then assigned to sections 0 and
        ''' 1. Omega carries a value from elsewhere and acts as a lower bound on the omega used.
        ''' </summary>
        Public Sub Calculate_column_longitudinal_Reinf_EC8(ByRef MyCE As ConcreteElement, ByRef Omega As Double, ByRef MyCode As ConcreteCode, ByRef calcs_resulted As Boolean, ByRef MyI As ProjectInformation,
                                                           ByRef Resulted As Boolean, ByRef TempS As String, ByRef Section_from_cap_design As Integer, ByRef MyXML As MyXML_Result)
            Dim block, other_block As String
            Dim kt, Fcd, d1, d2, B, D, Ned, MedY, MedZ, d_div_h, Fyd, Fcm, Fcmk, Omega_new, Vcol, mmy_col, mmz_col, As_req As Double

            Dim cover_beam As Double

            kt = Return_kt(MyI, MyCode)
            Dim Section_from_bot_degit As Integer
            ' Section_from_cap_design = 0 selects section index 1 for the forces and section
            ' checks; any other value selects index 0. The two text labels swap to match.
            If Section_from_cap_design = 0 Then
                block = lstr(6429)
                Section_from_bot_degit = 1
                other_block = lstr(6428)
            Else
                block = lstr(6428)
                Section_from_bot_degit = 0
                other_block = lstr(6429)
            End If
            If Version_Show_Equations = True Then MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            If Version_Show_Equations = True Then MyXML.MyRow.Add("<row><c><x v='" & lstr(6415) & MyCE.Name_Elem & "'/></c></row>")
            If Version_Show_Equations = True Then MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            If Version_Show_Equations = True Then MyXML.MyRow.Add("<row><c><x v='" & lstr(6427) & block & ")'/></c></row>")
            If Version_Show_Equations = True Then MyXML.MyRow.Add("<row><c><x v='" & lstr(6430) & other_block & "'/></c></row>")

            Fcd = Return_Fcd(MyCE.Sections(0), MyCode.gConc, MyCode.acc, kt)
            ' Cross-section dimensions and Fcd always come from section 0, while forces and the
            ' omega lookup use the selected section.
            If MyCE.Sections(0).Type = enumSectionType.ST_CIRCULAR Then
                d1 = MyCE.Sections(0).H / 2
                d2 = MyCE.Sections(0).H / 2
            Else
                d1 = MyCE.Sections(0).Tw
                d2 = MyCE.Sections(0).H
            End If
            D = Return_D(MyCE, 0)
            B = Return_B_st(MyCE.Sections(0))
            Fyd = Return_Fyd(MyCode, MyCE.Sections(0), MyCode.gSteel, MyI)
            Fcm = MyCE.Sections(0).Fc
            Fcmk = MyCE.Sections(0).Fy

            ' Axial force and both moments are read at the selected section, so they match the
            ' section used for d/h and the chart.
            Ned = Return_Ned(MyCE, Section_from_bot_degit)
            MedY = Return_MedY(MyCE, Section_from_bot_degit)
            MedZ = Return_MedZ(MyCE, Section_from_bot_degit)

            d_div_h = Return_d_div_h(MyCE.Sections(Section_from_bot_degit), d2, TempS, False, MyXML)
            Vcol = Return_v_col(MyCE.Sections(Section_from_bot_degit), Ned, d1, d2, Fcd, TempS, Version_Show_Equations, MyXML, MyI)
            If MyCE.Sections(Section_from_bot_degit).Type = enumSectionType.ST_CIRCULAR Then
                Dim RotMoment, mm As Double
                RotMoment = Return_Comp_Moment(MedY, MedZ, MyI, MyXML)
                mm = Return_mm_circ_col(MedY, d1, d2, Fcd, TempS, MyXML, MyI)
            End If

            mmy_col = Return_mmy_col(MyCE.Sections(Section_from_bot_degit), MedY, d1, d2, Fcd, TempS, Version_Show_Equations, MyXML, MyI)
            mmz_col = Return_mmz_col(MyCE.Sections(Section_from_bot_degit), MedZ, d1, d2, Fcd, TempS, Version_Show_Equations, MyXML, MyI)
            ' The axial ratio is passed negated to the chart. If no omega can be read, Resulted
            ' becomes False and the method exits before any required area or bars are set.
            If Return_Graph_Omega(MyCE.Sections(Section_from_bot_degit), MyCE.Column_Reinf_Type, mmy_col, mmz_col, -Vcol, d_div_h, Omega_new, TempS) = False Then
                Resulted = False
                Exit Sub
            End If
            If Version_Show_Equations = True Then MyXML.MyRow.Add("<row><c><x v='" & lstr(6206) & Math.Round(Omega_new, 4) & "'/></c></row>")

            Dim max_omega As Double
            ' The larger omega governs. For example, a passed 0.25 and a computed 0.18 give 0.25.
            ' The comparison row is always written, not only when Version_Show_Equations is set.
            max_omega = Math.Max(Omega, Omega_new)
            MyXML.MyRow.Add("<row><c><x v='Omega = max{" & Math.Round(Omega, 4) & " , " & Math.Round(Omega_new, 4) & "}=" & Math.Round(max_omega, 4) & "'/></c></row>")
            Dim Reduction_factor As Double
            ' The reduction multiplier depends on the governing omega and the axial ratio and
            ' scales the required area computed next.
            Reduction_factor = Return_reduction_multiplier(max_omega, Vcol, MyCode)

            Dim Ass, As_min, As_max As Double
            Ass = Return_As_Rot_Req(MyCE.Sections(Section_from_bot_degit), max_omega, d1, d2, Fcd, Fyd, TempS, MyI, Reduction_factor, MyXML)

            As_min = Return_As_col_min_EC8(MyCE, 0, d1, d2, Fcd, Ned, TempS, MyI, MyXML)

            Dim a_for_min_long_EC8_weak_dir, a_for_min_long_EC8_other_dir As Double
            As_max = Return_As_col_max(MyCE.Sections(0), d1, d2, TempS, MyI, MyXML, MyCode)

            Dim Final_As_reinf As Double

            Final_As_reinf = Ass

            ' The minimum is applied before the maximum, so if As_min exceeds As_max the result
            ' ends at As_max. For example, Ass = 12, As_min = 16 and As_max = 80 give 16.
            If Final_As_reinf < As_min Then Final_As_reinf = As_min
            If Final_As_reinf > As_max Then Final_As_reinf = As_max

            ' Start and end are set to the same value, so the maximum taken below equals
            ' Final_As_reinf.
            MyCE.As_required_start = Final_As_reinf
            MyCE.As_required_End = Final_As_reinf
            TempS = TempS & "The required Reinforcement is " & "As_req = " & Math.Round(Final_As_reinf, 2) & " " & MyI.UnitA & vbCrLf

            Dim xde As String
            xde = "<row><c><x v='" & lstr(6217) & "A'/><s v='s,req'/><x v=' = " &
              Math.Round(Final_As_reinf, 2) & " " & MyI.UnitD & "'/><e v='2'/></c></row>"
            MyXML.MyRow.Add(xde)

            Resulted = True

            Dim As_req_for_section_6 As Double
            ' The same required area is used to choose bars for both sections 0 and 1.
            As_req_for_section_6 = Math.Max(MyCE.As_required_start, MyCE.As_required_End)
            MyCE.SetBarsFromAutoDesign(True, As_req_for_section_6, MyCE.Sections(0), Me, MyI)
            MyCE.SetBarsFromAutoDesign(True, As_req_for_section_6, MyCE.Sections(1), Me, MyI)

            ' The provided steel is checked against the requirement using the currently selected
            ' concrete code from MOD_Concrete.ConcreteCodes, not the MyCode argument.
            Calculate_Column_Provided_As(MyCE, MyCE.As_required_start, MyCE.As_required_End, Calc_progress_S_Column_bot, MyI, MOD_Concrete.ConcreteCodes(CurrentConcreteCode), MyXML)

        End Sub

        ''' <summary>
        ''' Returns the beam length between the faces of its end columns and sets Start_position to
        ''' the offset of the left face.
        ''' </summary>
        Public Function Return_L_clean_for_beam_EC8(ByRef MyBeam As ConcreteElement, ByRef MyCols() As ConcreteElement, ByRef Beam_angle As Double, ByRef Start_position As Double, ByRef MyI As ProjectInformation) As Double
            Dim i, n, index1, index2 As Integer
            Dim left_col_D, right_col_D, L_clean As Double
            n = MyCols.GetUpperBound(0)
            ' An end column is matched by its second node. When a node has several matches, the
            ' last one in the array supplies that end's width.
            For i = 0 To n
                If MyBeam.Node_index1 = MyCols(i).Node_index2 Then
                    ' If the beam runs along the column's rotation (compared to 4 decimals), the
                    ' column depth H of section 1 is used; otherwise its Tw is used.
                    If Math.Round(Beam_angle, 4) = Math.Round(MyCols(i).Rotation, 4) Then
                        left_col_D = MyCols(i).Sections(1).H
                    Else
                        left_col_D = MyCols(i).Sections(1).Tw
                    End If
                End If
                If MyBeam.Node_index2 = MyCols(i).Node_index2 Then
                    If Math.Round(Beam_angle, 4) = Math.Round(MyCols(i).Rotation, 4) Then
                        right_col_D = MyCols(i).Sections(1).H
                    Else
                        right_col_D = MyCols(i).Sections(1).Tw
                    End If
                End If
            Next
            ' Half of each end width is removed after conversion by ConvDX. For example, L = 6,
            ' left H = 0.4, right Tw = 0.3 and ConvDX = 1 give 5.65 with a start offset of 0.2. An
            ' end without a column deducts nothing.
            L_clean = MyBeam.L - left_col_D / 2 * MyI.ConvDX - right_col_D / 2 * MyI.ConvDX
            Start_position = left_col_D / 2 * MyI.ConvDX
            Return L_clean
        End Function

        ''' <summary>
        ''' Writes the heading rows for the beam shear section, then hands the beam design on with
        ''' all inputs passed through unchanged.
        ''' </summary>
        Public Sub Calculate_beams_shear_reinf_EC8(ByRef MyBeams() As ConcreteElement, ByRef MyCols() As ConcreteElement, ByRef CalcsResulted As Boolean, ByRef MyCode As ConcreteCode, ByRef OptUseFrameRes As Boolean,
                                                   ByRef MyXML As MyXML_Result, ByRef IsTopReinforcement As Boolean, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyGeneralInfo As ProjectInformation, ByRef P3 As Project3D_Deep)

            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6146) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='*********************************************'/></c></row>")

            ' Only MyBeams(0) is passed, so the array must hold at least one beam.
            Calculate_one_beam_shear_reinf_EC8(MyBeams(0), MyCols, CalcsResulted, MyCode, OptUseFrameRes, MyXML, IsTopReinforcement, MCONC, MREB, MyGeneralInfo, P3)

        End Sub

    End Class
End Module
