' Builds report rows and default model objects for a reinforced-concrete frame checker, and holds
' several design-code formulas. The report writer appends single-cell XML row strings to a shared
' result object in a fixed order: code and material factors, then joints, then every beam and
' column through per-element writers. The default builders fill arrays of elements, joints and
' nodes with fixed geometry, empty loads and either copies of beam section 1 or fresh sections.
' The remaining functions are standalone calculations: spectrum parameters T1, T2, T3 and S picked
' from two tables, a damping correction, a punching resistance converted between unit systems, and
' shear checks where one function's Boolean result is meant to feed the flag argument of the next.
Option Explicit On

Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver

        ''' <summary>
        ''' Appended after lstr(6107) in the code-and-annex report line, so it must be set before
        ''' Create_input_data_for_all_frame_objects runs or that line shows an empty name.
        ''' </summary>
        Public Code_Selected_Str As String
        Public National_Annex_Selected_Str As String
        Public IsCalculated As Boolean

        Public Sub Create_input_data_for_all_frame_objects(ByRef MyI As MODprojectInfo.ProjectInformation,
                                                           ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                                           ByRef MyCode As MOD_ConcreteCode.ConcreteCode)


            Dim Nbeams As Integer
            Dim Ncols As Integer
            Dim Njoints As Integer
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer

            Dim MyType As Integer
            Dim TempStr As String
            Dim IsPlastic As Boolean

            Dim MyKt As Double
            ' kt is fetched once here only to print it in the header; EC2_PunchingStrength reads
            ' MyCode.kt directly instead.
            MyKt = Return_kt(MyI, MyCode)

            ' The two introductory text rows and their blank spacer are emitted only when
            ' equations are hidden.
            If Version_Show_Equations = False Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6156) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6157) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            End If

            ' Each row holds its text in a single-quoted v attribute, so an apostrophe inside the
            ' text would end the attribute early; element and joint names below are passed through
            ' Replace("'", "`") for that reason.
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6107) &
                             Code_Selected_Str & lstr(6108) &
                             National_Annex_Selected_Str &
                             "'/></c></row>")

            MyXML.MyRow.Add("<row><c><x v=' γc = " & MyCode.gConc & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' γs = " & MyCode.gSteel & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' acc = " & MyCode.acc & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6152) & MyKt & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' eRu = " & MyCode.eTension & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")


            ' GetUpperBound gives the last index, so -1 stands for "nothing to write" and a
            ' Nothing array is mapped to the same value; every loop below runs 0 To that bound and
            ' is skipped at -1.
            If Joints IsNot Nothing Then
                Njoints = Joints.GetUpperBound(0)
            Else
                Njoints = -1
            End If


            If Elements_Beams IsNot Nothing Then
                Nbeams = Elements_Beams.GetUpperBound(0)
            Else
                Nbeams = -1
            End If

            If Elements_Columns IsNot Nothing Then
                Ncols = Elements_Columns.GetUpperBound(0)
            Else
                Ncols = -1
            End If

            If Njoints > -1 Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6440) & " '/></c></row>")

                For j = 0 To Njoints

                    ' Appending "" turns a Nothing name into an empty string so Replace has a
                    ' string to work on; a name such as Joint 'A' is written as Joint `A`,
                    ' followed by the node coordinates.
                    MyXML.MyRow.Add("<row><c><x v='" & (Joints(j).Name & "").Replace("'", "`") &
                                        " (x= " & Joints(j).Joint_node.X &
                                        " ,y= " & Joints(j).Joint_node.Y &
                                        " ,z= " & Joints(j).Joint_node.Z &
                                        ") '/></c></row>")

                Next




            End If


            If Nbeams > -1 Then

                ' Beams are written before columns; each gets a blank spacer and a heading row,
                ' then the single-element writer appends its own rows to the same MyXML, passing
                ' True as its third argument.
                For i = 0 To Nbeams


                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6413) & (Elements_Beams(i).Name_Elem & "").Replace("'", "`") & lstr(6414) & " '/></c></row>")

                    Create_input_data_string_for_Single_beam(Elements_Beams(i), MyI, True, MyXML, MyCode)


                Next
            End If

            If Ncols > -1 Then


                For j = 0 To Ncols


                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6413) & (Elements_Columns(j).Name_Elem & "").Replace("'", "`") & lstr(6414) & " '/></c></row>")

                    Create_input_data_string_for_Single_Column(Elements_Columns(j), MyI, True, MyXML, MyCode)


                Next

            End If


            ' The closing row is written even when there are no joints, beams or columns.
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6120) & "'/></c></row>")

        End Sub

        ''' <summary>
        ''' Fills the four ByRef outputs from a lookup: spectr_type 0 or 1 picks the table and
        ''' Soil_type 0 to 4 picks the row. Any other value of either leaves the outputs exactly as
        ''' passed in, so callers should initialise them first. T3 is 2 for every row of table 0 and
        ''' 1.2 for every row of table 1. Example: spectr_type 1, Soil_type 3 gives T1 = 0.1, T2 =
        ''' 0.3, T3 = 1.2, S = 1.8.
        ''' </summary>
        Public Sub Calculate_TB_TC_TD_S_Spectrum_parameters(ByRef Soil_type As Integer,
                                                            ByRef spectr_type As Integer,
                                                            ByRef T1 As Double,
                                                            ByRef T2 As Double,
                                                            ByRef T3 As Double,
                                                            ByRef S As Double)

            Select Case spectr_type

                Case = 0

                    Select Case Soil_type

                        Case = 0
                            T1 = 0.15

                            T2 = 0.4

                            T3 = 2

                            S = 1

                        Case = 1
                            T1 = 0.15

                            T2 = 0.5

                            T3 = 2

                            S = 1.2

                        Case = 2
                            T1 = 0.2

                            T2 = 0.6

                            T3 = 2

                            S = 1.15

                        Case = 3
                            T1 = 0.2

                            T2 = 0.8

                            T3 = 2

                            S = 1.35

                        Case = 4
                            T1 = 0.15

                            T2 = 0.5

                            T3 = 2

                            S = 1.4

                    End Select

                Case = 1

                    Select Case Soil_type

                        Case = 0
                            T1 = 0.05

                            T2 = 0.25

                            T3 = 1.2

                            S = 1

                        Case = 1
                            T1 = 0.05

                            T2 = 0.25

                            T3 = 1.2

                            S = 1.35

                        Case = 2
                            T1 = 0.1

                            T2 = 0.25

                            T3 = 1.2

                            S = 1.5

                        Case = 3
                            T1 = 0.1

                            T2 = 0.3

                            T3 = 1.2

                            S = 1.8

                        Case = 4
                            T1 = 0.05

                            T2 = 0.25

                            T3 = 1.2

                            S = 1.6

                    End Select


            End Select

        End Sub

        ''' <summary>
        ''' Computes sqrt(10 / (5 + D_ratio)) with a lower bound of 0.55. D_ratio 5 gives 1.0, 10
        ''' gives sqrt(10/15) = 0.816, and 30 gives 0.534, which is raised to 0.55. The parameter is
        ''' an Integer, so only whole ratios can be passed; -5 gives Infinity and lower values give
        ''' NaN, which Math.Max does not clamp.
        ''' </summary>
        Public Function Return_damping_EC8(ByRef D_ratio As Integer) As Double

            Return Math.Max(Math.Sqrt(10 / (5 + D_ratio)), 0.55)

        End Function


        ''' <summary>
        ''' Builds the punching resistance from a CRDC factor, a reinforcement ratio, a size factor
        ''' and an axial stress term, floors it at a minimum value, then scales the MPa result by
        ''' 1000 and converts it to the project's units. D is the effective depth and sigma_scp the
        ''' axial stress, both in project units.
        ''' </summary>
        Public Function EC2_PunchingStrength(ByRef plx As Double,
                                             ByRef ply As Double,
                                             ByRef fck As Double,
                                             ByRef fy As Double,
                                             ByRef MyI As MODprojectInfo.ProjectInformation,
                                             ByRef MyCode As MOD_ConcreteCode.ConcreteCode,
                                             ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                             ByRef D As Double,
                                             ByRef IsFooting As Boolean,
                                             ByRef sigma_scp As Double)


            Dim ep As Double
            Dim k_d As Double
            Dim CRDC As Double
            Dim Fcd As Double
            Dim Fyd As Double
            Dim Name_region As String = Nothing
            Dim fsd As Double
            Dim sigma_cp As Double
            Dim VRdc As Double

            ' Footings and other members take CRDC from different helpers; Name_region goes in as
            ' Nothing and is passed ByRef to them.
            If IsFooting = True Then
                CRDC = Return_CRDC_footings(MyCode.gConc, Name_region, MyI, MyXML)
            Else
                CRDC = Return_CRDC(MyCode.gConc, Name_region, MyI, MyXML)
            End If

            Fcd = Return_Fcd(fck, MyCode.gConc, MyCode.acc, MyCode.kt)
            Fyd = Return_Fyd_base(MyCode, fy, MyCode.gSteel, MyI)

            Return_FcMPA(Fcd, MyI)
            Return_FcMPA(Fyd, MyI)
            Dim fck_MPa As Double = Return_FcMPA(fck, MyI)

            ' The ratio is the geometric mean of the two directional ratios, capped at 0.02 and
            ' then at 0.05·Fcd/Fyd. Example: plx 0.004 and ply 0.009 give sqrt(0.000036) = 0.006,
            ' below the 0.02 cap.
            ep = Math.Sqrt(plx * ply)
            ep = Math.Min(ep, 0.02)
            ep = Math.Min((0.05 * Fcd / Fyd), ep)

            ' The size factor needs the depth in millimetres: UnitSystem 2 or above treats D as
            ' centimetres (×10), lower systems as inches (×25.4).
            Dim d_ As Double = D
            If MyI.UnitSystem >= 2 Then
                d_ = d_ * 10
            Else
                d_ = d_ * 25.4
            End If

            ' Example: d_ = 200 mm gives 1 + 1 = 2; d_ = 400 mm gives 1 + 0.707 = 1.707; any depth
            ' below 200 mm is held at the cap of 2.
            k_d = Math.Min(1 + Math.Sqrt(200 / d_), 2.0)

            Dim k As Double = 0.1

            ' The axial stress is divided by ConvFY and converted to MPa before being weighted by
            ' k = 0.1.
            sigma_cp = sigma_scp / MyI.ConvFY
            sigma_cp = Return_FcMPA(sigma_cp, MyI)

            ' Example: ratio 0.01 and fck 25 MPa give (100·0.01·25)^(1/3) = 25^(1/3) = 2.924; with
            ' k_d = 2 that is 5.848·CRDC, plus 0.1·sigma_cp.
            VRdc = CRDC * k_d * ((100 * ep * fck_MPa) ^ (1 / 3)) + k * sigma_cp

            Dim trl As Double
            Dim Vmin As Double

            ' The coefficient drops from 0.00525 to 0.00375 once the depth passes 600 mm.
            If d_ <= 600 Then
                trl = (0.00525)
            Else
                trl = (0.00375)
            End If


            ' Example: k_d = 2 and fck 25 MPa give 0.00525 · 2.828 · 5 = 0.0742 MPa, which
            ' replaces VRdc only if VRdc is smaller.
            Vmin = trl * (k_d ^ (3 / 2)) * Math.Sqrt(fck_MPa)

            VRdc = Math.Max(VRdc, Vmin)

            ' Multiplying the MPa stress by 1000 gives kN per square metre; the converter from
            ' system 2 is applied only for other systems, and the ConvDX squared factor follows.
            VRdc *= 1000

            If MyI.UnitSystem <> 2 Then
                Dim Conv As UnitConversion = DetermineUnitConvertor(2, MyI.UnitSystem)
                VRdc *= Conv.S
            End If

            VRdc *= MyI.ConvDX ^ 2

            Return VRdc

        End Function

        ''' <summary>
        ''' Reallocates the caller's array to N_beams + 1 entries and rebuilds every one, so any
        ''' previous contents are discarded; each entry's Member_Index equals its array position.
        ''' </summary>
        Public Sub SetDefaultBeams(ByRef CE() As ConcreteElement, ByRef N_beams As Integer)
            Dim i As Integer

            ReDim CE(0 To N_beams)

            For i = 0 To N_beams

                CE(i) = New ConcreteElement(0)

                CE(i).Name_Elem = "Beam " & i
                CE(i).Type = 0
                CE(i).L = 3

                CE(i).L_first_bar_Start = 0.015
                CE(i).L_first_bar_End = 0.015

                CE(i).L_offser_Start = 0
                CE(i).L_offset_End = 0

                CE(i).Lcrit_Start = 0
                CE(i).Lcrit_End = 0

                CE(i).Sec_Index = 1

                CE(i).Node_index1 = 0
                CE(i).Node_index2 = 1

                CE(i).P0 = New Node3D
                CE(i).P1 = New Node3D

                ' A 3-unit beam is centred on the origin along X, giving P0.X = -1.5 and P1.X =
                ' 1.5. L and the endpoints are set separately, so changing L later does not move
                ' the nodes.
                CE(i).P0.X = -CE(i).L / 2
                CE(i).P1.X = CE(i).L / 2
                CE(i).P0.Y = 0
                CE(i).P1.Y = 0
                CE(i).P0.Z = 0
                CE(i).P1.Z = 0

                CE(i).Loads_Defined = False
                CE(i).As_required_start = 0
                CE(i).As_required_middle = 0
                CE(i).As_required_End = 0
                CE(i).ReiforcementIsDefined = False

                CE(i).StartLoad_Min = New PointLoading
                CE(i).StartLoad_Max = New PointLoading
                CE(i).MiddleLoad_Min = New PointLoading
                CE(i).MiddleLoad_Max = New PointLoading
                CE(i).EndLoad_Min = New PointLoading
                CE(i).EndLoad_max = New PointLoading

                CE(i).ShearReinfSpacing_NotCritical = 0

                CE(i).Is_Selected = False

                CE(i).Member_Index = i
                CE(i).Is_Active = False

                Dim j As Integer

                ' Beams have three load slots (indices 0 to 2), matching the three sections copied
                ' below; columns use two.
                For j = 0 To 2

                    CE(i).Load_Max(j) = New PointLoading
                    CE(i).Load_Min(j) = New PointLoading

                Next


                ' All three sections are filled from Sections_Beams(1), so that entry must exist
                ' before this runs.
                CopySections(Sections_Beams(1), CE(i).Sections(0))
                CopySections(Sections_Beams(1), CE(i).Sections(1))
                CopySections(Sections_Beams(1), CE(i).Sections(2))

                ' LocalAxes is reset to a one-by-one string array rather than left as Nothing.
                CE(i).LocalAxes = New String(0, 0) {}
                CE(i).IsCalculated = False
            Next


        End Sub

        ''' <summary>
        ''' Same defaults as one entry of SetDefaultBeams, but it replaces the caller's reference
        ''' with a new element named Name and Member_Index 0; changes to the beam defaults should be
        ''' made in both places.
        ''' </summary>
        Public Sub SetDefaultBeam(ByRef CE As ConcreteElement, ByRef Name As String)

            CE = New ConcreteElement(0)

            CE.Name_Elem = Name
            CE.Type = 0
            CE.L = 3

            CE.L_first_bar_Start = 0.015
            CE.L_first_bar_End = 0.015

            CE.L_offser_Start = 0
            CE.L_offset_End = 0

            CE.Lcrit_Start = 0
            CE.Lcrit_End = 0

            CE.Sec_Index = 1

            CE.Node_index1 = 0
            CE.Node_index2 = 1

            CE.P0 = New Node3D
            CE.P1 = New Node3D

            CE.P0.X = -CE.L / 2
            CE.P1.X = CE.L / 2
            CE.P0.Y = 0
            CE.P1.Y = 0
            CE.P0.Z = 0
            CE.P1.Z = 0

            CE.Loads_Defined = False
            CE.As_required_start = 0
            CE.As_required_middle = 0
            CE.As_required_End = 0
            CE.ReiforcementIsDefined = False

            CE.StartLoad_Min = New PointLoading
            CE.StartLoad_Max = New PointLoading
            CE.MiddleLoad_Min = New PointLoading
            CE.MiddleLoad_Max = New PointLoading
            CE.EndLoad_Min = New PointLoading
            CE.EndLoad_max = New PointLoading

            CE.ShearReinfSpacing_NotCritical = 0

            CE.Is_Selected = False

            CE.Member_Index = 0
            CE.Is_Active = False

            Dim j As Integer

            For j = 0 To 2

                CE.Load_Max(j) = New PointLoading
                CE.Load_Min(j) = New PointLoading

            Next


            CopySections(Sections_Beams(1), CE.Sections(0))
            CopySections(Sections_Beams(1), CE.Sections(1))
            CopySections(Sections_Beams(1), CE.Sections(2))

            CE.LocalAxes = New String(0, 0) {}
            CE.IsCalculated = False

        End Sub

        ''' <summary>
        ''' Default column: vertical along Z, centred on the origin (P0.Z = -1.5, P1.Z = 1.5), with
        ''' Sec_Index 0 and two new ConcreteSection(1) objects instead of copies of beam sections.
        ''' </summary>
        Public Sub SetDefaultColumn(ByRef CE As ConcreteElement, ByRef Name As String)


            CE = New ConcreteElement(0)

            CE.Name_Elem = Name
            CE.Type = 1
            CE.L = 3

            CE.L_first_bar_Start = 0.015
            CE.L_first_bar_End = 0.015

            CE.L_offser_Start = 0
            CE.L_offset_End = 0

            CE.Lcrit_Start = 0
            CE.Lcrit_End = 0

            CE.Sec_Index = 0

            CE.Node_index1 = 0
            CE.Node_index2 = 1

            CE.P0 = New Node3D
            CE.P1 = New Node3D

            CE.P0.Z = -CE.L / 2
            CE.P1.Z = CE.L / 2
            CE.P0.Y = 0
            CE.P1.Y = 0
            CE.P0.X = 0
            CE.P1.X = 0

            CE.Loads_Defined = False
            CE.As_required_start = 0
            CE.As_required_middle = 0
            CE.As_required_End = 0
            CE.ReiforcementIsDefined = False

            CE.StartLoad_Min = New PointLoading
            CE.StartLoad_Max = New PointLoading
            CE.MiddleLoad_Min = New PointLoading
            CE.MiddleLoad_Max = New PointLoading
            CE.EndLoad_Min = New PointLoading
            CE.EndLoad_max = New PointLoading

            CE.ShearReinfSpacing_NotCritical = 0

            CE.Is_Selected = False

            CE.Member_Index = 0
            CE.Is_Active = False

            Dim j As Integer

            For j = 0 To 2

                CE.Load_Max(j) = New PointLoading
                CE.Load_Min(j) = New PointLoading

            Next


            ' ReDim Sections(1) leaves two entries, replacing whatever the constructor put there.
            ReDim CE.Sections(1)
            CE.Sections(0) = New ConcreteSection(1)
            CE.Sections(1) = New ConcreteSection(1)

            CE.LocalAxes = New String(0, 0) {}
            CE.IsCalculated = False

        End Sub

        ''' <summary>
        ''' Rebuilds the caller's array with N_cols + 1 columns named "Column 0", "Column 1" and so
        ''' on; like the beam version, earlier contents are discarded.
        ''' </summary>
        Public Sub SetDefaultColumns(ByRef CE() As ConcreteElement, ByRef N_cols As Integer)

            Dim i As Integer

            ReDim CE(0 To N_cols)

            For i = 0 To N_cols

                CE(i) = New ConcreteElement(1)

                CE(i).Name_Elem = "Column " & i
                CE(i).Type = 1
                CE(i).L = 3

                CE(i).L_first_bar_Start = 0.015
                CE(i).L_first_bar_End = 0.015

                CE(i).L_offser_Start = 0
                CE(i).L_offset_End = 0

                CE(i).Lcrit_Start = 0
                CE(i).Lcrit_End = 0

                CE(i).Sec_Index = 0

                CE(i).Node_index1 = 0
                CE(i).Node_index2 = 1

                CE(i).P0 = New Node3D
                CE(i).P1 = New Node3D

                CE(i).P0.Z = -CE(i).L / 2
                CE(i).P1.Z = CE(i).L / 2
                CE(i).P0.Y = 0
                CE(i).P1.Y = 0
                CE(i).P0.X = 0
                CE(i).P1.X = 0

                CE(i).Loads_Defined = False
                CE(i).As_required_start = 0
                CE(i).As_required_middle = 0
                CE(i).As_required_End = 0
                CE(i).ReiforcementIsDefined = False

                CE(i).StartLoad_Min = New PointLoading
                CE(i).StartLoad_Max = New PointLoading
                CE(i).MiddleLoad_Min = New PointLoading
                CE(i).MiddleLoad_Max = New PointLoading
                CE(i).EndLoad_Min = New PointLoading
                CE(i).EndLoad_max = New PointLoading

                CE(i).Is_Selected = False

                CE(i).Member_Index = i
                CE(i).Is_Active = False

                CE(i).ShearReinfSpacing_NotCritical = 0

                Dim j As Integer

                ' Columns get two load slots, matching their two sections.
                For j = 0 To 1

                    CE(i).Load_Max(j) = New PointLoading
                    CE(i).Load_Min(j) = New PointLoading

                Next


                ReDim CE(i).Sections(1)
                CE(i).Sections(0) = New ConcreteSection(1)
                CE(i).Sections(1) = New ConcreteSection(1)

                CE(i).LocalAxes = New String(0, 0) {}
                CE(i).IsCalculated = False
            Next


        End Sub

        ''' <summary>
        ''' Each default joint refers to one beam and one column, both at index 0, and gets a
        ''' Max_bar_diameter of 90 and a node at the origin.
        ''' </summary>
        Public Sub SetDefaultJoints(ByRef J() As Joint, ByRef N_Joints As Integer)

            Dim i As Integer

            ReDim J(0 To N_Joints)

            For i = 0 To N_Joints

                J(i) = New Joint
                J(i).Name = "Joint" & i
                J(i).Is_External_joint = False

                ReDim J(i).Beam_indexes(0)
                J(i).Beam_indexes(0).index = 0
                J(i).Beam_indexes(0).IsAtEnd = False

                ReDim J(i).Column_indexes(0)
                J(i).Beam_indexes(0).IsAtEnd = False
                J(i).Column_indexes(0).index = 0

                J(i).Max_bar_diameter = 90
                J(i).Joint_node = New Node3D

            Next


        End Sub
        ''' <summary>
        ''' Rebuilds the node array with N_Nodes + 1 points, all at the origin.
        ''' </summary>
        Public Sub SetDefaultProjectNodes(ByRef N() As Node3D, ByRef N_Nodes As Integer)
            Dim i As Integer

            ReDim N(0 To N_Nodes)


            For i = 0 To N_Nodes

                N(i) = New Node3D
                N(i).X = 0
                N(i).Y = 0
                N(i).Z = 0

            Next
        End Sub


        ''' <summary>
        ''' Returns False only when the shear load is at most half of PHI·Vuc and H is below 75 cm
        ''' expressed in project units. SizeInCM is the ratio of the Dx factors of UnitConvert(1)
        ''' and the project's entry, which is indexed by UnitSystem - 1, so UnitSystem must be at
        ''' least 1. Example: Load_V 40, PHI 0.7 and Vuc 100 give a limit of 35, so 40 returns True.
        ''' </summary>
        Function AS_ShearReinforcement_needed(ByRef H As Double,
                                              ByRef Load_V As Double,
                                              ByRef Vuc As Double,
                                              ByRef PHI As Double,
                                              ByRef MyI As MODprojectInfo.ProjectInformation) As Boolean


            Dim SizeInCM As Double
            SizeInCM = UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx

            If Load_V <= 0.5 * PHI * Vuc Then

                If H >= 75 * SizeInCM Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return True

            End If

        End Function

        ''' <summary>
        ''' Returns True when the load is within PHI·Vuc. When ShearReinfNeeded is False no Return
        ''' is reached and the function yields the Boolean default, False.
        ''' </summary>
        Function AS_MinimumShearReinf_needed(ByRef Load_V As Double,
                                             ByRef Vuc As Double,
                                             ByRef PHI As Double,
                                             ByRef ShearReinfNeeded As Boolean) As Boolean

            If ShearReinfNeeded = True Then

                If Load_V <= PHI * Vuc Then

                    Return True

                Else
                    Return False
                End If

            End If


        End Function

        ''' <summary>
        ''' The spacing limit is the smaller of a fraction of the depth term and a fixed length.
        ''' That is 0.5 and 30 units without minimum reinforcement, 0.75 and 50 with it. The depth
        ''' term is H - RStop(0).C.
        ''' </summary>
        Function AS_Max_Shear_Reinf_Spacing(ByRef C As ConcreteSection,
                                            ByRef MinShearReinfNeeded As Boolean,
                                            ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            Dim SizeInCM As Double
            SizeInCM = UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx


            If MinShearReinfNeeded = False Then

                ' Example with ConvFY and SizeInCM both 1: H 60 and top cover 5 give 0.5 · 55 =
                ' 27.5, which is below 30, so 27.5 is returned.
                Return Math.Min((0.5 * (C.H - C.RStop(0).C) * MyI.ConvFY), (SizeInCM * 30))

            Else

                Return Math.Min((0.75 * (C.H - C.RStop(0).C) * MyI.ConvFY), (SizeInCM * 50))

            End If

        End Function


        ''' <summary>
        ''' Returns 0.2·Fc times a shear area, scaled by ConvFY. Type 0 uses the flange width Bf,
        ''' type 4 uses the full circle of diameter H with no cover deducted, and every other type
        ''' uses the web Tw; OptLookAtBot picks the bottom or top cover for the depth. Example: Tw
        ''' 30, H 60, bottom cover 5 give 1650, and Fc 3 then gives 990.
        ''' </summary>
        Function AS_Maximum_Shear_Strength(ByRef C As ConcreteSection,
                                           ByRef MyI As MODprojectInfo.ProjectInformation,
                                           ByRef OptLookAtBot As Boolean) As Double

            Dim Ash As Double

            Select Case C.Type

                Case = 0

                    If OptLookAtBot = True Then
                        Ash = C.Bf * (C.H - C.RSbot(0).C)
                    Else
                        Ash = C.Bf * (C.H - C.RStop(0).C)
                    End If

                Case = 4
                    Ash = (Math.PI / 4) * (C.H ^ 2)
                Case Else

                    If OptLookAtBot = True Then
                        Ash = C.Tw * (C.H - C.RSbot(0).C)
                    Else
                        Ash = C.Tw * (C.H - C.RStop(0).C)
                    End If

            End Select

            Return (0.2 * C.Fc * Ash * MyI.ConvFY)


        End Function


        ''' <summary>
        ''' Finds the effective depth and tension steel on the chosen face, gets a concrete shear
        ''' value from AS3600_2018_Return_Vuc and scales it by the shear area. Ast is an output:
        ''' whatever the caller passed is overwritten.
        ''' </summary>
        Function AS3600_2018_BeamConcreteShearStrength(ByRef C As ConcreteSection,
                                                       ByRef N As Double,
                                                       ByRef M As Double,
                                                       ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                                       ByRef OptionWriteXML As Boolean,
                                                       ByRef MyI As MODprojectInfo.ProjectInformation,
                                                       ByRef OptLookAtBot As Boolean,
                                                       ByRef Vx As Double,
                                                       ByRef Esteel As Double,
                                                       ByRef Asv As Double,
                                                       ByRef Asvmin As Double,
                                                       ByRef Ast As Double) As Double


            Dim Ash As Double
            Dim Avs As Double
            Dim De As Double
            Dim bw As Double
            Dim Nu_kN As Double
            Dim Mu_KNm As Double

            Dim SizeConvFc As Double
            SizeConvFc = UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc

            Dim Ql As Integer = MyI.UnitSystem

            ' Circular sections (type 4) always use the top cover for the depth and ask for the
            ' top-side shear area, whatever OptLookAtBot says.
            If C.Type <> 4 Then
                Avs = AS_ReturnConcreteShearArea(C, OptLookAtBot, MyXML, MyI)
                If OptLookAtBot = False Then
                    Ash = C.Tw * (C.H - C.RStop(0).C)
                    De = (C.H - C.RStop(0).C)

                Else
                    Ash = C.Tw * (C.H - C.RSbot(0).C)
                    De = (C.H - C.RSbot(0).C)
                End If
            Else

                Ash = (Math.PI / 4) * ((C.H - C.RStop(0).C) ^ 2)
                De = (C.H - C.RStop(0).C)
                Avs = AS_ReturnConcreteShearArea(C, False, MyXML, MyI)

            End If


            Nu_kN = N
            bw = Ash

            If MyI.UnitSystem <> 2 Then
                Dim Conv As UnitConversion = DetermineUnitConvertor(UnitConvert(MyI.UnitSystem - 1), UnitConvert(1))
                Nu_kN *= Conv.F
                bw *= Conv.A

            End If

            bw *= 100

            ' The shear depth is the larger of 0.9·De and 0.72·H; example: H 60 and cover 5 give
            ' De 55, so 0.9·55 = 49.5 beats 0.72·60 = 43.2.
            Dim dv As Double
            dv = 0.9 * De
            dv = Math.Max(dv, 0.72 * C.H)


            Dim Beta1 As Double

            Beta1 = Math.Min(C.Fc * SizeConvFc, 4) ^ (1 / 3)
            Beta1 = 1 / Beta1


            ' Tension steel is one bar's area times the bar count in the first layer of the face
            ' being checked.
            If C.Type <> 4 Then

                If OptLookAtBot = True Then
                    Ast = C.RSbot(0).R.Ast * C.RSbot(0).N
                Else
                    Ast = C.RStop(0).R.Ast * C.RStop(0).N
                End If
            Else

                If OptLookAtBot = True Then
                    Ast = C.RSbot(0).R.Ast * C.RSbot(0).N
                Else
                    Ast = C.RStop(0).R.Ast * C.RStop(0).N
                End If

            End If


            Dim Vu01 As Double

            ' The returned value is multiplied by the shear area Avs and ConvFY to give the force;
            ' dv, Ast and the other arguments are passed ByRef.
            Vu01 = AS3600_2018_Return_Vuc(C.Fc, MyXML, MyI,
                                          M, Vx, N, dv, Ast, Esteel,
                                          OptionWriteXML, Asv, Asvmin)


            Vu01 *= Avs * MyI.ConvFY


            ' Rounding to three decimals applies only to the report row; the unrounded value is
            ' returned.
            If OptionWriteXML = True Then
                MyXML.Add_SimpleEqual("V", "uc", CStr(Math.Round(Vu01, 3)), MyI.UnitF)
            End If


            Return Vu01

        End Function

    End Class

End Module
