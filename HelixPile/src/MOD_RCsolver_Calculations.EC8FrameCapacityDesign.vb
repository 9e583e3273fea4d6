' Designs the longitudinal and shear reinforcement of a reinforced concrete frame and writes each
' step as XML rows for the calculation report. Calculate_Frame_EC8 drives the run. It reinforces
' the beams first, then asks Capacity_design_EC8_for_each_joint for a governing omega at joints 0
' and 1, and designs the columns meeting each joint with that omega before the shear steps. The
' joint routine reads beam resistances, column end loads and connectivity from the shared
' Elements_Beams, Elements_Columns and Joints arrays. It reports -1 when no omega was found, which
' the driver uses to skip column design.
Imports HelixPile.MOD_ConcreteSections

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver


        ''' <summary>
        ''' Finds the largest omega for the columns that start at one joint (UP, Node_index1) and
        ''' the columns that end there (DOWN, Node_index2). It matches the joint's beam and column
        ''' index lists against Member_Index of the global arrays and collects each matched beam's
        ''' top and bottom resistance with its angle. It then takes the column end loads and
        ''' strengths, builds five moment cases per direction and evaluates omega for each case.
        ''' omega_up and omega_down return the maximum over all cases and matching columns.
        ''' </summary>
        Public Sub Capacity_design_EC8_for_each_joint(ByRef NodeIndex As Integer, ByRef omega_up As Double, ByRef omega_down As Double,
                                                      ByRef MyI As ProjectInformation, ByRef No_Columns As Boolean, ByRef No_beams As Boolean, ByRef MyCode As ConcreteCode,
                                                      ByRef Resulted As Boolean, ByRef OptUseFrameRes As Boolean, ByRef MyXML As MyXML_Result)

            ' Serves as the index into Elements_Columns in both column passes below.
            Dim GetCurrLan As Integer
            Dim icount As Integer, jcount As Integer
            Dim kcount As Integer, lcount As Integer
            Dim mcount As Integer, ncount As Integer


            Dim Fcd_col, Fyd_col As Double
            Dim Fc_col, Fy_col As Double

            Dim Fcd_col_down, Fyd_col_down As Double
            Dim Fc_col_down, Fy_col_down As Double

            ' Three parallel arrays with one entry per matched beam, kept index-aligned by
            ' Counter_MRD so each resistance stays paired with its beam's angle.
            Dim MRD_beams(), MRD_Beams_Mzero_Bot(), Beam_End_Angles() As Double
            Dim NSED, NSED_down As Double
            ' Each is resized to five slots: slot 0 holds the analysis moment at the column end,
            ' and slots 1 to 4 hold moments derived from the beam resistances.
            Dim MSD_Tors_Y_UP(), MSD_Tors_Y_DOWN(), MSD_Tors_X_UP(), MSD_Tors_X_DOWN() As Double

            ' Receive the five omega values, one per moment slot, for the column being evaluated;
            ' every matching column reuses and overwrites them.
            Dim omega_col_up(), omega_col_down() As Double

            ' Starts at -1 so the first matched beam lands in index 0; after the loop it equals
            ' the number of matched beams minus one.
            Dim Counter_MRD As Integer = -1

            ' Cleared on every call so a flag from an earlier joint never carries over.
            No_Columns = False
            No_beams = False

            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6418) & NodeIndex & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            End If

            ' With no beams the routine ends here, and omega_up and omega_down keep what the
            ' caller passed in, which Calculate_Frame_EC8 sets to -1.
            If Joints(NodeIndex).Beam_indexes Is Nothing OrElse Elements_Beams Is Nothing Then
                If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & lstr(6421) & "'/></c></row>") ' No beams assigned to joint 
                No_beams = True
            Else
                mcount = Joints(NodeIndex).Beam_indexes.GetUpperBound(0)
                jcount = Elements_Beams.GetUpperBound(0)

                'CALCULATE EVERY BEAM MRD (EFFECTIVE BENDING RESISTANCE)

                lcount = Elements_Columns.GetUpperBound(0)
                ' Exits before any omega is computed, so both omega outputs again keep the
                ' caller's values.
                If Joints(NodeIndex).Column_indexes Is Nothing Then
                    If Version_Show_Equations Then MyXML.MyRow.Add("<row><c><x v='" & lstr(6422) & "'/></c></row>") 'No columns assigned to joint 
                    No_Columns = True

                    Exit Sub
                Else
                    ncount = Joints(NodeIndex).Column_indexes.GetUpperBound(0)
                End If

                ' The outer loop runs over Elements_Beams, so matched beams are stored in element
                ' order, not in the joint's list order; a beam index listed twice in the joint
                ' yields two entries.
                For kcount = 0 To jcount
                    For icount = 0 To mcount
                        If Joints(NodeIndex).Beam_indexes(icount).index = Elements_Beams(kcount).Member_Index Then


                            Counter_MRD += 1

                            ReDim Preserve MRD_Beams_Mzero_Bot(Counter_MRD)
                            ReDim Preserve MRD_beams(Counter_MRD)
                            ReDim Preserve Beam_End_Angles(Counter_MRD)

                            ' Fills both resistances of this beam in place through the ByRef array
                            ' slots.
                            Calc_MRDtop_MRDbot_for_each_beam(Elements_Beams(kcount), NodeIndex, MRD_beams(Counter_MRD), MRD_Beams_Mzero_Bot(Counter_MRD), OptUseFrameRes)
                            ' Rounded to three decimals before reporting and before feeding the
                            ' column moments, e.g. 152.34567 becomes 152.346.
                            MRD_beams(Counter_MRD) = Math.Round((MRD_beams(Counter_MRD)), 3)
                            MRD_Beams_Mzero_Bot(Counter_MRD) = Math.Round((MRD_Beams_Mzero_Bot(Counter_MRD)), 3)

                            ' Angle taken from P1 towards P0, stored at the same index as the
                            ' beam's resistances.
                            Beam_End_Angles(Counter_MRD) = FindAnglefromX(Elements_Beams(kcount).P1.X, Elements_Beams(kcount).P1.Y, Elements_Beams(kcount).P0.X, Elements_Beams(kcount).P0.Y)

                            If Version_Show_Equations Then
                                MyXML.MyRow.Add("<row><c><x v='" & Elements_Beams(kcount).Name_Elem & " :'/></c></row>") 'Beam_Name
                                MyXML.MyRow.Add("<row><c><x v='M'/><s v='RD,top'/><x v=' = " & MRD_beams(Counter_MRD) & " " & MyI.UnitM & "'/></c></row>")
                                MyXML.MyRow.Add("<row><c><x v='M'/><s v='RD,bot'/><x v=' = " & MRD_Beams_Mzero_Bot(Counter_MRD) & " " & MyI.UnitM & "'/></c></row>")
                            End If
                        End If
                    Next
                Next

                'Calculate sd,y for every beam

                ReDim MSD_Tors_Y_UP(4)
                ReDim MSD_Tors_Y_DOWN(4)
                ReDim MSD_Tors_X_UP(4)
                ReDim MSD_Tors_X_DOWN(4)

                ' In the first column pass, a column whose Node_index1 is this joint supplies the
                ' UP values from Load_Max(0), and one whose Node_index2 is the joint supplies the
                ' DOWN values from Load_Max(1). If several columns match one role, the last in
                ' Elements_Columns wins. A role with no column leaves its NSED at 0.
                For GetCurrLan = 0 To lcount
                    For icount = 0 To ncount
                        If Joints(NodeIndex).Column_indexes(icount).index = Elements_Columns(GetCurrLan).Member_Index Then
                            If Elements_Columns(GetCurrLan).Node_index1 = NodeIndex Then
                                NSED = Elements_Columns(GetCurrLan).Load_Max(0).N
                                ' Mxx goes to the Y arrays and Myy to the X arrays; the report
                                ' rows later print the X arrays as sd,y and the Y arrays as sd,x.
                                MSD_Tors_Y_UP(0) = Elements_Columns(GetCurrLan).Load_Max(0).Mxx
                                MSD_Tors_X_UP(0) = Elements_Columns(GetCurrLan).Load_Max(0).Myy

                                Fyd_col = Return_Fyd(MyCode, Elements_Columns(GetCurrLan).Sections(0), MyCode.gSteel, MyI)
                                Fc_col = Elements_Columns(GetCurrLan).Sections(0).Fc
                                Fy_col = Elements_Columns(GetCurrLan).Sections(0).Fy
                                Fcd_col = Return_Fcd(Elements_Columns(GetCurrLan).Sections(0), MyCode.gConc, MyCode.acc, MyCode.kt)


                            ElseIf Elements_Columns(GetCurrLan).Node_index2 = NodeIndex Then
                                NSED_down = Elements_Columns(GetCurrLan).Load_Max(1).N
                                MSD_Tors_Y_DOWN(0) = Elements_Columns(GetCurrLan).Load_Max(1).Mxx
                                MSD_Tors_X_DOWN(0) = Elements_Columns(GetCurrLan).Load_Max(1).Myy

                                ' Strengths for the DOWN column are also read from its
                                ' Sections(0), while its omega later uses Sections(1).
                                Fyd_col_down = Return_Fyd(MyCode, Elements_Columns(GetCurrLan).Sections(0), MyCode.gSteel, MyI)
                                Fc_col_down = Elements_Columns(GetCurrLan).Sections(0).Fc
                                Fy_col_down = Elements_Columns(GetCurrLan).Sections(0).Fy
                                Fcd_col_down = Return_Fcd(Elements_Columns(GetCurrLan).Sections(0), MyCode.gConc, MyCode.acc, MyCode.kt)

                            End If

                        End If
                    Next
                Next

                ' Each call fills the same slot of one UP and one DOWN array. Slots 1 and 3 are built
                ' from the top resistances, and slots 2 and 4 from the bottom resistances.
                ' The last argument differs between the two calls of a slot.
                Calc_MSDy_for_each_column(NSED_down, NSED, MSD_Tors_Y_UP(1), MSD_Tors_Y_DOWN(1), MRD_beams, Beam_End_Angles, True)
                Calc_MSDy_for_each_column(NSED_down, NSED, MSD_Tors_X_UP(1), MSD_Tors_X_DOWN(1), MRD_beams, Beam_End_Angles, False)

                Calc_MSDy_for_each_column(NSED_down, NSED, MSD_Tors_Y_UP(2), MSD_Tors_Y_DOWN(2), MRD_Beams_Mzero_Bot, Beam_End_Angles, True)
                Calc_MSDy_for_each_column(NSED_down, NSED, MSD_Tors_X_UP(2), MSD_Tors_X_DOWN(2), MRD_Beams_Mzero_Bot, Beam_End_Angles, False)

                ' In slots 3 and 4 the True flag moves to the X arrays and False to the Y arrays,
                ' the reverse of slots 1 and 2.
                Calc_MSDy_for_each_column(NSED_down, NSED, MSD_Tors_X_UP(3), MSD_Tors_X_DOWN(3), MRD_beams, Beam_End_Angles, True)
                Calc_MSDy_for_each_column(NSED_down, NSED, MSD_Tors_Y_UP(3), MSD_Tors_Y_DOWN(3), MRD_beams, Beam_End_Angles, False)

                Calc_MSDy_for_each_column(NSED_down, NSED, MSD_Tors_X_UP(4), MSD_Tors_X_DOWN(4), MRD_Beams_Mzero_Bot, Beam_End_Angles, True)
                Calc_MSDy_for_each_column(NSED_down, NSED, MSD_Tors_Y_UP(4), MSD_Tors_Y_DOWN(4), MRD_Beams_Mzero_Bot, Beam_End_Angles, False)


                ' Five omega slots to match the five moment slots.
                ReDim omega_col_down(4)
                ReDim omega_col_up(4)

                ' -1 marks that no omega was found; the caller tests for > -1.0 before designing
                ' columns.
                omega_up = -1.0
                omega_down = -1.0

                ' The second column pass runs only after all moment slots are filled, and
                ' evaluates omega for each matching column.
                For GetCurrLan = 0 To lcount
                    For icount = 0 To ncount
                        If Joints(NodeIndex).Column_indexes(icount).index = Elements_Columns(GetCurrLan).Member_Index Then

                            If Elements_Columns(GetCurrLan).Node_index1 = NodeIndex Then

                                ' Always 4 here, from the ReDim above.
                                Dim Last_omega_up As Integer = omega_col_up.GetUpperBound(0)

                                If Version_Show_Equations Then
                                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6423) & Elements_Columns(GetCurrLan).Name_Elem & "'/></c></row>")
                                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                                End If

                                ' The UP column is evaluated with NSED_down as its axial force,
                                ' and the DOWN column below with NSED; the report rows print the
                                ' same pairing.
                                Calculate_omega_for_top_and_bot_all_combinations(Elements_Columns(GetCurrLan).Sections(0), omega_col_up, MSD_Tors_Y_UP, MSD_Tors_X_UP, NSED_down, Resulted, Fyd_col, Fc_col, Fy_col, Fcd_col, MyXML, Elements_Columns(GetCurrLan).Column_Reinf_Type, MyI)

                                ' Slot 0 is the analysis case (text 6425), slots 1 and 2 use text
                                ' 6419 with + and -, and slots 3 and 4 use text 6420 with + and -.
                                For kcount = 0 To Last_omega_up

                                    If Version_Show_Equations Then

                                        Select Case kcount
                                            Case Is = 0
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(6425) & "'/></c></row>")
                                            Case Is = 1
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(6419) & " (+)'/></c></row>")
                                            Case Is = 2
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(6419) & " (-)'/></c></row>")
                                            Case Is = 3
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(6420) & " (+)'/></c></row>")
                                            Case Is = 4
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(6420) & " (-)'/></c></row>")
                                        End Select

                                        MyXML.MyRow.Add("<row><c><x v='M'/><s v='sd,y'/><x v=' = " & MSD_Tors_X_UP(kcount) & " ,M'/><s v='sd,x'/><x v=' = " & MSD_Tors_Y_UP(kcount) & " ,N =" & NSED_down & " ,omega =" & Math.Round(omega_col_up(kcount), 4) & "'/></c></row>")
                                    End If
                                    ' Keeps the largest omega across all five slots and all UP
                                    ' columns; e.g. slots of 0.12, 0.30, 0.25, 0.18 and 0.22 give
                                    ' 0.30.
                                    omega_up = Math.Max(omega_up, omega_col_up(kcount))
                                Next

                                ' This result row and the blank row after it are written even when
                                ' Version_Show_Equations is off.
                                MyXML.MyRow.Add("<row><c><x v='" & lstr(6426) & omega_up & "'/></c></row>")

                                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")

                            ElseIf Elements_Columns(GetCurrLan).Node_index2 = NodeIndex Then

                                Dim Last_omega_down As Integer = omega_col_down.GetUpperBound(0)

                                If Version_Show_Equations Then
                                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6423) & Elements_Columns(GetCurrLan).Name_Elem & "'/></c></row>")
                                End If

                                ' Uses the column's Sections(1) together with the DOWN moments and
                                ' strengths.
                                Calculate_omega_for_top_and_bot_all_combinations(Elements_Columns(GetCurrLan).Sections(1), omega_col_down, MSD_Tors_Y_DOWN, MSD_Tors_X_DOWN, NSED, Resulted, Fyd_col_down, Fc_col_down, Fy_col_down, Fcd_col_down, MyXML, Elements_Columns(GetCurrLan).Column_Reinf_Type, MyI)

                                For kcount = 0 To Last_omega_down

                                    If Version_Show_Equations Then

                                        Select Case kcount
                                            Case Is = 0
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(6425) & "'/></c></row>")
                                            Case Is = 1
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(6419) & " (+)'/></c></row>")
                                            Case Is = 2
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(6419) & " (-)'/></c></row>")
                                            Case Is = 3
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(6420) & " (+)'/></c></row>")
                                            Case Is = 4
                                                MyXML.MyRow.Add("<row><c><x v='" & lstr(6420) & " (-)'/></c></row>")
                                        End Select

                                        MyXML.MyRow.Add("<row><c><x v='M'/><s v='sd,y'/><x v=' = " & MSD_Tors_X_DOWN(kcount) & " ,M'/><s v='sd,x'/><x v=' = " & MSD_Tors_Y_DOWN(kcount) & " ,N =" & NSED & " ,omega =" & Math.Round(omega_col_down(kcount), 4) & "'/></c></row>")
                                    End If
                                    ' Same running maximum as omega_up, starting from -1.
                                    omega_down = Math.Max(omega_down, omega_col_down(kcount))
                                Next

                                ' Written unconditionally; the down result is rounded to four
                                ' decimals, while the up result above is written unrounded.
                                MyXML.MyRow.Add("<row><c><x v='" & lstr(6426) & Math.Round(omega_down, 4) & "'/></c></row>")
                                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")

                            End If
                        End If
                    Next
                Next
            End If

        End Sub

        ''' <summary>
        ''' Designs one beam's longitudinal bars at three positions, then passes them on to the
        ''' follow-up steps. Beams_Calculate_As_req is called for position 0 into As_required_start,
        ''' 2 into As_required_End and 1 into As_required_middle, so the report lists start, end,
        ''' then middle. Each call takes the code from ConcreteCodes(CurrentConcreteCode). After all
        ''' three, the diameter search, the transfer to the compressed section and the minimum
        ''' diameter recheck run in that order on the same element.
        ''' </summary>
        Public Sub Calculate_Beam_longitudinal_reinf_EC8(ByRef MyCe As ConcreteElement, ByRef MyCode As ConcreteCode, ByRef calcs_resulted As Boolean,
                                                            ByRef MyXML As MyXML_Result, ByRef MyGeneralInfo As ProjectInformation)
            Dim min_D As Double

            Try
                'Calculate Longitudinal Reinf
                With MyXML

                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    .MyRow.Add("<row><c><x v='" & lstr(6415) & MyCe.Name_Elem & "'/></c></row>")
                    .MyRow.Add("<row><c><x v='" & lstr(6122) & "'/></c></row>")
                    .MyRow.Add("<row><c><x v='*************************************************'/></c></row>")
                    .MyRow.Add("<row><c><x v='" & lstr(6123) & "'/></c></row>")
                    .MyRow.Add("<row><c><x v='-----------------------------------------'/></c></row>")

                    ' Each position gets its own progress value: left for the start, right for the
                    ' end and middle for position 1.
                    Beams_Calculate_As_req(MyCe, 0, MyCe.As_required_start, Calc_progress_S_Beam_Left, MyGeneralInfo, ConcreteCodes(CurrentConcreteCode), calcs_resulted, MyXML)

                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    .MyRow.Add("<row><c><x v='" & lstr(6124) & "'/></c></row>")
                    .MyRow.Add("<row><c><x v='-----------------------------------------'/></c></row>")

                    Beams_Calculate_As_req(MyCe, 2, MyCe.As_required_End, Calc_progress_S_Beam_Right, MyGeneralInfo, ConcreteCodes(CurrentConcreteCode), calcs_resulted, MyXML)


                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")

                    .MyRow.Add("<row><c><x v='" & lstr(6125) & "'/></c></row>")
                    .MyRow.Add("<row><c><x v='---------------------------------'/></c></row>")

                    Beams_Calculate_As_req(MyCe, 1, MyCe.As_required_middle, Calc_progress_S_Beam_Middle, MyGeneralInfo, ConcreteCodes(CurrentConcreteCode), calcs_resulted, MyXML)


                    ' min_D receives the diameter by reference; the two later steps are given only
                    ' the element.
                    Call Find_maximum_minimum_Rebar_diameter_EC8(MyCe, min_D)

                    Call pass_reinf_to_compressed_section(MyCe)

                    Call Recheck_All_Sections_And_Pass_Minimum_Diameter_if_less_than_Minimum(MyCe)


                End With

            Catch ex As Exception
                ' Any exception is shown in a message box and swallowed, so the caller goes on to
                ' the next beam with calcs_resulted as the failed step left it.
                MsgBox(ex.ToString)
            End Try

        End Sub

        ''' <summary>
        ''' Runs the frame design in a fixed order: input data rows, beam longitudinal
        ''' reinforcement, joint capacity design with column longitudinal reinforcement for joints 0
        ''' and 1, then beam and column shear reinforcement. Beams come first because the joint step
        ''' reads beam resistances from the same Elements_Beams entries. Frame_Analysis_Type 0 sets
        ''' pasvalue, which reaches the joint and shear steps as their frame-results option.
        ''' </summary>
        Public Sub Calculate_Frame_EC8(ByRef calcs_resulted As Boolean, ByRef optResclice As Boolean, ByRef MyXML As MyXML_Result,
                                       ByRef MCONC As StructuralMaterial(), ByRef MREB As StructuralMaterial(),
                                       ByRef MyGeneralInfo As ProjectInformation, ByRef P3 As Project3D_Deep)

            Dim icount As Integer, jcount As Integer
            Dim kcount As Integer, lcount As Integer
            Dim MyCode As New ConcreteCode

            ' Replaces the new instance with the currently selected code.
            MyCode = ConcreteCodes(CurrentConcreteCode)

            Dim MyI As New ProjectInformation
            Dim Show_Email As String, all_right As Boolean

            ' -1 is the no-result value; each pair is filled by one joint call, the first of a
            ' pair from omega_up and the second from omega_down.
            Dim omega_Column_Clockwise_Loading = -1.0
            Dim omega_Column_Counter_Clockwise_Loading = -1.0

            Dim omega_Column_Down_Clockwise_Loading = -1.0
            Dim omega_Column_Down_Counter_Clockwise_Loading = -1.0

            Dim Has_No_Columns = False, Has_No_Beams = False
            Dim pasvalue As Boolean = False

            If Frame_Analysis_Type = 0 Then
                pasvalue = True
            End If

            MyI = MyGeneralInfo

            'Input data of the results for every beam and column

            Call Create_input_data_for_all_frame_objects(MyI, MyXML, MyCode)

            'Calculate every beam independently for longitudinal reinforcement

            If Elements_Beams IsNot Nothing Then


                jcount = Elements_Beams.GetUpperBound(0)

                ' For any type other than 1, every beam is designed and detailed individually.
                If Frame_Analysis_Type <> 1 Then
                    For icount = 0 To jcount

                        Call Calculate_Beam_longitudinal_reinf_EC8(Elements_Beams(icount), MyCode, calcs_resulted,
                                                MyXML, MyGeneralInfo)

                        Elements_Beams(icount).Generate_DetailedSections(Sections_Beams, 0, False, optResclice,
                                                                   True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo, P3)

                    Next
                Else

                    ' For type 1, only the first beam gets a longitudinal design; the others are
                    ' detailed through Generate_DetailedSectionsSimple using the type of their own
                    ' Sections(0).
                    icount = 0

                    Call Calculate_Beam_longitudinal_reinf_EC8(Elements_Beams(icount), MyCode, calcs_resulted,
                                               MyXML, MyGeneralInfo)

                    Elements_Beams(icount).Generate_DetailedSections(Sections_Beams, 0, False, optResclice,
                                                               True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo, P3)


                    ' Skipped when the frame holds a single beam.
                    If jcount > 0 Then
                        For icount = 1 To jcount
                            Elements_Beams(icount).Generate_DetailedSectionsSimple(Elements_Beams(icount).Sections(0).Type, False, optResclice, True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo, P3)
                        Next
                    End If

                End If

            End If

            If Elements_Columns IsNot Nothing Then

                lcount = Elements_Columns.GetUpperBound(0)

                ' For joint 0, the clockwise value comes back as omega_up, from columns whose
                ' Node_index1 is 0, and the counter-clockwise value comes back as omega_down, from
                ' columns whose Node_index2 is 0.
                Call Capacity_design_EC8_for_each_joint(0, omega_Column_Clockwise_Loading,
                                                        omega_Column_Counter_Clockwise_Loading, MyI, Has_No_Columns,
                                                        Has_No_Beams, MyCode, calcs_resulted, pasvalue, MyXML)


                ' Designs each column starting at joint 0 with mode 0; skipped when the joint
                ' returned no omega, e.g. because it had no beams or no columns.
                If omega_Column_Clockwise_Loading > -1.0 Then
                    For kcount = 0 To lcount
                        If Elements_Columns(kcount).Node_index1 = 0 Then

                            Calculate_column_longitudinal_Reinf_EC8(Elements_Columns(kcount), omega_Column_Clockwise_Loading,
                                                                    MyCode, calcs_resulted, MyI, all_right, Show_Email, 0, MyXML)
                            Elements_Columns(kcount).Generate_DetailedSections(Sections_Columns, 2, True, optResclice,
                                                                           True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo, P3)

                        End If

                    Next
                End If

                ' Columns ending at joint 0 are designed with mode 1 and the counter-clockwise
                ' omega.
                If omega_Column_Counter_Clockwise_Loading > -1.0 Then
                For kcount = 0 To lcount
                    If Elements_Columns(kcount).Node_index2 = 0 Then

                        Calculate_column_longitudinal_Reinf_EC8(Elements_Columns(kcount), omega_Column_Counter_Clockwise_Loading,
                                                            MyCode, calcs_resulted,
                                                                MyI, all_right, Show_Email, 1, MyXML)
                        Elements_Columns(kcount).Generate_DetailedSections(Sections_Columns, 2, True, optResclice,
                                                                           True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo, P3)


                    End If
                Next
                End If

                ' Joint 1 repeats the same pattern; this call overwrites Has_No_Columns and
                ' Has_No_Beams.
                Call Capacity_design_EC8_for_each_joint(1, omega_Column_Down_Clockwise_Loading,
                                                         omega_Column_Down_Counter_Clockwise_Loading, MyI,
                           Has_No_Columns, Has_No_Beams, MyCode, calcs_resulted, pasvalue, MyXML)


                ' Mode 0 is used for columns whose Node_index1 is 1.
                If omega_Column_Down_Clockwise_Loading > -1.0 Then
                    For kcount = 0 To lcount
                        If Elements_Columns(kcount).Node_index1 = 1 Then

                            Call Calculate_column_longitudinal_Reinf_EC8(Elements_Columns(kcount), omega_Column_Down_Clockwise_Loading,
                                                                     MyCode, calcs_resulted, MyI, all_right, Show_Email, 0, MyXML)
                            Call Elements_Columns(kcount).Generate_DetailedSections(Sections_Columns, 2, True, optResclice,
                                                                             True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo, P3)

                        End If
                    Next
                End If

                ' Mode 1 is used for columns whose Node_index2 is 1.
                If omega_Column_Down_Counter_Clockwise_Loading > -1.0 Then
                For kcount = 0 To lcount
                    If Elements_Columns(kcount).Node_index2 = 1 Then
                        Call Calculate_column_longitudinal_Reinf_EC8(Elements_Columns(kcount), omega_Column_Down_Counter_Clockwise_Loading,
                                                                 MyCode, calcs_resulted, MyI, all_right, Show_Email, 1, MyXML)

                        Call Elements_Columns(kcount).Generate_DetailedSections(Sections_Columns, 2, True, optResclice,
                                                                           True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo, P3)

                    End If
                Next
                End If
            End If

            ' Shear design runs after all longitudinal design, for beams first and then for all
            ' columns, and is called whether or not either element array exists.
            Call Calculate_beams_shear_reinf_EC8(Elements_Beams, Elements_Columns, calcs_resulted, MyCode, pasvalue, MyXML, True, MCONC, MREB, MyGeneralInfo, P3)
            Call Calculate_shear_reinf_for_ALL_columns_EC8(Elements_Columns, Elements_Beams, calcs_resulted, MyCode, pasvalue, MyXML, MCONC, MREB, MyGeneralInfo, P3)

        End Sub

    End Class


End Module
