' Tests of the main window's Pile Caps, Results, View, Seismic and Dynamic controls, the cap editor
' (FRM_Footing) and the section view's context menus: one test per job (cap editing, a result
' toggle, a section-view menu item, seismic options, dynamic settings), then the rules they rest on.
Imports System.Drawing
Imports System.Windows.Forms
Imports HelixPile
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DesignSection
Imports Xunit

Public Class PileCapViewTests

    ' A 2 x 2 pile cap of 20 x 20 on the section's pile, as the cap wizard builds it, in pile-cap mode.
    Private Shared Function TwoByTwoCap(ds As DesignSection) As Footing
        Dim cap = ds.PileCapWizard(0, 5, 20, 20, 0, 2, 2, 0, 3, 0, 0, True, 40, 0, 0, 0, False)
        ds.Footings.Clear()
        ds.Footings.Add(cap)
        ds.DaldaDexanalysisMode = 1
        Return cap
    End Function

    ' The section's plan as the Top View draws it (MOD_Draw2DPlan.DrawPlan), centred on the cap.
    Private Shared Function PlanImage(ds As DesignSection, cap As Footing) As Bitmap
        Dim bmp As New Bitmap(400, 400)
        Using g = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            Dim scl As Double
            MOD_Draw2DPlan.DrawPlan(g, New MODgraphs.GraphSetting, 0, Nothing, ds.Stages(0), ds.Stages(0).Water, Nothing, cap.x, cap.y, 12.0, scl,
                                    ds.ProjectInfo, 40, 40, 320, 320, True, True, ds, False, False, 0, 0)
        End Using
        Return bmp
    End Function

    Private Shared Function DifferentPixels(a As Bitmap, b As Bitmap) As Integer
        Dim n = 0
        For x = 0 To a.Width - 1
            For y = 0 To a.Height - 1
                If a.GetPixel(x, y) <> b.GetPixel(x, y) Then n += 1
            Next
        Next
        Return n
    End Function

    ' Opens the cap editor (Edit pile cap) and hands it to act, message boxes answered Yes.
    Private Shared Sub InCapEditor(frm As FRM_Main, act As Action(Of FRM_Footing))
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_EDIT_PILE_CAP")),
                                   Sub(f)
                                       If TypeOf f Is FRM_Footing Then act(DirectCast(f, FRM_Footing)) Else HelixPileTests.Press(f, "Yes")
                                   End Sub)
    End Sub

    <Fact>
    Public Sub CapWizardAndEditorButtonsBuildTheCapWithItsReinforcement()
        ' Pile Cap Wizard (2 x 2 piles), then in the cap editor: add pile, load group, spring and
        ' linear load, and the reinforcement steps 1, 2, 4 and 6; OK keeps them on the cap.
        Dim frm = HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Pile_CapWiz")),
            Sub(f)
                If TypeOf f Is FRM_PileCapWiz Then
                    DirectCast(f, FRM_PileCapWiz).TXT_nX.Text = "2" : DirectCast(f, FRM_PileCapWiz).TXT_nY.Text = "2"
                    HelixPileTests.Press(f, "OK")
                ElseIf TypeOf f Is FRM_Footing Then
                    Dim e = DirectCast(f, FRM_Footing)
                    For Each b As Control In {e.BTN_ADD_PILE, e.BTN_addLoad, e.BTN_addspring, e.BTN_AddLinearLoad, e.BTN_RegenDefaultR, e.BTN_REGEN_REINF, e.BTN_RegenStripReinforcements, e.BTN_REGEN_PLACED_R}
                        HelixPileTests.ClickOn(b)
                    Next
                    Assert.Equal(5, e.DGV_PILES.Rows.Count)
                    HelixPileTests.Press(f, "OK")
                Else
                    HelixPileTests.Press(f, "Yes")
                End If
            End Sub)
        Assert.Equal(1, ds.DaldaDexanalysisMode)
        Dim cap = ds.Footings(0)
        Assert.Equal(5, cap.Piles.Count)
        Assert.Equal("P5", cap.Piles(4).MyPile.MyPile.Name)
        Assert.Equal(1, cap.MyLoads.Count)
        Assert.Equal(1, cap.RestrainSlabSprings.Count)
        Assert.Equal(1, cap.MyLinearLoads.Count)
        Assert.NotEmpty(cap.SlabStrips)
        Assert.NotEmpty(cap.SlabStrips(0).Strips(0).RTOP)
        Assert.NotEmpty(cap.SlabStrips(0).Strips(0).RPLACEDbot)
    End Sub

    <Fact>
    Public Sub SlabStripToggleDrawsTheCapStripsOnThePlan()
        Dim frm = HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        Dim cap = TwoByTwoCap(ds)
        cap.SlabStrips = SlabStripGenerator.GenerateSlabStripsRect(cap)
        cap.GenerateSlabStripGlobalCoordinates()
        Dim before = PlanImage(ds, cap)
        HelixPileTests.ClickOn(frm.TOG_ShowSlabStrips)
        Try
            Assert.True(DrawHelicalPileResults.ShowSlabStrips)
            Assert.True(DifferentPixels(before, PlanImage(ds, cap)) > 100)
        Finally
            HelixPileTests.ClickOn(frm.TOG_ShowSlabStrips)
        End Try
        Assert.False(DrawHelicalPileResults.ShowSlabStrips)
    End Sub

    <Fact>
    Public Sub StageMenuOfTheSectionViewAddsAStageAndItsTab()
        Dim frm = HelixPileTests.MainWindow()
        Dim view = frm.tabFormHash.Values.First()
        Dim n = Project3D.DesignSections(0).Stages.Count
        HelixPileTests.ClickOn(view.AddStageToolStripMenuItem)
        Assert.Equal(n + 1, Project3D.DesignSections(0).Stages.Count)
        Assert.Equal(n, Project3D.DesignSections(0).StageCur)
        Assert.Equal(n + 1, view.TBC_Stages.TabPages.Count)
    End Sub

    <Fact>
    Public Sub SlopeMenuTakesAWallElevationWithinTheSection()
        ' Section view, "Left slope": a wall elevation typed in, halfway between the section's
        ' bottom and top, is taken when the box is left.
        Dim frm = HelixPileTests.MainWindow()
        Dim view = frm.tabFormHash.Values.First()
        Dim info = Project3D.DesignSections(0).ProjectInfo
        Dim taken As Boolean
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(view, "MNU_LeftSlope")),
                                   Sub(f)
                                       taken = HelixPileTests.TypeInto(CType(HelixPileTests.Ctl(f, "TXT_Elwall"), Control), CStr((info.Top + info.Bottom) / 2))
                                       HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "BTNCancel"))
                                   End Sub)
        Assert.NotEqual(0.0, (info.Top + info.Bottom) / 2)
        Assert.True(taken)
    End Sub

    <Fact>
    Public Sub SeismicOptionsButtonEditsTheStageSeismicSettings()
        Dim frm = HelixPileTests.MainWindow()
        Dim st = Project3D.DesignSections(0).Stages(0)
        st.EQ_Use = False
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(frm.BTN_LEM_EQ),
                                   Sub(f)
                                       DirectCast(f, FRM_SeismicNew).CH_UseEQ.Checked = True
                                       HelixPileTests.Press(f, "OK")
                                   End Sub)
        Assert.True(st.EQ_Use)
        Assert.False(frm.BTN_LEM_EQ.Pressed)
    End Sub

    <Fact>
    Public Sub SeismicOptionsKeepTheSettingsAfterTheWallHeight()
        ' Seismic options on a stage without a custom wall height: "hydrodynamic pressures" ticked,
        ' then OK, is kept on the stage, with no error shown.
        Dim frm = HelixPileTests.MainWindow()
        Dim st = Project3D.DesignSections(0).Stages(0)
        st.EQ_HydroDynamic_UsePressures = False
        Dim messages As New List(Of String)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(frm.BTN_LEM_EQ),
                                   Sub(f)
                                       If Not TypeOf f Is FRM_SeismicNew Then messages.Add(HelixPileTests.MessageText(f)) : HelixPileTests.Press(f, "OK") : Exit Sub
                                       HelixPileTests.ClickOn(DirectCast(f, FRM_SeismicNew).CHK_EQ_HydroPressures)
                                       HelixPileTests.Press(f, "OK")
                                   End Sub)
        Assert.Empty(messages)
        Assert.True(st.EQ_HydroDynamic_UsePressures)
    End Sub

    <Fact>
    Public Sub SeismicDm08RecalculationKeepsTheVerticalToHorizontalRatio()
        ' Seismic options, code DM08 (Italian), "Recalculate R": class "None" (a = 1) and a large
        ' design displacement (b at its 0.2 floor) give aX = 0.25 * 1.2 * 1 * 0.2 * 1 = 0.06, and
        ' aY keeps the fields' ratio aY/aX = 0.1/0.2, so 0.03.
        Dim frm = HelixPileTests.MainWindow()
        Dim ax As String = Nothing, ay As String = Nothing
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(frm.BTN_LEM_EQ),
                                   Sub(f)
                                       If Not TypeOf f Is FRM_SeismicNew Then HelixPileTests.Press(f, "OK") : Exit Sub
                                       Dim eq = DirectCast(f, FRM_SeismicNew)
                                       eq.CHK_EQ_UseCodeAx.Checked = True
                                       eq.LST_EQ_Code.SelectedIndex = 1
                                       For Each entry In {"TXT_AxBase:0.25", "TXT_EQ_S:1.2", "TXT_EQ_St:1", "TXT_EQ_I:1", "TXT_Ax:0.2", "TXT_Ay:0.1", "TXT_Hwall:10", "TXT_ITA_Us:100000"}
                                           HelixPileTests.TypeInto(CType(HelixPileTests.Ctl(f, entry.Split(":"c)(0)), Control), entry.Split(":"c)(1))
                                       Next
                                       HelixPileTests.ClickOn(eq.BTN_R_DM08_Calculate)
                                       ax = eq.TXT_Ax.Text : ay = eq.TXT_Ay.Text
                                       HelixPileTests.Press(f, "Cancel")
                                   End Sub)
        Assert.Equal("0.06", ax)
        Assert.Equal("0.03", ay)
    End Sub

    <Fact>
    Public Sub DynamicSettingsButtonSetsTheStageTimeSteps()
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(frm.BTN_DynamicSettings),
                                   Sub(f)
                                       Dim d = DirectCast(f, FRM_DynamicAnalysisOptions)
                                       d.TXT_dt.Text = "0.02"
                                       d.TXT_N.Text = "50"
                                       HelixPileTests.Press(f, "OK")
                                   End Sub)
        Dim LA = Project3D.DesignSections(0).Stages(0).HelicalSettings.LateralAssume
        Assert.Equal(0.02, LA.DYN_dt)
        Assert.Equal(50, LA.DYN_N)
    End Sub

    <Fact>
    Public Sub TimeHistoryDeletePointRemovesOnlyTheSelectedRow()
        ' Time histories: both cells of the middle point of three selected, Delete Point removes
        ' that point alone.
        Dim frm = HelixPileTests.MainWindow()
        Dim left As New List(Of String)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(frm.BTN_TimeHistories),
                                   Sub(f)
                                       Dim th = DirectCast(f, FRM_timeHistory)
                                       HelixPileTests.ClickOn(th.RBTN_New1)
                                       th.DGV_data.Rows.Clear()
                                       For Each t In {"0", "1", "2"}
                                           th.DGV_data.Rows.Add(New String() {t, t})
                                       Next
                                       th.DGV_data.ClearSelection()
                                       th.DGV_data(0, 1).Selected = True
                                       th.DGV_data(1, 1).Selected = True
                                       HelixPileTests.ClickOn(th.BTN_deletePoint)
                                       For Each r As DataGridViewRow In th.DGV_data.Rows
                                           left.Add(CStr(r.Cells(0).Value))
                                       Next
                                       HelixPileTests.ClickOn(th.BTNCancel)
                                   End Sub)
        Assert.Equal({"0", "2"}, left)
    End Sub

    <Fact>
    Public Sub CancelInTheCapEditorKeepsTheCapAsItWas()
        ' The buttons work on the editor's copy of the cap: Cancel drops the added pile and load group.
        Dim frm = HelixPileTests.MainWindow()
        Dim cap = TwoByTwoCap(Project3D.DesignSections(0))
        frm.Show()
        Try
            InCapEditor(frm, Sub(e)
                                 HelixPileTests.ClickOn(e.BTN_ADD_PILE)
                                 HelixPileTests.ClickOn(e.BTN_addLoad)
                                 HelixPileTests.Press(e, "Cancel")
                             End Sub)
            Application.RaiseIdle(EventArgs.Empty)
            Assert.True(frm.Enabled) ' enabled again after the editor, which ends by hiding
        Finally
            frm.Hide()
            frm.Dispose()
        End Try
        Assert.Equal(4, Project3D.DesignSections(0).Footings(0).Piles.Count)
        Assert.Empty(Project3D.DesignSections(0).Footings(0).MyLoads)
    End Sub

    <Fact>
    Public Sub CapWizardOpensOnAProjectWithoutHelicalAnchors()
        ' A project with no helical anchors: the Pile Cap Wizard opens all the same and builds its
        ' 2 x 2 cap on the section's (drilled) pile.
        Dim frm = HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        Project3D.HelicalAnchors = Nothing
        Dim wizard As Boolean
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Pile_CapWiz")),
            Sub(f)
                If TypeOf f Is FRM_PileCapWiz Then
                    wizard = True
                    DirectCast(f, FRM_PileCapWiz).TXT_nX.Text = "2" : DirectCast(f, FRM_PileCapWiz).TXT_nY.Text = "2"
                    HelixPileTests.Press(f, "OK")
                ElseIf TypeOf f Is FRM_Footing Then
                    HelixPileTests.Press(f, "OK")
                Else
                    HelixPileTests.Press(f, "Yes")
                End If
            End Sub)
        Assert.True(wizard)
        Assert.Equal(4, ds.Footings(0).Piles.Count)
    End Sub

    <Fact>
    Public Sub CapPilesFromTheWizardAreDrawnOnThePlan()
        ' Pile Cap Wizard (2 x 2 helical piles, 12 x 10), OK in the cap editor: the plan shows a
        ' plate in each quarter of the cap, and the main window is usable again.
        Dim frm = HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        With ds.PileSupports(0).MyPile : .GeneralType = Helical_Pile.GeneralType_HELICAL : .Index = 0 : End With
        frm.Show()
        Try
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Pile_CapWiz")),
                Sub(f)
                    If TypeOf f Is FRM_PileCapWiz Then
                        Dim w = DirectCast(f, FRM_PileCapWiz)
                        w.TXT_nX.Text = "2" : w.TXT_nY.Text = "2" : w.TXT_Bx.Text = "12" : w.TXT_By.Text = "10"
                    End If
                    HelixPileTests.Press(f, "OK")
                End Sub)
            Application.RaiseIdle(EventArgs.Empty)
            Assert.True(frm.Enabled)
        Finally
            frm.Hide()
            frm.Dispose()
        End Try
        Dim bmp = PlanImage(ds, ds.Footings(0))
        Dim quarters = From x In Enumerable.Range(0, 400), y In Enumerable.Range(0, 400)
                       Where bmp.GetPixel(x, y).ToArgb = Color.Crimson.ToArgb Select Math.Sign(x - 200) * 2 + Math.Sign(y - 200)
        Assert.Equal(4, quarters.Distinct.Count)
    End Sub

    <Fact>
    Public Sub PilesImportFromATabFileSkipsTheHeader()
        Dim frm = HelixPileTests.MainWindow()
        TwoByTwoCap(Project3D.DesignSections(0))
        Dim file = HelixPileTests.TempFile(".txt")
        IO.File.WriteAllLines(file, {"Name" & vbTab & "x" & vbTab & "y", "PA" & vbTab & "1.5" & vbTab & "-2.5"})
        Try
            InCapEditor(frm, Sub(e)
                                 ' The import's file dialog: its file-name box, then Open.
                                 HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(e.BTN_importPiles),
                                     Sub(d) HelixPileTests.FileDialog(d, file, "Open"))
                                 HelixPileTests.Press(e, "OK")
                             End Sub)
        Finally
            IO.File.Delete(file)
        End Try
        Dim cap = Project3D.DesignSections(0).Footings(0)
        Assert.Equal(5, cap.Piles.Count)
        Assert.Equal("PA", cap.Piles(4).MyPile.MyPile.Name)
        Assert.Equal(1.5, cap.Piles(4).localX)
        Assert.Equal(-2.5, cap.Piles(4).localY)
        Assert.Equal(cap.x + 1.5, cap.Piles(4).MyPile.MyPile.X, 9)
    End Sub

    <Fact>
    Public Sub MatchButtonsCopyTheFirstPilesLengthAndEmbedment()
        Dim frm = HelixPileTests.MainWindow()
        Dim cap = TwoByTwoCap(Project3D.DesignSections(0))
        Dim P0 = cap.Piles(0).MyPile.MyPile
        P0.Lfix += 7 : P0.Li(0).dL += 7 : P0.Li(0).Lf += 7
        cap.Piles(0).EmbedmentIntoCap = 0.5
        Dim L0 = P0.GetLength()
        Assert.NotEqual(L0, cap.Piles(3).MyPile.MyPile.GetLength())
        InCapEditor(frm, Sub(e)
                             HelixPileTests.ClickOn(e.BTN_MATCH_PILE_LENGTHS)
                             HelixPileTests.ClickOn(e.BTN_MATCH_EMBED)
                             HelixPileTests.Press(e, "OK")
                         End Sub)
        For Each FP In Project3D.DesignSections(0).Footings(0).Piles
            Assert.Equal(L0, FP.MyPile.MyPile.GetLength(), 6)
            Assert.Equal(0.5, FP.EmbedmentIntoCap)
        Next
    End Sub

    <Fact>
    Public Sub ReimportingACapJointUpdatesItsLoadGroup()
        ' A joint tied to the section's pile cap (type 1) imported to the section three times, its
        ' load read afresh each time as the file importers do (CopyTo): the cap keeps one
        ' "Imported 12" group, holding the last value.
        HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        Dim cap = TwoByTwoCap(ds)
        Dim joint As New MOD_ExternalLoadImporter.ExternalLoadConnection(True) With {.JointName = "12", .DaldaDexTYPE = 1}
        For Each fz In {80.0, 90.0, 100.0}
            Dim read As New MOD_ExternalLoadImporter.ExternalLoadConnection(False) With {.JointName = "12", .DaldaDexTYPE = 1}
            read.MyLoad.VAL.Add(New MOD_LoadGroup.StagePointLoad With {.IsActive = True, .FZ = fz})
            read.CopyTo(False, joint)
            MOD_ExternalLoadImporter.ExternalConnectionLoadGenerator.ImportExternalLoadConnectionToDesignSections(ds, joint)
        Next
        Assert.Single(cap.MyLoads)
        Assert.Equal("Imported 12", cap.MyLoads(0).Name)
        Assert.Equal(100.0, cap.MyLoads(0).MyLoads.Single().VAL(0).FZ)
    End Sub

    <Fact>
    Public Sub StripResultNoneReleasesMomentAndShear()
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_STRIPS_Mxx"))
        Assert.Equal(1, DrawHelicalPileResults.SlabStripResultVisible)
        HelixPileTests.ClickOn(frm.TOG_STRIP_RES_NONE)
        Assert.Equal(-1, DrawHelicalPileResults.SlabStripResultVisible)
        Assert.False(HelixPileTests.Ctl(frm, "TOG_STRIPS_Mxx").Pressed)
        Assert.False(frm.TOG_STRIP_RES_NONE.Pressed)
    End Sub

    <Fact>
    Public Sub SurchargeMenuDeactivatesFromTheCurrentStageOn()
        ' Three stages, the surcharge active in all; on stage 1, "from this Stage > Deactivate".
        Dim frm = HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        AddStageDS(Project3D.DesignSections, 0) : AddStageDS(Project3D.DesignSections, 0)
        Dim view = frm.tabFormHash.Values.First()
        ds.Surcharges.Clear()
        ds.Surcharges.Add(New MOD_StripSurcharges.Surcharge)
        Dim S = ds.Surcharges(0)
        Do While S.Q.Count < ds.Stages.Count : S.Q.Add(New MOD_StripSurcharges.SurchargeStageParameters) : Loop
        For i = 0 To 2 : S.SetActive(i, True) : Next
        ds.StageCur = 1
        HelixPileTests.ClickOn(view.SUR_FromDeactivate)
        Assert.True(S.IsActive(0))
        Assert.False(S.IsActive(1))
        Assert.False(S.IsActive(2))
    End Sub

    <Fact>
    Public Sub LineLoadEditorOkWithTheResetDeclinedKeepsTheResults()
        ' A calculated section with a line load, results flagged: the line load editor's OK, then
        ' Cancel to "This action will reset project results": the results stay.
        Dim frm = HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        HelixPileTests.Calculate(frm)
        ds.AddNewWallLineLoad(0, 0, 10, 0, 0)
        ModMain.IsCalculated = True
        Try
            HelixPileTests.WithDialogs(Sub()
                                           Dim d As New FRM_EditLineLoad(0, 0, 0)
                                       End Sub,
                                       Sub(f)
                                           If TypeOf f Is FRM_EditLineLoad Then HelixPileTests.Press(f, "OK") Else HelixPileTests.Press(f, "Cancel")
                                       End Sub)
        Finally
            ModMain.IsCalculated = False
        End Try
        Assert.True(ds.IsCalculated)
    End Sub

    <Fact>
    Public Sub HorizontalSurfaceLineLoadGivesFlamantVerticalStress()
        ' A horizontal surface line load Px = 10 at 1 to the side of the point and 2 above it:
        ' sz = 2 Px x z^2 / (pi r^4) = 2 * 10 * 1 * 4 / (pi * 25) = 1.0186.
        Assert.Equal(1.018592, MOD_DeepCalculator.DeepCalculatorSimple.SZ_LineLoad(10, 0, 0.3, 2, 1, True), 6)
    End Sub

    <Fact>
    Public Sub PointLoadAtTheGroundSurfaceGivesBoussinesqVerticalStress()
        ' Mindlin's vertical stress for a point load at the ground surface (load depth 0) is
        ' Boussinesq's: P = 100 at 0, the point 2 below it: 3 * 100 * 8 / (2 pi * 32) = 11.9366.
        Assert.Equal(11.936621, MOD_ElasticitySurcharges.ElasticityEquations.Point_Load_Mindlin_Sz_3D(100, 0, 0, 0, 0, 0, 0, -2, 0.3, 0), 6)
    End Sub

    <Fact>
    Public Sub StripPieceLoadActsAtItsCentroid()
        ' A 0.1 long vertical piece of a strip from 0 down to -0.1 with qz = 10 at both ends is a
        ' line load of 1 at its middle, -0.05; the point (1, -1) is 0.95 below it. Melan with v =
        ' 0.5: sz = P z x^2 / (pi r^4) = 0.95 / (pi * 1.9025^2) = 0.08355.
        Dim top As New MODgraphs.Dpoint With {.X = 0, .Y = 0}
        Dim bottom As New MODgraphs.Dpoint With {.X = 0, .Y = -0.1}
        Dim q As New MODgraphs.Dpoint With {.X = 0, .Y = 10}
        Dim p As New MODgraphs.Dpoint With {.X = 1, .Y = -1}
        Assert.Equal(0.083546, MOD_DeepCalculator.DeepCalculatorSimple.DZ_StripLoad(q, q, top, bottom, p, 0.5, False), 6)
    End Sub

    <Fact>
    Public Sub LineLoadNearTheWallTakesTerzaghisWallHeightPressure()
        ' Terzaghi, m = x / H <= 0.4: qh = 0.2 P / H * n / (0.16 + n^2)^2. P = 10 at x = 1 and 2
        ' above the point on a wall 10 high: m = 0.1, n = 0.2, qh = 0.2 * 0.2 / 0.04 = 1.
        Dim report As New MOD_XmlResults.MyXML_Result
        Dim us As New MODprojectInfo.ProjectInformation
        Assert.Equal(1.0, MOD_DeepCalculator.DeepCalculatorSimple.SH_LineLoad(0, 10, 0.3, 2, 1, True, 0, 10, True, 0, report, us), 6)
    End Sub

    <Fact>
    Public Sub GodaWavePressureOnThePileTakesTheDepthFiveWaveHeightsOffThePile()
        ' Stage 0 with water at 3 over the pile's flat ground (0), the ground falling to -6 at the
        ' section's left end, Goda waves (Hs 1, L 100) from the left and the pile top at 2: the
        ' front point is 5 Hs = 5 off the pile (-5, depth 3), so alpha1 = 1.077 and
        ' p1.max = (1.077 + alpha2 0.12) * 0.0624 * Hinc 2.2 = 0.164 ksf in the stage's report.
        Dim frm = HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        Dim st = ds.Stages(0)
        ds.PileSupports(0).MyPile.Z = 2
        st.SurfaceL(0).Y = -6
        st.Water.Z = 3
        st.WaveSettings.DesignMethod = MOD_WavePressures.WaveAnalysisSettings.DesignMethod_Goda
        st.WaveSettings.Hs = 1
        Dim rows = HelixPileTests.Calculate(frm).MyXML(0).MyRow
        Assert.Contains(rows, Function(w) w.Contains("<s v='front'/><x v='= -5 ft"))
        Assert.Contains(rows, Function(w) w.Contains("<s v='1.max'/><x v='= 0.164 ksf"))
    End Sub

    <Fact>
    Public Sub HighWavesFromTheRightLoadTheRightSideOfASideWall()
        ' Stage 0 with water (62.4 pcf) at 3 over the flat ground (0) and high Goda waves (Hs 1)
        ' from the right, on a side wall at x = 0 with its top at 4 and nodes at 3, 2, 1 and 0:
        ' p1.max = 1.077 * 0.0624 * 2.2 = 0.148 ksf at 3.816 and 0.982 p1.max = 0.145 ksf at the
        ' ground, so 0.146 ksf at 1 and an uplift of 0.145 ksf, all on the right side; the left
        ' side takes none.
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        Dim st = ds.Stages(0)
        ds.Staging(0).Water.g = 62.4
        st.Water.Z = 3
        st.WaveSettings.DesignMethod = MOD_WavePressures.WaveAnalysisSettings.DesignMethod_Goda
        st.WaveSettings.Hs = 1
        st.WaveSettings.Side = MOD_WavePressures.WaveAnalysisSettings.Side_Right
        st.WaveSettings.WaveType = MOD_WavePressures.WaveAnalysisSettings.WaveType_Higher
        Dim w As New MOD_WallResults.WallResults
        w.RES.EL = {3.0, 2.0, 1.0, 0.0}
        w.RES.Top = 4
        w.RedimWallResults(ds.Stages.Count - 1, 3)
        st.WaveSettings.CalculateWavePressuresSideWalls(0, ds, New MOD_XmlResults.MyXML_Result, w, Project3D, False, Nothing, False, 1)
        Assert.Equal(0.145937, w.uWaveR(2, 0), 6)
        Assert.Equal(0.145258, w.pu_wave_baseR(0), 6)
        Assert.Equal(0.0, w.uWaveL(2, 0))
        Assert.Equal(0.0, w.pu_wave_baseL(0))
    End Sub

    <Fact>
    Public Sub SummaryTableLeavesThePileRowsBlankForACapSectionWithoutPiles()
        ' Two calculated sections; the second put in pile-cap mode with no footings, so it has no
        ' pile: its pile length and lateral rows are blank (" "), not the first section's pile
        ' (Lfix + Lfree), and the table is built.
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(frm.MNU_Sections_AddAsNew)
        nDesignSection = 0
        frm.PerformAllCalcs(True)
        Dim ds1 = Project3D.DesignSections(1)
        ds1.DaldaDexanalysisMode = 1
        ds1.Footings.Clear()
        ds1.iCritFoot = -1
        Dim s(,) As String = Nothing
        GenerateSummaryTableAllDS(Project3D.DesignSections, s, True)
        Dim p0 = Project3D.DesignSections(0).PileSupports(0)
        Assert.Equal(CStr(Math.Round(p0.Lfix + p0.Lfree, 3)), s(8, 1))
        Assert.Equal(" ", s(8, 2))
        Assert.Equal(" ", s(9, 2))
        Assert.Equal(" ", s(15, 2))
    End Sub

    <Fact>
    Public Sub SharedMomentAxisOfTheCapPilesReachesTheirNegativeMoments()
        ' One cap pile with moments -4 to 1 (x-x) at stage 0: the axis shared by the cap piles'
        ' moment diagrams runs from -4 to 1.
        Dim p As New MOD_Footings.FootingPile
        p.MyPile.MyRes.StressPoints = {New MOD_HelicalPileResults.StressPoint With {.PYpileRES = {New MOD_HelicalPileResults.PYpileResult With {.MTOP_XX = -4, .MBOT_XX = 1}}}}
        Dim cap As New MOD_Footings.Footing(False)
        cap.Piles.Add(p)
        Dim draw(52) As Boolean
        draw(8) = True
        Dim axes As List(Of MODgraphs.GraphSetting) = Nothing, types As List(Of Integer) = Nothing
        MOD_DrawHelicalPileResults.DrawHelicalPileResults.SetGraphSettingsAndAxTypesForALlFootings(0, New List(Of MOD_Footings.Footing) From {cap}, draw, axes, types, 0)
        Assert.Equal(-4, axes(0).Xmin)
        Assert.Equal(1, axes(0).Xmax)
    End Sub

    <Fact>
    Public Sub SharedDisplacementAxisOfTheCapPilesSpansTheirDisplacementsNotTheirAxialLoads()
        ' Displacements shown alone, for a cap pile displaced -3 to 1 under an axial load of 50: the
        ' displacement diagrams find the shared axis, from -3 to 1.
        Dim p As New MOD_Footings.FootingPile
        Dim res As New MOD_HelicalPileResults.PYpileResult With {.DX = -3, .Paxial = 50, .PaxialBot = 50}
        p.MyPile.MyRes.StressPoints = {New MOD_HelicalPileResults.StressPoint With {.PYpileRES = {res, New MOD_HelicalPileResults.PYpileResult With {.DX = 1}}}}
        Dim cap As New MOD_Footings.Footing(False)
        cap.Piles.Add(p)
        Dim draw(52) As Boolean
        draw(10) = True
        Dim axes As List(Of MODgraphs.GraphSetting) = Nothing, types As List(Of Integer) = Nothing
        MOD_DrawHelicalPileResults.DrawHelicalPileResults.SetGraphSettingsAndAxTypesForALlFootings(0, New List(Of MOD_Footings.Footing) From {cap}, draw, axes, types, 0)
        Dim lo, hi As Double
        MOD_DrawHelicalPileResults.DrawHelicalPileResults.AdjustXaxisLimsForGraphSetting(lo, hi, axes, types, graph.Displacement)
        Assert.Equal(-3, lo)
        Assert.Equal(1, hi)
    End Sub

    <Fact>
    Public Sub PileSideViewRaisesTheTopSectionIntoTheHeaderPlate()
        ' The section's vertical pile, head at 0, at 10 px a foot with 5 ft above the head: set 24 in
        ' into a header plate, its top section starts 2 ft (20 px) higher, at y 30 instead of 50.
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        Dim graph As New MODgraphs.GraphSetting With {.Xmin = -10, .Xmax = 10, .Ymin = -30, .Ymax = 5, .ScaleX = 10, .ScaleY = 10, .ReverseY = True}
        Using bmp As New Bitmap(200, 400), g = Graphics.FromImage(bmp), font As New Font("Arial", 8)
            g.Clear(Color.White)
            ds.PileSupports(0).MyPile.drawNH(g, NonHelicalSections, 0, 0, 0, graph, ds.ProjectInfo, False, 255, False, 0, font, False, True, 24)
            Assert.Equal(Color.White.ToArgb, bmp.GetPixel(100, 25).ToArgb)
            Assert.NotEqual(Color.White.ToArgb, bmp.GetPixel(100, 40).ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub TrapezoidLoadsWithAllLoadsZeroAreDrawn()
        ' One trapezoidal load combination with every component 0, as a load just added: the
        ' largest component is 0, and the pile's load drawing must not divide 0 by 0 (NaN, then an
        ' overflow converting it to a pixel).
        HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        Dim loads As New TrapLoadGroup
        loads.Combinations.Add(New MOD_LoadGroup.BasicLoadTrap(1))
        Dim graph As New MODgraphs.GraphSetting With {.ScaleX = 10, .ScaleY = 10}
        Using bmp As New Bitmap(300, 300), g = Graphics.FromImage(bmp), font As New Font("Arial", 8)
            loads.Draw(g, 0, 40, 40, graph, ds.MyInfo, 1, False, 255, font, ds.PileSupports(0).MyPile, False, False)
        End Using
    End Sub

    <Fact>
    Public Sub UserSteelBeamOfAReinforcedPileTurnsWithTheWallOnThePlan()
        ' A wall pile at 90 degrees holding a user H beam 20 deep (flanges 4 thick, 20 wide) at 4 px
        ' a unit: turned like a plain pile's beam, its flanges run across, 32 to 40 px above and
        ' below the centre.
        HelixPileTests.NewProject()
        Dim sec As New MOD_ConcreteSections.ConcreteSection(1) With {.Type = 4, .H = 1, .UseUserRebars = True}
        Dim beam As New MOD_ConcreteSections.PositionedSteelBeam
        beam.BM.Type = 0 : beam.BM.D = 20 : beam.BM.bf = 20 : beam.BM.tf = 4 : beam.BM.tw = 1
        sec.SteelBMS.Add(beam)
        Dim wall As New Wall With {.WallType = 0, .W = 1, .UseReinforcement = True, .Diaphragm = {sec}}
        Using bmp As New Bitmap(200, 200), g = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            MOD_3D_ProjectDraw.ProjectPlanDraw.DrawPlan_WallSingle(g, wall, 90, 100, 100, True, 4, 100, Color.Gray, False, False, Nothing, Nothing, Project3D, Nothing)
            Assert.Equal(Color.Black.ToArgb, bmp.GetPixel(120, 64).ToArgb)
        End Using
    End Sub

    <Fact>
    Public Sub PickingAPileOfOneCapDeselectsThePileOfAnotherCap()
        ' Two 2 x 2 caps in pile-cap mode, the first pile of the second cap selected. A click on
        ' the first pile of the first cap selects it and leaves the second cap's pile unselected,
        ' so one pile only is selected.
        HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        Dim capA = TwoByTwoCap(ds)
        Dim capB = ds.PileCapWizard(0, 5, 20, 20, 0, 2, 2, 0, 3, 0, 0, True, 40, 0, 0, 0, False)
        ds.Footings.Add(capB)
        Dim k = 0
        For Each cap In {capA, capB}
            For Each FP In cap.Piles
                FP.MyPile.MyPile.DetectPath = New MOD_NewDrawingFunctions.DetectionPath(0, 0, 0, 0)
                FP.MyPile.MyPile.DetectPath.GRP.AddRectangle(New Rectangle(20 * k, 0, 10, 10))
                k += 1
            Next
        Next
        Dim pileB = capB.Piles(0).MyPile.MyPile
        pileB.DetectPath.IsSelected = True
        Dim changed = False
        Dim iPile = -1
        Assert.Equal(0, MOD_NewDrawingFunctions.DetectPileCapandFootingPilePixel(ds.Footings, 5, 5, changed, iPile))
        Assert.Equal(0, iPile)
        Assert.True(capA.Piles(0).MyPile.MyPile.DetectPath.IsSelected)
        Assert.False(pileB.DetectPath.IsSelected)
        Assert.True(changed)
    End Sub

    <Fact>
    Public Sub DrilledShaftBetaBelowFifteenBlowsScalesTheDepthRule()
        ' Drilled shaft side resistance (FHWA 1999), US units, fine-grained soil at 16 ft with N60
        ' 10: beta = 10 / 15 x (1.5 - 0.135 x 4) = 0.64, not 10 / 15 - 0.54 clamped to 0.25.
        Dim m As New MOD_Pile_DRILLED.FHWA_DRILLED_PILE_METHODS
        Dim us As New MODprojectInfo.ProjectInformation : us.UnitSystem = 1
        Assert.Equal(0.64, m.CALTRANS_CohesionlessSideResistanceDrilledShafts_Ko(1.0, us, 16, 10, 0), 9)
    End Sub

    <Fact>
    Public Sub DrilledShaftTipInSoftClayTakesTheDisturbanceFactorInUsUnits()
        ' Tip of a drilled shaft in clay, US units (ksf), z/D 3: Nc = 9; su 0.4 ksf is below 0.5, so
        ' Nc x 0.67: qp = 9 x 0.67 x 0.4 = 2.412 (3.6 without the reduction).
        Dim m As New MOD_Pile_DRILLED.FHWA_DRILLED_PILE_METHODS
        Dim us As New MODprojectInfo.ProjectInformation : us.UnitSystem = 1
        Assert.Equal(2.412, m.FHWA_1999_qtipClays(3, 0.4, us), 9)
        ' su 1 ksf keeps Nc 9: qp = 9.
        Assert.Equal(9.0, m.FHWA_1999_qtipClays(3, 1.0, us), 9)
    End Sub

    <Fact>
    Public Sub As3600ConcreteShearCapsTheCubeRootOfTheStrengthNotTheStrength()
        ' AS 3600 concrete shear (AS_BeamConcreteShearStrength), metric (cm, kN, MPa): a T-beam web
        ' 30 x 50, top cover 5, four top bars of 3.14 cm2, f'c 32 MPa, no axial load. b1 = 1.1 (1.6 -
        ' 0.45) = 1.265 and f'c^(1/3) = 3.1748 (under its cap of 4), so Vuc = 1.265 * 30 * 45 *
        ' 3.1748 * 0.1 * (12.56 / 1350)^(1/3) = 114.03 kN; capping f'c itself at 4 halves it (57.02).
        HelixPileTests.NewProject()
        Dim si As New MODprojectInfo.ProjectInformation
        MODprojectInfo.ResetProjectInfo(si, 2)
        Dim sec As New MOD_ConcreteSections.ConcreteSection(0)
        sec.Type = 1 : sec.Tw = 30 : sec.H = 50 : sec.Fc = 32
        sec.RStop(0).C = 5 : sec.RStop(0).N = 4 : sec.RStop(0).R.Ast = 3.14
        Dim report As New MOD_XmlResults.MyXML_Result
        Assert.Equal(114.0319, New MOD_RCsolver_Calculations.RCsolver().AS_BeamConcreteShearStrength(sec, 0, 0, report, False, si, False), 4)
    End Sub

    <Fact>
    Public Sub AciDoublyReinforcedBeamSplitsTheTensionSteelBetweenConcreteAndSteelCouples()
        ' ACI rectangular beam (ACI_RECT_TensileArea), US units: b 12, d 20, compression bars at 2.5,
        ' f'c 4, fy 60 ksi, phi 0.9, Mu 400 k-ft = 4800 k-in. The stress block 8.23 is over beta1 c =
        ' 0.85 * 7.5 = 6.375, so C = 0.85 * 4 * 12 * 6.375 = 260.1 k, Muc = 0.9 C (20 - 3.1875) =
        ' 3935.64 and Mus = 864.36 k-in; fs' = 29000 * 0.003 * 5 / 7.5 = 58 ksi. As' = 864.36 /
        ' (0.9 * 54.6 * 17.5) = 1.0051 and As = C / fy + 864.36 / (0.9 * 60 * 17.5) = 4.335 + 0.9147.
        Dim us As New MODprojectInfo.ProjectInformation
        MODprojectInfo.ResetProjectInfo(us, 1)
        Dim code As New MOD_ConcreteCode.ConcreteCode With {.Fb = 0.9}
        Dim report As New MOD_XmlResults.MyXML_Result
        Dim asComp As Double
        Dim ast = New MOD_RCsolver_Calculations.RCsolver().ACI_RECT_TensileArea(12, 20, 2.5, 4, 60, 400, code, us, report, asComp, 29000)
        Assert.Equal(1.00513, asComp, 5)
        Assert.Equal(5.24967, ast, 5)
    End Sub

    <Fact>
    Public Sub AciTensionBarSpacingTakesTheSmallerOfItsTwoLimits()
        ' ACI 318 bar spacing for crack control (ACI_MaxTensileBarSpacing), US units: fy 60 ksi, so
        ' fs = 40 ksi, and a #8 bar (1 in) at 2.5 in cover, clear cover 2 in: s = 600 / 40 - 2.5 * 2
        ' = 10 in, and at most 480 / 40 = 12 in, so 10 in (not the larger limit, 12 in).
        Dim us As New MODprojectInfo.ProjectInformation
        MODprojectInfo.ResetProjectInfo(us, 1)
        Dim bar As New MOD_Concrete.Rebar With {.D = 1.0, .Ast = 0.79}
        Dim report As New MOD_XmlResults.MyXML_Result
        Assert.Equal(10.0, New MOD_RCsolver_Calculations.RCsolver().ACI_MaxTensileBarSpacing(60, 2.5, bar, report, us), 9)
    End Sub

    <Fact>
    Public Sub BuriedStripLoadOnASliceCountsOnlyItsPartInsideTheSlice()
        ' Qy_StripLoad, slice from x 0 to 10 with its base at 0 and its top at 10. A vertical strip at
        ' x 5, 10 per unit from 12 down to -2, adds 10 * 10 = 100 (not 10 * 12 down to -2); a strip
        ' from (2, 15) to (8, 5) enters through the top at (5, 10) and adds 10 * Sqrt(3^2 + 5^2).
        Dim sur As New MOD_StripSurcharges.Surcharge With {.X1 = 5, .X2 = 5}
        sur.Q.Add(New MOD_StripSurcharges.SurchargeStageParameters With {.IsActive = True, .Z1 = 12, .Z2 = -2, .qZ1 = 10, .qZ2 = 10})
        Dim slip As New MOD_SlopeStabl.SlidingSurface
        Dim q1, q2 As Double
        Assert.Equal(100.0, slip.Qy_StripLoad(0, sur, 0.0, 0.0, 10.0, 0.0, 10.0, 10.0, Nothing, q1, q2, 1.0, Nothing), 9)
        sur.X1 = 2 : sur.X2 = 8 : sur.Q(0).Z1 = 15 : sur.Q(0).Z2 = 5
        Assert.Equal(10 * Math.Sqrt(34), slip.Qy_StripLoad(0, sur, 0.0, 0.0, 10.0, 0.0, 10.0, 10.0, Nothing, q1, q2, 1.0, Nothing), 9)
    End Sub

    <Fact>
    Public Sub BuriedStripHorizontalLoadTurnsAboutTheCentreAtItsOwnElevation()
        ' MQx_StripLoad: a buried strip of 10 per unit from x 2 to 8, 1 below the ground, in a slip
        ' surface from x 0 to 10 with its base 9 below the strip, about a centre 10 above the strip:
        ' 10 * 6 * 10 = 600.
        HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        Dim z = Math.Min(MOD_SVE.Y_SurfaceGeneral(0, 2.0, ds, Project3D), MOD_SVE.Y_SurfaceGeneral(0, 8.0, ds, Project3D)) - 1
        Dim sur As New MOD_StripSurcharges.Surcharge With {.X1 = 2, .X2 = 8}
        sur.Q.Add(New MOD_StripSurcharges.SurchargeStageParameters With {.IsActive = True, .Z1 = z, .Z2 = z, .qX1 = 10, .qX2 = 10})
        Dim slip As New MOD_SlopeStabl.SlidingSurface
        slip.Slices = {New MOD_SlopeStabl.SlopeSlice(0) With {.Xs1 = 0, .Xs2 = 10, .DX = 10, .Zs1 = z - 9, .Zs2 = z - 9}}
        Dim centre As New MOD_SlopeStabl.SlopePoint With {.X = 5, .Y = z + 10}
        Assert.Equal(600.0, slip.MQx_StripLoad(0, sur, slip, centre, ds, 1.0, Project3D), 6)
    End Sub

    <Fact>
    Public Sub TensionCrackOnTheRightKeepsTheSlipSurfaceUpToTheCrackDepth()
        ' TensionCrack_AdjustSurface, driving side on the right, crack 2.5 deep: a slip surface at
        ' x 0 to 4, 6, 5, 3, 2 and 0.5 below the ground, reaches the crack depth between x 2 and 3,
        ' so it keeps x 0, 1 and 2 and ends at x 2.5.
        HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        Dim xs = {0.0, 1.0, 2.0, 3.0, 4.0}
        Dim depth = {6.0, 5.0, 3.0, 2.0, 0.5}
        Dim ys = xs.Select(Function(x, k) MOD_SVE.Y_SurfaceGeneral(0, x, ds, Project3D) - depth(k)).ToArray()
        Dim sls As New MOD_SlopeStabl.SlopeSearch With {.UseTensionCrack = True, .Crack_Depth = 2.5}
        MOD_SlopeStabl.TensionCrack_AdjustSurface(xs, ys, ds, Nothing, Nothing, 0, Nothing, sls, 1, False, False, Project3D)
        Assert.Equal(4, xs.Length)
        Assert.Equal(2.0, xs(2), 9)
        Assert.Equal(2.5, xs(3), 9)
    End Sub

End Class
