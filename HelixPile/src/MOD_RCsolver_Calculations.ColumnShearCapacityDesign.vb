Option Explicit On
Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver
        ''' <summary>
        ''' Finds the capacity-design shears Vx and Vy of MyCols(Current_Column) from the column
        ''' moment capacities at its two ends and the beam capacities at its nodes. Current_Column
        ''' must be a valid index of MyCols.
        ''' </summary>
        Public Sub Column_Shear_Capacity_Design(ByRef MyCols() As ConcreteElement,
                                               ByRef MyBeams() As ConcreteElement,
                                               ByRef Current_Column As Integer,
                                               ByRef Vx As Double,
                                               ByRef Vy As Double,
                                               ByRef Hclear As Double,
                                               ByRef GRD As Double,
                                               ByRef MyCode As ConcreteCode,
                                               ByRef OptUseFrameRes As Boolean,
                                               ByRef MCONC() As StructuralMaterial,
                                               ByRef MREB() As StructuralMaterial,
                                               ByRef MyGeneralInfo As ProjectInformation,
                                               ByRef P3 As Project3D_Deep)

            Dim K As Integer
            Dim ColumnsNumber As Integer
            Dim BeamsNumber As Integer
            Dim CurTheta As Double

            ' Top and Bot hold the column capacities used in the shear formula. The Other slots
            ' receive the outputs for the end not needed here and are overwritten by each call.
            Dim MRD_col_Top_X As Double = 0.0#
            Dim MRD_col_Bot_X As Double = 0.0#
            Dim MRD_col_Top_Y As Double = 0.0#
            Dim MRD_col_Bot_Y As Double = 0.0#

            Dim MRD_col_Other_X As Double = 0.0#
            Dim MRD_col_Other_Y As Double = 0.0#

            ' The _dwn totals collect beams found through the beam's own Node_index1, and the _up
            ' totals collect beams found through its Node_index2. Which end of the column the beam
            ' meets plays no part in that choice.
            Dim MRD_col_Top_up_X As Double = 0.0#
            Dim MRD_col_Bot_up_X As Double = 0.0#
            Dim MRD_col_Top_up_Y As Double = 0.0#
            Dim MRD_col_Bot_up_Y As Double = 0.0#

            Dim MRD_col_Top_dwn_X As Double = 0.0#
            Dim MRD_col_Bot_dwn_X As Double = 0.0#
            Dim MRD_col_Top_dwn_Y As Double = 0.0#
            Dim MRD_col_Bot_dwn_Y As Double = 0.0#


            Dim Sum_MRD_beam_X As Double = 0.0#
            Dim Sum_MRD_beam_Y As Double = 0.0#
            ' Set when any beam end meets the column's Node_index2. It decides which end factor is
            ' reduced in the EC8 routine.
            Dim Have_beams_up As Boolean = False

            ' GetUpperBound gives the last index, not the count, so the loops run 0 To it
            ' inclusive. An empty array returns -1 and its loop body never runs.
            ColumnsNumber = MyCols.GetUpperBound(0)
            BeamsNumber = MyBeams.GetUpperBound(0)

            'Find beams connected to this column
            'Find moments MRD
            'Check direction of columns connected
            'Check if it is a column that starts at this level or at a lower level
            '******************************************************************************************
            '******************************************************************************************
            If MyCols(Current_Column).Node_index2 = 0 Or MyCols(Current_Column).Node_index2 = 1 Then
                'The curren column to be designed is CONTINUOUS
                'NO STOP 
                '         ^          ^
                '         |          |
                '         |__continues
                '         |
                MyCols(Current_Column).ReturnBendingCapacity_XX_YY(MyCols(Current_Column).Sections(1),
                                                               MyCols(Current_Column).Load_Max(1).N, False, MRD_col_Top_X, MRD_col_Other_X,
                                                               MRD_col_Top_Y, MRD_col_Other_Y, GeneralMode, CurrentConcreteCode,
                                                               MCONC, MREB, MyGeneralInfo, P3)

                ' Columns whose Node_index1 equals the current column's Node_index2 supply the
                ' bottom capacities from their Sections(0). If several columns match, the last K
                ' overwrites the earlier results.
                For K = 0 To ColumnsNumber
                    ' Rotations are compared after rounding to four decimals. For a perpendicular
                    ' column the X and Y outputs are swapped, so MRD_col_Bot_X takes that column's
                    ' Y capacity.
                    If MyCols(K).Node_index1 = MyCols(Current_Column).Node_index2 Then
                        'This column starts from the common Node as the CURRENT one!
                        'Here I have an undistinguised STOP Node
                        '
                        '  Column K (down)
                        '         ^         
                        ' Current |         
                        '   Column|         
                        '         ^         

                        'Define if it is X direction or Y direction column
                        If Math.Round(MyCols(K).Rotation, 4) = Math.Round(MyCols(Current_Column).Rotation, 4) Then
                            'Columns are facing the same direction, 
                            ' either X or Y directions
                            MyCols(K).ReturnBendingCapacity_XX_YY(MyCols(K).Sections(0),
                                                               MyCols(K).Load_Max(0).N, False, MRD_col_Other_X, MRD_col_Bot_X,
                                                               MRD_col_Other_Y, MRD_col_Bot_Y, GeneralMode, CurrentConcreteCode,
                                                               MCONC, MREB, MyGeneralInfo, P3)


                        Else
                            'Columns are pependicular to eachother
                            MyCols(K).ReturnBendingCapacity_XX_YY(MyCols(K).Sections(0),
                                                               MyCols(K).Load_Max(0).N, False, MRD_col_Other_X, MRD_col_Bot_Y,
                                                               MRD_col_Other_Y, MRD_col_Bot_X, GeneralMode, CurrentConcreteCode,
                                                               MCONC, MREB, MyGeneralInfo, P3)

                        End If


                    End If
                Next K
                Math.Abs(MRD_col_Top_X)
                Math.Abs(MRD_col_Bot_X)

                Math.Abs(MRD_col_Top_Y)
                Math.Abs(MRD_col_Bot_Y)

                'Now Calculate MRD for beams
            Else
                'The curren column to be designed is NOT CONTINUOUS
                '         |          |
                '         |__STOP    v
                '         |
                MyCols(Current_Column).ReturnBendingCapacity_XX_YY(MyCols(Current_Column).Sections(0),
                                                               MyCols(Current_Column).Load_Max(0).N, False, MRD_col_Other_X, MRD_col_Bot_X,
                                                               MRD_col_Other_Y, MRD_col_Bot_Y, GeneralMode, CurrentConcreteCode,
                                                               MCONC, MREB, MyGeneralInfo, P3)

                ' Only a column ending at the current column's Node_index1 supplies the top
                ' capacities, taken from its Sections(1). With several matches the last K wins.
                For K = 0 To ColumnsNumber
                    If MyCols(K).Node_index2 = MyCols(Current_Column).Node_index1 Then
                        'This column shares the same Node as the ONE to be designed
                        'Here I have a distinguised STOP Node
                        '         |          
                        '         v 
                        ' Current |         Column K (up)---
                        '   column|          --------------|
                        '         |          --------------> this beam will 
                        '        NODE         --------------| not be included
                        '         |          
                        '         v          

                        'Define if it is X direction or Y direction column
                        If Math.Round(MyCols(K).Rotation, 4) = Math.Round(MyCols(Current_Column).Rotation, 4) Then
                            'Columns are facing the same direction, 
                            ' either X or Y directions
                            MyCols(K).ReturnBendingCapacity_XX_YY(MyCols(K).Sections(1),
                                                               MyCols(K).Load_Max(1).N, False, MRD_col_Top_X, MRD_col_Other_X,
                                                               MRD_col_Top_Y, MRD_col_Other_Y, GeneralMode, CurrentConcreteCode,
                                                               MCONC, MREB, MyGeneralInfo, P3)

                        Else
                            'Columns are pependicular to eachother
                            MyCols(K).ReturnBendingCapacity_XX_YY(MyCols(K).Sections(1),
                                                               MyCols(K).Load_Max(1).N, False, MRD_col_Top_Y, MRD_col_Other_X,
                                                               MRD_col_Top_X, MRD_col_Other_Y, GeneralMode, CurrentConcreteCode,
                                                               MCONC, MREB, MyGeneralInfo, P3)

                        End If


                    End If
                Next K
                Math.Abs(MRD_col_Top_X)
                Math.Abs(MRD_col_Bot_X)

                Math.Abs(MRD_col_Top_Y)
                Math.Abs(MRD_col_Bot_Y)

            End If
            '******************************************************************************************
            '******************************************************************************************

            For K = 0 To BeamsNumber
                '*************************************************
                'We will use some trigonometry here
                '     4
                '    / \  CurTheta
                '   /   \   
                '  / 90 3 \
                ' 2 - - - 0
                '
                'It should yield correct results for orthagonal beams
                'I am usine P1-P0 in order to have the positive angle
                CurTheta = Mod_Math.FindAnglefromX(MyBeams(K).P1.X, MyBeams(K).P1.Y, MyBeams(K).P0.X, MyBeams(K).P0.Y)
                '******************************************************


                If MyBeams(K).Node_index1 = MyCols(Current_Column).Node_index1 Or
                    MyBeams(K).Node_index1 = MyCols(Current_Column).Node_index2 Then
                    'This beam share Node1

                    '           COLUMN
                    '             |
                    '            POS1       
                    '             |
                    '             v 
                    ' BEAM --- POS2==NODE1 or NODE2

                    If MyBeams(K).Node_index1 <> MyCols(Current_Column).Node_index1 Then
                        ' The shared node is not the column's Node_index1, so the beam meets the
                        ' column at Node_index2.
                        Have_beams_up = True

                    End If

                    ' Angles are compared after rounding to four decimals. Only an exact match of
                    ' beam direction and column rotation takes this branch; any other rounded
                    ' angle goes to the Else branch.
                    If Math.Round(MyCols(Current_Column).Rotation, 4) = Math.Round(CurTheta, 4) Then
                        'Beam and Column share the same direction
                        If Math.Round(MyCols(Current_Column).Rotation, 4) = 0 Then
                            'Beams run at directionS 0-180
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(K), MyBeams(K).Node_index1, _
                                                             MRD_col_Top_dwn_X, MRD_col_Bot_dwn_X, OptUseFrameRes)
                        Else
                            'beams run at directionS 90-270
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(K), MyBeams(K).Node_index1, _
                                                             MRD_col_Top_dwn_Y, MRD_col_Bot_dwn_Y, OptUseFrameRes)
                        End If
                    Else
                        ' Off-axis beams are sorted by the column rotation alone. Rotation 0 sends
                        ' them to the Y totals and any other rotation sends them to the X totals,
                        ' the reverse of the aligned branch above.
                        If Math.Round(MyCols(Current_Column).Rotation, 4) = 0 Then
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(K), MyBeams(K).Node_index1, _
                                                             MRD_col_Top_dwn_Y, MRD_col_Bot_dwn_Y, OptUseFrameRes)
                        Else
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(K), MyBeams(K).Node_index1, _
                                                             MRD_col_Top_dwn_X, MRD_col_Bot_dwn_X, OptUseFrameRes)

                        End If


                    End If

                End If
                '******************************************************************************************
                '******************************************************************************************

                If MyBeams(K).Node_index2 = MyCols(Current_Column).Node_index1 Or
                    MyBeams(K).Node_index2 = MyCols(Current_Column).Node_index2 Then
                    'This beam share Node2

                    '           COLUMN
                    '             |
                    '            POS1       
                    '             |
                    '             v 
                    ' BEAM --- POS2==NODE1 or NODE2

                    If MyBeams(K).Node_index2 <> MyCols(Current_Column).Node_index1 Then
                        Have_beams_up = True
                    End If

                    If Math.Round(MyCols(Current_Column).Rotation, 4) = Math.Round(CurTheta, 4) Then
                        'Beam and Column share the same direction
                        If Math.Round(MyCols(Current_Column).Rotation, 4) = 0 Then
                            'Beams run at directionS 0-180
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(K), MyBeams(K).Node_index2, _
                                                             MRD_col_Top_up_X, MRD_col_Bot_up_X, OptUseFrameRes)
                        Else
                            'beams run at directionS 90-270
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(K), MyBeams(K).Node_index2, _
                                                             MRD_col_Top_up_Y, MRD_col_Bot_up_Y, OptUseFrameRes)
                        End If

                    Else
                        If Math.Round(MyCols(Current_Column).Rotation, 4) = 0 Then
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(K), MyBeams(K).Node_index2, _
                                                             MRD_col_Top_up_Y, MRD_col_Bot_up_Y, OptUseFrameRes)
                        Else
                            Calc_MRDtop_MRDbot_for_each_beam(MyBeams(K), MyBeams(K).Node_index2, _
                                                             MRD_col_Top_up_X, MRD_col_Bot_up_X, OptUseFrameRes)

                        End If


                    End If

                End If
                '******************************************************************************************
                '******************************************************************************************

            Next K
            ' Absolute values make the sums independent of the sign the beam routine returns. Up
            ' and down joints are added into one total per direction, e.g. 120 + 80 + 0 + 0 = 200.
            Sum_MRD_beam_X = Math.Abs(MRD_col_Top_up_X) + Math.Abs(MRD_col_Bot_up_X) +
                             Math.Abs(MRD_col_Top_dwn_X) + Math.Abs(MRD_col_Bot_dwn_X)

            Sum_MRD_beam_Y = Math.Abs(MRD_col_Top_dwn_Y) + Math.Abs(MRD_col_Bot_dwn_Y) +
                             Math.Abs(MRD_col_Top_up_Y) + Math.Abs(MRD_col_Bot_up_Y)

            ' Vx and Vy are written only by this call; everything above gathers its inputs.
            Return_Shear_Capacity_Design_V_for_Column_EC8(Hclear, MRD_col_Top_X, MRD_col_Bot_X,
                                                          MRD_col_Top_Y, MRD_col_Bot_Y, Sum_MRD_beam_X, Sum_MRD_beam_Y,
                                                          MyCode, GRD, Have_beams_up, Vx, Vy)


        End Sub
        ''' <summary>
        ''' Capacity-design shear per direction: V = GRD * (k1 * MRD_top + k2 * MRD_bot) / L_clear,
        ''' where each k is a column-to-beam moment ratio capped at 1. Example with beams up:
        ''' MRD_top 120, MRD_bot 150, beam sum 160, GRD 1.1 and L_clear 3.0 give k1 = 0.75, k2 = 1
        ''' and V = 1.1 * (90 + 150) / 3.0 = 88. L_clear must be non-zero, because Double division
        ''' by zero yields Infinity or NaN rather than an exception.
        ''' </summary>
        Public Sub Return_Shear_Capacity_Design_V_for_Column_EC8(ByRef L_clear As Double, ByRef MRD_col_Top_X As Double, ByRef MRD_col_Bot_X As Double, ByRef MRD_col_Top_Y As Double, ByRef MRD_col_Bot_Y As Double, ByRef Sum_MRD_beam_X As Double, ByRef Sum_MRD_beam_Y As Double, ByRef MyCode As ConcreteCode, ByRef GRD As Double, ByRef Has_beams_up As Boolean, ByRef V_X As Double, ByRef V_Y As Double)
            'Returns the Design Shear Force for a column or a wall given the 
            ' Which structural system is used
            '
            Dim k_X1 As Double
            Dim k_Y1 As Double
            Dim k_X2 As Double
            Dim k_Y2 As Double

            'MRD/Sum_MRD_beam <1 as in eq..(magnification factor)
            If Has_beams_up = True Then
                '**********************************************************************************************
                'Explanation of the steps involved in order not to get awfully confused
                '
                'k1 is the calculated coefficient for the top   of the column
                'k2 is the calculated coefficient for the bottom of the column

                '      What happens when we have Beams Down
                '                    ^
                '                    |
                '  Column Down       |
                '      (or up)      (k2)   What if we we lower the
                '        ^           |   Sum_MRD_beam? k1 only will control
                '        |          \|/                      k2 CAN be greater than 1, The bottom formulat allow this as we will see
                'Beam--->.         Top on this level                   and we should also calculate the value.
                '        |           ^   Sum_MRD_beam decreases,       1/Sum_MRD_beam increases and k1 and k2 MUST increase
                '        v           |  therefore, k2 must increase
                '                  Beam
                '        ^           |  However, what happens if 
                '        |          \|/ Sum_MRD_bea increases,
                '  Column Down       |  at top column only                                    k2 CAN be lower than 1
                '      (or up)      (k2)                                 and we should also calculate it
                '        ^           |                                    1/Sum_MRD_beam decreases and now
                'Beam--->.         Bottom on this level                       1/Sum_MRD_beam decreases 
                '        |           ^                                                    and more classic calculations
                '        v           |     however, what if the beam has been updimensioned and more
                '                  Beam    moment has became available                       are required
                '        ^           |        
                'Column Down          |        How to incorporate both cases?!         
                '      (or up)        |              EC8
                '        |           |
                '        |          \|/
                '      Current Column
                '           (k1)
                '            /|\
                '             |=====>Calculated now Always on top

                '**********************************************************************************************
                If Sum_MRD_beam_X <> 0 Then
                    ' A zero beam sum means no beam capacity was found. The factor then stays 1
                    ' and the division is never reached.
                    k_X1 = Math.Min(1, Math.Abs(MRD_col_Top_X / Sum_MRD_beam_X))
                Else
                    k_X1 = 1
                End If

                If Sum_MRD_beam_Y <> 0 Then
                    k_Y1 = Math.Min(1, Math.Abs(MRD_col_Top_Y / Sum_MRD_beam_Y))
                Else
                    k_Y1 = 1
                End If
                ' With beams at the upper node only the top-end factor is reduced. The bottom end
                ' keeps its full capacity.
                k_X2 = 1
                k_Y2 = 1

            Else
                'Not any Column_Beam Joint at a top external node
                'So everything is analogus to the middle column which is the only one we care

                'In this case the (Hu/Hk>0.7) section at page 7 in de Nuzzo is satisfied as (Hu/Hk=1)
                '
                'Since we will NOT upate the column based on xy results,If a beam exists 
                ' we know that k1 and k2 are calculated with THE SAME BEAM

                'k1 is the calculated coefficient for the top   of the column
                'k2 is the calculated coefficient for the bottom of the column

                '      What happens when we have Beams Down
                '                    ^
                '                    |
                '  Column Down       |
                '      (or up)      (k2)   What if we we lower the
                '        ^           |   Sum_MRD_beam? k1 only will control
                '        |          \|/                      k2 CAN be greater than 1, The bottom formulat allow this as we will see
                'Beam--->.         Top on this level                   and we should also calculate the value.
                '        |           ^   Sum_MRD_beam decreases,       1/Sum_MRD_beam increases and k1 and k2 MUST increase
                '        v           |  therefore, k2 must increase
                '                  Beam
                '        ^           |  However, what happens if 
                '        |          \|/ Sum_MRD_bea increases,
                '  Column Down       |  at top column only                                    k2 CAN be lower than 1
                '      (or up)      (k2)                                 and we should also calculate it
                '        ^           |                                    1/Sum_MRD_beam decreases and now
                'Beam--->.         Bottom on this level                       1/Sum_MRD_beam decreases 
                '        |           ^                                                    and more classic calculations
                '        v           |     however, what if the beam has been updimensioned and more
                '                  Beam    moment has became available                       are required
                '        ^           |        
                'Column Down          |        How to incorporate both cases?!         
                '      (or up)        |              EC8
                '        |           |
                '        |          \|/
                '      Current Column
                '           (k1)
                '            /|\
                '             |=====>Calculated now Always on top
                k_X1 = 1
                ' Without beams at the upper node the roles swap. The top end keeps its full
                ' capacity, and only the bottom-end factor is reduced against the same beam sum.
                k_Y1 = 1

                If Sum_MRD_beam_X <> 0 Then
                    'Value for bending moment is always positive
                    k_X2 = Math.Min(1, Math.Abs(MRD_col_Bot_X / Sum_MRD_beam_X))
                Else
                    k_X2 = 1
                End If

                If Sum_MRD_beam_Y <> 0 Then
                    'Value for bending moment is always positive
                    k_Y2 = Math.Min(1, MRD_col_Bot_Y / Sum_MRD_beam_Y)
                Else
                    k_Y2 = 1
                End If


            End If

            '***********************************************************************
            'Part II 
            'Calculate the shear demand on the two critical colums as explaned in eq.5.32
            '***********************************************************************

            '----------------------------------------------------------------------------
            'Now Calculate Shear Demand
            V_X = GRD * (k_X1 * MRD_col_Top_X + k_X2 * MRD_col_Bot_X) / L_clear
            V_Y = GRD * (k_Y1 * MRD_col_Top_Y + k_Y2 * MRD_col_Bot_Y) / L_clear


        End Sub
        ''' <summary>
        ''' Serves beams and columns alike: IsColumnB chooses whether the spacing is stored in
        ''' Sv/Sv_crit or in Sh/Sh_crit. The demand is Abs(VE2). Outputs are SectionForShearIsGoodB,
        ''' the stored spacing and MyCE.VcapX.
        ''' </summary>
        Public Sub Calculate_Shear_Reinforcement_for_Beam_Section_CSA(ByRef MyCE As ConcreteSection,
                                                   ByRef TempS As String,
                                                   ByRef MyI As ProjectInformation,
                                                   ByRef MyCode As ConcreteCode,
                                                   ByRef SectionForShearIsGoodB As Boolean,
                                                   ByRef MyXML As MyXML_Result,
                                                   ByRef IsColumnB As Boolean,
                                                   ByRef VE2 As Double,
                                                   ByRef VE1 As Double,
                                                   ByRef Nu As Double,
                                                   ByRef Mu As Double,
                                                   ByRef Vu As Double)
            Dim VR As Double 'Internal Shear Force
            Dim VRc As Double 'Resistance of concrete
            Dim VRs_Req As Double 'Resistance of steel requires
            Dim VRs As Double 'Resistance of steel provided

            Dim VRs_Max As Double 'Maximum resistance of steel allowed

            Dim d As Double ' Depth of section
            Dim Tw As Double ' bw of section
            Dim Fck As Double
            Dim Fyk As Double
            Dim z As Double
            Dim Asw As Double
            Dim Sversus_Strength As Double 'Shear bar spacing
            Dim ShearReinYes As Boolean
            Dim BIG_rho_l As Double ' Ratio to longitudinal reinforcement
            Dim lw As Double ' Length of wall-used only for Non Rectnagular Walls: Wall with c/l>3


            'Set Initial values
            'Set Columns or walls section properties
            d = Return_D(MyCE)
            Tw = MyCE.Tw
            Fck = MyCE.Fc
            Fyk = MyCE.Fy
            lw = MyCE.A

            ' The longitudinal ratio is taken at depth d, so d must be set first.
            BIG_rho_l = MyCE.Return_ACI_pw(d)

            'Design the Shear Reinforcement
            'Define Current Av_min
            Asw = Return_Asw(MyCE, TempS, MyI, MyXML)

            'Define the Av_min for this section
            Dim Aconc As Double = ACI_ReturnConcreteShearArea(MyCE, False, MyXML, MyI)
            Dim AVmIn_ACI As Double
            ' Only CANZA23 and AREMA_ASD_2021 have their own Av_min routine. Every other code
            ' index falls to AREMA_AvMin.
            Select Case MyCode.Index
                Case ConcCode.CANZA23
                    ' MyCE.Sv here is the spacing already stored on the section. It is read before
                    ' this routine overwrites it further down.
                    AVmIn_ACI = ACI_AvMin(Fck, MyXML, Aconc, MyCode, MyCE.Sv, Fyk, d, Tw, MyI)
                Case ConcCode.AREMA_ASD_2021
                    AVmIn_ACI = AREMA_AvMin_2021(Fck, MyXML, Aconc, MyCode, MyCE.Sv, Fyk, d, Tw, MyI, 0)
                Case Else
                    AVmIn_ACI = AREMA_AvMin(Fck, MyXML, Aconc, MyCode, MyCE.Sv, Fyk, d, Tw, MyI, 0)
            End Select


            Dim X_0 As Double
            z = d / 2
            If MyCE.PrestressType <> Prestress_or_Prestress.No_Prestressing Then
                X_0 = MyCE.H / 2
            End If

            Dim Stre_V_c As Double

            '##################################################################################################################################
            'Calculating VRc  Getting an idear how much shear design can withstand without shear reinforcement
            '##################################################################################################################################

            Stre_V_c = CSA_23_2019_Shear_stress_vc(Fck, MyXML, Asw, AVmIn_ACI, Nu, MyCE.A, BIG_rho_l, d, MyI)

            ' Factored concrete resistance from the stress Stre_V_c over the shear area Aconc,
            ' using MyCode.Fv.
            VRc = ACI_Return_PHI_Vc(Aconc, MyCode.Fv, Stre_V_c, MyXML, MyI)

            '##################################################################################################################################
            'Calculating VRs
            '##################################################################################################################################
            'The whole idear is: How sufficient is the concrete design and the section we selected?!
            'So here follows the whole rasoning.
            'I will select a bar diameter D16 to 08
            'Then I will see if the shear without any help from steel reinforcement can suffice (case a, b)
            'Then I will way assume that the shear reinsforcement will be needed and I will try to apply it with a given spacing
            'But my decision is not concrete:For D16/150 how much REQUIAED STEEL IS NEEDED
            'I check the result towards max permited limits...an decide if my section is weak or good..


            VR = Math.Abs(VE2)

            MyXML.Add_SimpleEqual("Design shear force V", "des", Math.Round(VR, MyI.RoundF), MyI.UnitF)

            'If we have shear reinforcments needed in order to meet the demand
            ' Call the routine
            'This is how we code it:If an when we call of, than since you have been called I will coninue
            ' back via the sepcified logical expresion

            MyXML.Add_SimpleEqual("Shear reinforcement required if shear force exceeds 0.5 " + Mod_Math.GREEK_PHI + "V", "c", Math.Round((0.5 * VRc), MyI.RoundF), MyI.UnitF)
            ' ShearReinYes is filled by this call from comparing VR with half of VRc, and it
            ' selects the branch below.
            Call Is_Shear_reinf_needed(VR, 0.5 * VRc, TempS, ShearReinYes, True, MyXML)


            ' Both values are computed before the branch split because VRs_Max also caps VRs after
            ' either branch.
            VRs_Req = ACI_Shear_Required_SteelResistance_PHI_Vs(MyCode.Fv, VRc, VR, MyXML, MyI)

            VRs_Max = ACI_MaxShearReinforcementStrength(VRc, MyCode.Fv, MyXML, MyI)


            ' No reinforcement is required in this branch, so the spacing comes from the
            ' minimum-reinforcement rule on d only. This branch stores the spacing without the
            ' whole-number rounding applied in the Else branch.
            If ShearReinYes = False Then
                'Get the min bar spacing
                Sversus_Strength = ACI_ShearReinforcementSpacingMinReinf(d, MyXML, MyI)

                Dim SmaxCol As Double
                If IsColumnB = False Then
                    MyCE.Sv = Sversus_Strength
                    MyCE.Sv_crit = Sversus_Strength
                Else
                    ' For columns the tie limit caps the spacing, and the smaller of the two is
                    ' kept. Beams get no such cap here.
                    SmaxCol = ACI_Column_ShearTies_MaxSpacing(MyCE, MyCE.Rv, MyXML, MyI)
                    If SmaxCol < Sversus_Strength Then
                        MyXML.Add_SimpleEqual("Set shear reinforcement spacing to S", "max", Math.Round(SmaxCol, MyI.RoundDX), MyI.UnitD)
                        Sversus_Strength = SmaxCol
                    Else
                        'OK
                    End If

                    MyCE.Sh = Sversus_Strength
                    MyCE.Sh_crit = Sversus_Strength
                End If
                'Define it again
                Asw = Return_Asw(MyCE, TempS, MyI, MyXML)

                ' With no required reinforcement the section passes regardless of VRs_Max.
                SectionForShearIsGoodB = True 'Section is Shear Unsensitive

            Else
                Dim SmaxCol As Double
                ' Equality counts as adequate. A failing section is only flagged and logged; the
                ' spacing and capacity are still computed.
                If VRs_Req <= VRs_Max Then
                    'OK
                    SectionForShearIsGoodB = True
                Else
                    MyXML.Add_SimpleText("WARNING: Required steel strength exceeds maximum permitted by ACI, section must be resized!")
                    SectionForShearIsGoodB = False 'Section is Shear sensitive
                End If

                Asw = Return_Asw(MyCE, TempS, MyI, MyXML)

                ' Spacing follows from the required steel strength and the Asw just read, so Asw
                ' must be current before this call.
                Sversus_Strength = ACI_ShearReinforcementSpacing(VRs_Req, d, Asw, Fyk, MyXML, MyI)

                If IsColumnB = True Then
                    SmaxCol = ACI_Column_ShearTies_MaxSpacing(MyCE, MyCE.Rv, MyXML, MyI)
                    If SmaxCol < Sversus_Strength Then
                        MyXML.Add_SimpleEqual("Set shear reinforcement spacing to S", "max", Math.Round(SmaxCol, MyI.RoundDX), MyI.UnitD)
                        Sversus_Strength = SmaxCol
                    Else
                        'OK
                    End If

                End If
                ' Math.Round with no mode uses banker's rounding, so 150.5 becomes 150 and 151.5
                ' becomes 152. Rounding runs after the column cap.
                Sversus_Strength = Math.Round(Sversus_Strength, 0)
                'Apply Rounding to Design Bar Spacing

                MyXML.Add_SimpleEqual("Rounded shear bar spacing S", "v", Math.Round(Sversus_Strength, MyI.RoundDX), MyI.UnitD)
                ' Columns keep their spacing in Sh and beams in Sv, and the critical value is set
                ' to the same spacing.
                If IsColumnB = False Then
                    MyCE.Sv = Sversus_Strength
                    MyCE.Sv_crit = Sversus_Strength
                Else
                    MyCE.Sh = Sversus_Strength
                    MyCE.Sh_crit = Sversus_Strength

                End If
            End If

            'Return VRs given a bar spacing
            VRs = ACI_Shear_ResistanceSteel(MyCode.Fv, Asw, Fyk, Sversus_Strength, d, MyXML, MyI)

            'Compare the VRs to VRs_max
            VRs = Math.Min(VRs, VRs_Max)

            ' The steel part is capped at VRs_Max before the concrete part is added. For example,
            ' VRc 80, VRs 140 and VRs_Max 120 give VcapX = 80 + 120 = 200. The result goes to
            ' VcapX for beams and columns alike.
            MyCE.VcapX = VRs + VRc
            MyXML.Add_TwoParameterAdd(Mod_Math.GREEK_PHI + "V", "n.x", Mod_Math.GREEK_PHI + " V", "r.st", Mod_Math.GREEK_PHI + " V", "c", Math.Round(MyCE.VcapX, MyI.RoundF), MyI.UnitF)

        End Sub

    End Class
End Module
