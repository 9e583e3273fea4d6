' Handles the main form's ribbon commands for steel size standards, CPT options, analysis mode and
' model type, pile caps, result display toggles, view tabs, and seismic and dynamic settings. Most
' handlers follow one path: find the parent design section with GetMyDSparent, write a setting on
' that section or on the stage chosen by the current section's StageCur, rerun ExamineAllLinks for
' the parent, then refreshViews. Handlers that write model data return early while
' MyTabsAreUpdatingNow is set, so filling controls from the model does not write the same values
' back. Cap results (SLabFEMresults) and soil results (SoilFEMresults) are shown one kind at a
' time, and view tabs are found by their caption, so there is at most one of each.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports DevExpress.XtraEditors.ImageList
Imports DevExpress.Utils.Menu
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.Pdf.ContentGeneration.Interop
Imports System.Drawing.Printing
Imports DevExpress.Utils
Imports Clipper2Lib
Imports System.Xml.Serialization
Imports Vector3 = System.Numerics.Vector3
Imports Plane = System.Numerics.Plane
Imports System.Drawing.Drawing2D
Imports System.Dynamic
Imports System.Linq

Imports DevExpress.Charts.Model


Imports GMap.NET
Imports GMap.NET.Internals
Imports GMap.NET.MapProviders
Imports GMap.NET.ObjectModel
Imports GMap.NET.Projections
Imports GMap.NET.WindowsForms

Imports VB = Microsoft.VisualBasic
Imports GMap.NET.WindowsForms.ToolTips


Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets size standard 4 on every design section and shows its name on the dropdown, as the
    ''' shared handler RBTM_STR_Standard_Click does for the other standards.
    ''' </summary>
    Private Sub RBTM_STR_Standard_4_Click(sender As Object, e As EventArgs) Handles RBTM_STR_Standard_4.Click
        Dim i As Integer
        Dim tmpString As String
        ' The caption suffix depends on the interface language: LangNumber 1 gives the short code
        ' and any other value gives the country name.
        If LangNumber = 1 Then tmpString = "KR" Else tmpString = "South Korean"
        Dim iStandard As Integer = 4
        ' Only standard 10 reads the Canadian database, so with iStandard 4 the metric flag
        ' becomes True and the Canadian flag False.
        ReadMetricSteelMemberDatabase = iStandard <> 10
        ReadCanadianSteelMemberDatabase = iStandard = 10
        ' An exception stops the loop and is ignored, so sections after the failing one keep their
        ' old standard and the caption is not updated.
        Try
            For i = 0 To Project3D.DesignSections.GetUpperBound(0)
                Project3D.DesignSections(i).SizeStandard = iStandard
            Next i
            ' The dropdown's Tag holds the caption prefix, and the standard's name is appended to
            ' it.
            RDROP_STR_Standard.Text = RDROP_STR_Standard.Tag & tmpString
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Same steps as standard 4, with size standard 5 and the China caption.
    ''' </summary>
    Private Sub RBTM_STR_Standard_5_Click(sender As Object, e As EventArgs) Handles RBTM_STR_Standard_5.Click
        Dim i As Integer
        Dim tmpString As String
        If LangNumber = 1 Then tmpString = "CN" Else tmpString = "China"
        Dim iStandard As Integer = 5
        ' With iStandard 5 the metric database is read and the Canadian one is not.
        ReadMetricSteelMemberDatabase = iStandard <> 10
        ReadCanadianSteelMemberDatabase = iStandard = 10
        Try
            For i = 0 To Project3D.DesignSections.GetUpperBound(0)
                Project3D.DesignSections(i).SizeStandard = iStandard
            Next i
            RDROP_STR_Standard.Text = RDROP_STR_Standard.Tag & tmpString
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The other size standards, as standards 4 and 5: 0 all sections, 1 US, 2 EUR, 3 universal beams,
    ''' and the Canadian members, which are standard 1 read from the Canadian database.
    ''' </summary>
    Private Sub RBTM_STR_Standard_Click(sender As Object, e As EventArgs) Handles RBTM_STR_Standard_0.Click, RBTM_STR_Standard_1.Click, RBTM_STR_Standard_1_CAN.Click, RBTM_STR_Standard_2.Click, RBTM_STR_Standard_3.Click
        ' The standard number is the single character after the common name prefix; sender is late
        ' bound. RBTM_STR_Standard_3 gives 3, and RBTM_STR_Standard_1_CAN also gives 1, because
        ' only one character is read.
        Dim iStandard As Integer = CInt(sender.Name.Substring("RBTM_STR_Standard_".Length, 1))
        ' The two database flags are always opposite here, and only the Canadian button sets the
        ' Canadian one.
        ReadCanadianSteelMemberDatabase = sender Is RBTM_STR_Standard_1_CAN
        ReadMetricSteelMemberDatabase = Not ReadCanadianSteelMemberDatabase
        Try
            For i As Integer = 0 To Project3D.DesignSections.GetUpperBound(0)
                Project3D.DesignSections(i).SizeStandard = iStandard
            Next i
            ' The clicked button's own text becomes the suffix of the caption.
            RDROP_STR_Standard.Text = RDROP_STR_Standard.Tag & sender.Text
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the advanced tip methods dialog for the parent section and the current section's
    ''' stage; only when getVals reports acceptance are the links re-examined and the views redrawn.
    ''' </summary>
    Private Sub BTN_CPT_TipAdvanced_Click(sender As Object, e As EventArgs) Handles BTN_CPT_TipAdvanced.Click
        Try
            ' Settings are kept on the parent section, but the stage index comes from the selected
            ' section.
            Dim nDS = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            Dim nStage = Project3D.DesignSections(nDesignSection).StageCur
            Dim myFrm As New FRM_CPT_AdvancedTipMethods(nDS, nStage)
            ' When the dialog is cancelled nothing is refreshed; any exception is ignored.
            If myFrm.getVals Then
                ExamineAllLinks(nDS, Project3D.DesignSections)
                refreshViews()
                Me.Invalidate()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ' The CPT analysis options are stage settings of the parent section, as the other analysis
    ' toggles (TOG_Distrubance_Clicked).
    Private Sub CHK_CPT_EstTipProp_Click(sender As Object, e As EventArgs) Handles CHK_CPT_EstTipProp.Click, TOG_CPT_IgnoreSamplePoints.Click
        ' The one handler serves two controls, and sender picks which stage setting takes the
        ' control's pressed state.
        If sender Is CHK_CPT_EstTipProp Then
            SetDesignStageSettings(Sub(H) H.CPT_EstTipProperties = CHK_CPT_EstTipProp.Pressed)
        Else
            SetDesignStageSettings(Sub(H) H.IgnoreCPTsoilStrengths = TOG_CPT_IgnoreSamplePoints.Pressed)
        End If
    End Sub

    ' The CPT shaft and tip methods, stage settings as the clay disturbance method
    ' (CBX_Helical_Su_Disturbance_SelectedIndexChanged); the combos list them by their codes.
    Private Sub CBX_CPT_Method_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_CPT_SideMethod.SelectedIndexChanged, CBX_CPT_TipMethod.SelectedIndexChanged
        If sender Is CBX_CPT_SideMethod Then
            ' Both the assignment and an equality test on the same combo index are passed to
            ' SetDesignStageSettings, so the stored value is the combo's index as it stands.
            SetDesignStageSettings(Sub(H) H.CPT_fsSideMethod = CBX_CPT_SideMethod.SelectedIndex, Function(H) H.CPT_fsSideMethod = CBX_CPT_SideMethod.SelectedIndex)
        Else
            SetDesignStageSettings(Sub(H) H.CPT_TipMethod = CBX_CPT_TipMethod.SelectedIndex, Function(H) H.CPT_TipMethod = CBX_CPT_TipMethod.SelectedIndex)
        End If
    End Sub


    Private Sub BTN_TrapezoidalLoads_Click(sender As Object, e As EventArgs) Handles BTN_TrapezoidalLoads.Click
        ' The dialog edits the trapezoidal loads of the selected section's first pile support,
        ' using that section's stage count; the views are refreshed whether or not the dialog was
        ' accepted.
        Dim myFRM As New FRM_TrapezoidLoadInput(Project3D.DesignSections(nDesignSection).PileSupports(0).myLoadsTrap, Project3D.DesignSections(nDesignSection).Nstages)
        myFRM.ShowDialog()
        refreshViews()
    End Sub


    ''' <summary>
    ''' Each toggle's Tag holds an analysis mode number; the pile cap handlers further down set mode
    ''' 1 together with TOG_ANALYSIS_PILE_CAP.
    ''' </summary>
    Private Sub TOG_ANALYSIS_SINGLE_PILE_Click(sender As Object, e As EventArgs) Handles TOG_ANALYSIS_SINGLE_PILE.Click, TOG_ANALYSIS_STRUCTURE.Click, TOG_ANALYSIS_PILE_CAP.Click
        ' A Tag that cannot be converted throws here, outside the Try, so the handler stops before
        ' anything is changed.
        Dim str As String = sender.Tag
        Dim n = CInt(str)
        Try
            Dim nDS = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            ' Links are re-examined and the section list is rebuilt only when the mode actually
            ' changes; clicking the active mode again only redraws.
            If n <> Project3D.DesignSections(nDS).DaldaDexanalysisMode Then
                Project3D.DesignSections(nDS).DaldaDexanalysisMode = n
                ExamineAllLinks(nDS, Project3D.DesignSections)
                Update_DesignSectionElegant(LST_Sections, Project3D.DesignSections)
            End If
        Catch ex As Exception

        End Try
        ' The redraw runs even when the mode change failed.
        refreshViews()
    End Sub


    Private Sub TOG_ANALYSIS_WINKLER_Click(sender As Object, e As EventArgs) Handles TOG_ANALYSIS_WINKLER.Click, TOG_ANALYSIS_3D_FEM.Click
        ' Each toggle's Tag holds its model type (DesignSection.ModelType: 0 Winkler springs, 1 3D
        ' finite elements).
        If MyTabsAreUpdatingNow Then Exit Sub
        Dim n As Integer = CInt(sender.Tag)
        Try
            Dim nDS = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            ' As with the analysis mode, a click on the model already in use changes nothing in
            ' the model and only redraws.
            If n <> Project3D.DesignSections(nDS).ModelType Then
                Project3D.DesignSections(nDS).ModelType = n
                ExamineAllLinks(nDS, Project3D.DesignSections)
            End If
        Catch ex As Exception

        End Try
        refreshViews()
    End Sub

    Private Sub BTN_MeshOptions_Click(sender As Object, e As EventArgs) Handles BTN_MeshOptions.Click
        ' The mesh settings belong to the parent section; only OK changes them.
        Dim nDS = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        ' The dialog receives the parent section object itself; a result other than OK leaves the
        ' views as they are.
        If New FRM_meshoptions(Project3D.DesignSections(nDS)).ShowDialog() = DialogResult.OK Then
            ExamineAllLinks(nDS, Project3D.DesignSections)
            refreshViews()
        End If
    End Sub

    ''' <summary>
    ''' Opens the pile cap editor, first offering to build a cap with the wizard when the parent
    ''' section has none.
    ''' </summary>
    Private Sub BTN_EDIT_PILE_CAP_Click(sender As Object, e As EventArgs) Handles BTN_EDIT_PILE_CAP.Click
        Try
            Dim nDSparent = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            ' With no footing yet, a No answer or a cancelled wizard ends the handler before the
            ' editor opens.
            If Project3D.DesignSections(nDSparent).Footings.Count = 0 Then
                If MsgBox("Would you like to add a new pile cap?", vbYesNo, MyProgName & ": Warning") = vbNo Then Exit Sub
                Dim myFrm As New FRM_PileCapWiz(nDSparent, True, 0)
                If myFrm.GetVals = False Then Exit Sub
                ' A new cap switches the parent to analysis mode 1 and presses the pile cap toggle
                ' to match, as the wizard command does.
                Project3D.DesignSections(nDSparent).DaldaDexanalysisMode = 1
                TOG_ANALYSIS_PILE_CAP.Pressed = True
            End If
            ' The footing editor works on the current section's stage, with the parent index as
            ' its last argument; only refreshViews follows it here.
            Dim newfrm2 As New FRM_Footing(1, 0, 0, Project3D.DesignSections(nDesignSection).StageCur, False, 0, 0, 0, nDSparent)
            refreshViews()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Always runs the cap wizard, even when caps already exist; a cancelled wizard leaves the
    ''' analysis mode and the toggle unchanged.
    ''' </summary>
    Private Sub BTN_PILE_CAP_WIZ_Click(sender As Object, e As EventArgs) Handles BTN_Pile_CapWiz.Click
        Try
            Dim nDSparent = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            Dim myFrm As New FRM_PileCapWiz(nDSparent, True, 0)
            If myFrm.GetVals = False Then Exit Sub
            ' After the wizard, the footing editor opens for the current stage before the analysis
            ' mode is switched to 1.
            Dim newfrm2 As New FRM_Footing(1, 0, 0, Project3D.DesignSections(nDesignSection).StageCur, False, 0, 0, 0, nDSparent)
            Project3D.DesignSections(nDSparent).DaldaDexanalysisMode = 1
            refreshViews()
            TOG_ANALYSIS_PILE_CAP.Pressed = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the profile combo from PileAnalysisProfiles in list order, so a combo index is also
    ''' an index into that list.
    ''' </summary>
    Private Sub UpdatePileAnalysisProfileList()
        CBX_PileAnalysisProfile.Items.Clear()
        ' Without a profile list the combo is left empty and nothing is selected.
        If PileAnalysisProfiles Is Nothing Then Exit Sub
        For i = 0 To PileAnalysisProfiles.Count - 1
            CBX_PileAnalysisProfile.Items.Add(PileAnalysisProfiles(i).Name)
        Next
        ' After a rebuild the first profile is always the selected one.
        CBX_PileAnalysisProfile.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Edits the helical analysis settings (H) of the chosen profile; when the dialog reports a
    ''' change, all design sections are reset so they pick up the new settings.
    ''' </summary>
    Private Sub BTN_EditPileAnalysisProfile_Click(sender As Object, e As EventArgs) Handles BTN_EditPileAnalysisProfile.Click
        Dim iProfile = CBX_PileAnalysisProfile.SelectedIndex
        ' With nothing selected SelectedIndex is -1, so the first profile (index 0) is edited.
        iProfile = Math.Max(iProfile, 0)
        Dim myFrm As New FRM_HelicalAnalysisSettings(PileAnalysisProfiles(iProfile).H, -1, 0)
        If myFrm.GetValues Then
            ResetALLDesignSections(DesignSections)
        End If
        refreshViews()
    End Sub


    ''' <summary>
    ''' The three toggles share one property: each Tag is a result axis type, converted to an
    ''' integer for DrawHelicalPileResults.ShowYYaxisType.
    ''' </summary>
    Private Sub TOG_RES_Xaxis_Click(sender As Object, e As EventArgs) Handles TOG_RES_YAXIS.Click, TOG_RES_Xaxis.Click, TOG_RES_COMBINED.Click
        Dim a = sender.Tag
        DrawHelicalPileResults.ShowYYaxisType = CInt(a)
        refreshViews()
    End Sub

    ''' <summary>
    ''' This is display state on the drawing class, not project data, so no links are re-examined.
    ''' </summary>
    Private Sub TOG_ShowGlobalAxes_Click(sender As Object, e As EventArgs) Handles TOG_ShowGlobalAxes.Click
        DrawHelicalPileResults.ShowGlobalsAxes = TOG_ShowGlobalAxes.Pressed
        refreshViews()
    End Sub

    Private Sub TOG_CF_TAB_Click(sender As Object, e As EventArgs) Handles TOG_CF_TAB_0.Click, TOG_CF_TAB_1.Click, TOG_CF_TAB_2.Click, TOG_CF_TAB_3.Click, TOG_CF_TAB_MINUS.Click
        ' The Tag is where the soil property table is drawn: 0 to 3 the model's corners, -1 on the boring.
        Project3D.DesignSections(GetMyDSparent(Project3D.DesignSections, nDesignSection)).CustomSoilLineTablePosition = CInt(sender.Tag)
        refreshViews()
    End Sub

    ''' <summary>
    ''' Opens or selects the plan tab for the current section; the plan form is kept in
    ''' tabFormHashPlan keyed by its tab page.
    ''' </summary>
    Private Sub BTN_DS_PLAN_Click(sender As Object, e As EventArgs) Handles BTN_DS_PLAN.Click, TLSTR_TopView.Click
        Dim bExist = False
        Try
            ' Tabs are found by caption, so at most one "Top view" tab exists. An existing tab
            ' is selected and no new form is built.
            For Each Item As TabPage In TabControlDesignSection.TabPages
                If Item.Text = "Top view" Then
                    bExist = True
                    TabControlDesignSection.SelectTab(Item)
                    Exit Sub
                End If
            Next
            ' The second argument False builds the plain top view; Add_Frame3D_ViewTab passes True
            ' for the project plan.
            Dim mySecForm As New FRM_DrawPlanNew(nDesignSection, False)
            Dim myTab As New TabPage("Top view")

            myTab.Controls.Add(mySecForm)
            tabFormHashPlan.Add(myTab, mySecForm)
            TabControlDesignSection.TabPages.Add(myTab)
            TabControlDesignSection.SelectTab(myTab)
            ' The current section records this tab as its TabContainer; the 3D view tab and the
            ' project plan tab overwrite the same field when they are created.
            Project3D.DesignSections(nDesignSection).TabContainer = myTab
            mySecForm.Dock = DockStyle.Fill
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Opens the project plan tab once; an existing one is given focus instead of being selected,
    ''' and this tab is not added to tabFormHashPlan.
    ''' </summary>
    Private Sub Add_Frame3D_ViewTab()
        Dim bExist As Boolean = False

        For Each Item As TabPage In TabControlDesignSection.TabPages
            If Item.Text = "Project Plan" Then
                bExist = True
                Item.Focus()
                Exit Sub
            End If
        Next
        ' The form is built before the Try, so an error in its constructor is not caught here.
        Dim myFMR As New FRM_DrawPlanNew(nDesignSection, True)

        Try
            Dim myTab As New TabPage("Project Plan")
            myTab.Controls.Add(myFMR)
            TabControlDesignSection.TabPages.Add(myTab)
            TabControlDesignSection.SelectTab(myTab)
            Project3D.DesignSections(nDesignSection).TabContainer = myTab
            myFMR.Dock = DockStyle.Fill
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stores the view height on the parent section; Validated, LostFocus, ValueChanged and the
    ''' Enter key all lead here, so one edit may store the same value more than once.
    ''' </summary>
    Private Sub NUM_ViewY_Validated(sender As Object, e As EventArgs) Handles NUM_ViewY.Validated, NUM_ViewY.LostFocus
        If MyTabsAreUpdatingNow Then Exit Sub
        Try
            Dim nMe = nDesignSection
            ' The setting is shared through the parent, so every child section sees the same view
            ' height.
            nMe = GetMyDSparent(Project3D.DesignSections, nMe)
            Project3D.DesignSections(nMe).ViewY = NUM_ViewY.Value
        Catch ex As Exception

        End Try
        refreshViews()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' KeyValue 13 is the Enter key; Nothing is passed as the event argument because the validated
    ''' handler does not read it.
    ''' </summary>
    Private Sub NUM_ResultAxesZ_KeyPressed(sender As Object, e As KeyEventArgs) Handles NUM_ViewY.KeyDown
        Try
            If e.KeyValue.ToString = "13" Then
                NUM_ViewY_Validated(sender, Nothing)
                ' Focus is put back on the box after Enter, so typing can go on.
                NUM_ViewY.Focus()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each value change is stored and redrawn at once, without waiting for the box to lose focus.
    ''' </summary>
    Private Sub NUM_ResultAxesZ_ValueChanged(sender As Object, e As EventArgs) Handles NUM_ViewY.ValueChanged
        NUM_ViewY_Validated(sender, e)
    End Sub

    ''' <summary>
    ''' Same path as the view height, storing the view width on the parent section.
    ''' </summary>
    Private Sub NUM_ViewWidth_Validated(sender As Object, e As EventArgs) Handles NUM_ViewWidth.Validated, NUM_ViewWidth.LostFocus
        If MyTabsAreUpdatingNow Then Exit Sub
        Try
            Dim nMe = nDesignSection
            nMe = GetMyDSparent(Project3D.DesignSections, nMe)
            Project3D.DesignSections(nMe).ViewWidth = NUM_ViewWidth.Value
        Catch ex As Exception

        End Try
        refreshViews()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Enter (key code 13) stores the width at once and keeps focus in the box.
    ''' </summary>
    Private Sub NUM_ViewWidth_KeyPressed(sender As Object, e As KeyEventArgs) Handles NUM_ViewWidth.KeyDown
        Try
            If e.KeyValue.ToString = "13" Then
                NUM_ViewWidth_Validated(sender, Nothing)
                NUM_ViewWidth.Focus()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Each value change of the width is stored and redrawn.
    ''' </summary>
    Private Sub NUM_ViewWidth_ValueChanged(sender As Object, e As EventArgs) Handles NUM_ViewWidth.ValueChanged
        NUM_ViewWidth_Validated(sender, e)
    End Sub

    ''' <summary>
    ''' Selects which cap result is drawn; each Tag is a result code, and 0 means no cap result.
    ''' </summary>
    Private Sub TOG_RES_CAP_DYY_Click(sender As Object, e As EventArgs) Handles TOG_RES_CAP_DZZ.Click, TOG_RES_CAP_DYY.Click, TOG_RES_CAP_Mxx.Click, TOG_CAP_RES_Myy.Click, TOG_RES_CAP_DXX.Click, TOG_RES_CAP_Vxx.Click, TOG_CAP_RES_Vyy.Click, TOG_RES_CAP_PRESS.Click
        ' Clicking the result already shown clears it: the toggle is released and the code goes
        ' back to 0.
        If SLabFEMresults = sender.Tag Then
            sender.pressed = False
            SLabFEMresults = 0
        Else
            ' A toggle that ends up unpressed leaves the cap code as it was, but the soil result
            ' is still cleared.
            If CBool(sender.Pressed) = True Then SLabFEMresults = CInt(sender.Tag)
            ' Cap and soil results are never shown together, so choosing a cap result sets the
            ' soil code to -1 (none) and releases every soil toggle.
            SoilFEMresults = -1
            depresssoil()
        End If
        refreshViews()
    End Sub

    Private Sub TOG_FE_ORIGINAL_MESH_Click(sender As Object, e As EventArgs) Handles TOG_FE_ORIGINAL_MESH.Click
        DrawHelicalPileResults.ShowOriginalMesh = TOG_FE_ORIGINAL_MESH.Pressed
        refreshViews()
    End Sub

    Private Sub TOG_DeformedMesh_Click(sender As Object, e As EventArgs) Handles TOG_DeformedMesh.Click
        SlabDeformedMeshIsVisible = TOG_DeformedMesh.Pressed
        refreshViews()
    End Sub

    ''' <summary>
    ''' Setting the display field alone is enough, since refreshViews draws from it.
    ''' </summary>
    Private Sub TOG_CAP_PILE_R_Click(sender As Object, e As EventArgs) Handles TOG_CAP_PILE_R_NotVisib.Click, TOG_CAP_PILE_R_Total.Click, TOG_CAP_PILE_R_XY.Click, TOG_CAP_PILE_R_X.Click, TOG_CAP_PILE_R_Y.Click, TOG_CAP_PILE_R_LocalXY.Click, TOG_CAP_PILE_R_Z.Click
        ' The Tag is the pile reaction drawn on the plan (DrawHelicalPileResults.LateralReact_*).
        DrawHelicalPileResults.LateralReactionOnPlan = CInt(sender.Tag)
        refreshViews()
    End Sub

    Private Sub TOG_ShowPileXDirection_Click(sender As Object, e As EventArgs) Handles TOG_ShowPileXDirection.Click
        DrawHelicalPileResults.ShowPileDirection = TOG_ShowPileXDirection.Pressed
        refreshViews()
    End Sub

    Private Sub TOG_DRAW_SHOW_LOADS_Click(sender As Object, e As EventArgs) Handles TOG_DRAW_SHOW_LOADS.Click
        ShowLoadsOnDrawing = TOG_DRAW_SHOW_LOADS.Pressed
        refreshViews()
    End Sub

    Private Sub TOG_PILERES_LOCAL_REACT_Click(sender As Object, e As EventArgs) Handles TOG_PILERES_LOCAL_REACT.Click
        DrawHelicalPileResults.ShowLocalReactions = TOG_PILERES_LOCAL_REACT.Pressed
        refreshViews()
    End Sub

    Private Sub TOG_ShowSlabStrips_Click(sender As Object, e As EventArgs) Handles TOG_ShowSlabStrips.Click
        DrawHelicalPileResults.ShowSlabStrips = TOG_ShowSlabStrips.Pressed
        refreshViews()
    End Sub

    Private Sub TOG_STRIP_RES_Click(sender As Object, e As EventArgs) Handles TOG_STRIPS_Mxx.Click, TOG_STRIP_RES_Vxx.Click, TOG_STRIP_RES_NONE.Click
        ' The Tag is the strip result drawn on the shown strips: 1 moment, 2 shear, -1 none, which
        ' releases the other two.
        DrawHelicalPileResults.SlabStripResultVisible = CInt(sender.Tag)
        ' The None button releases all three strip toggles, its own included, after the code -1 is
        ' stored.
        If sender Is TOG_STRIP_RES_NONE Then TOG_STRIPS_Mxx.Pressed = False : TOG_STRIP_RES_Vxx.Pressed = False : TOG_STRIP_RES_NONE.Pressed = False
        refreshViews()
    End Sub

    ''' <summary>
    ''' All three reinforcement flags are read from their toggles on any of the clicks, so the
    ''' static Footing flags always match the buttons.
    ''' </summary>
    Private Sub TOG_FOOT_VIEW_REBARS_Click(sender As Object, e As EventArgs) Handles TOG_FOOT_VIEW_TOP_REBARS.Click, TOG_FOOT_VIEW_BOT_REBARS.Click, TOG_ShowReinforcementNames.Click
        Footing.ShowTopReinforcementBars = TOG_FOOT_VIEW_TOP_REBARS.Pressed
        Footing.ShowBottomReinforcementBars = TOG_FOOT_VIEW_BOT_REBARS.Pressed
        Footing.ShowReinforcementNames = TOG_ShowReinforcementNames.Pressed
        refreshViews()
    End Sub

    ''' <summary>
    ''' Both punching flags are copied from their toggles, whichever one was clicked.
    ''' </summary>
    Private Sub TOG_SHOW_PUNCHING_SURFACES_Click(sender As Object, e As EventArgs) Handles TOG_SHOW_PUNCHING_SURFACES.Click, TOG_PunchingShowTensionOnly.Click
        Footing.ShowPunchingChecks = TOG_SHOW_PUNCHING_SURFACES.Pressed
        Footing.ShowPunchingChecksTensionOnly = TOG_PunchingShowTensionOnly.Pressed
        refreshViews()
    End Sub

    Private Sub BTN_CAP_OptimizeReinforcement_Click(sender As Object, e As EventArgs) Handles BTN_CAP_OptimizeReinforcement.Click
        ' Each cap of the section is optimized as the plan view's command does it (it asks first).
        Dim nDSparent = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        ' An empty Footings list skips the loop and only redraws.
        For iFT As Integer = 0 To Project3D.DesignSections(nDSparent).Footings.Count - 1
            FootingOptimizeReinforcement(Project3D.DesignSections, iFT, nDSparent, Project3D)
        Next
        refreshViews()
    End Sub


    ''' <summary>
    ''' Releases every soil result toggle; called when a cap result is chosen, so the two kinds stay
    ''' exclusive.
    ''' </summary>
    Public Sub depresssoil()
        TGL_FEM_dx.Pressed = False
        TGL_FEM_dy.Pressed = False
        TGL_FEM_dz.Pressed = False
        TGL_FEM_sxx.Pressed = False
        TGL_FEM_syy.Pressed = False
        TGL_FEM_szz.Pressed = False
        TGL_FEM_txy.Pressed = False
        TGL_FEM_Txz.Pressed = False
        TGL_FEM_Tyz.Pressed = False
    End Sub

    ''' <summary>
    ''' Releases every cap result toggle; called when a soil result is chosen.
    ''' </summary>
    Public Sub depressCap()
        TOG_RES_CAP_DXX.Pressed = False
        TOG_RES_CAP_DYY.Pressed = False
        TOG_RES_CAP_DZZ.Pressed = False
        TOG_RES_CAP_Mxx.Pressed = False
        TOG_CAP_RES_Myy.Pressed = False
        TOG_RES_CAP_Vxx.Pressed = False
        TOG_CAP_RES_Vyy.Pressed = False
        TOG_RES_CAP_PRESS.Pressed = False
    End Sub

    ''' <summary>
    ''' Selects which soil result is drawn from each toggle's Tag; -1 means no soil result.
    ''' </summary>
    Private Sub TOG_RESFEM_Click(sender As Object, e As EventArgs) Handles TGL_FEM_dx.Click, TGL_FEM_dy.Click, TGL_FEM_dz.Click, TGL_FEM_sxx.Click, TGL_FEM_syy.Click, TGL_FEM_szz.Click, TGL_FEM_txy.Click, TGL_FEM_Txz.Click, TGL_FEM_Tyz.Click
        ' A second click on the shown result releases it and sets the code back to -1.
        If SoilFEMresults = sender.Tag Then
            sender.pressed = False
            SoilFEMresults = -1
        Else
            ' A new soil result clears the cap result to 0, releases the cap toggles, and opens or
            ' selects the 3D view where soil results are drawn.
            If CBool(sender.Pressed) = True Then
                SoilFEMresults = CInt(sender.Tag)
                SLabFEMresults = 0
                depressCap()
                Add3DtabOrFocus()
            End If
        End If
        refreshViews()
    End Sub

    Private Sub BTN_PileCap3D_Click(sender As Object, e As EventArgs) Handles BTN_PileCap3D.Click
        Add3DtabOrFocus()
    End Sub

    ''' <summary>
    ''' Opens the 3D view tab once, keyed by its caption, and keeps the form in tabFormHash3D; an
    ''' existing tab is only selected.
    ''' </summary>
    Private Sub Add3DtabOrFocus()
        Dim bExist = False
        Try
            For Each Item As TabPage In TabControlDesignSection.TabPages
                If Item.Text = "3D view" Then
                    bExist = True
                    TabControlDesignSection.SelectTab(Item)
                    Exit Sub
                End If
            Next

            ' The view's first two arguments both get the sum of ProjectInfo.Left and Right, and
            ' the third gets Top; with Left 2 and Right 3 both are 5.
            Dim r As Double = Project3D.DesignSections(nDesignSection).ProjectInfo.Left
            r = r + Project3D.DesignSections(nDesignSection).ProjectInfo.Right
            Dim Cy = r
            Dim Cz = Project3D.DesignSections(nDesignSection).ProjectInfo.Top
            Dim myFMR As New FRM_3DVIEW(r, Cy, Cz)
            Dim myTab As New TabPage("3D view")
            myTab.Controls.Add(myFMR)
            tabFormHash3D.Add(myTab, myFMR)
            TabControlDesignSection.TabPages.Add(myTab)
            TabControlDesignSection.SelectTab(myTab)
            ' The new tab becomes the current section's TabContainer, replacing any earlier one.
            Project3D.DesignSections(nDesignSection).TabContainer = myTab
            myFMR.Dock = DockStyle.Fill
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The command manager gets the command name and the toggle's new pressed state, so releasing
    ''' the toggle ends the add-pile command.
    ''' </summary>
    Private Sub TOG_ADD_PILE_Click(sender As Object, e As EventArgs) Handles TOG_ADD_PILE.Click
        DeepCommandManager.PushButton("PushAddPile", sender.Pressed)
    End Sub

    ''' <summary>
    ''' Same pattern for drawing a pile cap: pressed starts the command and released ends it.
    ''' </summary>
    Private Sub TOG_PILECAP_DRAW_Click(sender As Object, e As EventArgs) Handles TOG_PileCap_Draw.Click
        DeepCommandManager.PushButton("PushDrawPileCap", sender.Pressed)
    End Sub

    ''' <summary>
    ''' The profile choice is stored on the parent section and its links are re-examined; the redraw
    ''' runs even if that fails.
    ''' </summary>
    Private Sub CHK_UsePileAnalysisProfiles_Click(sender As Object, e As EventArgs) Handles CHK_UsePileAnalysisProfiles.Click
        Try
            Dim nDaldaDex = nDesignSection
            nDaldaDex = GetMyDSparent(Project3D.DesignSections, nDaldaDex)
            Project3D.DesignSections(nDaldaDex).UseDefaultPileAnalysisProfiles = CHK_UsePileAnalysisProfiles.Checked
            ExamineAllLinks(nDaldaDex, Project3D.DesignSections)
        Catch ex As Exception

        End Try

        refreshViews()
        Me.Invalidate()

    End Sub

    ''' <summary>
    ''' Stores the clay disturbance method of the parent's helical settings, for the current stage
    ''' or for all stages.
    ''' </summary>
    Private Sub CBX_Helical_Su_Disturbance_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Helical_Su_Disturbance.SelectedIndexChanged
        If MyTabsAreUpdatingNow Then Exit Sub
        Try
            Dim i As Integer
            Dim nDaldaDex = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            Dim Ns = Project3D.DesignSections(nDesignSection).StageCur
            ' The combo's first item stands for -1, so each stored method is the index minus one:
            ' item 2 stores 1.
            Dim val = CBX_Helical_Su_Disturbance.SelectedIndex - 1
            ' Nothing happens when the current stage already holds this method, which also stops
            ' the reselect below from looping.
            If Project3D.DesignSections(nDaldaDex).Stages(Ns).HelicalSettings.DistrubanceMethodHelical_Clays <> val Then
                Dim st = Ns
                Dim en = Ns
                ' When ApplyToAllStages is true for the parent, every stage from 0 to Stages.Count
                ' - 1 is set; otherwise only the current stage.
                If ApplyToAllStages(Project3D.DesignSections(nDaldaDex)) Then
                    st = 0
                    en = Project3D.DesignSections(nDaldaDex).Stages.Count - 1
                End If

                For i = st To en
                    Project3D.DesignSections(nDaldaDex).Stages(i).HelicalSettings.DistrubanceMethodHelical_Clays = CBX_Helical_Su_Disturbance.SelectedIndex - 1
                Next i

                ' Selecting the item by its text picks the same item again, at index val + 1.
                Dim su As String = CBX_Helical_Su_Disturbance.Items(val + 1)
                CBX_Helical_Su_Disturbance.SelectedItem = su
                ExamineAllLinks(nDaldaDex, Project3D.DesignSections)
                refreshViews()
                Me.Invalidate()
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' The panel follows the check box for any change, including ones the program makes while
    ''' filling the tabs.
    ''' </summary>
    Private Sub CHK_UseSeismic_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseSeismic.CheckedChanged
        PanelEQ.Enabled = CHK_UseSeismic.Checked
    End Sub

    ''' <summary>
    ''' A user click stores the seismic switch on the current stage of the parent section; the panel
    ''' is enabled to match.
    ''' </summary>
    Private Sub CHK_UseEQ_Click(sender As Object, e As EventArgs) Handles CHK_UseSeismic.Click
        Dim nDaldaDex As Integer
        If MyTabsAreUpdatingNow Then Exit Sub
        Dim N_DS = CHK_UseSeismic.Checked
        Try
            Reports.lstr(5092)
            Reports.lstr(5000)
            Dim Ns = Project3D.DesignSections(nDesignSection).StageCur
            nDaldaDex = nDesignSection
            nDaldaDex = GetMyDSparent(Project3D.DesignSections, nDaldaDex)
            ' The stage index comes from the selected section, while the stage list is the
            ' parent's.
            Project3D.DesignSections(nDaldaDex).Stages(Ns).EQ_Use = CHK_UseSeismic.Checked
            PanelEQ.Enabled = CHK_UseSeismic.Checked
        Catch ex As Exception

        End Try

        ' The links are re-examined and views redrawn even if storing the value failed.
        ExamineAllLinks(nDaldaDex, Project3D.DesignSections)
        refreshViews()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Stores the seismic coefficient in x on the current stage of the parent section, then
    ''' re-examines and redraws.
    ''' </summary>
    Private Sub RTXT_aX_Validated(sender As Object, e As EventArgs) Handles RTXT_EQ_Ax.Validated
        If MyTabsAreUpdatingNow Then Exit Sub
        Dim nDaldaDex As Integer
        Try
            nDaldaDex = nDesignSection
            nDaldaDex = GetMyDSparent(Project3D.DesignSections, nDaldaDex)
            Dim Ns = Project3D.DesignSections(nDesignSection).StageCur
            Project3D.DesignSections(nDaldaDex).Stages(Ns).EQ_ax = RTXT_EQ_Ax.Value
        Catch ex As Exception

        End Try
        ExamineAllLinks(nDaldaDex, Project3D.DesignSections)
        refreshViews()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Enter (key code 13) stores the x coefficient at once.
    ''' </summary>
    Private Sub RTXT_aX_KeyPressed(sender As Object, e As KeyEventArgs) Handles RTXT_EQ_Ax.KeyDown
        Try
            If e.KeyValue.ToString = "13" Then
                RTXT_aX_Validated(sender, Nothing)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each change of the x value is stored and redrawn immediately.
    ''' </summary>
    Private Sub RTXT_EQ_Ax_ValueChanged(sender As Object, e As EventArgs) Handles RTXT_EQ_Ax.ValueChanged
        RTXT_aX_Validated(sender, e)
    End Sub

    ''' <summary>
    ''' Same path as the x coefficient, storing the y coefficient.
    ''' </summary>
    Private Sub RTXT_aY_Validated(sender As Object, e As EventArgs) Handles RTXT_EQ_Ay.Validated
        If MyTabsAreUpdatingNow Then Exit Sub
        Dim nDaldaDex As Integer
        Try
            nDaldaDex = nDesignSection
            nDaldaDex = GetMyDSparent(Project3D.DesignSections, nDaldaDex)
            Dim Ns = Project3D.DesignSections(nDesignSection).StageCur
            Project3D.DesignSections(nDaldaDex).Stages(Ns).EQ_ay = RTXT_EQ_Ay.Value
        Catch ex As Exception

        End Try
        ExamineAllLinks(nDaldaDex, Project3D.DesignSections)
        refreshViews()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Enter stores the y coefficient at once.
    ''' </summary>
    Private Sub RTXT_aY_KeyPressed(sender As Object, e As KeyEventArgs) Handles RTXT_EQ_Ay.KeyDown
        Try
            If e.KeyValue.ToString = "13" Then
                RTXT_aY_Validated(sender, Nothing)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each change of the y value is stored immediately.
    ''' </summary>
    Private Sub RTXT_EQ_Ay_ValueChanged(sender As Object, e As EventArgs) Handles RTXT_EQ_Ay.ValueChanged
        RTXT_aY_Validated(sender, e)
    End Sub

    ''' <summary>
    ''' Same path, storing the z coefficient; only Validated leads here, so a z value is stored only
    ''' when the box is validated.
    ''' </summary>
    Private Sub RTXT_aZ_Validated(sender As Object, e As EventArgs) Handles RTXT_EQ_Az.Validated
        If MyTabsAreUpdatingNow Then Exit Sub
        Dim nDaldaDex As Integer
        Try
            nDaldaDex = nDesignSection
            nDaldaDex = GetMyDSparent(Project3D.DesignSections, nDaldaDex)
            Dim Ns = Project3D.DesignSections(nDesignSection).StageCur
            Project3D.DesignSections(nDaldaDex).Stages(Ns).EQ_az = RTXT_EQ_Az.Value
        Catch ex As Exception

        End Try
        ExamineAllLinks(nDaldaDex, Project3D.DesignSections)
        refreshViews()
        Me.Invalidate()
    End Sub

    Private Sub BTN_LEM_EQ_Click(sender As Object, e As EventArgs) Handles BTN_LEM_EQ.Click
        ' Opens the seismic options of the current stage (kept on the parent section when accepted);
        ' the toggle is a launcher, so it is released again.
        Dim frmEQ As New FRM_SeismicNew(Project3D.DesignSections(nDesignSection).StageCur, False, True, nDesignSection)
        ' The button is released after the seismic form is built, ready for the next click.
        BTN_LEM_EQ.Pressed = False
        refreshViews()
        Me.Invalidate()
    End Sub

    Private Sub BTN_DynamicSettings_Click(sender As Object, e As EventArgs) Handles BTN_DynamicSettings.Click
        ' The time step and number of steps of the current stage's dynamic analysis.
        Dim nDS = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        ' Using disposes the dialog once it closes; the links are re-examined after either result.
        Using frmDyn As New FRM_DynamicAnalysisOptions(Project3D.DesignSections(nDS), Project3D.DesignSections(nDesignSection).StageCur)
            frmDyn.ShowDialog()
        End Using
        ExamineAllLinks(nDS, Project3D.DesignSections)
        refreshViews()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Opens the time history dialog; nothing is refreshed afterwards.
    ''' </summary>
    Private Sub BTN_TimeHistories_Click(sender As Object, e As EventArgs) Handles BTN_TimeHistories.Click
        Using frmTH As New FRM_timeHistory
            frmTH.ShowDialog()
        End Using
    End Sub

    Private Sub BTN_dynamicShowAnalysis_Click(sender As Object, e As EventArgs) Handles BTN_dynamicShowAnalysis.Click
        ' Runs or pauses the play-back of the dynamic analysis time steps (VideoTimerdyn).
        VideoTimerdyn.Enabled = Not VideoTimerdyn.Enabled
    End Sub

    Private Sub VideoTimerdyn_Tick(sender As Object, e As EventArgs) Handles VideoTimerdyn.Tick
        ' Steps to the next time step of the list, back to the first after the last.
        If CBX_dynamicTimestepView.Items.Count = 0 Then VideoTimerdyn.Enabled = False : Exit Sub
        ' Wraps with Mod: with 5 steps, index 4 goes to 0, and no selection (-1) goes to step 0.
        CBX_dynamicTimestepView.SelectedIndex = (CBX_dynamicTimestepView.SelectedIndex + 1) Mod CBX_dynamicTimestepView.Items.Count
        refreshViews()
    End Sub

End Class
