' Handles the main form's controls that edit the stages of the current design section and their
' design settings: deleting, inserting, copying and pasting stages, the surface elevation, the
' groundwater level, clay drainage, the helical bearing and shaft safety factors, wall safety
' factor use, and the design-tab options for risk, corrosion, exposure and timber. Each edit is
' written to the parent section that GetMyDSparent returns, at the stage index read from the
' current section's StageCur. ExamineAllLinks then passes the change to the linked sections, and
' refreshViews and Invalidate redraw. Most value handlers return at once while
' MyTabsAreUpdatingNow is set, so filling the controls from code writes nothing back. Several
' settings can be applied to the current stage only or to stages 0 through the last one, and
' SetStageSettings and SetDesignStageSettings gather that pattern for the newer handlers.
Imports DeepEx
Imports DeepEx.DeepExExe.PyExe
Imports DeepEx.DeepExExeSolvers
Imports DeepEx.DeepExExeSolvers.HelixPile
Imports Elegant.Ui
Imports GMap.NET.WindowsForms.Markers
Imports HelixPile.HelicalPiles.Sections
Imports TopoMarkMapProjections

Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses of the surface-elevation handlers can bind its
    ''' Validated, KeyDown and ValueChanged events.
    ''' </summary>
    Private WithEvents RTXT_SurfaceEL_EL As Elegant.Ui.NumericUpDown

#Region "Events"

#Region "Stage Properties"

#Region "Form Main Controls"

    ''' <summary>
    ''' Deletes the current stage from the parent section after a confirmation, then moves StageCur
    ''' back by one on the parent, on every child section found and on the current section. For
    ''' example, deleting stage 3 leaves StageCur at 2, and deleting stage 0 leaves it at 0 because
    ''' of Math.Max.
    ''' </summary>
    Private Sub BTN_Stage_Delete_Click(sender As Object, e As EventArgs) Handles BTN_Stage_Delete.Click
        Beep()
        Dim MsgAns As Integer
        Dim MyMsg As String
        Dim MyTitle As String
        ' The stage index is saved before the deletion because StageCur is overwritten afterwards
        ' from this saved value.
        Dim MuraCopy As Integer = Project3D.DesignSections(nDesignSection).StageCur
        ' The flag is raised before the dialog and lowered after the Try block, so it is cleared
        ' whether the user confirms, declines or an exception is swallowed.
        UserIsDeletingStagesNow = True
        ' LangNumber 1 selects the Italian texts, and any other value selects English, in this
        ' handler and in all the others below.
        If LangNumber <> 1 Then
            'ENGLISH
            MyTitle = MyProgName & ": Delete stage"
            MyMsg = "WARNING: THIS ACTION WILL DELETE THE CURRENT STAGE." & vbCrLf
            MyMsg = MyMsg & "Do you want to delete the current stage number " & MuraCopy &
                    ", " & Project3D.DesignSections(nDesignSection).Stages(MuraCopy).Name & vbCrLf &
                    "Would you like proceed?"
        Else
            MyTitle = MyProgName & ": Rimuovere la fase corrente?"
            MyMsg = "Quest'azione rimuoverà la fase corrente " & MuraCopy &
                    ", " & Project3D.DesignSections(nDesignSection).Stages(MuraCopy).Name & vbCrLf &
                    "Vuoi proseguire?"
        End If

        Try
            ' Only Yes proceeds. No and Cancel both leave the stages untouched but still reach the
            ' refresh below.
            MsgAns = MsgBox(MyMsg, MsgBoxStyle.YesNoCancel, MyTitle)
            If MsgAns = MsgBoxResult.Yes Then
                Dim myDSparent As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
                Dim myArray() As Integer
                ' The stage is removed from the parent section because the stage data is stored
                ' there, not in the section being viewed.
                DeleteStageDS(Project3D.DesignSections, myDSparent, Project3D.DesignSections(nDesignSection).StageCur, False)
                ' myArray can stay Nothing when the parent has no children, which is why it is
                ' checked before the loop.
                FindAllChildrenIndexes(myArray, myDSparent)
                Project3D.DesignSections(myDSparent).StageCur = Math.Max(0, MuraCopy - 1)
                If myArray IsNot Nothing Then
                    For i As Integer = 0 To myArray.GetUpperBound(0)
                        Dim myLink = myArray(i)
                        Project3D.DesignSections(myLink).StageCur = Math.Max(0, MuraCopy - 1)
                    Next
                    Project3D.DesignSections(nDesignSection).StageCur = Math.Max(0, MuraCopy - 1)
                End If
            End If
        Catch ex As Exception
        End Try
        UserIsDeletingStagesNow = False
        UpdateFormMainNewTabsNow = True
        UpdateGenTreeNow = True
        MyMsg = Project3D.DesignSections(nDesignSection).StageCur
        refreshViews()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Inserts a stage at the current stage's position in the parent section after a confirmation.
    ''' The message names the two surrounding stages only when the current stage is strictly inside
    ''' the range. For example, with stages 0 to 4 and StageCur 2, it names stages 1 and 2, while
    ''' with StageCur 0 or 4 it offers to insert before the current stage.
    ''' </summary>
    Private Sub BTN_Stage_Insert_Click(sender As Object, e As EventArgs) Handles BTN_Stage_Insert.Click
        Dim MyMSG As String = ""
        Dim MyTitle As String = ""
        Dim msgAns As Integer
        UserIsDeletingStagesNow = True
        ' nStages is the last index (Count - 1), not the number of stages.
        Dim nStages = Project3D.DesignSections(nDesignSection).Stages.Count - 1
        Dim CurrentStage = Project3D.DesignSections(nDesignSection).StageCur
        If CurrentStage < nStages And CurrentStage > 0 Then
            If LangNumber <> 1 Then
                'english
                MyTitle = "Warning: Insert stage"
                MyMSG = "This action will insert a new stage bewteen stages: " &
                        Project3D.DesignSections(nDesignSection).Stages(Math.Max(CurrentStage - 1, 0)).Name &
                        " and " & Project3D.DesignSections(nDesignSection).Stages(CurrentStage).Name & vbCrLf
                MyMSG = MyMSG & "Do you want to proceed?"
            Else
                'italiano
                MyTitle = MyProgName & ": Attenzione! Inserire una fase?"
                MyMSG = "Quest'azione inserirà una nuova fase fra la fase:" &
                        Project3D.DesignSections(nDesignSection).Stages(Math.Max(CurrentStage - 1, 0)).Name &
                        " e " & Project3D.DesignSections(nDesignSection).Stages(CurrentStage).Name &
                        "Vuoi proseguire?"
            End If
            msgAns = MsgBox(MyMSG, MsgBoxStyle.YesNoCancel, MyTitle)
        Else
            If LangNumber <> 1 Then
                'english
                MyMSG = "This action will insert a new stage before stage: " &
                        Project3D.DesignSections(nDesignSection).Stages(CurrentStage).Name & vbCrLf
                MyMSG = MyMSG & "Do you want to proceed?"
            Else
                'italiano
                MyTitle = MyProgName & ": Attenzione! Inserire una fase?"
                MyMSG = "Quest'azione inserirà una nuova fase prima della fase:" &
                        Project3D.DesignSections(nDesignSection).Stages(CurrentStage).Name &
                        vbCrLf & "Vuoi proseguire?"
            End If
            msgAns = MsgBox(MyMSG, MsgBoxStyle.YesNoCancel, MyTitle)
        End If

        ' vbYes has the same value as MsgBoxResult.Yes, so the answer of the YesNoCancel box
        ' compares directly. No and Cancel skip the insertion.
        If msgAns = vbYes Then
            Dim myDSparent As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            InsertStageDS(Project3D.DesignSections, myDSparent, Project3D.DesignSections(nDesignSection).StageCur)
            Me.Invalidate()
        End If
        ' The views are refreshed even when the user declines.
        refreshViews()
        Invalidate()
        UserIsDeletingStagesNow = False
    End Sub

    ''' <summary>
    ''' Copy only remembers the stage index. Nothing is read from the stage until Paste, so the
    ''' pasted content is whatever that index holds at paste time.
    ''' </summary>
    Private Sub BTN_Stage_Copy_Click(sender As Object, e As EventArgs) Handles BTN_Stage_Copy.Click
        CopyStage = Project3D.DesignSections(nDesignSection).StageCur
    End Sub

    ''' <summary>
    ''' Pastes the remembered stage onto the current stage of the parent section, then passes the
    ''' change to the linked sections.
    ''' </summary>
    Private Sub BTN_Stage_Paste_Click(sender As Object, e As EventArgs) Handles BTN_Stage_Paste.Click
        Dim MyStage As Integer = Project3D.DesignSections(nDesignSection).Stages.Count - 1
        ' An index past the last stage, for example after stages were deleted since the copy,
        ' returns silently before any prompt.
        If CopyStage > Project3D.DesignSections(nDesignSection).Stages.Count - 1 Then
            Exit Sub
        End If
        Dim MsgAns As Integer
        Dim MyMsg As String
        Dim MyTitle As String
        If LangNumber <> 1 Then
            'ENGLISH
            MyTitle = MyProgName & " Warning: Paste stage"
            MyMsg = "This action will paste Stage: " & CopyStage & " to Stage: " & Project3D.DesignSections(nDesignSection).StageCur & vbCrLf
            MyMsg = MyMsg & "Do you want to proceed?"
        Else
            MyTitle = MyProgName & ": Attenzione! Incollare una fase?"
            MyMsg = "Quest'azione incollerà la fase " & CopyStage & " alla fase " & Project3D.DesignSections(nDesignSection).StageCur & vbCrLf & "Vuoi proseguire?"
        End If

        MsgAns = MsgBox(MyMsg, MsgBoxStyle.YesNoCancel, MyTitle)
        If MsgAns = vbYes Then
            ' A negative index, or a copy onto the same stage, is rejected only after the user has
            ' confirmed, so nothing happens despite the Yes.
            If CopyStage < 0 Then Exit Sub
            If CopyStage = Project3D.DesignSections(nDesignSection).StageCur Then Exit Sub
            If CopyStage > MyStage Then Exit Sub
            Dim myDsPArent As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            ' The parent section pastes between two of its own stage indices and is also passed as
            ' the source section.
            Project3D.DesignSections(myDsPArent).PasteStage(CopyStage, Project3D.DesignSections(nDesignSection).StageCur,
                                                            Project3D.DesignSections(myDsPArent))
            ' The linked sections are reexamined only on the Yes path, because only then does the
            ' parent change.
            ExamineAllLinks(myDsPArent, Project3D.DesignSections)
            refreshViews()
        End If
    End Sub

#End Region

#Region "Surface"

    ''' <summary>
    ''' Applies the surface elevation to the current stage of the parent section. It compares the
    ''' new value with the Y of the last SurfaceL point and exits when they match. A level surface
    ''' is reset as a whole through SetLevelSurface for the single stage MyStage..MyStage, while an
    ''' uneven one gets only its last point moved. Loads and water, stages and the tree are then
    ''' rechecked, each in its own Try so one failure does not skip the others.
    ''' </summary>
    Private Sub RTXT_SURFACE_L_Validated(sender As Object, e As EventArgs) _
        Handles RTXT_SurfaceEL_EL.Validated
        Dim RTXTvalidate As Double
        ' Without this guard, filling the control from code would raise ValueChanged and write the
        ' shown value back into the project.
        If MyTabsAreUpdatingNow Then Exit Sub
        Dim DS_Number As Integer
        Dim MyStage As Integer
        Try


            DS_Number = nDesignSection
            DS_Number = GetMyDSparent(Project3D.DesignSections, DS_Number)

            MyStage = Project3D.DesignSections(nDesignSection).StageCur
            ' The last point of SurfaceL (upper bound) is the one this box shows and edits.
            Dim PointNumber As Integer =
                    Project3D.DesignSections(DS_Number).Stages(MyStage).SurfaceL.GetUpperBound(0)
            RTXTvalidate = Convert.ToDouble(RTXT_SurfaceEL_EL.Value)
            RTXTvalidate = sender.text
            Dim temp As Double = Project3D.DesignSections(DS_Number).Stages(MyStage).SurfaceL(PointNumber).Y
            ' Exit Sub leaves the whole handler, so an unchanged value also skips the water
            ' refresh, ExamineAllLinks and the redraw. This also stops the repeated calls from
            ' ValueChanged, Enter and Validated from redoing the work.
            If RTXTvalidate = temp Then Exit Sub

            ' CheckSurfaceIsLevel decides whether the whole surface is moved or only its last
            ' point.
            If CheckSurfaceIsLevel(Project3D.DesignSections(DS_Number).Stages(MyStage).SurfaceL) Then
                Project3D.DesignSections(DS_Number).SetLevelSurface(RTXTvalidate, 0, MyStage, MyStage)
            Else
                Project3D.DesignSections(DS_Number).Stages(MyStage).SurfaceL(PointNumber).Y = RTXTvalidate
            End If
            Try
                Recheck_LoadsWaterAndOthers(Project3D.DesignSections(DS_Number), 0, Project3D)
            Catch ex As Exception
            End Try
            Try
                Recheck_Stages(Project3D.DesignSections(DS_Number).ProjectInfo, Project3D.DesignSections(DS_Number), Project3D)
            Catch ex As Exception
            End Try
            Try
                Update_GenTreeStageAssumptions(DS_Number, MyStage, Project3D.DesignSections, TREE_ALL)
            Catch ex As Exception
            End Try

        Catch ex As Exception
        End Try

        ' The water box is refilled from the stored Water.Z of the edited stage after the rechecks
        ' have run.
        Try
            If Project3D.DesignSections(DS_Number).UseRightWall <> True Then
                RTXT_Water_Left.Text = Project3D.DesignSections(DS_Number).Stages(MyStage).Water.Z
            Else
                RTXT_Water_Left.Text = Project3D.DesignSections(DS_Number).Stages(MyStage).Water.Z
            End If
        Catch ex As Exception
        End Try
        ExamineAllLinks(DS_Number, Project3D.DesignSections)
        refreshViews()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Enter (key value 13) runs the validation at once instead of waiting for focus to leave the
    ''' box.
    ''' </summary>
    Private Sub RTXT_Surface_L_KeyPressed(sender As Object, e As KeyEventArgs) _
        Handles RTXT_SurfaceEL_EL.KeyDown
        Try
            Dim myKey As String
            myKey = e.KeyValue.ToString
            If myKey = "13" Then
                RTXT_SURFACE_L_Validated(sender, Nothing)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Every value change also validates. The equality check in the validator keeps repeated calls
    ''' from rewriting the same value.
    ''' </summary>
    Private Sub RTXT_SurfaceEL_EL_ValueChanged(sender As Object, e As EventArgs) Handles RTXT_SurfaceEL_EL.ValueChanged
        RTXT_SURFACE_L_Validated(sender, e)
    End Sub

#End Region

#Region "Water Properties"

    ''' <summary>
    ''' Writes the groundwater level to the current stage of the parent section, setting Water.Zexc
    ''' equal to Water.Z. If CheckLinkedDS_Limitations reports a linked section, that section's same
    ''' stage gets the same pair.
    ''' </summary>
    Private Sub RTXT_gwt_L_Validated(sender As Object, e As EventArgs) _
        Handles RTXT_Water_Left.Validated
        Dim DS_Number As Integer
        Dim LinkFound As Boolean
        If MyTabsAreUpdatingNow Then Exit Sub
        Try
            DS_Number = nDesignSection
            DS_Number = GetMyDSparent(Project3D.DesignSections, DS_Number)
            Dim MyStage As Integer = Project3D.DesignSections(nDesignSection).StageCur
            Project3D.DesignSections(DS_Number).Stages(MyStage).Water.Z = Convert.ToDouble(RTXT_Water_Left.Value)
            Project3D.DesignSections(DS_Number).Stages(MyStage).Water.Zexc = Project3D.DesignSections(DS_Number).Stages(MyStage).Water.Z

            Dim DsIDX As Integer = CheckLinkedDS_Limitations(Project3D.DesignSections, DS_Number, MyStage, 0, LinkFound,
                                                            "RTXT_Water_Left.LostFocus", True, False)
            ' LinkFound starts False. The linked section DsIDX is written only when the flag is
            ' True after the call.
            If LinkFound Then
                Project3D.DesignSections(DsIDX).Stages(MyStage).Water.Z = Convert.ToDouble(RTXT_Water_Left.Value)
                Project3D.DesignSections(DsIDX).Stages(MyStage).Water.Zexc = Project3D.DesignSections(DsIDX).Stages(MyStage).Water.Z
            End If
            Update_GenTreeStageAssumptions(DS_Number, MyStage, Project3D.DesignSections, TREE_ALL)
        Catch ex As Exception
        End Try
        ExamineAllLinks(DS_Number, Project3D.DesignSections)
        refreshViews()
        Invalidate()
    End Sub

    Private Sub RTXT_gwt_L_KeyPressed(sender As Object, e As KeyEventArgs) _
        Handles RTXT_Water_Left.KeyDown
        Try

            Dim myKey As String
            myKey = e.KeyValue.ToString
            If myKey = "13" Then
                ' Enter clears MyTabsAreUpdatingNow first, so an explicit Enter from the user is
                ' never blocked by the guard in the validator.
                MyTabsAreUpdatingNow = False
                RTXT_gwt_L_Validated(sender, Nothing)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RTXT_Water_Left_ValueChanged(sender As Object, e As EventArgs) _
        Handles RTXT_Water_Left.ValueChanged
        RTXT_gwt_L_Validated(sender, e)
    End Sub

#End Region

#Region "Clays"

    ''' <summary>
    ''' How clays behave in the current stage, or in all stages of the section when the user
    ''' agrees: drained (UndrainedAnalysis 0), undrained (1) or as each soil is set (2).
    ''' </summary>
    Private Sub RBTM_Drained_Click(sender As Object, e As EventArgs) Handles RBTM_Drained_Drained.Click, RBTM_Drained_Undrained.Click, RBTM_Drained_SelectUndrained.Click
        Dim n As Integer = If(sender Is RBTM_Drained_Drained, 0, If(sender Is RBTM_Drained_Undrained, 1, 2))
        ' No Unchanged predicate is passed, so choosing the mode the stage already has still goes
        ' through ApplyToAllStages and the rewrite.
        SetStageSettings(Sub(S) S.UndrainedAnalysis = n)
    End Sub

#End Region

#Region "Helical Settings Wall FS"

    ''' <summary>
    ''' Runs on LostFocus. It reads the bearing safety factor, raises it to at least 1 (0.8 becomes
    ''' 1, 1.5 stays 1.5) and writes it to the chosen stage range of the parent section. It then
    ''' shows the stored value back in the box. If the text cannot be read, the outer Catch restores
    ''' the stage's stored factor, or 1 if even that fails.
    ''' </summary>
    Private Sub TXT_FS_Bearing_Validated(sender As Object, e As EventArgs) _
        Handles TXT_FS_Bearing.LostFocus
        Dim MyID As Integer
        Dim MyBear As Double
        Dim MyStage As Integer
        Dim MiNStage As Integer
        Dim mAxstage As Integer
        Dim ThisStage As Integer
        Try
            MyID = nDesignSection
            MyID = GetMyDSparent(Project3D.DesignSections, MyID)
            ThisStage = Project3D.DesignSections(nDesignSection).StageCur
            MiNStage = Math.Max(0, 0)
            Dim msg As String
            ' Converting text such as "abc" to Double throws, which jumps to the outer Catch that
            ' restores the box.
            MyBear = TXT_FS_Bearing.Text
            MyBear = Math.Max(MyBear, 1)
            Dim lp_s As String
            Dim msgans As Integer
            If LangNumber = 1 Then
                lp_s = "Avviso"
                msg = "Si raccomanda di applicare quest'impostazione a tutte le fasi." & vbCrLf
                msg = msg & "Si desidera applicare la modifica a tutte le fasi?"
            Else
                lp_s = "Warning"
                msg = "It is recommended to apply this setting for all stages." & vbCrLf
                msg = msg & "Would you like to apply this setting for all stages?"
            End If
            ' A section reporting zero stages skips the prompt and is treated as Yes.
            If Project3D.DesignSections(nDesignSection).GetNumberOfStages = 0 Then
                msgans = vbYes
            Else
                msgans = MsgBox(msg, MsgBoxStyle.YesNo, lp_s)
            End If


            ' The range is rebuilt here: the current stage alone, or 0 to the last index of the
            ' parent's stages on Yes.
            MiNStage = Project3D.DesignSections(nDesignSection).StageCur
            mAxstage = MiNStage
            If msgans = vbYes Then
                MiNStage = 0
                mAxstage = Project3D.DesignSections(MyID).Stages.Count - 1
            End If

            Try
                For MyStage = MiNStage To mAxstage
                    Project3D.DesignSections(MyID).Stages(MyStage).HelicalSettings.FS_HelicalBearing = MyBear
                Next
            Catch ex As Exception
            End Try
            TXT_FS_Bearing.Text = MyBear
        Catch ex As Exception
            Try
                TXT_FS_Bearing.Text = Project3D.DesignSections(MyID).Stages(ThisStage).HelicalSettings.FS_HelicalBearing
            Catch ex2 As Exception
                TXT_FS_Bearing.Text = 1
            End Try
        End Try

        ' The links are reexamined and the views redrawn on both the success path and the restore
        ' path.
        ExamineAllLinks(MyID, Project3D.DesignSections)
        refreshViews()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Enter runs the same validation as losing focus.
    ''' </summary>
    Private Sub RTXT_WallFSBearing_KeyPressed(sender As Object, e As KeyEventArgs) _
        Handles TXT_FS_Bearing.KeyDown
        Try

            Dim myKey As String
            myKey = e.KeyValue.ToString
            If myKey = "13" Then
                TXT_FS_Bearing_Validated(sender, Nothing)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Handles the shaft safety factor with the same flow as the bearing factor: clamp to at least
    ''' 1, optional all-stages prompt unless no stages are reported, write FS_HelicalShaft, show the
    ''' value back, or restore the stored value or 1 when the text cannot be read.
    ''' </summary>
    Private Sub TXT_FS_SHAFT_Validated(sender As Object, e As EventArgs) _
        Handles TXT_FS_Shaft.LostFocus
        Dim MyID As Integer
        Dim MyShaft As Double
        Dim MyStage As Integer
        Dim MinSTage As Integer
        Dim MaxStage As Integer
        Dim ThisStage As Integer
        Try
            MyID = nDesignSection
            MyID = GetMyDSparent(Project3D.DesignSections, MyID)
            ThisStage = Project3D.DesignSections(nDesignSection).StageCur
            MinSTage = Math.Max(0, 0)
            Dim msg As String
            MyShaft = TXT_FS_Shaft.Text
            MyShaft = Math.Max(MyShaft, 1)
            Dim lp_s As String
            Dim msgans As Integer
            If LangNumber = 1 Then
                lp_s = "Avviso"
                msg = "Si raccomanda di applicare quest'impostazione a tutte le fasi." & vbCrLf
                msg = msg & "Si desidera applicare la modifica a tutte le fasi?"
            Else
                lp_s = "Warning"
                msg = "It is recommended to apply this setting for all stages." & vbCrLf
                msg = msg & "Would you like to apply this setting for all stages?"
            End If
            If Project3D.DesignSections(nDesignSection).GetNumberOfStages = 0 Then
                msgans = vbYes
            Else
                msgans = MsgBox(msg, MsgBoxStyle.YesNo, lp_s)
            End If


            MinSTage = Project3D.DesignSections(nDesignSection).StageCur
            MaxStage = MinSTage
            If msgans = vbYes Then
                MinSTage = 0
                MaxStage = Project3D.DesignSections(MyID).Stages.Count - 1
            End If

            Try
                For MyStage = MinSTage To MaxStage
                    Project3D.DesignSections(MyID).Stages(MyStage).HelicalSettings.FS_HelicalShaft = MyShaft
                Next
            Catch ex As Exception
            End Try
            TXT_FS_Shaft.Text = MyShaft
        Catch ex As Exception
            Try
                TXT_FS_Shaft.Text = Project3D.DesignSections(MyID).Stages(ThisStage).HelicalSettings.FS_HelicalShaft
            Catch ex2 As Exception
                TXT_FS_Shaft.Text = 1
            End Try
        End Try
        ExamineAllLinks(MyID, Project3D.DesignSections)
        refreshViews()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Enter runs the shaft validation at once.
    ''' </summary>
    Private Sub RTXT_FS_SHAFT_KeyPressed(sender As Object, e As KeyEventArgs) _
        Handles TXT_FS_Shaft.KeyDown
        Try
            Dim myKey As String
            myKey = e.KeyValue.ToString
            If myKey = "13" Then
                TXT_FS_SHAFT_Validated(sender, Nothing)
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Opens the layer editor for the current section's boring, then rebuilds the tree and the
    ''' boring list and selects the section's boring in the list. Each step sits in its own Try, so
    ''' a failure in one still lets the rest run.
    ''' </summary>
    Private Sub btnBorings_Click(sender As Object, e As EventArgs) Handles RBTN_EditBoring2.Click
        Dim myFOrm As New LayerData(Project3D.DesignSections(nDesignSection).BoringIndex, nDesignSection, True, True)
        Dim NumberOfBoring As Integer
        Try
            myFOrm.Dispose()
        Catch ex As Exception

        End Try
        Try
            Update_TreeALL(TREE_ALL, False, 1, True)
        Catch ex As Exception
        End Try
        Try
            ' The list index is BoringIndex - 1. For example, BoringIndex 3 selects list item 2 of
            ' the zero-based list.
            NumberOfBoring = Project3D.DesignSections(nDesignSection).BoringIndex - 1
            Update_BoringListElegant(ListBoringDS, Project3D.Borings)
            ListBoringDS.SelectedIndex = NumberOfBoring
        Catch ex As Exception
        End Try
        Invalidate()
    End Sub

    ''' <summary>
    ''' This only enables or disables the wall safety factor box. The stages are written in the
    ''' Click handler, so a change made from code stores nothing.
    ''' </summary>
    Private Sub CHK_Use_WallFS_CheckedChanged(sender As Object, e As EventArgs) _
        Handles CHK_Use_WallFS.CheckedChanged
        Try
            RTXT_Wall_STR_FS.Enabled = CHK_Use_WallFS.Checked
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' On Click, copies the check state to UseWallFS on the current stage or, on Yes, on all stages
    ''' of the parent section. Unlike the safety factor boxes, it always prompts, with no zero-stage
    ''' shortcut.
    ''' </summary>
    Private Sub CHK_Use_WallFS_Validated(sender As Object, e As EventArgs) _
        Handles CHK_Use_WallFS.Click
        Dim MyID As Integer
        Dim MyStage As Integer
        Dim MinSTage As Integer
        Dim MaxStage As Integer
        Try
            MyID = nDesignSection
            MyID = GetMyDSparent(Project3D.DesignSections, MyID)
            Dim MyCurStage = Project3D.DesignSections(nDesignSection).StageCur
            Dim msg As String
            Dim lp_s As String
            Dim msgans As Integer
            If LangNumber = 1 Then
                lp_s = MyProgName & ": Avviso"
                msg = "Si raccomanda di applicare quest'impostazione a tutte le fasi." & vbCrLf
                msg = msg & "Si desidera applicare la modifica a tutte le fasi?"
            Else
                lp_s = MyProgName & ": Warning"
                msg = "It is recommended to apply this setting for all stages." & vbCrLf
                msg = msg & "Would you like to apply this setting for all stages?"
            End If
            msgans = MsgBox(msg, MsgBoxStyle.YesNo, lp_s)

            MinSTage = Project3D.DesignSections(nDesignSection).StageCur
            MaxStage = MinSTage
            If msgans = vbYes Then
                MinSTage = 0
                MaxStage = Project3D.DesignSections(MyID).Stages.Count - 1
            End If

            Try
                For MyStage = MinSTage To MaxStage
                    Project3D.DesignSections(MyID).Stages(MyStage).UseWallFS = CHK_Use_WallFS.Checked
                Next
            Catch ex As Exception
            End Try

        Catch ex As Exception
        End Try
        ExamineAllLinks(MyID, Project3D.DesignSections)
        refreshViews()
        Invalidate()
    End Sub

#End Region

#Region "Design tab: load combinations, corrosion, risk, timber"

    ''' <summary>
    ''' SetStageSettings for a setting of the stages' analysis settings (HelicalSettings).
    ''' </summary>
    Private Sub SetDesignStageSettings(ByVal SetIt As Action(Of Helical_Analysis_Settings), Optional ByVal Unchanged As Func(Of Helical_Analysis_Settings, Boolean) = Nothing)
        ' Adapts a predicate on the analysis settings to one on the whole stage. When no predicate
        ' is given, it stays Nothing, so SetStageSettings performs no unchanged check.
        Dim StageUnchanged As Func(Of MOD_StageClass.Stage, Boolean) = Nothing
        If Unchanged IsNot Nothing Then StageUnchanged = Function(S) Unchanged(S.HelicalSettings)
        SetStageSettings(Sub(S) SetIt(S.HelicalSettings), StageUnchanged)
    End Sub

    ''' <summary>
    ''' Sets a stage setting of the current section's parent on the current stage, or on all its
    ''' stages when the user agrees (ApplyToAllStages), then resets the linked sections and redraws.
    ''' A value the current stage already has (Unchanged) changes nothing, nor does any control change
    ''' while the tabs are filled or before a project is open.
    ''' </summary>
    Private Sub SetStageSettings(ByVal SetIt As Action(Of MOD_StageClass.Stage), Optional ByVal Unchanged As Func(Of MOD_StageClass.Stage, Boolean) = Nothing)
        If MyTabsAreUpdatingNow Then Exit Sub
        Try
            Dim nParent As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            Dim nStage As Integer = Project3D.DesignSections(nDesignSection).StageCur
            ' The unchanged check runs before ApplyToAllStages, so picking a value the current
            ' stage already holds returns without a prompt. For example, reselecting risk method 2
            ' when the stage holds 2 does nothing.
            If Unchanged IsNot Nothing AndAlso Unchanged(Project3D.DesignSections(nParent).Stages(nStage)) Then Exit Sub
            Dim nStageF As Integer = nStage
            ' On agreement, the range widens from the current stage alone to 0 through Count - 1
            ' of the parent's stages.
            If ApplyToAllStages(Project3D.DesignSections(nParent)) Then
                nStage = 0
                nStageF = Project3D.DesignSections(nParent).Stages.Count - 1
            End If
            For I As Integer = nStage To nStageF
                SetIt(Project3D.DesignSections(nParent).Stages(I))
            Next
            ' The links are reexamined and the views redrawn only after every stage in the range
            ' has been set. An exception skips both.
            ExamineAllLinks(nParent, Project3D.DesignSections)
            refreshViews()
            Invalidate()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RBTM_SCODE_None_Click(sender As Object, e As EventArgs) Handles RBTM_SCODE_None.Click
        ' No code on any stage of the current section: its own safety factors apply.
        AnalisysCodeSelection(0, 0, 6, False, False, nDesignSection)
        ResetCalculatedDesignSection(Project3D.DesignSections(nDesignSection), False)
        refreshViews()
    End Sub

    Private Sub BTN_SelectSoilCode_Click(sender As Object, e As EventArgs) Handles BTN_SelectSoilCode.Click
        ' The dialog applies the chosen code and case to the stages of the current section on OK.
        Dim F As New FRM_Select_SoilCode(Project3D.DesignSections(nDesignSection).StageCur, nDesignSection)
        ' GetVals reports whether the dialog ended with OK, so the views are redrawn only then.
        If F.GetVals Then refreshViews()
    End Sub

    ''' <summary>
    ''' Edits the user combination of the current section; on OK the section's stages use it
    ''' (multiple-code mode with that user code).
    ''' </summary>
    Private Sub RBTN_SCODES_EDIT_ButtonClick(sender As Object, e As EventArgs) Handles RBTN_SCODES_EDIT.ButtonClick
        Dim DS As DesignSection = Project3D.DesignSections(nDesignSection)
        ' iU selects the entry of UserSoilCodes that belongs to this section. The dialog edits
        ' that entry, and Cancel returns before the section is touched.
        Dim iU As Integer = DS.Return_UserCodeIndex()
        Dim F As New FRM_UserLoadComb(UserSoilCodes(iU))
        If Not F.GetVals Then Exit Sub
        AnalisysCodeSelection(0, 0, 6, False, True, DS)
        DS.ResetMultCodeUseAllStagesAndWalls(iU)
        ResetCalculatedDesignSection(DS, False)
        refreshViews()
    End Sub

    ''' <summary>
    ''' One design section linked to the current one for each case of the code in the item's Tag
    ''' (MOD_SoilCodes.SoilCodes index).
    ''' </summary>
    Private Sub BTN_SCODES_GEN_Click(sender As Object, e As EventArgs) Handles BTN_SCODES_GEN_AASHTO_9th.Click, BTN_SCODES_GEN_AASHTO_8th.Click, BTN_SCODES_GEN_AASHTO2012.Click, BTN_SCODES_GEN_AASHTO2010.Click, BTN_CAN_2018.Click, BTN_CAN_2018_CRANES.Click, BTN_SCODES_GEN_EUR07.Click, BTN_SCODES_GEN_DM08.Click, BTN_SCODES_GEN_DIN.Click, BTN_SCODES_GEN_GR.Click, BTN_SCODES_GEN_XP94.Click, BTN_SCODES_GEN_ASCE722_ASD.Click, BTN_SCODES_GEN_ASCE722_LRFD.Click, BTN_SCODES_GEN_ASNZ1002.Click, BTN_ASNZS_1170_NoARR.Click, BTN_SCODES_CALTRANS_2019_FULL.Click, BTN_SCODES_CALTRANS_2019_ABUTMENTS.Click
        Dim nDS As Integer = nDesignSection
        Dim n As Integer = Project3D.DesignSections.GetUpperBound(0)
        ' The code index comes from the clicked button's Tag.
        GenerateAllSoilCodeCases(Project3D.DesignSections, nDS, CInt(sender.Tag))
        ' If the array of sections did not grow, no case was generated, and the list and tree are
        ' left as they are.
        If Project3D.DesignSections.GetUpperBound(0) = n Then Exit Sub
        Update_DesignSectionElegant(LST_Sections, Project3D.DesignSections)
        Update_TreeALL(TREE_ALL, False, 0, True)
        refreshViews()
    End Sub

    Private Sub CBX_RiskMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_RiskMethod.SelectedIndexChanged
        ' SelectedIndex is -1 when nothing is selected, and that state writes nothing.
        Dim n As Integer = CBX_RiskMethod.SelectedIndex
        If n < 0 Then Exit Sub
        ' The safety factor boxes are used only without a risk method (as UpdateForRiskSettings shows).
        TXT_FS_Bearing.Visible = (n = 0)
        TXT_FS_Shaft.Visible = (n = 0)
        ' The predicate skips the write and the prompt when the current stage already uses this
        ' method.
        SetDesignStageSettings(Sub(H) H.RiskSettings.RiskMethod = n, Function(H) H.RiskSettings.RiskMethod = n)
    End Sub

    Private Sub BTN_RiskSettings_Click(sender As Object, e As EventArgs) Handles BTN_RiskSettings.Click
        Dim nParent As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        ' The dialog edits the parent section starting from the current stage index. The linked
        ' sections are reexamined only when it ends with OK.
        Dim F As New FRM_RiskSettings(Project3D.DesignSections(nParent), Project3D.DesignSections(nDesignSection).StageCur)
        If Not F.GetVals Then Exit Sub
        ExamineAllLinks(nParent, Project3D.DesignSections)
        refreshViews()
    End Sub

    Private Sub CHK_ExamineCorrosion_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ExamineCorrosion.CheckedChanged
        ' This only shows or hides the design-time panel. The setting is stored by the Click
        ' handler.
        PAN_DesignTime.Visible = CHK_ExamineCorrosion.Checked
    End Sub

    Private Sub CHK_ExamineCorrosion_Click(sender As Object, e As EventArgs) Handles CHK_ExamineCorrosion.Click
        ' Checked is read in Click and written to ExamineDesignLife on the chosen stage range.
        Dim b As Boolean = CHK_ExamineCorrosion.Checked
        SetDesignStageSettings(Sub(H) H.ExamineDesignLife = b)
    End Sub

    Private Sub TXT_DesignTime_Validated(sender As Object, e As EventArgs) Handles TXT_DesignTime.LostFocus
        Try
            ' CDbl throws InvalidCastException on non-numeric text. For example, "ten" leaves the
            ' stages alone, and the box shows the stored TimeDesign of the current stage again.
            Dim t As Double = CDbl(TXT_DesignTime.Text)
            SetDesignStageSettings(Sub(H) H.TimeDesign = t, Function(H) H.TimeDesign = t)
        Catch ex As InvalidCastException
            ' Not a number: the stored design time is shown again.
            TXT_DesignTime.Text = Project3D.DesignSections(GetMyDSparent(Project3D.DesignSections, nDesignSection)).Stages(Project3D.DesignSections(nDesignSection).StageCur).HelicalSettings.TimeDesign
        End Try
    End Sub

    Private Sub TXT_DesignTime_KeyPressed(sender As Object, e As KeyEventArgs) Handles TXT_DesignTime.KeyDown
        ' Enter stores the design time at once.
        If e.KeyCode = Keys.Enter Then TXT_DesignTime_Validated(sender, Nothing)
    End Sub

    Private Sub CBX_CORMETHOD_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_CORMETHOD.SelectedIndexChanged
        Dim n As Integer = CBX_CORMETHOD.SelectedIndex
        If n < 0 Then Exit Sub
        ' The exposure class is used by approach 2 (AS 2159) only.
        SPLT_EXPOSURE.Visible = (n = 2)
        ' Reselecting the approach the current stage already uses writes nothing.
        SetDesignStageSettings(Sub(H) H.CorrosionApproach = n, Function(H) H.CorrosionApproach = n)
    End Sub

    Private Sub TOG_EXPOSURE_Click(sender As Object, e As EventArgs) Handles TOG_EXPOSURE_NON.Click, TOG_EXPOSURE_MILD.Click, TOG_EXPOSURE_MODERATE.Click, TOG_EXPOSURE_SEVERE.Click
        ' Each toggle's Tag holds its exposure class.
        Dim n As Integer = CInt(sender.Tag)
        ' The toggle buttons are updated before the setting is stored. No predicate is passed, so
        ' clicking the active class still goes through the stage prompt.
        UpdateEXPbutton(n)
        SetDesignStageSettings(Sub(H) H.ExposureClassification = n)
    End Sub

    Private Sub TOG_Timber_WetFactor_Click(sender As Object, e As EventArgs) Handles TOG_Timber_WetFactor.Click
        ' The Pressed state read here is the state after the click and is stored as
        ' TimberPilesUseCMI.
        Dim b As Boolean = TOG_Timber_WetFactor.Pressed
        SetDesignStageSettings(Sub(H) H.TimberPilesUseCMI = b)
    End Sub

#End Region

End Class
