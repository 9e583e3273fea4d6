' Tests of the main window's General tab and left panel through the controls a user clicks: Calculate
' (selected section / all sections), the sections list, Edit pile, Helical anchor sections, Edit
' pile loads, the Units list, the project information, the ribbon's view of the stage settings and
' the section tabs under Mono.
Imports System.Reflection
Imports System.Windows.Forms
Imports HelixPile
Imports HelixPile.MOD_3D_Project
Imports Xunit

Public Class MainWindowTests

    <Fact>
    Public Sub CalculateSelectedThenAllDesignSections()
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnDesignSectionAdd")) ' a second section, now the current one
        Project3D.DesignSections(1).PileSupports(0).MyPile.Lfix += 10
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnCalcSelected"))
        Assert.True(Project3D.DesignSections(1).IsCalculated)
        Assert.False(Project3D.DesignSections(0).IsCalculated)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnCalcAll"))
        Assert.True(Project3D.DesignSections(0).IsCalculated)
        Dim q0 = Project3D.DesignSections(0).PileSupports(0).MyRes.PultGEO(0)
        Assert.True(q0 > 0)
        Assert.True(Project3D.DesignSections(1).PileSupports(0).MyRes.PultGEO(0) > q0) ' the longer pile
    End Sub

    <Fact>
    Public Sub SectionsListAddsRenamesAndDeletes()
        Dim frm = HelixPileTests.MainWindow()
        Dim tabs = CType(HelixPileTests.Ctl(frm, "TabControlDesignSection"), TabControl)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnDesignSectionAdd"))
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "MNU_Section_Add"))
        Assert.Equal(3, Project3D.DesignSections.Length)
        Assert.Equal(3, tabs.TabCount)
        Assert.Equal(2, ModMain.nDesignSection)
        ' Edit Name: limits with right below left are refused with a message, then the name is taken.
        Dim refused As String = Nothing
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnEditSection")),
                                   Sub(f)
                                       If TypeOf f Is ProjectData_DS Then
                                           Dim right = HelixPileTests.Ctl(f, "TXT_Right").Text
                                           HelixPileTests.Ctl(f, "TXT_Name").Text = "Pier 2"
                                           HelixPileTests.Ctl(f, "TXT_Right").Text = "-1000"
                                           HelixPileTests.Press(f, "OK")
                                           Assert.True(f.Visible)
                                           HelixPileTests.Ctl(f, "TXT_Right").Text = right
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
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnDeleteSection")), Sub(f) HelixPileTests.Press(f, "Yes"))
        Assert.Equal(2, Project3D.DesignSections.Length)
        Assert.Equal(2, tabs.TabCount)
        Assert.DoesNotContain(tabs.TabPages.Cast(Of TabPage), Function(t) t.Text = "Pier 2")
    End Sub

    <Fact>
    Public Sub EditPileChangesTheCapacity()
        Dim frm = HelixPileTests.MainWindow()
        Dim pile = Project3D.DesignSections(0).PileSupports(0).MyPile
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnCalcSelected"))
        Dim before = Project3D.DesignSections(0).PileSupports(0).MyRes.PultGEO(0)
        Dim lfix = pile.Lfix
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_EditPile")),
                                   Sub(f)
                                       If TypeOf f Is FRM_HelicalPileSupport Then
                                           HelixPileTests.TypeInto(HelixPileTests.Ctl(f, "NH_TXT_Lfix"), CStr(lfix + 10)) ' the default pile is a drilled one
                                           HelixPileTests.Press(f, "BTNOk")
                                       Else
                                           HelixPileTests.Press(f, "No") ' keep the analysis methods
                                       End If
                                   End Sub)
        Assert.Equal(lfix + 10, Project3D.DesignSections(0).PileSupports(0).MyPile.Lfix)
        Assert.False(Project3D.DesignSections(0).IsCalculated) ' the old results are reset
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnCalcSelected"))
        Assert.True(Project3D.DesignSections(0).PileSupports(0).MyRes.PultGEO(0) > before)
    End Sub

    <Fact>
    Public Sub HelicalSectionsEditChangesTheCapacity()
        Dim frm = HelixPileTests.MainWindow()
        Project3D.DesignSections(0).PileSupports(0).MyPile.GeneralType = Helical_Pile.GeneralType_HELICAL
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnCalcSelected"))
        Dim before = Project3D.DesignSections(0).PileSupports(0).MyRes.PultGEO(0)
        Dim n = Project3D.HelicalAnchors.Length
        Dim iSec = Project3D.DesignSections(0).PileSupports(0).MyPile.Index
        Dim warned As String = Nothing
        ' A new section, then the pile's own section: "0" plates is refused (at least one), then 3.
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Helical")),
                                   Sub(f)
                                       If TypeOf f Is FRM_Helical Then
                                           HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "RBTN_New1"))
                                           CType(HelixPileTests.Ctl(f, "LST_Tiebacks"), ListBox).SelectedIndex = iSec
                                           HelixPileTests.TypeInto(HelixPileTests.Ctl(f, "TXT_Nhelix"), "0")
                                           Assert.Equal("1", HelixPileTests.Ctl(f, "TXT_Nhelix").Text)
                                           HelixPileTests.TypeInto(HelixPileTests.Ctl(f, "TXT_Nhelix"), "3")
                                           HelixPileTests.Press(f, "OK")
                                       Else
                                           warned = f.Text
                                           HelixPileTests.Press(f, "OK")
                                       End If
                                   End Sub)
        Assert.Equal("Warning unreasonable value", warned)
        Assert.Equal(n + 1, Project3D.HelicalAnchors.Length)
        Assert.Equal(3, Project3D.HelicalAnchors(iSec).Nhelix)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnCalcSelected"))
        Assert.True(Project3D.DesignSections(0).PileSupports(0).MyRes.PultGEO(0) > before)
    End Sub

    <Fact>
    Public Sub EditPileLoadsGivesTheMaximumLoad()
        Dim frm = HelixPileTests.MainWindow()
        ' Two loads, each the same in all stages; a text that is no number is refused by the box.
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_EditLoads")),
                                   Sub(f)
                                       For Each fz In {"30", "20"}
                                           HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "RBTN_New1"))
                                           Dim same As Object = HelixPileTests.Ctl(f, "CHK_ApplySameAllStages")
                                           If Not same.Checked Then HelixPileTests.ClickOn(same)
                                           HelixPileTests.TypeInto(HelixPileTests.Ctl(f, "TXT_Fz"), "abc")
                                           HelixPileTests.TypeInto(HelixPileTests.Ctl(f, "TXT_Fz"), fz)
                                       Next
                                       HelixPileTests.Press(f, "OK")
                                   End Sub)
        Dim loads = Project3D.DesignSections(0).PileSupports(0).MyLoads.MyLoads
        Assert.Equal(30.0, loads(loads.Count - 2).FZ(0))
        Assert.Equal(20.0, loads(loads.Count - 1).FZ(0))
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnCalcSelected"))
        Assert.Equal(50.0, Project3D.DesignSections(0).FmaxComp, 1)
    End Sub

    <Fact>
    Public Sub EditPileLoadsKeepsTheDeletionOfEveryLoad()
        Dim frm = HelixPileTests.MainWindow()
        ' OK with the load list emptied by Delete.
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_EditLoads")),
                                   Sub(f)
                                       HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "RBTN_New1"))
                                       Dim lst = CType(HelixPileTests.Ctl(f, "LST"), ListBox)
                                       While lst.Items.Count > 0
                                           HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "RBTN_Delete1"))
                                       End While
                                       HelixPileTests.Press(f, "OK")
                                   End Sub)
        Assert.Empty(Project3D.DesignSections(0).PileSupports(0).MyLoads.MyLoads)
    End Sub

    <Fact>
    Public Sub UnitsListConvertsTheProject()
        Dim frm = HelixPileTests.MainWindow()
        Dim units = HelixPileTests.Ctl(frm, "listMeasurementUnits")
        Assert.Equal(0, units.SelectedIndex) ' US units (UnitSystem 1)
        HelixPileTests.WithDialogs(Sub() units.SelectedIndex = 1, Sub(f) HelixPileTests.Press(f, "No")) ' keep the converted water density
        Assert.Equal(2, Project3D.GeneralInfo.UnitSystem)
        Assert.Equal(2, Project3D.DesignSections(0).MyInfo.UnitSystem)
        Assert.Equal(-15 * 0.3048, Project3D.DesignSections(0).Stages(0).Water.Z, 2)
    End Sub

    <Fact>
    Public Sub ProjectInfoCompanyAndEngineerReachTheProjectThroughAUnitChange()
        Dim frm = HelixPileTests.MainWindow()
        Project3D.GeneralInfo.Company = "Old Company"
        Dim shown As String = Nothing
        ' The handler ends with Invalidate, whose handler (joined by FRM_Main.New, which MainWindow
        ' skips) refreshes the left panel of the shown window.
        Dim refresh = GetType(FRM_Main).GetMethod("Me_Invalidated", BindingFlags.NonPublic Or BindingFlags.Instance)
        AddHandler frm.Invalidated, CType([Delegate].CreateDelegate(GetType(InvalidateEventHandler), frm, refresh), InvalidateEventHandler)
        frm.Show()
        Try
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnProjectInfo")),
                                       Sub(f)
                                           If TypeOf f Is ProjectData Then
                                               shown = HelixPileTests.Ctl(f, "TXT_Company").Text
                                               HelixPileTests.Ctl(f, "TXT_Company").Text = "Acme Piling"
                                               HelixPileTests.Ctl(f, "TXT_Engineer").Text = "J. Doe"
                                               HelixPileTests.Ctl(f, "CBX_Units").SelectedIndex = 1
                                               HelixPileTests.Press(f, "OK")
                                           Else
                                               HelixPileTests.Press(f, "No") ' the water density question of the unit change
                                           End If
                                       End Sub)
            Assert.Equal(1, HelixPileTests.Ctl(frm, "listMeasurementUnits").SelectedIndex) ' the Units list shows it
            Application.RaiseIdle(EventArgs.Empty)
            Assert.True(frm.Enabled) ' enabled again after the dialog, which ends by hiding
        Finally
            frm.Hide()
            frm.Dispose()
        End Try
        Assert.Equal("Old Company", shown) ' the dialog opens with the project's company
        Assert.Equal(2, Project3D.GeneralInfo.UnitSystem)
        Assert.Equal("Acme Piling", Project3D.GeneralInfo.Company)
        Assert.Equal("J. Doe", Project3D.GeneralInfo.Engineer)
    End Sub

    <Fact>
    Public Sub RibbonShowsTheStageAndClosingKeepsIt()
        ' The default project holds FS 2 on bearing and 1.7 on the wall, water at -15; under Mono
        ' closing validates every box, which writes an unfilled box's value back.
        Dim frm = HelixPileTests.MainWindow()
        Assert.Equal("2", HelixPileTests.Ctl(frm, "TXT_FS_Bearing").Text)
        Assert.Equal("1.7", HelixPileTests.Ctl(frm, "RTXT_Wall_STR_FS").Text)
        Assert.Equal(-15.0, CDbl(HelixPileTests.Ctl(frm, "RTXT_Water_Left").Value))
        Assert.Equal("DCP: Ignore", HelixPileTests.Ctl(frm, "SPLT_DCP_Methods").Text) ' the last of the helical settings shown
        frm.Show()
        HelixPileTests.WithDialogs(Sub() frm.Close(), Sub(f) HelixPileTests.Press(f, "No")) ' no save
        Assert.Equal(1.7, Project3D.DesignSections(0).Stages(0).FS_STR_Wall)
    End Sub

    <Fact>
    Public Sub BearingFactorThatIsNoNumberShowsTheStoredFactor()
        Dim frm = HelixPileTests.MainWindow()
        Dim fsBox = HelixPileTests.Ctl(frm, "TXT_FS_Bearing")
        fsBox.Text = "abc"
        HelixPileTests.Raise(fsBox, "LostFocus")
        Assert.Equal("2", fsBox.Text)
    End Sub

    <Fact>
    Public Sub NewCancelledKeepsAWorkingSectionView()
        ' Under Mono, the last tab is removed while the focus is in its page (as after a message box):
        ' the removal goes through and the tab control still paints.
        Dim frm = HelixPileTests.MainWindow()
        Dim tabs = CType(HelixPileTests.Ctl(frm, "TabControlDesignSection"), TabControl)
        frm.Show()
        Try
            Dim view = frm.tabFormHash(tabs.TabPages(0))
            view.SelectNextControl(Nothing, True, True, True, True)
            Assert.True(view.ContainsFocus)
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "ButtonNew")), Sub(f) HelixPileTests.Press(f, "Cancel"))
            Assert.Equal(1, tabs.TabCount)
            Assert.Equal(0, tabs.SelectedIndex)
            tabs.Refresh()
        Finally
            frm.Hide()
            frm.Dispose()
        End Try
    End Sub
End Class
