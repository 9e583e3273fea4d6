' Copies one setting chosen by the user onto the per-stage, per-wall records of a design section,
' where each wall's stages live in Staging(wall).S(stage) with wall 0 as the left wall and wall 1
' as the right wall. Most routines walk an inclusive stage range MyN1..MyN2 and every wall index
' 0..GetNumberOfWalls() and overwrite one field. The array overloads first resolve the parent
' section and write to it, then to each section linked to the requested index, and clear that
' section's calculated results after each write. Apply_CalculationCommand handles one menu choice
' code nB and routes it by stage range, wall number and side. The WallFrictionToZero routines
' clear the friction type on the wall objects.
Partial Module MOD_DeepCommandCenter
#Region "CLASS OF APPLICATION COMMANDS"
    Partial Public Class DeepCommandCenters
        ''' <summary>
        ''' Sets the pile shaft factor of safety on stages MyN1 through MyN2 of every wall; if MyN1
        ''' is greater than MyN2, nothing is written.
        ''' </summary>
        Public Sub ApplyPileFSshaft(ByRef DS As DesignSection, ByRef MyChoice As Double, ByRef MyN1 As Integer, ByRef MyN2 As Integer)

            ' Both loop bounds are inclusive, so MyN1 = 2 and MyN2 = 4 writes stages 2, 3 and 4.
            For I = MyN1 To MyN2
                ' GetNumberOfWalls() is used as the last wall index, so a result of 1 visits walls
                ' 0 and 1, and a result of 0 visits only the left wall.
                For J = 0 To DS.GetNumberOfWalls()
                    DS.Staging(J).S(I).FS_PILE_SHAFT = MyChoice
                Next
            Next I



        End Sub
        ''' <summary>
        ''' Applies a pile bearing factor of safety to the parent of section DSindex and to every
        ''' section linked to DSindex, then clears each one's calculated results. By default only
        ''' stage iST is changed.
        ''' </summary>
        Public Sub ApplyPileFSbearing(ByRef DS() As MOD_DesignSection.DesignSection, ByRef DSindex As Integer, ByRef MyChoice As Double, ByRef iST As Integer, ByVal OptAskApplyToAllStages As Boolean)

            ' The range starts as the single stage iST; it is widened only if AskApplyToAllStages
            ' leaves different values in MyN1 and MyN2.
            Dim MyN1 As Integer = iST
            Dim MyN2 As Integer = iST

            ' The stage count is read from the parent, so the parent's staging decides how many
            ' stages can be offered for the apply-to-all prompt.
            Dim iParent As Integer = MOD_DesignSection.GetMyDSparent(DS, DSindex)
            Dim nSTG As Integer = DS(iParent).GetNumberOfStages

            'ASK APPLY TO ALL STAGES
            If OptAskApplyToAllStages And nSTG > 0 Then
                ' Runs only when the caller asked for the prompt and the parent has a stage above
                ' index 0. Whatever range MyN1..MyN2 holds afterwards is the one applied to the
                ' parent and to every linked section.
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, MyN1, MyN2, nSTG)
            End If


            ' The parent is written before the linked sections, and its results are reset right
            ' after, so its stored results do not reflect the old factor.
            Call ApplyPileFSbearing(DS(iParent), MyChoice, MyN1, MyN2) 'THIS APPLIES THE PARENT SECTION ELEMENT TO THE ELEMENTS OF THE LINKED DESIGN SECTION
            Call MOD_DesignSection.ResetCalculatedDesignSection(DS(iParent), False) 'RESET THE CALCULATED DATA FOR THE DESIGN SECTION

            ' Walks every section in the array. The parent is skipped so it is not written twice,
            ' and a section is updated only if it is flagged as linked and its LinkIndex equals
            ' DSindex, the index the caller passed in.
            For ks = 0 To DS.GetUpperBound(0)
                If ks <> iParent Then
                    If DS(ks).LinkToDesignSection Then
                        If DS(ks).LinkIndex = DSindex Then
                            Call ApplyPileFSbearing(DS(ks), MyChoice, MyN1, MyN2) 'THIS APPLIES THE PARENT SECTION ELEMENT TO THE ELEMENTS OF THE LINKED DESIGN SECTION
                            Call MOD_DesignSection.ResetCalculatedDesignSection(DS(ks), False) 'RESET THE CALCULATED DATA FOR THE DESIGN SECTION
                        End If
                    End If

                End If
            Next
        End Sub
        ''' <summary>
        ''' Writes the bearing factor of safety into stages MyN1..MyN2 of all walls of a single
        ''' section. It does not reset calculated results; the array overload does that after
        ''' calling it.
        ''' </summary>
        Public Sub ApplyPileFSbearing(ByRef DS As DesignSection, ByRef MyChoice As Double, ByRef MyN1 As Integer, ByRef MyN2 As Integer)

            For I = MyN1 To MyN2
                For J = 0 To DS.GetNumberOfWalls()
                    DS.Staging(J).S(I).FS_PILE_BEARING = MyChoice
                Next
            Next I

        End Sub

        ''' <summary>
        ''' Stores the structural code choice in stages MyN1..MyN2 of every wall of one section,
        ''' using the same inclusive stage and wall bounds as the factor-of-safety setters.
        ''' </summary>
        Public Sub ApplyPileSTRcode(ByRef DS As DesignSection, ByRef MyChoice As Double, ByRef MyN1 As Integer, ByRef MyN2 As Integer)

            For I = MyN1 To MyN2
                For J = 0 To DS.GetNumberOfWalls()
                    DS.Staging(J).S(I).PileSTRcode = MyChoice
                Next
            Next I

        End Sub
        ''' <summary>
        ''' Same parent-then-linked flow as the bearing overload, but it sets the pile structural
        ''' code. The Integer choice is handed to the single-section overload, which takes a Double.
        ''' </summary>
        Public Sub ApplyPileSTRcode(ByRef DS() As MOD_DesignSection.DesignSection, ByRef DSindex As Integer, ByRef MyChoice As Integer, ByRef iST As Integer, ByVal OptAskApplyToAllStages As Boolean)

            Dim MyN1 As Integer = iST
            Dim MyN2 As Integer = iST

            ' As in the bearing overload, the parent index comes from GetMyDSparent and the stage
            ' count from the parent.
            Dim iParent As Integer = MOD_DesignSection.GetMyDSparent(DS, DSindex)
            Dim nSTG As Integer = DS(iParent).GetNumberOfStages

            'ASK APPLY TO ALL STAGES
            If OptAskApplyToAllStages And nSTG > 0 Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, MyN1, MyN2, nSTG)
            End If


            ' The parent section is written and its calculated data cleared before the linked
            ' sections are processed.
            Call ApplyPileSTRcode(DS(iParent), MyChoice, MyN1, MyN2) 'THIS APPLIES THE PARENT SECTION ELEMENT TO THE ELEMENTS OF THE LINKED DESIGN SECTION
            Call MOD_DesignSection.ResetCalculatedDesignSection(DS(iParent), False) 'RESET THE CALCULATED DATA FOR THE DESIGN SECTION

            ' Only sections linked to DSindex receive the code; any other section in the array
            ' keeps its value.
            For ks = 0 To DS.GetUpperBound(0)
                If ks <> iParent Then
                    If DS(ks).LinkToDesignSection Then
                        If DS(ks).LinkIndex = DSindex Then
                            Call ApplyPileSTRcode(DS(ks), MyChoice, MyN1, MyN2) 'THIS APPLIES THE PARENT SECTION ELEMENT TO THE ELEMENTS OF THE LINKED DESIGN SECTION
                            Call MOD_DesignSection.ResetCalculatedDesignSection(DS(ks), False) 'RESET THE CALCULATED DATA FOR THE DESIGN SECTION
                        End If
                    End If

                End If
            Next
        End Sub
        ''' <summary>
        ''' Windex chooses the walls: 0 means the left wall, 1 the right wall, and a negative value
        ''' every wall. Without a right wall, only 0 and -1 have any effect.
        ''' </summary>
        Public Sub Apply_WallAnalysisLEMmethod(ByRef DS As DesignSection, ByRef MyChoice As Integer, ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef Windex As Integer)
            ' With Windex = -1 the left wall is written here and, when a right wall exists, again
            ' in the all-walls loop below with the same value.
            If Windex = 0 Or Windex = -1 Then
                For I = MyN1 To MyN2
                    Call Apply_WallAnalysisLEMmethod(DS.Staging(0).S(I), MyChoice)
                Next I
            End If
            ' The right-wall branches run only when the section uses a right wall, so Windex = 1
            ' on a single-wall section writes nothing.
            If DS.UseRightWall Then
                If Windex = 1 Then
                    For I = MyN1 To MyN2
                        Call Apply_WallAnalysisLEMmethod(DS.Staging(1).S(I), MyChoice)
                    Next I
                ElseIf Windex < 0 Then
                    ' For Windex = -1 and GetNumberOfWalls() = 1, this sets walls 0 and 1 on every
                    ' stage in MyN1..MyN2.
                    For J = 0 To DS.GetNumberOfWalls()
                        For I = MyN1 To MyN2
                            Call Apply_WallAnalysisLEMmethod(DS.Staging(J).S(I), MyChoice)
                        Next I
                    Next J
                Else
                    ' Any other Windex of 0 or more indexes Staging directly; with Windex = 0 this
                    ' rewrites the left wall that was already set above.
                    For I = MyN1 To MyN2
                        Call Apply_WallAnalysisLEMmethod(DS.Staging(Windex).S(I), MyChoice)
                    Next I
                End If
            End If
        End Sub
        ''' <summary>
        ''' Turns a menu choice into the stage's wall beam analysis mode. A choice that matches no
        ''' case leaves the current mode as it is.
        ''' </summary>
        Public Sub Apply_WallAnalysisLEMmethod(ByRef ST As Stage, ByRef MyChoice As Integer)

            ' PlaneBeamSTROUT maps to the plane solution mode. The WallBeam_ choices handled in
            ' Apply_CalculationCommand offer no counterpart for it.
            Select Case MyChoice
                Case mnu.MnuEngChoice.CBI
                    ST.WallBeamAnalysisType = WallAnalysisMode.UniformlyLoadedBeams
                Case mnu.MnuEngChoice.Rowe
                    ST.WallBeamAnalysisType = WallAnalysisMode.ContinuousBeamOnElasticSupports
                Case mnu.MnuEngChoice.KranzT1T2
                    ST.WallBeamAnalysisType = WallAnalysisMode.ContinuousBeamOnInelasticSupports
                Case mnu.MnuEngChoice.CustomLEM
                    ST.WallBeamAnalysisType = WallAnalysisMode.CustomBeamAnalysis
                Case mnu.MnuEngChoice.PlaneBeamSTROUT
                    ST.WallBeamAnalysisType = WallAnalysisMode.PlaneSolution
            End Select
        End Sub

        ''' <summary>
        ''' Applies one menu command nB to a design section. VALID is the on/off value for toggles,
        ''' and ValueParameterInteger is the value for integer settings. MySIDE picks the side:
        ''' drive-side options go to the left wall (Staging 0) and resist-side options to the right
        ''' wall (Staging 1). WallNumber or ApplyToAllWallsB selects the walls for the KaC/KpC and
        ''' the right wall's skin-friction and slope options.
        ''' </summary>
        Public Sub Apply_CalculationCommand(ByRef DS As DesignSection, ByVal MyN1 As Integer, nB As Integer, VALID As Boolean, MySIDE As Integer, ApplyToAllStagesB As Boolean, ApplyToAllWallsB As Boolean, WallNumber As Integer, ByRef ValueParameterInteger As Integer)
            Dim LK, j As Integer

            'APPLY TO ALL STAGES
            Dim MyN11 As Integer = MyN1
            ' By default only stage MyN1 is changed; MyN11..MyN12 is the inclusive stage range
            ' used by the loop below.
            Dim MyN12 As Integer = MyN1

            Dim nSTG As Integer
            ' Apply-to-all widens the range to 0 through GetNumberOfStages, so that value is
            ' treated as the last stage index.
            If ApplyToAllStagesB Then
                MyN11 = 0
                MyN12 = DS.GetNumberOfStages
            End If

            ' Each pass handles stage i. Some commands below ignore i and use DS.StageCur or loop
            ' over all stages themselves, so a wider range only repeats their work.
            For i = MyN11 To MyN12
                'LEFT WALL
                If WallNumber = 0 Or ApplyToAllWallsB = True Then
                    ' KaC and KpC toggles on the left wall depend on WallNumber and
                    ' ApplyToAllWallsB, not on MySIDE.
                    Select Case nB
                        Case mnu.MnuEngChoice.UseKaC
                            DS.Staging(0).S(i).UseWallKaC = VALID
                        Case mnu.MnuEngChoice.UseKpC
                            DS.Staging(0).S(i).UseWallKpC = VALID
                    End Select
                End If

                ' Everything in this block writes the left wall, so it runs only when the drive
                ' side or both sides are selected.
                If MySIDE = WallSID.DriveSide Or MySIDE = WallSID.BothSides Then
                    ' And binds tighter than Or in VB, so this reads as (nB within
                    ' RANKINE_EPD..RATIONAL_EPD) or nB = DBL or nB = CUSTOM. The Select then maps
                    ' each code to a driving pressure method.
                    If nB >= mnu.MnuEngChoice.RANKINE_EPD And nB <= mnu.MnuEngChoice.RATIONAL_EPD Or nB = mnu.MnuEngChoice.DBL Or nB = mnu.MnuEngChoice.CUSTOM Then
                        Select Case nB
                            Case mnu.MnuEngChoice.RANKINE_EPD
                                DS.Staging(0).S(i).Drive_PressureMethod = EH_Method.Rankine
                            Case mnu.MnuEngChoice.COULOMB_EPD
                                DS.Staging(0).S(i).Drive_PressureMethod = EH_Method.Coulomb
                            Case mnu.MnuEngChoice.LOG_SPIRAL_EPD
                                DS.Staging(0).S(i).Drive_PressureMethod = EH_Method.LogSpiral
                            Case mnu.MnuEngChoice.PASSIVE_WEDGE_EPD
                                DS.Staging(0).S(i).Drive_PressureMethod = EH_Method.PassiveWedge
                            Case mnu.MnuEngChoice.Rational_Gam
                                DS.Staging(0).S(i).Drive_PressureMethod = EH_Method.Rational_Gam
                            Case mnu.MnuEngChoice.Rational_Lambda
                                DS.Staging(0).S(i).Drive_PressureMethod = EH_Method.Rational_Lam
                            Case mnu.MnuEngChoice.RATIONAL_EPD
                                DS.Staging(0).S(i).Drive_PressureMethod = EH_Method.Rational
                            Case mnu.MnuEngChoice.DBL
                                DS.Staging(0).S(i).Drive_PressureMethod = EH_Method.DBLParabolic
                            Case mnu.MnuEngChoice.CUSTOM
                                DS.Staging(0).S(i).Drive_PressureMethod = EH_Method.CustomPressure

                        End Select
                    End If

                    ' Auto and the transitional rigid option further down also set
                    ' Drive_PressureMethod. Because nB is a single code, only one of these writes
                    ' happens per call.
                    If nB = mnu.MnuEngChoice.Auto Then
                        DS.Staging(0).S(i).Drive_PressureMethod = EH_Method.AutoPressure
                    End If


                    '-----RESIST
                    If nB = mnu.MnuEngChoice.RESIST_ESP_FRICTION_ANGLE_OPTION Then
                        DS.Staging(0).S(i).UseWallFRA = VALID
                    End If

                    ' Resisting pressure method codes are tested by range first. The two rational
                    ' codes are checked separately just below.
                    If nB >= mnu.MnuEngChoice.COULOMB_EPP And nB <= mnu.MnuEngChoice.PASSIVE_WEDGE Then
                        Select Case nB
                            Case mnu.MnuEngChoice.RANKINE_EPP
                                DS.Staging(0).S(i).Resist_PressureMethod = EH_Method.Rankine
                            Case mnu.MnuEngChoice.COULOMB_EPP
                                DS.Staging(0).S(i).Resist_PressureMethod = EH_Method.Coulomb
                            Case mnu.MnuEngChoice.LOG_SPIRAL_EPP
                                DS.Staging(0).S(i).Resist_PressureMethod = EH_Method.LogSpiral
                            Case mnu.MnuEngChoice.PASSIVE_WEDGE
                                DS.Staging(0).S(i).Resist_PressureMethod = EH_Method.PassiveWedge
                        End Select
                    End If
                    If nB = mnu.MnuEngChoice.Rational_Lambda_RES Then
                        DS.Staging(0).S(i).Resist_PressureMethod = EH_Method.Rational_Lam
                    End If
                    If nB = mnu.MnuEngChoice.Rational_Gam_RES Then
                        DS.Staging(0).S(i).Resist_PressureMethod = EH_Method.Rational_Gam
                    End If


                    If nB = mnu.MnuEngChoice.RESIST_AS_CONSIDER_ARCHING Then
                        DS.Staging(0).S(i).ArchingSettingsNL.ConsiderArching = VALID
                    End If
                    If nB = mnu.MnuEngChoice.RESIST_AS_ROWE Then
                        DS.Staging(0).S(i).UseRowesMomentReduction = VALID
                    End If

                    ' The 3D options are separate toggles for the driving side and the passive
                    ' side of the same wall stage.
                    If nB = mnu.MnuEngChoice.Drive_3D Then
                        DS.Staging(0).S(i).Drive_Use3D = VALID
                    End If
                    If nB = mnu.MnuEngChoice.Passive_3D Then
                        DS.Staging(0).S(i).RES_Use3D = VALID
                    End If


                    ' Switching the undrained strength option off also sets RESIST_KP_EQUATION_DFR
                    ' back to 0, the same value the Kp relaxation options use for off.
                    If nB = mnu.MnuEngChoice.RESIST_ESP_UNDRAIND_STRENGTH_OPTION Then
                        DS.Staging(0).S(i).UseWallFRP = VALID
                        If VALID = False Then DS.Staging(0).S(i).RESIST_KP_EQUATION_DFR = 0
                    End If

                    ' The groundwater mode is stored in Water(0, i), not in the stage record. When
                    ' a second wall exists, the same mode is copied to Water(1, i) so both walls
                    ' share one water model for the stage.
                    If nB >= mnu.MnuEngChoice.WATER_hw_CONSTANT And nB <= mnu.MnuEngChoice.WATER_hw_LAMBDA Or nB = mnu.MnuEngChoice.Ramp_to_DekaBON Or nB = mnu.MnuEngChoice.WATER_hw_FromFN Or nB = mnu.MnuEngChoice.WATER_hw_MULTI_POINTS_MN Then
                        Select Case nB
                            Case mnu.MnuEngChoice.WATER_hw_CONSTANT
                                DS.Water(0, i).Mode = ExcavModelType.Constant
                            Case mnu.MnuEngChoice.WATER_hw_DELTA
                                DS.Water(0, i).Mode = ExcavModelType.Delta
                            Case mnu.MnuEngChoice.WATER_hw_CUBIC
                                DS.Water(0, i).Mode = ExcavModelType.Cubic
                            Case mnu.MnuEngChoice.WATER_hw_LAMBDA
                                DS.Water(0, i).Mode = ExcavModelType.Lambda
                            Case mnu.MnuEngChoice.Ramp_to_DekaBON
                                DS.Water(0, i).Mode = ExcavModelType.Ramp
                            Case mnu.MnuEngChoice.WATER_hw_FromFN
                                DS.Water(0, i).Mode = ExcavModelType.hwFROMFN
                            Case mnu.MnuEngChoice.WATER_hw_MULTI_POINTS_MN
                                DS.Water(0, i).Mode = ExcavModelType.MULTI_POINTS
                        End Select
                        ' The copy needs both UseRightWall and a wall count above 0, so a section
                        ' flagged for a right wall but holding one wall is not indexed at 1.
                        If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then
                            DS.Water(1, i).Mode = DS.Water(0, i).Mode
                            DS.Water(1, i).Mode = DS.Water(0, i).Mode
                        End If
                    End If

                    If nB = mnu.MnuEngChoice.UseNetWaterForceMethod Then
                        DS.Staging(0).S(i).UseNetWaterForceMethod = VALID
                    End If

                    If nB = mnu.MnuEngChoice.Ustar_From_fx Then
                        DS.Staging(0).S(i).EQ_UseAutoActiveSearchFX_EQ = VALID
                    End If

                    If nB = mnu.MnuEngChoice.Mononobe_Okabe_To_Rock Then
                        DS.Staging(0).S(i).EQ_MO_TO_ROCK = VALID
                    End If
                    If nB = mnu.MnuEngChoice.CALTRANS Then
                        DS.Staging(0).S(i).CALTRANS_Settings.UseCantileverDeflectionMethod = VALID
                    End If

                    ' Chooses the linear transitional rigid driving method, which replaces any
                    ' driving pressure method set earlier for this stage.
                    If nB = mnu.MnuEngChoice.DRIVE_EPP_TRANSITIONAL_EPD_RIGID Then
                        DS.Staging(0).S(i).Drive_PressureMethod = EH_Method.LinearTransitionalRigid
                    End If
                    If nB = mnu.MnuEngChoice.UseRTsoilRESM = True Then
                        DS.Staging(0).S(i).IncludeRTsoilRESM = VALID
                    End If
                    If nB = mnu.MnuEngChoice.ModelLaggingBetweenWaler = True Then
                        DS.Staging(0).S(i).WallModelAsLaggingBetweenWalers = VALID
                    End If

                    ' The earthquake toggle from the drive side is copied to the right wall's same
                    ' stage as well, when a second wall exists.
                    If nB = mnu.MnuEngChoice.EarthquakeCalculate Then
                        DS.Staging(0).S(i).EQ_Use = VALID
                        If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then
                            DS.Staging(1).S(i).EQ_Use = VALID
                        End If
                    End If

                    If nB = mnu.MnuEngChoice.AnalyzeSlopeStability Then
                        DS.Staging(0).S(i).AnalyzeSlopeStability = VALID
                    End If
                    ' Auto redesign is a flag on the section, not on a stage, so repeating it for
                    ' each stage in the range writes the same value.
                    If nB = mnu.MnuEngChoice.UseAutoRedesign Then
                        DS.Auto_Redesign_Supports = VALID
                    End If
                    ' TOE_LEVEL and the next two codes pick the below-grade driving pressure type.
                    ' The stored values are not in menu order: LK gives 0, LK + 1 gives 2 and LK +
                    ' 2 gives 1. For example, nB = TOE_LEVEL + 1 stores 2.
                    LK = mnu.MnuEngChoice.TOE_LEVEL
                    If nB >= LK And nB <= LK + 2 Then
                        Select Case nB
                            Case LK
                                DS.Staging(0).S(i).DriveType_PressuresBelowGrade = 0
                            Case LK + 1
                                DS.Staging(0).S(i).DriveType_PressuresBelowGrade = 2
                            Case LK + 2
                                DS.Staging(0).S(i).DriveType_PressuresBelowGrade = 1
                        End Select
                    End If
                    ' The partial condition uses its own code and stores type 3, outside the 0..2
                    ' produced by the TOE_LEVEL group.
                    If nB = mnu.MnuEngChoice.TOE_PARTIAL_COND Then
                        DS.Staging(0).S(i).DriveType_PressuresBelowGrade = 3
                    End If

                    ' RESIST_KP_EQUATION_DFR takes 1 for full movement and 3 for partial movement,
                    ' and 0 when either option is switched off. The two options share one field,
                    ' so the last one applied wins.
                    If nB = mnu.MnuEngChoice.RELAX_RESIST_Kp_FULL_MOVEMENT Then
                        If VALID = True Then
                            DS.Staging(0).S(i).RESIST_KP_EQUATION_DFR = 1
                        Else
                            DS.Staging(0).S(i).RESIST_KP_EQUATION_DFR = 0
                        End If
                    End If
                    If nB = mnu.MnuEngChoice.RELAX_RESIST_Kp_PARTIAL_MOVEMENT Then
                        If VALID = True Then
                            DS.Staging(0).S(i).RESIST_KP_EQUATION_DFR = 3
                        Else
                            DS.Staging(0).S(i).RESIST_KP_EQUATION_DFR = 0
                        End If
                    End If
                    If nB = mnu.MnuEngChoice.USE_PREDEFINED_SOIL_TBS Then
                        DS.Staging(0).S(i).Use_UserTiebackGEOFS = VALID
                    End If

                    ' For this command the stored value is ValueParameterInteger, not VALID.
                    If nB = mnu.MnuEngChoice.UserStrutTieBackEquation Then
                        DS.Staging(0).S(i).TiebackSTRmode = ValueParameterInteger
                    End If
                    ' These WallBeam_ codes set the same wall analysis field as
                    ' Apply_WallAnalysisLEMmethod, but here only for the left wall's stage i.
                    Select Case nB
                        Case mnu.MnuEngChoice.WallBeam_CBI
                            DS.Staging(0).S(i).WallBeamAnalysisType = WallAnalysisMode.UniformlyLoadedBeams
                        Case mnu.MnuEngChoice.WallBeam_Rowe
                            DS.Staging(0).S(i).WallBeamAnalysisType = WallAnalysisMode.ContinuousBeamOnElasticSupports
                        Case mnu.MnuEngChoice.WallBeam_KranzT1T2
                            DS.Staging(0).S(i).WallBeamAnalysisType = WallAnalysisMode.ContinuousBeamOnInelasticSupports
                        Case mnu.MnuEngChoice.WallBeam_Custom
                            DS.Staging(0).S(i).WallBeamAnalysisType = WallAnalysisMode.CustomBeamAnalysis
                    End Select

                End If

                ' The commands from here to the right-wall block ignore MySIDE and WallNumber, and
                ' they write the left wall or the section.
                If nB = mnu.MnuEngChoice.UseToeFSinCalculations Then
                    DS.DEEP_RED.Use_Toe_FS = VALID
                End If
                ' Cost is toggled on every stage from 0 to GetNumberOfStages, whatever stage i is.
                ' When a second wall exists, the right wall's stages are made to match.
                If nB = mnu.MnuEngChoice.COST Then
                    nSTG = DS.GetNumberOfStages
                    For j = 0 To nSTG
                        DS.Staging(0).S(j).UseCost = VALID
                        If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then
                            DS.Staging(1).S(j).UseCost = DS.Staging(0).S(j).UseCost
                        End If
                    Next j
                End If
                ' Auto scheduling changes only the current stage DS.StageCur, then mirrors it to
                ' the right wall when one exists.
                If nB = mnu.MnuEngChoice.USE_AUTOSCHEDULE Then
                    j = DS.StageCur
                    DS.Staging(0).S(j).UseAutoSchedule = VALID
                    If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then
                        DS.Staging(1).S(j).UseAutoSchedule = DS.Staging(0).S(j).UseAutoSchedule
                    End If
                End If
                ' The undrained analysis type is set by range of codes and, like auto scheduling,
                ' only on DS.StageCur, then mirrored to the right wall.
                If nB >= mnu.MnuEngChoice.Duncan_ANALYSIS And nB <= mnu.MnuEngChoice.TXDOT_ANALYSIS Then
                    j = DS.StageCur
                    Select Case nB
                        Case mnu.MnuEngChoice.Duncan_ANALYSIS
                            DS.Staging(0).S(j).UndrainedAnalysis = UndrainedAnalysisType.Duncan
                        Case mnu.MnuEngChoice.ODOT_ANALYSIS
                            DS.Staging(0).S(j).UndrainedAnalysis = UndrainedAnalysisType.ODOT
                        Case mnu.MnuEngChoice.TXDOT_ANALYSIS
                            DS.Staging(0).S(j).UndrainedAnalysis = UndrainedAnalysisType.TXDOT
                    End Select
                    If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then
                        DS.Staging(1).S(j).UndrainedAnalysis = DS.Staging(0).S(j).UndrainedAnalysis
                    End If
                    ' If results are marked as calculated, ResetCalculated is run on the left
                    ' wall's stage array with start index 0.
                    If IsCalculated Then Call ResetCalculated(DS.Staging(0).S, 0, True)
                End If

                If nB = mnu.MnuEngChoice.UseWedgeOptimization Then
                    DS.Staging(0).S(i).WedgeSettings.UseWedgeOptimization = VALID
                End If

                ' Turns on lining for the left wall's water at stage i and raises Zexc and Z to
                ' the larger of the two. For example, Zexc = 12 and Z = 8 both become 12. The
                ' water type is then set to 2.
                If nB = mnu.MnuEngChoice.SetZexc_to_Z Then
                    DS.Water(0, i).UseLining = VALID
                    Dim StZeNew As Double = Math.Max(DS.Water(0, i).Zexc, DS.Water(0, i).Z)
                    DS.Water(0, i).Zexc = StZeNew
                    DS.Water(0, i).Z = StZeNew
                    DS.Water(0, i).Type = 2
                End If
                ' This sets skin friction on the left wall. The right wall's value is set in the
                ' WallNumber block below.
                If nB = mnu.MnuEngChoice.UseSkinFriction = True Then
                    DS.Staging(0).S(i).IncludeWallFrictionForClays = VALID
                End If

                ' The slope characterization is an integer taken from ValueParameterInteger, not
                ' from VALID.
                If nB = mnu.MnuEngChoice.AnalyzeForSlope Then
                    DS.Staging(0).S(i).SlopeCharacterize = ValueParameterInteger
                End If

                'RIGHT WALL
                If DS.UseRightWall Then
                    ' WallNumber 1 or ApplyToAllWallsB updates the right wall. Skin friction and
                    ' slope characterization for this wall are set only here.
                    If WallNumber = 1 Or ApplyToAllWallsB = True Then
                        Select Case nB
                            Case mnu.MnuEngChoice.UseKaC
                                DS.Staging(1).S(i).UseWallKaC = VALID
                            Case mnu.MnuEngChoice.UseKpC
                                DS.Staging(1).S(i).UseWallKpC = VALID
                            Case mnu.MnuEngChoice.UseSkinFriction
                                DS.Staging(1).S(i).IncludeWallFrictionForClays = VALID
                            Case mnu.MnuEngChoice.AnalyzeForSlope
                                DS.Staging(1).S(i).SlopeCharacterize = ValueParameterInteger
                        End Select
                    End If
                    ' Everything in this block writes the right wall, so it runs only when the
                    ' resist side or both sides are selected. The option set matches the
                    ' drive-side block for the left wall.
                    If MySIDE = WallSID.ResistSide Or MySIDE = WallSID.BothSides Then
                        ' Same precedence as the left-wall test: the range check is one operand,
                        ' and DBL and CUSTOM are separate Or operands.
                        If nB >= mnu.MnuEngChoice.RANKINE_EPD And nB <= mnu.MnuEngChoice.RATIONAL_EPD Or nB = mnu.MnuEngChoice.DBL Or nB = mnu.MnuEngChoice.CUSTOM Then
                            Select Case nB
                                Case mnu.MnuEngChoice.RANKINE_EPD
                                    DS.Staging(1).S(i).Drive_PressureMethod = EH_Method.Rankine
                                Case mnu.MnuEngChoice.COULOMB_EPD
                                    DS.Staging(1).S(i).Drive_PressureMethod = EH_Method.Coulomb
                                Case mnu.MnuEngChoice.LOG_SPIRAL_EPD
                                    DS.Staging(1).S(i).Drive_PressureMethod = EH_Method.LogSpiral
                                Case mnu.MnuEngChoice.PASSIVE_WEDGE_EPD
                                    DS.Staging(1).S(i).Drive_PressureMethod = EH_Method.PassiveWedge
                                Case mnu.MnuEngChoice.Rational_Gam
                                    DS.Staging(1).S(i).Drive_PressureMethod = EH_Method.Rational_Gam
                                Case mnu.MnuEngChoice.Rational_Lambda
                                    DS.Staging(1).S(i).Drive_PressureMethod = EH_Method.Rational_Lam
                                Case mnu.MnuEngChoice.RATIONAL_EPD
                                    DS.Staging(1).S(i).Drive_PressureMethod = EH_Method.Rational
                                Case mnu.MnuEngChoice.DBL
                                    DS.Staging(1).S(i).Drive_PressureMethod = EH_Method.DBLParabolic
                                Case mnu.MnuEngChoice.CUSTOM
                                    DS.Staging(1).S(i).Drive_PressureMethod = EH_Method.CustomPressure
                            End Select
                        End If
                        If nB = mnu.MnuEngChoice.Auto Then
                            DS.Staging(1).S(i).Drive_PressureMethod = EH_Method.AutoPressure
                        End If
                        '-----RESIST

                        If nB = mnu.MnuEngChoice.RESIST_ESP_FRICTION_ANGLE_OPTION Then
                            DS.Staging(1).S(i).UseWallFRA = VALID
                        End If
                        ' Uses the same range and code mapping as the left wall, but writes
                        ' Resist_PressureMethod on Staging(1).
                        If nB >= mnu.MnuEngChoice.COULOMB_EPP And nB <= mnu.MnuEngChoice.PASSIVE_WEDGE Then
                            Select Case nB
                                Case mnu.MnuEngChoice.RANKINE_EPP
                                    DS.Staging(1).S(i).Resist_PressureMethod = EH_Method.Rankine
                                Case mnu.MnuEngChoice.COULOMB_EPP
                                    DS.Staging(1).S(i).Resist_PressureMethod = EH_Method.Coulomb
                                Case mnu.MnuEngChoice.LOG_SPIRAL_EPP
                                    DS.Staging(1).S(i).Resist_PressureMethod = EH_Method.LogSpiral
                                Case mnu.MnuEngChoice.PASSIVE_WEDGE
                                    DS.Staging(1).S(i).Resist_PressureMethod = EH_Method.PassiveWedge
                            End Select
                        End If
                        If nB = mnu.MnuEngChoice.Rational_Lambda_RES Then
                            DS.Staging(1).S(i).Resist_PressureMethod = EH_Method.Rational_Lam
                        End If
                        If nB = mnu.MnuEngChoice.Rational_Gam_RES Then
                            DS.Staging(1).S(i).Resist_PressureMethod = EH_Method.Rational_Gam
                        End If
                        If nB = mnu.MnuEngChoice.RESIST_AS_CONSIDER_ARCHING Then
                            DS.Staging(1).S(i).ArchingSettingsNL.ConsiderArching = VALID
                        End If
                        If nB = mnu.MnuEngChoice.RESIST_AS_ROWE Then
                            DS.Staging(1).S(i).UseRowesMomentReduction = VALID
                        End If
                        If nB = mnu.MnuEngChoice.Drive_3D Then
                            DS.Staging(1).S(i).Drive_Use3D = VALID
                        End If
                        If nB = mnu.MnuEngChoice.Passive_3D Then
                            DS.Staging(1).S(i).RES_Use3D = VALID
                        End If
                        If nB = mnu.MnuEngChoice.RESIST_ESP_UNDRAIND_STRENGTH_OPTION Then
                            DS.Staging(1).S(i).UseWallFRP = VALID
                            If VALID = False Then DS.Staging(1).S(i).RESIST_KP_EQUATION_DFR = 0
                        End If
                        ' As on the left wall, the mode goes into Water(0, i) and is then copied
                        ' to Water(1, i), so either side's command leaves both walls with the same
                        ' mode.
                        If nB >= mnu.MnuEngChoice.WATER_hw_CONSTANT And nB <= mnu.MnuEngChoice.WATER_hw_LAMBDA Or nB = mnu.MnuEngChoice.Ramp_to_DekaBON Or nB = mnu.MnuEngChoice.WATER_hw_FromFN Or nB = mnu.MnuEngChoice.WATER_hw_MULTI_POINTS_MN Then
                            Select Case nB
                                Case mnu.MnuEngChoice.WATER_hw_CONSTANT
                                    DS.Water(0, i).Mode = ExcavModelType.Constant
                                Case mnu.MnuEngChoice.WATER_hw_DELTA
                                    DS.Water(0, i).Mode = ExcavModelType.Delta
                                Case mnu.MnuEngChoice.WATER_hw_CUBIC
                                    DS.Water(0, i).Mode = ExcavModelType.Cubic
                                Case mnu.MnuEngChoice.WATER_hw_LAMBDA
                                    DS.Water(0, i).Mode = ExcavModelType.Lambda
                                Case mnu.MnuEngChoice.Ramp_to_DekaBON
                                    DS.Water(0, i).Mode = ExcavModelType.Ramp
                                Case mnu.MnuEngChoice.WATER_hw_FromFN
                                    DS.Water(0, i).Mode = ExcavModelType.hwFROMFN
                                Case mnu.MnuEngChoice.WATER_hw_MULTI_POINTS_MN
                                    DS.Water(0, i).Mode = ExcavModelType.MULTI_POINTS
                            End Select
                            If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then
                                DS.Water(1, i).Mode = DS.Water(0, i).Mode
                            End If
                        End If

                        If nB = mnu.MnuEngChoice.UseNetWaterForceMethod Then
                            DS.Staging(1).S(i).UseNetWaterForceMethod = VALID
                        End If

                        If nB = mnu.MnuEngChoice.Ustar_From_fx Then
                            DS.Staging(1).S(i).EQ_UseAutoActiveSearchFX_EQ = VALID
                        End If

                        If nB = mnu.MnuEngChoice.Mononobe_Okabe_To_Rock Then
                            DS.Staging(1).S(i).EQ_MO_TO_ROCK = VALID
                        End If
                        If nB = mnu.MnuEngChoice.CALTRANS Then
                            DS.Staging(1).S(i).CALTRANS_Settings.UseCantileverDeflectionMethod = VALID
                        End If


                        If nB = mnu.MnuEngChoice.DRIVE_EPP_TRANSITIONAL_EPD_RIGID Then
                            DS.Staging(1).S(i).Drive_PressureMethod = EH_Method.LinearTransitionalRigid
                        End If
                        If nB = mnu.MnuEngChoice.UseRTsoilRESM = True Then
                            DS.Staging(1).S(i).IncludeRTsoilRESM = VALID
                        End If
                        If nB = mnu.MnuEngChoice.ModelLaggingBetweenWaler = True Then
                            DS.Staging(1).S(i).WallModelAsLaggingBetweenWalers = VALID
                        End If

                        ' Unlike the left-wall branch, which also copies to wall 1, this changes
                        ' only the right wall's earthquake flag.
                        If nB = mnu.MnuEngChoice.EarthquakeCalculate Then
                            DS.Staging(1).S(i).EQ_Use = VALID
                        End If
                        ' From the resist side, slope stability is set on both walls' stage i.
                        If nB = mnu.MnuEngChoice.AnalyzeSlopeStability Then
                            DS.Staging(1).S(i).AnalyzeSlopeStability = VALID
                            DS.Staging(0).S(i).AnalyzeSlopeStability = VALID
                        End If
                        If nB = mnu.MnuEngChoice.UseAutoRedesign Then
                            DS.Auto_Redesign_Supports = VALID
                        End If
                        ' Here the toe factor-of-safety flag is a section setting inside the
                        ' resist-side block; the left-wall path sets it outside its side block.
                        If nB = mnu.MnuEngChoice.UseToeFSinCalculations Then
                            DS.DEEP_RED.Use_Toe_FS = VALID
                        End If
                        ' Same below-grade mapping as the left wall: LK gives 0, LK + 1 gives 2,
                        ' LK + 2 gives 1, and the partial condition gives 3.
                        LK = mnu.MnuEngChoice.TOE_LEVEL
                        If nB >= LK And nB <= LK + 2 Then
                            Select Case nB
                                Case LK
                                    DS.Staging(1).S(i).DriveType_PressuresBelowGrade = 0
                                Case LK + 1
                                    DS.Staging(1).S(i).DriveType_PressuresBelowGrade = 2
                                Case LK + 2
                                    DS.Staging(1).S(i).DriveType_PressuresBelowGrade = 1
                            End Select
                        End If
                        If nB = mnu.MnuEngChoice.TOE_PARTIAL_COND Then
                            DS.Staging(1).S(i).DriveType_PressuresBelowGrade = 3
                        End If

                        ' Mirrors the left-wall Kp relaxation rule on Staging(1): 1 for full, 3
                        ' for partial, 0 when off.
                        If nB = mnu.MnuEngChoice.RELAX_RESIST_Kp_FULL_MOVEMENT Then
                            If VALID = True Then
                                DS.Staging(1).S(i).RESIST_KP_EQUATION_DFR = 1
                            Else
                                DS.Staging(1).S(i).RESIST_KP_EQUATION_DFR = 0
                            End If
                        End If
                        If nB = mnu.MnuEngChoice.RELAX_RESIST_Kp_PARTIAL_MOVEMENT Then
                            If VALID = True Then
                                DS.Staging(1).S(i).RESIST_KP_EQUATION_DFR = 3
                            Else
                                DS.Staging(1).S(i).RESIST_KP_EQUATION_DFR = 0
                            End If
                        End If

                        If nB = mnu.MnuEngChoice.USE_PREDEFINED_SOIL_TBS Then
                            DS.Staging(1).S(i).Use_UserTiebackGEOFS = VALID
                        End If
                        If nB = mnu.MnuEngChoice.UserStrutTieBackEquation Then
                            DS.Staging(1).S(i).TiebackSTRmode = ValueParameterInteger
                        End If
                        Select Case nB
                            Case mnu.MnuEngChoice.WallBeam_CBI
                                DS.Staging(1).S(i).WallBeamAnalysisType = WallAnalysisMode.UniformlyLoadedBeams
                            Case mnu.MnuEngChoice.WallBeam_Rowe
                                DS.Staging(1).S(i).WallBeamAnalysisType = WallAnalysisMode.ContinuousBeamOnElasticSupports
                            Case mnu.MnuEngChoice.WallBeam_KranzT1T2
                                DS.Staging(1).S(i).WallBeamAnalysisType = WallAnalysisMode.ContinuousBeamOnInelasticSupports
                            Case mnu.MnuEngChoice.WallBeam_Custom
                                DS.Staging(1).S(i).WallBeamAnalysisType = WallAnalysisMode.CustomBeamAnalysis
                        End Select
                    End If

                    If nB = mnu.MnuEngChoice.UseWedgeOptimization Then
                        DS.Staging(1).S(i).WedgeSettings.UseWedgeOptimization = VALID
                    End If
                    ' The right wall's water is raised to the larger of its Zexc and Z, as on the
                    ' left wall. For example, Zexc = 9 and Z = 11 both become 11.
                    If nB = mnu.MnuEngChoice.SetZexc_to_Z Then
                        DS.Water(1, i).UseLining = VALID
                        Dim StZeNew As Double = Math.Max(DS.Water(1, i).Zexc, DS.Water(1, i).Z)
                        DS.Water(1, i).Zexc = StZeNew
                        DS.Water(1, i).Z = StZeNew
                        DS.Water(1, i).Type = 2
                        ' Brings the left excavation level and the right water level together. For
                        ' example, a left Zexc of 10 and a right Z of 12 both become 12, since the
                        ' larger value is kept.
                        If DS.Water(0, i).Zexc <> DS.Water(1, i).Z Then 'MUST SET BOTH TO THE SAME LEVEL
                            Dim StZeNew0 As Double = Math.Max(DS.Water(0, i).Zexc, DS.Water(1, i).Z)
                            DS.Water(0, i).Zexc = StZeNew0
                            DS.Water(1, i).Z = StZeNew0
                        End If
                    End If
                End If
                ' After the right-wall block, cost is written to Staging(1) for every stage and
                ' copied to the left wall when a second wall exists. On a two-wall section, both
                ' walls end with VALID.
                If nB = mnu.MnuEngChoice.COST Then
                    nSTG = DS.GetNumberOfStages
                    For j = 0 To nSTG
                        DS.Staging(1).S(j).UseCost = VALID
                        If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then
                            DS.Staging(0).S(j).UseCost = DS.Staging(1).S(j).UseCost
                        End If
                    Next j
                End If
                ' Writes the current stage on Staging(1) and copies the value back to the left
                ' wall when a second wall exists.
                If nB = mnu.MnuEngChoice.USE_AUTOSCHEDULE Then
                    j = DS.StageCur
                    DS.Staging(1).S(j).UseAutoSchedule = VALID
                    If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then
                        DS.Staging(0).S(j).UseAutoSchedule = DS.Staging(1).S(j).UseAutoSchedule
                    End If
                End If

                ' Sets the undrained type on the right wall's current stage and copies it to the
                ' left wall when a second wall exists, so both walls hold the same type.
                If nB >= mnu.MnuEngChoice.Duncan_ANALYSIS And nB <= mnu.MnuEngChoice.TXDOT_ANALYSIS Then
                    j = DS.StageCur
                    Select Case nB
                        Case mnu.MnuEngChoice.Duncan_ANALYSIS
                            DS.Staging(1).S(j).UndrainedAnalysis = UndrainedAnalysisType.Duncan
                        Case mnu.MnuEngChoice.ODOT_ANALYSIS
                            DS.Staging(1).S(j).UndrainedAnalysis = UndrainedAnalysisType.ODOT
                        Case mnu.MnuEngChoice.TXDOT_ANALYSIS
                            DS.Staging(1).S(j).UndrainedAnalysis = UndrainedAnalysisType.TXDOT
                    End Select
                    If DS.UseRightWall And DS.GetNumberOfWalls() > 0 Then
                        DS.Staging(0).S(j).UndrainedAnalysis = DS.Staging(1).S(j).UndrainedAnalysis
                    End If
                    ' As in the left-wall path, only the left wall's stage array is passed to
                    ' ResetCalculated.
                    If IsCalculated Then Call ResetCalculated(DS.Staging(0).S, 0, True)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Sets the friction type to 0 on the wall object of every wall index from 0 to
        ''' GetNumberOfWalls(); stage records are not touched.
        ''' </summary>
        Public Sub Apply_WallFrictionToZero(ByRef DS As DesignSection)
            For I = 0 To DS.GetNumberOfWalls()
                DS.Staging(I).MyWall.DFrictionType = 0
            Next
        End Sub

        ''' <summary>
        ''' Single-wall form: sets DFrictionType to 0 on the WallInstance passed in.
        ''' </summary>
        Public Sub Apply_WallFrictionToZero(ByRef MyW As WallInstance)
            MyW.DFrictionType = 0
        End Sub

    End Class
#End Region


End Module
