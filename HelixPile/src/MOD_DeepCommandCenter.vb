' Routes parsed voice-command results to the design-section editing operations: each intent in a
' result goes to a handler that moves ground surfaces, adds stages, walls, supports or surcharges,
' or runs calculations. Surface edits work on DS.Staging, where index 0 is the left wall and index
' 1 the right wall when UseRightWall is set, and S(MyN) picks the entry being edited. Each surface
' edit ends with Recheck_StagesAndItems for every wall it touched. Sections travel as an array
' plus index by reference, so handlers can reach parent and child sections, and links between
' sections are re-examined from the parent after all intents run.
Imports DeepSpeech.MOD_deepSpeechGoogle
Imports System.Numerics
Imports System.Text.Json


Imports HelixPile.MOD_3D_Project
Imports DeepSpeech.MOD_deepSpeechAzure
Imports TopoMarkMapProjections


Partial Module MOD_DeepCommandCenter
    ''' <summary>
    ''' Module-wide instance; the array overload of AddStageDS calls the per-section overload
    ''' through this object.
    ''' </summary>
    Public DeepCommandCenter As New DeepCommandCenters


    Partial Public Class DeepCommandCenters

        ''' <summary>
        ''' Shared by every instance of the class and starts as False.
        ''' </summary>
        Public Shared ReadyForCommand As Boolean = False

        Sub New()

        End Sub
        ''' <summary>
        ''' Intents run in list order, so each handler sees the surface and item changes left by the
        ''' earlier ones. SetWaterLevel gets only the current section, while the other handlers get
        ''' the whole array and index.
        ''' </summary>
        Public Sub HandleVoiceCommandResult(ByRef p3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, Optional LaunchEditForms As Boolean = True)

            If MyVC.MyIntends.Count = 0 Then Exit Sub

            ' The parent index is taken before any handler runs and is used only for the closing
            ' link examination.
            Dim iParDS = GetMyDSparent(DS, DSindex)

            For i = 0 To MyVC.MyIntends.Count - 1

                Select Case MyVC.MyIntends(i)

                    ' An intent of -1 carries no action and is skipped.
                    Case -1
                        Continue For

                    Case deepCommands.CreatseCommand
                        Call HandleCreateCommand(MyVC, DS, DSindex, MyN, p3)

                    Case deepCommands.RemoveCommand
                        Call HandleExcavations(MyVC, DS, DSindex, MyN, p3)

                    Case deepCommands.BackfillCommand
                        Call HandeBackfill(MyVC, DS, DSindex, MyN, p3)

                    Case deepCommands.AddCommand
                        Call HandleAddCommand(p3, MyVC, DS, DSindex, MyN, LaunchEditForms)

                    Case deepCommands.SetSlope
                        Call HandleSetSlope(MyVC, DS, DSindex, MyN, LaunchEditForms)

                    Case deepCommands.SetWaterLevel
                        Call HandleSetWaterLevel(MyVC, DS(DSindex), MyN, True)

                    Case deepCommands.EditItem
                        Call HandleEditItem(MyVC, DS, DSindex, MyN)

                    Case deepCommands.CalculateItem
                        Call HandleCalculationMethods(MyVC, DS, DSindex, MyN)

                    Case deepCommands.PerformCommand
                        Call HandlePerformCommands(MyVC, DS, DSindex, MyN, p3)

                    Case deepCommands.OptimizeCommand
                        Call HandleOptimize(MyVC, DS, DSindex, p3)

                    Case deepCommands.ChangeCommand
                        Call HandleChangeCommands(MyVC, DS, DSindex, MyN, p3)

                End Select


            Next




            ' Links are examined only when the array holds more than one section; a one-element
            ' array has upper bound 0 and skips this.
            If DS.GetUpperBound(0) > 0 Then
                Call ExamineAllLinks(iParDS, DS)
            End If


        End Sub
        ''' <summary>
        ''' Because DSindex and MyN are passed by reference, a handler that changes them also
        ''' affects the results that follow in the list. Null entries are skipped.
        ''' </summary>
        Public Sub HandleVoiceCommandResult(ByRef P3 As Project3D_Deep, ByRef MyVC As List(Of MyVoiceCommandActionResult), ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, Optional LaunchEditForms As Boolean = True)

            If MyVC.Count <= 0 Then Exit Sub

            For i = 0 To MyVC.Count - 1
                If MyVC(i) Is Nothing Then Continue For

                Call HandleVoiceCommandResult(P3, MyVC(i), DS, DSindex, MyN, LaunchEditForms)

            Next

        End Sub


        ''' <summary>
        ''' Depth defaults to 1 and otherwise comes from the first valid number. The first reason
        ''' act picks the side: 0 left, 1 right, 2 both. After each excavation the water levels are
        ''' set with a side argument of -1, 1 or 0 to match.
        ''' </summary>
        Public Sub HandleExcavations(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            Dim VAL As Double = 1
            If MyVC.HasValidNumber Then VAL = MyVC.ReturnFirstValidNumber

            Dim WhichWall As Integer = -100
            If MyVC.MyReasonActs.Count > 0 Then WhichWall = MyVC.MyReasonActs(0)

            Select Case WhichWall
                Case 0
                    ''excavate left surface first
                    Call ExcavateLeft(DS(DSindex), VAL, MyN, P3)
                    Call SetWaterLevelsIfNotDredge(DS(DSindex), MyN, -1)

                Case 2
                    ''excavate both
                    Call ExcavateCenter(DS(DSindex), VAL, MyN, P3)
                    Call SetWaterLevelsIfNotDredge(DS(DSindex), MyN, 0)

                Case 1
                    ''excavate Right surface first
                    Call ExcavateRight(DS(DSindex), VAL, MyN, P3)
                    Call SetWaterLevelsIfNotDredge(DS(DSindex), MyN, 1)

                Case Else
                    ' With neither a side nor a number, the depth becomes 10, or 3.5 when
                    ' UnitSystem is above 1. A bare number with no side keeps that number, and an
                    ' unrecognised side value keeps the number or 1.
                    If MyVC.MyReasonActs.Count = 0 And MyVC.HasValidNumber = False Then

                        VAL = 10

                        If DS(DSindex).ProjectInfo.UnitSystem > 1 Then VAL = 3.5

                    End If

                    If DS(DSindex).UseRightWall = False Then

                        ' A driving side of 1 excavates the left, -1 the right, and 0 the right
                        ' only when no reason act was given.
                        Select Case DrivingSideBasic(DS(DSindex), 0, MyN)
                            Case 1
                                ''excavate the left
                                Call ExcavateLeft(DS(DSindex), VAL, MyN, P3)
                            Case 0
                                If MyVC.MyReasonActs.Count = 0 Then
                                    ''excavate the right
                                    Call ExcavateRight(DS(DSindex), VAL, MyN, P3)
                                End If

                            Case -1

                                ''excavate the right
                                Call ExcavateRight(DS(DSindex), VAL, MyN, P3)


                        End Select
                        ' The negated driving side gives the same side codes as the explicit
                        ' branches: driving side 1 becomes -1, meaning left. DrivingSideBasic is
                        ' evaluated again here, after the excavation, rather than reused.
                        Call SetWaterLevelsIfNotDredge(DS(DSindex), MyN, -DrivingSideBasic(DS(DSindex), 0, MyN))

                    Else
                        ''excavate both sides equally

                        Call ExcavateCenter(DS(DSindex), VAL, MyN, P3)
                        Call SetWaterLevelsIfNotDredge(DS(DSindex), MyN, 0)

                    End If

            End Select


        End Sub


        ''' <summary>
        ''' Backfill negates the depth and reuses the excavation routines, so "backfill 2" gives VAL
        ''' = -2 and MoveSurfaceEL raises the surface by 2. Unlike excavation, there is no default
        ''' depth of 10 and no water-level update, and a driving side of 0 changes nothing.
        ''' </summary>
        Public Sub HandeBackfill(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            Dim VAL As Double = 1
            If MyVC.HasValidNumber Then VAL = MyVC.ReturnFirstValidNumber

            VAL = VAL * (-1)

            Dim WhichWall As Integer = -100
            If MyVC.MyReasonActs.Count > 0 Then WhichWall = MyVC.MyReasonActs(0)

            Select Case WhichWall
                Case 0
                    ''excavate left surface first
                    Call ExcavateLeft(DS(DSindex), VAL, MyN, P3)

                Case 2
                    ''excavate both
                    Call ExcavateCenter(DS(DSindex), VAL, MyN, P3)

                Case 1
                    ''excavate Right surface first
                    Call ExcavateRight(DS(DSindex), VAL, MyN, P3)

                Case Else

                    If DS(DSindex).UseRightWall = False Then

                        Select Case DrivingSideBasic(DS(DSindex), 0, MyN)
                            Case 1
                                ''excavate the left
                                Call ExcavateLeft(DS(DSindex), VAL, MyN, P3)

                            Case -1
                                ''excavate the right
                                Call ExcavateRight(DS(DSindex), VAL, MyN, P3)

                        End Select

                    Else
                        ''excavate both sides equally
                        Call ExcavateCenter(DS(DSindex), VAL, MyN, P3)

                    End If

            End Select


        End Sub


        ''' <summary>
        ''' A level left surface is reset as a whole through SetLevelSurface on side -1 of wall 0.
        ''' Otherwise only the node at the upper bound of SurfaceL is moved to VAL.
        ''' </summary>
        Public Shared Sub SetSurfaceLevelLeft(ByRef DS As DesignSection, ByRef VAL As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)


            Dim Top = DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)

            If CheckSurfaceIsLevel(DS.Staging(0).S(MyN).SurfaceL) Then
                Call DS.SetLevelSurface(VAL, -1, 0, MyN, MyN, P3)
            Else
                ''change one node only
                DS.Staging(0).S(MyN).SurfaceL(Top).Y = VAL
            End If

            Call Recheck_StagesAndItems(DS, 0, P3)



        End Sub
        ''' <summary>
        ''' top is never assigned, so it stays 0 and the first node of wall 0's SurfaceR is the one
        ''' matched to VAL.
        ''' </summary>
        Public Sub SetSurfaceLevelCenter(ByRef DS As DesignSection, ByRef VAL As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)


            Dim top As Integer
            If CheckSurfaceIsLevel(DS.Staging(0).S(MyN).SurfaceR) Then
                Call DS.SetLevelSurface(VAL, 1, 0, MyN, MyN, P3)

                If DS.UseRightWall = True Then
                    Call DS.SetLevelSurface(VAL, -1, 1, MyN, MyN, P3)
                End If

            Else

                Dim LastSurfL, DIF As Double, iT As Integer
                ' The whole surface shifts by the difference, which keeps its shape: with node 0
                ' at 5 and VAL 3, DIF is -2, every node drops by 2, and node 0 ends at exactly 3.
                LastSurfL = DS.Staging(0).S(MyN).SurfaceR(top).Y
                DIF = VAL - LastSurfL
                Call MoveSurfaceEL(DS.Staging(0).S(MyN).SurfaceR, DIF)
                DS.Staging(0).S(MyN).SurfaceR(top).Y = VAL


                If DS.UseRightWall = True Then

                    ' Wall 1's left surface is rebuilt from wall 0's right surface. Its last node
                    ' is then clamped between the wall's Top minus L and its Top: with Top 10 and
                    ' L 8, a value of 12 becomes 10 and a value of 1 becomes 2.
                    Call MatchCenterPointsForTwoWalls(DS.Staging(0).S(MyN), DS.Staging(1).S(MyN))


                    iT = DS.Staging(0).S(MyN).SurfaceR.GetUpperBound(0)


                    DS.Staging(1).S(MyN).SurfaceL(iT).Y = Math.Min(DS.Staging(0).S(MyN).SurfaceR(iT).Y, DS.Staging(1).MyWall.Top)
                    DS.Staging(1).S(MyN).SurfaceL(iT).Y = Math.Max(DS.Staging(1).S(MyN).SurfaceL(iT).Y, DS.Staging(1).MyWall.Top - DS.Staging(1).MyWall.L)

                End If

            End If

            Call Recheck_StagesAndItems(DS, 0, P3)



        End Sub
        ''' <summary>
        ''' The ReDim resizes the right stage's SurfaceL to the left stage's SurfaceR node count
        ''' before the copy, so the two arrays always end with the same length.
        ''' </summary>
        Sub MatchCenterPointsForTwoWalls(ByRef ST_Left As Stage, ByRef ST_Right As Stage)
            Dim i, iT As Integer

            iT = ST_Left.SurfaceR.GetUpperBound(0)
            ReDim ST_Right.SurfaceL(iT)
            For i = 0 To iT
                ST_Right.SurfaceL(i).X = ST_Left.SurfaceR(i).X
                ST_Right.SurfaceL(i).Y = ST_Left.SurfaceR(i).Y
            Next

        End Sub
        ''' <summary>
        ''' nW is used directly as the Staging index. A count of 0 edits wall 0's SurfaceR and a
        ''' count of 1 edits wall 1's SurfaceR. Any other count changes nothing, but wall nW is
        ''' still rechecked. When the surface is not level, only node 0 is set.
        ''' </summary>
        Public Sub SetSurfaceLevelRight(ByRef DS As DesignSection, ByRef VAL As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            Dim top, nW As Integer

            nW = DS.GetNumberOfWalls

            Select Case nW

                Case 0

                    top = 0
                    If CheckSurfaceIsLevel(DS.Staging(0).S(MyN).SurfaceR) Then

                        Call DS.SetLevelSurface(VAL, 1, 0, MyN, MyN, P3)

                    Else
                        ''change one node only
                        Dim DN As Double
                        DN = DS.Staging(0).S(MyN).SurfaceR(top).Y
                        DS.Staging(0).S(MyN).SurfaceR(top).Y = VAL
                    End If

                Case 1

                    top = 0
                    Dim DN As Double
                    DN = DS.Staging(1).S(MyN).SurfaceR(top).Y
                    If CheckSurfaceIsLevel(DS.Staging(1).S(MyN).SurfaceR) Then
                        Call DS.SetLevelSurface(VAL, 1, 1, MyN, MyN, P3)

                    Else
                        ''change one node only
                        DS.Staging(1).S(MyN).SurfaceR(top).Y = VAL

                    End If

            End Select

            Call Recheck_StagesAndItems(DS, nW, P3)

        End Sub
        ''' <summary>
        ''' Every node of wall 0's left surface drops by VAL, and a negative VAL raises it.
        ''' </summary>
        Public Sub ExcavateLeft(ByRef DS As DesignSection, ByRef VAL As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            Call MoveSurfaceEL(DS.Staging(0).S(MyN).SurfaceL, -VAL)
            Call Recheck_StagesAndItems(DS, 0, P3)

        End Sub
        ''' <summary>
        ''' The right side belongs to wall 1 when a right wall exists and to wall 0's right surface
        ''' otherwise.
        ''' </summary>
        Public Sub ExcavateRight(ByRef DS As DesignSection, ByRef VAL As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            If DS.UseRightWall Then
                Call MoveSurfaceEL(DS.Staging(1).S(MyN).SurfaceR, -VAL)
                Call Recheck_StagesAndItems(DS, 1, P3)
            Else
                Call MoveSurfaceEL(DS.Staging(0).S(MyN).SurfaceR, -VAL)
                Call Recheck_StagesAndItems(DS, 0, P3)
            End If


        End Sub
        ''' <summary>
        ''' With a right wall, the lowered wall 0 right surface is copied node by node into wall 1's
        ''' left surface without resizing. Wall 1's SurfaceL must therefore have at least as many
        ''' nodes as wall 0's SurfaceR. The last node is then clamped to wall 1's range, as in
        ''' SetSurfaceLevelCenter.
        ''' </summary>
        Public Sub ExcavateCenter(ByRef DS As DesignSection, ByRef VAL As Double, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            Dim i As Integer
            If DS.UseRightWall Then

                Call MoveSurfaceEL(DS.Staging(0).S(MyN).SurfaceR, -VAL)

                For i = 0 To DS.Staging(0).S(MyN).SurfaceR.GetUpperBound(0)
                    DS.Staging(1).S(MyN).SurfaceL(i).X = DS.Staging(0).S(MyN).SurfaceR(i).X
                    DS.Staging(1).S(MyN).SurfaceL(i).Y = DS.Staging(0).S(MyN).SurfaceR(i).Y
                Next

                i = DS.Staging(0).S(MyN).SurfaceR.GetUpperBound(0)
                DS.Staging(1).S(MyN).SurfaceL(i).Y = Math.Min(DS.Staging(0).S(MyN).SurfaceR(i).Y, DS.Staging(1).MyWall.Top)
                DS.Staging(1).S(MyN).SurfaceL(i).Y = Math.Max(DS.Staging(1).S(MyN).SurfaceL(i).Y, DS.Staging(1).MyWall.Top - DS.Staging(1).MyWall.L)


                Call Recheck_StagesAndItems(DS, 0, P3)
                Call Recheck_StagesAndItems(DS, 1, P3)

            Else
                Call MoveSurfaceEL(DS.Staging(0).S(MyN).SurfaceR, -VAL)
                Call Recheck_StagesAndItems(DS, 0, P3)
            End If

        End Sub

        ''' <summary>
        ''' OptSetLevel chooses between levelling whole surfaces and moving single nodes. In both
        ''' cases, node 0 of wall iW's right surface and the last node of wall iW+1's left surface
        ''' hold the shared boundary.
        ''' </summary>
        Public Sub SetSurfaceLevelRight(ByRef DS As DesignSection, ByRef VAL As Double, ByRef MyN As Integer, ByRef iW As Integer, ByRef P3 As Project3D_Deep, Optional OptSetLevel As Boolean = True)

            Dim i, nW As Integer

            nW = DS.GetNumberOfWalls

            If OptSetLevel = True Then

                Call DS.SetLevelSurface(VAL, 1, iW, MyN, MyN, P3)

                If iW < nW Then
                    Call DS.SetLevelSurface(VAL, -1, iW + 1, MyN, MyN, P3)
                End If
            Else

                i = 0

                ''change one node only
                DS.Staging(iW).S(MyN).SurfaceR(i).Y = VAL

                ''change one node only
                If iW < nW Then
                    ' The node index is the last node of wall iW+1's left surface.
                    i = DS.Staging(iW + 1).S(MyN).SurfaceL.GetUpperBound(0)
                    DS.Staging(iW + 1).S(MyN).SurfaceL(i).Y = VAL
                End If


            End If


            ' Wall iW is rechecked, and wall iW+1 too when it was also changed.
            Call Recheck_StagesAndItems(DS, iW, P3)
            If iW < nW Then
                Call Recheck_StagesAndItems(DS, iW + 1, P3)
            End If

        End Sub
        ''' <summary>
        ''' Only the first matching flag acts, in the order supports, gravity wall, stage,
        ''' surcharge, right wall. A result naming both a support and a stage therefore adds only
        ''' the support.
        ''' </summary>
        Public Sub HandleAddCommand(ByRef P3 As Project3D_Deep, ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, Optional LaunchEditForms As Boolean = True)

            If MyVC.HasSupportItems Then
                Call HandleSupportAdd(P3, MyVC, DS, DSindex, MyN, LaunchEditForms, 0, -1)

            ElseIf MyVC.HasGravityWall Then
                Call HandleAddGravityWall(P3, MyVC, DS, DSindex, MyN)

            ElseIf MyVC.HasStage Then
                Call HandleAddStage(DS, DSindex, P3)

            ElseIf MyVC.HasGeneralSurcharge Then
                Call HandleAddSurchargeItems(P3, MyVC, DS, DSindex, MyN, LaunchEditForms)

            ElseIf MyVC.HasRightWall Then
                Call HandleAddRightWall(P3, DS, DSindex, LaunchEditForms)
            End If

        End Sub
        ''' <summary>
        ''' The voice result is not needed here, so only the section array, index and project are
        ''' forwarded.
        ''' </summary>
        Public Sub HandleAddStage(ByRef DS() As DesignSection, ByRef DS_Index As Integer, ByRef P3 As Project3D_Deep)

            Call AddStageDS(DS, DS_Index, P3)

        End Sub
        ''' <summary>
        ''' Nstages is refreshed before and after AddStage, and StageCur is set to the new count so
        ''' the new stage becomes current. For example, 3 stages become Nstages = 4 and StageCur =
        ''' 4.
        ''' </summary>
        Public Sub AddStageDS(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

            Call ResetCalculatedDesignSection(DS, False)
            DS.Nstages = DS.GetNumberOfStages()

            Call DS.AddStage(P3, "")
            DS.Nstages = DS.GetNumberOfStages()
            DS.StageCur = DS.Nstages

        End Sub

        ''' <summary>
        ''' Each child first receives a copy of the parent, taken before the parent gains its new
        ''' stage, and then adds its own stage. The Try lets one failing child be passed over while
        ''' the rest still get their stage. The parent adds its stage last.
        ''' </summary>
        Public Sub AddStageDS(ByRef DS() As DesignSection, ByRef nSection As Integer, ByRef P3 As Project3D_Deep)

            Dim i, iDS, iParDS As Integer
            Dim cChildren() As Integer
            Call FindAllChildrenIndexes(cChildren, nSection, P3)

            ''first find master DS
            iParDS = GetMyDSparent(DS, nSection)

            ''now search all children
            If Not cChildren Is Nothing Then

                Dim useStage As Boolean

                For i = 0 To cChildren.GetUpperBound(0)
                    Try

                        iDS = cChildren(i)
                        useStage = True

                        ' Children flagged DoNotLinkAnalysisType are copied with useStage False,
                        ' and the same flag is passed alongside it into Copy_DesignSection.
                        If DS(iDS).DoNotLinkAnalysisType Then
                            useStage = False

                        End If
                        Call DS(iParDS).Copy_DesignSection(DS(iDS), True, True, True, True, True, True, False, False, False, False, DS(iDS).DoNotLinkAnalysisType, useStage, True, P3)
                        Call DeepCommandCenter.AddStageDS(DS(iDS), P3)

                    Catch ex As Exception

                    End Try

                Next

            End If

            Call DeepCommandCenter.AddStageDS(DS(iParDS), P3)
            Call DS(iParDS).ExamineStageNames()


            ' Stage names are examined only after every section has its new stage, and this loop
            ' runs outside any Try.
            If Not cChildren Is Nothing Then
                For i = 0 To cChildren.GetUpperBound(0)
                    iDS = cChildren(i)
                    Call DS(iDS).ExamineStageNames()
                Next

            End If

        End Sub


        ''' <summary>
        ''' Nothing happens when a right wall already exists, so a repeated command adds no second
        ''' wall. The follow-up call passes wall index 1 with ItemChangedB True and GetParent False.
        ''' </summary>
        Public Sub HandleAddRightWall(ByRef P3 As Project3D_Deep, ByRef DS() As DesignSection, ByRef DSindex As Integer, Optional LaunchForm As Boolean = True)

            If DS(DSindex).UseRightWall = False Then

                Call ADD_RIGHTWALL(DS(DSindex), P3)
                If LaunchForm Then
                    Call LaunchEditWallForm(P3, DSindex, DS, 1, True, False, False)
                End If
            End If

        End Sub


        ''' <summary>
        ''' On Error Resume Next means a failing step is skipped and the following steps still run.
        ''' DSindex is passed by value, so redirecting it to the parent does not reach the caller.
        ''' </summary>
        Public Sub LaunchEditWallForm(ByRef P3 As Project3D_Deep, DSindex As Integer, ByRef DS() As DesignSection, ByRef Windex As Integer, Optional ByRef ItemChangedB As Boolean = False, Optional GetParent As Boolean = True, Optional EditWallElement As Boolean = False)
            On Error Resume Next

            If GetParent Then
                DSindex = GetMyDSparent(DS, DSindex)
            End If

            ' Both variables hold ItemChangedB, so the condition below depends on ItemChangedB
            ' alone.
            Dim ItemChangedOnList As Boolean = ItemChangedB
            ItemChangedOnList = ItemChangedB

            If ItemChangedOnList Or ItemChangedB Then

                If EditWallElement = False Then

                    Call Recheck_Stages(DS(DSindex).ProjectInfo, DS(DSindex), P3)
                    Call Recheck_StagePoints(DS(DSindex).Staging(Windex).S, DS(DSindex).Staging(Windex).MyWall, P3.WallSections)
                    Call Recheck_SupportLengths(DS(DSindex).Supports, DS(DSindex).Staging(Windex).S, DS(DSindex).ProjectInfo, DS(DSindex), P3)
                End If

                ''change DS STATUS
                Call ResetCalculatedDesignSection(DS)


            End If

        End Sub
        ''' <summary>
        ''' Right-wall creation is delegated entirely to the section's AddRightWall.
        ''' </summary>
        Public Sub ADD_RIGHTWALL(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

            Call DS.AddRightWall(P3)

        End Sub


    End Class

End Module
