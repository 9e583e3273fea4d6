' Holds the shared solver settings for reinforced-concrete design and the routines that fill and
' convert them. One module-level RCsolver instance carries the option values, their code constants
' and label strings. CreateDefaultProject resets codes, materials, bars, sections, elements and
' seismic choices in a fixed order. The Pass_Sections routines copy a chosen library section into
' an element's section slots, adding design strengths from the current concrete code. The
' module-level unit routines convert every section, element, joint and node in place and clear
' IsCalculated so that earlier results are not reused.
Partial Module MOD_RCsolver_Calculations

    ''' <summary>
    ''' Single shared solver instance. The unit-conversion routines below read its RebarStandard and
    ''' clear its IsCalculated flag.
    ''' </summary>
    Public MyRCsolver As New RCsolver
    Public Version_Show_Equations As Boolean = True

    ''' <summary>
    ''' View selector codes run from 0 to 10 without overlap, so one integer can name a projection,
    ''' a visibility filter or a force diagram.
    ''' </summary>
    Public Const btn_view_top As Integer = 0
    Public Const btn_view_side As Integer = 1
    Public Const btn_view_front As Integer = 2

    Public Const btn_view_All As Integer = 3   'βλεπω ολοκληρο το αντικείμενον
    Public Const btn_view_Conc As Integer = 4  'βλεπω μονο σκυροδεμα
    Public Const btn_view_Reinf As Integer = 5 'βλεπω μονο οπλισμους
    Public Const btn_view_Axis As Integer = 6   'βλεπω μονο Αξονες
    Public Const btn_view_Outline As Integer = 7 'βλεπω μονο Περιγραμμα

    Public Const btn_view_Moment As Integer = 8  'View Moment
    Public Const btn_view_Shear As Integer = 9 'View Shear
    Public Const btn_view_AxialForce As Integer = 10 'View Axial force

    Partial Public Class RCsolver

        ''' <summary>
        ''' Holds RebarStandardUSA or RebarStandardEU. The constructor sets EU, and
        ''' ModifyUnits_RcSolver passes this value when it snaps section bars to the closest
        ''' standard sizes.
        ''' </summary>
        Public RebarStandard As Integer

        Public MySpectrum As Spectrum 'EC8
        Public q_behavior As Double
        Public UserDefined_q As Boolean = False
        Public T_in_Frame_plane As Double
        Public T_out_of_Frame_plane As Double
        Public Defined_Problem_Type As Boolean = False
        Public DesignSpectrum As Spectrum
        Public Ductility As Integer

        Public Const Design_Mode As Integer = 0
        Public Const Design_Mode_Charts As Integer = 1
        Public Const Check_Mode As Integer = 2
        ''' <summary>
        ''' Starts in Design_Mode_Charts (1), not Design_Mode (0).
        ''' </summary>
        Public Program_Mode As Integer = Design_Mode_Charts
        Public Const RebarStandardUSA As Integer = 1
        Public Const RebarStandardEU As Integer = 2

        Public CurrentConcreteCode As Integer

        ''' <summary>
        ''' Meant to hold one of the Mode_ values below, which are 0, 1 and 2.
        ''' </summary>
        Public GeneralMode As Integer
        Public Const Mode_Design As Integer = 0
        Public Const Mode_Analysis As Integer = 1
        Public Const Mode_SectionAnalysis As Integer = 2

        ''' <summary>
        ''' Problem_Type and Problem_Type_Str are set together in CreateDefaultProject, so the code
        ''' and its label stay in step.
        ''' </summary>
        Public Problem_Type As Integer
        Public Problem_Type_Str As String

        Public Const Problem_Type_Beams As Integer = 0
        Public Const Problem_Type_Slabs As Integer = 1
        Public Const Problem_Type_Columns As Integer = 2
        Public Const Problem_Type_Walls As Integer = 3
        Public Const Problem_Type_LightWalls As Integer = 4
        Public Const Problem_Type_Joint As Integer = 5
        Public Const Problem_Type_Footing As Integer = 6
        Public Const problem_Type_Frame As Integer = 7
        ''' <summary>
        ''' Kept at 100, well apart from the member-type codes 0 to 7, so an undefined problem
        ''' cannot collide with a real type.
        ''' </summary>
        Public Const Problem_Type_Not_Defined As Integer = 100


        ''' <summary>
        ''' These English defaults are overwritten by Public_String_Localization with entries from
        ''' the report string table.
        ''' </summary>
        Public Problem_Type_Beams_Str As String = "Single beam"
        Public Problem_Type_Slabs_Str As String = "Single slab"
        Public Problem_Type_Columns_Str As String = "Single column"
        Public Problem_Type_Walls_Str As String = "Single Wall"
        Public Problem_Type_LightWalls_Str As String = "Lightly reinforced wall"
        Public Problem_Type_Joint_Str As String = "Beam - column joint"
        Public Problem_Type_Frame_Str As String = "Frame"
        Public Problem_Type_Not_Defined_Str As String = "Not defined"

        'Seismic

        Public SoilClass As Integer

        ''' <summary>
        ''' SoilClass codes run from 0 to 6, and CreateDefaultProject starts with SC_A.
        ''' </summary>
        Public Const SC_A As Integer = 0
        Public Const SC_B As Integer = 1
        Public Const SC_C As Integer = 2
        Public Const SC_D As Integer = 3
        Public Const SC_E As Integer = 4
        'EC8 3.0
        Public Const SC_S1 As Integer = 5
        Public Const SC_S2 As Integer = 6

        ''' <summary>
        ''' The default project sets Ductility to 0, which is the value of DCL.
        ''' </summary>
        Public Const DCL As Integer = 0
        Public Const DCM As Integer = 1
        Public Const DCH As Integer = 2

        Public Allow_Low_Ductility As Boolean

        Public Damping_n As Double
        ''' <summary>
        ''' Damp_Integer holds an index code 0 to 4 and Damping_Ratio holds the matching percentage.
        ''' Index n pairs with a value of n + 3, so Damp_Int_3 (0) pairs with Damp_3 (3.0).
        ''' </summary>
        Public Damp_Integer As Integer
        Public Damping_Ratio As Double
        Public Const Damp_Int_3 As Integer = 0
        Public Const Damp_Int_4 As Integer = 1
        Public Const Damp_Int_5 As Integer = 2
        Public Const Damp_Int_6 As Integer = 3
        Public Const Damp_Int_7 As Integer = 4
        Public Const Damp_3 As Double = 3
        Public Const Damp_4 As Double = 4
        Public Const Damp_5 As Double = 5
        Public Const Damp_6 As Double = 6
        Public Const Damp_7 As Double = 7

        'EC8 3.2.2.2
        Public SpectrumType As Integer
        ''' <summary>
        ''' SpectrumType takes Type_1 (0) or Type_2 (1), and CreateDefaultProject sets Type_1.
        ''' </summary>
        Public Const Type_1 As Integer = 0
        Public Const Type_2 As Integer = 1

        'EC8 Table 3.1
        Public Peak_GR_Acc As Double
        ''' <summary>
        ''' The index code and the acceleration value pair up by position: 0 with 0.16, 1 with 0.24
        ''' and 2 with 0.36. Callers must change both fields together, as CreateDefaultProject does.
        ''' </summary>
        Public Peak_Gr_Acc_Int As Integer
        Public Const Peak_Gr_Acc_Double_016 As Double = 0.16
        Public Const Peak_Gr_Acc_Double_024 As Double = 0.24
        Public Const Peak_Gr_Acc_Double_036 As Double = 0.36

        Public Const Peak_Gr_Acc_Int_016 As Integer = 0
        Public Const Peak_Gr_Acc_Int_024 As Integer = 1
        Public Const Peak_Gr_Acc_Int_036 As Integer = 2

        'Seismic behavior
        Public StructuralSystem As Integer
        ''' <summary>
        ''' StructuralSystem codes run from 0 to 4, and the default project uses SS_Frame.
        ''' </summary>
        Public Const SS_Frame As Integer = 0
        Public Const SS_Wall As Integer = 1
        Public Const SS_Dual_Frame As Integer = 2
        Public Const SS_Dual_Wall As Integer = 3
        Public Const SS_InvertedPendum As Integer = 4

        Public Irregularity As Integer
        Public Irreg_InPlan As Boolean
        Public Irreg_InElevation As Boolean

        ''' <summary>
        ''' Code_Selected holds one of the three Code_Selected_ values. PassConcreteCodeSettings and
        ''' CreateDefaultProject are the shown writers.
        ''' </summary>
        Public Code_Selected As Integer
        Public Const Code_Selected_EC2 As Integer = 0
        Public Const Code_Selected_EC8 As Integer = 1
        Public Const Code_Selected_ACI As Integer = 2
        Public Code_Selected_EC2_Str As String = "Eurocode 2"
        Public Code_Selected_EC8_Str As String = "Eurocode 8"
        Public Code_Selected_ACI_Str As String = "ACI 318-11"
        Public Code_Selected_AS3600_Str As String = "AS 3600-2009"

        ''' <summary>
        ''' Catalogue codes 0 to 31. National_Annex_Selected takes one of these, and the default
        ''' project sets Code_EC2_Greek (21).
        ''' </summary>
        Public Const Code_ACI_318 As Integer = 0
        Public Const Code_EC2_GENERAL As Integer = 1
        Public Const Code_EC2_German As Integer = 2
        Public Const Code_EC2_Cyprus As Integer = 3
        Public Const Code_EC2_French As Integer = 4
        Public Const Code_EC2_Austrian As Integer = 5
        Public Const Code_EC2_Italian As Integer = 6
        Public Const Code_EC2_Netherlands As Integer = 7
        Public Const Code_EC2_Czech As Integer = 8
        Public Const Code_EC2_Belgium As Integer = 9
        Public Const Code_EC2_Slovakian As Integer = 10
        Public Const Code_EC2_Danish As Integer = 11
        Public Const Code_EC2_Finish As Integer = 12
        Public Const Code_EC2_Swedish As Integer = 13
        Public Const Code_EC8_Greek As Integer = 14
        Public Const Code_EC8_Italian As Integer = 15
        Public Const Code_EC8_Austrian As Integer = 16
        Public Const Code_EC8_Bulgarian As Integer = 17
        Public Const Code_EC8_Cyprus As Integer = 18
        Public Const Code_EC8_Slovenian As Integer = 19
        Public Const Code_EC8_French As Integer = 20
        Public Const Code_EC2_Greek As Integer = 21
        Public Const Code_EC2_UK As Integer = 22
        Public Const Code_AS3600 As Integer = 23
        Public Const Code_CN As Integer = 24
        Public Const Code_ACI_318_2019 As Integer = 25
        Public Const Code_AS3600_2018 As Integer = 26
        Public Const Code_AREMA_2015 As Integer = 27
        Public Const Code_IS456_2000 As Integer = 28
        Public Const Code_CSA_A23_3_19 As Integer = 29
        Public Const CODE_AREMA_2021 As Integer = 30
        Public Const Code_EC2_SINGAPORE As Integer = 31

        Public National_Annex_Selected As Integer

        Public Greek_Annex_Str As String = "Greek National Annex"
        Public Italian_Annex_Str As String = "Italian National Annex"
        Public German_Annex_Str As String = "German National Annex"
        Public Cyprus_Annex_Str As String = "Cyprus National Annex"
        Public French_Annex_Str As String = "French National Annex"
        Public Austrian_Annex_Str As String = "Austrian National Annex"
        Public Bulgarian_Annex_Str As String = "Bulgarian National Annex"
        Public Slovenian_Annex_Str As String = "Slovenian National Annex"
        Public UK_Annex_Str As String = "United Kingdom National Annex"
        Public Netherlands_Annex_Str As String = "Netherlands National Annex"
        Public Czech_Annex_Str As String = "Czech National Annex"
        Public Belgium_Annex_Str As String = "Belgium National Annex"
        Public Slovakian_Annex_Str As String = "Slovakian National Annex"
        Public Danish_Annex_Str As String = "Danish National Annex"
        Public Finish_Annex_Str As String = "Finish National Annex"
        Public Swedish_Annex_Str As String = "Swedish National Annex"

        Public ACI_Annex_Str As String = "ACI 318-11 (US)"
        Public AS3600_Annex_Str As String = "AS 3600-2009 (Australia)"
        Public CN_Annex_Str As String = "CN (China)"



        ''' <summary>
        ''' These counters are handed to the SetDefault routines in CreateDefaultProject together
        ''' with their element arrays.
        ''' </summary>
        Public number_of_columns As Integer = 0
        Public number_of_beams As Integer = 0
        Public number_of_slabs As Integer = 0
        Public number_of_footings As Integer = 0
        Public number_of_walls As Integer = 0

        'FRAME
        Public General_member_index As Integer = 0
        ''' <summary>
        ''' Left and right column slots are 0 and 1, separate from the 0 to 10 member position codes
        ''' that follow.
        ''' </summary>
        Public Const Column_index_left As Integer = 0
        Public Const Column_index_right As Integer = 1

        Public Const Beam_center As Integer = 0
        Public Const Beam_left As Integer = 1
        Public Const Beam_left_back As Integer = 2
        Public Const Beam_left_front As Integer = 3

        Public Const Column_left_up As Integer = 4
        Public Const Column_left_down As Integer = 5

        Public Const Beam_right As Integer = 6
        Public Const Beam_right_back As Integer = 7
        Public Const Beam_right_front As Integer = 8

        Public Const Column_right_up As Integer = 9
        Public Const Column_right_down As Integer = 10

        ''' <summary>
        ''' Holds progress text for each beam, column and slab location during calculation.
        ''' </summary>
        Public Calc_progress_S_Beam_Left As String
        Public Calc_progress_S_Beam_Middle As String
        Public Calc_progress_S_Beam_Right As String
        Public Calc_progress_S_Column_top As String
        Public Calc_progress_S_Column_bot As String


        Public Calc_progress_S_Column_Shear_Top As String
        Public Calc_progress_S_Column_Shear_Bot As String

        Public Calc_progress_S_Slab As String
        Public Calc_progress_S_Slab_Shear As String

        'Concrete TIES

        Public gm As Double = 2.5
        Public fc_ft As Double = 10

        'ROC
        Public Const Xdirection As Integer = 0
        ''' <summary>
        ''' Direction codes: X is 0 and Y is 1.
        ''' </summary>
        Public Const Ydirection As Integer = 1

        Public TempECHO As String

        Public Const BeamSection As Integer = 0
        ''' <summary>
        ''' These match the Type cases in Pass_Sections_used_to_Elements and the arguments given to
        ''' New ConcreteSection: 0 for beams and 1 for columns.
        ''' </summary>
        Public Const ColumnSection As Integer = 1


        ''' <summary>
        ''' Clears IsCalculated so a new solver never reports results it has not computed, and
        ''' starts with the EU rebar standard.
        ''' </summary>
        Public Sub New()

            IsCalculated = False

            RebarStandard = RebarStandardEU
        End Sub

        ''' <summary>
        ''' ACI is tested before EC2. If the code is neither, Code_Selected becomes 0, which is the
        ''' same value as Code_Selected_EC2. The index is stored in CurrentConcreteCode, and the
        ''' Pass_Sections routines later read partial factors through it.
        ''' </summary>
        Public Sub PassConcreteCodeSettings(ByRef CC As ConcreteCode, ByRef ConcCodeIndex As Integer)
            Dim temp_ConcreteCode As Integer = ConcCodeIndex
            Dim temp_Code_selected As Integer = 0
            If CC.IsACI Then
                temp_Code_selected = Code_Selected_ACI
            ElseIf CC.IsEC2 Then
                temp_Code_selected = Code_Selected_EC2
            End If
            Code_Selected = temp_Code_selected

            CurrentConcreteCode = temp_ConcreteCode

        End Sub
        ''' <summary>
        ''' Order matters here. Materials must exist before the default sections are built from
        ''' P3.Concrete and P3.RebarSteel, and sections are created before the elements that refer
        ''' to them. Every seismic and code setting is then reset to a fixed default.
        ''' </summary>
        Public Sub CreateDefaultProject(ByRef MyU As Integer, ByRef P3 As Project3D_Deep)

            Dim temp_int As Integer

            SetDefaultConcreteCodes()
            SetDefaultMaterials(MyU, P3)
            Dim Mybars As Rebar() = Rebars()
            SetUpMETRICrebars(Mybars, MyU)


            temp_int = 0
            ' A helper section built with code 0 (BeamSection) fills both the beam and the column
            ' default lists.
            Dim MyConcreteSection As New ConcreteSection(temp_int)

            MyConcreteSection.SetDefaultConcreteSections_for_Beams(Sections_Beams, P3.Concrete, P3.RebarSteel)
            MyConcreteSection.SetDefaultConcreteSections_for_Columns(Sections_Columns, P3.Concrete, P3.RebarSteel)
            Dim MySlab_Section As New Slab_Section
            MySlab_Section.SetDefaultSlabSectionsRC(Sections_Slabs)

            Call SetDefaultBeams(Elements_Beams, number_of_beams)
            Call SetDefaultColumns(Elements_Columns, number_of_columns)

            Dim MySlab As New Slab_RC
            MySlab.SetDefaultSlabs(Elements_Slabs, number_of_slabs)
            SetDefaultSlabReinfStrings(SlabReinforcementDescritions)


            ' Joints and project nodes start from a count of 0.
            Call SetDefaultJoints(Joints, 0)
            Call SetDefaultProjectNodes(Project_nodes, 0)

            StructuralSystem = SS_Frame


            ' The code and annex choices are set together with their label strings. Each string is
            ' copied at this point, so localizing the labels later does not change these copies.
            Code_Selected = Code_Selected_EC2
            Code_Selected_Str = Code_Selected_EC2_Str

            National_Annex_Selected = Code_EC2_Greek
            National_Annex_Selected_Str = Greek_Annex_Str

            Irreg_InPlan = False
            Irreg_InElevation = False
            Irregularity = 0


            Ductility = 0
            Allow_Low_Ductility = True

            UserDefined_q = False
            ' q_behavior starts at 1.0 with UserDefined_q off, and both period values start at
            ' 0.5.
            q_behavior = 1.0

            T_in_Frame_plane = 0.5
            T_out_of_Frame_plane = 0.5

            'Seismic Loads
            SoilClass = SC_A

            Peak_Gr_Acc_Int = Peak_Gr_Acc_Int_016
            Peak_GR_Acc = Peak_Gr_Acc_Double_016

            'Seismic Loads 3.2.2.2
            Damp_Integer = Damp_Int_3
            Damping_Ratio = 3.0
            ' Damping_n is derived from Damping_Ratio, so it has to be computed after the ratio is
            ' set.
            Damping_n = Return_damping_EC8(Damping_Ratio)

            Problem_Type = Problem_Type_Not_Defined
            Problem_Type_Str = Problem_Type_Not_Defined_Str


            SpectrumType = Type_1
            Exit Sub

        End Sub


        ''' <summary>
        ''' Replaces the default English labels with entries 622 to 656 of the report string table.
        ''' Only the EC2 and EC8 code labels and nine annex labels are replaced here, so the others
        ''' keep their defaults. Strings already copied into fields such as Problem_Type_Str keep
        ''' their old text.
        ''' </summary>
        Public Sub Public_String_Localization()

            Problem_Type_Beams_Str = Reports.lstr(622)
            Problem_Type_Slabs_Str = Reports.lstr(623)
            Problem_Type_Columns_Str = Reports.lstr(624)
            Problem_Type_Walls_Str = Reports.lstr(625)
            Problem_Type_LightWalls_Str = Reports.lstr(626)
            Problem_Type_Joint_Str = Reports.lstr(627)
            Problem_Type_Frame_Str = Reports.lstr(628)
            Problem_Type_Not_Defined_Str = Reports.lstr(629)

            Code_Selected_EC2_Str = Reports.lstr(630)
            Code_Selected_EC8_Str = Reports.lstr(631)

            'Greek National Annex
            Greek_Annex_Str = Reports.lstr(632)
            'Italian National Annex
            Italian_Annex_Str = Reports.lstr(633)
            'German Nationak Annex
            German_Annex_Str = Reports.lstr(634)
            'Cyprus Nationak Annex
            Cyprus_Annex_Str = Reports.lstr(635)
            'France Nationak Annex
            French_Annex_Str = Reports.lstr(636)
            'Austria Nationak Annex
            Austrian_Annex_Str = Reports.lstr(637)
            'Bulgarian Nationak Annex
            Bulgarian_Annex_Str = Reports.lstr(638)
            'Slovenian Nationak Annex
            Slovenian_Annex_Str = Reports.lstr(639)
            'UK Nationak Annex
            UK_Annex_Str = Reports.lstr(640)



            'Slab Nodes
            Slab_Fixed_All_Str = Reports.lstr(641)
            ' Each slab support label takes the next table entry, from 642 through 656.
            Slab_Free_bot_Str = Reports.lstr(642)
            Slab_Free_right_Str = Reports.lstr(643)
            Slab_Free_top_Str = Reports.lstr(644)
            Slab_Free_left_Str = Reports.lstr(645)

            Slab_Free_right_bot_Str = Reports.lstr(646)
            Slab_Free_right_top_Str = Reports.lstr(647)
            Slab_Free_left_top_Str = Reports.lstr(648)
            Slab_Free_left_bot_Str = Reports.lstr(649)
            Slab_Free_top_bot_Str = Reports.lstr(650)

            Slab_Free_left_right_Str = Reports.lstr(651)

            Slab_Fixed_left_Str = Reports.lstr(652)
            Slab_Fixed_bot_Str = Reports.lstr(653)
            Slab_Fixed_right_Str = Reports.lstr(654)
            Slab_Fixed_top_Str = Reports.lstr(655)

            Slab_Free_All_Str = Reports.lstr(656)


        End Sub

        ''' <summary>
        ''' Only element types 0 (beam) and 1 (column) are handled, and any other type leaves the
        ''' element unchanged. The clamped index is written back to the element. For example,
        ''' Sec_Index 7 with a section list whose upper bound is 4 becomes 4. A negative index is
        ''' not clamped.
        ''' </summary>
        Public Sub Pass_Sections_used_to_Elements(ByRef MyCE As ConcreteElement, ByRef MyI As ProjectInformation)
            Select Case MyCE.Type
                Case 0 'Beams
                    'Fix higher section
                    MyCE.Sec_Index = System.Math.Min(MyCE.Sec_Index, Sections_Beams.GetUpperBound(0))
                    Call Pass_Sections_to_Beams(MyCE, MyCE.Sec_Index, Sections_Beams, MyI)
                Case 1 'Columns
                    'Fix higher section
                    MyCE.Sec_Index = System.Math.Min(MyCE.Sec_Index, Sections_Columns.GetUpperBound(0))
                    Call Pass_Sections_to_Columns(MyCE, MyCE.Sec_Index, Sections_Columns, MyI)

            End Select
        End Sub

        ''' <summary>
        ''' Fills three section slots (0 to 2), each a fresh ConcreteSection loaded from the chosen
        ''' library section. Fcd and Fyd are computed from that source section's Fc and Fy, using
        ''' the partial factors of ConcreteCodes(CurrentConcreteCode). PassConcreteCodeSettings or
        ''' another setter must have chosen that index first.
        ''' </summary>
        Public Sub Pass_Sections_to_Beams(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer, ByRef BeamSections() As ConcreteSection, ByRef MyI As ProjectInformation)

            Dim i As Integer

            'Calculate Fcd and Fyd of all sections

            Dim gConc As Double
            gConc = ConcreteCodes(CurrentConcreteCode).gConc
            Dim gSteel As Double

            Dim acc As Double
            acc = ConcreteCodes(CurrentConcreteCode).acc
            Dim kt As Double
            kt = ConcreteCodes(CurrentConcreteCode).kt
            gSteel = ConcreteCodes(CurrentConcreteCode).gSteel

            ' ReDim without Preserve discards any sections the element held before.
            ReDim MyCE.Sections(2)

            For i = 0 To 2

                MyCE.Sections(i) = New ConcreteSection(0)


                Call CopySections(BeamSections(Section_index), MyCE.Sections(i))
                MyCE.Sections(i).Fcd = Return_Fcd(BeamSections(Section_index).Fc, gConc, acc, kt)

                MyCE.Sections(i).Fyd = Return_Fyd(ConcreteCodes(CurrentConcreteCode), BeamSections(Section_index).Fy, gSteel, MyI)


            Next

        End Sub


        ''' <summary>
        ''' Does the same work as the beam routine, but with two slots built with code 1
        ''' (ColumnSection).
        ''' </summary>
        Public Sub Pass_Sections_to_Columns(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer, ByRef ColumnSections() As ConcreteSection, ByRef MyI As ProjectInformation)

            Dim i As Integer

            'Calculate Fcd and Fyd of all sections

            Dim gConc As Double
            gConc = ConcreteCodes(CurrentConcreteCode).gConc
            Dim gSteel As Double

            Dim acc As Double
            acc = ConcreteCodes(CurrentConcreteCode).acc
            Dim kt As Double
            kt = ConcreteCodes(CurrentConcreteCode).kt
            gSteel = ConcreteCodes(CurrentConcreteCode).gSteel

            ' Columns get two slots, while beams get three and slabs five.
            ReDim MyCE.Sections(1)

            For i = 0 To 1

                MyCE.Sections(i) = New ConcreteSection(1)

                Call CopySections(ColumnSections(Section_index), MyCE.Sections(i))

                MyCE.Sections(i).Fcd = Return_Fcd(ColumnSections(Section_index).Fc, gConc, acc, kt)


                MyCE.Sections(i).Fyd = Return_Fyd(ConcreteCodes(CurrentConcreteCode), ColumnSections(Section_index).Fy, gSteel, MyI)

            Next

        End Sub

        ''' <summary>
        ''' Fills five slab section slots. Unlike beams and columns, Fcd and Fyd come from
        ''' slab-specific routines that receive the element and slot index. The copy into slot i
        ''' runs first, so that slot is already filled when they are called.
        ''' </summary>
        Public Sub Pass_Sections_to_Slabs(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef SlabSections() As Slab_Section, ByRef MyXML As MyXML_Result)

            Dim i As Integer

            'Calculate Fcd and Fyd of all sections

            Dim gConc As Double
            gConc = ConcreteCodes(CurrentConcreteCode).gConc
            Dim gSteel As Double

            Dim acc As Double
            acc = ConcreteCodes(CurrentConcreteCode).acc
            Dim kt As Double
            kt = ConcreteCodes(CurrentConcreteCode).kt
            gSteel = ConcreteCodes(CurrentConcreteCode).gSteel


            ReDim MyCE.Sections(4)

            For i = 0 To 4
                MyCE.Sections(i) = New Slab_Section

                Call Copy_Slab_Sections(SlabSections(Section_index), MyCE.Sections(i))

                MyCE.Sections(i).Fcd = Return_Fcd_Slab(MyCE, i, gConc, acc, kt)
                MyCE.Sections(i).Fyd = Return_Fyd_slab(MyCE, i, gSteel, MyXML)

            Next

        End Sub

        ''' <summary>
        ''' Clamps the slab's section index to the last library entry, for example 9 becomes 3 when
        ''' the upper bound is 3, and then fills its slots.
        ''' </summary>
        Public Sub Pass_Sections_used_to_Slabs(ByRef MyCE As Slab_RC, ByRef MyXML As MyXML_Result)

            'Fix higher section
            MyCE.Sec_Index = System.Math.Min(MyCE.Sec_Index, Sections_Slabs.GetUpperBound(0))
            Call Pass_Sections_to_Slabs(MyCE, MyCE.Sec_Index, Sections_Slabs, MyXML)


        End Sub

        ''' <summary>
        ''' Sizes DetailSec to match Sections and gives each slot a new empty detailed section.
        ''' Sections must already be filled, for example by Pass_Sections_to_Beams, because
        ''' GetUpperBound fails when the array is Nothing.
        ''' </summary>
        Public Sub Generate_DetailedSections(ByRef MyCE As ConcreteElement, ByRef MySEC() As ConcreteSection)
            ReDim MyCE.DetailSec(MyCE.Sections.GetUpperBound(0))
            For I As Integer = 0 To MyCE.Sections.GetUpperBound(0)
                MyCE.DetailSec(I) = New ConcreteDetailedSection

            Next
        End Sub
        ''' <summary>
        ''' Gives a slab one new detailed section per entry in Sections, so it too needs
        ''' Pass_Sections_to_Slabs to run first.
        ''' </summary>
        Public Sub Generate_DetailedSections_slab(ByRef MyCE As Slab_RC, ByRef MySEC() As Slab_Section)

            ReDim MyCE.DetailSec(MyCE.Sections.GetUpperBound(0))
            For I As Integer = 0 To MyCE.Sections.GetUpperBound(0)
                MyCE.DetailSec(I) = New ConcreteDetailedSection
            Next

        End Sub

        ''' <summary>
        ''' Always hands back MyCode.kt unchanged. MyI does not affect the result.
        ''' </summary>
        Public Function Return_kt(ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode) As Double
            'return the DEFAULT kt


            Return MyCode.kt

        End Function

        ''' <summary>
        ''' A negative moment selects top reinforcement. Zero or positive selects bottom, so M = -12
        ''' gives True and M = 0 gives False.
        ''' </summary>
        Public Function Get_If_Top_Reinforcement(ByRef M As Double) As Boolean
            'Έλεγχος αν ο Ροπή για να καθορισθεί επάνω η κάτω θέση του οπλισμού
            If M >= 0 Then
                Get_If_Top_Reinforcement = False
            Else
                Get_If_Top_Reinforcement = True
            End If
        End Function

        ''' <summary>
        ''' Converts Fc from project units into the units of UnitConvert(1), adds 8, and converts
        ''' back. MyI.UnitSystem is 1-based, which is why 1 is subtracted for the array index. When
        ''' the project already uses UnitConvert(1) units, Fc 30 gives 38.
        ''' </summary>
        Public Function Return_Fcm(ByRef MyCE As ConcreteSection, ByRef MyI As ProjectInformation) As Double
            '8MPa in MPa

            Return (MyCE.Fc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc + 8) * (UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc)

        End Function

        ''' <summary>
        ''' This and Return_FcFromMPA use the same formula, scaling by UnitConvert(1).fc over the
        ''' project factor. Return_FcMPA and Return_FcToKsi apply the inverse ratio, so each pair
        ''' undoes the other.
        ''' </summary>
        Public Shared Function Return_FcKsi(ByRef fc As Double, ByRef MyI As ProjectInformation) As Double
            Return fc * UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
        End Function
        Public Shared Function Return_FcMPA(ByRef fc As Double, ByRef MyI As ProjectInformation) As Double
            Return fc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
        End Function
        Public Shared Function Return_FcFromMPA(ByRef fc As Double, ByRef MyI As ProjectInformation) As Double
            Return fc * UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
        End Function
        ''' <summary>
        ''' This is the only instance member of the four converters; the other three are Shared.
        ''' </summary>
        Public Function Return_FcToKsi(ByRef fc As Double, ByRef MyI As ProjectInformation) As Double
            Return fc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
        End Function
    End Class

    ''' <summary>
    ''' n is the 1-based target unit system. The convertor maps from the project's current system in
    ''' MyI to n. Default rebars are rebuilt for n before conversion, so any bar snapping compares
    ''' against bars already in the target units. MyI.UnitSystem is only read here.
    ''' </summary>
    Public Sub ModifyAllRCsolverUnits(ByVal n As Integer, ByVal OptPassClosestBars As Boolean, ByRef MyI As ProjectInformation)
        ' Each failing statement is skipped and the next one runs, so IsCalculated is cleared even
        ' if part of the conversion raised an error.
        On Error Resume Next

        Dim U As UnitConversion = DetermineUnitConvertor(UnitConvert(MyI.UnitSystem - 1), UnitConvert(n - 1))

        SetUpAllDefaultRebars(Rebars(), n, Project3D)

        Call ModifyUnits_RcSolver(U, True, OptPassClosestBars)
        MyRCsolver.IsCalculated = False
    End Sub

    ''' <summary>
    ''' This overload takes the source system U1 directly instead of reading it from the project
    ''' information, and otherwise follows the same steps.
    ''' </summary>
    Public Sub ModifyAllRCsolverUnits(ByVal U1 As Integer, ByVal n As Integer, ByVal OptPassClosestBars As Boolean)
        On Error Resume Next

        Dim U As UnitConversion = DetermineUnitConvertor(UnitConvert(U1 - 1), UnitConvert(n - 1))
        SetUpAllDefaultRebars(Rebars(), n, Project3D)
        Call ModifyUnits_RcSolver(U, True, OptPassClosestBars)
        MyRCsolver.IsCalculated = False
    End Sub

    ''' <summary>
    ''' Converts sections before the elements that use them. Beam and column sections can then be
    ''' snapped to the closest bars of MyRCsolver.RebarStandard. Snapping runs after each section's
    ''' units change, so it works on converted values. Slab sections are converted but never
    ''' snapped. The callers in this module always pass DoRound as True.
    ''' </summary>
    Public Sub ModifyUnits_RcSolver(ByRef U As UnitConversion, ByRef DoRound As Boolean, ByVal OptResetBarsToStandard As Boolean)
        On Error Resume Next
        For Each MyCS As ConcreteSection In Sections_Beams
            MyCS.ModifyUnits(U, DoRound)
            If OptResetBarsToStandard Then
                MyCS.PassClosestUSbars(Rebars(), MyRCsolver.RebarStandard)
            End If
        Next
        For Each MyCS As ConcreteSection In Sections_Columns
            MyCS.ModifyUnits(U, DoRound)
            If OptResetBarsToStandard Then
                MyCS.PassClosestUSbars(Rebars(), MyRCsolver.RebarStandard)
            End If
        Next

        ' Slab sections only get their units changed, with no bar reset.
        For Each MyCS As Slab_Section In Sections_Slabs
            MyCS.ModifyUnits(U, DoRound)
        Next


        ' After the section lists, beam and column elements, joints, nodes and finally slab
        ' elements are converted, each using the same convertor and rounding flag.
        For Each MyCE As ConcreteElement In Elements_Beams
            MyCE.ModifyUnits(U, DoRound)
        Next
        For Each MyCE As ConcreteElement In Elements_Columns
            MyCE.ModifyUnits(U, DoRound)
        Next
        For Each MyCJ As Joint In Joints
            MyCJ.ModifyUnits(U, DoRound)
        Next
        For Each MyN As Node3D In Project_nodes
            MyN.ModifyUnits(U, DoRound)
        Next

        For Each MyR As Slab_RC In Elements_Slabs
            MyR.ModifyUnits(U, DoRound)
        Next


    End Sub

End Module
