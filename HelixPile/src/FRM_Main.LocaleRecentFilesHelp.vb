' Keeps the main form's language, title bar, recent-file list and stage settings in step with the
' loaded project. A language change re-localizes this form, its popup menus and each
' design-section tab, then rebuilds the title, stage tab names, trees, views and report strings.
' Recent files live in a list that the text file beside the executable reloads and saves in order,
' with the most recent entry last and at most ten entries added through AddRecentFile. Both
' recent-file views are rebuilt from that list after each change. Opening a project runs
' OpenAFile, which loads the XML and then hands off to WrapUpOpenFile to rebuild every section
' view. The stage-setting handlers ask whether to apply the change to all stages, write it into
' the parent design section's stages, and then re-examine links and refresh views.
Imports System.Configuration
Imports System.Threading
Imports System.Xml.Serialization
Imports DeepEx
Imports DeepEx2
Imports Elegant.Ui
Imports dx = netDxf
Imports GMap.NET
Imports GMap.NET.MapProviders
Imports ZedGraph
Imports System.Math
Imports System.IO
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports MitaRen

Imports System.IO.Compression
Imports MathNet.Numerics
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers


Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Localizes this form first, then the items of each popup menu under this form's name, then
    ''' every design-section tab that hosts a FormMainNew, so child views follow the same language.
    ''' </summary>
    Private Sub InitFormLocale()

        Call MOD_Localization.InitFormLocale(Me)

        For Each ctrl As System.Windows.Forms.Control In Me.PopupMenu1.Items
            RecursiveInitFormLocale(ctrl, Me.Name)
        Next
        For Each ctrl As System.Windows.Forms.Control In Me.PopupMenu2.Items
            RecursiveInitFormLocale(ctrl, Me.Name)
        Next
        For Each ctrl As System.Windows.Forms.Control In Me.PopupMenu3.Items
            RecursiveInitFormLocale(ctrl, Me.Name)
        Next
        For Each ctrl As System.Windows.Forms.Control In Me.PopupMenu5.Items
            RecursiveInitFormLocale(ctrl, Me.Name)
        Next
        For Each ctrl As System.Windows.Forms.Control In Me.PopupMenu6.Items
            RecursiveInitFormLocale(ctrl, Me.Name)
        Next
        For Each ctrl As System.Windows.Forms.Control In Me.PopupMenu7.Items
            RecursiveInitFormLocale(ctrl, Me.Name)
        Next

        ' Initialize all FormMainNew instances to update localization

        For Each tp As System.Windows.Forms.TabPage In TabControlDesignSection.TabPages

            ' Each tab page must hold at least one control, or Controls(0) throws; only the first
            ' control is inspected.
            Dim ctrl As UserControl = tp.Controls(0)
            If TypeOf (ctrl) Is FormMainNew Then
                Dim C As FormMainNew = ctrl
                C.InitFormLocale()
            End If
        Next

    End Sub

    Private Sub listLanguages_SelectedIndexChanged(sender As Object, e As EventArgs) Handles listLanguages.SelectedIndexChanged

        Dim selLang As Lang.Language = listLanguages.SelectedItem
        Dim MSGboxTitle As String = MyProgName & ": Warning"
        Dim msgText As String = "Program not yet translated in this language."
        ' LangNumber still holds the previous language here, so the warning title follows the
        ' language being left, not the one just chosen.
        If LangNumber = 1 Then
            MSGboxTitle = MyProgName & ": Avvisso"
            msgText = "Program not yet translated in this language yet."
        End If

        ' Stores the new language before SetCurrentLanguage and InitFormLocale, which run further
        ' down and read it.
        LangNumber = selLang.id
        CurrentLanguage = selLang

        ' Ids 2, 3, 4, 5 and 7 get the untranslated warning; 0 and 1 pass silently, as do any
        ' other ids.
        Select Case LangNumber

            Case 2, 3, 4, 5, 7
                MsgBox(msgText, MsgBoxStyle.OkOnly, MSGboxTitle)
            Case 0, 1

        End Select

        Call SetCurrentLanguage(LangNumber)
        Call InitFormLocale()

        ' Tag ends up as the localized title plus version and ": ", which WrapUpOpenFile later
        ' joins to the opened file name.
        Me.Tag = Me.Text
        Me.Text = Me.Text & " (" & My.Application.Info.Version.ToString & "): "
        Me.Tag = Me.Text
        If MyProjectFilename <> "" Then
            Me.Text = Me.Text & MyProjectFilename
        Else
            Me.Text = Me.Text & "New Project"
        End If

        ' Re-copies each stage's name onto its stage tab, found through tabFormHash for the page;
        ' any mismatch between tabs and stages is swallowed so the rest of the refresh still runs.
        Try
            ' TB
            Dim nn As Integer
            Dim nd As Integer
            For Each TP As System.Windows.Forms.TabPage In TabControlDesignSection.TabPages
                nd = tabFormHash(TP).nSectionCur
                For nn = 0 To Project3D.DesignSections(nd).Stages.Count - 1
                    tabFormHash(TP).TBC_Stages.TabPages(nn).Text = Project3D.DesignSections(nd).Stages(nn).Name
                Next nn
            Next TP
        Catch ex As Exception
        End Try

        Call ResetResultDataSeriesSettingsLanguage(DrawResultsSettings, LangNumber)

        Call Update_TreeALL(TREE_ALL, True, 0, False)
        Call refreshViews()

        Call Reports.initializeStrings()

        Me.Invalidate()

    End Sub


    ''' <summary>
    ''' The timer is disabled while SaveProject runs, so a tick cannot start a second save while the
    ''' first one, or its error box, is still open.
    ''' </summary>
    Private Sub autosaveTimer_Tick(sender As Object, e As EventArgs) Handles autosaveTimer.Tick
        If AutoSave Then
            autosaveTimer.Enabled = False
            SaveProject()
            autosaveTimer.Enabled = True
            ' AutoSaveTime is in minutes; 2 gives 120000 ms and is raised to 300000, while 10
            ' gives 600000 ms. The new interval applies from the next cycle.
            autosaveTimer.Interval = Math.Max(300000, AutoSaveTime * 60 * 1000) 'at least 5 minutes.
        End If
    End Sub

    Private Sub BTN_CloseProgram_Click(sender As Object, e As EventArgs) Handles BTN_CloseProgram.Click
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Appends every line of the file, empty ones included, to recentFiles, which is not cleared
    ''' first. It then rebuilds both views. Any read error is ignored, and the views are then left
    ''' as cleared.
    ''' </summary>
    Private Sub ReadRecentFileList()

        recentDocumentControl.Items.Clear()

        Dim SPath As String = Application.StartupPath & "\recent_files.txt"
        If File.Exists(SPath) = False Then
            Exit Sub
        End If
        Dim sr As StreamReader
        Try
            sr = New StreamReader(SPath)
            Dim Line As String
            Do
                Line = sr.ReadLine()

                If (Not Line Is Nothing) Then
                    Dim RF As New RecentFile(Line)
                    recentFiles.Add(RF)
                End If

            Loop Until Line Is Nothing

            Call RearrangeRecentFiles()

        Catch ex As Exception
            ' do nothing
        Finally
            If (sr Is Nothing = False) Then
                sr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Overwrites the file with one full path per line, in list order, so ReadRecentFileList
    ''' restores the same order. Write errors are ignored.
    ''' </summary>
    Private Sub SaveRecentFileList()

        Dim sr As StreamWriter
        Dim SPath As String = Application.StartupPath & "\recent_files.txt"

        Try
            sr = New StreamWriter(SPath)

            For Each rf As RecentFile In recentFiles

                sr.WriteLine(rf.GetFullPath())

            Next

        Catch ex As Exception
            ' do nothing
        End Try
        If sr IsNot Nothing Then
            sr.Close()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the popup buttons and the recent-documents control from recentFiles. Each button
    ''' carries its RecentFile in Tag for RecentFiles_Click, and the count variable stacks the
    ''' buttons 24 pixels apart.
    ''' </summary>
    Private Sub RearrangeRecentFiles()

        Dim count = 0

        Call RecentFilesPopup.Items.Clear()
        Call recentDocumentControl.Items.Clear()

        For Each rf As RecentFile In recentFiles

            Dim BTN As New Elegant.Ui.Button()

            BTN.Text = rf.FileName
            BTN.ScreenTip.Text = rf.GetFullPath()

            BTN.Width = 293
            BTN.Height = 23
            BTN.Tag = rf

            BTN.Location = New Point(BTN.Location.Y, count * 24)

            AddHandler BTN.Click, AddressOf RecentFiles_Click

            RecentFilesPopup.Items.Add(BTN)
            recentDocumentControl.Items.Add(rf)
            count += 1
        Next

    End Sub

    ''' <summary>
    ''' An existing file is opened and then moved to the end of the list through AddRecentFile. A
    ''' missing file is reported and dropped from the list before the views are rebuilt.
    ''' </summary>
    Private Sub RecentFiles_Click(sender As Object, e As EventArgs)

        Dim BTN As Elegant.Ui.Button = CType(sender, Elegant.Ui.Button)
        Dim rf As RecentFile = CType(BTN.Tag, RecentFile)

        If File.Exists(rf.GetFullPath()) Then
            OpenAFile(rf.GetFullPath())

            AddRecentFile(rf.GetFullPath())
        Else
            MessageBox.Show("File not found")
            recentFiles.Remove(rf)
        End If


        Call RearrangeRecentFiles()

    End Sub

    ''' <summary>
    ''' Contains and Remove use RecentFile's own equality. A new entry evicts index 0, the oldest,
    ''' only when exactly 10 entries are present; a known entry is removed and appended, so the end
    ''' of the list is always the latest.
    ''' </summary>
    Private Sub AddRecentFile(filename As String)

        Dim RF As New RecentFile(filename)
        If Not recentFiles.Contains(RF) Then
            If recentFiles.Count = 10 Then
                recentFiles.RemoveAt(0)
            End If

        Else
            recentFiles.Remove(RF)  ' allow to reinsert it so that it can stay in top of list
        End If

        recentFiles.Add(RF)

        Call RearrangeRecentFiles()

    End Sub

    ''' <summary>
    ''' Unlike the popup buttons, opening from this control does not reorder the list. A missing
    ''' file is removed from both the list and the control directly.
    ''' </summary>
    Private Sub recentDocumentControl_ItemClick(sender As Object, e As RecentDocumentsControlItemClickEventArgs) Handles recentDocumentControl.ItemClick

        If e.Item IsNot Nothing Then
            Dim fullPath As String = CType(e.Item, RecentFile).GetFullPath()
            If File.Exists(fullPath) Then
                OpenAFile(fullPath)
            Else
                recentFiles.Remove(CType(e.Item, RecentFile))
                recentDocumentControl.Items.Remove(e.Item)
            End If
        End If

    End Sub


    Private Sub BTN_WhatIsNew_Click(sender As Object, e As EventArgs) Handles BTN_WhatIsNew.Click

        Dim filepath As String = ""
        Dim FPName As String
        Try
            ' ParentDirectory is joined with no separator, so it must already end with one. The
            ' path is quoted so spaces survive as a single iexplore.exe argument.
            filepath = ParentDirectory
            filepath = filepath & "TXTdata\VersionNews.htm"
            FPName = Chr(34) & filepath & Chr(34)
            Dim myProcess As New System.Diagnostics.Process()
            myProcess.StartInfo = New System.Diagnostics.ProcessStartInfo("iexplore.exe", FPName)
            myProcess.Start()
        Catch ex As Exception
            FPName = "Error opening file: " & vbNewLine
            FPName = FPName & filepath & vbNewLine
            MsgBox(FPName, MsgBoxStyle.OkOnly, "ERROR: Version News File Does Not Exist")
        End Try

    End Sub

    Private Sub BTN_OpenHelpManual_Click(sender As Object, e As EventArgs) Handles BTN_OpenHelpManual.Click
        Dim helpFilePath As String = ParentDirectory & "Doc\"
        ' Language 1 opens the Italian CHM; every other language falls back to the English one.
        If LangNumber = 1 Then
            helpFilePath = helpFilePath & "ITA\Help\help_ITA.chm"
        Else
            helpFilePath = helpFilePath & "ENG\Help\help_ENG.chm"
        End If
        Try
            Help.ShowHelp(Me, helpFilePath, "")
        Catch ex As Exception
            MsgBox("Help file could not be located:" & vbNewLine & helpFilePath, MsgBoxStyle.OkOnly, "Warning: Help file not found")
        End Try
    End Sub

    Private Sub BTN_OpenTheoryMan_Click(sender As Object, e As EventArgs) Handles BTN_OpenTheoryMan.Click
        Dim webSiteUrl As String = "https://www.vendor.example/training-materials"
        Try
            ' UseShellExecute lets the shell open the URL in the default browser instead of
            ' treating it as an executable.
            Dim psi As New ProcessStartInfo() With {.FileName = webSiteUrl, .UseShellExecute = True}
            Process.Start(psi)
        Catch ex As Exception
            MessageBox.Show("Error launching website: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub BTN_KnowledgeBase_Click(sender As Object, e As EventArgs) Handles BTN_KnowledgeBase.Click
        ' The knowledge base page of the start options (FRM_START_OPTIONS).
        Dim webSiteUrl As String = "http://www.pilesupport.example/en/helical-pile-knowledge-base"
        ' Non-helical builds point to the load-test page instead of the helical knowledge base.
        If VersionNonHelical Then webSiteUrl = "http://www.pilesupport.example/en/pile-load-tests"
        Try
            Process.Start(New ProcessStartInfo() With {.FileName = webSiteUrl, .UseShellExecute = True})
        Catch ex As Exception
            MessageBox.Show("Error launching website: " & ex.Message, "Error")
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click, Button3.Click
        ' The button's Tag is the About form's page: 0 About (Button2), 1 License Agreement (Button3).
        ' The form shows itself from its constructor.
        Dim about As New AboutForm(CInt(CType(sender, Elegant.Ui.Button).Tag))
    End Sub

    Private Sub BTN_CheckUpdates_Click(sender As Object, e As EventArgs) Handles BTN_CheckUpdates.Click
        Dim NewUpdate As New Deep_Updates
        NewUpdate.AutoCheckUpdates()
    End Sub

    ''' <summary>
    ''' Clears FileIsSaveAs to mark a plain save and writes to the current MyProjectFilename. Any
    ''' exception is shown in full rather than rethrown.
    ''' </summary>
    Public Sub SaveProject()
        FileIsSaveAs = False
        Try
            SaveXMLFileProject(MyProjectFilename)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, MyProgName & ": Error saving file", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Public Sub OpenAFile(Fname As String)
        ' FileIsBeingOpened stays True through GetFromXML until WrapUpOpenFile clears it. The
        ' stability settings are reset before the data is read.
        FileIsBeingOpened = True
        SoilsDatabaseDirectoryForStability = ExeLocation 'set the right path
        PerformStabilityCheck = VersionRelease
        GetFromXML(Fname)           'get the data from xml
        ' The name is set only after GetFromXML returns, so a load that throws leaves the previous
        ' project name in place.
        MyProjectFilename = Fname    'Set the MyProjectFileName string
        Call WrapUpOpenFile(Fname)   'sets up the data
        MyTabsAreUpdatingNow = False
        MyTabsAreUpdatingNow = False
    End Sub

    Public Sub WrapUpOpenFile(ByRef fname As String)
        TabControlDesignSection.Focus() ' Mono: not in a page that goes (see clearTabs)
        ' Tabs are cleared before section 0 is reopened, so the project must hold at least one
        ' design section.
        TabControlDesignSection.TabPages.Clear()
        Call Update_DesignSectionElegant(LST_Sections, Project3D.DesignSections)
        Call clearTabs() ' clear TAbs because we are loading a new file
        Project3D.DesignSections(0).StageCur = 0
        newDesignSectionView(0)
        Call Update_GenTree(TREE_ALL, Project3D.DesignSections, Project3D.Soils, Project3D.Borings, True, 0, False)
        Call Update_BoringListElegant(ListBoringDS, Project3D.Borings)
        Call Update_DesignSectionElegant(LST_Sections, Project3D.DesignSections)
        Call SetDefaultConcreteCodes()
        Call UpdatePileAnalysisProfileList()
        FileIsBeingOpened = False
        ' Builds the title from the Tag prepared in listLanguages_SelectedIndexChanged plus the
        ' file name, and mirrors it on the ribbon.
        Me.Text = Me.Tag.ToString & fname
        RibbonMain.Text = Me.Text
        Me.Invalidate()
        Call refreshViews()
        MyTabsAreUpdatingNow = False
    End Sub

    Private Sub CHK_Use_Custom_FS_TBSTR_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_Use_Custom_FS_TBSTR.CheckedChanged

        ' The custom factor box is editable only while the checkbox is checked.
        TXT_Tieback_FS_STR.Enabled = CHK_Use_Custom_FS_TBSTR.Checked

    End Sub
    Private Sub CHK_Use_Custom_FS_TBSTR_Click(sender As Object, e As EventArgs) Handles CHK_Use_Custom_FS_TBSTR.Click
        Dim nd As Integer
        Try
            nd = nDesignSection
            ' Stage values are written to the parent section nd, while the stage index comes from
            ' the selected section's StageCur.
            nd = GetMyDSparent(Project3D.DesignSections, nd)
            Dim ns As Integer = Project3D.DesignSections(nDesignSection).StageCur
            Dim val As Boolean = CHK_Use_Custom_FS_TBSTR.Checked
            Dim msgText As String = "Would you like to apply this change to all stages?"
            Dim MSGboxTitle As String = MyProgName & ": Warning?"
            If LangNumber = 1 Then
                MSGboxTitle = MyProgName & ": Avviso"
                msgText = "Si desidera applicare la modifica a tutte le fasi?"
            End If
            Dim change_all_stages As Boolean
            If MsgBox(msgText, MsgBoxStyle.YesNo, MSGboxTitle) = vbYes Then
                change_all_stages = True
            End If

            ' With the current stage 2 of 4 stages, "No" updates stage 2 only and "Yes" updates
            ' stages 0 to 3.
            Dim n1 = Project3D.DesignSections(nDesignSection).StageCur
            Dim n2 = n1
            If (change_all_stages) Then
                n1 = 0
                n2 = Project3D.DesignSections(nd).Stages.Count - 1
            End If

            ' A failure partway through leaves earlier stages updated and later ones unchanged,
            ' since the error is swallowed.
            Try
                For nst As Integer = n1 To n2
                    Project3D.DesignSections(nd).Stages(nst).Use_UserTiebackSTRFS = val
                Next nst
            Catch ex As Exception
            End Try

            Try
                Call Update_GenTreeStageAssumptions(nd, ns, Project3D.DesignSections, TREE_ALL)
            Catch ex As Exception
            End Try

        Catch ex As Exception
        End Try

        ' Runs even when the steps above failed, so links and views are still refreshed.
        Call ExamineAllLinks(nd, Project3D.DesignSections)
        Call refreshViews()

        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Same apply-to-current-or-all-stages flow as the tieback factor checkbox, writing the
    ''' toggle's Pressed state into each stage's HelicalSettings.
    ''' </summary>
    Private Sub CHK_UseMobAxialSTR_Click(sender As Object, e As EventArgs) Handles TOG_UseMobAxialSTR.Click
        Dim nd As Integer
        Try
            nd = nDesignSection
            nd = GetMyDSparent(Project3D.DesignSections, nd)
            Dim ns As Integer = Project3D.DesignSections(nDesignSection).StageCur
            Dim val As Boolean = TOG_UseMobAxialSTR.Pressed
            Dim msgText As String = "Would you like to apply this change to all stages?"
            Dim MSGboxTitle As String = MyProgName & ": Warning?"
            If LangNumber = 1 Then
                MSGboxTitle = MyProgName & ": Avviso"
                msgText = "Si desidera applicare la modifica a tutte le fasi?"
            End If
            Dim change_all_stages As Boolean
            If MsgBox(msgText, MsgBoxStyle.YesNo, MSGboxTitle) = vbYes Then
                change_all_stages = True
            End If

            Dim n1 = Project3D.DesignSections(nDesignSection).StageCur
            Dim n2 = n1
            If (change_all_stages) Then
                n1 = 0
                n2 = Project3D.DesignSections(nd).Stages.Count - 1
            End If

            Try
                For nst As Integer = n1 To n2
                    Project3D.DesignSections(nd).Stages(nst).HelicalSettings.UseMobAxialForSTRcheckAxial = val
                Next nst
            Catch ex As Exception
            End Try

            Try
                Call Update_GenTreeStageAssumptions(nd, ns, Project3D.DesignSections, TREE_ALL)
            Catch ex As Exception
            End Try

        Catch ex As Exception
        End Try
        Call ExamineAllLinks(nd, Project3D.DesignSections)
        Call refreshViews()

        Me.Invalidate()
    End Sub

    Private Sub CBX_PileSTRmethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_PileSTRmethod.SelectedIndexChanged
        ' Entry 0 is "Default settings" (code -1); entry i is PileSTRCodes(i - 1).
        Dim n As Integer = CBX_PileSTRmethod.SelectedIndex - 1
        ' With nothing selected SelectedIndex is -1, giving n = -2, which is ignored.
        If n >= -1 Then SetDesignStageSettings(Sub(H) H.PileSTRcode = n, Function(H) H.PileSTRcode = n)
    End Sub

    ''' <summary>
    ''' Handles both Validated and LostFocus, so it can run twice. The second run finds the clamped
    ''' value already stored and returns before prompting again.
    ''' </summary>
    Private Sub TXT_TB_FS_STR_Validated(sender As Object, e As EventArgs) Handles TXT_Tieback_FS_STR.Validated, TXT_Tieback_FS_STR.LostFocus
        Dim nd As Integer
        Dim ns As Integer
        Dim OldStagenumber As Integer
        Try
            nd = nDesignSection
            nd = GetMyDSparent(Project3D.DesignSections, nd)
            OldStagenumber = Project3D.DesignSections(nDesignSection).StageCur

            Dim SSS = CDbl(TXT_Tieback_FS_STR.Text)
            ' The factor is kept within 0.05 to 0.95. For example, 1.2 becomes 0.95 and 0 becomes
            ' 0.05. The comparison below uses the value after this clamp.
            SSS = Min(SSS, 0.95)
            SSS = Max(SSS, 0.05)
            TXT_Tieback_FS_STR.Text = SSS
            ' This early return also skips ExamineAllLinks and refreshViews, since nothing
            ' changed.
            If SSS = Project3D.DesignSections(nd).Stages(OldStagenumber).FS_TiebackSTR Then Return

            Dim msgText As String
            Dim MSGboxTitle As String
            If LangNumber = 1 Then
                MSGboxTitle = MyProgName & ": Avviso"
                msgText = "Si raccomanda di applicare questa impostazione a tutte le fasi." & vbNewLine
                msgText = msgText & "Si desidera applicare impostazione a tutte le fasi"
            Else
                MSGboxTitle = MyProgName & ": Warning"
                msgText = "It is recommended to apply this setting for all stages." & vbNewLine
                msgText = msgText & "Would you like to apply this setting for all stages?"
            End If
            Dim Result As Integer = MsgBox(msgText, MsgBoxStyle.YesNo, MSGboxTitle)

            Dim n1 = Project3D.DesignSections(nDesignSection).StageCur
            Dim n2 = n1
            If (Result = vbYes) Then
                n1 = 0
                n2 = Project3D.DesignSections(nd).Stages.Count - 1
            End If

            Try
                For ns = n1 To n2
                    Project3D.DesignSections(nd).Stages(ns).FS_TiebackSTR = SSS
                Next ns
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' Input that CDbl cannot parse restores the stored factor; if that read fails too, 0.6
            ' is shown.
            Try
                TXT_Tieback_FS_STR.Text = Project3D.DesignSections(nd).Stages(OldStagenumber).FS_TiebackSTR
            Catch exx As Exception
                TXT_Tieback_FS_STR.Text = 0.6
            End Try
        End Try

        Call ExamineAllLinks(nd, Project3D.DesignSections)
        Call refreshViews()

        Me.Invalidate()

    End Sub

    Private Sub TXT_TB_FS__STR_KeyPressed(sender As Object, e As KeyEventArgs) Handles TXT_Tieback_FS_STR.KeyDown
        Try
            ' Key value 13 is Enter, which triggers validation without leaving the box; the event
            ' args are not used by the validation handler.
            If e.KeyValue.ToString = "13" Then
                TXT_TB_FS_STR_Validated(sender, Nothing)
            End If
        Catch ex As Exception
        End Try
    End Sub


    Public Sub AdjustForCountrySettings()
        ' Any error jumps to the end label and the rest of the routine is skipped silently.
        On Error GoTo setCountrySettings
        Dim SettingsFile As String = GetDeepEXDocumentsFolder() & "\" & TemporaryFilesDirectory & "Settings\" & "CountrySettings.TXT"
        Dim filter As Integer = 98

        Dim CountryCase As Integer
        Dim firstTime As Boolean
        If My.Computer.FileSystem.FileExists(SettingsFile) Then
            'extract data
            FileClose(filter)
            FileOpen(filter, SettingsFile, OpenMode.Input)
            ' The file's first line is taken as the country case and applied to Project3D.
            CountryCase = LineInput(filter)
            GetFirstCountrySettings(CountryCase, True, Project3D)
            FileClose(filter)
        Else
            'display a frame with countries and save the file
            firstTime = True
            ' On the first run the start-settings form supplies the country case, which is saved
            ' so later runs read it from the file.
            Dim frm As New FRM_StartSettings(firstTime)
            FileOpen(filter, SettingsFile, OpenMode.Output)
            PrintLine(filter, frm.CountryCase)
            FileClose(filter)
        End If
setCountrySettings:
    End Sub

    Private Sub BTN_Stage_Add_Click(sender As Object, e As EventArgs) Handles BTN_Stage_Add.Click
        'Add a new stage:
        Dim msgText As String
        Dim MSGboxTitle As String
        ' Count - 1 + 1 equals Count, the zero-based index of the stage to be added; with 3 stages
        ' the prompt names stage 3.
        Dim newStage As Integer = Project3D.DesignSections(nDesignSection).Stages.Count - 1 + 1
        Dim nd As Integer = nDesignSection
        nd = GetMyDSparent(Project3D.DesignSections, nd)
        If LangNumber = 1 Then
            MSGboxTitle = MyProgName & ": Aggiungere nuova fase?"
            msgText = "Quest'azione aggiungerà una nuova fase: " & newStage & vbNewLine & "Vuoi proseguire?"
        Else
            MSGboxTitle = MyProgName & ": Add new stage?"
            msgText = "This action will add a new stage: " & newStage & vbNewLine
            msgText = msgText & "Do you want to proceed?"
        End If
        Beep()
        Dim Result As Integer = MsgBox(msgText, MsgBoxStyle.YesNo, MSGboxTitle)
        If Result = vbYes Then
            ' The stage is added to the parent section nd, not the selected one. Views are
            ' refreshed even when the user declines.
            Call AddStageDS(Project3D.DesignSections, nd)
        End If
        Try
            Call refreshViews()
        Catch ex As Exception
        End Try
        Me.Invalidate()
    End Sub

    ' Declare the collection of tabs and the value you want to associate with each tab

End Class
