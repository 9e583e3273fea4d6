' Keeps the main form's section list, data-source pickers and views in step with the Project3D
' model. User actions (picker changes, the project-info and units controls, the move-model button)
' write into the design section or its parent, then call Invalidate. The Invalidated handler
' Me_Invalidate then rebuilds the results list, the tree and each picker from the model, and
' selects the stored index in each picker. The flag MyTabsAreUpdatingNow is shared: the units and
' picker handlers return at once while it is True, and Me_Invalidate clears it at its end. Picker
' rows are offset from stored indices: the boring list starts at record 1, and the other pickers
' put "Not assigned" first.
Option Explicit On
Imports System.IO

Partial Public Class FRM_Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shown water level; BTN_MoveModel_Click sets it from the parent section's current stage after
    ''' the level form is disposed.
    ''' </summary>
    Private WithEvents RTXT_Water_Left As Elegant.Ui.NumericUpDown


    ''' <summary>
    ''' Rebuilds the section list from scratch, one row per design section, with "-" in every value
    ''' column until the section is calculated. Column headers are rebuilt from their Tag plus the
    ''' force unit. A failure there, such as the list having fewer than five columns, is swallowed
    ''' so the rows are still filled.
    ''' </summary>
    Private Sub Update_DesignSectionElegant(ByRef L As ListView, ByRef DS() As DesignSection)
        Dim SI As Integer
        Dim NewL As ListViewItem
        Dim MyText As String
        Dim spt() As String

        L.Items.Clear()

        Try
            L.Columns(1).Text = L.Columns(1).Tag & " (" & GeneralInfo().UnitF & ")"
            L.Columns(2).Text = L.Columns(2).Tag & " (" & GeneralInfo().UnitF & ")"
            L.Columns(3).Text = L.Columns(3).Tag & " (" & GeneralInfo().UnitF & ")"
            L.Columns(4).Text = L.Columns(4).Tag & " (" & GeneralInfo().UnitF & ")"

        Catch ex As Exception

        End Try

        ReDim spt(5)
        For SI = 0 To DS.GetUpperBound(0)
            ' A blank name is replaced by a single space in the model itself, not only in the row.
            If DS(SI).Name = "" Then DS(SI).Name = " "
            MyText = SI & ": " & DS(SI).Name
            ' Sections linked to another one get extra spaces after the index, so they read as
            ' indented under it, e.g. "3:     Name".
            If DS(SI).LinkToDesignSection And DS(SI).LinkIndex >= 0 Then
                MyText = SI & ":     " & DS(SI).Name
            End If
            spt(0) = MyText
            spt(1) = "-"
            spt(2) = "-"
            spt(3) = "-"
            spt(4) = "-"
            spt(5) = "-"
            ' Forces are rounded to 1 decimal and the stress ratio to 3; the Double results become
            ' text through implicit conversion.
            If DS(SI).IsCalculated Then
                spt(1) = Math.Round(DS(SI).FmaxComp, 1)
                spt(2) = Math.Round(DS(SI).RmaxComp, 1)
                spt(3) = Math.Round((DS(SI).FmaxTension), 1)
                spt(4) = Math.Round((DS(SI).RmaxTension), 1)
                spt(5) = Math.Round(DS(SI).STRmax, 3)

            End If
            NewL = New ListViewItem(spt)
            L.Items.Add(NewL)
        Next

        updateSectionListImages()
        Ribbon_Dynamic_PostProcess.Enabled = False

    End Sub

    ''' <summary>
    ''' Overwrites existing rows in place (L.Items(SI) = ...) rather than adding them, so the list
    ''' must already hold a row per section, as Update_DesignSectionElegant builds. It adds
    ''' deflection, lateral force and moment columns; column 5 keeps its header.
    ''' </summary>
    Private Sub Update_DesignSectionElegantResults(ByRef L As ListView, ByRef DS() As DesignSection)
        Dim SI As Integer
        Dim NewL As ListViewItem
        Dim MyText As String
        Dim spt(8) As String

        ' Any error, such as a missing row or a section with no pile supports, jumps to L0. Rows
        ' after it are left as they were, but the list images are still refreshed.
        On Error GoTo L0
        L.Columns(1).Text = L.Columns(1).Tag & " (" & Project3D.GeneralInfo.UnitF & ")"
        L.Columns(2).Text = L.Columns(2).Tag & " (" & Project3D.GeneralInfo.UnitF & ")"
        L.Columns(3).Text = L.Columns(3).Tag & " (" & Project3D.GeneralInfo.UnitF & ")"
        L.Columns(4).Text = L.Columns(4).Tag & " (" & Project3D.GeneralInfo.UnitF & ")"
        L.Columns(6).Text = L.Columns(6).Tag & " (" & Project3D.GeneralInfo.UnitD & ")"
        L.Columns(7).Text = L.Columns(7).Tag & " (" & Project3D.GeneralInfo.UnitF & ")"
        L.Columns(8).Text = L.Columns(8).Tag & " (" & Project3D.GeneralInfo.UnitM & ")"
        For SI = 0 To DS.GetUpperBound(0)
            MyText = SI & ": " & DS(SI).Name
            If DS(SI).LinkToDesignSection And DS(SI).LinkIndex >= 0 Then
                MyText = SI & ":     " & DS(SI).Name
            End If
            spt(0) = MyText

            spt(1) = "-"
            spt(2) = "-"
            spt(3) = "-"
            spt(4) = "-"
            spt(5) = "-"
            spt(6) = "-"
            spt(7) = "-"
            spt(8) = "-"
            If DS(SI).IsCalculated Then
                spt(1) = Math.Round(DS(SI).FmaxComp, 1)
                spt(2) = Math.Round(DS(SI).RmaxComp, 1)
                ' When RallComp_PY is positive, the smaller of it and RmaxComp is shown. For
                ' example, RmaxComp 120.44 and RallComp_PY 95.27 give 95.3.
                If DS(SI).RallComp_PY > 0 Then
                    spt(2) = Math.Round(Math.Min(DS(SI).RmaxComp, DS(SI).RallComp_PY), 1)
                End If

                spt(3) = Math.Round((DS(SI).FmaxTension), 1)
                spt(4) = Math.Round((DS(SI).RmaxTension), 1)
                spt(5) = Math.Round(DS(SI).STRmax, 3)

                ' Lateral results come from the first pile support only, rounded to the project's
                ' digit count for each quantity.
                spt(6) = Math.Round(DS(SI).PileSupports(0).MyRes.LateralCritical.DX, Project3D.GeneralInfo.RoundDX)
                spt(7) = Math.Round(DS(SI).PileSupports(0).MyRes.LateralCritical.Fx, Project3D.GeneralInfo.RoundF)
                spt(8) = Math.Round(DS(SI).PileSupports(0).MyRes.LateralCritical.M, Project3D.GeneralInfo.RoundM)

            End If
            NewL = New ListViewItem(spt)
            L.Items(SI) = NewL
        Next

L0:

        updateSectionListImages()

    End Sub


    ''' <summary>
    ''' Redraws the selected tab's three views. Each view is looked up in its own table keyed by tab
    ''' page and tried separately, so a missing entry or a failed drawing in one does not stop the
    ''' others.
    ''' </summary>
    Private Sub refreshViews()

        TabControlDesignSection.Update()
        Try
            If TabControlDesignSection.TabPages.Count > 0 Then tabFormHash(TabControlDesignSection.SelectedTab).UpdateDrawing()

        Catch ex As Exception

        End Try

        Try
            If TabControlDesignSection.TabPages.Count > 0 Then tabFormHashPlan(TabControlDesignSection.SelectedTab).UpdateDrawing()
        Catch ex As Exception

        End Try

        Try
            If TabControlDesignSection.TabPages.Count > 0 Then tabFormHash3D(TabControlDesignSection.SelectedTab).update3DGraphics()
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Lists borings from index 1 on, skipping entry 0, so combo row r is boring r + 1;
    ''' Me_Invalidate and ListBoringDS_UserChangeIndex apply that offset.
    ''' </summary>
    Friend Shared Sub Update_BoringListElegant(ByRef L As Elegant.Ui.ComboBox, ByRef B As List(Of Boring))
        Dim BI As Integer
        Dim MyText As String

        L.Items.Clear()

        For BI = 1 To B.Count - 1
            MyText = BI & ": " & B(BI).Name
            L.Items.Add(MyText)

        Next
    End Sub
    ''' <summary>
    ''' Row 0 is "Not assigned" and record i sits at row i + 1; a Nothing list leaves only that row.
    ''' The CPT, DCP, load-test and torque-profile builders below follow the same layout.
    ''' </summary>
    Friend Shared Sub Update_SPTListElegant(ByRef L As Elegant.Ui.ComboBox, ByRef B As List(Of SPT_Record))
        Dim BI As Integer
        Dim MyText As String

        L.Items.Clear()

        L.Items.Add("Not assigned")

        If Not B Is Nothing Then
            For BI = 0 To B.Count - 1
                MyText = B(BI).Name
                L.Items.Add(MyText)

            Next
        End If
    End Sub
    Private Sub Update_CPTListElegant(ByRef L As Elegant.Ui.ComboBox, ByRef B As List(Of CPTlog))
        Dim BI As Integer
        Dim MyText As String

        L.Items.Clear()

        L.Items.Add("Not assigned")

        If Not B Is Nothing Then
            For BI = 0 To B.Count - 1
                MyText = B(BI).Name
                L.Items.Add(MyText)
            Next
        End If
    End Sub
    Friend Shared Sub Update_DCPListElegant(ByRef L As Elegant.Ui.ComboBox, ByRef B As List(Of DCP_Record))
        Dim BI As Integer
        Dim MyText As String

        L.Items.Clear()

        L.Items.Add("Not assigned")

        If Not B Is Nothing Then
            For BI = 0 To B.Count - 1
                MyText = B(BI).Name
                L.Items.Add(MyText)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same layout over an array; Me_Invalidate uses it for both the vertical and lateral load-test
    ''' pickers.
    ''' </summary>
    Private Sub Update_LoadTestListElegant(ByRef L As Elegant.Ui.ComboBox, ByRef B() As LoadTest)
        Dim BI As Integer
        Dim MyText As String

        L.Items.Clear()

        L.Items.Add("Not assigned")
        If Not B Is Nothing Then
            For BI = 0 To B.GetUpperBound(0)
                MyText = B(BI).Name

                L.Items.Add(MyText)

            Next
        End If
    End Sub
    Private Sub Update_TorqueProfileListElegant(ByRef L As Elegant.Ui.ComboBox, ByRef B() As TorqueFactorProfile)
        Dim BI As Integer
        Dim MyText As String

        L.Items.Clear()

        L.Items.Add("Not assigned")
        If Not B Is Nothing Then
            For BI = 0 To B.GetUpperBound(0)
                MyText = B(BI).Name


                L.Items.Add(MyText)

            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs on every Invalidate, which is how the handlers in this file refresh the form. Each step
    ''' sits in its own Try, so a failure (no current section, a bad index) skips only that step.
    ''' </summary>
    Private Sub Me_Invalidate(sender As Object, e As EventArgs) Handles Me.Invalidated
        Dim nDSparent As Integer
        Try
            Update_DesignSectionElegantResults(LST_Sections, Project3D.DesignSections)
        Catch ex As Exception

        End Try
        Try
            ' The tree is rebuilt only when UpdateGenTreeNow is set. The request flags and item
            ' are reset afterwards so the next invalidate does not rebuild it again.
            If UpdateGenTreeNow Then
                Update_TreeALL(TREE_ALL, UpdateTreeAll, UpdateTreeItem, True)
                UpdateTreeItem = 0
                UpdateGenTreeNow = False
                UpdateTreeAll = False
                updateSectionListImages()
            End If
        Catch ex As Exception

        End Try
        Dim sc As Integer

        Try
            sc = Project3D.DesignSections(nDesignSection).StageCur
            UpdateNewGUIdesignSection(Project3D.DesignSections(nDesignSection), Project3D.DesignSections(nDesignSection).Stages(sc))
        Catch ex As Exception

        End Try
        Try
            ' The stored BoringIndex counts from 1 and the combo skips boring 0, so BoringIndex 3,
            ' for example, selects row 2.
            nDSparent = Project3D.DesignSections(nDesignSection).BoringIndex - 1
            Update_BoringListElegant(ListBoringDS, Project3D.Borings)
            ListBoringDS.SelectedIndex = nDSparent

        Catch ex As Exception

        End Try
        Try
            ' Stored record indices count from 0, with -1 for none. Adding 1 steps over the "Not
            ' assigned" row, so -1 selects that row.
            nDSparent = Project3D.DesignSections(nDesignSection).SPTindex
            Update_SPTListElegant(CBX_SPTS, Project3D.SPT_Records)
            CBX_SPTS.SelectedIndex = nDSparent + 1
        Catch ex As Exception

        End Try
        Try
            nDSparent = Project3D.DesignSections(nDesignSection).CPTindex
            Update_CPTListElegant(CBX_CPTs, Project3D.CPTlogs)
            CBX_CPTs.SelectedIndex = nDSparent + 1
        Catch ex As Exception

        End Try

        Try
            nDSparent = Project3D.DesignSections(nDesignSection).DCP_Index
            Update_DCPListElegant(CBX_DCP_Index, Project3D.DCP_Records)
            CBX_DCP_Index.SelectedIndex = nDSparent + 1
        Catch ex As Exception

        End Try
        Try
            ' Load-test indices are stored per stage and are read from the section's current
            ' stage.
            nDSparent = Project3D.DesignSections(nDesignSection).Stages(Project3D.DesignSections(nDesignSection).StageCur).LoadTestIndex
            Update_LoadTestListElegant(CBX_LoadTest, MOD_3D_Project.LoadTestRecords())
            CBX_LoadTest.SelectedIndex = nDSparent + 1
        Catch ex As Exception

        End Try
        Try
            nDSparent = Project3D.DesignSections(nDesignSection).Stages(Project3D.DesignSections(nDesignSection).StageCur).LateralLoadIndex
            Update_LoadTestListElegant(CBX_LateralLoadTest, MOD_3D_Project.LoadTestRecordsLat())
            CBX_LateralLoadTest.SelectedIndex = nDSparent + 1
        Catch ex As Exception

        End Try
        Try
            nDSparent = Project3D.DesignSections(nDesignSection).TorqueFactorProfile
            Update_TorqueProfileListElegant(CBX_TorqueProfile, TorqueInstallationProfiles)
            CBX_TorqueProfile.SelectedIndex = nDSparent + 1
        Catch ex As Exception

        End Try
        ' Cleared only after every picker has been filled and selected.
        MyTabsAreUpdatingNow = False
        Me.Focus()
    End Sub


    Private Sub btnProjectInfo_Click(sender As Object, e As EventArgs) Handles btnProjectInfo.Click
        Dim OptLaunchProjecData As Boolean
        OptLaunchProjecData = True
        HandleProjectInfoChange(OptLaunchProjecData)
    End Sub

    ''' <summary>
    ''' Takes project information from the current section's MyInfo back into GeneralInfo and every
    ''' section, and converts units if they changed. The unit system is remembered from section 0
    ''' before anything is copied, so the comparison below can detect a change.
    ''' </summary>
    Private Sub HandleProjectInfoChange(ByRef OptLaunchProjectData As Boolean)
        Dim UsMem As Integer
        Dim ds As Integer

        UsMem = Project3D.DesignSections(0).MyInfo.UnitSystem


        ' Location data flows from GeneralInfo into the section before the ProjectData form gets
        ' MyInfo, then from MyInfo back out after it.
        CopyProjectInfoLocationData(Project3D.GeneralInfo, Project3D.DesignSections(nDesignSection).MyInfo)
        CopyProjectInfoLocationData(Project3D.GeneralInfo, Project3D.DesignSections(nDesignSection).ProjectInfo)

        If OptLaunchProjectData Then
            ' The form is built on the section's MyInfo; the lines after read the description and
            ' unit system back from that object.
            Dim FrmProjectData As New ProjectData(Project3D.DesignSections(nDesignSection).MyInfo, nDesignSection)


        End If

        If Project3D.DesignSections(nDesignSection).MyInfo.Description = "" Then Project3D.DesignSections(nDesignSection).MyInfo.Description = " "
        Project3D.GeneralInfo.Description = Project3D.DesignSections(nDesignSection).MyInfo.Description

        CopyProjectInfoLocationData(Project3D.DesignSections(nDesignSection).MyInfo, Project3D.GeneralInfo)
        CopyProjectInfoLocationData(Project3D.DesignSections(nDesignSection).MyInfo, Project3D.DesignSections(nDesignSection).ProjectInfo)

        ' Every section's MyInfo takes the current section's description.
        For ds = 0 To Project3D.DesignSections.GetUpperBound(0)
            Project3D.DesignSections(ds).MyInfo.Description = Project3D.DesignSections(nDesignSection).MyInfo.Description
            Project3D.DesignSections(nDesignSection).ProjectInfo.Description = Project3D.DesignSections(nDesignSection).MyInfo.Description
        Next

        Try

            If Project3D.DesignSections(nDesignSection).MyInfo.UnitSystem <> UsMem Then
                ' UnitSystem is 1-based and ModifyUnitsNew takes 0-based systems, so going from
                ' system 1 to 2 passes 0 and 1.
                ModifyUnitsNew(UsMem - 1, (Project3D.DesignSections(nDesignSection).MyInfo.UnitSystem - 1), UnitConvert, True, Project3D.DesignSections, True)
                SetUpAllDefaultRebars(Rebars(), Project3D.GeneralInfo, Project3D)
                ' The conversion takes GeneralInfo from section 0; the edited info goes back on it.
                CopyProjectInfoLocationData(Project3D.DesignSections(nDesignSection).MyInfo, Project3D.GeneralInfo)
            End If
        Catch ex As Exception

        End Try

        Invalidate()

    End Sub

    ''' <summary>
    ''' Converts the project to the unit system picked in the Units list, as a unit change in the
    ''' project information dialog does (list index = UnitSystem - 1).
    ''' </summary>
    Private Sub listMeasurementUnits_SelectedIndexChanged(sender As Object, e As EventArgs) Handles listMeasurementUnits.SelectedIndexChanged
        If MyTabsAreUpdatingNow Then Exit Sub
        ' The list index is UnitSystem - 1, so index + 1 equal to the stored system means no
        ' change, e.g. UnitSystem 2 with row 1.
        Dim UsMem As Integer = GeneralInfo.UnitSystem
        If listMeasurementUnits.SelectedIndex + 1 = UsMem Then Exit Sub
        ' Converts every design section from the old system to the picked one, then rebuilds the
        ' default rebars for the new units before redrawing.
        ModifyUnitsNew(UsMem - 1, listMeasurementUnits.SelectedIndex, UnitConvert, True, Project3D.DesignSections, True)
        SetUpAllDefaultRebars(Rebars(), Project3D.GeneralInfo, Project3D)
        refreshViews()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Removes the report XML folder on close. Its files go first, because Directory.Delete without
    ''' the recursive flag fails on a non-empty folder. A subfolder or a locked file makes it throw,
    ''' and the error is swallowed.
    ''' </summary>
    Private Sub FRM_Main_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            If Directory.Exists(Reports.xmlPath) Then
                For Each filename As String In Directory.GetFiles(Reports.xmlPath)
                    File.Delete(filename)
                Next
                Directory.Delete(Reports.xmlPath)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Works on the parent section from GetMyDSparent, because the level data shown is read from
    ''' that section. The level form gets the current stage, the parent index and two fixed
    ''' arguments, and is disposed right after construction.
    ''' </summary>
    Private Sub BTN_MoveModel_Click(sender As Object, e As EventArgs) Handles BTN_MoveModel.Click
        'Check My parent Datum
        Dim nDSparent As Integer
        nDSparent = nDesignSection
        nDSparent = GetMyDSparent(Project3D.DesignSections, nDSparent)

        Try
            Dim sc As Integer
            sc = Project3D.DesignSections(nDesignSection).StageCur
            Dim DM = New FRM_LEVEL(sc, 2, 0, nDSparent)
            Try
                DM.Dispose()
            Catch ex As Exception

            End Try
            Try

                ' Water level of the parent's current stage; a failure only skips this display
                ' update.
                RTXT_Water_Left.Text = Project3D.DesignSections(nDSparent).Stages(sc).Water.Z
            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try

        refreshViews()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' The choice is stored on the parent section. ExamineAllLinks then runs for that parent over
    ''' all sections before the redraw and Invalidate.
    ''' </summary>
    Private Sub ListBoringDS_UserChangeIndex(sender As Object, e As EventArgs) Handles ListBoringDS.SelectedIndexChanged

        If MyTabsAreUpdatingNow Then Exit Sub
        Dim OnewI As Integer
        Dim OlditemI As Integer
        Dim myPar As Integer
        Try
            myPar = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            OlditemI = Project3D.DesignSections(myPar).BoringIndex
            ' Row r stands for boring r + 1 because the list skips boring 0, so row 0 stores
            ' BoringIndex 1.
            OnewI = ListBoringDS.SelectedIndex + 1
            ' An unchanged choice stops here, so re-selecting the stored row does no work.
            If OlditemI = OnewI Then Exit Sub
            Project3D.DesignSections(myPar).BoringIndex = OnewI

            ExamineAllLinks(myPar, Project3D.DesignSections)
            refreshViews()
            Me.Invalidate()

        Catch ex As Exception

        End Try
    End Sub


    Private Sub CBX_SPTS_UserChangeIndex(sender As Object, e As EventArgs) Handles CBX_SPTS.SelectedIndexChanged

        If MyTabsAreUpdatingNow Then Exit Sub
        Dim OnewI As Integer
        Dim OlditemI As Integer
        Dim myPar As Integer
        Try

            myPar = GetMyDSparent(Project3D.DesignSections, nDesignSection)

            OlditemI = Project3D.DesignSections(myPar).SPTindex
            ' Row 0 is "Not assigned", so row r stores index r - 1 and row 0 stores -1.
            OnewI = CBX_SPTS.SelectedIndex - 1
            If OlditemI = OnewI Then Exit Sub
            Project3D.DesignSections(myPar).SPTindex = OnewI


            Dim NewFirst As String
            ' Shows the chosen row's text in the box; OnewI + 1 is the row just picked.
            NewFirst = CBX_SPTS.Items(OnewI + 1)
            CBX_SPTS.Text = NewFirst

            ExamineAllLinks(myPar, Project3D.DesignSections)
            refreshViews()
            Me.Invalidate()

        Catch ex As Exception

        End Try
    End Sub

    ' The CPT and DCP pickers, as the SPT picker: row r is record r-1 ("Not assigned" gives -1),
    ' stored on the parent section.
    Private Sub CBX_CPTs_UserChangeIndex(sender As Object, e As EventArgs) Handles CBX_CPTs.SelectedIndexChanged, CBX_DCP_Index.SelectedIndexChanged
        If MyTabsAreUpdatingNow Then Exit Sub
        Try
            Dim myPar As Integer = GetMyDSparent(Project3D.DesignSections, nDesignSection)
            ' sender is an Object, so SelectedIndex is bound late; both combos share the
            ' row-to-index rule.
            Dim n As Integer = sender.SelectedIndex - 1
            With Project3D.DesignSections(myPar)
                ' The If operator reads CPTindex or DCP_Index according to which combo raised the
                ' event. An equal value exits before links are re-examined.
                If n = If(sender Is CBX_CPTs, .CPTindex, .DCP_Index) Then Exit Sub
                If sender Is CBX_CPTs Then .CPTindex = n Else .DCP_Index = n
            End With
            ExamineAllLinks(myPar, Project3D.DesignSections)
            refreshViews()
            Me.Invalidate()
        Catch ex As Exception

        End Try
    End Sub


End Class
