' Tests of the main window's General tab and left panel through the controls a user clicks: Calculate
' (selected section / all sections), the sections list, Edit pile, Helical anchor sections, Edit
' pile loads, the Units list, the project information, the ribbon's view of the stage settings and
' the section tabs under Mono.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms
Imports HelixPile
Imports HelixPile.MOD_3D_Project
Imports Xunit

Public Class MainWindowTests

    ' A control or menu item of the main window (its WithEvents property).
    Private Shared Function Ctl(frm As FRM_Main, name As String) As Object
        Return GetType(FRM_Main).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(frm)
    End Function

    ' A control of dialog f by name (its field where the designer sets no Name).
    Private Shared Function Box(f As Form, name As String) As Control
        Dim found = f.Controls.Find(name, True)
        If found.Length > 0 Then Return found(0)
        Return CType(f.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(f), Control)
    End Function

    ' HelixPileTests.WithDialogs, with a failing answer closing its dialog and failing the test
    ' after act, instead of leaving the dialog open. Dialogs that the program only hides are
    ' disposed after act (not later by the finalizer, which under Mono fails on their owner).
    Private Shared Sub Dialogs(act As Action, answer As Action(Of Form))
        Dim failed As Exception = Nothing
        Dim seen As New List(Of Form)
        HelixPileTests.WithDialogs(act, Sub(f)
                                            seen.Add(f)
                                            Try
                                                answer(f)
                                            Catch ex As Exception
                                                If failed Is Nothing Then failed = ex
                                                f.Close()
                                            End Try
                                        End Sub)
        For Each f In seen
            f.Dispose()
        Next
        If failed IsNot Nothing Then Throw New Exception("dialog answer failed", failed)
    End Sub

    ' Types text into box c and leaves it, as a user does (its Validating, then Validated).
    Private Shared Sub TypeInto(c As Control, text As String)
        c.Text = text
        Dim cancel As New CancelEventArgs
        GetType(Control).GetMethod("OnValidating", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {cancel})
        If Not cancel.Cancel Then GetType(Control).GetMethod("OnValidated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ' HelixPileTests.MainWindow on the first section, as at the start (a test before may have
    ' left another section current, beyond the new project's one).
    Private Shared Function Window() As FRM_Main
        ModMain.nDesignSection = 0
        Return HelixPileTests.MainWindow()
    End Function

    ' The main window ready to calculate: axial analysis only (the lateral run needs gmsh.exe and
    ' OpenSees.exe, Windows programs not here), with the start's working folders for the analysis log.
    Private Shared Function CalcWindow() As FRM_Main
        Dim frm = Window()
        MOD_PileSettlementAnalysis.EnableLateralPileAnalysis = False
        MOD_DesignSection.ExamineTemporaryFileDirectory()
        Return frm
    End Function

    <Fact>
    Public Sub CalculateSelectedThenAllDesignSections()
        Dim frm = CalcWindow()
        HelixPileTests.ClickOn(Ctl(frm, "btnDesignSectionAdd")) ' a second section, now the current one
        Project3D.DesignSections(1).PileSupports(0).MyPile.Lfix += 10
        HelixPileTests.ClickOn(Ctl(frm, "btnCalcSelected"))
        Assert.True(Project3D.DesignSections(1).IsCalculated)
        Assert.False(Project3D.DesignSections(0).IsCalculated)
        HelixPileTests.ClickOn(Ctl(frm, "btnCalcAll"))
        Assert.True(Project3D.DesignSections(0).IsCalculated)
        Dim q0 = Project3D.DesignSections(0).PileSupports(0).MyRes.PultGEO(0)
        Assert.True(q0 > 0)
        Assert.True(Project3D.DesignSections(1).PileSupports(0).MyRes.PultGEO(0) > q0) ' the longer pile
    End Sub

    <Fact>
    Public Sub SectionsListAddsRenamesAndDeletes()
        Dim frm = Window()
        Dim tabs = CType(Ctl(frm, "TabControlDesignSection"), TabControl)
        HelixPileTests.ClickOn(Ctl(frm, "btnDesignSectionAdd"))
        HelixPileTests.ClickOn(Ctl(frm, "MNU_Section_Add"))
        Assert.Equal(3, Project3D.DesignSections.Length)
        Assert.Equal(3, tabs.TabCount)
        Assert.Equal(2, ModMain.nDesignSection)
        ' Edit Name: limits with right below left are refused with a message, then the name is taken.
        Dim refused As String = Nothing
        Dialogs(Sub() HelixPileTests.ClickOn(Ctl(frm, "btnEditSection")),
                Sub(f)
                    If TypeOf f Is ProjectData_DS Then
                        Dim right = Box(f, "TXT_Right").Text
                        Box(f, "TXT_Name").Text = "Pier 2"
                        Box(f, "TXT_Right").Text = "-1000"
                        HelixPileTests.Press(f, "OK")
                        Assert.True(f.Visible)
                        Box(f, "TXT_Right").Text = right
                        HelixPileTests.Press(f, "OK")
                    Else
                        refused = f.Text
                        HelixPileTests.Press(f, "OK")
                    End If
                End Sub)
        Assert.NotNull(refused)
        Assert.Equal("Pier 2", Project3D.DesignSections(2).Name)
        Assert.Equal("Pier 2", tabs.SelectedTab.Text)
        ' "-": the current section goes with its tab after the user's Yes.
        Dialogs(Sub() HelixPileTests.ClickOn(Ctl(frm, "btnDeleteSection")), Sub(f) HelixPileTests.Press(f, "Yes"))
        Assert.Equal(2, Project3D.DesignSections.Length)
        Assert.Equal(2, tabs.TabCount)
        Assert.DoesNotContain(tabs.TabPages.Cast(Of TabPage), Function(t) t.Text = "Pier 2")
    End Sub

    <Fact>
    Public Sub EditPileChangesTheCapacity()
        Dim frm = CalcWindow()
        Dim pile = Project3D.DesignSections(0).PileSupports(0).MyPile
        HelixPileTests.ClickOn(Ctl(frm, "btnCalcSelected"))
        Dim before = Project3D.DesignSections(0).PileSupports(0).MyRes.PultGEO(0)
        Dim lfix = pile.Lfix
        Dialogs(Sub() HelixPileTests.ClickOn(Ctl(frm, "BTN_EditPile")),
                Sub(f)
                    If TypeOf f Is FRM_HelicalPileSupport Then
                        TypeInto(Box(f, "NH_TXT_Lfix"), CStr(lfix + 10)) ' the default pile is a drilled one
                        HelixPileTests.Press(f, "BTNOk")
                    Else
                        HelixPileTests.Press(f, "No") ' keep the analysis methods
                    End If
                End Sub)
        Assert.Equal(lfix + 10, Project3D.DesignSections(0).PileSupports(0).MyPile.Lfix)
        Assert.False(Project3D.DesignSections(0).IsCalculated) ' the old results are reset
        HelixPileTests.ClickOn(Ctl(frm, "btnCalcSelected"))
        Assert.True(Project3D.DesignSections(0).PileSupports(0).MyRes.PultGEO(0) > before)
    End Sub

    <Fact>
    Public Sub HelicalSectionsEditChangesTheCapacity()
        Dim frm = CalcWindow()
        Project3D.DesignSections(0).PileSupports(0).MyPile.GeneralType = 1 ' a helical pile
        HelixPileTests.ClickOn(Ctl(frm, "btnCalcSelected"))
        Dim before = Project3D.DesignSections(0).PileSupports(0).MyRes.PultGEO(0)
        Dim n = Project3D.HelicalAnchors.Length
        Dim iSec = Project3D.DesignSections(0).PileSupports(0).MyPile.Index
        Dim warned As String = Nothing
        ' A new section, then the pile's own section: "0" plates is refused (at least one), then 3.
        Dialogs(Sub() HelixPileTests.ClickOn(Ctl(frm, "BTN_Helical")),
                Sub(f)
                    If TypeOf f Is FRM_Helical Then
                        HelixPileTests.ClickOn(Box(f, "RBTN_New1"))
                        CType(Box(f, "LST_Tiebacks"), ListBox).SelectedIndex = iSec
                        TypeInto(Box(f, "TXT_Nhelix"), "0")
                        Assert.Equal("1", Box(f, "TXT_Nhelix").Text)
                        TypeInto(Box(f, "TXT_Nhelix"), "3")
                        HelixPileTests.Press(f, "OK")
                    Else
                        warned = f.Text
                        HelixPileTests.Press(f, "OK")
                    End If
                End Sub)
        Assert.Equal("Warning unreasonable value", warned)
        Assert.Equal(n + 1, Project3D.HelicalAnchors.Length)
        Assert.Equal(3, Project3D.HelicalAnchors(iSec).Nhelix)
        HelixPileTests.ClickOn(Ctl(frm, "btnCalcSelected"))
        Assert.True(Project3D.DesignSections(0).PileSupports(0).MyRes.PultGEO(0) > before)
    End Sub

    <Fact>
    Public Sub EditPileLoadsGivesTheMaximumLoad()
        Dim frm = CalcWindow()
        ' Two loads, each the same in all stages; a text that is no number is refused by the box.
        Dialogs(Sub() HelixPileTests.ClickOn(Ctl(frm, "BTN_EditLoads")),
                Sub(f)
                    For Each fz In {"30", "20"}
                        HelixPileTests.ClickOn(Box(f, "RBTN_New1"))
                        Dim same As Object = Box(f, "CHK_ApplySameAllStages")
                        If Not same.Checked Then HelixPileTests.ClickOn(same)
                        TypeInto(Box(f, "TXT_Fz"), "abc")
                        TypeInto(Box(f, "TXT_Fz"), fz)
                    Next
                    HelixPileTests.Press(f, "OK")
                End Sub)
        Dim loads = Project3D.DesignSections(0).PileSupports(0).MyLoads.MyLoads
        Assert.Equal(30.0, loads(loads.Count - 2).FZ(0))
        Assert.Equal(20.0, loads(loads.Count - 1).FZ(0))
        HelixPileTests.ClickOn(Ctl(frm, "btnCalcSelected"))
        Assert.Equal(50.0, Project3D.DesignSections(0).FmaxComp, 1)
    End Sub

    <Fact>
    Public Sub UnitsListConvertsTheProject()
        Dim frm = Window()
        Dim units = Ctl(frm, "listMeasurementUnits")
        Assert.Equal(0, units.SelectedIndex) ' US units (UnitSystem 1)
        Dialogs(Sub() units.SelectedIndex = 1, Sub(f) HelixPileTests.Press(f, "No")) ' keep the converted water density
        Assert.Equal(2, Project3D.GeneralInfo.UnitSystem)
        Assert.Equal(2, Project3D.DesignSections(0).MyInfo.UnitSystem)
        Assert.Equal(-15 * 0.3048, Project3D.DesignSections(0).Stages(0).Water.Z, 2)
    End Sub

    <Fact>
    Public Sub ProjectInfoCompanyAndEngineerReachTheProjectThroughAUnitChange()
        Dim frm = Window()
        Project3D.GeneralInfo.Company = "Old Company"
        Dim shown As String = Nothing
        Dialogs(Sub() HelixPileTests.ClickOn(Ctl(frm, "btnProjectInfo")),
                Sub(f)
                    If TypeOf f Is ProjectData Then
                        shown = Box(f, "TXT_Company").Text
                        Box(f, "TXT_Company").Text = "Acme Piling"
                        Box(f, "TXT_Engineer").Text = "J. Doe"
                        CType(Box(f, "CBX_Units"), Object).SelectedIndex = 1
                        HelixPileTests.Press(f, "OK")
                    Else
                        HelixPileTests.Press(f, "No") ' the water density question of the unit change
                    End If
                End Sub)
        Assert.Equal("Old Company", shown) ' the dialog opens with the project's company
        Assert.Equal(2, Project3D.GeneralInfo.UnitSystem)
        Assert.Equal("Acme Piling", Project3D.GeneralInfo.Company)
        Assert.Equal("J. Doe", Project3D.GeneralInfo.Engineer)
    End Sub

    <Fact>
    Public Sub RibbonShowsTheStageAndClosingKeepsIt()
        ' The default project holds FS 2 on bearing and 1.7 on the wall, water at -15; under Mono
        ' closing validates every box, which writes an unfilled box's value back.
        Dim frm = Window()
        Assert.Equal("2", Ctl(frm, "TXT_FS_Bearing").Text)
        Assert.Equal("1.7", Ctl(frm, "RTXT_Wall_STR_FS").Text)
        Assert.Equal(-15.0, CDbl(Ctl(frm, "RTXT_Water_Left").Value))
        Assert.Equal("DCP: Ignore", Ctl(frm, "SPLT_DCP_Methods").Text) ' the last of the helical settings shown
        frm.Show()
        Dialogs(Sub() frm.Close(), Sub(f) HelixPileTests.Press(f, "No")) ' no save
        Assert.Equal(1.7, Project3D.DesignSections(0).Stages(0).FS_STR_Wall)
    End Sub

    <Fact>
    Public Sub BearingFactorThatIsNoNumberShowsTheStoredFactor()
        Dim frm = Window()
        Dim fsBox = Ctl(frm, "TXT_FS_Bearing")
        fsBox.Text = "abc"
        GetType(Control).GetMethod("OnLostFocus", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(fsBox, {EventArgs.Empty})
        Assert.Equal("2", fsBox.Text)
    End Sub

    <Fact>
    Public Sub NewCancelledKeepsAWorkingSectionView()
        ' Under Mono, removing the last tab while the focus is in its page (as after a message box)
        ' threw in the removal and left the tab control unpaintable.
        Dim frm = Window()
        Dim tabs = CType(Ctl(frm, "TabControlDesignSection"), TabControl)
        frm.Show()
        Try
            Dim view = frm.tabFormHash(tabs.TabPages(0))
            view.SelectNextControl(Nothing, True, True, True, True)
            Assert.True(view.ContainsFocus)
            Dialogs(Sub() HelixPileTests.ClickOn(Ctl(frm, "ButtonNew")), Sub(f) HelixPileTests.Press(f, "Cancel"))
            Assert.Equal(1, tabs.TabCount)
            Assert.Equal(0, tabs.SelectedIndex)
            tabs.Refresh()
        Finally
            frm.Hide()
            frm.Dispose()
        End Try
    End Sub
End Class
