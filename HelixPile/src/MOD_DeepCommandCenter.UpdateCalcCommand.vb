' Applies user commands and generated geometry to design-section staging data. SPT records are
' averaged into the project soil list, and numeric command codes become per-wall, per-stage
' settings. Wall conditions and consolidation flags are applied to a parent section and then
' copied to sections linked to it. A tiered wall with tiebacks can be added on the right side.
' ApplyUpdateCommandWithAsk resolves the parent section, settles the stage scope and builds a wall
' list. It then calls the list overload of Update_Calc_CommandNewDS, which calls the single-wall
' overload once per entry. Loops use GetNumberOfWalls and GetNumberOfStages as inclusive last
' indices.
Imports CBIOS.NET
Imports DeepEx2.Calculations
Imports DeepEx2.HASheetPile
Imports OpenTK.Input

Partial Module MOD_DeepCommandCenter

#Region "DEEP COMMAND CENTER SUBROUTINES"

    Partial Class DeepCommandCenters

        ''' <summary>
        ''' For each soil index used by an unlinked section that has an SPT record, gathers one
        ''' SPT-derived soil per matching boring layer across all records. It then replaces that
        ''' MySoils entry with their average, keeping the existing soil type. MySoils is left
        ''' unchanged when there are no records, no qualifying sections, or no matching layers.
        ''' </summary>
        Sub EstimateSoilLayersFromSPT_AllDS(ByRef DS() As DesignSection, ByRef B As List(Of Boring), ByRef SPT_REC As List(Of SPT_Record),
                                            ByRef SL_EQ As Soil_Equations, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep)

            ' A missing or empty record list means there is nothing to estimate from.
            If SPT_REC Is Nothing Then Exit Sub
            If SPT_REC.Count = 0 Then Exit Sub

            Dim SoilIndexList As New List(Of Integer)

            ' Builds the set of soil indices from the borings of sections that own an SPT record;
            ' linked sections and sections with a negative SPTindex add nothing.
            For i = 0 To DS.GetUpperBound(0)
                If DS(i).LinkToDesignSection Then Continue For
                If DS(i).SPTindex < 0 Then Continue For
                P3.Borings(DS(i).BoringIndex).AddSoilTypesToSoilList(SoilIndexList)
            Next

            If SoilIndexList.Count = 0 Then Exit Sub

            Dim listOfSoilsFromSPT As List(Of Soil)

            ' A fresh list per soil index keeps each average limited to soils of that single
            ' index.
            For j = 0 To SoilIndexList.Count - 1

                'Reset list (one for each soil index list)
                listOfSoilsFromSPT = New List(Of Soil)

                For i = 0 To SPT_REC.Count - 1

                    'Get DSindex
                    Dim DSindex As Integer = -1
                    ' Finds the first unlinked section whose SPTindex equals record i; records no
                    ' such section uses are skipped at the next check.
                    For k = 0 To DS.GetUpperBound(0)
                        If DS(k).SPTindex = i And Not DS(k).LinkToDesignSection Then DSindex = k : Exit For
                    Next
                    If DSindex < 0 Then Continue For

                    'Calc Points and Accumulate Soils
                    Dim Bindex As Integer = DS(DSindex).BoringIndex
                    ' The ground surface elevation at the boring's X and the project bottom are
                    ' the depth limits handed to AddSPTsoilsToList for each matching layer.
                    Dim y = MOD_SVE.Y_SurfaceGeneral(0, B(Bindex).X, DS(DSindex), P3)
                    Dim Lfinal = DS(DSindex).ProjectInfo.Bottom

                    ' Boring layers are numbered from 1 to Nlayers, so index 0 of MyLayers is
                    ' never read here.
                    For l = 1 To B(Bindex).Nlayers
                        If B(Bindex).MyLayers(l).LayerIndx = SoilIndexList(j) Then
                            AddSPTsoilsToList(listOfSoilsFromSPT, B(Bindex), DS(DSindex),
                                        y, l, MySoils, SoilIndexList(j), SL_EQ, Lfinal, SPT_REC(i), P3.Slabs, P3)
                        End If
                    Next
                Next

                'Average Soils
                If listOfSoilsFromSPT.Count > 0 Then
                    ' The average is built with the current soil's type and the current soil
                    ' itself passed in, and the result overwrites that entry in place.
                    MySoils(SoilIndexList(j)) = SetAverageSoilFromList(listOfSoilsFromSPT, SL_EQ, MySoils(SoilIndexList(j)).SoilType, MySoils(SoilIndexList(j)))
                End If

            Next

        End Sub


        ''' <summary>
        ''' Returns zero-based positions of every item whose state is not Unchecked, so
        ''' indeterminate items count as checked; a box with no items gives an empty list.
        ''' </summary>
        Public Shared Function ListOfCheckedItemsFromCheckListBox(ByVal C As CheckedListBox) As List(Of Integer)

            'Returns list of checked items
            Return (From index As Integer
                In Enumerable.Range(0, C.Items.Count)
                Where C.GetItemCheckState(index) <> CheckState.Unchecked
                Select index).ToList

        End Function


        ''' <summary>
        ''' Resolves the parent design section, decides whether the change covers all stages, builds
        ''' the wall list and applies command nB through Update_Calc_CommandNewDS. Any exception is
        ''' shown in a message box titled TitleS rather than passed to the caller. After a Yes
        ''' answer, ForceApplyToAllStages comes back True, so a caller can pass it in again with
        ''' AskApplyToAllStages False and skip the prompt.
        ''' </summary>
        Shared Sub ApplyUpdateCommandWithAsk(ByRef P3 As Project3D_Deep, ByRef nDES As Integer, ByRef StageCur As Integer, ByVal nB As Integer,
                                            ByVal VALID As Boolean, ByVal MySIDE As Integer, ByVal ApplyToAllWallsB As Boolean, ByVal WallNumber As List(Of Integer),
                                             ByRef ValueParameterInteger As Integer, ByVal SelectedWallIndx As Integer, ByVal TitleS As String, ByVal tempMSG As String,
                                             Optional ByVal AskApplyToAllStages As Boolean = True, Optional ByRef ForceApplyToAllStages As Boolean = False)

            Try

                Dim DS = nDES
                Dim WallIndexUse As Integer
                Dim ChangeStageB As Boolean
                Dim MSG As String

                ' A linked section is redirected to its parent, so the settings land on the
                ' section that owns the staging.
                DS = GetMyDSparent(P3.DesignSections, DS)
                WallIndexUse = Math.Max(SelectedWallIndx, 0)

                MSG = Reports.lstr(5092)

                ' With no stages beyond stage 0, the all-stages range is only 0 to 0, so it is
                ' chosen without asking.
                If P3.DesignSections(DS).GetNumberOfStages > 0 Then

                    ' With asking disabled, the stage scope comes only from ForceApplyToAllStages.
                    If AskApplyToAllStages Then
                        If MsgBox(MSG, vbYesNo, TitleS) = vbYes Then ChangeStageB = True
                    Else
                        If ForceApplyToAllStages Then ChangeStageB = True
                    End If

                Else
                    ChangeStageB = True
                End If

                'CREATE WALL INDEX LIST
                Dim ListToApplyUpdate As New List(Of Integer)

                If WallNumber IsNot Nothing Then
                    ListToApplyUpdate.AddRange(WallNumber)
                End If

                ' A Nothing or empty wall list falls back to wall 0, so at least one wall is
                ' always updated.
                If ListToApplyUpdate.Count = 0 Then ListToApplyUpdate.Add(0)

                ' All walls means indices 0 through GetNumberOfWalls inclusive; for example, a
                ' count of 2 gives the list 0, 1, 2.
                If ApplyToAllWallsB Then
                    ListToApplyUpdate.Clear()

                    For i = 0 To P3.DesignSections(nDES).GetNumberOfWalls
                        ListToApplyUpdate.Add(i)
                    Next

                End If

                ' ApplyToAllWallsB is passed on as well, so every list entry makes the single-wall
                ' overload span the full wall range again, rewriting the same values once per
                ' entry.
                Update_Calc_CommandNewDS(P3.DesignSections(DS), StageCur, nB, VALID, MySIDE, ChangeStageB, ApplyToAllWallsB, ListToApplyUpdate, ValueParameterInteger)

                ' Only a prompted Yes is recorded; a forced scope leaves the ByRef flag as the
                ' caller passed it.
                If AskApplyToAllStages And ChangeStageB Then ForceApplyToAllStages = True
                '----------------------------------------------------------
            Catch ex As Exception
                MsgBox(ex.Message, vbExclamation, TitleS)
            End Try

        End Sub


        ''' <summary>
        ''' Applies the same command to each listed wall index in list order by calling the
        ''' single-wall overload.
        ''' </summary>
        Shared Sub Update_Calc_CommandNewDS(ByRef DS As DesignSection, ByVal MyN1 As Integer, ByVal nB As Integer,
                                ByVal VALID As Boolean, ByVal MySIDE As Integer, ByVal ApplyToAllStagesB As Boolean,
                                ByVal ApplyToAllWallsB As Boolean, ByVal WallNumber As List(Of Integer), ByRef ValueParameterInteger As Integer)

            For i = 0 To WallNumber.Count - 1
                Update_Calc_CommandNewDS(DS, MyN1, nB, VALID, MySIDE, ApplyToAllStagesB, ApplyToAllWallsB, WallNumber(i), ValueParameterInteger)
            Next
        End Sub

        ''' <summary>
        ''' Maps command code nB to one staging setting for a range of walls and stages. VALID
        ''' supplies the value for on/off codes, and ValueParameterInteger supplies it for codes 37
        ''' and 38. Some codes write wall 0 and copy it to every wall, some write section-level
        ''' fields, and some ignore the stage range. For code 35, the lining water model is
        ''' refreshed afterwards for every stage in the range.
        ''' </summary>
        Shared Sub Update_Calc_CommandNewDS(ByRef DS As DesignSection, ByVal MyN1 As Integer, ByVal nB As Integer,
                                ByVal VALID As Boolean, ByVal MySIDE As Integer, ByVal ApplyToAllStagesB As Boolean,
                                ByVal ApplyToAllWallsB As Boolean, ByVal WallNumber As Integer, ByRef ValueParameterInteger As Integer)

            Dim B As Integer, A As Integer

            '----------------- SEPARATE INTO ZERO AND NON ZERO--------
            Dim iST1 = MyN1
            ' The stage range defaults to the single stage MyN1; for all stages it becomes 0
            ' through GetNumberOfStages, for example 0 to 3 when the count is 3.
            Dim iST2 = MyN1
            Dim DSdim = MyN1
            If ApplyToAllStagesB Then
                iST1 = 0
                iST2 = DS.GetNumberOfStages()
            End If
            '------------------WALL CONDITIONS TYPE---------------

            'WALL CONDITIONS
            Dim NW1 As Integer = DS.GetNumberOfWalls()
            Dim W1 As Integer = WallNumber
            Dim W2 As Integer = WallNumber
            ' All walls replaces the single wall index with 0 through GetNumberOfWalls inclusive.
            If ApplyToAllWallsB Then W1 = 0 : W2 = NW1

            For IW = W1 To W2
                For DSdim = iST1 To iST2

                    ' A negative WallNumber without the all-walls option jumps past only codes 33
                    ' and 34; the code checks that follow are still evaluated.
                    If WallNumber < 0 And Not ApplyToAllWallsB Then GoTo skip
                    Select Case nB

                        Case 33 'active
                            DS.Staging(IW).S(DSdim).UseWallKaC = VALID


                        Case 34 'passive
                            DS.Staging(IW).S(DSdim).UseWallKpC = VALID


                    End Select
skip:
                    ' MySIDE 0 or 2 enables this block of per-wall settings; the codes handled
                    ' after it (20 to 25 and 32 to 37) apply whatever MySIDE is.
                    If MySIDE = 0 Or MySIDE = 2 Then
                        '-----------SEPARATE NON ZERO AND ZERO--------------------
                        If nB >= 0 And nB <= 6 Or nB = 70 Or nB = 75 Or nB = 79 Then 'DRIVE PRESSURES
                            ' Codes do not map one-to-one onto method numbers: 4 gives 5, 5 gives
                            ' 4, 70 gives 8, 75 gives 9 and 79 gives 12, while code 60 sets 7
                            ' separately below.
                            Select Case nB
                                Case 0 : DS.Staging(IW).S(DSdim).Drive_PressureMethod = 0
                                Case 1 : DS.Staging(IW).S(DSdim).Drive_PressureMethod = 1
                                Case 2 : DS.Staging(IW).S(DSdim).Drive_PressureMethod = 2
                                Case 3 : DS.Staging(IW).S(DSdim).Drive_PressureMethod = 3
                                Case 4 : DS.Staging(IW).S(DSdim).Drive_PressureMethod = 5
                                Case 5 : DS.Staging(IW).S(DSdim).Drive_PressureMethod = 4
                                Case 6 : DS.Staging(IW).S(DSdim).Drive_PressureMethod = 6
                                Case 70 : DS.Staging(IW).S(DSdim).Drive_PressureMethod = 8
                                Case 75 : DS.Staging(IW).S(DSdim).Drive_PressureMethod = 9
                                Case 79 : DS.Staging(IW).S(DSdim).Drive_PressureMethod = 12
                            End Select
                        End If

                        If nB = 60 Then DS.Staging(IW).S(DSdim).Drive_PressureMethod = 7


                        'ANALYSIS TYPE FRA
                        If nB = 7 Then
                            DS.Staging(IW).S(DSdim).UseWallFRA = VALID
                        End If

                        '-----------SEPARATE NON ZERO AND ZERO------------------------------------------
                        If nB >= 8 And nB <= 11 Then 'RESISTANCE PRESSURES
                            ' Codes 8 and 9 are swapped relative to their order: 8 sets method 1
                            ' and 9 sets method 0.
                            Select Case nB
                                Case 8 : DS.Staging(IW).S(DSdim).Resist_PressureMethod = 1
                                Case 9 : DS.Staging(IW).S(DSdim).Resist_PressureMethod = 0
                                Case 10 : DS.Staging(IW).S(DSdim).Resist_PressureMethod = 2
                                Case 11 : DS.Staging(IW).S(DSdim).Resist_PressureMethod = 3

                            End Select
                        End If

                        If nB = 61 Then DS.Staging(IW).S(DSdim).Resist_PressureMethod = 4
                        If nB = 62 Then DS.Staging(IW).S(DSdim).Resist_PressureMethod = 5
                        If nB = 63 Then DS.Staging(IW).S(DSdim).ArchingSettingsNL.ConsiderArching = VALID

                        If nB = 64 Then DS.Staging(IW).S(DSdim).UseRowesMomentReduction = VALID
                        If nB = 73 Then DS.Staging(IW).S(DSdim).Drive_Use3D = VALID
                        If nB = 74 Then DS.Staging(IW).S(DSdim).RES_Use3D = VALID

                        '------------IF ANALYSIS TYPE IS PASSIVE WEDGE--------------------
                        If nB = 12 Then
                            DS.Staging(IW).S(DSdim).UseWallFRP = VALID
                        End If

                        If nB >= 13 And nB <= 16 Or nB = 72 Or nB = 76 Or nB = 83 Or nB = 88 Then 'WATER
                            ' The water mode is written to wall 0 whatever IW is, then copied to
                            ' walls 1 and up, so all walls share one mode per stage.
                            Select Case nB
                                Case 13 : DS.Staging(0).S(DSdim).Water.Mode = SimpleWaterType.UserSpecifiedValues
                                Case 14 : DS.Staging(0).S(DSdim).Water.Mode = SimpleWaterType.NotModeled
                                Case 15 : DS.Staging(0).S(DSdim).Water.Mode = SimpleWaterType.DrainedEverywhere
                                Case 16 : DS.Staging(0).S(DSdim).Water.Mode = SimpleWaterType.DrainedToBase
                                Case 72 : DS.Staging(0).S(DSdim).Water.Mode = SimpleWaterType.CompletelyDrained
                                Case 76 : DS.Staging(0).S(DSdim).Water.Mode = SimpleWaterType.AdvancedModeling
                                Case 83 : DS.Staging(0).S(DSdim).Water.Mode = SimpleWaterType.GeneralModel1
                                Case 88 : DS.Staging(0).S(DSdim).Water.Mode = SimpleWaterType.PiezometricGrid
                            End Select

                            If DS.GetNumberOfWalls > 0 Then 'Apply to all walls
                                For i = 1 To DS.GetNumberOfWalls
                                    DS.Staging(i).S(DSdim).Water.Mode = DS.Staging(0).S(DSdim).Water.Mode
                                Next
                            End If

                        End If

                        If nB = 77 Then DS.Staging(IW).S(DSdim).UseNetWaterForceMethod = VALID
                        If nB = 78 Then DS.Staging(IW).S(DSdim).RESIST_KP_EQUATION_DFR = MathTypes.FRcalc.FR_KPBOTH
                        ' Code 80 is also matched further down, so it sets both this Kp equation
                        ' and the below-grade driving pressure type.
                        If nB = 80 Then DS.Staging(IW).S(DSdim).RESIST_KP_EQUATION_DFR = MathTypes.FRcalc.FR_SUNDE
                        If nB = 81 Then DS.Staging(IW).S(DSdim).RESIST_KP_EQUATION_DFR = MathTypes.FRcalc.FR_ZSOIL
                        If nB = 84 Then DS.Staging(IW).S(DSdim).RESIST_KP_EQUATION_DFR = FRcalc.FR_GENERAL1

                        If nB = 85 Then DS.Staging(IW).S(DSdim).Use_FS_AxialGeotech_ForOpt = VALID

                        If nB = 86 Then DS.Staging(IW).S(DSdim).Calculate_AxialGEO = VALID
                        If nB = 87 Then DS.Staging(IW).S(DSdim).USE_FS_HYD_ForOpt = VALID

                        ' Earthquake use is set on the current wall, then on every wall from 0 up,
                        ' so the setting ends up uniform across walls.
                        If nB = 17 Then
                            DS.Staging(IW).S(DSdim).EQ_Use = VALID
                            If DS.GetNumberOfWalls > 0 Then 'Apply to all walls
                                For i As Integer = 0 To DS.GetNumberOfWalls
                                    DS.Staging(i).S(DSdim).EQ_Use = VALID
                                Next
                            End If
                        End If

                        If nB = 18 Then DS.Staging(IW).S(DSdim).AnalyzeSlopeStability = VALID
                        If nB = 19 Then DS.Auto_Redesign_Supports = VALID

                        ' B holds the base code 26 here, so codes 26, 27 and 28 select the three
                        ' below-grade driving pressure types.
                        B = 26
                        If nB >= B And nB <= B + 2 Then 'Driving Pressures Below grade
                            Select Case nB
                                Case B : DS.Staging(IW).S(DSdim).DriveType_PressuresBelowGrade = MathTypes.NE_Flag_Type.NE_FLAG_NO_NO
                                Case B + 1 : DS.Staging(IW).S(DSdim).DriveType_PressuresBelowGrade = MathTypes.NE_Flag_Type.NE_FLAG_uu
                                Case B + 2 : DS.Staging(IW).S(DSdim).DriveType_PressuresBelowGrade = MathTypes.NE_Flag_Type.NE_FLAG_dr
                            End Select
                        End If

                        If nB = 80 Then DS.Staging(IW).S(DSdim).DriveType_PressuresBelowGrade = MathTypes.NE_Flag_Type.NE_FLAG_dr2rho
                        If nB = 39 Then DS.Staging(IW).S(DSdim).DriveType_PressuresBelowGrade = MathTypes.NE_Flag_Type.NE_FLAG_U1_U2


                        If nB = 29 Then
                            ' Codes 29 and 30 switch between a named Kp equation when VALID is
                            ' True and the user-defined equation when it is False.
                            If VALID = True Then DS.Staging(IW).S(DSdim).RESIST_KP_EQUATION_DFR = MathTypes.FRcalc.FR_BRINCHHANSEN Else DS.Staging(IW).S(DSdim).RESIST_KP_EQUATION_DFR = MathTypes.FRcalc.FR_USERDEFINED
                        End If
                        If nB = 30 Then
                            If VALID = True Then DS.Staging(IW).S(DSdim).RESIST_KP_EQUATION_DFR = MathTypes.FRcalc.FR_RANKINE Else DS.Staging(IW).S(DSdim).RESIST_KP_EQUATION_DFR = MathTypes.FRcalc.FR_USERDEFINED
                        End If

                        If nB = 31 Then
                            DS.Staging(IW).S(DSdim).Use_UserTiebackGEOFS = VALID
                        End If

                        If nB = 38 Then DS.Staging(IW).S(DSdim).TiebackSTRmode = ValueParameterInteger

                        'WALL BEAM ANALYSIS TYPE--------
                        Select Case nB
                            Case 50 : DS.Staging(IW).S(DSdim).WallBeamAnalysisType = WallBAseAnalysis.Tieback
                            Case 51 : DS.Staging(IW).S(DSdim).WallBeamAnalysisType = WallBAseAnalysis.TwoSpan
                            Case 52 : DS.Staging(IW).S(DSdim).WallBeamAnalysisType = WallBAseAnalysis.ThreeSpanCantileverBeam
                            Case 53 : DS.Staging(IW).S(DSdim).WallBeamAnalysisType = WallBAseAnalysis.CantileverWall
                            Case 54 : DS.Staging(IW).S(DSdim).WallBeamAnalysisType = WallBAseAnalysis.PileBearing
                        End Select

                    End If

                    ' A section-level flag, written again on every wall and stage pass with the
                    ' same value.
                    If nB = 20 Then DS.DEEP_RED.Use_Toe_FS = VALID

                    ' Code 21 ignores the chosen stage range: B is reused as the stage count and
                    ' UseCost is set for every stage, first on wall 0 and then copied to the other
                    ' walls.
                    If nB = 21 Then
                        B = DS.GetNumberOfStages()
                        For A = 0 To B
                            DS.Staging(0).S(A).UseCost = VALID
                            If DS.GetNumberOfWalls > 0 Then 'Apply to all walls
                                For i = 1 To DS.GetNumberOfWalls
                                    DS.Staging(i).S(A).UseCost = DS.Staging(0).S(A).UseCost
                                Next
                            End If
                        Next
                    End If

                    ' Code 22 sets auto-scheduling for every wall, but only at the stage of the
                    ' current pass.
                    If nB = 22 Then
                        A = DSdim
                        For IC = 0 To DS.GetNumberOfWalls
                            DS.Staging(IC).S(A).UseAutoSchedule = VALID
                        Next
                    End If
                    ' The undrained analysis choice is written to wall 0 for the current stage and
                    ' copied to every other wall.
                    If nB >= 23 And nB <= 25 Then
                        A = DSdim
                        Select Case nB
                            Case 23 : DS.Staging(0).S(A).UndrainedAnalysis = 0
                            Case 24 : DS.Staging(0).S(A).UndrainedAnalysis = 1
                            Case 25 : DS.Staging(0).S(A).UndrainedAnalysis = 2
                        End Select
                        If DS.GetNumberOfWalls > 0 Then 'Apply to all walls
                            For i = 1 To DS.GetNumberOfWalls
                                DS.Staging(i).S(A).UndrainedAnalysis = DS.Staging(0).S(A).UndrainedAnalysis
                            Next
                        End If

                        If IsCalculated Then ResetCalculated(DS.Staging(0).S, 0, True)

                    End If

                    If nB = 32 Then DS.Staging(IW).S(DSdim).WedgeSettings.UseWedgeOptimization = VALID
                    ' Turning lining on or off raises both water levels to the larger of Z and
                    ' Zexc (for example Zexc 10 and Z 12 both become 12) and sets the water type
                    ' to excavation lining.
                    If nB = 35 Then
                        DS.Staging(IW).S(DSdim).Water.UseLining = VALID
                        Dim MyZ = Math.Max(DS.Staging(IW).S(DSdim).Water.Zexc, DS.Staging(IW).S(DSdim).Water.Z)
                        DS.Staging(IW).S(DSdim).Water.Zexc = MyZ
                        DS.Staging(IW).S(DSdim).Water.Z = MyZ

                        DS.Staging(IW).S(DSdim).Water.Type = WaterType.ExcavationLining
                    End If
                    If nB = 36 Then DS.Staging(IW).S(DSdim).IncludeWallFrictionForClays = VALID
                    If nB = 37 Then DS.Staging(IW).S(DSdim).SlopeCharacterize = ValueParameterInteger
                Next
            Next


            'CALL WATER RECALC
            For DSdim = iST1 To iST2
                ' The lining flags are pushed to the model only after every wall and stage has its
                ' new values, once per stage in the range.
                Select Case nB
                    Case 35 : Pass_LiningBooleansOnModel(DS, DSdim)
                End Select
            Next


        End Sub


        ''' <summary>
        ''' Applies a wall condition to the parent section with the prompts allowed, resets its
        ''' calculated state, and then repeats this without prompting for every section linked to
        ''' that parent. The ByVal option flags are passed ByRef into ApplyWallCondition, so Yes
        ''' answers for the parent are written back into these local copies. Linked sections
        ''' therefore receive the same wall and stage scope.
        ''' </summary>
        Sub ApplyWallConditionDS(ByRef DS() As DesignSection, ByRef DSIndex As Integer, ByRef Windex As Boolean, ByRef iST As Integer,
                                 ByRef MyCondition As Integer, ByVal OptAskApplyToAllStages As Boolean, ByVal OptApplyToAllStages As Boolean,
                                 ByVal OptApplyToAllWalls As Boolean, ByVal OptAskApplyToAllWalls As Boolean)

            Dim DSdim = GetMyDSparent(DS, DSIndex)
            ApplyWallCondition(DS(DSdim), Windex, iST, MyCondition, OptAskApplyToAllStages, OptApplyToAllStages, OptApplyToAllWalls, OptAskApplyToAllWalls)

            'RESET CALCULATED
            ResetCalculatedDesignSection(DS(DSdim), False)

            'Linked DS tiebacks walls
            If DS.GetUpperBound(0) > 0 Then
                For i = 0 To DS.GetUpperBound(0)
                    If i = DSdim Then Continue For
                    If Not DS(i).LinkToDesignSection Then Continue For
                    If DS(i).LinkIndex <> DSdim Then Continue For

                    ApplyWallCondition(DS(i), Windex, iST, MyCondition, False, OptApplyToAllStages, OptApplyToAllWalls, False)
                    'RESET CALCULATED
                    ResetCalculatedDesignSection(DS(i), False)

                Next
            End If
        End Sub

        Sub ApplyWallCondition(ByRef DS As DesignSection, ByRef Windex As Boolean, ByRef iST As Integer,
                                ByRef MyCondition As Integer, ByRef OptAskApplyToAllStages As Boolean, ByRef OptApplyToAllStages As Boolean,
                                ByRef OptApplyToAllWalls As Boolean, ByRef OptAskAllWalls As Boolean)

            Dim Iw1 = CInt(Windex), Iw2 = CInt(Windex)

            ' An explicit all-walls option wins; otherwise the user is asked only when there is
            ' more than one wall, and a Yes is written back through OptApplyToAllWalls.
            If OptApplyToAllWalls Then
                Iw1 = 0
                Iw2 = DS.GetNumberOfWalls
            ElseIf OptAskAllWalls Then
                If DS.GetNumberOfWalls > 0 Then
                    Dim MyAns = MsgBox("Would you like to apply the same wall conditions for all walls?", vbYesNo, MyProgName & ":  Warning?")
                    If MyAns = vbYes Then Iw1 = 0 : Iw2 = DS.GetNumberOfWalls : OptApplyToAllWalls = True
                End If

            End If

            ' The stage range starts as the single stage iST and may be widened to all stages by
            ' AskApplyToAllStages.
            Dim ST1 = iST, ST2 = iST
            Call AskApplyToAllStages(OptAskApplyToAllStages, OptApplyToAllStages, iST, ST1, ST2, DS.GetNumberOfStages)

            For IW = Iw1 To Iw2
                For DSdim = ST1 To ST2
                    DS.Staging(IW).S(DSdim).WallConditions = MyCondition
                Next
            Next

        End Sub

        ''' <summary>
        ''' Sets the stage range iST1 to iST2. When asking is enabled and there are stages beyond
        ''' stage 0, Yes gives 0 through nST1 and stores True in OptApplyToAllStages, and No stores
        ''' False without changing the range. When asking is off, the stored flag alone widens the
        ''' range. In every other case the caller's range is kept.
        ''' </summary>
        Sub AskApplyToAllStages(ByRef OptAskApplyToAllStages As Boolean, ByRef OptApplyToAllStages As Boolean, ByRef iST As Integer, ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef nST1 As Integer)
            If OptAskApplyToAllStages Then
                If nST1 > 0 Then
                    Dim MyAns = MsgBox("Would you like to apply the same wall conditions for all stages?", vbYesNo, MyProgName & ":  Warning?")
                    If MyAns = vbYes Then iST1 = 0 : iST2 = nST1 : OptApplyToAllStages = True Else OptApplyToAllStages = False
                End If
            ElseIf OptApplyToAllStages Then
                iST1 = 0
                iST2 = nST1
            End If
        End Sub


        ''' <summary>
        ''' Resolves the parent section, lets AskApplyToAllStages widen the stage range, and applies
        ''' the consolidation flag to the parent with a reset. The same final range and value then
        ''' go to every section linked to that parent.
        ''' </summary>
        Sub ApplyPerformConsolidationDS(ByRef DS() As DesignSection, ByRef DSIndex As Integer, ByRef iST1 As Integer, ByRef iST2 As Integer,
                                        ByRef MyVAL As Boolean, ByVal OptAskApplyToAllStages As Boolean, ByVal OptApplyToAllStages As Boolean)


            Dim DSdim = GetMyDSparent(DS, DSIndex)
            Dim A = iST1
            Dim nA = iST2
            AskApplyToAllStages(OptAskApplyToAllStages, OptApplyToAllStages, iST1, A, nA, DS(DSdim).GetNumberOfStages)

            ApplyPerformConsolidation(DS(DSdim), A, nA, MyVAL)

            'RESET CALCULATED
            ResetCalculatedDesignSection(DS(DSdim), False)


            'Linked DS tiebacks walls
            If DS.GetUpperBound(0) > 0 Then
                For i = 0 To DS.GetUpperBound(0)
                    If i = DSdim Then Continue For
                    If Not DS(i).LinkToDesignSection Then Continue For
                    If DS(i).LinkIndex <> DSdim Then Continue For

                    ApplyPerformConsolidation(DS(i), A, nA, MyVAL)
                    'RESET CALCULATED
                    ResetCalculatedDesignSection(DS(i), False)
                Next
            End If


        End Sub


        ''' <summary>
        ''' The outer loop runs over stages and the inner over every wall. Turning consolidation on
        ''' also forces the braced-cut analysis type and switches off strength reduction; turning it
        ''' off leaves those settings as they were.
        ''' </summary>
        Sub ApplyPerformConsolidation(ByRef DS As DesignSection, ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef val As Boolean)

            For IW = iST1 To iST2
                For i = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).S(IW).PerformConsolidation = val
                    If val Then
                        DS.Staging(i).S(IW).Analysistype = AnalysisType.BracedCUt
                        DS.Staging(i).S(IW).PerformStrengthReductionAnalysis = False
                    End If
                Next
            Next

        End Sub


        ''' <summary>
        ''' Builds tieback tier lists for a new wall on the right and passes them on with a fixed
        ''' angle of 20. Tiers start InitialDepth below the last right-surface point of the last
        ''' wall at the final stage and step down by TBvSpace. They stop before reaching within 1.5
        ''' times Dstep of ELexcFinal.
        ''' </summary>
        Sub AddTiebackWallTierOnRight(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef nDES As Integer, ByRef ELexcFinal As Double, ByRef Lwall As Double, ByRef InitialDepth As Double, ByRef TBvSpace As Double, ByRef Dstep As Double, ByRef Xoff As Double, Optional ByRef MyExcSide As Integer = 1)

            '------ADD TIEBACKS ON THE RIGHT SIDE------
            Dim ST = DS.GetNumberOfStages
            Dim j = DS.GetNumberOfWalls
            Dim ELtb = DS.Staging(j).S(ST).SurfaceR(DS.Staging(j).S(ST).SurfaceR.GetUpperBound(0)).Y - InitialDepth
            Dim LtbFix As New List(Of Double)
            Dim ELtop As New List(Of Double)
            Dim LtbFree As New List(Of Double)
            Dim TBsecIndex As New List(Of Integer)

            ' The default tieback lengths are replaced by a smaller pair when UnitSystem is
            ' greater than 1.
            Dim LwallTB As Double = 18 : Dim LwallAnchors As Double = 21
            Dim LtbFixList As New List(Of Double) : Dim LfreeList As New List(Of Double)

            If DS.ProjectInfo.UnitSystem > 1 Then LwallTB = 6 : LwallAnchors = 7

            '----CALCULATE TIEBACK ARRAYS AND TOP ARRAYS-----
            Dim EL = ELexcFinal
            ' Negating the spacing makes a positive TBvSpace step downward while ELtb stays at or
            ' above the final excavation. For example, a start of 100, spacing 10, Dstep 2 and
            ' final level 70 gives tiebacks at 100, 90 and 80. The excavation list becomes 98, 88,
            ' 78 and 70.
            Dim Ds9 = -TBvSpace
            Do While (Ds9 >= 0 And ELtb <= EL) Or (Ds9 < 0 And ELtb >= EL)

                If ELtb <= ELexcFinal + Dstep * 1.5 Then Exit Do
                ' Each tier records an excavation level Dstep below the tieback, the tieback
                ' elevation, both lengths and section index 0.
                LtbFree.Add(ELtb - Dstep) : ELtop.Add(ELtb) : LtbFixList.Add(LwallTB) : LfreeList.Add(LwallAnchors) : TBsecIndex.Add(0)

                ELtb += Ds9
            Loop
            ' The final excavation is appended, so the excavation list always has one more entry
            ' than the tieback lists.
            LtbFree.Add(ELexcFinal)

            'ADD TIEBACK ON RIGHT IN ALL STAGES
            AddTiebackWallTierOnRight(P3, DS, nDES, Lwall, 20, LtbFree, ELtop, LtbFixList, LfreeList, TBsecIndex, Xoff, MyExcSide)

        End Sub


        ''' <summary>
        ''' Moves the last right-surface point of the current last wall to that wall's X plus Xoff
        ''' in every stage, then adds a wall to the right. The new wall takes its top from its left
        ''' surface at the final stage and its length from Lwall. It copies water levels from the
        ''' wall it supports and receives its tiebacks and stages. It is then marked inactive as a
        ''' base wall in every stage, and the tiered water tables are set from wall 0's stage 0
        ''' level.
        ''' </summary>
        Sub AddTiebackWallTierOnRight(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef nDES As Integer, ByRef Lwall As Double, ByRef angle As Double,
                                       ByRef ELexc As List(Of Double), ByRef ELtb As List(Of Double), ByRef LtbFix As List(Of Double),
                                       ByRef LtbFree As List(Of Double), ByRef TBsecIndex As List(Of Integer), ByRef Xoff As Double, Optional ByRef MyExcSide As Integer = 1)

            Dim Y As Double
            Dim j = DS.GetNumberOfWalls

            'RIGHT SURFACE ALL STAGES
            For ST = 0 To DS.GetNumberOfStages
                ' The last index of the right surface array, whose point is moved to the new
                ' wall's offset position.
                Dim linkCount = DS.Staging(j).S(ST).SurfaceR.GetUpperBound(0)
                DS.Staging(j).S(ST).SurfaceR(linkCount).X = DS.Staging(j).MyWall.X + Xoff
            Next

            'ADD WALL TO RIGHT
            DeepCommandCenter.ADD_WALL_TO_RIGHT(DS, P3)

            Dim ST2 = DS.GetNumberOfStages
            ' j is read again so it refers to the last wall after the addition.
            j = DS.GetNumberOfWalls
            DS.Staging(j).MyWall.Top = DS.Staging(j).S(ST2).GetSurfaceELleft
            DS.Staging(j).MyWall.L = Lwall
            For ST = 0 To ST2
                ' Each stage's right surface level is set to the new wall's own left surface
                ' elevation.
                SetSurfaceLevelRight(DS, DS.Staging(j).S(ST).GetSurfaceELleft, ST, j, P3, True)
            Next

            'SET WATER .Z, .ZEXC TO SAME AS SUPPORTING WALL
            For ST = 0 To ST2
                ' Both the water level and the excavation water level take the supporting wall's
                ' excavation-side level, so the two sides start equal.
                DS.Staging(j).S(ST).Water.Z = DS.Staging(j - 1).S(ST).Water.Zexc
                DS.Staging(j).S(ST).Water.Zexc = DS.Staging(j - 1).S(ST).Water.Zexc
            Next

            'ADD TIEBACKS / ECC / Length and TYPES
            AddTiebacksAndStagesToWall(P3, DS, nDES, j, angle, ST2, ELexc, ELtb, LtbFix, LtbFree, TBsecIndex, MyExcSide)

            'MAKE INACTIVE FROM EXC ENG
            For ST = 0 To ST2
                ' Every stage of the new wall is marked as not an active base wall.
                DS.Staging(j).S(ST).BaseWallIsActive = False
            Next

            'SET WALL TYPES
            SetWaterTablesTieredWalls(DS, DS.Staging(0).S(0).Water.Z)


        End Sub
    End Class

#End Region

End Module
