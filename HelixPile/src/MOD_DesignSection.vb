Imports DeepEx
Imports OpenTK.Input
Imports SAP2000v1
Imports TriangleNet

Partial Module MOD_DesignSection
    Public WhatCalledMe As String
    Public UserIsDeletingStagesNow As Boolean
    Public UpdateFormMainNewTabsNow As Boolean

    Public MyProjectFilename As String
    Public Const EXCAVATION_SHAPE_LONG = 0
    Public Const EXCAVATION_SHAPE_BOX = 1
    Public Const EXCAVATION_SHAPE_CIRCULAR = 2
    Public Const EXCAVATION_SHAPE_CORNER = 3
    Public Const EQ_ModeTwoWalls_Auto As Integer = 0
    Public Const EQ_ModeTwoWalls_LeftWallOnly As Integer = 1
    Public Const EQ_ModeTwoWalls_RightWallOnly As Integer = 2

    Public ShowLoadsOnDrawing As Boolean = True
    Public tempsMG As String = "Program not licensed. Program will close" & vbNewLine & "Please visit www.vendor-site.example and purchase a license."
    Public tempsMG23 As String = "The License credentials provided are incorrect. Please check each input and try again"
    Public tempLOGS22 As String = "Please select the correct format of your Licensing Method"
    Public tempDKDK As String = "License not found"

    ''' <summary>
    ''' Returns the given section first. Then, in ascending index order, it adds its parent if it
    ''' has one and every other section linked to that parent. For example, with sections 2 and 3
    ''' both linked to 0, passing 2 gives 2, 0, 3 and passing 0 gives 0, 2, 3. No index appears
    ''' twice.
    ''' </summary>
    Public Function GetLinkedDesignSections(ByRef DS() As DesignSection, ByRef DSindex As Integer) As List(Of Integer)
        Dim myList As New List(Of Integer) ' This will be used to receive the List of Design Sections
        myList.Add(DSindex) ' This adds the current design Section in the list.

        ' GetMyDSparent can switch off an invalid link on DS(DSindex), so this call may change the
        ' array.
        Dim MyDSparent As Integer = GetMyDSparent(DS, DSindex)
        Dim OK1 As Boolean

        For iDS As Integer = 0 To DS.GetUpperBound(0)
            If iDS <> DSindex Then
                OK1 = False
                If DS(iDS).LinkToDesignSection = True And DS(iDS).LinkIndex = MyDSparent Then OK1 = True
                If iDS = MyDSparent Then OK1 = True

                If OK1 = True Then myList.Add(iDS)
            End If
        Next iDS

        Return myList
    End Function

    ''' <summary>
    ''' Zeroes the three stored reaction arrays at every stage where a support is inactive, so an
    ''' inactive stage reports no reaction from an earlier calculation.
    ''' </summary>
    Public Sub ResetSupportInactiveReactions(ByRef DS As DesignSection)
        'THIS SUB ZEROES OUT SUPPORTS REACTIONS SO THAT INACTIVE SUPPORT STAGES DON'T PROPERLY STORE THE PREVIOUS REACTIONS
        On Error Resume Next

        ' With On Error Resume Next active, a statement that raises an error is skipped and
        ' execution continues with the next one.
        If DS.Supports.Count = 0 Then Exit Sub
        Dim nS As Integer = DS.Supports.Count - 1
        For [iS] As Integer = 0 To nS
            ' The stage range comes from IsActive; Fx, FxEND and FxST are indexed with the same
            ' stage numbers.
            Dim sizeTTT As Integer = DS.Supports([iS]).IsActive.GetUpperBound(0)
            For iST As Integer = 0 To sizeTTT
                If DS.Supports([iS]).IsActive(iST) = False Then
                    DS.Supports([iS]).Fx(iST) = 0
                    DS.Supports([iS]).FxEND(iST) = 0
                    DS.Supports([iS]).FxST(iST) = 0
                End If
            Next iST
        Next [iS]
    End Sub

    ''' <summary>
    ''' Sets DS.CalculationState to one value: 0 when the section is not calculated, 1 when it is
    ''' calculated and every check passes, 3 when a selected method still has an uncalculated stage,
    ''' 2 when any check fails or an error is raised, and 4 when only a service stress or crack
    ''' limit of a staged wall is exceeded. The first state 2 or 3 found jumps straight to
    ''' CalculationStateCheck. State 3 is tested before any design check, so it hides design
    ''' failures.
    ''' </summary>
    Public Sub Examine_CalculationStateDesignSection(ByRef DS As DesignSection)
        'What this sub checks to determine is the Safety Factors have been exceeded, if the structural design checks pass or fail,
        'and then assigns the value for each stage in the variable DS.CalculationState. The classes (variables) involved are summarized below
        'DS.CalculationState = CalculationState of the Design Section:
        'Stage.CalculationStates = CalculationState of each stage
        'Stage.SPRcalculationState = Calculation State for Springs results
        'Stage.WallCalculationState = Calculation State for Wall Flexure results (with Conventional Method)
        'Stage.FEM_CalculationState = Calculation State for FEM results
        'Stage.SupportCalculationState = Calculation State for Support results
        'Stage.TOE_CalculationState = Calculation State for FS at Toe obtained with Conventional Method
        'Stage.SLP_CalculationState = Calculation State for FS at Toes obtained with Limit Equilibrium Method


        Dim tempState As Integer = 0 'Value holder
        Dim tempIsCalculated As Boolean
        Dim tempD As Double

        Try
            Dim nST As Integer = DS.GetNumberOfStages
            ' Only a calculated section starts at 1. When IsCalculated is False the state stays 0
            ' unless a later check raises 3 or 2.
            If DS.IsCalculated = True Then tempState = 1

            If DS.UseSprings = True Then
                ' Stage loops run from 0 to nST inclusive, so GetNumberOfStages is used as the
                ' last stage index.
                For iST As Integer = 0 To nST
                    ' Spring results are read from wall 0 only; the conventional check below
                    ' inspects every wall.
                    If DS.Staging(0).S(iST).SpringIsCalculated = False Then
                        tempState = 3
                        GoTo CalculationStateCheck
                    End If
                Next iST
            End If

            If DS.UseConventional = True Then
                For iST As Integer = 0 To nST
                    For iW As Integer = 0 To DS.GetNumberOfWalls
                        If DS.Staging(iW).S(iST).IsCalculated = False Then
                            tempState = 3
                            GoTo CalculationStateCheck
                        End If
                    Next iW
                Next iST
            End If

            If DS.UseFE = True Then
                For iST As Integer = 0 To nST
                    If DS.Staging(0).S(iST).FEM_IsCalculated = False Then
                        tempState = 3
                        GoTo CalculationStateCheck
                    End If
                Next iST
            End If

SkipAllChecks:
            ' This skips only the wall flexure, shear and contiguous wall element checks.
            ' Supports, piles, safety factors, wale beams and support elements are still checked.
            If DS.DoNotPerformStructuralDesign = True Then GoTo SkipAllWallChecks

            'CalculationState = 2: means there was an error with the design, and a more significant design is required.
            'This is flagged if :
            ' 1- Extreme forces exceed the maximum allowable limit
            ' 2- Service Forces exceed the maximum allowable limit
            ' 3- Shear Reinforcement does not meet minimum area
            For iW As Integer = 0 To DS.GetNumberOfWalls
                ' Ratios at or above 1.0 fail here and for supports. Wale beams and support
                ' elements further down fail only above 1.0.
                If DS.Staging(iW).Wres.RES.STRmaxM >= 1.0# Then tempState = 2 : GoTo CalculationStateCheck
                If DS.Staging(iW).Wres.RES.STRmax >= 1.0# Then tempState = 2 : GoTo CalculationStateCheck
                If DS.Staging(iW).Wres.RES.STRmaxV >= 1.0# Then tempState = 2 : GoTo CalculationStateCheck
                If DS.Staging(iW).Wres.RES.ServiceStressesExistB = True Then
                    If DS.Staging(iW).Wres.RES.FICmaxENV > 1.0# Then 'This is extremely uncommon. Most likely some code imposes this. Flag this as CalculationState=4.
                        ' Exceeding a service limit does not jump out, so a later failing check
                        ' can still replace 4 with 2. It only upgrades a state of 1, so an
                        ' uncalculated section keeps 0.
                        If tempState = 1 Then tempState = 4
                        tempState = System.Math.Min(tempState, 4)
                    End If
                    If DS.Staging(iW).Wres.RES.FISmaxENV > 1.0# Then 'Looks like some codes actually check this, and do not allow crack widths to go over a certain limit.
                        If tempState = 1 Then tempState = 4 'Flag this as CalculationState=4.
                        tempState = System.Math.Min(tempState, 4)
                    End If
                End If

                If DS.Staging(iW).Wres.RES.Shear_ReinforcementIsChecked = True Then
                    ' A negative minimum size means no limit applies. Zero still counts as a
                    ' limit, unlike spacing and area below, which need a positive code value
                    ' before a shortfall fails.
                    If DS.Staging(iW).Wres.RES.Shear_MeetsMinSize = False And DS.Staging(iW).Wres.RES.Shear_MinSize >= 0.0# Then
                        tempState = 2 : GoTo CalculationStateCheck
                    End If
                    If DS.Staging(iW).Wres.RES.Shear_MeetsSpacing = False And DS.Staging(iW).Wres.RES.Shear_MaxSpaceV > 0.0# Then
                        tempState = 2 : GoTo CalculationStateCheck
                    End If
                    If DS.Staging(iW).Wres.RES.Shear_MeetsMinArea = False And DS.Staging(iW).Wres.RES.Shear_MinShearAreaCode > 0.0# Then
                        tempState = 2 : GoTo CalculationStateCheck
                    End If
                End If
            Next iW

            'Do contiguous wall calculation check- State 2 means we'll need a bigger rectangle
            Try
                ' Errors inside this block are swallowed and the scan moves on to supports, so a
                ' failure here does not produce state 2 the way the outer Catch does.
                If DS.WallElements.Count = 0 Then GoTo SkipContiguousWallCheck
                For iW As Integer = 0 To DS.WallElements.Count - 1
                    If DS.WallElements(iW).STRmaxM >= 1.0# Then tempState = 2 : GoTo CalculationStateCheck
                    If DS.WallElements(iW).STRmax >= 1.0# Then tempState = 2 : GoTo CalculationStateCheck
                    If DS.WallElements(iW).STRmaxV >= 1.0# Then tempState = 2 : GoTo CalculationStateCheck
                    ' The stage range comes from IsActive. The per-stage service and shear arrays
                    ' are indexed with the same stage numbers.
                    For iST As Integer = 0 To DS.WallElements(iW).IsActive.GetUpperBound(0)
                        If DS.WallElements(iW).IsActive(iST) = True Then
                            If DS.WallElements(iW).ServiceStressesExistB(iST) = True Then
                                ' For contiguous wall elements an exceeded service stress or crack
                                ' value fails outright with state 2, not the state 4 used for
                                ' staged walls.
                                If DS.WallElements(iW).FICmaxENV > 1.0# Then tempState = 2 : GoTo CalculationStateCheck
                                If DS.WallElements(iW).FISmaxENV > 1.0# Then tempState = 2 : GoTo CalculationStateCheck
                            End If
                            If DS.WallElements(iW).Shear_ReinforcementIsChecked(iST) = True Then
                                If DS.WallElements(iW).Shear_MeetsMinSize(iST) = False And DS.WallElements(iW).Shear_MinSize(iST) >= 0.0# Then
                                    tempState = 2 : GoTo CalculationStateCheck
                                End If
                                If DS.WallElements(iW).Shear_MeetsSpacing(iST) = False And DS.WallElements(iW).Shear_MaxSpaceV(iST) > 0.0# Then
                                    tempState = 2 : GoTo CalculationStateCheck
                                End If
                                ' Shear_MeetsMinArea is compared with 0, so a zero value counts as
                                ' not met.
                                If DS.WallElements(iW).Shear_MeetsMinArea(iST) = 0 And DS.WallElements(iW).Shear_MinShearAreaCode(iST) > 0.0# Then
                                    tempState = 2 : GoTo CalculationStateCheck
                                End If
                            End If
                        End If
                    Next iST
                Next iW
SkipContiguousWallCheck:
            Catch ex As Exception

            End Try

SkipAllWallChecks:

            Try
                If DS.Supports.Count = 0 Then GoTo SkipTheSupportCheck
                For [iS] As Integer = 0 To DS.Supports.Count - 1
                    If DS.Supports([iS]).StressCheckMax >= 1.0# Then tempState = 2 : GoTo CalculationStateCheck
                Next [iS]
SkipTheSupportCheck:
            Catch ex As Exception

            End Try

            Try
                For iW As Integer = 0 To DS.GetNumberOfWalls
                    If DS.UseRT_Wall(iW) = True Then
                        ' Pile checks apply only to walls with GeneralType 2 that actually have
                        ' piles. Such a wall with no piles gets neither this check nor the toe
                        ' checks below.
                        If DS.Staging(iW).RT_Wal.GeneralType = 2 And DS.Staging(iW).RT_Wal.Piles.Count > 0 Then
                            If DS.Staging(iW).RT_Wal.ReturnMaxPileCheck >= 1.0# Then tempState = 2 : GoTo CalculationStateCheck
                        End If
                    End If
                Next iW
            Catch ex As Exception

            End Try

            If DS.UseConventional = True Then 'Use the .UseConventional variable rather than .MethodSelection to modify this action from the UI
                For iST As Integer = 0 To nST
                    For iW As Integer = 0 To DS.GetNumberOfWalls
                        tempIsCalculated = False
                        ' Walls of this type skip all four toe safety factor checks and rely on
                        ' the pile check above.
                        If DS.UseRT_Wall(iW) = True And DS.Staging(iW).RT_Wal.GeneralType = 2 Then tempIsCalculated = True 'This is the case when calculating with Wall Tieback Anchors
                        If tempIsCalculated = False Then
                            If DS.Staging(iW).S(iST).Use_FS_Embed = True Then
                                ' Each enabled toe safety factor fails at or below 1.0 even with
                                ' no required value. It then fails when below the required value,
                                ' if one is available. For example, 1.3 against a required 1.5
                                ' fails, while exactly 1.5 passes.
                                If DS.Staging(iW).S(iST).ToeFSembed <= 1.0# Then
                                    tempState = 2
                                    GoTo CalculationStateCheck
                                End If
                                If DS.Staging(iW).S(iST).ToeFS_required.FS_toe_Length.IsAvailable = True Then
                                    If DS.Staging(iW).S(iST).ToeFSembed < DS.Staging(iW).S(iST).ToeFS_required.FS_toe_Length.FSval Then
                                        tempState = 2
                                        GoTo CalculationStateCheck
                                    End If
                                End If
                            End If
                            If DS.Staging(iW).S(iST).Use_FS_ROT = True Then
                                If DS.Staging(iW).S(iST).ToeFSrot <= 1.0# Then
                                    tempState = 2
                                    GoTo CalculationStateCheck
                                End If
                                If DS.Staging(iW).S(iST).ToeFS_required.FS_toe_Rotation.IsAvailable = True Then
                                    If DS.Staging(iW).S(iST).ToeFSrot < DS.Staging(iW).S(iST).ToeFS_required.FS_toe_Rotation.FSval Then
                                        tempState = 2
                                        GoTo CalculationStateCheck
                                    End If
                                End If
                            End If
                            If DS.Staging(iW).S(iST).Use_FS_Circular = True Then
                                If DS.Staging(iW).S(iST).ToeFS_Circular <= 1.0# Then
                                    tempState = 2
                                    GoTo CalculationStateCheck
                                End If
                                If DS.Staging(iW).S(iST).ToeFS_required.FS_toe_Circular.IsAvailable = True Then
                                    If DS.Staging(iW).S(iST).ToeFS_Circular < DS.Staging(iW).S(iST).ToeFS_required.FS_toe_Circular.FSval Then
                                        tempState = 2
                                        GoTo CalculationStateCheck
                                    End If
                                End If
                            End If
                            If DS.Staging(iW).S(iST).Use_FS_PAS = True Then
                                If DS.Staging(iW).S(iST).ToeFSpas <= 1.0# Then
                                    tempState = 2
                                    GoTo CalculationStateCheck
                                End If
                                If DS.Staging(iW).S(iST).ToeFS_required.FS_toe_Passive.IsAvailable = True Then
                                    If DS.Staging(iW).S(iST).ToeFSpas < DS.Staging(iW).S(iST).ToeFS_required.FS_toe_Passive.FSval Then
                                        tempState = 2
                                        GoTo CalculationStateCheck
                                    End If
                                End If
                            End If
                        End If
                    Next iW
                Next iST
            End If

            If DS.UseSprings = True Then
                For iST As Integer = 0 To nST
                    ' The mobilized toe factor from springs is read from wall 0 only and fails at
                    ' or below 1.0. No required value is compared.
                    If DS.Staging(0).S(iST).ToeFS_Mob <= 1.0# Then
                        tempState = 2
                        GoTo CalculationStateCheck
                    End If
                Next iST
            End If


            Dim tempFScalc As Double
            Dim tempFSrequired As Double

            For iST As Integer = 0 To nST
                For iW As Integer = 0 To DS.GetNumberOfWalls
                    If DS.Staging(iW).S(iST).FS_BasalIsCalculated = True And DS.Staging(iW).S(iST).Calculate_BasalFS = True Then
                        ' Values of zero or less are ignored here and at the required-value check,
                        ' so an unset basal factor never fails.
                        If DS.Staging(iW).S(iST).FS_BasalStability <= 1.0# And DS.Staging(iW).S(iST).FS_BasalStability > 0.0# Then
                            tempState = 2
                            GoTo CalculationStateCheck
                        End If

                        If DS.Staging(iW).S(iST).ToeFS_required.FS_Basal.IsAvailable = True AndAlso DS.Staging(iW).S(iST).FS_BasalStability > 0.0# Then
                            If DS.Staging(iW).S(iST).FS_BasalStability < DS.Staging(iW).S(iST).ToeFS_required.FS_Basal.FSval Then
                                tempState = 2
                                GoTo CalculationStateCheck
                            End If
                        End If

                        ' Each basal method is compared only with the required value of its own
                        ' equation. A method whose factor is not positive, or whose required value
                        ' is unavailable, is not checked and has no 1.0 floor.
                        If DS.Staging(iW).S(iST).BasalFS_Methods.Count > 0 Then
                            For iBFS As Integer = 0 To DS.Staging(iW).S(iST).BasalFS_Methods.Count - 1
                                ' -1.0 marks no required value; it stays when the equation number
                                ' matches no case.
                                tempFSrequired = -1.0#
                                tempFScalc = DS.Staging(iW).S(iST).BasalFS_Methods(iBFS).FSbasal

                                If tempFScalc > 0.0# Then
                                    ' Equation numbers are not in list order: 1 is Prandtl CN and
                                    ' 3 is Prandtl.
                                    Select Case DS.Staging(iW).S(iST).BasalFS_Methods(iBFS).BasalFS_equation
                                        Case 0  'Simple
                                            If DS.Staging(iW).S(iST).ToeFS_required.FS_Basal.IsAvailable = True Then tempFSrequired = DS.Staging(iW).S(iST).ToeFS_required.FS_Basal.FSval
                                        Case 2  'Circular
                                            If DS.Staging(iW).S(iST).ToeFS_required.FS_Basal_Circular.IsAvailable = True Then tempFSrequired = DS.Staging(iW).S(iST).ToeFS_required.FS_Basal_Circular.FSval
                                        Case 3  'Prandtl
                                            If DS.Staging(iW).S(iST).ToeFS_required.FS_Basal_Prandtl.IsAvailable = True Then tempFSrequired = DS.Staging(iW).S(iST).ToeFS_required.FS_Basal_Prandtl.FSval
                                        Case 1  'Prandtl CN
                                            If DS.Staging(iW).S(iST).ToeFS_required.FS_Basal_PrandtlCN.IsAvailable = True Then tempFSrequired = DS.Staging(iW).S(iST).ToeFS_required.FS_Basal_PrandtlCN.FSval
                                    End Select
                                    If tempFSrequired > 0.0# Then
                                        If tempFScalc < tempFSrequired Then
                                            tempState = 2
                                            GoTo CalculationStateCheck
                                        End If
                                    End If
                                End If
                            Next iBFS
                        End If
                    End If
                Next iW
            Next iST

            For iST As Integer = 0 To nST
                ' Slope results are read from wall 0 only.
                If DS.Staging(0).S(iST).SlopeStabIsCalculated = True And DS.Staging(0).S(iST).AnalyzeSlopeStability = True Then
                    ' The slope limit defaults to 1.0 and is replaced by a positive suggested
                    ' minimum. It fails only when strictly below the limit, so 1.0 passes with the
                    ' default while the toe checks fail at 1.0. With a suggestion of 1.3, a
                    ' critical factor of 1.25 fails.
                    tempD = 1.0#
                    If DS.Staging(0).S(iST).FSslopeMinSuggested > 0.0# Then tempD = DS.Staging(0).S(iST).FSslopeMinSuggested
                    If DS.Staging(0).S(iST).SLPcrit.FSrot < tempD Then
                        tempState = 2
                        GoTo CalculationStateCheck
                    End If
                End If
            Next iST

            If DS.WaleBeams.Count <> 0 Then
                For iW As Integer = 0 To DS.WaleBeams.Count - 1
                    If DS.WaleBeams(iW).StressCheckmax > 1.0# Then
                        tempState = 2
                        GoTo CalculationStateCheck
                    End If
                Next iW
            End If

            ' IgnoreSupportElementChecks turns off only this block; supports and wale beams above
            ' are still checked.
            If DS.IgnoreSupportElementChecks = False Then
                If DS.SupportElements.Count > 0 Then
                    For Each S In DS.SupportElements
                        tempD = 0.0#
                        Select Case S.Type
                            Case 4
                                ' A type 4 element without results keeps tempD at 0 and passes.
                                If S.MyRes Is Nothing Then
                                Else
                                    tempD = S.MyRes.STRmax
                                End If
                            Case Else
                                tempD = S.MySupport.StressCheckMax
                        End Select
                        If tempD > 1.0# Then
                            tempState = 2
                            GoTo CalculationStateCheck
                        End If
                    Next S
                End If
            End If

        Catch ex As Exception
            ' Any exception not caught by an inner block marks the section as failing; the state
            ' is still written below.
            tempState = 2
        End Try
' Every path ends here, so CalculationState is written once per call.
CalculationStateCheck:
        DS.CalculationState = tempState
    End Sub

    ''' <summary>
    ''' Returns the first child of iBase, lowest index first, whose every stage, including the last
    ''' one, uses the soil code with the given index and case. Returns -1 when iBase is itself a
    ''' child or no child matches.
    ''' </summary>
    Public Function ReturnLinkedDSindexWithSameSoilCode(ByRef DS() As DesignSection, ByRef iBase As Integer, ByRef CodeIndex As Integer, ByRef CodeCase As Integer) As Integer
        'This function checks all linked design sections to determine if all stages (including the Max) are attached to the same soil code and case.
        'If they are, then the DS index is used. otherwise -1 is returned.
        Dim i As Integer
        Dim ss As Integer
        Dim ReturnDSindex As Integer = -1
        Dim nDS As Integer = DS.GetUpperBound(0)
        Dim n2 As Integer
        If DS(iBase).LinkToDesignSection = True Then Return ReturnDSindex

        For i = 0 To DS.GetUpperBound(0)
            If i <> iBase Then
                If DS(i).LinkToDesignSection = True And DS(i).LinkIndex = iBase Then
                    'THIS DESIGN SECTION IS LINKED TO THE BASE DESIGN SECTION
                    With DS(i)
                        n2 = 0
                        ' A child set to multiple codes on stage 0 is skipped without checking its
                        ' other stages.
                        If .Stages(n2).UseMultipleCodes = True Then GoTo ContinueNext

                        n2 = DS(i).Stages.Count - 1 'will cover all stages including the maximum
                        For ss = 0 To n2
                            ' Any stage that does not use a single code, or uses another index or
                            ' case, rejects this child and moves on to the next section.
                            If DS(i).Stages(ss).SoilCode_Use = False Then GoTo ContinueNext
                            If DS(i).Stages(ss).SoilCode_Index <> CodeIndex Then GoTo ContinueNext
                            If DS(i).Stages(ss).SoilCode_Case <> CodeCase Then GoTo ContinueNext
                        Next ss
                        'IF WE GOT HERE, THEN THE LINKED DS ALL CORRESPOND TO THE DS(IBASE)
                        ReturnDSindex = i
                        ' Exit For leaves the outer section loop, so later matching children are
                        ' not considered.
                        Exit For
                    End With
                End If
            End If
ContinueNext:
        Next i

        Return ReturnDSindex
    End Function

    ''' <summary>
    ''' Applies a soil code to one design section of the project list. n1 = 6 applies it to every
    ''' stage; any other value touches only the current stage.
    ''' </summary>
    Public Sub AnalisysCodeSelection(ByVal code1 As Integer, ByVal codeCase1 As Integer, ByVal n1 As Integer, ByVal useCodeB As Boolean, ByVal useCodeMultB As Boolean, ByRef nDES As Integer)
        Dim ist As Integer
        Dim ist1 As Integer = MOD_3D_Project.DesignSections(nDES).StageCur
        Dim ist2 As Integer = ist1
        If n1 = 6 Then
            ist1 = 0
            ist2 = MOD_3D_Project.DesignSections(nDES).Stages.Count - 1
        End If

        ' An exception ends the update silently, so stages already processed keep their new
        ' values.
        Try
            ' UseMultipleCodes is set on every stage regardless of n1. With multiple codes on,
            ' SoilCode_Use is first cleared everywhere, then the next loop sets it back to
            ' useCodeB on the chosen stages. Reversing the two loops would leave the chosen stages
            ' cleared.
            For ist = 0 To MOD_3D_Project.DesignSections(nDES).Stages.Count - 1
                MOD_3D_Project.DesignSections(nDES).Stages(ist).UseMultipleCodes = useCodeMultB
                If useCodeMultB = True Then MOD_3D_Project.DesignSections(nDES).Staging(0).S(ist).SoilCode_Use = False
            Next ist

            For ist = ist1 To ist2
                MOD_3D_Project.DesignSections(nDES).Staging(0).S(ist).SoilCode_Use = useCodeB
                ' When useCodeB is False the stored index and case are kept; only the use flag is
                ' cleared.
                If useCodeB = True Then
                    MOD_3D_Project.DesignSections(nDES).Staging(0).S(ist).SoilCode_Index = code1
                    MOD_3D_Project.DesignSections(nDES).Staging(0).S(ist).SoilCode_Case = codeCase1
                End If
            Next ist

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same as the overload above, but works on the given section and writes the soil code fields
    ''' to DS.Stages rather than to Staging(0).S.
    ''' </summary>
    Public Sub AnalisysCodeSelection(ByVal code1 As Integer, ByVal codeCase1 As Integer, ByVal n1 As Integer, ByVal useCodeB As Boolean, ByVal useCodeMultB As Boolean, ByRef DS As DesignSection)
        Dim ist As Integer
        Dim ist1 As Integer = DS.StageCur
        Dim ist2 As Integer = ist1
        If n1 = 6 Then
            ist1 = 0
            ist2 = DS.Stages.Count - 1
        End If

        Try
            For ist = 0 To DS.Stages.Count - 1
                DS.Stages(ist).UseMultipleCodes = useCodeMultB
                If useCodeMultB = True Then DS.Stages(ist).SoilCode_Use = False
            Next ist

            For ist = ist1 To ist2
                DS.Stages(ist).SoilCode_Use = useCodeB
                If useCodeB = True Then
                    DS.Stages(ist).SoilCode_Index = code1
                    DS.Stages(ist).SoilCode_Case = codeCase1
                End If
            Next ist

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the index the change should be applied to: the parent when DS_Current is a child,
    ''' otherwise DS_Current itself. tempB is True only in the redirect case. Whichever branch runs,
    ''' the results of the whole linked group are reset.
    ''' </summary>
    Public Function CheckLinkedDS_Limitations(ByRef DS() As DesignSection, ByRef DS_Current As Integer, ByRef iST As Integer, ByRef iW As Integer, ByRef tempB As Boolean, ByVal CameFromIndex1 As String, ByRef LinkWarningAppliesB As Boolean, ByRef ResetOnlySlopeB As Boolean) As Integer
        'This Function performs a number of checks on linked Or parent design sections. It also resets results.
        'In general if a change is made to a linked or parent section, both design sections become uncalculated.
        'RESET ACTION PARAMETERS
        '     IF ResetOnlySlopeB = TRUE THEN ONLY SLOPE ANALYSIS RESULTS WILL BE RESET
        '     IF ResetOnlySlopeB = FALSE THEN ALL DESIGN CALCULATION RESULTS WILL BE RESET
        '     CameFromIndex1 = NOT USED. USED FOR DEBUGGING. SHOWS HOW MANY TIMES THE FUNCTION HAS BEEN CALLED FROM THE SAME PLACE
        '     LinkWarningAppliesB = FALSE if the change being made to a Linked DS does not apply to the Parent DS
        '     LinkWarningAppliesB = TRUE  if the change being made to a Linked DS applies to the Parent DS

        Dim DS_current_Base As Integer = DS_Current
        Dim iDS As Integer
        Dim iLinked As Integer
        tempB = False

        Try
            If DS(DS_Current).LinkToDesignSection = True Then 'THE USER HAS TRIED TO MOVE A WALL TO A LINKED DESIGN SECTION. DO NOT LET SO.
                iLinked = DS(DS_Current).LinkIndex
                Dim MyST As Integer = DS(iLinked).Stages.Count - 1
                If iST > MyST Then
                    MsgBox("This design section: " & DS(DS_Current).Name & vbNewLine &
                           "is linked to design section: " & DS(iLinked).Name & vbNewLine &
                           "However, you are trying to apply a change to stage " & iST & "that does not exist" & vbNewLine &
                           "at the linked section (max number of stages)= " & MyST, , "Warning: Change not completed")
                    ' This throw is caught by the empty Catch below, so the call returns
                    ' DS_Current with tempB False and resets nothing. For a child section, tempB
                    ' False is the only sign that the change was refused.
                    Throw New System.Exception
                End If

                ' Show_LinkedWarning is shared state. Answering No stops this warning for later
                ' calls from either branch.
                If Show_LinkedWarning = True Then
                    If LinkWarningAppliesB = True Then
                        If MsgBox("This design section: " & DS(DS_Current).Name & vbNewLine &
                           "is linked to design section: " & DS(iLinked).Name & vbNewLine &
                           "This action will change results on the linked base design section," & vbNewLine &
                           "and the change will also be applied to the base design section." &
                           "Would you like to show this warning again?", MsgBoxStyle.YesNo, "Warning: Change affects another design section") = MsgBoxResult.Yes Then
                            Show_LinkedWarning = True
                        Else
                            Show_LinkedWarning = False
                        End If
                    Else
                        If MsgBox("This design section: " & DS(DS_Current).Name & vbNewLine &
                           "is linked to design section: " & DS(iLinked).Name & vbNewLine &
                           "This action will reset results on the linked base design section." & vbNewLine &
                           "However, the change you are applying will not be applied to the base design section." & vbNewLine &
                           "Would you like to show this warning again?", MsgBoxStyle.YesNo, "Warning: Change affects another design section") = MsgBoxResult.Yes Then
                            Show_LinkedWarning = True
                        Else
                            Show_LinkedWarning = False
                        End If
                    End If
                End If

                ' Resets the other children of the same parent. The current section and the parent
                ' are reset right after.
                For iDS = 0 To DS.GetUpperBound(0)
                    If iDS <> DS_Current Then
                        If DS(iDS).LinkToDesignSection = True Then
                            If DS(iDS).LinkIndex = iLinked Then
                                ResetCalculatedDesignSection(DS(iDS), ResetOnlySlopeB)
                            End If
                        End If
                    End If
                Next iDS

                ResetCalculatedDesignSection(DS(DS_Current), ResetOnlySlopeB)
                ResetCalculatedDesignSection(DS(iLinked), ResetOnlySlopeB)

                DS_current_Base = iLinked
                tempB = True
            Else
                ' A change to a parent invalidates every child, so each child linked to it is
                ' reset along with it.
                For iDS = 0 To DS.GetUpperBound(0)
                    If iDS <> DS_Current Then
                        If DS(iDS).LinkToDesignSection = True Then
                            If DS(iDS).LinkIndex = DS_Current Then ResetCalculatedDesignSection(DS(iDS), ResetOnlySlopeB)
                        End If
                    End If
                Next iDS
                ResetCalculatedDesignSection(DS(DS_Current), ResetOnlySlopeB)
            End If
        Catch ex As Exception
        End Try

        Return DS_current_Base
    End Function

    ''' <summary>
    ''' Unlike the overload above, this one resets nothing. For a child it either warns and refuses
    ''' when ShowWarningsB is True, returning DS_Current with tempB False, or silently returns the
    ''' parent with tempB True.
    ''' </summary>
    Public Function CheckLinkedDS_Limitations(ByRef DS() As DesignSection, ByRef DS_Current As Integer, ByRef iST As Integer, ByRef iW As Integer, ByRef tempB As Boolean, ByRef ShowWarningsB As Boolean, ByVal CameFromIndex1 As String, ByRef NotUsedParameter1 As Boolean) As Integer
        'This Function performs a number of checks on linked Or parent design sections. It also resets results.
        'When this subroutine is called from within while the functions and methods are processed, it will show warning
        'messages, and will prevent performing actions on Linked Sections. In general, actions performed on lnked sections

        Dim DS_current_Base As Integer = DS_Current
        Dim iLinked As Integer
        tempB = False

        Try
            If DS(DS_Current).LinkToDesignSection = True Then 'THE USER HAS TRIED TO MOVE A WALL TO A LINKED DESIGN SECTION. DO NOT LET SO.
                iLinked = DS(DS_Current).LinkIndex
                Dim MyST As Integer = DS(iLinked).Stages.Count - 1
                If iST > MyST Then
                    MsgBox("This design section: " & DS(DS_Current).Name & vbNewLine &
                           "is linked to design section: " & DS(iLinked).Name & vbNewLine &
                           "However, you are trying to apply a change to stage " & iST & "that does not exist" & vbNewLine &
                           "at the linked section (max number of stages)= " & MyST, , "Warning: Change not completed")
                    ' As in the other overload, the throw ends in the empty Catch and returns
                    ' DS_Current with tempB False.
                    Throw New System.Exception
                End If

                If ShowWarningsB = True Then 'OK TO USE THIS VARIABLE TO DISPLAY A WARNING MESSAGE EVERYTIME.
                    MsgBox("This design section: " & DS(DS_Current).Name & vbNewLine &
                        "is linked to design section: " & DS(iLinked).Name & vbNewLine &
                        "To apply this change you have to edit the linked base design section directly." & vbNewLine,
                        , "Warning: Action limited to Base Design Section Only")
                    GoTo NextLine438
                End If

                DS_current_Base = iLinked
                tempB = True
            End If
        Catch ex As Exception
        End Try
NextLine438:
        Return DS_current_Base
    End Function

    ''' <summary>
    ''' Behaves like the eight-argument overload above; only the trailing Boolean parameter is
    ''' absent.
    ''' </summary>
    Public Function CheckLinkedDS_Limitations_Simple(ByRef DS() As DesignSection, ByRef DS_Current As Integer, ByRef iST As Integer, ByRef iW As Integer, ByRef tempB As Boolean, ByRef ShowWarningsB As Boolean, ByVal CameFromIndex1 As String) As Integer
        'This Function performs a number of checks on linked Or parent design sections. It also resets results.
        'When this subroutine is called from within while the functions and methods are processed, it will show warning
        'messages, and will prevent performing actions on Linked Sections. In general, actions performed on lnked sections

        Dim DS_current_Base As Integer = DS_Current
        Dim iLinked As Integer
        tempB = False

        Try
            If DS(DS_Current).LinkToDesignSection = True Then 'THE USER HAS TRIED TO MOVE A WALL TO A LINKED DESIGN SECTION. DO NOT LET SO.
                iLinked = DS(DS_Current).LinkIndex
                Dim MyST As Integer = DS(iLinked).Stages.Count - 1
                If iST > MyST Then
                    MsgBox("This design section: " & DS(DS_Current).Name & vbNewLine &
                           "is linked to design section: " & DS(iLinked).Name & vbNewLine &
                           "However, you are trying to apply a change to stage " & iST & "that does not exist" & vbNewLine &
                           "at the linked section (max number of stages)= " & MyST, , "Warning: Change not completed")
                    Throw New System.Exception
                End If

                If ShowWarningsB = True Then 'OK TO USE THIS VARIABLE TO DISPLAY A WARNING MESSAGE EVERYTIME.
                    MsgBox("This design section: " & DS(DS_Current).Name & vbNewLine &
                        "is linked to design section: " & DS(iLinked).Name & vbNewLine &
                        "To apply this change you have to edit the linked base design section directly." & vbNewLine,
                        , "Warning: Action limited to Base Design Section Only")
                    GoTo NextLine438A
                End If

                DS_current_Base = iLinked
                tempB = True
            End If
        Catch ex As Exception
        End Try
NextLine438A:
        Return DS_current_Base
    End Function

    ''' <summary>
    ''' Returns False only for a child whose link is valid, and True for unlinked sections and for
    ''' any link it has to switch off. Invalid links are cleared in place, leaving LinkIndex at 0 or
    ''' -1, so LinkToDesignSection must be tested before LinkIndex is trusted. Any exception also
    ''' gives True.
    ''' </summary>
    Public Function CheckDSisParent(ByRef DS() As DesignSection, ByRef DSindex As Integer) As Boolean
        Dim MyV As Boolean = True
        Try
            If DS(DSindex).LinkToDesignSection = True Then
                Dim DSindex2 As Integer = DS(DSindex).LinkIndex
                If DSindex2 = DSindex Then 'THE LINK INDEX IS SET TO POINT TO ITSELF - LET'S TURN OF THE LINK TO AVOID ERRORS
                    DS(DSindex).LinkToDesignSection = False
                    DS(DSindex).LinkIndex = 0
                    GoTo NextLine87
                End If

                'ALSO, THE PARENT DESIGN SECTION MUST FALL WITHIN THE BOUNDS OF THE CURRENT DESIGN SECTIONS.
                If DSindex2 > DS.GetUpperBound(0) Or DSindex2 < 0 Then
                    DS(DSindex).LinkToDesignSection = False
                    DS(DSindex).LinkIndex = 0
                    GoTo NextLine87
                End If

                'THE PARENT DESIGN SECTION MUST NOT BE LINKED TO ANYTHING ELSE.
                If DS(DSindex2).LinkToDesignSection = True Then
                    DS(DSindex).LinkToDesignSection = False
                    DS(DSindex).LinkIndex = -1
                    GoTo NextLine87
                End If

                'IF WE GOT HERE, NOW INDICATE THIS DESIGN SECTION IS A CHILD OF ANOTHER DESIGN SECTION
                MyV = False
            End If
        Catch ex As Exception
        End Try
NextLine87:
        Return MyV
    End Function

    ''' <summary>
    ''' Resolves the parent of DSindex, one level only. A link that is out of range, points to
    ''' itself, or points to a section that is itself linked is switched off in place, and DSindex
    ''' is returned; LinkIndex is left as it was. For example, if section 2 links to 0 and 0 is
    ''' unlinked, 0 is returned; if 0 links to 1, section 2 loses its link and 2 is returned.
    ''' </summary>
    Public Function GetMyDSparent(ByRef DS() As DesignSection, ByRef DSindex As Integer) As Integer
        'THIS FUNCTION MAKES SURE THAT ANY DESIGN SECTION THAT THIS SUB ACCESSES IS NOT LINKED TO ANOTHER DESIGN SECTION
        'THE RETURN VALUE IS THE INDEX OF THE DESIGN SECTION THAT 'IS' LINKED TO. IF NO CHANGE WAS MADE, THE ORIGINAL DSINDEX IS RETURNED.
        Dim DSindex2 As Integer = DSindex
        If DS(DSindex).LinkToDesignSection = True Then
            'THE PARENT DESIGN SECTION MUST FALL WITHIN THE BOUNDS OF THE CURRENT DESIGN SECTIONS.
            Dim LinkIndex2 As Integer = DS(DSindex).LinkIndex
            ' The bounds test comes before DS(LinkIndex2) is read, so an out-of-range link cannot
            ' throw here.
            If LinkIndex2 > DS.GetUpperBound(0) Or LinkIndex2 < 0 Then
                DS(DSindex).LinkToDesignSection = False
            Else
                If LinkIndex2 = DSindex Then 'THE LINK INDEX IS SET TO POINT TO ITSELF - LET'S TURN OF THE LINK TO AVOID ERRORS
                    DS(DSindex).LinkToDesignSection = False
                Else
                    If DS(LinkIndex2).LinkToDesignSection = True Then 'THE DESIGN SECTION IS LINKED TO SOMETHING THAT IS ALSO LINKED TO SOMETHING ELSE
                        DS(DSindex).LinkToDesignSection = False
                    Else 'IF WE GOT HERE, THEN THIS IS A PROPER OPERATION.
                        DSindex2 = LinkIndex2
                    End If
                End If
            End If
        End If
        Return DSindex2
    End Function

    ''' <summary>
    ''' With ResetAll True, every stage in MyST and the unqualified IsCalculated flag are cleared
    ''' and MyN is ignored. Otherwise only stage MyN is cleared, and it must be a valid index.
    ''' </summary>
    Public Sub ResetCalculated(ByRef MyST As List(Of Stage), ByVal MyN As Integer, ByVal ResetAll As Boolean)
        If ResetAll = True Then
            IsCalculated = False
            Dim iST As Integer
            For iST = 0 To MyST.Count - 1
                MyST(iST).IsCalculated = False
                MyST(iST).SpringIsCalculated = False
                MyST(iST).FlowNetIsCalculated = False
                MyST(iST).FEM_IsCalculated = False
                MyST(iST).FEM_ResultsAvailable = False
            Next iST
        Else
            MyST(MyN).IsCalculated = False
            MyST(MyN).SpringIsCalculated = False
            MyST(MyN).FlowNetIsCalculated = False
            MyST(MyN).FEM_IsCalculated = False
            MyST(MyN).FEM_ResultsAvailable = False
        End If
    End Sub


End Module
