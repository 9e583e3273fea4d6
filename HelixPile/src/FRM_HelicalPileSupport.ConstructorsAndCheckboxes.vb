' Holds the constructors and grid checks of a modal editor for a single pile support. One
' constructor only registers the form's controls in an XML document. The other two copy a support
' into the working piles MySP and MySPTemp, fill lists, grids and unit labels, then block in
' ShowDialog. After the dialog closes, they write the edits back through GetSupport only when
' GetValues is True, and may lower the section's bottom limit. When the form is first shown,
' column 3 of each section grid is enabled or cleared according to the sections on adjacent rows.
' Throughout that work, enableChanges is held False and set back to True afterwards.
Partial Public Class FRM_HelicalPileSupport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read once ShowDialog returns; only when it is True are the edits copied back and
    ''' ValuesAreChangedB reported as True.
    ''' </summary>
    Public GetValues As Boolean = False
    ''' <summary>
    ''' Taken from MySP.Index after the form has been filled.
    ''' </summary>
    Dim MySPIndex As Integer = 0
    Dim PileGraphics As New GraphicsPerformer
    ''' <summary>
    ''' Held False while the checkbox routines rewrite grid cells, and True the rest of the time.
    ''' </summary>
    Dim enableChanges As Boolean = False

    ''' <summary>
    ''' Only initialises the controls, applies the locale and records the form in the XML node; it
    ''' never shows the dialog.
    ''' </summary>
    Public Sub New(ByRef xDoc As System.Xml.XmlDocument, ByRef node As System.Xml.XmlElement)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale(Me)
        AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>
    ''' The whole edit session runs inside this constructor, so it returns only after the dialog
    ''' closes. MyCurrentSP indexes PileSupports of the parent design section, and ValuesAreChangedB
    ''' tells the caller whether anything was applied.
    ''' </summary>
    Public Sub New(ByRef MyCurrentSP As Integer, ByVal MyStage As Integer, ByVal nSectionCur1 As Integer, ByRef ValuesAreChangedB As Boolean)
        Dim ApplySuggested As Boolean
        ' This call is required by the Windows Form Designer.
        Elegant.Ui.RibbonLicenser.LicenseKey = "YOUR-LICENSE-KEY"
        InitializeComponent()
        ' The length unit is appended once per instance, for example "L" becomes "L (m)".
        DGV_L.HeaderText = DGV_L.HeaderText + " (" + GeneralInfo.UnitL + ")"
        enableChanges = True
        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale(Me)
        MyStage1 = MyStage
        nSectionCur = nSectionCur1
        ' From here on nSectionCur refers to the parent section, but the Z limits and the results
        ' shown below are still read through nSectionCur1, the index that was passed in.
        nSectionCur = GetMyDSparent(DesignSections, nSectionCur)
        UpdateMyUnits(DesignSections(nSectionCur).MyInfo)
        UpdateHelicalAnchorList()
        CBX_PileTypeDD.Items.Clear()
        ' Fills exactly nine descriptions, for indices 0 through 8.
        For i As Integer = 0 To 8
            CBX_PileTypeDD.Items.Add(Helical_Pile.GetDrilledInDescription(i))
        Next
        ' The form edits MySP; the stored pile is changed only later, through GetSupport, after
        ' the user confirms.
        DesignSections(nSectionCur).PileSupports(MyCurrentSP).MyPile.Copy(MySP)
        MySPindexNew = MyCurrentSP
        ' Remembered so that a change of install method can be detected once the dialog closes.
        MyInitPileType = DesignSections(nSectionCur).PileSupports(MyCurrentSP).MyPile.PileInstallMethod
        MyXmin = DesignSections(nSectionCur).ProjectInfo.Left
        MyXmax = DesignSections(nSectionCur).ProjectInfo.Right
        If VersionNonHelical = False Then HsectionType.Enabled = False
        If VersionNonHelical And Not VersionEnableHelicals Then
            HsectionType.Enabled = False
            HsectionType.SelectedIndex = 1
            TabControl2.TabPages.Remove(TabPage6)
        End If
        MySPTemp = New Helical_Pile
        ' Guarantees at least one length section, spanning Lfree + Lfix; for example, Lfree 5 and
        ' Lfix 15 give a single section of length 20.
        If MySP.Li.Count <= 0 Then MySP.Li.Add(New Lsection(MySP.Lfree + MySP.Lfix, 0))
        ' Each section is cloned into MySPTemp, so UpdateCheckboxStatus can read row i-1's
        ' NonHelicalIndex from MySPTemp.Li(i-1).
        For j As Integer = 1 To MySP.Li.Count
            MySPTemp.Li.Add(MySP.Li(j - 1).clone)
        Next
        MySPTemp.BelledDiam = MySP.BelledDiam
        MySPTemp.BelledHeight = MySP.BelledHeight
        MySPTemp.BelledTbase = MySP.BelledTbase
        MySPTemp.UseBelledCaisson = MySP.UseBelledCaisson
        ' Ensures the section list has at least one entry before UpdateSectionLists fills the
        ' pickers.
        If NonHelicalSections.Count = 0 Then NonHelicalSections.Add(New ConcreteCirSec("Concrete Circular 01"))
        UpdateSectionLists()
        ' A one-pixel item height with fixed sizing hides the tab headers, so the pages are
        ' switched from code rather than by the user.
        TabControl2.ItemSize = New Size(0, 1)
        TabControl2.SizeMode = TabSizeMode.Fixed
        ' Helical piles select index 0, Eulero 1 and StoneColumn 2; any other GeneralType leaves
        ' both the selection and the grid untouched.
        If MySP.IsHelical Then
            HsectionType.SelectedIndex = 0
            InitiateDataGrid()
        Else
            Select Case MySP.GeneralType
                Case enPileType.Eulero
                    HsectionType.SelectedIndex = 1
                    InitiateDataGrid()
                Case enPileType.StoneColumn
                    HsectionType.SelectedIndex = 2
                    InitiateDataGridSC(DGV_SC)
            End Select
        End If
        If LangNumber = 1 Then
            CBX_Permanent.Items(0) = "Vincolo temporaneo"
            CBX_Permanent.Items(1) = "Vincolo permanente"
        End If
        Me.Text = Me.Text + ", Stage: " & MyStage
        MyZmax = DesignSections(nSectionCur1).ProjectInfo.Top
        MyZmin = DesignSections(nSectionCur1).ProjectInfo.Bottom
        CBX_PileTypeMethod.Items.Clear()
        ' The first two entries of PileTypeStrings, indices 0 and 1, are not offered.
        For j As Integer = 2 To PileTypeStrings.GetUpperBound(0)
            CBX_PileTypeMethod.Items.Add(PileTypeStrings(j))
        Next
        UpdateFHWADFLTOpts()
        UpdateSupportForm(MySP, MyStage, DesignSections(nSectionCur1).PileSupports(MyCurrentSP).MyRes)
        UpdateResults(DesignSections(nSectionCur1).PileSupports(MyCurrentSP).MyPile, MyStage, DesignSections(nSectionCur1).PileSupports(MyCurrentSP).MyRes)
        MySPIndex = MySP.Index
        ' GetUpperBound(0) = 0 means there is only one design section, so applying to all sections
        ' would change nothing.
        If DesignSections.GetUpperBound(0) = 0 Then CHK_ApplyToALL.Visible = False
        ' Blocks here until the user closes the dialog.
        ShowDialog()
        ValuesAreChangedB = False
        If GetValues Then
            ValuesAreChangedB = True
            GetSupport(DesignSections(nSectionCur).PileSupports(MyCurrentSP).MyPile, MyStage)
            ' Plate positions are recomputed only for a helical support; the loads are then moved
            ' to the support's new X and Z.
            If DesignSections(nSectionCur).PileSupports(MyCurrentSP).IsHelical Then DesignSections(nSectionCur).UpdateAllPlatePositions(True)
            DesignSections(nSectionCur).PileSupports(MyCurrentSP).MyLoads.X = DesignSections(nSectionCur).PileSupports(MyCurrentSP).X
            DesignSections(nSectionCur).PileSupports(MyCurrentSP).MyLoads.Z = DesignSections(nSectionCur).PileSupports(MyCurrentSP).Z
            ' The margin is 10 when UnitSystem is 1 or less and 3 otherwise.
            Dim Offset As Double = 10
            If GeneralInfo.UnitSystem > 1 Then Offset = 3
            ' Lowers Bottom so that it lies at least Offset below the pile tip. For example, with
            ' Z 0, Lfix 20, Lfree 5 and Offset 10 the limit is -35, so a Bottom of -30 becomes
            ' -35, while a Bottom of -40 is left alone.
            If DesignSections(nSectionCur).ProjectInfo.Bottom > DesignSections(nSectionCur).PileSupports(MyCurrentSP).Z - DesignSections(nSectionCur).PileSupports(MyCurrentSP).Lfix - DesignSections(nSectionCur).PileSupports(MyCurrentSP).Lfree - Offset Then

                DesignSections(nSectionCur).ProjectInfo.Bottom = DesignSections(nSectionCur).PileSupports(MyCurrentSP).Z - DesignSections(nSectionCur).PileSupports(MyCurrentSP).Lfix - DesignSections(nSectionCur).PileSupports(MyCurrentSP).Lfree - Offset
                DesignSections(nSectionCur).MyInfo = DesignSections(nSectionCur).ProjectInfo
            End If
            ExamineAllLinks(nSectionCur, DesignSections)
            ' The user is asked only when the install method changed and the section does not
            ' already use the suggested settings; ApplySuggested carries the answer into the loop
            ' below.
            If MyInitPileType <> DesignSections(nSectionCur).PileSupports(MyCurrentSP).MyPile.PileInstallMethod AndAlso Not DesignSections(nSectionCur).NHsettingsAreSuggested Then
                If MsgBox("Pile type changed: Recommended analysis methods for selected pile type are different from the currently selected." & " Would you like to have the program select the recommended FHWA or AASHTO settings?", MsgBoxStyle.YesNo, "DeepFoundation") = vbYes Then
                    DesignSections(nSectionCur).ApplyAxialGeoSuggestedSettings()
                    ApplySuggested = True
                End If
            End If
            If DesignSections.GetUpperBound(0) > 0 And CHK_ApplyToALL.Checked Then
                Dim MystageTemp As Integer
                ' The loop also covers the current section, so it is written a second time, and
                ' here plate positions are updated whether or not the support is helical.
                For j As Integer = 0 To DesignSections.GetUpperBound(0)
                    MystageTemp = MyStage
                    ' The stage is clamped to each section's last stage; for example, stage 4 in a
                    ' section with three stages becomes 2.
                    MystageTemp = Math.Min(MystageTemp, DesignSections(j).Stages.Count - 1)
                    GetSupport(DesignSections(j).PileSupports(MyCurrentSP).MyPile, MystageTemp)
                    DesignSections(j).UpdateAllPlatePositions(True)
                    DesignSections(j).PileSupports(MyCurrentSP).MyLoads.X = DesignSections(j).PileSupports(MyCurrentSP).X
                    DesignSections(j).PileSupports(MyCurrentSP).MyLoads.Z = DesignSections(j).PileSupports(MyCurrentSP).Z
                    If DesignSections(j).ProjectInfo.Bottom > DesignSections(j).PileSupports(MyCurrentSP).Z - DesignSections(j).PileSupports(MyCurrentSP).Lfix - DesignSections(j).PileSupports(MyCurrentSP).Lfree - Offset Then
                        DesignSections(j).ProjectInfo.Bottom = DesignSections(j).PileSupports(MyCurrentSP).Z - DesignSections(j).PileSupports(MyCurrentSP).Lfix - DesignSections(j).PileSupports(MyCurrentSP).Lfree - Offset
                        DesignSections(j).MyInfo = DesignSections(j).ProjectInfo
                    End If
                    If ApplySuggested Then
                        DesignSections(j).ApplyAxialGeoSuggestedSettings()
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works on a new Helical_Pile filled by CopySupport and writes the result back into the object
    ''' it was given, not into DesignSections. Its members are reached late-bound. MyRES must be a
    ''' HelicalPileResults, otherwise DirectCast throws an InvalidCastException.
    ''' </summary>
    Public Sub New(ByRef MyCurrentSP As Object, ByVal MyStage As Integer, ByRef ValuesAreChangedB As Boolean, ByRef nSectionCur1 As Integer, ByRef MyRES As Object)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        MyresRef = DirectCast(MyRES, HelicalPileResults)
        DGV_L.HeaderText = DGV_L.HeaderText + " (" + GeneralInfo.UnitL + ")"
        enableChanges = True
        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale(Me)
        MyStage1 = MyStage
        nSectionCur = nSectionCur1
        nSectionCur = GetMyDSparent(DesignSections, nSectionCur)
        UpdateMyUnits(DesignSections(nSectionCur).MyInfo)
        UpdateHelicalAnchorList()
        MySP = New Helical_Pile
        MySP.CopySupport(MyCurrentSP, MySP, True, True)
        MyInitPileType = MySP.PileInstallMethod
        MyXmin = DesignSections(nSectionCur).ProjectInfo.Left
        MyXmax = DesignSections(nSectionCur).ProjectInfo.Right
        MySPTemp = New Helical_Pile
        If MySP.Li.Count <= 0 Then MySP.Li.Add(New Lsection(MySP.Lfree + MySP.Lfix, 0))
        For i1 As Integer = 1 To MySP.Li.Count
            MySPTemp.Li.Add(MySP.Li(i1 - 1).clone)
        Next
        MySPTemp.BelledDiam = MySP.BelledDiam
        MySPTemp.BelledHeight = MySP.BelledHeight
        MySPTemp.BelledTbase = MySP.BelledTbase
        MySPTemp.UseBelledCaisson = MySP.UseBelledCaisson
        If NonHelicalSections.Count = 0 Then NonHelicalSections.Add(New ConcreteCirSec("Concrete Circular 01"))
        TabControl2.ItemSize = New Size(0, 1)
        TabControl2.SizeMode = TabSizeMode.Fixed
        If MySP.IsHelical Then
            HsectionType.SelectedIndex = 0
            InitiateDataGrid()
        Else
            Select Case MySP.GeneralType
                Case enPileType.Eulero
                    HsectionType.SelectedIndex = 1
                    InitiateDataGrid()
                Case enPileType.StoneColumn
                    HsectionType.SelectedIndex = 2
                    InitiateDataGridSC(DGV_SC)
            End Select
        End If
        If LangNumber = 1 Then
            CBX_Permanent.Items(0) = "Vincolo temporaneo"
            CBX_Permanent.Items(1) = "Vincolo permanente"
        End If
        Me.Text = Me.Text + ", Stage: " & MyStage
        MyZmax = DesignSections(nSectionCur1).ProjectInfo.Top
        MyZmin = DesignSections(nSectionCur1).ProjectInfo.Bottom
        CBX_PileTypeMethod.Items.Clear()
        For j As Integer = 2 To PileTypeStrings.GetUpperBound(0)
            CBX_PileTypeMethod.Items.Add(PileTypeStrings(j))
        Next
        UpdateFHWADFLTOpts()
        ' The results passed in are shown, not the ones stored on a design section.
        UpdateSupportForm(MySP, MyStage, MyRES)
        UpdateResults(MySP, MyStage, MyRES)
        MySPIndex = MySP.Index
        If DesignSections.GetUpperBound(0) = 0 Then CHK_ApplyToALL.Visible = False
        ShowDialog()
        ValuesAreChangedB = False
        If GetValues Then
            ValuesAreChangedB = True
            GetSupport(MyCurrentSP, MyStage)
            Dim Offset As Double = 10
            If GeneralInfo.UnitSystem > 1 Then Offset = 3
            ' Applies the same Offset rule to the bottom limit as the index-based constructor,
            ' using the late-bound object's Z, Lfix and Lfree.
            If DesignSections(nSectionCur).ProjectInfo.Bottom > MyCurrentSP.Z - MyCurrentSP.Lfix - MyCurrentSP.Lfree - Offset Then
                DesignSections(nSectionCur).ProjectInfo.Bottom = MyCurrentSP.Z - MyCurrentSP.Lfix - MyCurrentSP.Lfree - Offset
                DesignSections(nSectionCur).MyInfo = DesignSections(nSectionCur).ProjectInfo
            End If
            ExamineAllLinks(nSectionCur, DesignSections)
            If MyInitPileType <> MyCurrentSP.PileInstallMethod Then
            End If
        End If
        ' The form is disposed before the constructor returns, so the caller receives an instance
        ' that cannot be used again.
        Dispose()
    End Sub

    ''' <summary>
    ''' Runs after the constructor has filled the grids, so the checkbox rules see the real rows.
    ''' </summary>
    Private Sub FRM_HelicalPileSupport_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        UpdateCheckboxStatus()
        UpdateCheckboxStatusStoneC(DGV_SC)
    End Sub

    ''' <summary>
    ''' The checkbox in column 3 of a row can be edited only when that row and the one above both
    ''' hold W-shape HPile sections, or both hold LGSdrilled sections. The first row is always
    ''' cleared and locked.
    ''' </summary>
    Public Sub UpdateCheckboxStatus()
        enableChanges = False
        Dim iMax As Integer = DataGridView1.Rows.Count
        If iMax = 0 Then
            enableChanges = True
            Exit Sub
        End If
        ' The trailing new-entry row is excluded from the count.
        If DataGridView1.Rows(iMax - 1).IsNewRow Then iMax -= 1
        If iMax = 0 Then
            enableChanges = True
            Exit Sub
        End If
        ' This is a 1-based array; MyPrevIndexes(i) holds row i-1's section position, and element
        ' 0 is never filled.
        Dim MyPrevIndexes(iMax) As Integer
        For i As Integer = 1 To iMax
            If Not (DataGridView1.Rows(i - 1).IsNewRow) Then
                ' An empty section cell is filled from MySPTemp.Li only when that list has an
                ' entry for this row.
                If DataGridView1(1, i - 1).Value Is Nothing AndAlso MySPTemp.Li.Count > i - 1 Then DataGridView1(1, i - 1).Value = DGV_Section.Items.IndexOf(MySPTemp.Li(i - 1).NonHelicalIndex)
                If DataGridView1(1, i - 1).Value.ToString <> "" Then
                    ' The position in DGV_Section.Items is used directly as an index into
                    ' NonHelicalSections, so the two lists must stay in the same order.
                    MyPrevIndexes(i) = DGV_Section.Items.IndexOf(DataGridView1(1, i - 1).Value)
                Else
                    MyPrevIndexes(i) = -1
                End If

            End If
        Next
        For i As Integer = 1 To iMax
            If Not (DataGridView1.Rows(i - 1).IsNewRow) Then
                ' For example, rows holding W-HPile, W-HPile and LGSdrilled give row 0 locked, row
                ' 1 editable and row 2 locked, because its pair is mixed.
                If DataGridView1(1, i - 1).Value.ToString = "" Or (i - 1 = 0) Or MyPrevIndexes(i) = -1 Or MyPrevIndexes(i - 1) = -1 Then
                    DataGridView1(3, i - 1).Value = False
                    DataGridView1(3, i - 1).ReadOnly = True
                ElseIf NonHelicalSections(MyPrevIndexes(i)).SectionType = ConcreteSection.enSectionType.HPile And NonHelicalSections(MyPrevIndexes(i - 1)).SectionType = ConcreteSection.enSectionType.HPile Then
                    If NonHelicalSections(MyPrevIndexes(i)).getSteelBeamType = ConcreteSection.enSteelBeam.W And NonHelicalSections(MyPrevIndexes(i - 1)).getSteelBeamType = ConcreteSection.enSteelBeam.W Then
                        DataGridView1(3, i - 1).ReadOnly = False
                    Else
                        DataGridView1(3, i - 1).Value = False
                        DataGridView1(3, i - 1).ReadOnly = True
                    End If
                ElseIf NonHelicalSections(MyPrevIndexes(i)).SectionType = ConcreteSection.enSectionType.LGSdrilled And NonHelicalSections(MyPrevIndexes(i - 1)).SectionType = ConcreteSection.enSectionType.LGSdrilled Then
                    DataGridView1(3, i - 1).ReadOnly = False
                Else
                    DataGridView1(3, i - 1).Value = False
                    DataGridView1(3, i - 1).ReadOnly = True
                End If
            End If
        Next
        enableChanges = True
    End Sub
    ''' <summary>
    ''' Locks column 3 on the first row and on any row without a recognised section. It never
    ''' unlocks a row, does not check the row above, and has no step that skips the new-entry row.
    ''' </summary>
    Public Sub UpdateCheckboxStatusStoneC(ByRef D As DataGridView)
        enableChanges = False
        Dim iMax As Integer = D.Rows.Count
        Dim MyPrevIndexes(iMax) As Integer
        For i As Integer = 1 To iMax
            If D.Rows(i - 1).Cells(1).Value <> "" Then
                MyPrevIndexes(i) = DGV_Section.Items.IndexOf(D.Rows(i - 1).Cells(1).Value)
            Else
                MyPrevIndexes(i) = -1
            End If
        Next
        For i As Integer = 1 To iMax
            If D.Rows(i - 1).Cells(1).Value = "" Or (i - 1 = 0) Or MyPrevIndexes(i) = -1 Then
                D(3, i - 1).Value = False
                D(3, i - 1).ReadOnly = True

            End If
        Next
        enableChanges = True
    End Sub
    ''' <summary>
    ''' Copies the project's unit strings into the labels: force units to the F labels, length to
    ''' the L labels, moment to the M labels, and UnitD to the DX labels.
    ''' </summary>
    Private Sub UpdateMyUnits(ByVal MyI As ProjectInformation)
        Dim MyMUnit As String = MyI.UnitM
        LAB_FL2.Text = MyI.UnitWL
        LAB_F1.Text = MyI.UnitF
        LAB_F2.Text = MyI.UnitF
        LAB_F3.Text = MyI.UnitF
        LAB_F4.Text = MyI.UnitF
        LAB_F5.Text = MyI.UnitF
        LAB_F6.Text = MyI.UnitF
        LAB_F7.Text = MyI.UnitF
        LAB_F8.Text = MyI.UnitF
        LAB_F9.Text = MyI.UnitF
        LAB_F10.Text = MyI.UnitF
        LAB_F11.Text = MyI.UnitF
        LAB_F12.Text = MyI.UnitF
        LAB_F13.Text = MyI.UnitF
        LAB_M12.Text = MyMUnit
        LAB_L2.Text = MyI.UnitL
        LAB_L3.Text = MyI.UnitL
        LAB_L5.Text = MyI.UnitL
        LAB_L6.Text = MyI.UnitL
        LAB_L10.Text = MyI.UnitL
        LAB_L12.Text = MyI.UnitL
        LAB_L19.Text = MyI.UnitL
        LAB_L20.Text = MyI.UnitL
        LAB_L21.Text = MyI.UnitL
        LAB_L22.Text = MyI.UnitL
        LAB_L23.Text = MyI.UnitL
        LAB_L24.Text = MyI.UnitL
        LAB_L25.Text = MyI.UnitL
        LAB_L26.Text = MyI.UnitL
        LAB_L27.Text = MyI.UnitL
        LAB_L28.Text = MyI.UnitL
        LAB_DX1.Text = MyI.UnitD
        LAB_DX2.Text = MyI.UnitD
        ' A unit system of 1 shows mils; any other value shows mm.
        If GeneralInfo.UnitSystem = 1 Then
            LAB_PROT.Text = "mils"
        Else
            LAB_PROT.Text = "mm"
        End If
        LabelM1.Text = MyMUnit
    End Sub


End Class
