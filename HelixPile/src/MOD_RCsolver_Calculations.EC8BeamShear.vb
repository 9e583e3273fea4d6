' Computes capacity-design shear reinforcement for one beam and then lays out its stirrup
' positions. The main routine collects the beam's own end moment capacities and the bending
' capacities of the columns at both end joints. It turns these into a design shear for each end
' and designs sections 0 and 2 (the D1 and D2 ends) before section 1, because the middle spacing
' is capped by the two end spacings. It then sets the support offsets with
' Define_Reinf_Drawing_Lengths_for_beams and fills ShearReinfPosition through
' Calculate_Shear_reinf_possitions_Table_Beams. Shared state read here includes Ductility, Joints,
' Elements_Columns, Version_Show_Equations and the report rows in MyXML.
Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver


        'earthquake part starts here

        Public Sub Calculate_one_beam_shear_reinf_EC8(ByRef MyBeam As ConcreteElement, ByRef MyCols() As ConcreteElement, ByRef CalcsResulted As Boolean, ByRef MyCode As ConcreteCode, ByVal OptUseFrameRes As Boolean, ByRef MyXML As MyXML_Result, ByRef IsTopReinforcement As Boolean, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyGeneralInfo As ProjectInformation, ByRef P3 As Project3D_Deep)


            ' These receive capacities from a column whose first node is the beam's D1 or D2
            ' joint. They are filled only inside the joint loops below and stay 0 when no such
            ' column is matched.
            Dim MRDtopD1 As Double = 0
            Dim MRDbotD1 As Double = 0
            Dim MRDtopD2 As Double = 0
            Dim MRDbotD2 As Double = 0

            ' The beam's own top and bottom resisting moments at each end, filled by
            ' Calc_MRDtop_MRDbot_for_each_beam for the node index passed in.
            Dim MRDrc_top_beamD1 As Double = 0
            Dim MRDrc_bot_beamD1 As Double = 0
            Dim MRDrc_top_beamD2 As Double = 0
            Dim MRDrc_bot_beamD2 As Double = 0

            ' These receive capacities from a column whose second node is the joint. Together with
            ' the values above they form the per-joint sums.
            Dim MRDrc_top_colD1 As Double = 0
            Dim MRDrc_bot_colD1 As Double = 0
            Dim MRDrc_top_colD2 As Double = 0
            Dim MRDrc_bot_colD2 As Double = 0


            Dim MRDrcTopD1 As Double = 0
            Dim MRDrcTopD2 As Double = 0
            Dim MRDrcBotD1 As Double = 0
            Dim MRDrcBotD2 As Double = 0

            Dim MRDrcLeft As Double = 0
            Dim MRDrcRight As Double = 0

            Dim Vr1 As Double
            Dim Vr2 As Double
            Dim VhD1_left As Double
            Dim VhD1_right As Double


            Dim Ved_EC8 As Double
            Dim Fd As Double
            Dim nRd As Double
            Dim Lcldisp As Double

            Dim LimitDisplacement = ""


            '-------------------------------------
            '   store one section of beam     |
            '-------------------------------------
            'dx,Fyd,sdbeam,dyc,UnitF,

            Dim b As Double = Return_b(MyBeam.Sections(0), IsTopReinforcement)

            Dim d As Double
            Dim Fyd As Double
            Dim sdbeam As String
            Dim custom_factor As Double
            Dim AswBeam As Double
            Dim TempS As String

            Dim MyINFOstore As ProjectInformation
            MyINFOstore = New ProjectInformation

            ' The effective depth, steel strength, lever arm and Asw below are all taken from
            ' section 0 and reused for the designs of all three sections.
            d = Return_D(MyBeam, 0)
            Fyd = Return_Fyd(MyCode, MyBeam.Sections(0), MyCode.gSteel, MyGeneralInfo)

            MyINFOstore = MyGeneralInfo

            Dim MyLever_Arm As Double = Return_Z(MyBeam, 0, sdbeam, MyINFOstore, MyXML)


            ' Ductility 0 and 1 give 1, and 2 gives 1.12. Any other value leaves custom_factor at
            ' 0 when it is passed to Return_Shear_Capacity_Design_V_for_beam_EC8.
            Select Case Ductility
                Case 0
                    custom_factor = 1
                Case 1
                    custom_factor = 1
                Case 2
                    custom_factor = 1.12
            End Select

            AswBeam = Return_Asw(MyBeam.Sections(0), sdbeam, MyINFOstore, MyXML)

            '-------------------------------------
            '       store one section of beam from here
            '-------------------------------------

            Dim Mrc As Double 'clear to beam
            Dim Lcapacity As Double = 0

            Dim VnewlD1 As Double
            Dim VnewlD2 As Double
            Dim Lcl As Double
            ' Lcl is the clear span used for the design shears and the layout. Lcapacity starts at
            ' 0 and is later compared with each column's Rotation to choose which column sum
            ' governs.
            Lcl = Return_L_clean_for_beam_EC8(MyBeam, MyCols, Lcapacity, Lcldisp, MyGeneralInfo)

            Dim i As Integer
            Dim j As Integer
            Dim n As Integer

            ' The loops walk the module-wide Elements_Columns list, not the MyCols argument.
            ' Columns are matched to joints by Member_Index.
            n = Elements_Columns.GetUpperBound(0)

            'BEAM D1

            'how to find MrC to beam
            Call Calc_MRDtop_MRDbot_for_each_beam(MyBeam, MyBeam.Node_index1, MRDrc_top_beamD1, MRDrc_bot_beamD1, OptUseFrameRes)

            ' The left capacity is the sum of the beam's top and bottom resistances at D1, e.g.
            ' 150 + 90 = 240.
            MRDrcLeft = MRDrc_top_beamD1 + MRDrc_bot_beamD1

            'BEAM D2

            Call Calc_MRDtop_MRDbot_for_each_beam(MyBeam, MyBeam.Node_index2, MRDrc_top_beamD2, MRDrc_bot_beamD2, OptUseFrameRes)

            MRDrcRight = MRDrc_top_beamD2 + MRDrc_bot_beamD2


            'COLUMN D1
            Dim m As Integer
            Dim p As Integer
            Dim k As Integer


            ' Everything from here to the end, including the spacing and layout updates, runs only
            ' when the D1 joint lists columns. Otherwise the beam's sections keep whatever spacing
            ' they already had.
            If Joints(MyBeam.Node_index1).Column_indexes IsNot Nothing Then

                m = Joints(MyBeam.Node_index1).Column_indexes.GetUpperBound(0)
                ' p = -1 makes the D2 loop run zero times when the far joint has no column list.
                If Joints(MyBeam.Node_index2).Column_indexes IsNot Nothing Then p = Joints(MyBeam.Node_index2).Column_indexes.GetUpperBound(0) Else p = -1

                For i = 0 To n

                    'NODE D1
                    For j = 0 To m
                        ' A column counts for this joint only if its Member_Index appears among
                        ' the joint's Column_indexes entries.
                        If Joints(MyBeam.Node_index1).Column_indexes(j).index = Elements_Columns(i).Member_Index Then

                            If Elements_Columns(i).Node_index1 = MyBeam.Node_index1 Then

                                ' The axial force comes from the first Load_Max entry. For a
                                ' column starting at the joint, the capacities are read from the
                                ' second and fourth output positions.
                                Elements_Columns(i).ReturnBendingCapacity_XX_YY(Elements_Columns(i).Sections(0), Elements_Columns(i).Load_Max(0).N, False, Vr1, MRDtopD1, Vr2, MRDbotD1, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo, P3)

                                'BEAM- D1
                            End If

                            ' A column ending at the joint takes its capacities from the first and
                            ' third output positions instead. Vr1 and Vr2 fill the other two
                            ' positions.
                            If Elements_Columns(i).Node_index2 = MyBeam.Node_index1 Then

                                Elements_Columns(i).ReturnBendingCapacity_XX_YY(Elements_Columns(i).Sections(0), Elements_Columns(i).Load_Max(0).N, False, MRDrc_bot_colD1, Vr1, MRDrc_top_colD1, Vr2, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo, P3)

                            End If

                        '2 joints

                        Dim ΣMR1Top As Double = System.Math.Abs(MRDrc_bot_colD1) + System.Math.Abs(MRDtopD1)
                        ' Each sum adds absolute capacities of the two columns meeting at the
                        ' joint, e.g. |-120| + |80| = 200. It is recomputed for each column at this
                        ' joint, so the last such column decides VnewlD1.
                        Dim ΣMR1Bot As Double = System.Math.Abs(MRDrc_top_colD1) + System.Math.Abs(MRDbotD1)

                        ' The two rotations are compared after rounding both to 4 decimals. For
                        ' example, 1.570796 and 1.57080 both round to 1.5708, so the Top sum is
                        ' used; any other rotation selects the Bot sum.
                        If Math.Round(Elements_Columns(i).Rotation, 4) = Math.Round(Lcapacity, 4) Then
                            VnewlD1 = ΣMR1Top
                        Else
                            VnewlD1 = ΣMR1Bot
                        End If
                        End If

                    Next

                    ' NODE D2
                    For k = 0 To p
                        ' Mirrors the D1 search for the beam's second node, writing the D2
                        ' capacity variables.
                        If Joints(MyBeam.Node_index2).Column_indexes(k).index = Elements_Columns(i).Member_Index Then

                            If Elements_Columns(i).Node_index1 = MyBeam.Node_index2 Then

                                Elements_Columns(i).ReturnBendingCapacity_XX_YY(Elements_Columns(i).Sections(0), Elements_Columns(i).Load_Max(0).N, False, Vr1, MRDtopD2, Vr2, MRDbotD2, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo, P3)

                                'BEAM- D1
                            End If

                            If Elements_Columns(i).Node_index2 = MyBeam.Node_index2 Then

                                Elements_Columns(i).ReturnBendingCapacity_XX_YY(Elements_Columns(i).Sections(0), Elements_Columns(i).Load_Max(0).N, False, MRDrc_bot_colD2, Vr1, MRDrc_top_colD2, Vr2, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo, P3)

                                'BEAM- D1
                            End If

                            '2 joints

                        Dim ΣMR2Top As Double = Math.Abs(MRDrc_bot_colD2) + Math.Abs(MRDtopD2)
                        Dim ΣMR2Bot As Double = Math.Abs(MRDrc_top_colD2) + Math.Abs(MRDbotD2)

                        ' Same rule as the D1 joint. The last column at this joint decides VnewlD2.
                        If Math.Round(Elements_Columns(i).Rotation, 4) = Math.Round(Lcapacity, 4) Then
                            VnewlD2 = ΣMR2Top
                        Else
                            VnewlD2 = ΣMR2Bot
                        End If
                        End If

                    Next

                Next 'i

                'CALCULATE Ved,d1,d2 (EC8)

                Dim VedD1_left As Double
                Dim VedD1_right As Double
                Dim VedD2_left As Double
                Dim VedD2_right As Double
                Dim VM As Double
                Dim VM2 As Double

                Dim pw_reqD1 As Double
                Dim pw_reqD2 As Double
                Dim pw_provD1 As Double
                Dim pw_provD2 As Double
                Dim S_calcD1 As Double
                Dim S_calcD2 As Double
                Dim S_tempD1 As Double
                Dim S_tempD2 As Double
                Dim SmaxD1 As Double
                Dim SmaxD2 As Double
                Dim Smax_critD1 As Double
                Dim Smax_critD2 As Double

                ' Report rows are added only when Version_Show_Equations is set. The numeric and
                ' text pieces are concatenated into the row markup.
                If Version_Show_Equations = True Then
                    'RET & ReinfDetReport
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6432) & "'/></c></row>")
                End If


                'DEFINE SHEAR REINFORCEMENT SPACING

                'C8.2.2.2
                Ved_EC8 = Return_Shear_Capacity_Design_V_for_beam_EC8(MyBeam, Lcl, VM, MyBeam.Load_Min(0).Vyy, MyBeam.Load_Max(0).Vyy, MRDrc_top_beamD1, MRDrc_bot_beamD2, MRDrcLeft, MRDrcRight, VnewlD1, VnewlD2, MyCode, custom_factor)

                ' The left-end call above pairs the top capacity at D1 with the bottom one at D2
                ' and uses the Load entries of index 0. This call uses the opposite pairing and
                ' the entries of index 2.
                VM2 = Return_Shear_Capacity_Design_V_for_beam_EC8(MyBeam, Lcl, VedD2_right, MyBeam.Load_Min(2).Vyy, MyBeam.Load_Max(2).Vyy, MRDrc_bot_beamD1, MRDrc_top_beamD2, MRDrcLeft, MRDrcRight, VnewlD1, VnewlD2, MyCode, custom_factor)

                ' Fd is passed as V for the middle section. Calc_shear_reinf_beam_one_section_EC8
                ' overwrites it there with the larger shear found at 2d from either end.
                Fd = 0

                If Version_Show_Equations = True Then
                    'RET & ReinfDetReport
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    ' The end shears are shown rounded to 3 decimals and followed by the force
                    ' unit text.
                    MyXML.MyRow.Add("<row><c><x v='" & "V" & "'/><s v='left'/><x v=' =" & Math.Round(Ved_EC8, 3) & " " & MyGeneralInfo.UnitF & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & "V" & "'/><s v='right'/><x v=' =" & Math.Round(VM2, 3) & " " & MyGeneralInfo.UnitF & "'/></c></row>")
                End If

                If Version_Show_Equations = True Then
                    'RET & ReinfDetReport
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6147) & lstr(6435) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='-------------------------------'/></c></row>")
                End If

                'D1 MrcTembL, VedL, design
                Calc_shear_reinf_beam_one_section_EC8(MyBeam, 0, pw_reqD1, pw_provD1, Ved_EC8, S_calcD1, d, b, MyCode, S_tempD1, AswBeam, SmaxD1, Smax_critD1, MyLever_Arm, MyINFOstore, Fyd, sdbeam, Lcl, MyXML)

                If Version_Show_Equations = True Then
                    'RET & ReinfDetReport
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6148) & lstr(6435) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='-------------------------------'/></c></row>")
                End If

                'D2 L,VedR, design
                Calc_shear_reinf_beam_one_section_EC8(MyBeam, 2, pw_reqD2, pw_provD2, VM2, S_calcD2, d, b, MyCode, S_tempD2, AswBeam, SmaxD2, Smax_critD2, MyLever_Arm, MyINFOstore, Fyd, sdbeam, Lcl, MyXML)

                If Version_Show_Equations = True Then
                    'RET & ReinfDetReport
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6125) & lstr(6436) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='-------------------------------'/></c></row>")
                End If

                'MID DESIGN
                Calc_shear_reinf_beam_one_section_EC8(MyBeam, 1, pw_reqD2, pw_provD2, Fd, S_calcD2, d, b, MyCode, S_tempD2, AswBeam, SmaxD2, Smax_critD2, MyLever_Arm, MyINFOstore, Fyd, sdbeam, Lcl, MyXML)

                ' Int truncates the spacings produced by the section designs, e.g. 17.8 becomes
                ' 17.
                MyBeam.Sections(0).Shear_Spacing = Int(MyBeam.Sections(0).Sv)
                MyBeam.Sections(0).Shear_Spacing_Critical = Int(MyBeam.Sections(0).Sv_crit)
                MyBeam.Sections(2).Shear_Spacing = Int(MyBeam.Sections(2).Sv)
                MyBeam.Sections(2).Shear_Spacing_Critical = Int(MyBeam.Sections(2).Sv_crit)
                ' The middle takes the smaller of the two end spacings and has no critical
                ' spacing, so Shear_Spacing_Critical is set to 0.
                MyBeam.Sections(1).Shear_Spacing = System.Math.Min(MyBeam.Sections(0).Shear_Spacing, MyBeam.Sections(2).Shear_Spacing)
                MyBeam.Sections(1).Shear_Spacing_Critical = 0
                MyBeam.ShearReinfSpacing_NotCritical = Int(MyBeam.Sections(1).Shear_Spacing)


                ' The start offset set here becomes the origin of the stirrup position table, so
                ' this call must come before the table is built.
                Define_Reinf_Drawing_Lengths_for_beams(MyBeam, MyCols, MyGeneralInfo)

                ' Both critical lengths are twice the depth of section 0, scaled by ConvDX. For
                ' example, H = 50 with ConvDX = 1 gives 100 at each end.
                MyBeam.Lcrit_Start = (2 * MyBeam.Sections(0).H) * MyGeneralInfo.ConvDX
                MyBeam.Lcrit_End = MyBeam.Lcrit_Start

                ' The middle zone is the clear span minus both critical lengths, floored at 0. For
                ' example, Lcl 500 with Lcrit 100 gives 300, while Lcl 150 gives 0.
                Calculate_Shear_reinf_possitions_Table_Beams(MyBeam, MyBeam.L, MyBeam.Lcrit_Start, Math.Max(Lcl - 2 * MyBeam.Lcrit_Start, 0), MyGeneralInfo) 'from face to face of beam

            End If


        End Sub 'proc

        ''' <summary>
        ''' Sets the start and end offsets to half the width of the column at each end of the beam.
        ''' Only columns whose second node is the beam's joint are considered, and the last match in
        ''' MyCols wins. With no match the offset stays 0. A type 4 section uses H; otherwise the
        ''' column uses Tw when its rotation, rounded to 4 decimals, equals the beam angle, and H
        ''' when it does not.
        ''' </summary>
        Public Sub Define_Reinf_Drawing_Lengths_for_beams(ByRef MyBeam As ConcreteElement, ByRef MyCols() As ConcreteElement, ByRef MyGeneralInfo As ProjectInformation)

            'offset 2 : index  le kado D1, offset 1 : index  le kado D2, L_left l-o : x_elapsh enos shmatos DXF, L_right l-1-o-o-o


            Dim i As Integer
            Dim Lcol_L As Double = 0 '45, 90
            Dim Lcol_R As Double = 0
            Dim Angle_beam As Double
            ' The angle is measured from P1 toward P0 and compared with each column's rotation.
            Angle_beam = FindAnglefromX(MyBeam.P1.X, MyBeam.P1.Y, MyBeam.P0.X, MyBeam.P0.Y)

            'Positions reinforcement begins 

            For i = 0 To MyCols.GetUpperBound(0)

                'P0 -> D1 (L)
                If MyCols(i).Node_index2 = MyBeam.Node_index1 Then
                    If MyCols(i).Sections(0).Type = 4 Then 'CHS
                        Lcol_L = MyCols(i).Sections(0).H
                    ElseIf Math.Round(MyCols(i).Rotation, 4) = Angle_beam Then
                        Lcol_L = MyCols(i).Sections(0).Tw
                    Else
                        Lcol_L = MyCols(i).Sections(0).H
                    End If
                End If

                'P1 -> D2 (R)
                If MyCols(i).Node_index2 = MyBeam.Node_index2 Then
                    If MyCols(i).Sections(0).Type = 4 Then 'CHS
                        Lcol_R = MyCols(i).Sections(0).H
                    ElseIf Math.Round(MyCols(i).Rotation, 4) = Angle_beam Then
                        Lcol_R = MyCols(i).Sections(0).Tw
                    Else
                        Lcol_R = MyCols(i).Sections(0).H
                    End If
                End If

            Next

            ' For example, a column dimension of 40 with ConvDX 1 gives an offset of 20.
            MyBeam.L_offser_Start = (Lcol_L * MyGeneralInfo.ConvDX) / 2
            MyBeam.L_offset_End = (Lcol_R * MyGeneralInfo.ConvDX) / 2

        End Sub

        ''' <summary>
        ''' Builds the stirrup position array from one critical length used at both ends. When that
        ''' length is positive, there are three zones: start critical, middle and end critical. Each
        ''' zone has its own count and its own even gap, and every position is the previous one plus
        ''' that zone's gap, starting at L_offser_Start + L_first_bar_Start.
        ''' </summary>
        Public Sub Calculate_Shear_reinf_possitions_Table_Beams(ByRef MyBeam As ConcreteElement, ByRef Ltot As Double, ByRef Ltemp_crit As Double, ByRef Ltemp_rest As Double, ByRef MyGeneralInfo As ProjectInformation)
            'offset 2 : index  le kado D1, offset 1 : index  le kado D2, L_left l-o : x_elapsh enos shmatos DXF, L_right l-1-o-o-o
            Dim n1 As Integer 'crit arxh
            Dim n2 As Integer 'athroisma n1 med8
            Dim n3 As Integer 'crit telos
            Dim nend As Integer 'telos shmatos shear_reinf
            Dim deltaL1 As Double 'arxh
            Dim deltaL2 As Double 'med8
            Dim deltaL3 As Double 'telos
            Dim Dlength_temp As Double
            Dim DLength_end As Double
            Dim DLength_temp_end As Double 'end critical
            Dim k As Integer
            Dim kend As Integer
            Dim kend2 As Integer

            'Critical length
            If Ltemp_crit > 0 Then

                DLength_temp_end = MyBeam.Sections(0).Sv_crit * MyGeneralInfo.ConvDX
                ' The +2 and the division by n1 - 1 make the gaps span exactly from the first bar
                ' to the end of the zone, no wider than the critical spacing. For example, a
                ' length of 100, a first bar at 5 and a spacing of 10 give Int(9.5) + 2 = 11 bars
                ' with a gap of 95 / 10 = 9.5.
                n1 = Int((Ltemp_crit - MyBeam.L_first_bar_Start) / DLength_temp_end) + 2
                deltaL1 = (Ltemp_crit - MyBeam.L_first_bar_Start) / (n1 - 1)


                DLength_end = MyBeam.Sections(2).Sv_crit * MyGeneralInfo.ConvDX
                ' At the end, n3 gaps of equal size cover the span and bring the last bar to the
                ' zone's far edge. With 100, 5 and 10 this gives n3 = 10 and a gap of 9.5.
                n3 = Int((Ltemp_crit - MyBeam.L_first_bar_End) / DLength_end) + 1
                If n3 > 0 Then
                    deltaL3 = (Ltemp_crit - MyBeam.L_first_bar_End) / (n3)
                Else
                    deltaL3 = 0
                End If


                Dlength_temp = MyBeam.Sections(1).Shear_Spacing * MyGeneralInfo.ConvDX
                ' Dividing by n2 keeps the middle gap at or below the middle spacing. For example,
                ' a rest length of 300 and a spacing of 20 give n2 = 16 and a gap of 18.75.
                n2 = Int(Ltemp_rest / Dlength_temp) + 1
                deltaL2 = (Ltemp_rest) / (n2)

                ' The array holds n1 + n2 + n3 entries. Index 0 is the first bar of the start
                ' zone.
                nend = n1 + n2 + n3 - 1

                ReDim MyBeam.ShearReinfPosition(0 To nend)
                MyBeam.ShearReinfPosition(0) = MyBeam.L_offser_Start + MyBeam.L_first_bar_Start



                ' The three loops fill consecutive index ranges in order, so each zone starts
                ' where the previous one ended.
                For kend = 1 To n1 - 1
                    MyBeam.ShearReinfPosition(kend) = (MyBeam.ShearReinfPosition(kend - 1) + deltaL1)
                Next
                For kend = n1 To n1 + n2 - 1
                    MyBeam.ShearReinfPosition(kend) = (MyBeam.ShearReinfPosition(kend - 1) + deltaL2)
                Next
                For kend = n1 + n2 To nend
                    MyBeam.ShearReinfPosition(kend) = (MyBeam.ShearReinfPosition(kend - 1) + deltaL3)
                Next

            Else


                ' With no critical length, one evenly spaced run covers the rest length after both
                ' first-bar distances are removed.
                n1 = 0
                deltaL1 = 0
                n3 = 0
                deltaL3 = 0

                Dlength_temp = MyBeam.Sections(1).Shear_Spacing * MyGeneralInfo.ConvDX
                ' For example, 300 - 5 - 5 = 290 with a spacing of 20 gives Int(14.5) + 1 = 15
                ' bars and a gap of 290 / 14 ≈ 20.71.
                n2 = Int((Ltemp_rest - MyBeam.L_first_bar_End - MyBeam.L_first_bar_Start) / Dlength_temp) + 1
                deltaL2 = (Ltemp_rest - MyBeam.L_first_bar_End - MyBeam.L_first_bar_Start) / (n2 - 1)


                nend = n1 + n2 + n3 - 1

                ReDim MyBeam.ShearReinfPosition(0 To nend)
                MyBeam.ShearReinfPosition(0) = MyBeam.L_offser_Start + MyBeam.L_first_bar_Start

                For kend = 1 To nend
                    MyBeam.ShearReinfPosition(kend) = (MyBeam.ShearReinfPosition(kend - 1) + deltaL2)
                Next

            End If
        End Sub

        ''' <summary>
        ''' Same layout as above, but with separate left and right critical lengths. A missing right
        ''' critical zone leaves n3 and deltaL3 at their defaults of 0, so no end-zone bars are
        ''' added.
        ''' </summary>
        Public Sub Calculate_Shear_reinf_possitions_Table_Beams(ByRef MyBeam As ConcreteElement, ByRef Ltot As Double, ByRef Ltemp_critL As Double, ByRef Ltemp_critR As Double, ByRef Ltemp_rest As Double, ByRef MyGeneralInfo As ProjectInformation)
            'offset 2 : index  le kado D1, offset 1 : index  le kado D2, L_left l-o : x_elapsh enos shmatos DXF, L_right l-1-o-o-o
            Dim n1 As Integer 'crit arxh
            Dim n2 As Integer 'athroisma n1 med8
            Dim n3 As Integer 'crit telos
            Dim nend As Integer 'telos shmatos shear_reinf
            Dim i As Integer
            Dim deltaL1 As Double 'arxh
            Dim deltaL2 As Double 'med8
            Dim deltaL3 As Double 'telos
            Dim Dim1 As Double
            Dim Dim2 As Double
            Dim Dlength_3 As Double
            Dim DLength_end As Double
            Dim Dlength_temp As Double
            Dim DLength_end_R As Double
            Dim DLength_temp_R As Double
            Dim DPlam As Double
            Dim k As Integer
            Dim kend As Integer
            Dim kend2 As Integer

            'Critical length
            If Ltemp_critL > 0 Then

                Dlength_temp = MyBeam.Sections(0).Sv_crit * MyGeneralInfo.ConvDX
                n1 = Int((Ltemp_critL - MyBeam.L_first_bar_Start) / Dlength_temp) + 2
                deltaL1 = (Ltemp_critL - MyBeam.L_first_bar_Start) / (n1 - 1)

            Else
                ' Setting n1 to 1 keeps index 0 as the starting bar and makes the first fill loop
                ' run zero times.
                n1 = 1
            End If

            If Ltemp_critR > 0 Then

                DLength_temp_R = MyBeam.Sections(2).Sv_crit * MyGeneralInfo.ConvDX
                n3 = Int((Ltemp_critR - MyBeam.L_first_bar_End) / DLength_temp_R) + 1
                If n3 > 0 Then
                    deltaL3 = (Ltemp_critR - MyBeam.L_first_bar_End) / (n3)
                Else
                    deltaL3 = 0
                End If


            End If

            ' The middle zone is counted as in the single-length overload, whether or not the
            ' critical zones exist.
            Dlength_temp = MyBeam.Sections(1).Shear_Spacing * MyGeneralInfo.ConvDX
            n2 = Int(Ltemp_rest / Dlength_temp) + 1
            deltaL2 = (Ltemp_rest) / (n2)


            nend = n1 + n2 + n3 - 1


            ' The array is resized to nend + 1 entries before the start position is placed at
            ' index 0.
            ReDim MyBeam.ShearReinfPosition(0 To nend)
            MyBeam.ShearReinfPosition(0) = MyBeam.L_offser_Start + MyBeam.L_first_bar_Start


            For kend = 1 To n1 - 1
                MyBeam.ShearReinfPosition(kend) = (MyBeam.ShearReinfPosition(kend - 1) + deltaL1)
            Next
            For kend = n1 To n1 + n2 - 1
                MyBeam.ShearReinfPosition(kend) = (MyBeam.ShearReinfPosition(kend - 1) + deltaL2)
            Next
            For kend = n1 + n2 To nend
                MyBeam.ShearReinfPosition(kend) = (MyBeam.ShearReinfPosition(kend - 1) + deltaL3)
            Next

        End Sub
        ''' <summary>
        ''' Designs stirrup spacing for section 0, 1 or 2. It gets the required shear ratio from
        ''' Return_pw_req_beam_EC8, then the spacing from Return_sw_calc_EC8, and truncates the
        ''' spacing. End sections are capped by the limits from
        ''' Minimum_shear_reinf_String_and_value_Beams_EC8. The middle section is capped by the end
        ''' Sv values, so sections 0 and 2 must be designed first. Finally it computes the provided
        ''' ratio with Return_pw.
        ''' </summary>
        Public Sub Calc_shear_reinf_beam_one_section_EC8(ByRef MyBeam As ConcreteElement, ByRef SectionIndex As Double, ByRef pw_req As Double, ByRef pw_prov As Double, ByRef V As Double, ByRef S_calc As Double, ByRef d As Double, ByRef b As Double, ByRef MyCode As ConcreteCode, ByRef S_temp As Double, ByRef Asw As Double, ByRef Smax As Double, ByRef Smax_crit As Double, ByRef z As Double, ByRef MyI As ProjectInformation, ByRef fywd As Double, ByRef TempS As String, ByRef Lclear As Double, ByRef MyXML As MyXML_Result)
            'select cases to define shear reinforcement



            'Vsvr(=V) B2-B5-EC8

            '
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '--------------------[PART ONE: SHEAR BAR CALCULATION]---------
            ' IF  V IS NOT KNOWN THEN CALCULATE V ON CRITICAL LENGHT Lcr.o
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '
            '
            'no need to find Asw = Asl*CosA CosB ,a distance 8=90o
            'only if iteration

            Dim Vbar1 As Double
            Dim Vbar2 As Double
            Dim Lcrtmp As Double
            'if V is unknown the find V and Smin
            If SectionIndex = 1 Then
                ' For the middle section, V is replaced by the larger shear at 2d from each end.
                ' Each value is read from the Load_Min shears of sections 0 and 2, taken in both
                ' orders. For example, d = 45 with ConvDX 1 gives a distance of 90.
                Lcrtmp = 2 * d * MyI.ConvDX
                Vbar1 = Return_V_in_Lcrit_distance_from_shear_diagram(MyBeam.Load_Min(0).Vyy, MyBeam.Load_Min(2).Vyy, Lcrtmp, Lclear)
                Vbar2 = Return_V_in_Lcrit_distance_from_shear_diagram(MyBeam.Load_Min(2).Vyy, MyBeam.Load_Min(0).Vyy, Lcrtmp, Lclear)
                V = Math.Max(Vbar1, Vbar2)
            End If

            'B2EC8.3.2.2 relevant code article

            'C8 6.2.1
            pw_req = Return_pw_req_beam_EC8(V, MyBeam, b, d, fywd, MyCode, MyXML, MyI)
            ' The section's own Alpha enters the spacing calculation along with Asw, the required
            ' ratio and the width.
            S_calc = Return_sw_calc_EC8(Asw, pw_req, b, MyBeam.Sections(SectionIndex).Alpha)

            'convert to cm
            S_temp = Int(S_calc) 'reduct to smaller cm

            If Version_Show_Equations = True Then
                'RET & ReinfDetReport
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6135) & "S = " & Math.Round(S_calc, 3) & " cm" & "'/></c></row>")
                ' The truncated spacing is shown next to the stirrup name.
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6136) & MyBeam.Sections(SectionIndex).Rv.Name & "/" & S_temp & "'/></c></row>")
            End If

            If SectionIndex <> 1 Then
                'minimum spacing
                Minimum_shear_reinf_String_and_value_Beams_EC8(MyBeam, SectionIndex, Smax, Smax_crit, Asw, z, TempS, MyI)

                'use minimum
                MyBeam.Sections(SectionIndex).Sv_crit = Math.Min(S_temp, Smax_crit)
                ' Each result is the smaller of the computed and limiting spacings. For example,
                ' S_temp 14, Smax 33 and Smax_crit 12 give Sv_crit = 12 and Sv = 14.
                MyBeam.Sections(SectionIndex).Sv = Math.Min(S_temp, Smax)

                'RET & ReinfDetReport
                If Version_Show_Equations = True Then
                    ' The report prints the spacings multiplied by 10.
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6433) & MyBeam.Sections(SectionIndex).Rv.Name & "/" & MyBeam.Sections(SectionIndex).Sv_crit * 10 & " '/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6434) & MyBeam.Sections(SectionIndex).Rv.Name & "/" & MyBeam.Sections(SectionIndex).Sv * 10 & " '/></c></row>")

                End If


            Else

                ' This reads Sv of sections 0 and 2, so it relies on both having been designed
                ' earlier in the same run. For example, end spacings of 14 and 16 with S_temp 20
                ' give a middle Sv of 14.
                Dim SL As Double = Math.Min(MyBeam.Sections(0).Sv, MyBeam.Sections(2).Sv)
                MyBeam.Sections(SectionIndex).Sv = Math.Min(S_temp, SL)

            End If

            ' The provided ratio uses the critical spacing at the ends and the ordinary spacing in
            ' the middle.
            If SectionIndex <> 1 Then
                If Version_Show_Equations = True Then
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6143) & MyBeam.Sections(SectionIndex).Rv.Name & "/" & MyBeam.Sections(SectionIndex).Sv_crit * 10 & " '/></c></row>")
                End If

                'pw_provided
                pw_prov = Return_pw(MyBeam.Sections(SectionIndex), Asw, MyBeam.Sections(SectionIndex).Sv_crit, b, z, TempS, MyI, MyXML)

                If Version_Show_Equations = True Then
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6439) & Math.Round(pw_prov, 4) & "'/></c></row>")
                End If
            Else

                If Version_Show_Equations = True Then
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6143) & MyBeam.Sections(SectionIndex).Rv.Name & "/" & MyBeam.Sections(SectionIndex).Sv * 10 & " '/></c></row>")
                End If

                'pw_provided
                pw_prov = Return_pw(MyBeam.Sections(SectionIndex), Asw, MyBeam.Sections(SectionIndex).Sv, b, z, TempS, MyI, MyXML)

                If Version_Show_Equations = True Then
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6439) & Math.Round(pw_prov, 4) & "'/></c></row>")
                End If
            End If



        End Sub

        ''' <summary>
        ''' Sets the ordinary spacing limit to 0.75d and the critical limit to the smallest of a
        ''' longitudinal-bar multiple, h/4, 24 stirrup diameters and a fixed cap scaled by Dfactor.
        ''' The bar multiple and the cap depend on Ductility. Both limits are truncated, and two
        ''' descriptive lines are appended to TempS.
        ''' </summary>
        Public Sub Minimum_shear_reinf_String_and_value_Beams_EC8(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer, ByRef S_max As Double, ByRef Smax_crit As Double, ByRef Asw As Double, ByRef z As Double, ByRef TempS As String, ByRef MyI As ProjectInformation)


            Dim d As Double
            Dim h As Double 'height of section

            Dim Dl As Double

            Dim Dw As Double

            ' The section index passed in sets the depth, the height, the first bottom bar
            ' diameter and the stirrup diameter.
            d = Return_D(MyCE, Section_index)
            h = MyCE.Sections(Section_index).H
            Dl = MyCE.Sections(Section_index).RSbot(0).R.D 'takaki, ufalh, <ws
            Dw = MyCE.Sections(Section_index).Rv.D 'S_temp_crit = 0.6*d, 200m 


            ' For example, d = 45 gives 33.75, which truncates to 33 further down.
            S_max = 0.75 * d


            Dim tempS_crit As String
            Dim tempS_in As String

            ' Dfactor scales the fixed caps by the ratio of two UnitConvert entries chosen by the
            ' project's unit system.
            Dim Dfactor As Double = UnitConvert(1).D / UnitConvert(MyI.UnitSystem - 1).D


            Select Case Ductility

                Case 0, 1

                    ' For example, Dl 1.6, h 50, Dw 0.8 and Dfactor 1 give min(12.8, 12.5, 19.2,
                    ' 22.5) = 12.5, which later truncates to 12.
                    Smax_crit = Math.Min(8 * Dl, (h / 4))
                    Smax_crit = Math.Min(Smax_crit, 24 * Dw)
                    Smax_crit = Math.Min(Smax_crit, 22.5 * Dfactor)

                Case 2

                    ' With the same inputs this case gives min(9.6, 12.5, 19.2, 17.5) = 9.6, which
                    ' truncates to 9.
                    Smax_crit = Math.Min(6 * Dl, (h / 4))
                    Smax_crit = Math.Min(Smax_crit, 24 * Dw)
                    Smax_crit = Math.Min(Smax_crit, 17.5 * Dfactor)

                ' Any other Ductility value leaves Smax_crit as it was passed in.
                Case Else

            End Select

            '---------------------------------------
            '       fc': outside critical
            '            fc: inside critical

            S_max = S_max
            Smax_crit = Smax_crit


            ' Int truncates toward negative infinity, so the limits become whole numbers no larger
            ' than their computed values.
            S_max = Int(S_max)
            Smax_crit = Int(Smax_crit)

            ' tempS_crit carries S_max and is printed on the outside-critical line, while tempS_in
            ' carries Smax_crit for the inside line. Both show the value multiplied by 10.
            tempS_crit = MyCE.Sections(Section_index).Rv.Name & " / " & CStr(S_max * 10)

            tempS_in = MyCE.Sections(Section_index).Rv.Name & " / " & CStr(Smax_crit * 10)


            ' TempS is appended to rather than replaced, so the text accumulates across the calls
            ' for sections 0 and 2.
            TempS = TempS + "Provided shear reinf. inside the critical length: " & tempS_in & vbNewLine

            TempS = TempS + "Provided shear reinf. outside the critical length: " & tempS_crit & vbNewLine


        End Sub


    End Class

End Module
