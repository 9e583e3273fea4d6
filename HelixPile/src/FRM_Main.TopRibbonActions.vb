' Ribbon handlers of the main form that edit the current design section, switch drawing options
' and handle files and reports. They work through shared state: Project3D.DesignSections indexed
' by nDesignSection (often through its parent index from GetMyDSparent), the section's StageCur,
' global Show_* flags and the drawMyResults slots. Most handlers change that state and then call
' refreshViews; some also call Invalidate, which raises Me_Invalidated and copies the section's
' current stage back into the controls. File handlers only open the dialogs, and the FileOk
' handlers then load or save the project and set the window title.
Imports DevExpress.XtraReports.UI

Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

#Region "Top ribbon actions"

    ''' <summary>
    ''' Handles both Validated and LostFocus, so it can run twice for one edit. The second run finds
    ''' the stored value equal to the text and leaves at the early exit, so the question is not
    ''' asked again. Stage values are read and written on the parent section nDS, while the stage
    ''' index comes from the current section's StageCur.
    ''' </summary>
    Private Sub RTXT_WallFS_Validated(sender As Object, e As System.EventArgs) Handles RTXT_Wall_STR_FS.Validated, RTXT_Wall_STR_FS.LostFocus
        Dim WS As Double
        Dim n As Integer
        Dim sMsg As String
        Dim sCaption As String
        Dim msgg As MsgBoxResult
        Dim nDS, stcur As Integer

        Dim st1st, st2nd As Integer


        Try
            nDS = nDesignSection
            nDS = GetMyDSparent(Project3D.DesignSections, nDS)
            stcur = Project3D.DesignSections(nDesignSection).StageCur

            ' The text is converted implicitly, so text that is not a number throws. The outer
            ' Catch then puts the stored value back in the box, or 1 if that read also fails.
            WS = RTXT_Wall_STR_FS.Text

            ' The factor is clamped to at least 1, and the clamped value is written back to the
            ' box. Example: 0.8 becomes 1, while 1.3 stays 1.3.
            WS = Math.Max(WS, 1)
            RTXT_Wall_STR_FS.Text = WS

            ' If the value is unchanged, nothing is asked and the links and views are not
            ' refreshed.
            If Project3D.DesignSections(nDS).Stages(stcur).FS_STR_Wall = WS Then Exit Sub
            If LangNumber = 1 Then
                sCaption = MyProgName & ": Avviso"
                sMsg = "Si raccomanda di applicare quest'impostazione a tutte le fasi." & vbCrLf
                sMsg = sMsg & "Si desidera applicare la modifica a tutte le fasi?"
            Else
                sCaption = MyProgName & ": Warning"
                sMsg = "It is recommended to apply this setting for all stages." & vbCrLf
                sMsg = sMsg & "Would you like to apply this setting for all stages?"
            End If

            msgg = MsgBox(sMsg, MsgBoxStyle.YesNo, sCaption)
            st1st = Project3D.DesignSections(nDesignSection).StageCur
            st2nd = st1st
            ' Yes widens the range to every stage of the parent section, 0 to Count-1. No keeps it
            ' to the single current stage. The current stage is inside the range either way, which
            ' is what lets the early exit fire on the next event.
            If msgg = MsgBoxResult.Yes Then
                st1st = 0
                st2nd = Project3D.DesignSections(nDS).Stages.Count - 1
            End If
            ' A failure inside the loop ends it silently, so stages before the failing index keep
            ' the new value and later ones keep the old.
            Try
                For n = st1st To st2nd
                    Project3D.DesignSections(nDS).Stages(n).FS_STR_Wall = WS
                Next
            Catch ex As Exception

            End Try

        Catch ex As Exception
            Try
                RTXT_Wall_STR_FS.Text = Project3D.DesignSections(nDS).Stages(stcur).FS_STR_Wall
            Catch ex2 As Exception
                RTXT_Wall_STR_FS.Text = 1
            End Try
        End Try
        ' Runs after a successful edit and after the error path alike.
        Call ExamineAllLinks(nDS, Project3D.DesignSections)

        Call refreshViews()
        Invalidate()
    End Sub

    ''' <summary>
    ''' KeyValue "13" is the Enter key, which applies the value as leaving the box would. The
    ''' validation handler does not read its EventArgs, so Nothing is passed.
    ''' </summary>
    Private Sub RTXT_WallFS_KeyPressed(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles RTXT_Wall_STR_FS.KeyDown
        Dim ea As System.EventArgs = Nothing
        Try
            Select Case e.KeyValue.ToString
                Case "13"
                    RTXT_WallFS_Validated(sender, ea)
            End Select
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ToolBarButton45NN_Click(sender As Object, e As System.EventArgs) Handles ToolBarButton45NN.Click
        Show_Soil_CF = ToolBarButton45NN.Pressed
        Call refreshViews()
    End Sub

    Private Sub ToolBarButton46NN_Click(sender As Object, e As System.EventArgs) Handles ToolBarButton46NN.Click
        Dim nDS As Integer

        nDS = nDesignSection
        ' The flag is mirrored into the first surface setting of the current section, not the
        ' parent, and both axes are switched together.
        Show_XY = ToolBarButton46NN.Pressed
        If Show_XY Then
            Project3D.DesignSections(nDS).SurfaceSettings(0).ShowYvalues = True
            Project3D.DesignSections(nDS).SurfaceSettings(0).ShowXvalues = True
        Else
            Project3D.DesignSections(nDS).SurfaceSettings(0).ShowYvalues = False
            Project3D.DesignSections(nDS).SurfaceSettings(0).ShowXvalues = False
        End If

        Call refreshViews()
    End Sub

    Private Sub ToolBarButton47NN_Click(sender As Object, e As System.EventArgs) Handles ToolBarButton47NN.Click
        Show_Dimensions = ToolBarButton47NN.Pressed
        Call refreshViews()
    End Sub

    Private Sub TLB_ShowAssumptions_Click(sender As Object, e As System.EventArgs) Handles TLB_ShowAssumptions.Click
        Show_Assumptions = TLB_ShowAssumptions.Pressed
        Call refreshViews()
    End Sub

    Private Sub TOG_ShowAllFactors_Click(sender As Object, e As System.EventArgs) Handles TOG_ShowAllFactors.Click
        Show_Assumptions = TOG_ShowAllFactors.Pressed
        Call refreshViews()
    End Sub

    ''' <summary>
    ''' Passes 1/1.1, about 0.909, as the factor. The next button passes 1.1, so the two buttons use
    ''' reciprocal factors on the current section's MyInfo.
    ''' </summary>
    Private Sub ToolBarButton45N_Click(sender As Object, e As System.EventArgs) Handles ToolBarButton45N.Click
        Dim Z As Double
        Z = 1.1
        Zoom_InOut(Project3D.DesignSections(nDesignSection).MyInfo, 1 / Z, Project3D.DesignSections(nDesignSection))
        Call refreshViews()

    End Sub

    Private Sub ToolBarButton46N_Click(sender As Object, e As System.EventArgs) Handles ToolBarButton46N.Click
        Dim Z As Double
        Z = 1.1
        Zoom_InOut(Project3D.DesignSections(nDesignSection).MyInfo, Z, Project3D.DesignSections(nDesignSection))
        Call refreshViews()

    End Sub

    Private Sub ToolBarButton47N_Click(sender As Object, e As System.EventArgs) Handles ToolBarButton47N.Click
        ' Only tells the command manager the pressed state of the move/zoom mode; this handler
        ' does not change the view itself.
        DeepCommandManager.PushButton("ZoomMoveButton", ToolBarButton47N.Pressed)
    End Sub

    Private Sub RibbonButton7_Click(sender As Object, e As EventArgs) Handles TOG_Zoom1to1.Click
        Try
            Dim IsSameScale As Boolean

            ' The old setting is kept so the views are redrawn only when pressing the toggle
            ' really changes SameScales.
            IsSameScale = Project3D.DesignSections(nDesignSection).GlobalXY.SameScales

            Project3D.DesignSections(nDesignSection).GlobalXY.SameScales = TOG_Zoom1to1.Pressed

            If IsSameScale <> Project3D.DesignSections(nDesignSection).GlobalXY.SameScales Then
                Call refreshViews()
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub ToolBarButton48N_Click(sender As Object, e As System.EventArgs) Handles ToolBarButton48N.Click
        ' The view window MyInfo gets all four extents from ProjectInfo, bringing the current
        ' section's view back to the project extents.
        Project3D.DesignSections(nDesignSection).MyInfo.Left = Project3D.DesignSections(nDesignSection).ProjectInfo.Left
        Project3D.DesignSections(nDesignSection).MyInfo.Right = Project3D.DesignSections(nDesignSection).ProjectInfo.Right
        Project3D.DesignSections(nDesignSection).MyInfo.Top = Project3D.DesignSections(nDesignSection).ProjectInfo.Top
        Project3D.DesignSections(nDesignSection).MyInfo.Bottom = Project3D.DesignSections(nDesignSection).ProjectInfo.Bottom

        Call refreshViews()
    End Sub

    Private Sub btnAxesOnOff_Click(sender As Object, e As System.EventArgs) Handles btnAxesOnOff.Click
        ' Two separate Try blocks let refreshViews still run if setting the flag fails.
        Try
            ShowAxes = btnAxesOnOff.Pressed
        Catch ex As Exception
        End Try
        Try
            Call refreshViews()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub BTN_AnalysisSettings_Click(sender As Object, e As System.EventArgs) Handles BTN_AnalysisSettings.Click
        Dim frmH As FRM_HelicalAnalysisSettings
        Dim stcur As Integer

        stcur = Project3D.DesignSections(nDesignSection).StageCur


        ' The dialog is built on the HelicalSettings of the current section's current stage.
        frmH = New FRM_HelicalAnalysisSettings(Project3D.DesignSections(nDesignSection).Stages(stcur).HelicalSettings, nDesignSection, stcur)

        ' Only accepted values push the stage into the GUI and request a rebuild of the general
        ' tree, starting at item 0. The views are refreshed either way.
        If frmH.GetValues Then
            UpdateNewGUIdesignSection(Project3D.DesignSections(nDesignSection), Project3D.DesignSections(nDesignSection).Stages(stcur))
            UpdateGenTreeNow = True
            UpdateTreeItem = 0
        End If

        Call refreshViews()
        Invalidate()

    End Sub

    ''' <summary>
    ''' The pile dialog of a double-click on the pile in the section view, for the section's first
    ''' pile; an accepted edit resets the section's results.
    ''' </summary>
    Private Sub BTN_EditPile_Click(sender As Object, e As EventArgs) Handles BTN_EditPile.Click
        Dim changed As Boolean
        ' Results are reset on the parent section, while the dialog gets the current section index
        ' and its current stage.
        Dim nDS As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        Dim F As New FRM_HelicalPileSupport(0, Project3D.DesignSections(nDesignSection).StageCur, nDesignSection, changed)
        F.Dispose()
        If changed Then
            ResetCalculatedDesignSection(Project3D.DesignSections(nDS), False)
            UpdateGenTreeNow = True
        End If
        refreshViews()
        Invalidate()
    End Sub

    ''' <summary>
    ''' The project's helical anchor sections; accepted edits reset every section's results.
    ''' </summary>
    Private Sub BTN_Helical_Click(sender As Object, e As EventArgs) Handles BTN_Helical.Click
        Dim F As New FRM_Helical(0, nDesignSection)
        ' Every design section's results are reset, not only the current one.
        If F.GetValues Then ResetALLDesignSections(DesignSections)
        F.Dispose()
        refreshViews()
        Invalidate()
    End Sub

    ''' <summary>
    ''' The load editor of the section's first pile (as a double-click on its loads in the section
    ''' view); accepted loads reset the section's results.
    ''' </summary>
    Private Sub BTN_EditLoads_Click(sender As Object, e As EventArgs) Handles BTN_EditLoads.Click
        Dim nDS As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
        ' The edited loads belong to the first pile support of the parent section. Index 0 must
        ' exist, or the constructor call throws.
        Dim F As New FRM_LoadGroup(Project3D.DesignSections(nDS).PileSupports(0).MyLoads, Project3D.DesignSections(nDesignSection).StageCur)
        If F.GetVals Then ResetCalculatedDesignSection(Project3D.DesignSections(nDS), False)
        F.Dispose()
        ' The tree update is requested even when the editor is cancelled.
        UpdateGenTreeNow = True
        refreshViews()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Runs only after the user accepts a file. The title is the prefix kept in the form's Tag
    ''' followed by the full path, and the ribbon shows the same text when it can.
    ''' </summary>
    Private Sub openOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        Dim nFile As String

        nFile = OpenFileDialog1.FileName
        OpenAFile(nFile)

        Text = Me.Tag.ToString & nFile
        Try
            RibbonMain.Text = Text
        Catch ex As Exception
        End Try
        OpenFileDialog1.Dispose()
    End Sub

    Private Sub saveOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        Dim nFile As String

        nFile = SaveFileDialog1.FileName

        ' MyProjectFilename is kept so later Save clicks write straight to this file without
        ' showing the dialog.
        SaveXMLFileProject(nFile)
        MyProjectFilename = nFile

        Text = Me.Tag.ToString & nFile
        SaveFileDialog1.Dispose()
    End Sub

    Private Sub BTN_Save_Click(sender As Object, e As System.EventArgs) Handles BTN_Save.Click
        ' An empty MyProjectFilename means the project has no file yet, so the dialog asks for
        ' one. The save itself happens in saveOk.
        If MyProjectFilename = "" Then
            SaveFileDialog1.AddExtension = True
            SaveFileDialog1.Filter = "(*.HELX)|*.HELX"
            ' The non-helical build saves under its own extension in place of HELX.
            If VersionNonHelical Then SaveFileDialog1.Filter = "(*.DALDADEX)|*.DALDADEX"
            SaveFileDialog1.ShowDialog()
        Else
            SaveXMLFileProject(MyProjectFilename)
        End If
    End Sub

    Private Sub BTN_SaveAs_Click(sender As Object, e As System.EventArgs) Handles BTN_SaveAs.Click
        SaveFileDialog1.AddExtension = True
        SaveFileDialog1.Filter = "(*.HELX)|*.HELX"
        If VersionNonHelical Then SaveFileDialog1.Filter = "(*.DALDADEX)|*.DALDADEX"
        SaveFileDialog1.ShowDialog()
    End Sub

    Private Sub BTN_Open_Click(sender As Object, e As System.EventArgs) Handles BTN_Open.Click
        OpenFileDialog1.Filter = "(*.HELX)|*.HELX"
        ' The non-helical build lists both its own files and HELX files.
        If VersionNonHelical Then OpenFileDialog1.Filter = "DaldaDex|*DALDADEX;*.HELX"
        OpenFileDialog1.ShowDialog()
    End Sub

    Public Sub clearTabs()
        ' Every tab except the batch testing dialog is removed. The three tab-to-form tables are
        ' cleared with them so they do not refer to closed tabs. The loop runs over a copy of the
        ' list (Mono's walks the live list and skips every other tab), with the focus on the tab
        ' control, not in a page: else Mono selects the next control while the page goes and
        ' reads the removed tab (after a message box or file dialog the focus is in the page).
        TabControlDesignSection.Focus()
        For Each tb As TabPage In TabControlDesignSection.TabPages.Cast(Of TabPage).ToList()
            If tb.Text <> "Batch testing dialog" Then
                TabControlDesignSection.TabPages.Remove(tb)
            End If
        Next
        tabFormHash.Clear()
        tabFormHashPlan.Clear()
        tabFormHash3D.Clear()
    End Sub

    Private Sub ButtonNew_Click(sender As Object, e As EventArgs) Handles ButtonNew.Click
        Call NewProject()
    End Sub

    ''' <summary>
    ''' On confirmation, the current section loses its surcharges, line loads and piles. The project
    ''' is then loaded from the default file or built in code. Either way nDesignSection goes to 0
    ''' and the tabs, section list and section view are rebuilt.
    ''' </summary>
    Private Sub NewProject()
        Dim sMsg As String
        Dim sCaption As String
        If LangNumber <> 1 Then
            sCaption = ModMain.MyProgName & ": Warning new project"
            sMsg = "This action will delete all current project data." & vbCrLf
            sMsg = sMsg & "Do you want to proceed?"
        Else
            sCaption = ModMain.MyProgName & ": Nuovo progetto"
            sMsg = "Quest'azione rimuoverà il progetto corrente." & vbCrLf
            sMsg = sMsg & "Vuoi proseguire?"
        End If
        If MessageBox.Show(sMsg, sCaption, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK Then

            Project3D.DesignSections(nDesignSection).Surcharges.Clear()
            Project3D.DesignSections(nDesignSection).LineLoads.Clear()
            Project3D.DesignSections(nDesignSection).PileSupports.Clear()


            Try
                If LangNumber <> 1 Then
                    sCaption = ModMain.MyProgName & ": Open default file"
                    sMsg = "Would you like to open the default file?" & vbCrLf
                    sMsg = sMsg & "(NO creates a hard coded default project)"
                Else
                    sCaption = ModMain.MyProgName & ": Opzione: aprire il file di default?"
                    sMsg = "Vuoi aprire il file di default?"
                End If
                If MsgBox(sMsg, MsgBoxStyle.YesNo, sCaption) = MsgBoxResult.Yes Then
                    ' Tabs are cleared before the file is loaded so no tab keeps pointing at the
                    ' old project.
                    Call clearTabs()
                    sMsg = ParentDirectory & "TXTdata\Default.HELX"
                    OpenAFile(sMsg)
                    ' An empty name makes the next Save ask for a file, so the default file is not
                    ' overwritten.
                    MyProjectFilename = ""
                    Text = Me.Tag & "New project"
                    ' Skips building the project in code. If opening the default file throws, the
                    ' Catch lets control fall through to CreateNewProject.
                    GoTo DefaultOpened
                End If
            Catch ex As Exception
            End Try
            Try
                Project3D.DesignSections(nDesignSection).StageCur = 0
                Call CreateNewProject(Project3D.DesignSections, False, True, Project3D)
                MyProjectFilename = ""
                Text = Me.Tag & "New project"
            Catch ex As Exception
                MessageBox.Show(ex.ToString, ModMain.MyProgName & ": ERROR CREATING NEW PROJECT", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
DefaultOpened:
            ' Both paths land here, so the first design section becomes current.
            nDesignSection = 0
        End If
        ' These steps are outside the If, so they also run when the user cancels.
        Call clearTabs()
        Call Update_DesignSectionElegant(LST_Sections, Project3D.DesignSections)

        Call newDesignSectionView(0)

    End Sub

    Private Sub btnDesignSectionInfo_Click(sender As Object, e As EventArgs) Handles btnDesignSectionInfo.Click, btnEditSection.Click, MNU_Sections_Edit.Click
        Dim n As Integer
        Dim tempTitle As String

        ' The name is read before the section object is built, so tabs still titled with the old
        ' name can be renamed to the name the section has afterwards.
        tempTitle = Project3D.DesignSections(nDesignSection).Name

        Dim myProjTemp As New ProjectData_DS(nDesignSection)

        Try
            ' Every tab with the old title is renamed, not only the first match.
            For n = 0 To TabControlDesignSection.TabCount - 1
                If TabControlDesignSection.TabPages(n).Text = tempTitle Then
                    TabControlDesignSection.TabPages(n).Text = Project3D.DesignSections(nDesignSection).Name
                End If
            Next
        Catch ex As Exception
        End Try

        Try
            Call Update_TreeALL(TREE_ALL, False, 0, False)
        Catch ex As Exception
        End Try
        Call refreshViews()
        Invalidate()

    End Sub

    ''' <summary>
    ''' Every Invalidate of the form copies the current section and its current stage into the GUI.
    ''' On Error Resume Next lets a missing section or stage pass without an error.
    ''' </summary>
    Private Sub Me_Invalidated(sender As Object, e As System.EventArgs) Handles Me.Invalidated
        On Error Resume Next

        UpdateNewGUIdesignSection(Project3D.DesignSections(nDesignSection), Project3D.DesignSections(nDesignSection).Stages(Project3D.DesignSections(nDesignSection).StageCur))

    End Sub

    Private Sub RBTN_Results_Sht_Wall_Click(sender As Object, e As EventArgs) Handles RBTN_Results_Sht_Wall.Click
        Dim nDS As Integer

        nDS = nDesignSection

        Dim checkButton As Boolean
        Dim ires As Integer

        ' The If/ElseIf only copies the button state into the slot, so drawMyResults(0) follows
        ' the button.
        checkButton = RBTN_Results_Sht_Wall.Pressed
        ires = 0
        If checkButton = True Then
            drawMyResults(ires) = True
        ElseIf checkButton = False Then
            drawMyResults(ires) = False
        End If
        Try
            Call refreshViews()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub RBTN_Results_WallM_Click(sender As Object, e As EventArgs) Handles RBTN_Results_PileM.Click
        Dim nDS As Integer

        nDS = nDesignSection
        Dim checkButton As Boolean
        Dim ires As Integer

        ' The slot is drawMyResults(8), set to the button state.
        checkButton = RBTN_Results_PileM.Pressed
        ires = 8
        If checkButton = True Then
            drawMyResults(ires) = True
        ElseIf checkButton = False Then
            drawMyResults(ires) = False
        End If
        Try
            Call refreshViews()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub TOG_RES_AxialLoadDistribute_Click(sender As Object, e As EventArgs) Handles TOG_RES_AxialLoadDistribution.Click
        Dim nDS As Integer

        nDS = nDesignSection
        Dim checkButton As Boolean
        Dim ires As Integer

        ' The slot is drawMyResults(42), set to the button state.
        checkButton = TOG_RES_AxialLoadDistribution.Pressed
        ires = 42

        If checkButton = True Then
            drawMyResults(ires) = True
        ElseIf checkButton = False Then
            drawMyResults(ires) = False
        End If
        Try
            Call refreshViews()
        Catch ex As Exception
        End Try


    End Sub

    Private Sub RBTN_Results_Shear_Click(sender As Object, e As EventArgs) Handles RBTN_Results_ShearPile.Click
        Dim nDS As Integer

        nDS = nDesignSection
        Dim checkButton As Boolean
        Dim ires As Integer

        ' sender.Pressed is resolved at run time by late binding, so the sender must expose
        ' Pressed or the call throws. The Try below covers only the refresh, not this read.
        checkButton = sender.Pressed
        ires = 9
        If checkButton = True Then
            drawMyResults(ires) = True
        ElseIf checkButton = False Then
            drawMyResults(ires) = False
        End If
        Try
            Call refreshViews()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RBTN_Results_Displacement_Click(sender As Object, e As EventArgs) Handles RBTN_Results_Displacement.Click
        Dim nDS As Integer

        nDS = nDesignSection
        Dim checkButton As Boolean
        Dim ires As Integer

        ' Late-bound read of Pressed, as in the shear handler. It sets drawMyResults(10).
        checkButton = sender.Pressed
        ires = 10
        If checkButton = True Then
            drawMyResults(ires) = True
        ElseIf checkButton = False Then
            drawMyResults(ires) = False
        End If
        Try
            Call refreshViews()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RRBTN_Results_Settlemen_Click(sender As Object, e As EventArgs) Handles RBTN_Results_Settlement.Click
        Dim nDS As Integer

        nDS = nDesignSection
        Dim checkButton As Boolean
        Dim ires As Integer

        ' Late-bound read of Pressed. It sets drawMyResults(49).
        checkButton = sender.Pressed
        ires = 49
        If checkButton = True Then
            drawMyResults(ires) = True
        ElseIf checkButton = False Then
            drawMyResults(ires) = False
        End If
        Try
            Call refreshViews()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RRBTN_Results_rot_Click(sender As Object, e As EventArgs) Handles RBTN_Results_Rot.Click
        Dim nDS As Integer

        nDS = nDesignSection
        Dim checkButton As Boolean
        Dim ires As Integer

        ' Late-bound read of Pressed. It sets drawMyResults(50).
        checkButton = sender.Pressed
        ires = 50
        If checkButton = True Then
            drawMyResults(ires) = True
        ElseIf checkButton = False Then
            drawMyResults(ires) = False
        End If
        Try
            Call refreshViews()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RBTN_Results_WavePressures_Click(sender As Object, e As EventArgs) Handles RBTN_Results_WavePressures.Click
        Dim nDS As Integer

        nDS = nDesignSection
        Dim checkButton As Boolean
        Dim ires As Integer

        ' The slot is drawMyResults(51), set to the button state.
        checkButton = RBTN_Results_WavePressures.Pressed
        ires = 51
        If checkButton = True Then
            drawMyResults(ires) = True
        ElseIf checkButton = False Then
            drawMyResults(ires) = False
        End If
        Try
            Call refreshViews()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RBTN_Results_FlowPressures_Click(sender As Object, e As EventArgs) Handles RBTN_Results_FlowPressures.Click
        Dim nDS As Integer

        nDS = nDesignSection
        Dim checkButton As Boolean
        Dim ires As Integer

        ' The slot is drawMyResults(52), set to the button state.
        checkButton = RBTN_Results_FlowPressures.Pressed
        ires = 52
        If checkButton = True Then
            drawMyResults(ires) = True
        ElseIf checkButton = False Then
            drawMyResults(ires) = False
        End If
        Try
            Call refreshViews()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The stresses and pressures on walls, in the slots the wall result drawings read them from
    ''' (DrawWallResults.Results*); the gradient is the flow-net slot 16 (water pressure and gradient).
    ''' </summary>
    Private Sub RBTN_Results_WallStresses_Click(sender As Object, e As EventArgs) Handles RBTN_Results_Svt_Wall.Click, RBTN_Results_Sve_Wall.Click, RBTN_Results_Wlineload.Click, RBTN_Results_WaterNet.Click, RBTN_Results_Uwall.Click, RBTN_Results_q.Click, RBTN_Results_EQ.Click, RBTN_Results_iHYD.Click
        Dim ires As Integer
        ' Select Case True takes the first Case whose condition holds, which picks the slot by
        ' which button raised the click.
        Select Case True
            Case sender Is RBTN_Results_Svt_Wall : ires = DrawWallResults.ResultsVerticalTotal
            Case sender Is RBTN_Results_Sve_Wall : ires = DrawWallResults.ResultsVerticalEffective
            Case sender Is RBTN_Results_Wlineload : ires = DrawWallResults.ResultsNetLineLoad
            Case sender Is RBTN_Results_WaterNet : ires = DrawWallResults.ResultsNetWaterPressure
            Case sender Is RBTN_Results_Uwall : ires = DrawWallResults.ResultsWaterPressure
            Case sender Is RBTN_Results_q : ires = DrawWallResults.ResultsSurchargeStresses
            Case sender Is RBTN_Results_EQ : ires = DrawWallResults.ResultsSeismicPressures
            ' RBTN_Results_iHYD is the only handled button not named above, so it reaches this
            ' branch.
            Case Else : ires = 16
        End Select
        ' Pressed is read through late binding on sender, as in the other result toggles.
        drawMyResults(ires) = sender.Pressed
        Call refreshViews()
    End Sub

    ''' <summary>
    ''' Critical, cylinder and plate results are exclusive display modes. Pressing one clears the
    ''' other two flags and unpresses their buttons. Releasing one leaves all three off; for
    ''' example, releasing Critical after pressing it shows none.
    ''' </summary>
    Private Sub TOG_ShowCritical_PressedChanged(sender As Object, e As System.EventArgs) Handles TOG_ShowCritical.Click
        Show_ResultControling = TOG_ShowCritical.Pressed
        If Show_ResultControling = True Then
            Show_ResultCylinder = False
            Show_ResultPlates = False
            TOG_ShowCylinder.Pressed = False
            TOG_ShowPlateMethod.Pressed = False
        End If
        Call refreshViews()
    End Sub

    ''' <summary>
    ''' Same exclusion as the critical toggle, with the cylinder mode as the one kept.
    ''' </summary>
    Private Sub TOG_ShowCylinder_PressedChanged(sender As Object, e As System.EventArgs) Handles TOG_ShowCylinder.Click
        Show_ResultCylinder = TOG_ShowCylinder.Pressed
        If Show_ResultCylinder = True Then
            Show_ResultControling = False
            Show_ResultPlates = False
            TOG_ShowCritical.Pressed = False
            TOG_ShowPlateMethod.Pressed = False
        End If
        Call refreshViews()
    End Sub

    ''' <summary>
    ''' Same exclusion, with the plate mode as the one kept.
    ''' </summary>
    Private Sub TOG_ShowPlateMethod_PressedChanged(sender As Object, e As System.EventArgs) Handles TOG_ShowPlateMethod.Click
        Show_ResultPlates = TOG_ShowPlateMethod.Pressed
        If Show_ResultPlates = True Then
            Show_ResultControling = False
            Show_ResultCylinder = False
            TOG_ShowCritical.Pressed = False
            TOG_ShowCylinder.Pressed = False
        End If
        Call refreshViews()
    End Sub

    ''' <summary>
    ''' Tension display is independent of the three exclusive modes, so pressing it clears nothing.
    ''' </summary>
    Private Sub TOG_ShowTension_PressedChanged(sender As Object, e As System.EventArgs) Handles TOG_ShowTension.Click
        Show_ResultTension = TOG_ShowTension.Pressed
        Call refreshViews()
    End Sub

    Private Sub TOG_ShowAllGEOcaps_Click(sender As Object, e As System.EventArgs) Handles TOG_ShowAllGEOcaps.Click
        Show_ResultAllGEOvalues = TOG_ShowAllGEOcaps.Pressed
        Call refreshViews()
    End Sub

    ''' <summary>
    ''' Combined, moment and shear ratios are exclusive in the same way. Releasing Combined only
    ''' clears its own flag.
    ''' </summary>
    Private Sub TOG_RAT_COMB_Clicked(sender As Object, e As System.EventArgs) Handles TOG_RAT_COMB.Click
        If TOG_RAT_COMB.Pressed Then
            Show_Ratio_Combined = True
            Show_Ratio_Moment = False
            Show_Ratio_Shear = False
            TOG_RAT_Moment.Pressed = False
            TOG_RAT_Shear.Pressed = False
        Else
            Show_Ratio_Combined = False
        End If
        Try
            Call refreshViews()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub RBTN_Results_STR_Click(sender As Object, e As EventArgs) Handles RBTN_Results_STR.Click
        Dim nDS As Integer

        nDS = nDesignSection
        Dim checkButton As Boolean
        Dim ires As Integer

        ' Late-bound read of Pressed. It sets drawMyResults(25).
        checkButton = sender.Pressed
        ires = 25

        If checkButton = True Then
            drawMyResults(ires) = True
        ElseIf checkButton = False Then
            drawMyResults(ires) = False
        End If
        Try
            Call refreshViews()
        Catch ex As Exception
        End Try

    End Sub

#End Region
    ''' <summary>
    ''' Handles the same Click as TOG_ShowAllFactors_Click above with the same effect. Each click
    ''' runs both handlers, setting Show_Assumptions and refreshing twice.
    ''' </summary>
    Private Sub TOG_ShowAllFactors_Clicked(sender As Object, e As EventArgs) Handles TOG_ShowAllFactors.Click

        Show_Assumptions = TOG_ShowAllFactors.Pressed
        Call refreshViews()

    End Sub

    Private Sub Transparent_ScrollBarValueChanged(sender As Object, e As Elegant.Ui.ScrollBarValueChangedEventArgs) Handles Transparent_HScrollBar1.ValueChanged

        Try
            ' The level is stored on every change. Views are redrawn only when the transparent
            ' model is on and the current section has been calculated.
            ShowTransparentLevel = Transparent_HScrollBar1.Value
            If ShowTransparentModel And Project3D.DesignSections(nDesignSection).IsCalculated Then Call refreshViews()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub BTN_ModelTransparent_Clicked(sender As Object, e As EventArgs) Handles BTN_ShowTransparent.Click

        Try
            ' The redraw needs the same two conditions as the slider, so switching the mode off
            ' redraws nothing here.
            ShowTransparentModel = BTN_ShowTransparent.Pressed
            If ShowTransparentModel And Project3D.DesignSections(nDesignSection).IsCalculated Then Call refreshViews()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub RBTN_Print_Screen_Click(sender As Object, e As EventArgs) Handles RBTN_Print_Screen.Click
        Dim MyReport As DevExpress.XtraReports.UI.XtraReport
        Dim printTool As ReportPrintTool

        ' The report is built for the current section and its current stage. Nothing is shown when
        ' no report is returned.
        MyReport = Reports.createCurrentScreenReport(nDesignSection, Project3D.DesignSections(nDesignSection).StageCur)

        If MyReport Is Nothing Then Exit Sub

        printTool = New ReportPrintTool(MyReport)
        ' The preview form does not save its window state, and it opens in the middle of the
        ' screen.
        printTool.PreviewForm.SaveState = False
        printTool.PreviewForm.StartPosition = FormStartPosition.CenterScreen

        ' The preview is modal, so the form is disposed only after the user closes it.
        printTool.ShowPreviewDialog()
        printTool.PreviewForm.Dispose()
    End Sub

    Private Sub SPLT_Reports_ButtonClick(sender As Object, e As EventArgs) Handles SPLT_Reports.ButtonClick
        Dim MyFormRep As New FRM_Reports
        ' The reports form is modal and is disposed when it closes.
        MyFormRep.ShowDialog()
        MyFormRep.Dispose()
    End Sub

    Private Sub RBTN_ShowSummary_Click(sender As Object, e As EventArgs) Handles RBTN_ShowSummary.Click, RBTN_ShowSummaryALL.Click
        ' The summary page shows itself from its constructor: the current section's tables, or
        ' those of all design sections.
        Dim summary As New FRM_SummaryPage(nDesignSection, sender Is RBTN_ShowSummary)
    End Sub

End Class
