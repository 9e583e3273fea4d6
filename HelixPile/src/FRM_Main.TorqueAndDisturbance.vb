' Event handlers on the main form that edit helical pile analysis settings (installation torque,
' soil disturbance, bearing and uplift options), reorder or add design sections, and switch result
' layers on and off. Many setting handlers find the current section's parent with GetMyDSparent.
' They write into the HelicalSettings of the parent's stage at the current section's StageCur
' index, or of every stage when ApplyToAllStages returns True, then call ExamineAllLinks and
' refreshViews. Other handlers pass a lambda over HelicalSettings to SetDesignStageSettings
' instead. Dialog buttons build a form for the current section and reset or recalculate sections
' only when its GetVals or GetValues returns True.
Imports DeepExLinkCsharp
Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on Validated, on Enter and on every ValueChanged. The depth step is written to the
    ''' parent's stage 0 and then copied from there to each of its stages, so all stages of the
    ''' parent end up with one DeltaDepth.
    ''' </summary>
    Private Sub TXT_DepthStep_Validated(sender As Object, e As System.EventArgs) Handles TXT_DepthStep.Validated
        Dim nParent As Integer
        Dim nStage As Integer
        Dim Val As Boolean
        Dim x As Double
        Dim I As Integer
        ' While MyTabsAreUpdatingNow is set the handler does nothing, so control values set during
        ' that time write no settings.
        If MyTabsAreUpdatingNow Then Exit Sub
        Try


            nParent = nDesignSection
            nParent = GetMyDSparent(Project3D.DesignSections, nParent)
            nStage = Project3D.DesignSections(nDesignSection).StageCur
            With Project3D.DesignSections(nParent)
                .Stages(0).HelicalSettings.DeltaDepth = TXT_DepthStep.Value
                ' Stage 0 is the source for the copy, so it must be written first; for a section
                ' with 3 stages, stages 0, 1 and 2 all get the new value.
                For I = 0 To (Project3D.DesignSections(nParent).Stages.Count - 1)
                    Project3D.DesignSections(nParent).Stages(I).HelicalSettings.DeltaDepth = Project3D.DesignSections(nParent).Stages(0).HelicalSettings.DeltaDepth
                Next
                I = nDesignSection
                I = CheckLinkedDS_Limitations(Project3D.DesignSections, nParent, nStage, 0, Val, "TXT_DepthStep.LostFocus", True, False)
                If Val Then

                    Project3D.DesignSections(I).Stages(0).HelicalSettings.DeltaDepth = TXT_DepthStep.Value
                    For J = 0 To (Project3D.DesignSections(nParent).Stages.Count - 1)
                        Project3D.DesignSections(I).Stages(J).HelicalSettings.DeltaDepth = Project3D.DesignSections(I).Stages(0).HelicalSettings.DeltaDepth
                    Next
                End If
                ' The tree's stage assumptions are refreshed for the parent and the current stage
                ' index before the With block ends.
                Update_GenTreeStageAssumptions(nParent, nStage, Project3D.DesignSections, TREE_ALL)
            End With

        Catch ex As Exception

        End Try
        ' This sits outside the Try, so links are re-examined and views redrawn even when an
        ' exception above was swallowed.
        ExamineAllLinks(nParent, Project3D.DesignSections)
        refreshViews()
        Invalidate()
    End Sub
    Private Sub TXT_DepthStep_KeyPressed(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TXT_DepthStep.KeyDown
        Try
            ' A KeyValue of 13 is the Enter key, so Enter applies the value at once. Nothing is
            ' passed as the event args, which the validation handler never reads.
            If e.KeyValue.ToString = "13" Then TXT_DepthStep_Validated(sender, Nothing)

        Catch ex As Exception
        End Try
    End Sub
    Private Sub TXT_DepthStep_ValueChanged(sender As Object, e As EventArgs) Handles TXT_DepthStep.ValueChanged
        ' Every value change is pushed through the full validation path, not only when the box
        ' loses focus.
        TXT_DepthStep_Validated(sender, e)
    End Sub
    Private Sub BTN_PY_Table_Click(sender As Object, e As System.EventArgs) Handles BTN_PY_Table.Click
        ' Any error raised while building the form is ignored.
        On Error Resume Next
        ' The table form is given the current section index and that section's current stage.
        Dim F2 As New FRM_PY_Tables(nDesignSection, Project3D.DesignSections(nDesignSection).StageCur)
    End Sub

    Private Sub BTN_PY_SoilSprings_Click(sender As Object, e As EventArgs) Handles BTN_PY_SoilSprings.Click
        Try
            Dim F2 As New FRM_AxialSpringResults(nDesignSection, Project3D.DesignSections(nDesignSection).StageCur)
        Catch ex As Exception
            ' Unlike the P-y table button, a failure here is reported with the full exception
            ' text.
            MsgBox(ex.ToString())
        End Try
    End Sub

    Private Sub buttonAddBlankDS_Click(sender As Object, e As EventArgs) Handles buttonAddBlankDS.Click
        Dim nParent As Integer
        ' With no section selected (nDesignSection below 0), the new section is added relative to
        ' section 0.
        nParent = Math.Max(nDesignSection, 0)
        addNewDesignSection(nParent)
        Try

            ' From here on nParent is the last index of DesignSections, so the rest of the handler
            ' edits the section just added.
            nParent = DesignSections.GetUpperBound(0)
            Dim I As Integer
            Dim NstagesMax As Integer = Project3D.DesignSections(nParent).Stages.Count - 1
            Project3D.DesignSections(nParent).Surcharges.Clear()
            If NstagesMax < 1 Then

            Else

                ' Stages are deleted from the highest index down to 1, so each deletion leaves the
                ' indices still to be deleted unchanged; with 4 stages, stages 3, 2 and 1 go and
                ' only stage 0 is kept.
                For I = NstagesMax To 1 Step -1
                    Project3D.DesignSections(nParent).DeleteStage(Project3D.DesignSections(nParent).Stages, I)
                Next
            End If
            ' With only stage 0 left, the current stage and the stage count are set back to match.
            Project3D.DesignSections(nParent).StageCur = 0
            Project3D.DesignSections(nParent).Nstages = 0
            AddNewViewForDS(nParent)

        Catch ex As Exception

        End Try
        ' The flag asks for the general tree to be rebuilt, so the new section appears there.
        UpdateGenTreeNow = True
        Invalidate()
    End Sub

    Private Sub btnMoveUp_Click(sender As Object, e As EventArgs) Handles btnMoveUp.Click
        ' An upper bound of 0 means only one design section exists, so there is nothing to swap
        ' with and the handler stops after the warning.
        If DesignSections.GetUpperBound(0) = 0 Then
            Dim MyTitle As String = "Warning: Operation not valid."
            MsgBox("You must have atleast one design section to complete this operation", Global.Microsoft.VisualBasic.MsgBoxStyle.OkOnly, MyTitle)
            Exit Sub
        End If
        Dim nSource As Integer = nDesignSection
        Dim nDestination As Integer
        Dim Mytit As String
        ' Section 0 is already first, so it cannot move up; for section 2 the destination is 1.
        If nSource > 0 Then
            nDestination = nSource - 1

            Mytit = "Warning: Move design section up?"
            If MsgBox("This action will move design section " & nSource & ": " & Project3D.DesignSections(nSource).Name & vbNewLine & "to position " & nDestination & vbNewLine & "Would you like to proceed?",
                             MsgBoxStyle.YesNo, Mytit) = MsgBoxResult.Yes Then
                ' The move only happens after a Yes in the confirmation box.
                MoveDesignSection(Project3D.DesignSections, nSource, nDestination)
                UpdateGenTreeNow = True
                Invalidate()
            End If
        End If
    End Sub

    Private Sub btnMoveDown_Click(sender As Object, e As EventArgs) Handles btnMoveDown.Click
        Dim NDS = DesignSections.GetUpperBound(0)
        If NDS = 0 Then
            Dim MyTitle As String = "Warning: Operation not valid."
            MsgBox("You must have atleast one design section to complete this operation", Global.Microsoft.VisualBasic.MsgBoxStyle.OkOnly, MyTitle)
            Exit Sub
        End If
        Dim nSource As Integer = nDesignSection
        Dim nDestination As Integer
        Dim Mytit As String
        ' The last section cannot move down: with upper bound 3, sections 0 to 2 move to 1 to 3,
        ' and section 3 is left where it is.
        If nSource >= 0 And nSource < NDS Then

            nDestination = nSource + 1

            Mytit = "Warning: Move design section down?"
            If MsgBox("This action will move design section " & nSource & ": " & Project3D.DesignSections(nSource).Name & vbNewLine & "to position " & nDestination & vbNewLine & "Would you like to proceed?",
                             MsgBoxStyle.YesNo, Mytit) = MsgBoxResult.Yes Then
                MoveDesignSection(Project3D.DesignSections, nSource, nDestination)
                UpdateGenTreeNow = True
                ' Unlike the move up handler, the views are also refreshed here before repainting.
                refreshViews()
                Invalidate()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Bound to Click, so the flag takes the button's Pressed state after the click; each result
    ''' toggle owns one index of DrawMyResults.
    ''' </summary>
    Private Sub TOG_CAP_STR_ALL_PressedChanged(sender As System.Object, e As System.EventArgs) Handles TOG_CAP_STR_ALL.Click
        DrawMyResults(37) = TOG_CAP_STR_ALL.Pressed
        refreshViews()

    End Sub

    Private Sub TOG_CAP_STR_ULT_Click(sender As Object, e As EventArgs) Handles TOG_CAP_STR_ULT.Click
        DrawMyResults(38) = TOG_CAP_STR_ULT.Pressed
        refreshViews()
    End Sub

    Private Sub TOG_AxialLoad_Click(sender As Object, e As EventArgs) Handles TOG_AxialLoad.Click
        ' Slot 26: the design axial pile load drawn on the capacity graph.
        DrawMyResults(26) = TOG_AxialLoad.Pressed
        refreshViews()
    End Sub

    Private Sub TOG_ShearStrength_Click(sender As Object, e As EventArgs) Handles TOG_ShearStrength.Click
        ' Slot 44: the side shear along the pile; slot 48 (below) the soil's Su or c beside it.
        DrawMyResults(44) = TOG_ShearStrength.Pressed
        refreshViews()
    End Sub

    Private Sub TOG_SuOrC_Click(sender As Object, e As EventArgs) Handles TOG_SuOrC.Click
        DrawMyResults(48) = TOG_SuOrC.Pressed
        refreshViews()
    End Sub

    Private Sub TOG_RES_Torque_Click(sender As Object, e As EventArgs) Handles TOG_RES_Torque.Click
        DrawMyResults(39) = TOG_RES_Torque.Pressed
        refreshViews()
    End Sub
    Private Sub TOG_RES_TorqueCap_Click(sender As Object, e As EventArgs) Handles TOG_RES_TorqueCAP.Click
        DrawMyResults(40) = TOG_RES_TorqueCAP.Pressed
        refreshViews()
    End Sub
    Private Sub TOG_SHOW_MCAP_PressedChanged(sender As Object, e As EventArgs) Handles TOG_ShowMcap.Click
        ' Show_CapacityM and Show_CapacityV are separate flags rather than DrawMyResults entries;
        ' each toggle sets its flag and then redraws.
        Show_CapacityM = TOG_ShowMcap.Pressed
        refreshViews()
    End Sub

    Private Sub TOG_SHOW_VCAP_PressedChanged(sender As Object, e As EventArgs) Handles TOG_ShowVcap.Click
        Show_CapacityV = TOG_ShowVcap.Pressed
        refreshViews()
    End Sub

    Private Sub RBTN_Wizard_Click(sender As Object, e As EventArgs) Handles RBTN_Wizard.Click
        ' The ribbon wizard runs without a units change and without the start-up pile type, and
        ' its return value is not used.
        Dim Val = False
        Dim val2 = False

        HandleWiz(Val, val2)

    End Sub
    ''' <summary>
    ''' Returns True only when the wizard asked for calculations and PerformAllCalcs was run. A
    ''' cancelled units dialog returns False before the wizard opens.
    ''' </summary>
    Private Function HandleWiz(ByRef OptChangeUnits As Boolean, ByRef OptUseStartUpPileType As Boolean) As Boolean
        Dim DidRunCalcs As Boolean

        If OptChangeUnits Then
            Dim i = GeneralInfo.UnitSystem
            ' The units dialog starts from the project's current unit system;
            ' HandleProjectInfoChange runs only after it returns True.
            Dim F1 = New FRM_UnitsChange(i)
            If Not F1.GetVals Then
                Return False
            End If
            HandleProjectInfoChange(False)
        End If

        Dim F = New FRM_HelicalWizard(OptUseStartUpPileType)

        ' Only an accepted wizard rebuilds the tabs, adds a view for the current section and
        ' reloads the tree and the section's GUI at its current stage. Errors in that reload are
        ' swallowed, and the views are refreshed anyway.
        If F.GetVals = True Then
            clearTabs()

            AddNewViewForDS(nDesignSection)
            Try
                Dim N = nDesignSection

                Update_TreeALL(TREE_ALL, False, 0, True)
                UpdateNewGUIdesignSection(Project3D.DesignSections(N), Project3D.DesignSections(N).Stages(Project3D.DesignSections(N).StageCur))
            Catch ex As Exception

            End Try
            refreshViews()


        End If

        ' PerformCalcs is checked on its own, not only when GetVals was True.
        If F.PerformCalcs = True Then
            DidRunCalcs = F.PerformCalcs
            PerformAllCalcs(False)
        End If


        Return DidRunCalcs
    End Function

    ''' <summary>
    ''' The split button and Button4 share this handler.
    ''' </summary>
    Private Sub SplitButton1_ButtonClick(sender As Object, e As EventArgs) Handles SPLT_TorqueProfiles.ButtonClick, Button4.Click
        ' The profiles form opens for the current section at stage 0; on True the profile combo is
        ' rebuilt from TorqueInstallationProfiles and ResetALLDesignSections runs before the
        ' redraw.
        If New FRM_TorqueProfiles(nDesignSection, 0).GetValues Then
            Update_TorqueProfileListElegant(CBX_TorqueProfile, TorqueInstallationProfiles)
            Call ResetALLDesignSections(DesignSections)
            refreshViews()
        End If
    End Sub

    Private Sub CBX_TorqueProfile_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_TorqueProfile.SelectedIndexChanged
        If MyTabsAreUpdatingNow Then Exit Sub
        Dim str As String
        Try

            Dim I As Integer
            Dim nParent = GetMyDSparent(Project3D.DesignSections, nDesignSection)

            Dim ONew As Integer
            Dim OBef As Integer
            OBef = Project3D.DesignSections(nParent).TorqueFactorProfile
            ' Combo index 0 stands before the stored profiles, so profiles are numbered one below
            ' the combo; selecting item 3 stores profile 2, and item 0 stores -1.
            ONew = CBX_TorqueProfile.SelectedIndex - 1

            ' Picking the profile already stored changes nothing, so a reselect neither resets
            ' results nor asks about other sections.
            If OBef <> ONew Then
                Project3D.DesignSections(nParent).TorqueFactorProfile = ONew
                ResetCalculatedDesignSection(Project3D.DesignSections(nParent), False)
                str = CStr(CBX_TorqueProfile.Items(ONew + 1))
                CBX_TorqueProfile.Text = str

                ' The all-sections question is only asked when more than one section exists.
                If DesignSections.GetUpperBound(0) > 0 Then
                    str = "Would you like to apply this change to all design sections?"
                    If MsgBox(str, MsgBoxStyle.YesNo, MyProgName & ": Warning") = MsgBoxResult.Yes Then
                        ' The loop includes the parent itself, whose profile already matches, so
                        ' every section's calculated results are reset.
                        For I = 0 To Project3D.DesignSections.GetUpperBound(0)
                            Project3D.DesignSections(I).TorqueFactorProfile = Project3D.DesignSections(nParent).TorqueFactorProfile
                            ResetCalculatedDesignSection(Project3D.DesignSections(I), False)
                        Next
                    End If
                End If
                refreshViews()
                Invalidate()
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub BTN_TORQUE_SET_TO_ALL_Click(sender As Object, e As EventArgs) Handles BTN_TORQUE_SET_TO_ALL.Click
        ' Every section takes the torque profile of the current section's parent; their results
        ' rest on the old profiles, so they are reset.
        Dim nParent = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        ' The loop also covers the parent, so its own results are reset too.
        For I As Integer = 0 To Project3D.DesignSections.GetUpperBound(0)
            Project3D.DesignSections(I).TorqueFactorProfile = Project3D.DesignSections(nParent).TorqueFactorProfile
            ResetCalculatedDesignSection(Project3D.DesignSections(I), False)
        Next
        refreshViews()
        Invalidate()
    End Sub

    ''' <summary>
    ''' The torque method toggles carry HelicalSettings.TorqueMethod in their Tag (0 Kt factors,
    ''' 1 advanced, 2 Perko's Kt equation).
    ''' </summary>
    Private Sub TOG_TORQUE_METHOD_Click(sender As Object, e As EventArgs) Handles TOG_TORQUE_METHOD_Kt.Click, TOG_TORQUE_METHOD_ADVANCED.Click, TOG_TORQUE_METHOD_Kt_Perko.Click
        ' The tag value is stored as the torque method; as in the other lambda handlers below,
        ' SetDesignStageSettings receives the change as a lambda over a HelicalSettings object.
        Dim n As Integer = CInt(sender.Tag)
        SetDesignStageSettings(Sub(H) H.TorqueMethod = n)
    End Sub

    Private Sub TOG_TORQUE_KT_USEMAXCAP_Click(sender As Object, e As EventArgs) Handles TOG_TORQUE_KT_USEMAXCAP.Click
        ' The toggle's Pressed state is stored as the integer mode 1 when pressed and 0 when not.
        Dim n As Integer = If(TOG_TORQUE_KT_USEMAXCAP.Pressed, 1, 0)
        SetDesignStageSettings(Sub(H) H.TorqueMethodKt_CapacityMode = n)
    End Sub

    Private Sub CHK_TorqueCalculate_Clicked(sender As Object, e As EventArgs) Handles CHK_TorqueCalculate.Click
        If MyTabsAreUpdatingNow Then Exit Sub
        Try
            Dim str As String
            Dim I As Integer
            Dim nParent = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            ' The parent's torque flag is set and its first pile support's torque result is marked
            ' as not calculated.
            Project3D.DesignSections(nParent).PerformTorqueAnalysis = CHK_TorqueCalculate.Checked
            Project3D.DesignSections(nParent).PileSupports(0).MyRes.TorqueIsCalculated = False
            ' With more than one section the user may copy the parent's flag to all sections,
            ' which clears every section's TorqueIsCalculated as well.
            If DesignSections.GetUpperBound(0) > 0 Then
                str = "Would you like to apply this setting to all design sections?"
                If MsgBox(str, MsgBoxStyle.YesNo, MyProgName & ": Warning") = MsgBoxResult.Yes Then
                    For I = 0 To Project3D.DesignSections.GetUpperBound(0)
                        Project3D.DesignSections(I).PerformTorqueAnalysis = Project3D.DesignSections(nParent).PerformTorqueAnalysis
                        Project3D.DesignSections(I).PileSupports(0).MyRes.TorqueIsCalculated = False
                    Next
                End If
            End If
            refreshViews()
            Invalidate()
        Catch
        End Try


    End Sub

    Private Sub BTN_StressPoints_Click(sender As Object, e As EventArgs) Handles BTN_StressPoints.Click
        ' The table form gets the current section index and its current stage.
        Dim nStage = Project3D.DesignSections(nDesignSection).StageCur
        Dim FT = New FRM_HelicalTableResults(nDesignSection, nStage)
    End Sub

    Private Sub TOG_RES_Torque_PressedChanged(sender As Object, e As EventArgs) Handles TOG_RES_Torque.PressedChanged

    End Sub

    Private Sub BTN_TorqueTables_Click(sender As Object, e As EventArgs) Handles BTN_TorqueTables.Click
        ' Only the section index is passed; no stage is.
        Dim FT = New FRM_TorqueTable(nDesignSection)
    End Sub

    Private Sub TOG_Distrubance_Clicked(sender As Object, e As EventArgs) Handles TOG_ConsideDisturbance.Click
        Dim nParent As Integer
        Dim nStage As Integer
        ' The parent comes from GetMyDSparent, but the stage index is the current section's
        ' StageCur, and it is used on the parent's Stages list.
        nParent = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        nStage = Project3D.DesignSections(nDesignSection).StageCur
        Dim nStageF = nStage
        ' When the user accepts, the loop range widens from the single current stage to every
        ' stage; with 3 stages it runs over 0 to 2.
        If ApplyToAllStages(Project3D.DesignSections(nParent)) Then
            nStage = 0
            nStageF = Project3D.DesignSections(nParent).Stages.Count - 1
        End If
        For I As Integer = nStage To nStageF
            ' Each stage in the range takes the toggle's Pressed state.
            Project3D.DesignSections(nParent).Stages(I).HelicalSettings.ConsiderDisturbanceEffects = TOG_ConsideDisturbance.Pressed
        Next
        'Update
        ExamineAllLinks(nParent, Project3D.DesignSections)
        refreshViews()

    End Sub
    Private Sub TOG_tipBearingFactors_Clicked(sender As Object, e As EventArgs) Handles TOG_tipBearingFactors.Click
        Dim nParent As Integer
        Dim nStage As Integer
        nParent = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        nStage = Project3D.DesignSections(nDesignSection).StageCur
        Dim nStageF = nStage
        If ApplyToAllStages(Project3D.DesignSections(nParent)) Then
            nStage = 0
            nStageF = Project3D.DesignSections(nParent).Stages.Count - 1
        End If
        For I As Integer = nStage To nStageF
            ' Same stage selection as the disturbance toggle, storing the custom tip response
            ' choice.
            Project3D.DesignSections(nParent).Stages(I).HelicalSettings.ConsiderCustomTipResponse = TOG_tipBearingFactors.Pressed
        Next
        'Update
        ExamineAllLinks(nParent, Project3D.DesignSections)
        refreshViews()

    End Sub
    Private Sub CHK_UseShaftDisturb_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseShaftDisturb.CheckedChanged

        ' CheckedChanged also fires when the box is set from code, so the coefficient box's
        ' visibility follows every change, not just clicks.
        TXT_ShaftDisturbC.Visible = CHK_UseShaftDisturb.Checked

    End Sub
    Private Sub CHK_UseShaftDisturb_Click(sender As Object, e As EventArgs) Handles CHK_UseShaftDisturb.Click
        Dim nParent As Integer
        Dim nStage As Integer
        ' Same parent and stage selection as the other disturbance settings; the Click handler
        ' writes the setting and then also sets the coefficient box's visibility.
        nParent = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        nStage = Project3D.DesignSections(nDesignSection).StageCur

        Dim nStageF = nStage
        If ApplyToAllStages(Project3D.DesignSections(nParent)) Then
            nStage = 0
            nStageF = Project3D.DesignSections(nParent).Stages.Count - 1
        End If
        For I As Integer = nStage To nStageF
            Project3D.DesignSections(nParent).Stages(I).HelicalSettings.UseShaftDisturbanceFactor = CHK_UseShaftDisturb.Checked
        Next
        'Update
        ExamineAllLinks(nParent, Project3D.DesignSections)
        refreshViews()
        TXT_ShaftDisturbC.Visible = CHK_UseShaftDisturb.Checked
        Invalidate()
    End Sub
    ''' <summary>
    ''' Returns True only after a Yes. With a single stage no question is asked, and both that case
    ''' and a No fall through to the Function's default of False.
    ''' </summary>
    Private Function ApplyToAllStages(ByRef DS As DesignSection) As Boolean


        ' Stages.Count - 1 is 0 when only one stage exists.
        If DS.Stages.Count - 1 <> 0 Then
            Dim Sstr As String
            Dim MyStr As String
            Sstr = "Apply change to all stages?"
            MyStr = MyProgName & ": Warning"
            If MsgBox(Sstr, MsgBoxStyle.YesNo, MyStr) = MsgBoxResult.Yes Then
                Return True
            End If
        End If
    End Function
    Private Sub CHK_IncludeShaftResistance_Clicked(sender As Object, e As EventArgs) Handles CHK_IncludeShaftResistance.Click
        Dim nParent As Integer
        Dim nStage As Integer
        nParent = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        nStage = Project3D.DesignSections(nDesignSection).StageCur

        Dim nStageF = nStage
        If ApplyToAllStages(Project3D.DesignSections(nParent)) Then
            nStage = 0
            nStageF = Project3D.DesignSections(nParent).Stages.Count - 1
        End If
        For I As Integer = nStage To nStageF
            ' The checkbox's Checked state is written to each stage in the chosen range.
            Project3D.DesignSections(nParent).Stages(I).HelicalSettings.IncludeShaftFriction = CHK_IncludeShaftResistance.Checked
        Next
        'Update
        ExamineAllLinks(nParent, Project3D.DesignSections)
        refreshViews()
    End Sub

    Private Sub CHK_IgnoreCylinderMode_Clicked(sender As Object, e As EventArgs) Handles CHK_IgnoreCylinderMode.Click
        Dim nParent As Integer
        Dim nStage As Integer
        nParent = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        nStage = Project3D.DesignSections(nDesignSection).StageCur

        Dim nStageF = nStage
        If ApplyToAllStages(Project3D.DesignSections(nParent)) Then
            nStage = 0
            nStageF = Project3D.DesignSections(nParent).Stages.Count - 1
        End If
        For I As Integer = nStage To nStageF
            ' Same pattern for ignoring cylinder failure.
            Project3D.DesignSections(nParent).Stages(I).HelicalSettings.IgnoreCylinderFailure = CHK_IgnoreCylinderMode.Checked
        Next
        'Update
        ExamineAllLinks(nParent, Project3D.DesignSections)
        refreshViews()
    End Sub

    Private Sub BTN_DistrurbFactors2_Click(sender As Object, e As EventArgs) Handles SPLT_DISTURBANCE.ButtonClick, BTN_DistrurbFactors2.Click
        ' When the disturbance effects dialog returns True, all design sections are reset, since
        ' the new factors apply across them.
        Dim F = New FRM_PlateDistrurbanceEffectsvb
        If F.GetVals Then
            ResetALLDesignSections(DesignSections)
        End If
    End Sub

    ''' <summary>
    ''' Runs on LostFocus and on Enter. The text is converted to a number and held between 0 and
    ''' 100, then written to the chosen stages of the parent.
    ''' </summary>
    Private Sub TXT_DFRC_Validated(sender As Object, e As System.EventArgs) Handles TXT_DFRC.LostFocus
        Dim nParent As Integer
        Dim nStage As Integer
        Try
            nParent = nDesignSection
            nParent = GetMyDSparent(Project3D.DesignSections, nParent)
            nStage = Project3D.DesignSections(nDesignSection).StageCur

            ' Assigning the text to a Double converts it implicitly; text that is not a number
            ' throws, and the outer Catch puts back the stored value.
            Dim newval As Double = sender.Text
            ' The value is clamped: 150 becomes 100 and -5 becomes 0.
            newval = Math.Max(newval, 0.0)
            newval = Math.Min(newval, 100)

            ' An unchanged value leaves through Exit Sub, which also skips the link check and
            ' redraw after the Try.
            If newval = Project3D.DesignSections(nParent).Stages(nStage).HelicalSettings.DFRC Then
                Exit Sub
            End If

            Dim nStageUse As Integer = nStage
            Dim nStageMax As Integer = nStageUse

            ' The stage question is only asked once the value has really changed.
            If ApplyToAllStages(Project3D.DesignSections(nParent)) Then
                nStageUse = 0
                nStageMax = Project3D.DesignSections(nParent).Stages.Count - 1
            End If
            Try
                For I As Integer = nStageUse To nStageMax
                    Project3D.DesignSections(nParent).Stages(I).HelicalSettings.DFRC = newval
                Next
            Catch ex As Exception

            End Try

            ' The box shows the clamped value, so an entry of 150 is shown as 100.
            TXT_DFRC.Text = newval

        Catch
            ' On a bad entry the stored DFRC of the current stage is shown again; if even that
            ' lookup fails, the fixed fallback below is written.
            Try
                TXT_DFRC.Text = Project3D.DesignSections(nParent).Stages(nStage).HelicalSettings.DFRC
            Catch
                TXT_DFRC.Text = 66
            End Try
        End Try
        ' Reached after both a successful write and a failed parse, but not after the
        ' unchanged-value exit.
        ExamineAllLinks(nParent, Project3D.DesignSections)
        refreshViews()
        Invalidate()
    End Sub
    Private Sub RTXT_DFRC_KeyPressed(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TXT_DFRC.KeyDown
        Try
            ' Enter runs the same path as leaving the box.
            If e.KeyValue.ToString = "13" Then TXT_DFRC_Validated(sender, Nothing)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The same steps as for DFRC: implicit conversion, 0 to 100 clamp, unchanged-value exit, stage
    ''' choice, and a stored-or-fixed fallback on error.
    ''' </summary>
    Private Sub TXT_DFRP_Validated(sender As Object, e As System.EventArgs) Handles TXT_DFRP.LostFocus
        Dim nParent As Integer
        Dim nStage As Integer
        Try
            nParent = nDesignSection
            nParent = GetMyDSparent(Project3D.DesignSections, nParent)
            nStage = Project3D.DesignSections(nDesignSection).StageCur

            Dim newval As Double = sender.Text
            newval = Math.Max(newval, 0.0)
            newval = Math.Min(newval, 100)

            If newval = Project3D.DesignSections(nParent).Stages(nStage).HelicalSettings.DFRP Then
                Exit Sub
            End If

            Dim nStageUse As Integer = nStage
            Dim nStageMax As Integer = nStageUse

            If ApplyToAllStages(Project3D.DesignSections(nParent)) Then
                nStageUse = 0
                nStageMax = Project3D.DesignSections(nParent).Stages.Count - 1
            End If
            Try
                For I As Integer = nStageUse To nStageMax
                    Project3D.DesignSections(nParent).Stages(I).HelicalSettings.DFRP = newval
                Next
            Catch ex As Exception
            End Try

            TXT_DFRP.Text = newval

        Catch
            Try
                TXT_DFRP.Text = Project3D.DesignSections(nParent).Stages(nStage).HelicalSettings.DFRP
            Catch
                ' Fixed value used only when the stored DFRP cannot be read either.
                TXT_DFRP.Text = 50
            End Try
        End Try
        ExamineAllLinks(nParent, Project3D.DesignSections)
        refreshViews()
        Invalidate()

    End Sub
    Private Sub RTXT_DFRP_KeyPressed(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TXT_DFRP.KeyDown
        Try
            ' Enter runs the same path as leaving the box.
            If e.KeyValue.ToString = "13" Then TXT_DFRP_Validated(sender, Nothing)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CBX_BearingCapacityEQ_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_BearingCapacityEQ.SelectedIndexChanged
        ' The combo's SelectedIndex is stored directly as the equation number; with nothing
        ' selected that index is -1.
        Dim n As Integer = CBX_BearingCapacityEQ.SelectedIndex
        SetDesignStageSettings(Sub(H) H.BearingCapEquation = n)
    End Sub

    Private Sub CBX_BearingFormula_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_BearingFormula.SelectedIndexChanged
        Dim n As Integer = CBX_BearingFormula.SelectedIndex
        ' The formulation is likewise stored as the raw combo index.
        SetDesignStageSettings(Sub(H) H.BearingCapacityFormulation = n)
    End Sub

    Private Sub CBX_Creductions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Creductions.SelectedIndexChanged
        ' Skipped while the tabs are being filled, so loading a section neither writes its mode
        ' back nor changes the panel's visibility.
        If MyTabsAreUpdatingNow Then Exit Sub
        Dim n As Integer = CBX_Creductions.SelectedIndex
        SetDesignStageSettings(Sub(H) H.MyTB.Adhesion_Mode = n)
        ' As UpdateHelicalPileAnalysisSettings: only the single factor mode shows its factor.
        PAN_SingleFactorC.Visible = (n = 1)
    End Sub

    Private Sub CBX_LimitShaftResistance_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_LimitShaftResistance.SelectedIndexChanged
        Dim n As Integer = CBX_LimitShaftResistance.SelectedIndex
        ' The shaft resistance limit mode is stored as the raw combo index.
        SetDesignStageSettings(Sub(H) H.LimitShaftResistanceMode = n)
    End Sub

    ''' <summary>
    ''' Runs on LostFocus, and when Enter is pressed in the box. Text that is not a number puts the
    ''' stored factor back; an unchanged value changes nothing.
    ''' </summary>
    Private Sub TXT_Cdens_Validated(sender As Object, e As System.EventArgs) Handles TXT_Cdens.LostFocus
        ' No write-back while the tabs are being filled.
        If MyTabsAreUpdatingNow Then Exit Sub
        Dim nParent As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        ' The stored factor is read from the parent's stage at the current section's StageCur, the
        ' same place the comparison below uses.
        Dim H = Project3D.DesignSections(nParent).Stages(Project3D.DesignSections(nDesignSection).StageCur).HelicalSettings
        Dim newval As Double
        ' TryParse follows the current culture's number format; a failed parse just restores the
        ' stored factor in the box.
        If Not Double.TryParse(TXT_Cdens.Text, newval) Then
            TXT_Cdens.Text = H.MyTB.Cmult
            Exit Sub
        End If
        ' An unchanged value leaves before SetDesignStageSettings, so no settings are touched.
        If newval = H.MyTB.Cmult Then Exit Sub
        SetDesignStageSettings(Sub(S) S.MyTB.Cmult = newval)
    End Sub
    Private Sub TXT_Cdens_KeyPressed(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TXT_Cdens.KeyDown
        ' Unlike the DFRC and DFRP boxes, Enter is recognised through KeyCode rather than the
        ' KeyValue text.
        If e.KeyCode = Keys.Enter Then TXT_Cdens_Validated(sender, Nothing)
    End Sub

    Private Sub BTN_ConeUplift_Click(sender As Object, e As EventArgs) Handles BTN_ConeUplift.Click
        Dim nParent As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        ' The uplift cone form receives the parent section object, the current section's stage
        ' index and the parent's index.
        Dim F As New FRM_UpliftConeMethods(Project3D.DesignSections(nParent), Project3D.DesignSections(nDesignSection).StageCur, nParent)
        If F.GetVals Then
            ' Links are re-examined and views redrawn only when the form returns True.
            ExamineAllLinks(nParent, Project3D.DesignSections)
            refreshViews()
            Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' The Texas cone method toggles carry HelicalSettings.TXdotMethod in their Tag (0 TxDOT,
    ''' 1 Salman 2021, 2 Salman 2024).
    ''' </summary>
    Private Sub TOG_TEXAS_CONE_Click(sender As Object, e As EventArgs) Handles TOG_TEXAS_CONE_TXDOT.Click, TOG_TXDOT_SALMAN.Click, TOG_TXDOT_SALMAN_2024.Click
        ' The tag value becomes the cone method number passed through SetDesignStageSettings.
        Dim n As Integer = CInt(sender.Tag)
        SetDesignStageSettings(Sub(H) H.TXdotMethod = n)
    End Sub

    Private Sub TOG_useTexasConeFriction_Click(sender As Object, e As EventArgs) Handles TOG_useTexasConeFriction.Click
        ' Each cone toggle below stores its Pressed state as a boolean setting through
        ' SetDesignStageSettings.
        Dim b As Boolean = TOG_useTexasConeFriction.Pressed
        SetDesignStageSettings(Sub(H) H.UseTexasDOTcone = b)
    End Sub

    Private Sub TOG_SalmanForceHardShale_Click(sender As Object, e As EventArgs) Handles TOG_SalmanForceHardShale.Click
        Dim b As Boolean = TOG_SalmanForceHardShale.Pressed
        SetDesignStageSettings(Sub(H) H.ForceHardShale = b)
    End Sub

    Private Sub TOG_SalmanUseRockQU_Click(sender As Object, e As EventArgs) Handles TOG_SalmanUseRockQU.Click
        Dim b As Boolean = TOG_SalmanUseRockQU.Pressed
        SetDesignStageSettings(Sub(H) H.SalmanUseRockQU = b)
    End Sub

    Private Sub TOG_Salman24_NoTCPlimit_Click(sender As Object, e As EventArgs) Handles TOG_Salman24_NoTCPlimit.Click
        Dim b As Boolean = TOG_Salman24_NoTCPlimit.Pressed
        SetDesignStageSettings(Sub(H) H.SalmanDontLimitTCPto2INCH = b)
    End Sub

End Class
