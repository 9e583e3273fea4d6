' Manages the main form's design-section tabs and the ribbon controls that edit each section's
' records and stage settings. Adding or deleting a section first changes Project3D.DesignSections,
' then brings the tab pages, tabFormHash, LST_Sections, nDesignSection and TREE_ALL into line with
' the array, in that order, and redraws. The record editors (SPT, CPT, DCP, load tests) open a
' dialog and reset every section when it returns True, then refill their picker; the picker index
' minus one is the record index, so row 0 gives -1. Setting controls write into the parent section
' found by GetMyDSparent, mostly through SetDesignStageSettings, and do nothing while
' MyTabsAreUpdatingNow is set. Tab pages are matched to sections by comparing the caption with the
' section name.
Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

    '-----SECTION TABS
    ''' <summary>
    ''' A negative nBaseDSOptional adds a blank section. Otherwise the new section is built from
    ''' that index. Each step has its own Try, so one failure does not skip the later refreshes.
    ''' </summary>
    Private Sub addNewDesignSection(nBaseDSOptional As Integer)
        ' nds holds the upper bound before the add, and nds_new the bound after it, so a failed
        ' add creates no tab; e.g. with three sections nds is 2 and a successful add gives nds_new
        ' = 3.
        Dim nds As Integer
        Try
            nds = DesignSections().GetUpperBound(0)
            If nBaseDSOptional < 0 Then
                ADD_DesignSection(Project3D.DesignSections, False)
            Else
                ' The steps below treat the last element of the array as the section just added.
                ADD_DesignSection(Project3D.DesignSections, nBaseDSOptional, True)
            End If
        Catch ex As Exception
        End Try
        Try
            ' Plate positions are built for the first pile support of the last section; this has
            ' its own Try, so a section without supports still gets its tab.
            Project3D.DesignSections(Project3D.DesignSections.GetUpperBound(0)).PileSupports(0).MyPile.GeneratePlatePositions(True, Project3D.HelicalAnchors)
        Catch ex As Exception
        End Try

        ' If reading the bound throws, nds_new stays 0 and the "nds_new > nds" checks below skip
        ' the tab and the selection.
        Dim nds_new As Integer
        Try
            nds_new = DesignSections().GetUpperBound(0)
            If nds_new > nds Then
                ' Each page hosts a FormMainNew for the section index, and tabFormHash maps the
                ' page to that form so deleteDesignSection can renumber its nSectionCur later.
                Dim newTabform As New FormMainNew(nds_new)
                Dim newTab As New TabPage(Project3D.DesignSections(nds_new).Name)
                newTab.Controls.Add(newTabform)
                newTabform.Dock = DockStyle.Fill
                TabControlDesignSection.TabPages.Add(newTab)
                TabControlDesignSection.SelectTab(newTab)
                ' The section keeps a reference to the page that shows it.
                Project3D.DesignSections(nds_new).TabContainer = newTab
                tabFormHash.Add(newTab, newTabform)
            End If
        Catch ex As Exception
        End Try
        Try
            If nds_new > nds Then
                ' The list is rebuilt before the new row is selected, because the old list has no
                ' row at nds_new.
                Update_DesignSectionElegant(LST_Sections, Project3D.DesignSections)
                LST_Sections.SelectedIndices.Clear()
                LST_Sections.SelectedIndices.Add(nds_new)
                nDesignSection = nds_new
            End If
        Catch ex As Exception
        End Try
        Try
            ' This also runs when nothing was added; nds_new is then the current last index, so
            ' the GUI shows the last section.
            Update_TreeALL(TREE_ALL, False, 0, True)
            UpdateNewGUIdesignSection(Project3D.DesignSections(nds_new), Project3D.DesignSections(nds_new).Stages(Project3D.DesignSections(nds_new).StageCur))
        Catch ex As Exception
        End Try
        ' Outside every Try, so a failure in refreshViews reaches the caller.
        refreshViews()
    End Sub

    Private Sub MNU_Section_Add_Click(sender As Object, e As EventArgs) Handles MNU_Section_Add.Click, btnDesignSectionAdd.Click
        ' A new section copied from the last one (addNewDesignSection with no base section).
        addNewDesignSection(-1)
        ' The new section is the last element, so its view is added at the upper bound.
        AddNewViewForDS(Project3D.DesignSections.GetUpperBound(0))
        updateSectionListImages()
    End Sub

    Private Sub MNU_Section_AddAsNew_Click(sender As Object, e As EventArgs) Handles MNU_Sections_AddAsNew.Click
        ' With no selection (nDesignSection = -1) section 0 is used as the base.
        Dim BaseDSindex As Integer = Math.Max(nDesignSection, 0)
        addNewDesignSection(BaseDSindex)
        AddNewViewForDS(Project3D.DesignSections.GetUpperBound(0))
        updateSectionListImages()
    End Sub

    Private Sub deleteDesignSection()
        Dim nds As Integer
        ' iaaa counts the sections found linked to the one being deleted; -1 means none was found.
        Dim ia As Integer = -1, iaa As Integer = -1, iaaa As Integer = -1
        Dim msg As String = "", msg2 As String = "", msg3 As String = ""
        Dim bMyValue As Boolean
        Try
            If LangNumber = 1 Then
                msg3 = MyProgName & ": Avviso"
                msg = "Questa azione cancellerà permanentemente questa sezione." & vbCrLf
                msg = msg & "Vuoi proseguire?"
            Else
                msg3 = MyProgName & ": WARNING"
                msg = "This action will permanently DELETE this section." & vbCrLf
                msg = msg & "Do you really want to proceed?"
            End If
            ' nds first holds the answer to the question, and is then reused for the upper bound.
            nds = MsgBox(msg, MsgBoxStyle.YesNo, msg3)

            Dim DS_Orig As Integer = nDesignSection
            ' An empty array, grown by one with ReDim Preserve for each linked section found.
            Dim DS_Index(-1) As Integer
            If nds = vbYes Then
                nds = DesignSections().GetUpperBound(0)
                ' nds > 0 requires at least two sections; when only one exists, nothing is
                ' deleted.
                If nds > 0 Then
                    Try
                        For ia = 0 To nds
                            If ia = DS_Orig Then
                                Continue For
                            End If
                            ' A section that links to the one being deleted blocks the deletion;
                            ' the loop collects every such index so the message can list them all.
                            If Project3D.DesignSections(ia).LinkToDesignSection And Project3D.DesignSections(ia).LinkIndex = DS_Orig Then
                                iaaa = iaaa + 1
                                ReDim Preserve DS_Index(iaaa)
                                DS_Index(iaaa) = ia
                            End If
                        Next ia
                    Catch ex As Exception
                    End Try
                    If iaaa >= 0 Then
                        ' The listed rows are numbered from 0 by their position in DS_Index, not
                        ' by section index.
                        For ia = 0 To iaaa
                            msg2 = msg2 & CStr(ia) & ": Name: " & Project3D.DesignSections(DS_Index(ia)).Name & vbCrLf
                        Next ia
                        If LangNumber = 1 Then
                            msg3 = "Attenzione: non è possibile eliminare la design section"
                            msg = "non è possibile eliminare la design section corrente perchè le seguenti design section sono collegate a" & vbCrLf
                            msg = msg & "sono collegate a essa" & vbCrLf
                            msg = msg & msg2
                        Else
                            msg3 = "WARNING: Cannot delete Design Section"
                            msg = "Cannot delete current design section because" & vbCrLf
                            msg = msg & "the following design sections are linked to it:" & vbCrLf
                            msg = msg & msg2
                        End If
                        MsgBox(msg, MsgBoxStyle.OkOnly, msg3)
                        Exit Sub
                    Else
                        Try
                            TabControlDesignSection.Focus() ' Mono: not in a page that goes (see clearTabs)
                            ' Pages are matched by caption while the section to delete is still in
                            ' the array and its name can be read.
                            For Each tb As TabPage In TabControlDesignSection.TabPages
                                If tb.Text = Project3D.DesignSections(DS_Orig).Name Then
                                    tabFormHash.Remove(tb)
                                    TabControlDesignSection.TabPages.Remove(tb)
                                End If
                            Next
                        Catch ex As Exception
                        End Try

                        ' Deleting the last element only trims the array and moves the list
                        ' selection to section 0.
                        If DS_Orig = nds Then
                            ReDim Preserve Project3D.DesignSections(nds - 1)
                            LST_Sections.SelectedIndices.Clear()
                            LST_Sections.SelectedIndices.Add(0)
                        Else
                            ' Every later section is copied one place down over its predecessor;
                            ' e.g. deleting 1 of sections 0..4 moves 2, 3, 4 to 1, 2, 3 and the
                            ' trim leaves upper bound 3.
                            For ia = nDesignSection To nds - 1
                                ' The link flag and index are read from the source before the copy
                                ' and written back after it, so the moved section keeps its own
                                ' link whatever Copy_DesignSection sets.
                                bMyValue = Project3D.DesignSections(ia + 1).LinkToDesignSection
                                iaa = Project3D.DesignSections(ia + 1).LinkIndex
                                Copy_DesignSection(Project3D.DesignSections(ia + 1), Project3D.DesignSections(ia), True, True, True, True, True, True, True, True, True, True)
                                Project3D.DesignSections(ia).LinkToDesignSection = bMyValue
                                Project3D.DesignSections(ia).LinkIndex = iaa
                                ' Links to sections past the deleted one follow them down; a link
                                ' to 4 becomes 3 when 1 is deleted.
                                If Project3D.DesignSections(ia).LinkIndex > DS_Orig Then
                                    Project3D.DesignSections(ia).LinkIndex -= 1
                                End If
                                If Project3D.DesignSections(ia).LinkIndex < 0 Or Project3D.DesignSections(ia).LinkIndex = ia Then
                                    'Questo codice è stato inserito in quanto a volte veniva creata un link non valido
                                    'come quando linkIndex = IA
                                    Project3D.DesignSections(ia).LinkToDesignSection = False
                                    Project3D.DesignSections(ia).LinkIndex = 0
                                End If
                            Next ia
                            ReDim Preserve Project3D.DesignSections(nds - 1)
                            LST_Sections.SelectedIndices.Clear()
                            ' nds - 1 is the new upper bound, so the selection stays in range and
                            ' now shows the section that moved into the deleted slot.
                            LST_Sections.SelectedIndices.Add(Math.Min(nds - 1, nDesignSection))
                        End If

                        'Update index of tabcontrolcurrent
                        Try
                            ' Tab forms showing sections past the deleted one lower their
                            ' nSectionCur by one so they still show the same section; a page
                            ' missing from tabFormHash throws and ends the loop.
                            For ia = 0 To TabControlDesignSection.TabPages.Count - 1
                                iaa = tabFormHash(TabControlDesignSection.TabPages(ia)).nSectionCur
                                If iaa > DS_Orig Then
                                    tabFormHash(TabControlDesignSection.TabPages(ia)).nSectionCur = Math.Max(0, iaa - 1)
                                End If
                            Next
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        Try
            ' Reached after a cancel or a completed delete; the linked-sections case leaves
            ' through Exit Sub before this.
            Update_DesignSectionElegant(LST_Sections, Project3D.DesignSections)
        Catch ex As Exception
        End Try
        Try
            Update_TreeALL(TREE_ALL, False, 0, True)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub MNU_Section_DEL_Click(sender As Object, e As EventArgs) Handles MNU_Section_DEL.Click, btnDeleteSection.Click
        deleteDesignSection()
        updateSectionListImages()
    End Sub

    Private Sub MNU_Section_VIEW_Click(sender As Object, e As EventArgs) Handles MNU_Section_VIEW.Click, btnDesignSectionView.Click, LST_Sections.DoubleClick
        ' nDesignSection is -1 when nothing is selected, and then the handler does nothing.
        If nDesignSection >= 0 Then
            Try
                Dim actualCaption As String = Project3D.DesignSections(nDesignSection).Name
                Dim indTab As Integer = -1
                ' If a page with the section's name is already open it is selected and the handler
                ' returns; only otherwise is a new view made.
                For Each singleTab As TabPage In TabControlDesignSection.TabPages
                    indTab += 1
                    If singleTab.Text = actualCaption Then
                        singleTab.Focus()
                        TabControlDesignSection.SelectTab(indTab)
                        Return
                    End If
                Next singleTab
                newDesignSectionView()

            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub BTN_SPT_Click(sender As Object, e As EventArgs) Handles SPLT_SPT.ButtonClick
        ' When GetValues returns True every section is reset; the SPT picker and the views are
        ' refreshed either way.
        If New FRM_SPT(nDesignSection, 0).GetValues Then
            ResetALLDesignSections(DesignSections)
        End If

        Update_SPTListElegant(CBX_SPTS, Project3D.SPT_Records)
        refreshViews()
    End Sub

    Private Sub BTN_CPT_Click(sender As Object, e As EventArgs) Handles BTN_CPT.ButtonClick
        ' The editor opens on the section's log: row 0 of the picker is "Not assigned".
        If New FRM_CPT(CBX_CPTs.SelectedIndex - 1).GetvaluesB Then
            ResetALLDesignSections(DesignSections)
        End If

        Update_CPTListElegant(CBX_CPTs, Project3D.CPTlogs)
        refreshViews()
        Me.Invalidate()
    End Sub

    Private Sub SPLT_DCP_Click(sender As Object, e As EventArgs) Handles SPLT_DCP.ButtonClick
        ' Takes the selected section and the picker row minus one as the DCP record, as for CPT
        ' above.
        If New FRM_DCP(nDesignSection, CBX_DCP_Index.SelectedIndex - 1).GetValues Then
            ResetALLDesignSections(DesignSections)
        End If

        Update_DCPListElegant(CBX_DCP_Index, Project3D.DCP_Records)
        refreshViews()
        Me.Invalidate()
    End Sub

    ' The materials form edits copies and, on OK, writes them back and resets every section itself.
    Private Sub SPLT_Materials_Click(sender As Object, e As EventArgs) Handles SPLT_Materials.ButtonClick
        Dim F As New FRM_StructuralMaterials(0, 0, False)
        refreshViews()
    End Sub

    Private Sub btnSteel_Click(sender As Object, e As EventArgs) Handles btnSteel.Click
        Dim F As New FRM_StructuralMaterials(0, 0, False, True)
        refreshViews()
    End Sub

    Private Sub btnMaterialConcrete_Click(sender As Object, e As EventArgs) Handles btnMaterialConcrete.Click
        ' Differs from the steel button only in the second argument, 1 instead of 0.
        Dim F As New FRM_StructuralMaterials(0, 1, False, True)
        refreshViews()
    End Sub

    Private Sub BTN_SPT_Clone_DS_Click(sender As Object, e As EventArgs) Handles BTN_SPT_Clone_DS.Click
        'GetMyDSParent
        Dim NDS As Integer = DesignSections().GetUpperBound(0)
        Dim nSPTmax = -1

        ' With no SPT list or an empty one nothing is changed.
        If Project3D.SPT_Records Is Nothing Then
            Exit Sub
        End If

        nSPTmax = Project3D.SPT_Records.Count - 1
        If nSPTmax < 0 Then Return

        Dim nDSparent As Integer = nDesignSection
        nDSparent = GetMyDSparent(Project3D.DesignSections, nDSparent)
        ' The parent is set to record 0 before any copies are made, so each copy of it starts from
        ' record 0 before its own SPTindex is set.
        Project3D.DesignSections(nDSparent).SPTindex = 0
        ExamineAllLinks(nDSparent, Project3D.DesignSections)    'verifico se la SPT corrente è linkata a altre Design Section, in modo tale da spostarmi alla nuova sezione linkata
        If nSPTmax > 0 Then
            For ia = 1 To nSPTmax
                ADD_DesignSection(Project3D.DesignSections, nDSparent, True)
                NDS = DesignSections().GetUpperBound(0)
                Project3D.DesignSections(NDS).SPTindex = ia
                ' The copies take the parent's name before it is renamed below, so they carry no
                ' double suffix; e.g. with parent "A" and records "B1", "B2" the copy is "A-SPT
                ' B2".
                Project3D.DesignSections(NDS).Name = Project3D.DesignSections(nDSparent).Name & "-SPT " & Project3D.SPT_Records(ia).Name
            Next ia
            ' The parent's new name starts from section 0's name, not from its own.
            Project3D.DesignSections(nDSparent).Name = Project3D.DesignSections(0).Name & "-SPT " & Project3D.SPT_Records(0).Name
            Update_DesignSectionElegant(LST_Sections, Project3D.DesignSections)
            LST_Sections.SelectedIndices.Clear()
            ' The last copy made becomes the selected section; no tab pages are added for the
            ' copies here.
            LST_Sections.SelectedIndices.Add(NDS)
            nDesignSection = NDS
            Try
                Update_TreeALL(TREE_ALL, False, 0, True)
            Catch ex As Exception
            End Try
        End If
        ' This runs also with a single record, so the parent is renamed even when no copies were
        ' made.
        Project3D.DesignSections(nDSparent).Name = Project3D.DesignSections(0).Name & "-SPT " & Project3D.SPT_Records(0).Name
        refreshViews()
    End Sub

    Private Sub RBTN_Results_Axial_Click(sender As Object, e As EventArgs) Handles RBTN_Results_Axial.Click
        Dim NDS As Integer = nDesignSection
        Dim bMyValue As Boolean = RBTN_Results_Axial.Pressed
        Dim nKey As Integer = 28

        If bMyValue = True Then
            ' Sets flag 28 of DrawMyResults to the button's pressed state, as the one-line form
            ' for flag 41 below does.
            DrawMyResults(nKey) = True
        ElseIf bMyValue = False Then
            DrawMyResults(nKey) = False
        End If

        Try
            refreshViews()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RBTN_Results_Axial_Ult_Click(sender As Object, e As EventArgs) Handles RBTN_Results_Axial_Ult.Click
        DrawMyResults(41) = RBTN_Results_Axial_Ult.Pressed
        refreshViews()
    End Sub

    Private Sub RBTN_Results_Settlement2_PressedChanged(sender As Object, e As EventArgs) Handles RBTN_Results_Settlement2.Click
        Dim NDS As Integer = nDesignSection
        Dim bMyValue As Boolean = RBTN_Results_Settlement2.Pressed
        Dim nKey As Integer = 24

        If bMyValue = True Then
            ' Same pattern as the axial button, for flag 24.
            DrawMyResults(nKey) = True
        ElseIf bMyValue = False Then
            DrawMyResults(nKey) = False
        End If

        Try
            refreshViews()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RBTN_LoadTestData_PressedChanged(sender As Object, e As EventArgs) Handles RBTN_LoadTestData.Click
        Dim NDS As Integer = nDesignSection
        Dim bMyValue As Boolean = RBTN_LoadTestData.Pressed
        Dim nKey As Integer = 36

        If bMyValue = True Then
            ' Same pattern, for flag 36.
            DrawMyResults(nKey) = True
        ElseIf bMyValue = False Then
            DrawMyResults(nKey) = False
        End If

        Try
            refreshViews()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The views are redrawn only when the options dialog returns True.
        If New FRM_SPT_BearingAnalysisOptions().GetValues Then
            refreshViews()
        End If
    End Sub


    Private Sub BTN_LoadTests_Click(sender As Object, e As EventArgs) Handles BTN_LoadTests.Click
        ' Opens the axial load-test records for the selected section, with the picker row minus
        ' one as the record.
        If New FRM_LoadTest(nDesignSection, CBX_LoadTest.SelectedIndex - 1).GetValues Then
            ResetALLDesignSections(DesignSections)
        End If

        Update_LoadTestListElegant(CBX_LoadTest, LoadTestRecords)
        refreshViews()
    End Sub

    Private Sub CBX_LoadTest_UserChangeIndex(sender As Object, e As EventArgs) Handles CBX_LoadTest.SelectedIndexChanged
        ' Skipped while the controls are being filled from the stage, so filling does not write
        ' back into the stage.
        If MyTabsAreUpdatingNow Then Exit Sub

        Try
            ' The choice is stored on the current stage of the parent section, not of the selected
            ' one.
            Dim myDS As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            Dim oldindex As Integer = Project3D.DesignSections(myDS).Stages(Project3D.DesignSections(myDS).StageCur).LoadTestIndex
            Dim myIndex As Integer = CBX_LoadTest.SelectedIndex - 1
            ' Reselecting the stored entry writes nothing and does not redraw.
            If oldindex = myIndex Then Exit Sub
            Project3D.DesignSections(myDS).Stages(Project3D.DesignSections(myDS).StageCur).LoadTestIndex = myIndex
            ' myIndex + 1 is the selected row again; its text is put back into the box.
            Dim stext As String = CBX_LoadTest.Items(myIndex + 1)
            CBX_LoadTest.Text = stext

            refreshViews()
            Me.Invalidate()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BTN_LatTests_Click(sender As Object, e As EventArgs) Handles BTN_LatTests.Click
        ' The extra True makes the same dialog work on the lateral records, listed from
        ' LoadTestRecordsLat.
        If New FRM_LoadTest(nDesignSection, CBX_LateralLoadTest.SelectedIndex - 1, True).GetValues Then
            ResetALLDesignSections(DesignSections)
        End If

        Update_LoadTestListElegant(CBX_LateralLoadTest, LoadTestRecordsLat)
        refreshViews()
    End Sub

    Private Sub CBX_LateralLoadTest_UserChangeIndex(sender As Object, e As EventArgs) Handles CBX_LateralLoadTest.SelectedIndexChanged
        If MyTabsAreUpdatingNow Then Exit Sub

        Try
            ' As for the axial test, the index is stored on the parent's current stage.
            Dim myDS As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            Dim myIndex As Integer = CBX_LateralLoadTest.SelectedIndex - 1
            ' An unchanged index writes nothing and skips the redraw.
            If Project3D.DesignSections(myDS).Stages(Project3D.DesignSections(myDS).StageCur).LateralLoadIndex = myIndex Then Exit Sub
            Project3D.DesignSections(myDS).Stages(Project3D.DesignSections(myDS).StageCur).LateralLoadIndex = myIndex

            refreshViews()
            Me.Invalidate()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CHK_PerformSettlement_Clicked(sender As Object, e As EventArgs) Handles CHK_PerformSettlement.Click, CHK_SETTLE_USEOPT.Click, CHK_DefineCapfromPY.Click, CHK_Settlement_IncludeCorrosion.Click
        ' One handler for four boxes: the sender picks the single field of H that changes, and the
        ' lambda is handed to SetDesignStageSettings.
        SetDesignStageSettings(Sub(H)
                                   If sender Is CHK_PerformSettlement Then H.PerformSettlementAnalysis = CHK_PerformSettlement.Checked
                                   If sender Is CHK_SETTLE_USEOPT Then H.Settlement_UseForOptimization = CHK_SETTLE_USEOPT.Checked
                                   If sender Is CHK_DefineCapfromPY Then H.DefineCapFromSettlement = CHK_DefineCapfromPY.Checked
                                   If sender Is CHK_Settlement_IncludeCorrosion Then H.Settlement_IncludeCorrosion = CHK_Settlement_IncludeCorrosion.Checked
                               End Sub)
    End Sub

    Private Sub CHK_PerformSettlement_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_PerformSettlement.CheckedChanged
        ' The settlement options and parameters are open only while settlement analysis is on; this
        ' also follows the box when it is filled from the stage.
        PAN_SETTLEMENT.Visible = CHK_PerformSettlement.Checked
        RGB_Settlement.Enabled = CHK_PerformSettlement.Checked
    End Sub

    Private Sub TOG_SETTLE_Clicked(sender As Object, e As EventArgs) Handles TOG_SETTLE_DEFAULT.Click, TOG_SETTLE_ONEIL.Click
        ' The toggle's Tag is the settlement curve code: 0 default methods, 1 FHWA/O'Neil-Reese.
        SetDesignStageSettings(Sub(H) H.SettlementAnalysisCurves = CInt(sender.Tag))
        ' The split button shows the images of the toggle just chosen.
        SPLT_SETTLEMENT_METHOD.DefaultLargeImage = sender.DefaultLargeImage
        SPLT_SETTLEMENT_METHOD.DefaultSmallImage = sender.DefaultSmallImage
    End Sub

    ''' <summary>
    ''' Runs on LostFocus, and also when Enter is pressed in the box. Text that is not a number puts
    ''' back the stored value.
    ''' </summary>
    Private Sub TXT_Settlement_Validated(sender As Object, e As System.EventArgs) Handles TXT_Rm.LostFocus, TXT_yMax.LostFocus, TXT_Settlement_Aeff.LostFocus
        ' No write-back while the boxes are being filled from the stage.
        If MyTabsAreUpdatingNow Then Exit Sub
        Dim nParent As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        ' The stage index is taken from the selected section's StageCur and used on the parent's
        ' stages.
        Dim Hcur = Project3D.DesignSections(nParent).Stages(Project3D.DesignSections(nDesignSection).StageCur).HelicalSettings
        ' Any sender other than TXT_Rm and TXT_yMax reads Settlement_Aeffect.
        Dim oldval As Double = If(sender Is TXT_Rm, Hcur.Settlement_Shaft_RM, If(sender Is TXT_yMax, Hcur.Settlement_Ymax, Hcur.Settlement_Aeffect))
        Dim newval As Double
        Try
            ' Converting text that is not a number throws, and the Catch writes the stored value
            ' back into the box; e.g. "abc" puts 2.5 back.
            newval = sender.Text
        Catch
            sender.Text = oldval
            Exit Sub
        End Try
        ' An unchanged value writes nothing, so the LostFocus that follows an Enter does not write
        ' again.
        If newval = oldval Then Exit Sub
        SetDesignStageSettings(Sub(H)
                                   If sender Is TXT_Rm Then H.Settlement_Shaft_RM = newval
                                   If sender Is TXT_yMax Then H.Settlement_Ymax = newval
                                   If sender Is TXT_Settlement_Aeff Then H.Settlement_Aeffect = newval
                               End Sub)
    End Sub
    Private Sub TXT_Settlement_KeyPressed(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TXT_Rm.KeyDown, TXT_yMax.KeyDown, TXT_Settlement_Aeff.KeyDown
        ' Enter runs the same check; the handler does not read its event argument, so Nothing is
        ' passed.
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then TXT_Settlement_Validated(sender, Nothing)
    End Sub

    Private Sub BTN_PY_Criteria_Click(sender As Object, e As EventArgs) Handles BTN_PY_Criteria.Click
        ' Every section is reset and redrawn only when the criteria dialog returns True.
        If New FRM_PileCriteria().GetVals Then
            ResetALLDesignSections(DesignSections)
            refreshViews()
        End If
    End Sub

    Private Sub TOG_LAT_ANALYSIS_TYPE_Clicked(sender As Object, e As EventArgs) Handles TOG_LAT_DEFINED.Click, TOG_LAT_PUSHOVER.Click, TOG_LAT_DYNAMIC.Click
        ' The toggle's Tag is the lateral analysis type: 0 static, 1 pushover, 2 dynamic.
        SetDesignStageSettings(Sub(H) H.LateralAssume.AnalysisType = CInt(sender.Tag))
        ' The split button shows the text and images of the chosen toggle.
        SPLT_LAT_ANALYSIS_TYPE.Text = sender.Text
        SPLT_LAT_ANALYSIS_TYPE.DefaultLargeImage = sender.DefaultLargeImage
        SPLT_LAT_ANALYSIS_TYPE.DefaultSmallImage = sender.DefaultSmallImage
    End Sub

    Private Sub BTN_LATERAL_ASSUME_Click(sender As Object, e As EventArgs) Handles BTN_LATERAL_ASSUME.Click
        ' The dialog writes the assumptions of the parent section's current stage (or of all its
        ' stages and sections, as chosen in it) and resets their results itself.
        Dim nParent As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        If New FRM_LateralPileAnalysis(nParent, Project3D.DesignSections(nDesignSection).StageCur).GetValues Then
            refreshViews()
        End If
    End Sub

    Private Sub CBX_LAT_UserChangeIndex(sender As Object, e As EventArgs) Handles CBX_LAT_FIXITY.SelectedIndexChanged, CBX_MomentXX.SelectedIndexChanged, CBX_MomentYY.SelectedIndexChanged, CBX_LAT_LOADTYPE.SelectedIndexChanged
        ' SelectedIndex is -1 while a list is cleared or has no selection, and then nothing is
        ' written.
        If MyTabsAreUpdatingNow OrElse sender.SelectedIndex < 0 Then Exit Sub
        ' The list indexes follow the stored values as UpdateHelicalPileAnalysisSettings shows them:
        ' 1 = fixed head, moment directions offset by one (-1, 0, 1), 1 = cyclic loading.
        SetDesignStageSettings(Sub(H)
                                   If sender Is CBX_LAT_FIXITY Then H.LateralAssume.HeadIsFixedForRotation = (CBX_LAT_FIXITY.SelectedIndex = 1)
                                   If sender Is CBX_MomentXX Then H.LateralAssume.MomentDirectionXX = CBX_MomentXX.SelectedIndex - 1
                                   If sender Is CBX_MomentYY Then H.LateralAssume.MomentDirectionYY = CBX_MomentYY.SelectedIndex - 1
                                   If sender Is CBX_LAT_LOADTYPE Then H.LateralAssume.IsCyclicLoading = (CBX_LAT_LOADTYPE.SelectedIndex = 1)
                               End Sub)
        ' The cycle-count box is shown only for cyclic loading.
        If sender Is CBX_LAT_LOADTYPE Then TXT_LAT_NoCycles.Visible = (CBX_LAT_LOADTYPE.SelectedIndex = 1)
    End Sub

    ''' <summary>
    ''' Runs on LostFocus, and also when Enter is pressed in the box. Text that is not a number puts
    ''' back the stored count.
    ''' </summary>
    Private Sub TXT_LAT_NoCycles_Validated(sender As Object, e As System.EventArgs) Handles TXT_LAT_NoCycles.LostFocus
        If MyTabsAreUpdatingNow Then Exit Sub
        Dim nParent As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        ' Read from the parent's stage, indexed by the selected section's StageCur, as for the
        ' settlement boxes.
        Dim oldval As Integer = Project3D.DesignSections(nParent).Stages(Project3D.DesignSections(nDesignSection).StageCur).HelicalSettings.LateralAssume.NoCycles
        Dim newval As Integer
        Try
            newval = TXT_LAT_NoCycles.Text
        Catch
            TXT_LAT_NoCycles.Text = oldval
            Exit Sub
        End Try
        ' An unchanged count writes nothing, so a LostFocus after Enter does not write twice.
        If newval = oldval Then Exit Sub
        SetDesignStageSettings(Sub(H) H.LateralAssume.NoCycles = newval)
    End Sub
    Private Sub TXT_LAT_NoCycles_KeyPressed(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TXT_LAT_NoCycles.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then TXT_LAT_NoCycles_Validated(sender, Nothing)
    End Sub

    Private Sub TabControlDesignSection_MouseUp(sender As Object, e As MouseEventArgs) Handles TabControlDesignSection.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' A right click opens CNTM_Tab at the cursor, converted to screen coordinates.
            CNTM_Tab.Show(TabControlDesignSection.PointToScreen(New Point(e.X, e.Y)))
            Return
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            ' A left click does nothing while a file is being opened; otherwise the GUI is filled
            ' from nDesignSection and that row selected in the list.
            If FileIsBeingOpened Then Return
            Try
                Dim myDS As Integer = nDesignSection
                Dim mystage As Integer = Project3D.DesignSections(myDS).StageCur
                UpdateNewGUIdesignSection(Project3D.DesignSections(myDS), Project3D.DesignSections(myDS).Stages(mystage))
                LST_Sections.SelectedIndices.Clear()
                LST_Sections.SelectedIndices.Add(myDS)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub TabControlDesignSection_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControlDesignSection.SelectedIndexChanged
        If FileIsBeingOpened Then Return
        Try
            Dim myTab As Integer = TabControlDesignSection.SelectedIndex
            ' The section whose name equals the selected page's caption becomes current; with
            ' duplicate names the first wins, and with no match nDesignSection keeps its old
            ' value.
            For itemp = 0 To Project3D.DesignSections.GetUpperBound(0)
                If TabControlDesignSection.TabPages(myTab).Text = Project3D.DesignSections(itemp).Name Then
                    nDesignSection = itemp
                    Exit For
                End If
            Next
            Dim myDS As Integer = nDesignSection
            Dim mystage As Integer = Project3D.DesignSections(myDS).StageCur
            UpdateNewGUIdesignSection(Project3D.DesignSections(myDS), Project3D.DesignSections(myDS).Stages(mystage))
            LST_Sections.SelectedIndices.Clear()
            LST_Sections.SelectedIndices.Add(myDS)
            refreshViews()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ToolStripMenuItem1_Click_1(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        Try
            ' The last remaining page cannot be closed; only the page and its tabFormHash entry
            ' go, the section itself stays.
            If TabControlDesignSection.TabPages.Count > 1 Then
                Dim currentTab As TabPage = TabControlDesignSection.SelectedTab
                Dim myidex As Integer = TabControlDesignSection.SelectedIndex
                tabFormHash.Remove(currentTab)
                ' The selection moves to the previous page before removal, or stays on page 0 when
                ' the first page is closed.
                TabControlDesignSection.SelectedIndex = Math.Max(myidex - 1, 0)
                TabControlDesignSection.TabPages.Remove(currentTab)
            End If
        Catch ex As Exception
        End Try
    End Sub


    Private Sub CHK_OptimizeDepth_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_OptimizeDepth.CheckedChanged
        ' Depth step and maximum depth can be edited only while depth optimisation is on.
        TXT_DepthStep.Enabled = CHK_OptimizeDepth.Checked
        TXT_MaxDepth.Enabled = CHK_OptimizeDepth.Checked
    End Sub

    Private Sub CHK_OptimizeDepth_Click(sender As Object, e As EventArgs) Handles CHK_OptimizeDepth.Click
        ' OtherStagesToo is fixed at True, so the flag goes to every stage of the parent, 0 to
        ' Stages.Count - 1, and the single-stage range set just above is replaced.
        Dim OtherStagesToo As Boolean = True
        Dim nDSp As Integer
        Dim nStageSelected As Integer, bValueToSet As Boolean
        Dim ia As Integer, iaa As Integer, iStage As Integer
        Try
            nDSp = nDesignSection
            nDSp = GetMyDSparent(Project3D.DesignSections, nDSp)
            nStageSelected = Project3D.DesignSections(nDesignSection).StageCur
            bValueToSet = CHK_OptimizeDepth.Checked
            ia = Project3D.DesignSections(nDesignSection).StageCur
            iaa = ia
            If OtherStagesToo Then
                ia = 0
                iaa = Project3D.DesignSections(nDSp).Stages.Count - 1
            End If
            Try
                For iStage = ia To iaa
                    Project3D.DesignSections(nDSp).Stages(iStage).HelicalSettings.PerformDepthAnalysis = bValueToSet
                Next iStage
            Catch ex As Exception
            End Try

            Try
                ' The tree is refreshed for the parent and the stage that was selected, not for
                ' every stage changed.
                Update_GenTreeStageAssumptions(nDSp, nStageSelected, Project3D.DesignSections, TREE_ALL)
            Catch ex As Exception
            End Try

        Catch ex As Exception
        End Try
        ' Outside the outer Try, so links are examined and views redrawn even after a failure
        ' above.
        ExamineAllLinks(nDSp, Project3D.DesignSections)
        refreshViews()
        Me.Invalidate()
    End Sub

    Private Sub TXT_MaxDepth_Validated(sender As Object, e As EventArgs) Handles TXT_MaxDepth.Validated
        If MyTabsAreUpdatingNow Then Exit Sub
        Dim nDSp As Integer
        Dim nCs As Integer, NewLimitations As Boolean
        Try
            Dim ia As Integer, iaa As Integer
            nDSp = nDesignSection
            nDSp = GetMyDSparent(Project3D.DesignSections, nDSp)
            nCs = Project3D.DesignSections(nDesignSection).StageCur
            ' The depth goes to stage 0 first and is then copied to every stage of the parent, so
            ' all stages share one maximum depth.
            Project3D.DesignSections(nDSp).Stages(0).HelicalSettings.MaxDepth = CDbl(TXT_MaxDepth.Value)
            For ia = 0 To Project3D.DesignSections(nDSp).Stages.Count - 1
                Project3D.DesignSections(nDSp).Stages(ia).HelicalSettings.MaxDepth = Project3D.DesignSections(nDSp).Stages(0).HelicalSettings.MaxDepth
            Next ia

            iaa = nDesignSection
            ' CheckLinkedDS_Limitations returns a section index and sets NewLimitations; when
            ' True, that section also gets the depth on each of its stages.
            iaa = CheckLinkedDS_Limitations(Project3D.DesignSections, nDSp, nCs, 0, NewLimitations, "TXT_MaxDepth.LostFocus", True, False)
            If NewLimitations = True Then
                Project3D.DesignSections(iaa).Stages(0).HelicalSettings.MaxDepth = CDbl(TXT_MaxDepth.Value)
                For ia = 0 To Project3D.DesignSections(nDSp).Stages.Count - 1
                    Project3D.DesignSections(iaa).Stages(ia).HelicalSettings.MaxDepth = Project3D.DesignSections(iaa).Stages(0).HelicalSettings.MaxDepth
                Next ia
            End If
            Update_GenTreeStageAssumptions(nDSp, nCs, Project3D.DesignSections, TREE_ALL)
        Catch ex As Exception
        End Try
        ExamineAllLinks(nDSp, Project3D.DesignSections)
        refreshViews()
        Me.Invalidate()
    End Sub

    Private Sub TXT_MaxDepth_KeyPressed(sender As Object, e As KeyEventArgs) Handles TXT_MaxDepth.KeyDown
        Try
            ' Key value 13 is Enter, which applies the value at once.
            If e.KeyValue.ToString = "13" Then
                TXT_MaxDepth_Validated(sender, Nothing)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TXT_MaxDepth_ValueChanged(sender As Object, e As EventArgs) Handles TXT_MaxDepth.ValueChanged
        ' Every value change runs the full validation, so the depth is written on each step; the
        ' MyTabsAreUpdatingNow check stops this while the control is filled from the stage.
        TXT_MaxDepth_Validated(sender, e)
    End Sub
End Class
