' Copies analysis-method choices, given as numeric option codes or flag values, into the Stage
' records of design sections, one field per stage and wall. The lowest-level overloads take a
' single Stage or GroundWaterStageData and turn a code into a field value. The section-level
' overloads walk walls 0 through GetNumberOfWalls and stages MyN1 through MyN2, and Windex can
' limit them to one wall. The array-level overloads find the parent with GetMyDSparent and may
' widen the stage range through AskApplyToAllStages. They then apply the same change to the parent
' and to each section linked to DSindex, calling ResetCalculatedDesignSection on every section
' they change.
Option Explicit On
Option Strict On
Imports DeepEx2

Partial Module MOD_DeepCommandCenter

    Partial Public Class DeepCommandCenters

        ''' <summary>
        ''' Maps a menu code to the driving-side pressure method of one stage. The codes are not
        ''' contiguous: 1075 selects Elastic_m_05, 1060 selects Elastic_m_1 and 1013 selects
        ''' ACECONWall_Delta. A code with no matching Case leaves Drive_PressureMethod as it was,
        ''' whether it is in the explicit no-op group or anywhere else (for example 999 or 1090).
        ''' </summary>
        Public Sub Apply_DrivingPressureMethods(ByRef ST As Stage, ByRef MyChoice As Int32)
            Select Case MyChoice
                Case 1000
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.STANDARD
                Case 1001
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.CLA
                Case 1002
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.ENGLISH
                Case 1003
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.SCHMITZ
                Case 1004
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.CASagrande_LATERAL_STRESS
                Case 1005
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.OBERHOLTZER_ET_AL
                Case 1006
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.SCHMITZ_ET_AL
                Case 1012
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.CCCC_SIG_I
                Case 1070
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.Elastic_m_0
                Case 1075
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.Elastic_m_05
                Case 1060
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.Elastic_m_1
                Case 1078
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.Elastic_m_2
                Case 1079
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.Elastic_m_3
                Case 1080
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.BalancedEarthSoftRock_m_1
                Case 1081
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.BalancedEarthSoftRock_m_0
                Case 1082
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.BalancedEarthSoftRock_m_halfway
                Case 1083
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.STRATEGIC_HIGHWAY_RESEARCH_PROGRAM
                Case 1013
                    ST.Drive_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.ACECONWall_Delta
                ' These codes are accepted and ignored here. 1008 through 1011 are codes that
                ' Apply_ResistingPressureMethods maps to resisting methods, so passing one of them
                ' here changes nothing on the driving side.
                Case 1007, 1008, 1009, 1010, 1011, 1071, 1072, 1073, 1074, 1076, 1077
                    'do nothing
            End Select
        End Sub
        ''' <summary>
        ''' Sets the minimum driving-pressure option on a range of stages, with Windex choosing the
        ''' walls. -1 means every wall from 0 through GetNumberOfWalls, 0 means wall 0 only, and 1
        ''' or more means Staging(Windex) only, and only when UseRightWall is set. For example,
        ''' Windex = 1 with UseRightWall False changes nothing.
        ''' </summary>
        Public Sub Apply_MinDrivingPressureMethod(ByRef DS As DesignSection, ByRef MyChoice As Int32, ByRef MyN1 As Int32, ByRef MyN2 As Int32, ByRef Windex As Int32)
            Dim i As Integer
            Dim j As Integer
            If Windex = -1 Then
                ' The wall loop includes the value GetNumberOfWalls returns. The stage loop also
                ' runs MyN1 through MyN2 inclusive, and if MyN1 is greater than MyN2 no stage is
                ' touched.
                For i = 0 To DS.GetNumberOfWalls
                    For j = MyN1 To MyN2
                        Apply_MinDrivingPressureMethod(DS.Staging(i).S(j), MyChoice)
                    Next
                Next
                ' Without this return, the right-wall block below would go on to index
                ' Staging(Windex) with Windex = -1.
                Exit Sub
            End If
            If Windex = 0 Or Windex = -1 Then
                For j = MyN1 To MyN2
                    Apply_MinDrivingPressureMethod(DS.Staging(0).S(j), MyChoice)
                Next
            End If
            ' Right-wall writes use Windex itself as the wall index, so Windex must be a valid
            ' index into Staging.
            If DS.UseRightWall AndAlso (Windex >= 1 Or Windex = -1) Then
                For j = MyN1 To MyN2
                    Apply_MinDrivingPressureMethod(DS.Staging(Windex).S(j), MyChoice)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Stores the code as given, with no translation or range check, so whatever MyChoice holds
        ''' becomes MinPressureOpts.Type.
        ''' </summary>
        Public Sub Apply_MinDrivingPressureMethod(ByRef ST As Stage, ByRef MyChoice As Int32)
            ST.MinPressureOpts.Type = MyChoice
        End Sub
        ''' <summary>
        ''' Writes the same percentage to WallBeam_NegativeMomentPercent on each selected stage.
        ''' Walls are chosen by Windex exactly as in Apply_MinDrivingPressureMethod: -1 for all, 0
        ''' for wall 0, and 1 or more for that wall only when UseRightWall is set. NegPercent is
        ''' passed by value and stored unchanged.
        ''' </summary>
        Public Sub Apply_NegativeMomentPercent(ByRef DS As DesignSection, ByVal NegPercent As Double, ByRef MyN1 As Int32, ByRef MyN2 As Int32, ByRef Windex As Int32)
            Dim i As Integer
            Dim j As Integer
            If Windex = -1 Then
                For i = 0 To DS.GetNumberOfWalls
                    For j = MyN1 To MyN2
                        DS.Staging(i).S(j).WallBeam_NegativeMomentPercent = NegPercent
                    Next
                Next
                Exit Sub
            End If
            If Windex = 0 Or Windex = -1 Then
                For j = MyN1 To MyN2
                    DS.Staging(0).S(j).WallBeam_NegativeMomentPercent = NegPercent
                Next
            End If
            If DS.UseRightWall AndAlso (Windex >= 1 Or Windex = -1) Then
                For j = MyN1 To MyN2
                    DS.Staging(Windex).S(j).WallBeam_NegativeMomentPercent = NegPercent
                Next
            End If
        End Sub
        ''' <summary>
        ''' Caps the wall-level DFRP value at MaxPercent. Math.Min can only lower it: with DFRP 20
        ''' and MaxPercent 15 the result is 15, while DFRP 10 stays 10. The value sits on MyWall
        ''' rather than on a stage, so it holds per wall, and it is reached only when the stage
        ''' range MyN1 through MyN2 is not empty.
        ''' </summary>
        Public Sub Apply_MaxPassiveDeltaPercent(ByRef DS As DesignSection, ByVal MaxPercent As Double, ByRef MyN1 As Int32, ByRef MyN2 As Int32, ByRef Windex As Int32)
            Dim i As Integer
            Dim j As Integer
            If Windex = -1 Then
                For i = 0 To DS.GetNumberOfWalls
                    For j = MyN1 To MyN2
                        DS.Staging(i).MyWall.DFRP = Math.Min(DS.Staging(i).MyWall.DFRP, MaxPercent)
                    Next
                Next
                Exit Sub
            End If
            If Windex = 0 Or Windex = -1 Then
                For j = MyN1 To MyN2
                    DS.Staging(0).MyWall.DFRP = Math.Min(DS.Staging(0).MyWall.DFRP, MaxPercent)
                Next
            End If
            If DS.UseRightWall AndAlso (Windex >= 1 Or Windex = -1) Then
                For j = MyN1 To MyN2
                    DS.Staging(Windex).MyWall.DFRP = Math.Min(DS.Staging(Windex).MyWall.DFRP, MaxPercent)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Sets mElasticLoads on every stage of every wall, from stage 0 through GetNumberOfStages
        ''' inclusive. Unlike the other section setters here, it takes no stage range and no wall
        ''' selector.
        ''' </summary>
        Public Sub Apply_mElastic(ByRef DS As DesignSection, ByRef m As Double)
            For i As Integer = 0 To DS.GetNumberOfWalls
                For j As Integer = 0 To DS.GetNumberOfStages
                    DS.Staging(i).S(j).mElasticLoads = m
                Next
            Next
        End Sub
        ''' <summary>
        ''' Applies a resisting-pressure code to stages MyN1 through MyN2. Wall 0 changes when
        ''' Windex is 0 or -1.
        ''' </summary>
        Public Sub Apply_ResistingPressureMethods(ByRef DS As DesignSection, ByRef MyChoice As Int32, ByRef MyN1 As Int32, ByRef MyN2 As Int32, ByRef Windex As Int32)
            If Windex = 0 Or Windex = -1 Then
                For j As Integer = MyN1 To MyN2
                    Apply_ResistingPressureMethods(DS.Staging(0).S(j), MyChoice)
                Next
            End If
            ' The right side is always Staging(1) here, not Staging(Windex). It changes only for
            ' Windex 1 or -1 with UseRightWall set, so a Windex of 2 or more changes no wall.
            If DS.UseRightWall AndAlso (Windex = 1 Or Windex = -1) Then
                For j As Integer = MyN1 To MyN2
                    Apply_ResistingPressureMethods(DS.Staging(1).S(j), MyChoice)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Maps a menu code to the resisting-side pressure method of one stage. A code with no
        ''' matching Case leaves the stage unchanged.
        ''' </summary>
        Public Sub Apply_ResistingPressureMethods(ByRef ST As Stage, ByRef MyChoice As Int32)
            Select Case MyChoice
                Case 1009
                    ST.Resist_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.STANDARD
                Case 1010
                    ST.Resist_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.ENGLISH
                Case 1008
                    ST.Resist_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.CLA
                Case 1011
                    ST.Resist_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.SCHMITZ
                Case 1062
                    ST.Resist_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.CASagrande_LATERAL_STRESS
                Case 1061
                    ST.Resist_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.OBERHOLTZER_ET_AL
                ' 1063 selects the same SCHMITZ method as 1011 and also sets Resist_KpDIV to 1.5.
                Case 1063
                    ST.Resist_PressureMethod = MOD_ReadDeepEx.enumStdStressMethod.SCHMITZ
                    ' No other case touches Resist_KpDIV, so choosing 1011 after 1063 keeps the
                    ' 1.5.
                    ST.Resist_KpDIV = 1.5
            End Select
        End Sub
        ''' <summary>
        ''' Applies a water analysis mode to stages MyN1 through MyN2 on every wall, 0 through
        ''' GetNumberOfWalls. There is no wall selector.
        ''' </summary>
        Public Sub ApplyWaterAnalysisMethod(ByRef DS As DesignSection, ByRef MyChoice As Int32, ByRef MyN1 As Int32, ByRef MyN2 As Int32)
            For i As Integer = 0 To DS.GetNumberOfWalls
                ApplyWaterAnalysisMethod(DS.Staging(i).S, MyChoice, MyN1, MyN2)
            Next
        End Sub
        Public Sub ApplyWaterAnalysisMethod(ByRef S As List(Of Stage), ByRef MyChoice As Int32, ByRef MyN1 As Int32, ByRef MyN2 As Int32)
            ' Indexes the list directly, so MyN1 and MyN2 must be valid positions in S.
            For j As Integer = MyN1 To MyN2
                ApplyWaterAnalysisMethod(S(j).Water, MyChoice)
            Next
        End Sub
        ''' <summary>
        ''' Codes 11, 12 and 13 become Mode 1, 2 and 3. Any other code leaves Mode unchanged; for
        ''' example, 14 has no effect.
        ''' </summary>
        Public Sub ApplyWaterAnalysisMethod(ByRef W As GroundWaterStageData, ByRef MyChoice As Int32)
            Select Case MyChoice
                Case 11
                    W.Mode = 1
                Case 12
                    W.Mode = 2
                Case 13
                    W.Mode = 3
            End Select
        End Sub
        ''' <summary>
        ''' Sets IsTidal on the parent of DSindex and on its linked sections. iST_MIN and iST_MAX
        ''' both start at iST, so without the prompt only that one stage changes.
        ''' AskApplyToAllStages receives both, and the loops below use whatever values they hold
        ''' afterwards.
        ''' </summary>
        Public Sub ApplyWaterTidalConditions(ByRef DS As DesignSection(), ByRef DSindex As Int32, ByRef MyChoice As Boolean, ByRef iST As Int32, ByVal OptAskApplyToAllStages As Boolean)
            'if this is the parent the make a selection
            Dim iST_MIN As Integer = iST
            Dim iST_MAX As Integer = iST
            ' Changes start from the section GetMyDSparent returns for DSindex, which need not be
            ' DS(DSindex) itself.
            Dim i As Integer = GetMyDSparent(DS, DSindex)
            Dim cnti As Integer = DS(i).GetNumberOfStages
            ' The prompt is offered only when the caller asks for it and the parent has a positive
            ' stage count. With cnti = 0 the range stays at iST alone.
            If OptAskApplyToAllStages And cnti > 0 Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, iST_MIN, iST_MAX, cnti)
            End If
            ' The parent is changed first, then reset, before any linked section is visited.
            ApplyWaterTidalConditions(DS(i), MyChoice, iST_MIN, iST_MAX)
            ResetCalculatedDesignSection(DS(i), False)
            ' Linked sections receive the same stage range chosen for the parent. A section
            ' qualifies when it is not the parent, LinkToDesignSection is set, and its LinkIndex
            ' equals DSindex as passed in; the match is against DSindex, not the resolved index i.
            For j As Integer = 0 To DS.GetUpperBound(0)
                If j <> i AndAlso DS(j).LinkToDesignSection AndAlso DS(j).LinkIndex = DSindex Then
                    ApplyWaterTidalConditions(DS(j), MyChoice, iST_MIN, iST_MAX)
                    ' Each linked section gets its own reset right after its own change.
                    ResetCalculatedDesignSection(DS(j), False)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Writes IsTidal on stages MyN1 through MyN2 for every wall 0 through GetNumberOfWalls.
        ''' Each stage index must exist in every wall's S list.
        ''' </summary>
        Public Sub ApplyWaterTidalConditions(ByRef DS As DesignSection, ByRef MyChoice As Boolean, ByRef MyN1 As Int32, ByRef MyN2 As Int32)
            For j As Integer = MyN1 To MyN2
                For i As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).S(j).Water.IsTidal = MyChoice
                Next
            Next
        End Sub
        ''' <summary>
        ''' Uses the same parent, prompt and linked-section sequence as ApplyWaterTidalConditions,
        ''' but sets the wave-flooding flag instead.
        ''' </summary>
        Public Sub ApplyWaveFloodingConditions(ByRef DS As DesignSection(), ByRef DSindex As Int32, ByRef MyChoice As Boolean, ByRef iST As Int32, ByVal OptAskApplyToAllStages As Boolean)
            'if this is the parent the make a selection
            Dim iST_MIN As Integer = iST
            Dim iST_MAX As Integer = iST
            ' The parent comes from GetMyDSparent, and its stage count limits whether the prompt
            ' appears.
            Dim i As Integer = GetMyDSparent(DS, DSindex)
            Dim cnti As Integer = DS(i).GetNumberOfStages
            If OptAskApplyToAllStages And cnti > 0 Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, iST_MIN, iST_MAX, cnti)
            End If
            ApplyWaveFloodingConditions(DS(i), MyChoice, iST_MIN, iST_MAX)
            ResetCalculatedDesignSection(DS(i), False)
            For j As Integer = 0 To DS.GetUpperBound(0)
                If j <> i AndAlso DS(j).LinkToDesignSection AndAlso DS(j).LinkIndex = DSindex Then
                    ApplyWaveFloodingConditions(DS(j), MyChoice, iST_MIN, iST_MAX)
                    ResetCalculatedDesignSection(DS(j), False)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Writes WavesAreFloodLoads on stages MyN1 through MyN2 of every wall.
        ''' </summary>
        Public Sub ApplyWaveFloodingConditions(ByRef DS As DesignSection, ByRef MyChoice As Boolean, ByRef MyN1 As Int32, ByRef MyN2 As Int32)
            For j As Integer = MyN1 To MyN2
                For i As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).S(j).Water.WavesAreFloodLoads = MyChoice
                Next
            Next
        End Sub
        ''' <summary>
        ''' Uses the same sequence again for the water-flow flooding flag: the parent first, then
        ''' each section whose LinkIndex equals DSindex, with a reset after each.
        ''' </summary>
        Public Sub ApplyFlowFloodingConditions(ByRef DS As DesignSection(), ByRef DSindex As Int32, ByRef MyChoice As Boolean, ByRef iST As Int32, ByVal OptAskApplyToAllStages As Boolean)
            'if this is the parent the make a selection
            Dim iST_MIN As Integer = iST
            Dim iST_MAX As Integer = iST
            Dim i As Integer = GetMyDSparent(DS, DSindex)
            Dim cnti As Integer = DS(i).GetNumberOfStages
            If OptAskApplyToAllStages And cnti > 0 Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, iST_MIN, iST_MAX, cnti)
            End If
            ApplyFlowFloodingConditions(DS(i), MyChoice, iST_MIN, iST_MAX)
            ResetCalculatedDesignSection(DS(i), False)
            For j As Integer = 0 To DS.GetUpperBound(0)
                If j <> i AndAlso DS(j).LinkToDesignSection AndAlso DS(j).LinkIndex = DSindex Then
                    ApplyFlowFloodingConditions(DS(j), MyChoice, iST_MIN, iST_MAX)
                    ResetCalculatedDesignSection(DS(j), False)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Writes WaterFlowAreFloodLoads on stages MyN1 through MyN2 of every wall.
        ''' </summary>
        Public Sub ApplyFlowFloodingConditions(ByRef DS As DesignSection, ByRef MyChoice As Boolean, ByRef MyN1 As Int32, ByRef MyN2 As Int32)
            For j As Integer = MyN1 To MyN2
                For i As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).S(j).Water.WaterFlowAreFloodLoads = MyChoice
                Next
            Next
        End Sub

        ''' <summary>
        ''' Uses the same sequence for the bearing-capacity equation choice, which is passed along
        ''' as an integer without translation.
        ''' </summary>
        Public Sub ApplyBearingCapEquation(ByRef DS As DesignSection(), ByRef DSindex As Int32, ByRef MyChoice As Integer, ByRef iST As Int32, ByVal OptAskApplyToAllStages As Boolean)
            'if this is the parent the make a selection
            Dim iST_MIN As Integer = iST
            Dim iST_MAX As Integer = iST
            Dim i As Integer = GetMyDSparent(DS, DSindex)
            Dim cnti As Integer = DS(i).GetNumberOfStages
            If OptAskApplyToAllStages And cnti > 0 Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, iST_MIN, iST_MAX, cnti)
            End If
            ApplyBearingCapEquation(DS(i), MyChoice, iST_MIN, iST_MAX)
            ResetCalculatedDesignSection(DS(i), False)
            For j As Integer = 0 To DS.GetUpperBound(0)
                If j <> i AndAlso DS(j).LinkToDesignSection AndAlso DS(j).LinkIndex = DSindex Then
                    ApplyBearingCapEquation(DS(j), MyChoice, iST_MIN, iST_MAX)
                    ResetCalculatedDesignSection(DS(j), False)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Copies MyChoice into Bearing_Capacity_Equation on each selected stage of every wall. No
        ''' check is made on the value here.
        ''' </summary>
        Public Sub ApplyBearingCapEquation(ByRef DS As DesignSection, ByRef MyChoice As Integer, ByRef MyN1 As Int32, ByRef MyN2 As Int32)
            For j As Integer = MyN1 To MyN2
                For i As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).S(j).Bearing_Capacity_Equation = MyChoice
                Next
            Next
        End Sub


        ''' <summary>
        ''' Follows the same parent and linked-section sequence, but does not write a stage field
        ''' directly. Instead it issues the BEARING_CAPACITY_SOIL_RES_MULT_OPT command through
        ''' Apply_CalculationCommand, carrying MyVAL.
        ''' </summary>
        Public Sub ApplyBearingCapSoilResMOPT(ByRef DS As DesignSection(), ByRef DSindex As Int32, ByRef MyVAL As Boolean, ByRef iST As Int32, ByVal OptAskApplyToAllStages As Boolean)
            'if this is the parent the make a selection
            Dim iST_MIN As Integer = iST
            Dim iST_MAX As Integer = iST
            Dim i As Integer = GetMyDSparent(DS, DSindex)
            Dim cnti As Integer = DS(i).GetNumberOfStages
            If OptAskApplyToAllStages And cnti > 0 Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, iST_MIN, iST_MAX, cnti)
            End If
            ' Issues one command per stage, iST_MIN through iST_MAX, on the parent only.
            For j As Integer = iST_MIN To iST_MAX
                Apply_CalculationCommand(DS(i), j, Global_ENVIRON.enumInputCommands.BEARING_CAPACITY_SOIL_RES_MULT_OPT, MyVAL, 0, False, True, 0, 0)
            Next
            ResetCalculatedDesignSection(DS(i), False)
            For j As Integer = 0 To DS.GetUpperBound(0)
                If j <> i AndAlso DS(j).LinkToDesignSection AndAlso DS(j).LinkIndex = DSindex Then
                    ' Linked sections get the same per-stage commands over the same range,
                    ' followed by their own reset.
                    For k As Integer = iST_MIN To iST_MAX
                        Apply_CalculationCommand(DS(j), k, Global_ENVIRON.enumInputCommands.BEARING_CAPACITY_SOIL_RES_MULT_OPT, MyVAL, 0, False, True, 0, 0)
                    Next
                    ResetCalculatedDesignSection(DS(j), False)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Copies MyChoice into GravityWallSupportMoments for stages MyN1 through MyN2 on every
        ''' wall.
        ''' </summary>
        Public Sub ApplyGravityWallFSrotMethod(ByRef DS As DesignSection, ByRef MyChoice As Integer, ByRef MyN1 As Int32, ByRef MyN2 As Int32)
            For j As Integer = MyN1 To MyN2
                For i As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).S(j).GravityWallSupportMoments = MyChoice
                Next
            Next
        End Sub
        ''' <summary>
        ''' Applies the integer MyVAL as the gravity-wall support-moment choice, through the
        ''' overload above, to the parent and then to each linked section. Each section is reset
        ''' after its change.
        ''' </summary>
        Public Sub ApplyGravityWallFSrotMethod(ByRef DS As DesignSection(), ByRef DSindex As Int32, ByRef MyVAL As Int32, ByRef iST As Int32, ByVal OptAskApplyToAllStages As Boolean)
            'if this is the parent the make a selection
            Dim iST_MIN As Integer = iST
            Dim iST_MAX As Integer = iST
            Dim i As Integer = GetMyDSparent(DS, DSindex)
            Dim cnti As Integer = DS(i).GetNumberOfStages
            If OptAskApplyToAllStages And cnti > 0 Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, iST_MIN, iST_MAX, cnti)
            End If
            ApplyGravityWallFSrotMethod(DS(i), MyVAL, iST_MIN, iST_MAX)
            ResetCalculatedDesignSection(DS(i), False)
            For j As Integer = 0 To DS.GetUpperBound(0)
                If j <> i AndAlso DS(j).LinkToDesignSection AndAlso DS(j).LinkIndex = DSindex Then
                    For k As Integer = iST_MIN To iST_MAX
                        ApplyGravityWallFSrotMethod(DS(j), MyVAL, iST_MIN, iST_MAX)
                    Next
                    ResetCalculatedDesignSection(DS(j), False)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Applies MyVAL as the MSE sliding method through ApplyMSEslidingMethod, first on the
        ''' parent and then on each section linked to DSindex.
        ''' </summary>
        Public Sub ApplyMSEFSslidingMethod(ByRef DS As DesignSection(), ByRef DSindex As Int32, ByRef MyVAL As Int32, ByRef iST As Int32, ByVal OptAskApplyToAllStages As Boolean)
            'if this is the parent the make a selection
            Dim iST_MIN As Integer = iST
            Dim iST_MAX As Integer = iST
            Dim i As Integer = GetMyDSparent(DS, DSindex)
            Dim cnti As Integer = DS(i).GetNumberOfStages
            If OptAskApplyToAllStages And cnti > 0 Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, iST_MIN, iST_MAX, cnti)
            End If
            ' The parent gets the whole chosen stage range in one call.
            ApplyMSEslidingMethod(DS(i), MyVAL, iST_MIN, iST_MAX)
            ResetCalculatedDesignSection(DS(i), False)
            For j As Integer = 0 To DS.GetUpperBound(0)
                If j <> i AndAlso DS(j).LinkToDesignSection AndAlso DS(j).LinkIndex = DSindex Then
                    For k As Integer = iST_MIN To iST_MAX
                        ApplyMSEslidingMethod(DS(j), MyVAL, iST_MIN, iST_MAX)
                    Next
                    ResetCalculatedDesignSection(DS(j), False)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Writes MSE_Sliding_METHOD on stages MyN1 through MyN2 of every wall. The integer is
        ''' stored as given.
        ''' </summary>
        Public Sub ApplyMSEslidingMethod(ByRef DS As DesignSection, ByRef MyChoice As Integer, ByRef MyN1 As Int32, ByRef MyN2 As Int32)
            For j As Integer = MyN1 To MyN2
                For i As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).S(j).MSE_Sliding_METHOD = MyChoice
                Next
            Next
        End Sub
        ''' <summary>
        ''' Applies MyVAL as the MSE bearing method through ApplyMSEbearingMethod, using the same
        ''' parent, prompt and linked-section steps.
        ''' </summary>
        Public Sub ApplyMSEFSbearingMethod(ByRef DS As DesignSection(), ByRef DSindex As Int32, ByRef MyVAL As Int32, ByRef iST As Int32, ByVal OptAskApplyToAllStages As Boolean)
            'if this is the parent the make a selection
            Dim iST_MIN As Integer = iST
            Dim iST_MAX As Integer = iST
            Dim i As Integer = GetMyDSparent(DS, DSindex)
            Dim cnti As Integer = DS(i).GetNumberOfStages
            If OptAskApplyToAllStages And cnti > 0 Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, iST_MIN, iST_MAX, cnti)
            End If
            ApplyMSEbearingMethod(DS(i), MyVAL, iST_MIN, iST_MAX)
            ResetCalculatedDesignSection(DS(i), False)
            For j As Integer = 0 To DS.GetUpperBound(0)
                If j <> i AndAlso DS(j).LinkToDesignSection AndAlso DS(j).LinkIndex = DSindex Then
                    For k As Integer = iST_MIN To iST_MAX
                        ApplyMSEbearingMethod(DS(j), MyVAL, iST_MIN, iST_MAX)
                    Next
                    ResetCalculatedDesignSection(DS(j), False)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Writes MSE_Bearing_METHOD on stages MyN1 through MyN2 of every wall.
        ''' </summary>
        Public Sub ApplyMSEbearingMethod(ByRef DS As DesignSection, ByRef MyChoice As Integer, ByRef MyN1 As Int32, ByRef MyN2 As Int32)
            For j As Integer = MyN1 To MyN2
                For i As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).S(j).MSE_Bearing_METHOD = MyChoice
                Next
            Next
        End Sub

        ''' <summary>
        ''' Sets the GRAV_BEARING_AVERAGE_MULT_SUPPORTS flag through the shared sequence, resetting
        ''' the parent and every linked section that changes.
        ''' </summary>
        Public Sub ApplyGravityBearingStressMethodMultSupports(ByRef DS As DesignSection(), ByRef DSindex As Int32, ByRef MyVAL As Boolean, ByRef iST As Int32, ByVal OptAskApplyToAllStages As Boolean)
            'if this is the parent the make a selection
            Dim iST_MIN As Integer = iST
            Dim iST_MAX As Integer = iST
            Dim i As Integer = GetMyDSparent(DS, DSindex)
            Dim cnti As Integer = DS(i).GetNumberOfStages
            If OptAskApplyToAllStages And cnti > 0 Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, iST_MIN, iST_MAX, cnti)
            End If
            ApplyGravityBearingStressMethodMultSupports(DS(i), MyVAL, iST_MIN, iST_MAX)
            ResetCalculatedDesignSection(DS(i), False)
            For j As Integer = 0 To DS.GetUpperBound(0)
                If j <> i AndAlso DS(j).LinkToDesignSection AndAlso DS(j).LinkIndex = DSindex Then
                    For k As Integer = iST_MIN To iST_MAX
                        ApplyGravityBearingStressMethodMultSupports(DS(j), MyVAL, iST_MIN, iST_MAX)
                    Next
                    ResetCalculatedDesignSection(DS(j), False)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Writes the flag on stages MyN1 through MyN2 of every wall. The flag is stored per stage,
        ''' so stages outside the range keep their own values.
        ''' </summary>
        Public Sub ApplyGravityBearingStressMethodMultSupports(ByRef DS As DesignSection, ByRef MyChoice As Boolean, ByRef MyN1 As Int32, ByRef MyN2 As Int32)
            For j As Integer = MyN1 To MyN2
                For i As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).S(j).GRAV_BEARING_AVERAGE_MULT_SUPPORTS = MyChoice
                Next
            Next
        End Sub

        ''' <summary>
        ''' Writes GRAV_BEARING_NREACT_AT_CENTER_LARGE_FS_ROT on stages MyN1 through MyN2 of every
        ''' wall. The array overload below calls it with the range it has settled on.
        ''' </summary>
        Public Sub ApplyGravityWallHighFSbearingLimits(ByRef DS As DesignSection, ByRef MyChoice As Boolean, ByRef MyN1 As Int32, ByRef MyN2 As Int32)
            For j As Integer = MyN1 To MyN2
                For i As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).S(j).GRAV_BEARING_NREACT_AT_CENTER_LARGE_FS_ROT = MyChoice
                Next
            Next
        End Sub
        ''' <summary>
        ''' Applies the flag through the shared sequence: first the parent, then each section whose
        ''' LinkIndex equals DSindex, with a reset after each.
        ''' </summary>
        Public Sub ApplyGravityWallHighFSbearingLimits(ByRef DS As DesignSection(), ByRef DSindex As Int32, ByRef MyVAL As Boolean, ByRef iST As Int32, ByVal OptAskApplyToAllStages As Boolean)
            'if this is the parent the make a selection
            Dim iST_MIN As Integer = iST
            Dim iST_MAX As Integer = iST
            Dim i As Integer = GetMyDSparent(DS, DSindex)
            Dim cnti As Integer = DS(i).GetNumberOfStages
            If OptAskApplyToAllStages And cnti > 0 Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, iST_MIN, iST_MAX, cnti)
            End If
            ApplyGravityWallHighFSbearingLimits(DS(i), MyVAL, iST_MIN, iST_MAX)
            ResetCalculatedDesignSection(DS(i), False)
            For j As Integer = 0 To DS.GetUpperBound(0)
                If j <> i AndAlso DS(j).LinkToDesignSection AndAlso DS(j).LinkIndex = DSindex Then
                    For k As Integer = iST_MIN To iST_MAX
                        ApplyGravityWallHighFSbearingLimits(DS(j), MyVAL, iST_MIN, iST_MAX)
                    Next
                    ResetCalculatedDesignSection(DS(j), False)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Turns UseCustomFSpiles on or off for the chosen stages of the parent and of each linked
        ''' section, then resets each one.
        ''' </summary>
        Public Sub ApplyPileFScustom(ByRef DS As DesignSection(), ByRef DSindex As Int32, ByRef MyChoice As Boolean, ByRef iST As Int32, ByVal OptAskApplyToAllStages As Boolean)
            'if this is the parent the make a selection
            Dim iST_MIN As Integer = iST
            Dim iST_MAX As Integer = iST
            Dim i As Integer = GetMyDSparent(DS, DSindex)
            Dim cnti As Integer = DS(i).GetNumberOfStages
            If OptAskApplyToAllStages And cnti > 0 Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, iST_MIN, iST_MAX, cnti)
            End If
            ApplyPileFScustom(DS(i), MyChoice, iST_MIN, iST_MAX)
            ResetCalculatedDesignSection(DS(i), False)
            For j As Integer = 0 To DS.GetUpperBound(0)
                If j <> i AndAlso DS(j).LinkToDesignSection AndAlso DS(j).LinkIndex = DSindex Then
                    ApplyPileFScustom(DS(j), MyChoice, iST_MIN, iST_MAX)
                    ResetCalculatedDesignSection(DS(j), False)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Writes UseCustomFSpiles on stages MyN1 through MyN2 of every wall.
        ''' </summary>
        Public Sub ApplyPileFScustom(ByRef DS As DesignSection, ByRef MyChoice As Boolean, ByRef MyN1 As Int32, ByRef MyN2 As Int32)
            For j As Integer = MyN1 To MyN2
                For i As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).S(j).UseCustomFSpiles = MyChoice
                Next
            Next
        End Sub
        ''' <summary>
        ''' Passes a Double pile shaft value, with the chosen stage range, to the section-level
        ''' ApplyPileFSshaft. It does this for the parent and then for each section linked to
        ''' DSindex, and resets each section after its change.
        ''' </summary>
        Public Sub ApplyPileFSshaft(ByRef DS As DesignSection(), ByRef DSindex As Int32, ByRef MyChoice As Double, ByRef iST As Int32, ByVal OptAskApplyToAllStages As Boolean)
            'if this is the parent the make a selection
            Dim iST_MIN As Integer = iST
            Dim iST_MAX As Integer = iST
            Dim i As Integer = GetMyDSparent(DS, DSindex)
            Dim cnti As Integer = DS(i).GetNumberOfStages
            If OptAskApplyToAllStages And cnti > 0 Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, iST_MIN, iST_MAX, cnti)
            End If
            ' The same value and range are used for the parent and for every linked section.
            ApplyPileFSshaft(DS(i), MyChoice, iST_MIN, iST_MAX)
            ResetCalculatedDesignSection(DS(i), False)
            For j As Integer = 0 To DS.GetUpperBound(0)
                If j <> i AndAlso DS(j).LinkToDesignSection AndAlso DS(j).LinkIndex = DSindex Then
                    ApplyPileFSshaft(DS(j), MyChoice, iST_MIN, iST_MAX)
                    ResetCalculatedDesignSection(DS(j), False)
                End If
            Next
        End Sub

    End Class
End Module
