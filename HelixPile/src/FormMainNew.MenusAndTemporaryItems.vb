' Context-menu commands on the section view, plus the temporary items drawn under the cursor while
' an item is being placed. Each menu handler finds the parent design section of nSectionCur with
' GetMyDSparent and changes that section's pile support, line load, surcharge, stage list or stage
' geometry. It then ends in MenuCommandDone, or in the same steps written out in the Gen_
' handlers, to recheck links, redraw and update the main window. The handlers read shared
' selection fields (CurrentSupport, CurrentLineLoad, CurrentSurcharge, CurrentItemType,
' CurrentItemIndex), which must be set before a menu item is clicked. In the temporary-item part,
' the Redim, PassFirstPoint and AddFirstPoint routines size the temporary objects to the stage
' count and fix their first point. DrawTemporaryItems then picks the drawer for the active placing
' command, and that drawer takes the end point from Xcur and Zcur.
Imports System.Drawing.Drawing2D
Imports HelixPile.MOD_Pause_Play
Imports System.Drawing.Printing
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_LanguageLoaded

Partial Public Class FormMainNew
    Inherits UserControl

#Region "CONTEXT MENU HANDLING"

    ''' <summary>
    ''' The activation items of the pile, surcharge and line load menus, as Handle_ItemOptions'
    ''' commands: this stage, from this stage on, this stage and before, all stages.
    ''' </summary>
    Private Function ActivationCommand(sender As Object) As SpecialCommand
        ' Select Case True takes the first Case whose expression is true, and each Case groups the
        ' matching item of the support, surcharge and line load menus. Any sender not listed,
        ' which among the handled items means the three deactivate-all items, falls to All0.
        Select Case True
            Case sender Is ActivateSupport, sender Is SUR_Activate, sender Is LineL_Act : Return SpecialCommand.MakeThis
            Case sender Is DeactivateSupport, sender Is SUR_Deactivate, sender Is LineL_Deact : Return SpecialCommand.DoNotMakeThis
            Case sender Is ActivateFromStage, sender Is SUR_FromActivate, sender Is LineL_fromAct : Return SpecialCommand.ALL1toMyN
            Case sender Is DeactivateFromStage, sender Is SUR_FromDeactivate, sender Is LineL_fromDeact : Return SpecialCommand.ALL0toMyN
            Case sender Is ActivateBeforeStage, sender Is SUR_BeforeActivate, sender Is LineL_beforeAct : Return SpecialCommand.All1UpToEnd
            Case sender Is DeactivateBeforeStage, sender Is SUR_BeforeDeactivate, sender Is LineL_beforeDeact : Return SpecialCommand.All0UpToEnd
            Case sender Is ActivateAllStages, sender Is SUR_AllActivate, sender Is LineL_AllAct : Return SpecialCommand.All1
            Case Else : Return SpecialCommand.All0
        End Select
    End Function

    ''' <summary>
    ''' The current stage comes from nSectionCur, but the item and the last stage index come from
    ''' the parent section, so a linked section edits its parent's item.
    ''' </summary>
    Private Sub SupportMenu_Activation_Click(sender As Object, e As EventArgs) Handles ActivateSupport.Click, DeactivateSupport.Click, ActivateFromStage.Click, DeactivateFromStage.Click, ActivateBeforeStage.Click, DeactivateBeforeStage.Click, ActivateAllStages.Click, DeactivateAllStages.Click
        ' The pile the menu was opened on: its IsActive per stage.
        Dim ParentDS As Integer = GetMyDSparent(Project3D.DesignSections, nSectionCur)
        ' The pile's per-stage array, the command, the current stage, the parent's last stage
        ' index and the support index are passed, and Handle_ItemOptions sets the stages the
        ' command covers.
        Handle_ItemOptions(Project3D.DesignSections(ParentDS).PileSupports(CurrentSupport).MyPile, ActivationCommand(sender), Project3D.DesignSections(nSectionCur).StageCur, Project3D.DesignSections(ParentDS).Stages.Count - 1, CurrentSupport)
        MenuCommandDone(ParentDS)
    End Sub

    ''' <summary>
    ''' Works the same way as the support handler, except that the line load object itself is passed
    ''' instead of a pile inside a support.
    ''' </summary>
    Private Sub LineLoadMenu_Activation_Click(sender As Object, e As EventArgs) Handles LineL_Act.Click, LineL_Deact.Click, LineL_fromAct.Click, LineL_fromDeact.Click, LineL_beforeAct.Click, LineL_beforeDeact.Click, LineL_AllAct.Click, LineL_AllDeact.Click
        Dim ParentDS As Integer = GetMyDSparent(Project3D.DesignSections, nSectionCur)
        Handle_ItemOptions(Project3D.DesignSections(ParentDS).LineLoads(CurrentLineLoad), ActivationCommand(sender), Project3D.DesignSections(nSectionCur).StageCur, Project3D.DesignSections(ParentDS).Stages.Count - 1, CurrentLineLoad)
        MenuCommandDone(ParentDS)
    End Sub

    Private Sub SurchargeMenu_Activation_Click(sender As Object, e As EventArgs) Handles SUR_Activate.Click, SUR_Deactivate.Click, SUR_FromActivate.Click, SUR_FromDeactivate.Click, SUR_BeforeActivate.Click, SUR_BeforeDeactivate.Click, SUR_AllActivate.Click, SUR_AllDeactivate.Click
        ' A surcharge keeps its active state in its stage list (SetActive), so the stages of the
        ' command are set one by one, as Handle_ItemOptions does for an IsActive array.
        Dim ParentDS As Integer = GetMyDSparent(Project3D.DesignSections, nSectionCur)
        Dim S = Project3D.DesignSections(ParentDS).Surcharges(CurrentSurcharge)
        Dim Nx As Integer = S.Q.Count - 1
        ' The current stage is clamped to the surcharge's last stage, so a StageCur past the end
        ' of Q never indexes beyond it. For example, StageCur 5 with Q.Count 4 gives Nx 3 and i1 =
        ' i2 = 3, and only stage 3 is set.
        Dim i1 As Integer = Math.Min(Project3D.DesignSections(nSectionCur).StageCur, Nx), i2 As Integer = i1
        Dim cmd = ActivationCommand(sender)
        ' This is the range of each command when the current stage is 2 and Nx is 4: "this stage"
        ' covers 2 to 2, "from this stage on" covers 2 to 4, "this stage and before" covers 0 to
        ' 2, and "all stages" covers 0 to 4.
        Select Case cmd
            Case SpecialCommand.ALL1toMyN, SpecialCommand.ALL0toMyN : i2 = Nx
            Case SpecialCommand.All1UpToEnd, SpecialCommand.All0UpToEnd : i1 = 0
            Case SpecialCommand.All1, SpecialCommand.All0 : i1 = 0 : i2 = Nx
        End Select
        ' Only the four activate commands give True. Every deactivate command, including the Case
        ' Else result All0, gives False.
        Dim val As Boolean = (cmd = SpecialCommand.MakeThis Or cmd = SpecialCommand.ALL1toMyN Or cmd = SpecialCommand.All1UpToEnd Or cmd = SpecialCommand.All1)
        For i As Integer = i1 To i2
            S.SetActive(i, val)
        Next
        MenuCommandDone(ParentDS)
    End Sub

    Private Sub EditSupport_Click(sender As Object, e As EventArgs) Handles EditSupport.Click
        ' The editors of the menus' items, as a double click on the item opens them.
        Dim ParentDS As Integer = GetMyDSparent(Project3D.DesignSections, nSectionCur)
        ' The editor gets the support index, the parent's StageCur and the parent index, and the
        ' handler does nothing else with it. Unlike the activation handlers, this reads the stage
        ' from the parent, not from nSectionCur.
        Dim frm As New FRM_HelicalPileSupport(CurrentSupport, Project3D.DesignSections(ParentDS).StageCur, ParentDS, False)
        MenuCommandDone(ParentDS)
    End Sub

    Private Sub SUR_Edit_Click(sender As Object, e As EventArgs) Handles SUR_Edit.Click
        Dim ParentDS As Integer = GetMyDSparent(Project3D.DesignSections, nSectionCur)
        ' Built like the support editor, with the surcharge index, the parent's current stage and
        ' the parent index.
        Dim FsurfLoad As New FRM_EditSurfaceLoad(CurrentSurcharge, Project3D.DesignSections(ParentDS).StageCur, ParentDS)
        MenuCommandDone(ParentDS)
    End Sub

    Private Sub LineL_Edit_Click(sender As Object, e As EventArgs) Handles LineL_Edit.Click
        Dim ParentDS As Integer = GetMyDSparent(Project3D.DesignSections, nSectionCur)
        ' Built like the support editor, with the line load index, the parent's current stage and
        ' the parent index.
        Dim FLoad As New FRM_EditLineLoad(CurrentLineLoad, Project3D.DesignSections(ParentDS).StageCur, ParentDS)
        MenuCommandDone(ParentDS)
    End Sub

    Private Sub EditBoring_Click(sender As Object, e As EventArgs) Handles EditBoring.Click
        ' The boring editor takes the boring index and the index of the current section itself,
        ' not of its parent. Only the link check and refresh afterwards use the parent.
        Dim bLayer As New LayerData(Project3D.DesignSections(nSectionCur).BoringIndex, nSectionCur)
        MenuCommandDone(GetMyDSparent(Project3D.DesignSections, nSectionCur))
    End Sub

    Private Sub AddStageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddStageToolStripMenuItem.Click
        ' A stage after the last one, in the section and its linked sections.
        AddStageDS(Project3D.DesignSections, nSectionCur)
        MenuCommandDone(GetMyDSparent(Project3D.DesignSections, nSectionCur))
    End Sub

    Private Sub InsertStageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertStageToolStripMenuItem.Click
        ' A stage before the current one.
        InsertStageDS(Project3D.DesignSections, nSectionCur, Project3D.DesignSections(nSectionCur).StageCur)
        MenuCommandDone(GetMyDSparent(Project3D.DesignSections, nSectionCur))
    End Sub

    Private Sub DeleteStageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteStageToolStripMenuItem.Click
        Dim ST As Integer = Project3D.DesignSections(nSectionCur).StageCur
        ' Any answer other than Yes leaves before anything changes, so nothing is redrawn or
        ' marked.
        If MsgBox("Do you want to delete the current stage number " & ST & ", " & Project3D.DesignSections(nSectionCur).Stages(ST).Name & "?", MsgBoxStyle.YesNo, MyProgName & ": Delete stage") <> MsgBoxResult.Yes Then Exit Sub
        ' No drawing while the stage lists change.
        UserIsDeletingStagesNow = True
        Try
            ' The Finally block clears the flag even if DeleteStageDS throws, so drawing is not
            ' left blocked after a failed delete.
            DeleteStageDS(Project3D.DesignSections, nSectionCur, ST, True)
        Finally
            UserIsDeletingStagesNow = False
        End Try
        ' The current stage is kept in range after the delete. With 4 stages and ST = 3, Count
        ' becomes 3 and StageCur becomes Min(3, 2) = 2. Deleting a middle stage keeps the same
        ' index, which now points to the stage that followed.
        Project3D.DesignSections(nSectionCur).StageCur = Math.Min(ST, Project3D.DesignSections(nSectionCur).Stages.Count - 1)
        MenuCommandDone(GetMyDSparent(Project3D.DesignSections, nSectionCur))
    End Sub

    Private Sub EditNameToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EditNameToolStripMenuItem.Click
        Dim ParentDS As Integer = GetMyDSparent(Project3D.DesignSections, nSectionCur)
        ' The stage object is taken from the parent's list at the current section's StageCur, so
        ' renaming it renames the stage the linked sections share.
        Dim ST = Project3D.DesignSections(ParentDS).Stages(Project3D.DesignSections(nSectionCur).StageCur)
        Dim sName As String = InputBox("Stage name:", MyProgName & ": Edit Name", ST.Name)
        ' InputBox returns an empty string on Cancel as well as for a cleared field. Either way
        ' the old name stays and no refresh follows.
        If sName = "" Then Exit Sub
        ST.Name = sName
        MenuCommandDone(ParentDS)
    End Sub

    Private Sub SurfaceLevelMenu_Click(sender As Object, e As EventArgs) Handles MNU_ResetGlb_Level.Click, MNU_SetLeftEL.Click, MenuItem5.Click
        ' FRM_LEVEL's sides: 2 the model's levels (as the ribbon's move model), -1 the left
        ' surface, 0 both sides.
        Dim nSide As Integer = If(sender Is MNU_ResetGlb_Level, 2, If(sender Is MNU_SetLeftEL, -1, 0))
        ' The stage and side are passed, with 0 for the third argument and the current section
        ' index for the last.
        Dim DM As New FRM_LEVEL(Project3D.DesignSections(nSectionCur).StageCur, nSide, 0, nSectionCur)
        MenuCommandDone(GetMyDSparent(Project3D.DesignSections, nSectionCur))
    End Sub

    Private Sub SlopeBenchMenu_Click(sender As Object, e As EventArgs) Handles MNU_LeftSlope.Click, MNU_LeftBench.Click
        ' FRM_Bench's types: 0 a slope, 2 a bench.
        Dim FB As New FRM_Bench(True, If(sender Is MNU_LeftSlope, 0, 2), Project3D.DesignSections(nSectionCur).StageCur, 0, nSectionCur)
        MenuCommandDone(GetMyDSparent(Project3D.DesignSections, nSectionCur))
    End Sub

    Private Sub MNU_CopyScreen_Click(sender As Object, e As EventArgs) Handles MNU_CopyScreen.Click
        ' The section view drawn on a bitmap of the view's size, put on the clipboard.
        Dim MyBitmap As New Bitmap(Me.Width, Me.Height)
        Dim g As Graphics = Graphics.FromImage(MyBitmap)
        Try
            g.Clear(Color.White)
            Me.DrawProject(g, Me.Width - Xo, Me.Height - Zo - ZB_Tlb, nSectionCur)
            ' The True argument keeps the image on the clipboard after the program exits.
            Clipboard.SetDataObject(MyBitmap, True)
        Catch ex As Exception
            ' A drawing or clipboard error is shown in a message box and not thrown, so the
            ' disposals below still run.
            MsgBox(ex.ToString)
        End Try
        g.Dispose()
        MyBitmap.Dispose()
    End Sub

    ''' <summary>After a menu command: links are rechecked, the view redrawn and the main window updated.</summary>
    Private Sub MenuCommandDone(ByVal ParentDS As Integer)
        ' The links of the parent section are rechecked first, so the redraw that follows shows
        ' the checked state.
        ExamineAllLinks(ParentDS, MOD_3D_Project.Project3D.DesignSections)
        DrawBuffered()
        UpdateGenTreeNow = True
        ' The null-conditional call skips the invalidation when the control is not on a form.
        Me.ParentForm?.Invalidate()
    End Sub

#End Region

#Region "NSECTIONS MANAGEMENT"

#End Region

#Region "Y MAX, MIN"

#End Region

#Region "GENERAL ACTION MENU"

    ''' <summary>
    ''' The Gen_ handlers share one pattern. They read the command number from the clicked item's
    ''' Tag, apply it to the selected item through Handle_ItemContextCommand, recheck links, clear
    ''' the selection and refresh. They differ only in which refresh steps they run.
    ''' </summary>
    Public Function Gen_Edit1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Gen_Edit1.Click


        Dim ParentDS As Integer = GetMyDSparent(MOD_3D_Project.Project3D.DesignSections, nSectionCur)
        Dim CommandVal As Integer
        Try
            ' Tag is read late-bound. A Tag that cannot convert to Integer throws, the exception
            ' is swallowed, and CommandVal stays 0. A Tag of Nothing converts to 0 without
            ' throwing.
            CommandVal = sender.Tag
        Catch ex As Exception

        End Try


        ' The command is kept both on the general menu's Tag and in CurrentGenMenuCommand for
        ' later reads.
        GeneralActMenu.Tag = CommandVal

        CurrentGenMenuCommand = CommandVal
        ' The arguments are the selected item's type and index, the command, the current section's
        ' stage, the parent's last stage index and the parent DesignSection object.
        Handle_ItemContextCommand(CurrentItemType, CurrentItemIndex, CommandVal, MOD_3D_Project.Project3D.DesignSections(nSectionCur).StageCur, (MOD_3D_Project.Project3D.DesignSections(ParentDS).Stages.Count - 1), MOD_3D_Project.Project3D.DesignSections((ParentDS)))
        ExamineAllLinks(ParentDS, MOD_3D_Project.Project3D.DesignSections)
        ' The selection is cleared to -1 after the command has been applied.
        CurrentItemType = -1
        CurrentItemIndex = -1

        DrawBuffered()
        UpdateGenTreeNow = True
        UpdateTreeAll = True
        Me.ParentForm.Invalidate()
        Return CommandVal
    End Function

    ''' <summary>
    ''' Unlike Gen_Edit1_Click, this handler runs no DrawBuffered, so only the parent form's
    ''' invalidation and the tree flags follow the command.
    ''' </summary>
    Public Function Gen_FromAct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Gen_FromAct.Click

        Dim ParentDS As Integer = GetMyDSparent(MOD_3D_Project.Project3D.DesignSections, nSectionCur)
        Dim CommandVal As Integer
        Try
            CommandVal = sender.Tag
        Catch ex As Exception

        End Try


        GeneralActMenu.Tag = CommandVal

        CurrentGenMenuCommand = CommandVal
        Handle_ItemContextCommand(CurrentItemType, CurrentItemIndex, CommandVal, MOD_3D_Project.Project3D.DesignSections(nSectionCur).StageCur, (MOD_3D_Project.Project3D.DesignSections(ParentDS).Stages.Count - 1), MOD_3D_Project.Project3D.DesignSections((ParentDS)))
        ExamineAllLinks(ParentDS, MOD_3D_Project.Project3D.DesignSections)
        CurrentItemType = -1
        CurrentItemIndex = -1

        UpdateGenTreeNow = True
        UpdateTreeAll = True
        Me.ParentForm.Invalidate()
        Return CommandVal
    End Function

    ''' <summary>
    ''' Runs the same steps as Gen_Edit1_Click but does not write GeneralActMenu.Tag.
    ''' </summary>
    Public Function Gen_FromDeact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Gen_FromDeact.Click

        Dim ParentDS As Integer = GetMyDSparent(MOD_3D_Project.Project3D.DesignSections, nSectionCur)
        Dim CommandVal As Integer
        Try
            CommandVal = sender.Tag
        Catch ex As Exception

        End Try


        CurrentGenMenuCommand = CommandVal
        Handle_ItemContextCommand(CurrentItemType, CurrentItemIndex, CommandVal, MOD_3D_Project.Project3D.DesignSections(nSectionCur).StageCur, (MOD_3D_Project.Project3D.DesignSections(ParentDS).Stages.Count - 1), MOD_3D_Project.Project3D.DesignSections((ParentDS)))
        ExamineAllLinks(ParentDS, MOD_3D_Project.Project3D.DesignSections)
        CurrentItemType = -1
        CurrentItemIndex = -1

        DrawBuffered()
        UpdateGenTreeNow = True
        UpdateTreeAll = True
        Me.ParentForm.Invalidate()
        Return CommandVal
    End Function

    ''' <summary>
    ''' This handler and the three below do not set UpdateGenTreeNow or UpdateTreeAll; only
    ''' DrawBuffered and the form invalidation follow the command.
    ''' </summary>
    Public Function Gen_BeforeAct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Gen_BeforeAct.Click

        Dim ParentDS As Integer = GetMyDSparent(MOD_3D_Project.Project3D.DesignSections, nSectionCur)
        Dim CommandVal As Integer
        Try
            CommandVal = sender.Tag
        Catch ex As Exception

        End Try

        CurrentGenMenuCommand = CommandVal
        Handle_ItemContextCommand(CurrentItemType, CurrentItemIndex, CommandVal, MOD_3D_Project.Project3D.DesignSections(nSectionCur).StageCur, (MOD_3D_Project.Project3D.DesignSections(ParentDS).Stages.Count - 1), MOD_3D_Project.Project3D.DesignSections((ParentDS)))
        ExamineAllLinks(ParentDS, MOD_3D_Project.Project3D.DesignSections)
        CurrentItemType = -1
        CurrentItemIndex = -1

        DrawBuffered()

        Me.ParentForm.Invalidate()
        Return CommandVal
    End Function

    Public Function Gen_BeforeDeact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Gen_BeforeDeact.Click

        Dim ParentDS As Integer = GetMyDSparent(MOD_3D_Project.Project3D.DesignSections, nSectionCur)
        Dim CommandVal As Integer
        Try
            CommandVal = sender.Tag
        Catch ex As Exception

        End Try

        CurrentGenMenuCommand = CommandVal
        Handle_ItemContextCommand(CurrentItemType, CurrentItemIndex, CommandVal, MOD_3D_Project.Project3D.DesignSections(nSectionCur).StageCur, (MOD_3D_Project.Project3D.DesignSections(ParentDS).Stages.Count - 1), MOD_3D_Project.Project3D.DesignSections((ParentDS)))
        ExamineAllLinks(ParentDS, MOD_3D_Project.Project3D.DesignSections)
        CurrentItemType = -1
        CurrentItemIndex = -1

        DrawBuffered()
        Me.ParentForm.Invalidate()
        Return CommandVal
    End Function

    Public Function Gen_AllAct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Gen_AllAct.Click

        Dim ParentDS As Integer = GetMyDSparent(MOD_3D_Project.Project3D.DesignSections, nSectionCur)
        Dim CommandVal As Integer
        Try
            CommandVal = sender.Tag
        Catch ex As Exception

        End Try

        CurrentGenMenuCommand = CommandVal
        Handle_ItemContextCommand(CurrentItemType, CurrentItemIndex, CommandVal, MOD_3D_Project.Project3D.DesignSections(nSectionCur).StageCur, (MOD_3D_Project.Project3D.DesignSections(ParentDS).Stages.Count - 1), MOD_3D_Project.Project3D.DesignSections((ParentDS)))
        ExamineAllLinks(ParentDS, MOD_3D_Project.Project3D.DesignSections)
        CurrentItemType = -1
        CurrentItemIndex = -1

        DrawBuffered()

        Me.ParentForm.Invalidate()
        Return CommandVal
    End Function
    Public Function Gen_AllDeact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Gen_AllDeact.Click

        Dim ParentDS As Integer = GetMyDSparent(MOD_3D_Project.Project3D.DesignSections, nSectionCur)
        Dim CommandVal As Integer
        Try
            CommandVal = sender.Tag
        Catch ex As Exception

        End Try

        CurrentGenMenuCommand = CommandVal
        Handle_ItemContextCommand(CurrentItemType, CurrentItemIndex, CommandVal, MOD_3D_Project.Project3D.DesignSections(nSectionCur).StageCur, (MOD_3D_Project.Project3D.DesignSections(ParentDS).Stages.Count - 1), MOD_3D_Project.Project3D.DesignSections((ParentDS)))
        ExamineAllLinks(ParentDS, MOD_3D_Project.Project3D.DesignSections)
        CurrentItemType = -1
        CurrentItemIndex = -1

        DrawBuffered()

        Me.ParentForm.Invalidate()
        Return CommandVal
    End Function


    Public Sub FormMainNew_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The snap toolbar is placed 52 pixels above the control's bottom. The command box sits 3
        ' pixels below the status strip's top and is 25 pixels narrower than the control.
        Me.TLB_Snap.Top = Me.Height - 52
        Me.MTXT_Command.Top = Me.StatusStrip1.Top + 3
        Me.MTXT_Command.Width = Me.Width - 25

    End Sub

#End Region

#Region "DETECTION FUNCTIONS"
    ''' <summary>
    ''' Works on nDesignSection rather than nSectionCur. The geometry comes from the parent section,
    ''' or from the section itself when it has no parent (a negative index) or is already
    ''' calculated. The paths are always built for nDesignSection's own position and info.
    ''' </summary>
    Private Sub UpdateMyDetectionPaths(ByVal MyXo As Integer, ByVal MyYo As Integer, ByVal iST As Integer, ByRef g As Graphics, ByRef SCLload As Double, ByRef limYmin As Double, ByRef limYmax As Double, ByRef MyFont As Font, ByRef MyFontC As Font, ByRef SCLlineLoad As Double)
        Try
            Dim nParent As Integer = nDesignSection
            nParent = GetMyDSparent(MOD_3D_Project.Project3D.DesignSections, nParent)
            If nParent < 0 Then nParent = nDesignSection
            If MOD_3D_Project.Project3D.DesignSections(nDesignSection).IsCalculated Then nParent = nDesignSection
            UpdateDetectionPaths(MOD_3D_Project.Project3D.DesignSections(nParent), nDesignSection, MOD_3D_Project.Project3D.DesignSections(nDesignSection).GlobalXY, MyXo, MyYo, iST, g, SCLload, limYmin, limYmax, MyFont, MyFontC, SCLlineLoad, MOD_3D_Project.Project3D.DesignSections(nDesignSection).MyInfo, MOD_3D_Project.Project3D)
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "TEMPORARY ITEMS"

    ''' <summary>
    ''' Only the first active placing command in this chain is drawn. Each branch catches its own
    ''' errors, so a failed preview never stops the main drawing.
    ''' </summary>
    Private Sub DrawTemporaryItems(ByRef g As Graphics, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByVal MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLLOAD As Double, ByRef SCLlineLOAD As Double)
        If DeepCommandManager.IsActive("PushAddPointLoad") Then
            Try
                TempLineLoad.IsSurface = True
                TempLineLoad.IsOnWall = False

                ' A point load is previewed as a unit vertical load (Pz 1, Px 0), made active at
                ' stage MyN.
                TempLineLoad.Px(MyN) = 0 : TempLineLoad.Pz(MyN) = 1
                TempLineLoad.IsActive(MyN) = True

                TempLineLoad_Draw(g, DS, MyN, MyG, Xo, Yo, SCLLOAD)
            Catch ex As Exception
                ' If drawing fails, for instance because the arrays are shorter than MyN, the
                ' temporary load is resized to the current stage count as a surface load for the
                ' next draw.
                TempLineLoad_Redim(True, False)
            End Try
        ElseIf DeepCommandManager.IsActive("PushAddWallLineLoad") Then
            Try
                TempLineLoad.IsSurface = False
                TempLineLoad.IsOnWall = False

                ' A wall line load is previewed as a unit horizontal load and is drawn with the
                ' line-load scale instead of the load scale.
                TempLineLoad.Px(MyN) = 1 : TempLineLoad.Pz(MyN) = 0
                TempLineLoad.IsActive(MyN) = True

                TempLineLoad_Draw(g, DS, MyN, MyG, Xo, Yo, SCLlineLOAD)
            Catch ex As Exception
                TempLineLoad_Redim(False, False)
            End Try
        ElseIf DeepCommandManager.IsActive("PushAddSurcharge") Then
            ' The surcharge is drawn only when ClickIs is 1. Its start X1 and Z1 come from
            ' TempSurcharge_PassFirstPoint, and its end comes from the cursor in
            ' TempSurcharge_Draw.
            If ClickIs = 1 Then
                Try
                    TempSurcharge_Draw(g, DS, MyN, MyG, Xo, Yo, SCLLOAD)
                Catch ex As Exception
                End Try
            End If
        ElseIf DeepCommandManager.IsActive("PushAddWallSurcharge") Then
            If ClickIs = 1 Then
                Try
                    tempSurcharge.IsOnWall = True
                    ' Stage MyN is made active on every draw, because TempSurcharge_Draw draws
                    ' nothing for an inactive stage.
                    tempSurcharge.Q(MyN).IsActive = True
                    TempSurcharge_Draw(g, DS, MyN, MyG, Xo, Yo, SCLLOAD)
                Catch ex As Exception
                End Try
            End If
        ElseIf DeepCommandManager.IsActive("PushAddTieback") Then
            If ClickIs = 1 Then
                Try
                    ' The tieback preview runs from the support's stored first point to the
                    ' cursor.
                    TempHelicalSupport_Draw(g, DS, MyN, MyG, Xo, Yo, SCLLOAD)
                Catch ex As Exception
                End Try
            End If
        End If


    End Sub
#Region "LINE LOAD TEMP"
    ''' <summary>
    ''' Sizes the temporary line load to the current section's stage count. Surface loads and plain
    ''' loads get a unit vertical load at every stage, and wall loads get a unit horizontal load.
    ''' The wall loop runs last, so IsSurface and IsWall both True ends up horizontal.
    ''' </summary>
    Private Sub TempLineLoad_Redim(ByRef IsSurface As Boolean, ByRef IsWall As Boolean)
        Dim Mx As Integer = MOD_3D_Project.Project3D.DesignSections(nSectionCur).Stages.Count - 1
        RedimLineLoad(TempLineLoad, Mx)
        TempLineLoad.IsSurface = IsSurface
        TempLineLoad.IsOnWall = IsWall
        Dim iST As Integer
        If IsSurface Then
            For iST = 0 To Mx
                TempLineLoad.Pz(iST) = 1
                TempLineLoad.Px(iST) = 0
            Next
        ElseIf Not IsSurface And Not IsWall Then
            For iST = 0 To Mx
                TempLineLoad.Pz(iST) = 1
                TempLineLoad.Px(iST) = 0
            Next
        End If

        If IsWall Then
            For iST = 0 To Mx
                TempLineLoad.Pz(iST) = 0
                TempLineLoad.Px(iST) = 1
            Next
        End If
    End Sub

    Private Sub TempLineLoad_Draw(ByRef g As Graphics, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByVal MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLLOAD As Double)
        ' The load's X follows the cursor on each draw.
        TempLineLoad.X = Xcur
        Dim myY As Double
        If TempLineLoad.IsSurface Then
            ' A surface load sits on the stage's ground surface at Xcur. Any other load takes the
            ' cursor's own height Zcur.
            myY = Y_SurfaceNoWalls(MyN, Xcur, DS.Stages(MyN)) 'sve
            TempLineLoad.Z(MyN) = myY
        Else
            TempLineLoad.Z(MyN) = Zcur
        End If

        DrawLineLoad(g, TempLineLoad, MyN, Xo, Yo, MyG, DS.MyInfo, SCLLOAD, False, 0, MyFontMedium)
    End Sub

#End Region

#Region "DISTRIBUTED LOAD TEMP"
    ''' <summary>
    ''' Works like TempLineLoad_Redim, but sets both end intensities at every stage and also makes
    ''' every stage active.
    ''' </summary>
    Private Sub TempSurcharge_Redim(ByRef IsSurface As Boolean, ByRef IsWall As Boolean)
        Dim Mx As Integer = MOD_3D_Project.Project3D.DesignSections(nSectionCur).Stages.Count - 1
        Redim_SurchargeNstages(tempSurcharge, Mx)
        tempSurcharge.IsSurface = IsSurface
        tempSurcharge.IsOnWall = IsWall
        Dim iST As Integer
        For iST = 0 To Mx
            tempSurcharge.Q(iST).IsActive = True
        Next

        If IsSurface Then
            For iST = 0 To Mx
                tempSurcharge.Q(iST).qZ1 = 1
                tempSurcharge.Q(iST).qX1 = 0
                tempSurcharge.Q(iST).qZ2 = 1
                tempSurcharge.Q(iST).qX2 = 0
            Next
        ElseIf Not IsSurface And Not IsWall Then
            For iST = 0 To Mx
                tempSurcharge.Q(iST).qZ1 = 1
                tempSurcharge.Q(iST).qX1 = 0
                tempSurcharge.Q(iST).qZ2 = 1
                tempSurcharge.Q(iST).qX2 = 0
            Next
        End If

        If IsWall Then
            For iST = 0 To Mx
                tempSurcharge.Q(iST).qZ1 = 0
                tempSurcharge.Q(iST).qX1 = 1
                tempSurcharge.Q(iST).qZ2 = 0
                tempSurcharge.Q(iST).qX2 = 1
            Next
        End If
    End Sub

    Private Sub TempSurcharge_Draw(ByRef g As Graphics, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByVal MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLLOAD As Double)
        ' Nothing is drawn for an inactive stage.
        If tempSurcharge.Q(MyN).IsActive Then
            tempSurcharge.X2 = Xcur
            Dim MyY As Double
            If tempSurcharge.IsSurface Then
                MyY = Y_SurfaceNoWalls(MyN, Xcur, DS.Stages(MyN)) ' sve
            Else
                MyY = Zcur
            End If
            ' The end point follows the cursor: X2 becomes Xcur, and Z2 is the ground surface at
            ' Xcur for surface surcharges or Zcur otherwise.
            tempSurcharge.Q(MyN).Z2 = MyY

            If Not tempSurcharge.IsSurface Then
                If tempSurcharge.IsOnWall Then
                    Dim valX As Double = tempSurcharge.X1
                    ' A wall surcharge is kept vertical by resetting X2 to X1. With X1 = 3 and the
                    ' cursor at X 5, Z -2, the end is at X 3, Z -2.
                    tempSurcharge.X2 = valX
                    DrawWallSurcharge(g, tempSurcharge, MyN, Xo, Yo, MyG, DS.MyInfo, SCLLOAD, False, 0, MyFontMedium)
                Else
                    ' A surcharge that is neither on the surface nor on a wall is drawn in red.
                    DrawSurcharge(g, tempSurcharge, MyN, Xo, Yo, MyG, DS.MyInfo, SCLLOAD, False, 0, MyFontMedium, Color.Red)
                End If
            Else
                DrawSurfaceSurcharge(g, tempSurcharge, DS.Stages, MyN, Xo, Yo, MyG, DS.MyInfo, SCLLOAD, False, 0, MyFontMedium)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resizes the temporary surcharge, then fixes its start point at the cursor for every stage.
    ''' The start height is always taken from stage MyN's surface (or from Zcur), so every stage
    ''' gets the same Z1.
    ''' </summary>
    Private Sub TempSurcharge_PassFirstPoint(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef IsSurface As Boolean, ByRef IsWall As Boolean)
        TempSurcharge_Redim(IsSurface, IsWall)
        Dim iST As Integer
        Dim MyY As Double
        For iST = 0 To DS.Stages.Count - 1
            tempSurcharge.Q(iST).IsActive = True
            tempSurcharge.X1 = Xcur
            If tempSurcharge.IsSurface Then
                MyY = Y_SurfaceNoWalls(MyN, Xcur, DS.Stages(MyN)) 'sve
            Else
                MyY = Zcur
            End If
            tempSurcharge.Q(iST).Z1 = MyY
        Next
    End Sub

#End Region

#Region "HELICAL TIEBACKS TEMP"
    ''' <summary>
    ''' Sizes the pile's per-stage data to DS's stage count, puts the pile's X and Z at the cursor,
    ''' makes it active at every stage and stores Type.
    ''' </summary>
    Private Sub TempSupport_AddFirstPoint(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef IsSurface As Boolean, ByRef IsWall As Boolean, ByVal Windex As Integer, ByVal Type As Integer)
        Dim iST As Integer
        Dim ny As Integer = DS.Stages.Count - 1
        TempSupport.MyPile.Redim_Support_Nstages(ny)
        TempSupport.MyPile.X = Xcur
        TempSupport.MyPile.Z = Zcur
        For iST = 0 To ny
            TempSupport.MyPile.IsActive(iST) = True
        Next
        TempSupport.MyPile.Type = Type
    End Sub

    Private Sub TempHelicalSupport_Draw(ByRef g As Graphics, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByVal MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLLOAD As Double)
        If ClickIs >= 1 Then
            Dim angle As Double
            Dim Lfix As Double
            Dim Lfree As Double
            Dim Ltot As Double
            Try
                ' The angle of the line from the cursor to the support point is shifted by pi and
                ' converted to degrees. If FindAnglefromX throws, the angle is 0.
                angle = FindAnglefromX(Xcur, Zcur, TempSupport.X, TempSupport.Z) - Math.PI
            Catch ex As Exception
                angle = 0
            End Try
            angle = angle * (180 / Math.PI)
            ' The tieback's length is the distance from the support point to the cursor, split
            ' evenly between free and fixed parts. A start at (0, 0) and the cursor at (3, -4)
            ' give Ltot 5, Lfree 2.5 and Lfix 2.5.
            Ltot = Math.Sqrt((TempSupport.X - Xcur) ^ 2 + (TempSupport.Z - Zcur) ^ 2)
            Lfree = 0.5 * Ltot
            Lfix = 0.5 * Ltot
            TempSupport.MyPile.Angle = angle
            TempSupport.MyPile.Lfix = Lfix
            TempSupport.MyPile.Lfree = Lfree
            DrawSupport(g, TempSupport, MyG, DS.MyInfo, Xo, Yo, SCLLOAD, MyN, False, 255, False, 0, MyFontMedium, DS)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Draws a rubber-band line from the last clicked point to the cursor. A world point maps to
    ''' the screen as x = Xo + (X - Xmin) * ScaleX and y = Yo + (Ymax - Z) * ScaleY, so a higher Z
    ''' is drawn higher up. With Xo 50, Xmin 0, ScaleX 10 and X 2, x is 70.
    ''' </summary>
    Private Sub TempLineDraw(ByRef g As Graphics, ByVal MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPen As Pen)
        Try
            ' An empty or unset ClickedX makes this or the next lines throw. The error is
            ' swallowed and no line is drawn.
            Dim i1 As Integer = ClickedX.GetUpperBound(0)
            ' The Double results are rounded when assigned to Integer pixel values.
            Dim ax As Integer = Xo + (ClickedX(i1) - MyG.Xmin) * MyG.ScaleX
            Dim bx As Integer = Xo + (Xcur - MyG.Xmin) * MyG.ScaleX
            Dim ay As Integer = Yo + (MyG.Ymax - ClickedY(i1)) * MyG.ScaleY
            Dim by As Integer = Yo + (MyG.Ymax - Zcur) * MyG.ScaleY
            g.DrawLine(MyPen, ax, ay, bx, by)
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "AUTOMATED ROUTINES"
    Public Sub UpdateDrawing()
        DrawBuffered()
    End Sub
    ''' <summary>
    ''' Marks the stages from iST on as uncalculated, checks the linked sections' limits for wall nW
    ''' at stage iST, flags the tree for update and rechecks the section's stages. Any error ends
    ''' the routine silently.
    ''' </summary>
    Private Sub ExamineResultConditionsAndItems(ByRef nDES As Integer, ByRef nW As Integer, ByRef iST As Integer, ByVal SenderText As String)
        Try
            Dim myST As List(Of MOD_StageClass.Stage) = Project3D.DesignSections(nDES).Stages
            ResetCalculated(myST, iST, True)
            CheckLinkedDS_Limitations(Project3D.DesignSections, nDES, iST, nW, False, SenderText, True, False)

            UpdateGenTreeNow = True
            Recheck_Stages(MOD_3D_Project.Project3D.DesignSections(nDES).ProjectInfo, MOD_3D_Project.Project3D.DesignSections(nDES), MOD_3D_Project.Project3D)
        Catch ex As Exception

        End Try
    End Sub
#End Region

End Class
