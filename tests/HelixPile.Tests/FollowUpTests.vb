' Tests of follow-ups to the main window's jobs: the pile dialog (Edit pile) with its install method,
' minimum length, section drawing and buttons, the surface line editor of the section view, and the
' torque-profile editor.
Imports System.Reflection
Imports System.Windows.Forms
Imports HelixPile
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DesignSection
Imports Xunit

Public Class FollowUpTests

    <Fact>
    Public Sub PileDialogKeepsAnUntouchedInstallMethodWithoutAsking()
        ' The new project's pile stores no install method (0), which the dialog shows as its first
        ' entry (Drilled): OK keeps it and asks nothing; another entry is written and asked about.
        Dim frm = HelixPileTests.MainWindow()
        Dim pile = Function() Project3D.DesignSections(0).PileSupports(0).MyPile
        Assert.Equal(0, pile().PileInstallMethod)
        Dim asked As New List(Of String)
        Dim answer = Sub(entry As Integer)
                         HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_EditPile")),
                                                    Sub(f)
                                                        If TypeOf f Is FRM_HelicalPileSupport Then
                                                            If entry >= 0 Then CType(HelixPileTests.Ctl(f, "CBX_PileTypeMethod"), ComboBox).SelectedIndex = entry
                                                            HelixPileTests.Press(f, "BTNOk")
                                                        Else
                                                            asked.Add(f.Text)
                                                            HelixPileTests.Press(f, "No") ' keep the analysis methods
                                                        End If
                                                    End Sub)
                     End Sub
        answer(-1)
        Assert.Empty(asked)
        Assert.Equal(0, pile().PileInstallMethod)
        answer(1) ' Driven
        Assert.Equal(2, pile().PileInstallMethod)
        Assert.Equal("DeepFoundation", Assert.Single(asked))
    End Sub

    <Fact>
    Public Sub PileLengthBelowTheSectionsMinimumIsRaisedToIt()
        ' The drilled pile's embedded length typed below the minimum of the pile's helical section:
        ' the dialog says so and its box takes the minimum, which OK writes to the pile.
        Dim frm = HelixPileTests.MainWindow()
        Dim pile = Project3D.DesignSections(0).PileSupports(0).MyPile
        Dim minLf = Math.Round(HelicalAnchors(pile.Index).Return_MinFixedLength(), 2)
        Assert.True(minLf > 0)
        Dim told = 0
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_EditPile")),
                                   Sub(f)
                                       If TypeOf f Is FRM_HelicalPileSupport Then
                                           HelixPileTests.TypeInto(CType(HelixPileTests.Ctl(f, "NH_TXT_Lfix"), Control), CStr(minLf / 2))
                                           HelixPileTests.Press(f, "BTNOk")
                                       Else
                                           told += 1
                                           HelixPileTests.Press(f, "No")
                                       End If
                                   End Sub)
        Assert.Equal(1, told)
        Assert.Equal(minLf, Project3D.DesignSections(0).PileSupports(0).MyPile.Lfix)
    End Sub

    <Fact>
    Public Sub PileDialogDrawsTheSectionAndItsButtonsWork()
        ' Edit pile: the section is drawn; "..." offers the Lu presets; "Show full calculations"
        ' shows the calculated pile's report; the section's "Edit" opens the section editor, whose
        ' new section the list then shows.
        Dim frm = HelixPileTests.MainWindow()
        Project3D.DesignSections(0).PileSupports(0).MyPile.GeneralType = Helical_Pile.GeneralType_HELICAL ' its section is a pipe
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnCalcSelected"))
        Dim n = Project3D.HelicalAnchors.Length, drawn, menuShown As Boolean, lu As String = "", report As String = "", listed As Integer
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_EditPile")),
                                   Sub(f)
                                       Try
                                           Dim pb = CType(HelixPileTests.Ctl(f, "PictureBox1"), PictureBox)
                                           Using bmp As New Drawing.Bitmap(pb.Width, pb.Height), g = Drawing.Graphics.FromImage(bmp)
                                               HelixPileTests.Raise(pb, "Paint", New PaintEventArgs(g, pb.ClientRectangle))
                                               drawn = Enumerable.Range(0, bmp.Width \ 3).Any(Function(x) bmp.GetPixel(x, bmp.Height \ 2).ToArgb() <> Drawing.Color.White.ToArgb()) ' the pipe's wall
                                           End Using
                                           Dim menu = CType(HelixPileTests.Ctl(f, "CNTM_LuV"), ContextMenuStrip)
                                           HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "BTN_ToolLuV"))
                                           menuShown = menu.Visible
                                           HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "MediumSoilLuToolStripMenuItem"))
                                           menu.Close()
                                           lu = CType(HelixPileTests.Ctl(f, "TXT_LuV"), Control).Text
                                           HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "BTN_ShowCalcs"))
                                           Application.OpenForms.Cast(Of Form).Single(Function(x) x.Text = "Calculation review").Close()
                                           report = IO.File.ReadAllText(ModMain.XMLcalcDirectory & "calc.html")
                                           HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "RBTN_EditSection")),
                                                                      Sub(h)
                                                                          If TypeOf h Is FRM_Helical Then HelixPileTests.ClickOn(HelixPileTests.Ctl(h, "RBTN_New1"))
                                                                          HelixPileTests.Press(h, "OK") ' the editor, then its warning that the results go
                                                                      End Sub)
                                           listed = CType(HelixPileTests.Ctl(f, "CBX_Index"), ComboBox).Items.Count
                                       Finally
                                           HelixPileTests.Press(f, "BTNCancel") ' it hides itself (its Close may be held by a box's check)
                                       End Try
                                   End Sub)
        Assert.True(drawn)
        Assert.True(menuShown)
        Assert.Equal("7.5", lu)
        Assert.Contains("Calculate pile capacities", report)
        Assert.Equal(n + 1, listed)
    End Sub

    <Fact>
    Public Sub PileElementAcceptedInThePileDialogTakesThePilesLengths()
        ' A pile support element opened for editing shows its pile in the pile dialog; OK gives
        ' the element the pile's lengths.
        HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        Dim el As New MOD_SupportElement.SupportElement With {.Type = MOD_SupportElement.SupportElement.Type_Pile, .ConnectStartItemTag = "", .ConnectEndItemTag = ""}
        el.SetStages(ds.GetNumberOfStages)
        Dim pile = ds.PileSupports(0).MyPile
        pile.CopySupport(pile, el.MyPile.MyPile.MyPile, True, True)
        Dim shown = False
        HelixPileTests.WithDialogs(Sub() el.HandleFormLaunch(0, 0, False, ds),
                                   Sub(f)
                                       shown = shown OrElse TypeOf f Is FRM_HelicalPileSupport
                                       HelixPileTests.Press(f, If(TypeOf f Is FRM_HelicalPileSupport, "BTNOk", "No"))
                                   End Sub)
        Assert.True(shown)
        Assert.Equal(pile.Lfix, el.Lfix)
        Assert.Equal(pile.Lfree, el.Lfree)
    End Sub

    <Fact>
    Public Sub SurfaceLineRowDeletedRenumbersTheRows()
        ' The custom water surface's editor (a double click on it in the section view): a point
        ' deleted with the Delete key goes, and the rows are numbered again.
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        ds.Stages(0).Water.UseCustomSurface = True
        ReDim ds.Stages(0).Water.CustomSurface.PT(3)
        For i = 0 To 3
            ds.Stages(0).Water.CustomSurface.PT(i).X = -20 + 10 * i
            ds.Stages(0).Water.CustomSurface.PT(i).Y = -5
        Next
        Dim headers As New List(Of String)
        HelixPileTests.WithDialogs(Sub()
                                       Dim e As New FRM_EditSurfaceLine(ds.Stages(0).Water.CustomSurface, ds, 0, 0)
                                   End Sub,
                                   Sub(f)
                                       Dim g = CType(HelixPileTests.Ctl(f, "DGR_L"), DataGridView)
                                       ' The Delete key's steps as Windows Forms takes them (Mono's grid raises neither
                                       ' user event there).
                                       g.CurrentCell = g(0, 1)
                                       Dim row = g.Rows(1), deleting As New DataGridViewRowCancelEventArgs(row)
                                       HelixPileTests.Raise(g, "UserDeletingRow", deleting)
                                       Assert.False(deleting.Cancel)
                                       g.Rows.Remove(row)
                                       HelixPileTests.Raise(g, "UserDeletedRow", New DataGridViewRowEventArgs(row))
                                       headers.AddRange(g.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.HeaderCell.Value)))
                                       HelixPileTests.Press(f, "OK")
                                   End Sub)
        Assert.Equal({"0", "1", "2"}, headers)
        Dim pt = ds.Stages(0).Water.CustomSurface.PT
        Assert.Equal({-20.0, 0.0, 10.0}, pt.Select(Function(p) p.X))
    End Sub

    <Fact>
    Public Sub SurfaceLineMoveKeepsAPointTypedBeforeIt()
        ' The custom water surface's editor: a Z typed in the grid, then "Move Z." by 1 moves
        ' every point, the typed one included.
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        ds.Stages(0).Water.UseCustomSurface = True
        ReDim ds.Stages(0).Water.CustomSurface.PT(2)
        For i = 0 To 2
            ds.Stages(0).Water.CustomSurface.PT(i).X = -20 + 10 * i
            ds.Stages(0).Water.CustomSurface.PT(i).Y = -5
        Next
        HelixPileTests.WithDialogs(Sub()
                                       Dim e As New FRM_EditSurfaceLine(ds.Stages(0).Water.CustomSurface, ds, 0, 0)
                                   End Sub,
                                   Sub(f)
                                       CType(HelixPileTests.Ctl(f, "DGR_L"), DataGridView)(1, 1).Value = "-3"
                                       CType(HelixPileTests.Ctl(f, "TXT_MoveUp"), Control).Text = "1"
                                       HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "BTN_MoveUp"))
                                       HelixPileTests.Press(f, "OK")
                                   End Sub)
        Assert.Equal({-4.0, -2.0, -4.0}, ds.Stages(0).Water.CustomSurface.PT.Select(Function(p) p.Y))
    End Sub

    <Fact>
    Public Sub DeletingATorqueProfileMovesTheSectionsLinkToIt()
        ' "Torque Factor Profile" editor: with the first profile deleted, OK keeps the section on
        ' the profile it had picked (the second, now the first).
        Dim frm = HelixPileTests.MainWindow()
        Assert.Equal(2, MOD_Helical.TorqueInstallationProfiles.Length)
        Dim second = MOD_Helical.TorqueInstallationProfiles(1).Name
        Project3D.DesignSections(0).TorqueFactorProfile = 1
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "Button4")),
                                   Sub(f)
                                       CType(HelixPileTests.Ctl(f, "BoringList"), ListBox).SelectedIndex = 0
                                       HelixPileTests.Press(f, "RBTN_Delete")
                                       HelixPileTests.Press(f, "OK")
                                   End Sub)
        Assert.Single(MOD_Helical.TorqueInstallationProfiles)
        Assert.Equal(second, MOD_Helical.TorqueInstallationProfiles(0).Name)
        Assert.Equal(0, Project3D.DesignSections(0).TorqueFactorProfile)
    End Sub

    <Fact>
    Public Sub DeletingEveryTorqueProfileLeavesNoneAndUnlinksTheSection()
        ' "Torque Factor Profile" editor: deleting both profiles, then OK, leaves no profiles and
        ' the section linked to none.
        Dim frm = HelixPileTests.MainWindow()
        Assert.Equal(2, MOD_Helical.TorqueInstallationProfiles.Length)
        Project3D.DesignSections(0).TorqueFactorProfile = 1
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "Button4")),
                                   Sub(f)
                                       HelixPileTests.Press(f, "RBTN_Delete")
                                       HelixPileTests.Press(f, "RBTN_Delete")
                                       HelixPileTests.Press(f, "OK")
                                   End Sub)
        Assert.Null(MOD_Helical.TorqueInstallationProfiles)
        Assert.Equal(-1, Project3D.DesignSections(0).TorqueFactorProfile)
    End Sub

    <Fact>
    Public Sub TorqueProfileRowGivenOnlyItsFactorKeepsTheDiameterTheGridShows()
        ' "Torque Factor Profile" editor: a row started by typing only its factor shows the
        ' diameter above plus the step; OK keeps that diameter.
        Dim frm = HelixPileTests.MainWindow()
        Dim diams = MOD_Helical.TorqueInstallationProfiles(0).DIAM.ToArray()
        Dim shown As Object = Nothing
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "Button4")),
                                   Sub(f)
                                       Dim g = CType(HelixPileTests.Ctl(f, "DGV"), DataGridView)
                                       Dim row = g.Rows.Add()
                                       HelixPileTests.Raise(g, "UserAddedRow", New DataGridViewRowEventArgs(g.Rows(g.Rows.Count - 1)))
                                       g(1, row).Value = "0.5"
                                       HelixPileTests.Raise(g, "CellValidated", New DataGridViewCellEventArgs(1, row))
                                       shown = g(0, row).Value
                                       HelixPileTests.Press(f, "OK")
                                   End Sub)
        Dim saved = MOD_Helical.TorqueInstallationProfiles(0)
        Assert.Equal(diams.Length + 1, saved.DIAM.Length)
        Assert.True(CDbl(shown) > diams.Last())
        Assert.Equal(CDbl(shown), saved.DIAM.Last())
        Assert.Equal(0.5, saved.FACTOR.Last())
    End Sub

    Private Shared Function Excavated(ground As Double(,), cutX As Double(), cutY As Double()) As String
        Dim st As New MOD_StageClass.Stage
        st.SurfaceL = Enumerable.Range(0, ground.GetLength(0)).Select(Function(i) New MODgraphs.Dpoint With {.X = ground(i, 0), .Y = ground(i, 1)}).ToArray()
        MOD_DesignSection.PerformExcavation(0, st, cutX, cutY)
        Return String.Join(" ", st.SurfaceL.Select(Function(p) "(" & p.X & "," & p.Y & ")"))
    End Function

    <Fact>
    Public Sub ExcavationStartingOnTheGroundKeepsItsCorner()
        ' Level ground from (-8, 0) to (8, 0), dug along (0, 0), (1, -4), (8, -4): the cut starts on
        ' the ground, so the dug profile keeps its corner (0, 0) and the ground left of it stays at
        ' 0 (not a slope from (-8, 0) down to (1, -4)).
        Assert.Equal("(-8,0) (0,0) (1,-4) (8,-4)", Excavated({{-8, 0}, {8, 0}}, {0, 1, 8}, {0, -4, -4}))
    End Sub

    <Fact>
    Public Sub ExcavationFindsEveryCrossingOfTheGround()
        ' Ground (0, 0), (8, -2), (16, 0) dug level at -1 from 0 to 16: the cut crosses the ground
        ' at 4 and at 12, so the ground at 12 stays at -1 (not -1.5 on a line to (16, -1)).
        Assert.Equal("(0,-1) (4,-1) (8,-2) (12,-1) (16,-1)", Excavated({{0, 0}, {8, -2}, {16, 0}}, {0, 16}, {-1, -1}))
    End Sub

    <Fact>
    Public Sub RightGroundFromTerrainThatStartsPastTheWallStillStartsAtTheWall()
        ' Terrain at 5 over plan x 10 to 30, a section along x with its wall and right ground at 0
        ' and its end at 40: the right ground taken from the terrain starts at the wall, 0, then
        ' follows the terrain from 10 (not starting at 10, leaving 0 to 10 without ground).
        HelixPileTests.NewProject()
        Dim topo As New MOD_Surfaces3D.Surface3D With {.TopoPoints = New ValriLix.TopoPointCollection}
        For Each xy In {(10, -10), (30, -10), (30, 10), (10, 10)}
            topo.TopoPoints.AddTopoPoint(New ValriLix.Entities.sTopoPoint With {.x = xy.Item1, .y = xy.Item2, .z = 5})
        Next
        topo.SetSurfaceDTMwithoutGrid()
        Project3D.Surfaces3D.Insert(0, topo)
        Dim ds = Project3D.DesignSections(0)
        ds.AngleFromY = 0 : ds.Staging(0).MyWall.X = 0 : ds.Staging(0).MyWall.Y = 0
        For Each st In ds.Staging(0).S
            st.SurfaceL = {New MODgraphs.Dpoint With {.X = -20}, New MODgraphs.Dpoint With {.X = 40}}
            st.SurfaceR = {New MODgraphs.Dpoint With {.X = 0}, New MODgraphs.Dpoint With {.X = 40}}
        Next
        Project3D_Deep.GenerateSurfacePointsDSfromTopoRight(ds, Project3D, 0, False, 0)
        Assert.Equal({0.0, 10, 20, 30}, ds.Staging(0).S(0).SurfaceR.Select(Function(p) Math.Round(p.X, 6)))
    End Sub

    <Fact>
    Public Sub NewSurfaceSurchargeGetsItsLoadAtEveryStage()
        ' A surface strip of qz 1 picked from -10 to -5 on the new project's section: it is added
        ' with one entry per stage, each qz 1 at the ground of that stage, active from the current
        ' stage on.
        HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        Dim n = ds.Surcharges.Count
        MOD_DesignSection.AddNewSurfaceSurcharge(ds.Surcharges, -10, 0, -5, 0, 1, 0, 0)
        Assert.Equal(n + 1, ds.Surcharges.Count)
        Dim q = ds.Surcharges(n).Q
        Assert.Equal(ds.Stages.Count, q.Count)
        For i = 0 To q.Count - 1
            Assert.Equal(1.0, q(i).qZ1)
            Assert.Equal(1.0, q(i).qZ2)
            Assert.Equal(MOD_DesignSection.SurfaceElevationAtX(ds.Stages(i).SurfaceL, -10), q(i).Z1)
            Assert.Equal(i >= ds.StageCur, q(i).IsActive)
        Next
    End Sub

    <Fact>
    Public Sub BuildingNearTheFarEndOfAWallIsWithinTheSearchDistance()
        ' A wall segment from (0, 0) to (100, 0) and a building centred at (90, 3), 3 from the wall:
        ' a damage search within 5 of the walls flags it (not only buildings near the start, 0, 0).
        HelixPileTests.NewProject()
        Dim n = Project3D.NODES.Count
        Project3D.NODES.Add(New MOD_NodeClass.NODE(True) With {.X = 0, .Y = 0})
        Project3D.NODES.Add(New MOD_NodeClass.NODE(True) With {.X = 100, .Y = 0})
        Dim wp As New MOD_WallPerimeters.WallPerimeter(True, Project3D)
        Dim seg = wp.AddNewSegment()
        seg.StartPT.N1 = n : seg.EndPT.N1 = n + 1
        Project3D.WallPerimeters.Add(wp)
        Project3D.ExtrudedStructures.Add(New MOD_ExtrudedStructure.ExtrudedStructure With {.AveLocation = New MOD_NodeClass.NODE(False) With {.X = 90, .Y = 3}})
        Assert.Equal(1, Project3D.SetExtrudedStructuresWithinSearchDistance(5, 1))
    End Sub

    <Fact>
    Public Sub SegmentEditedInAClonedWallPerimeterLeavesTheOriginalAsItWas()
        ' A perimeter with one segment of L1 5, cloned: setting the clone's segment to L1 7 leaves
        ' the original's at 5, and the clone's segment keeps the tag of the one it copies.
        HelixPileTests.NewProject()
        Dim wp As New MOD_WallPerimeters.WallPerimeter(True, Project3D)
        Dim seg = wp.AddNewSegment()
        seg.L1 = 5
        Dim clone = MOD_WallPerimeters.WallPerimeter.CloneList(New List(Of MOD_WallPerimeters.WallPerimeter) From {wp}, Project3D)
        clone(0).SEGS(0).L1 = 7
        Assert.Equal(5.0, seg.L1)
        Assert.Equal(seg.Tag, clone(0).SEGS(0).Tag)
    End Sub

    <Fact>
    Public Sub CrossSectionsAddedOnThePlanGetTagsOfTheirOwn()
        ' Two cross sections drawn on the plan, each accepted with OK in its dialog: they are tagged
        ' GEOS_ with the next two numbers of the project's counter (not both "0").
        HelixPileTests.NewProject()
        Dim c = Project3D.CounterNextGeoSection
        Dim line As New ModBorings.SurfaceLine With {.PT = {New MODgraphs.Dpoint With {.X = 0}, New MODgraphs.Dpoint With {.X = 10}}}
        For i = 1 To 2
            HelixPileTests.WithDialogs(Sub() MOD_DeepCommandCenter.DeepCommandCenters.AddCrossSection(line, Project3D, New List(Of GMap.NET.PointLatLng)), Sub(f) HelixPileTests.Press(f, "OK"))
        Next
        Assert.Equal({"GEOS_" & c, "GEOS_" & (c + 1)}, Project3D.GeoSections.Skip(Project3D.GeoSections.Count - 2).Select(Function(g) g.Tag))
    End Sub

    <Fact>
    Public Sub SpokenSupportLevelIsADepthOrAnElevationAsSaid()
        ' "Add fixity 4 depth" and "add fixity 4 elevation" on a wall whose top is 10: the first
        ' goes 4 below the top, at 6, the second at elevation 4.
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        ds.Staging(0).MyWall.Top = 10
        ds.Staging(0).S(0).BaseWallIsActive = True
        ds.Staging(0).S(0).SurfaceL = {New MODgraphs.Dpoint With {.X = -20, .Y = 10}, New MODgraphs.Dpoint With {.X = 0, .Y = 10}}
        ds.Staging(0).S(0).SurfaceR = {New MODgraphs.Dpoint With {.X = 0, .Y = 0}, New MODgraphs.Dpoint With {.X = 20, .Y = 0}}
        Dim level = Function(word As Integer)
                        Dim vc As New MyVoiceCommandActionResult With {.MyReasonActs = New List(Of Integer) From {ReasonChoices.Item_FixedSupport, word}, .MyNumber = New List(Of Double) From {4}}
                        Call New MOD_DeepCommandCenter.DeepCommandCenters().HandleSupportAdd(Project3D, vc, Project3D.DesignSections, 0, 0, False)
                        Return ds.Supports.Last().Z
                    End Function
        Assert.Equal(6.0, level(ReasonChoices.Item_Depth))
        Assert.Equal(4.0, level(ReasonChoices.Item_Elevation))
    End Sub

    <Fact>
    Public Sub SpokenInitialWaterLevelIsSetOnTheFirstStage()
        ' "Initial water elevation 3" said while stage 1 is shown: stage 0 gets water at 3 on both
        ' sides, stage 1 keeps its own, and the shown stage stays 1.
        HelixPileTests.NewProject()
        AddStageDS(Project3D.DesignSections, 0)
        Dim ds = Project3D.DesignSections(0)
        Dim before = ds.Water(0, 1).Z
        Dim vc As New MyVoiceCommandActionResult With {.MyReasonActs = New List(Of Integer) From {ReasonChoices.Item_InitialWaterElevation, ReasonChoices.Item_Elevation}, .MyNumber = New List(Of Double) From {3}}
        Dim n = 1
        Call New MOD_DeepCommandCenter.DeepCommandCenters().HandleSetWaterLevel(vc, ds, n, False)
        Assert.Equal({3.0, 3.0}, {ds.Water(0, 0).Z, ds.Water(0, 0).Zexc})
        Assert.Equal(before, ds.Water(0, 1).Z)
        Assert.Equal(1, n)
    End Sub

    <Fact>
    Public Sub ReinforcementGroupLayersAllStartAtTheWall()
        ' Geogrid layers 5 long, level, at 0, 1 and 2 behind the face at x 0 of a retaining wall:
        ' each runs from the face at 0 to -5 (not each starting where the one below ended).
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        ds.Staging(0).MyWall.UseRT_Wall = True
        ds.Staging(0).S(0).SurfaceL = {New MODgraphs.Dpoint With {.X = -20, .Y = 5}, New MODgraphs.Dpoint With {.X = 0, .Y = 5}}
        ds.Staging(0).S(0).SurfaceR = {New MODgraphs.Dpoint With {.X = 0, .Y = -5}, New MODgraphs.Dpoint With {.X = 20, .Y = -5}}
        Project3D.WallSections = {New MOD_Walls.Wall}
        Dim n = ds.Supports.Count
        Call New MOD_DeepCommandCenter.DeepCommandCenters().AddNewMSEreinforcementGroup(ds.Supports, 0, 2, 1, 0, 5, 0, 0, -1, 0, ds, Project3D, 9)
        Assert.Equal({0.0, 0.0, 0.0}, ds.Supports.Skip(n).Select(Function(s) s.X))
        Assert.Equal({5.0, 5.0, 5.0}, ds.Supports.Skip(n).Select(Function(s) s.Lfix))
    End Sub

    <Fact>
    Public Sub ReinforcementUnderTheUserCodeWithSkinTestsTakesTheTestedSafetyFactor()
        ' A soil reinforcement's pull-out under the user soil code with the skin-friction test option
        ' on: its safety factor is the code's tested factor (F_QskinNailsTests), not the charts' one.
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        ds.Staging(0).S(0).SurfaceL = {New MODgraphs.Dpoint With {.X = -20, .Y = 5}, New MODgraphs.Dpoint With {.X = 0, .Y = 5}}
        ds.Staging(0).S(0).SurfaceR = {New MODgraphs.Dpoint With {.X = 0, .Y = -5}, New MODgraphs.Dpoint With {.X = 20, .Y = -5}}
        Project3D.WallSections = {New MOD_Walls.Wall}
        Call New MOD_DeepCommandCenter.DeepCommandCenters().AddNewMSEreinforcementGroup(ds.Supports, 0, 0, 1, 0, 5, 0, 0, -1, 0, ds, Project3D, 9)
        Dim sp = ds.Supports.Last()
        MOD_Supports.REDIM_Support_Results(ds.GetNumberOfStages, sp, False, Project3D.Slabs, ds.ProjectInfo) ' as the calculation starts
        Dim code As New MOD_SoilCodes.General_SoilCode(0)
        code.S(0).F_Qskin = 2
        code.S(0).F_QskinNailsTests = 3
        ds.Staging(0).S(0).SoilCode_Use = True
        ds.SlopeSR = {New MOD_SlopeStabl.SlopeSearch With {.SoilNails_UseQskinTests = True}}
        sp.SetSoilReinfSkinFrictionsAtEachNode(0, ds, Project3D.Borings(0), Project3D.Soils, code, False, False, Project3D, sp.SoilReinfResults(0), New MyXML_Result, 0)
        Assert.Equal(3.0, sp.FS_GEO(0))
    End Sub

    <Fact>
    Public Sub WallOptionChosenForTheRightWallIsSetOnTheRightWallOnly()
        ' Ka for c turned on for wall 1, the right wall, of a section with two walls: the right
        ' wall takes it and the left keeps its own; Kp for c turned on for wall 0 goes to the left
        ' wall only.
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        ds.SetNumberOfWalls(1)
        ds.Staging(1).S.Add(New MOD_StageClass.Stage)
        ds.UseRightWall = True
        Dim v = 0
        Dim cc As New MOD_DeepCommandCenter.DeepCommandCenters
        cc.Apply_CalculationCommand(ds, 0, mnu.MnuEngChoice.UseKaC, True, WallSID.DriveSide, False, False, 1, v)
        Assert.Equal({False, True}, {ds.Staging(0).S(0).UseWallKaC, ds.Staging(1).S(0).UseWallKaC})
        cc.Apply_CalculationCommand(ds, 0, mnu.MnuEngChoice.UseKpC, True, WallSID.DriveSide, False, False, 0, v)
        Assert.Equal({True, False}, {ds.Staging(0).S(0).UseWallKpC, ds.Staging(1).S(0).UseWallKpC})
    End Sub

    <Fact>
    Public Sub BreakwaterWithCustomWaterRunsItsWaterLineUpTheSeaSlope()
        ' A condensed single-slope breakwater (crest 20 from -5 to 5, slopes 1 : 2.5, no wall, no
        ' toe) on a seabed at -10 left of 0 and at 0 right of it, with water at -5 on the sea side
        ' and -8 on the harbour side: the water line meets the sea slope, from its toe (-80, -10)
        ' to the crest (-5, 20), at x -67.5 (not a crash reading crest points the list lacks).
        HelixPileTests.NewProject()
        Project3D.WallSections = {New MOD_Walls.Wall}
        Dim ds = Project3D.DesignSections(0)
        ds.LayerLines.Add(New ModBorings.SurfaceLine)
        ds.SlopeSR = {New MOD_SlopeStabl.SlopeSearch}
        For Each st In ds.Staging(0).S
            st.SurfaceL = {New MODgraphs.Dpoint With {.X = -100, .Y = -10}, New MODgraphs.Dpoint With {.X = 0, .Y = -10}}
            st.SurfaceR = {New MODgraphs.Dpoint With {.X = 0}, New MODgraphs.Dpoint With {.X = 100}}
        Next
        Dim t As New MOD_EmbankmentTemplate.EmbankmentTemplate With {.TYPE = 1, .SPECIFY_TOE_ON_LEFT = False, .SOIL_INDEX = 0}
        Dim w = DesignSection.GenerateBreakwaterFromEmbankmentTemplate(Project3D, -100, 100, t, True, True, -5, -8).Staging(0).S(1).Water
        Assert.True(w.UseCustomSurface)
        Assert.Equal({-5.0, -5.0}, {w.CustomSurface.PT(0).Y, w.CustomSurface.PT(1).Y})
        Assert.Equal(-67.5, w.CustomSurface.PT(1).X, 6)
    End Sub

    ' The new project made ready for the import of a PILOT test's boring.
    Private Shared Sub PilotProject()
        HelixPileTests.NewProject()
        Project3D.Soils.Clear() : Project3D.Soils.Add(New MODsoils.Soil(False)) ' as ImportPILOTProjectData leaves them
        Project3D.Borings.Clear()
    End Sub

    <Fact>
    Public Sub PilotBoringCountsTheDepthOfAnSptRowWithoutDescription()
        ' PILOT import of a test's SPT rows (toe 850 plus 60 embedded: the boring's top is 910):
        ' sand 10 deep, a row with no description 5 deep, then clay, which starts 15 down, at 895.
        PilotProject()
        Dim row = Function(d As String, h As Double) New MOD_ImportPILOTdatabase.BoreholeSPTInfo With {.Description = d, .Depth = h, .AverageSPTValue = 12}
        Dim rec As New MOD_ImportPILOTdatabase.PILOTLoadTestRecord With {.LabNumber = "1", .PileToeElevation = "850", .EmbeddedPileLength = 60,
            .BoreholeSPTInformation = New List(Of MOD_ImportPILOTdatabase.BoreholeSPTInfo) From {row("brown sand", 10), row("", 5), row("gray clay", 10)}}
        Dim import = GetType(MOD_ImportPILOTdatabase).GetMethod("ImportBoringDataFromSPT_PILOT", BindingFlags.NonPublic Or BindingFlags.Static)
        Assert.True(CBool(import.Invoke(Nothing, {rec, Project3D})))
        Dim layers = Project3D.Borings.Last().MyLayers
        Assert.Equal({910.0, 895.0}, {layers(1).EL, layers(2).EL})
    End Sub

    <Fact>
    Public Sub PilotLoadTestMergeKeepsATestThatContinuesNone()
        ' A section's three stages point at three PILOT load tests: the second continues the first
        ' (it starts unloaded at the first's last deflection), the third is a tension test. The
        ' merge joins the second into the first and keeps the third with its stage.
        HelixPileTests.NewProject()
        AddStageDS(Project3D.DesignSections, 0) : AddStageDS(Project3D.DesignSections, 0)
        Dim test = Function(name As String, p As Double(), y As Double())
                       Dim t As New MOD_LoadTest.LoadTest With {.Name = name}
                       t.PY.P = p : t.PY.y = y
                       Return t
                   End Function
        Project3D.LoadTestRecords = {test("Main", {0, 50, 100}, {0, 0.5, 1}), test("Cont", {0, 0.5, 120, 150}, {1, 1, 1.2, 1.5}), test("Pull", {0, 40}, {0, 0.3})}
        Project3D.LoadTestRecords(2).IsTensionTest = True
        For i = 0 To 2 : Project3D.DesignSections(0).Stages(i).LoadTestIndex = i : Next
        GetType(MOD_ImportPILOTdatabase).GetMethod("MergeLoadTests", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {Project3D})
        Assert.Equal({"Main - Merge (Cont)", "Pull"}, Project3D.LoadTestRecords.Select(Function(t) t.Name))
        Dim ds = Project3D.DesignSections(0)
        Assert.Equal(1, ds.GetNumberOfStages())
        Assert.Equal({0, 1}, {ds.Stages(0).LoadTestIndex, ds.Stages(1).LoadTestIndex})
    End Sub

    <Fact>
    Public Sub PilotBoringWithoutToeElevationKeepsTheDefaultWaterDepth()
        ' PILOT import of a test's average soil profile whose pile toe elevation is not given and
        ' whose water table reads "895 ft": the boring's top is unknown, so no depth follows from
        ' that elevation and the water table stays at the default depth, 5.
        PilotProject()
        Dim rec As New MOD_ImportPILOTdatabase.PILOTLoadTestRecord With {.LabNumber = "1", .PileToeElevation = "", .WaterTableLocation = "895 ft",
            .AverageSoilProfile = New List(Of MOD_ImportPILOTdatabase.AverageSoilProfileLayer) From {
                New MOD_ImportPILOTdatabase.AverageSoilProfileLayer With {.SoilLayer = 1, .MaterialDescription = "brown sand", .Thickness = 10, .NAVG = "12"}}}
        GetType(MOD_ImportPILOTdatabase).GetMethod("ImportBoringDataFromPILOT", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {rec, Project3D})
        Assert.Equal(5.0, Project3D.Borings.Last().DepthWaterTable)
    End Sub

    <Fact>
    Public Sub SlopeCriterionMetOnTheFirstSegmentGivesAPointOnIt()
        ' Acceptance by slope (dy/dP 0.025, as the preset from slope): the pile's load-settlement
        ' curve (0, 0), (10, 0.5), (20, 2) already sinks 0.05 per unit load on its first segment,
        ' so the point is found there, between the start (slope 0) and (10, 0.5) at half the way:
        ' (5, 0.25), not an error.
        Dim pc As New MOD_Pile_Settlement_Acceptance.PileSettlementAcceptance
        Dim curve As New MOD_HelicalPileResults.PYresponse With {.P = {0.0, 10, 20}, .y = {0.0, 0.5, 2}}
        Dim y, p As Double
        Assert.True(pc.FindPYatSlope(curve, 0.025, y, p))
        Assert.Equal(0.25, y, 9)
        Assert.Equal(5.0, p, 9)
    End Sub

    <Fact>
    Public Sub FrictionTorqueOfTheShaftIsItsFrictionTimesTheRadius()
        ' Installation torque by the friction method of a shaft 2 long of diameter 0.5 with a
        ' friction of 3 along it, in soil with no friction angle and no cohesion (so the plates add
        ' nothing): the shaft's friction force, 3 x pi x 0.5 x 2, times its radius 0.25.
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        Dim cx = ds.ProjectInfo.ConvDX
        Dim sp As New MOD_HelicalPileResults.StressPoint With {.X = {0.0, 0}, .Y = {0.0, 0}, .Z = {0.0, -2}, .D_Shaft = {0.5, 0.5}, .tf_shaftForTorque = {3.0, 3}}
        Dim res As New MOD_HelicalPileResults.HelicalPileResults
        res.MyTipPlate.RedimStages(0)
        res.MyPlates = {New MOD_Helical.HelicPlateResults}
        res.MyPlates(0).RedimStages(0)
        Dim torque = New MOD_PileSettlementAnalysis.PileAnalysisCalculator().InstallationTorqueWithFrictionMethod(0, ds, sp, New MOD_Helical.Helical_Anchor, res)
        Assert.Equal(3 * Math.PI * 0.5 * cx * 2 * (0.25 * cx), torque, 9)
    End Sub

    <Fact>
    Public Sub CustomAxialGroupFactorOfEachCapPileHoldsAtEveryStage()
        ' A pile cap whose axial group factors are the user's own (custom p-z): pile 1 given 0.8 and
        ' pile 2 given 0.6, over three stages, keep their own factor at every stage.
        HelixPileTests.NewProject()
        Dim f As New MOD_Footings.Footing(True) With {.VerticalGroupMode = VerticalGroupInteractionMode__1.CustomPY}
        For Each pz In {0.8, 0.6}
            Dim fp As New MOD_Footings.FootingPile
            fp.UserPY.PZ = pz
            f.Piles.Add(fp)
        Next
        Dim axial(), bearing() As MOD_PYred.PYred
        Call New MOD_PileSettlementAnalysis.PileAnalysisCalculator().CalculatePZaxialInteractiorFactors(f, axial, bearing, 2, Project3D.DesignSections(0), Project3D.Soils, Project3D)
        Assert.Equal({0.8, 0.8, 0.8}, axial(0).Pred)
        Assert.Equal({0.6, 0.6, 0.6}, axial(1).Pred)
        Assert.Equal({0.6, 0.6, 0.6}, bearing(1).Pred)
    End Sub

    <Fact>
    Public Sub RingOfSixtyFiveDegreeSegmentsGetsItsKeyAndCounters()
        ' A rectangular-type segmental ring asked for 65 degree segments: five of them fill 325
        ' degrees, so the ring is the A segment with its two counter segments and a 35 degree key.
        HelixPileTests.NewProject()
        Dim rings = MOD_SegmentalLining.SegmentalRingGenerator.GenerateSegmentalRings(0, 6.0, 0.3, Project3D.GeneralInfo, 65.0)
        Assert.Equal({"A", "BL", "BR", "C"}, rings.Select(Function(r) r.Name).ToArray())
        Assert.Equal(35.0, rings(3).THETA_DEG, 9)
    End Sub

    <Fact>
    Public Sub BatteredBlockOfASegmentalWallEndsAtItsTopRightCorner()
        ' A segmental block wall of one block 0.6 wide at its base and 0.4 at its top, its right
        ' face battered back: the least x of its right side is the top-right corner's, 0.4.
        HelixPileTests.NewProject()
        Dim w As New MOD_RT_WALL.RT_Wall
        w.Blocks.Add(New MOD_SegmentalBlock.SegmentalBlock With {.h = 0.5, .b = 0.6, .Btop = 0.4})
        MOD_SegmentalBlock.SegmentalBlock.PositionBlockList(w.Blocks, 0.0, 0.0, 0.0, Project3D.GeneralInfo)
        Assert.Equal(0.4, w.Return_RightSideXminBlocks(), 9)
    End Sub

    <Fact>
    Public Sub DeckSectionDepthRefusedAsTextLeavesTheNextDimensionKept()
        ' The deck section editor: H typed as "x" is refused, then wo typed as 1.5 is taken, and OK
        ' hands over the section with its old H and the new wo.
        HelixPileTests.NewProject()
        ' The deck's list (MOD_DeckSections) is reached through lambdas: it is built on the
        ' project's concrete at its first use, which must come after NewProject.
        Dim newDeck = Sub() MOD_DeckSections.DeckSections = New SpanSectionlist
        Dim deckSection = Function() CType(MOD_DeckSections.DeckSections.sections(0), boxgirderSection)
        newDeck()
        Dim H As Double = deckSection().H
        Dim f As New Form_SpanSections
        Try
            HelixPileTests.WithDialogs(Sub()
                                           HelixPileTests.TypeInto(f.Box_H, "x")
                                           HelixPileTests.TypeInto(f.Box_wo, "1.5")
                                       End Sub, Sub(m) HelixPileTests.Press(m, "OK"))
            HelixPileTests.ClickOn(f.ok)
            Assert.Equal(H, deckSection().H)
            Assert.Equal(1.5, deckSection().wo)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TwoFootingsOnARetainingWallLineAddTheirLoads()
        ' A level two-node line 2 below the ground under a 2 x 2 footing of 40 whose base is 1 deep:
        ' a second such footing at the same place doubles the line's vertical load at both nodes.
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        Dim g As Double = MOD_SVE.Y_SurfaceGeneral(0, 0.0, ds)
        Dim st As New MOD_StageClass.Stage
        st.SurfaceL = {New MODgraphs.Dpoint With {.X = -10, .Y = g}, New MODgraphs.Dpoint With {.X = 10, .Y = g}}
        Dim footing = Function()
                          Dim f As New MOD_Footings.Footing(True) With {.x = 0, .y = 0, .Bx = 2, .By = 2, .z = g - 1}
                          f.RedimStages(0, False)
                          f.IsActive(0) = True : f.P(0) = 40
                          Return f
                      End Function
        Dim line = Function(n As Integer)
                       Dim r As New MOD_RT_Line.RT_Line
                       r.np = 1
                       r.xp = {-1.0, 1.0}
                       r.yp = {g - 2, g - 2}
                       r.IsAtBot = {False}
                       ReDim r.qy(1, 0)
                       Dim fts As New List(Of MOD_Footings.Footing)
                       For i = 1 To n : fts.Add(footing()) : Next
                       MOD_RT_WALL.Calc_RT_LineFootingsSur(0, r, fts, New WallResults, 0.0, 0.0, st, 1, Project3D.Soils, ds,
                                                          MOD_SoilCodes.UserSoilCodes(0), New MOD_WallResults.WallInstance, Project3D, 2.0, False)
                       Return r
                   End Function
        Dim one = line(1), two = line(2)
        Assert.True(one.qy(0, 0) > 0)
        Assert.Equal(2 * one.qy(0, 0), two.qy(0, 0), 9)
        Assert.Equal(2 * one.qy(1, 0), two.qy(1, 0), 9)
    End Sub

    <Fact>
    Public Sub InorganicClayTakesTheValuesOfAClay()
        ' "Stiff inorganic clay" is a clay like "stiff clay": it gets neither the organic clay
        ' values (Su 15, unit weight 14) nor the caps for heavy organics.
        Dim soil = Function(d As String) MOD_SoilsFromDescriptionDetailed.SoilDescriptionClassifier.CreateSoilFromDatasetDescription(d)
        Dim clay = soil("stiff clay"), inorganic = soil("stiff inorganic clay")
        Assert.Equal({clay.Su, clay.gt, clay.E}, {inorganic.Su, inorganic.gt, inorganic.E})
    End Sub

    <Fact>
    Public Sub SoilStatisticsGiveTheStandardDeviationOfTheValues()
        ' Friction angles 30, 30 and 33 average 31: their standard deviation is sqrt((1 + 1 + 4) / 3)
        ' = 1.414, not the mean absolute deviation 4 / 3.
        Dim pts As New List(Of MOD_SoilStatPoint.SoilStatPoint)
        For Each v In {30.0, 30.0, 33.0}
            pts.Add(New MOD_SoilStatPoint.SoilStatPoint With {.VAL = v})
        Next
        Dim dist As New MOD_SoilStatisticalSettings.StatisticalDistributionSet(25)
        dist.SetFromStatisticalPoints(pts, 1, 0)
        Assert.Equal(31.0, dist.ave, 9)
        Assert.Equal(Math.Sqrt(2), dist.StdDev, 9)
    End Sub

    <Fact>
    Public Sub GeogridCapacityLossAtItsDefaultKeepsAlmostAllOfIt()
        ' A geogrid's capacity loss turned on at its default CapLoss of 1 (percent lost) keeps 0.99
        ' of the structural capacity, not 1 %.
        HelixPileTests.NewProject()
        Project3D.GeoGrids.Add(New MOD_Geogrids.GeoGrid With {.ULS = 30})
        Dim sr As New MOD_SoilReinforcement.SoilReinforcement(0, 0, 0, 0, 5, 0, 0, 1, 2)
        sr.Index = Project3D.GeoGrids.Count - 1
        Dim ds = Project3D.DesignSections(0)
        Dim code = MOD_SoilCodes.UserSoilCodes(0)
        Dim capacity = Function(useLoss As Boolean)
                           sr.UseCapacityLoss(0) = useLoss
                           Return sr.CalculateSTR_OneStage_OneSoilReinf(0, sr, ds, code, Project3D)
                       End Function
        Dim full = capacity(False)
        Assert.True(full > 0)
        Assert.Equal(0.99 * full, capacity(True), 9)
    End Sub
End Class
