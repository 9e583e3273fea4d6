' Tests of the Properties tab of the main window: CPT logs, SPT and DCP records and structural
' materials, each opened from its ribbon control, filled as a user would, picked for the section and
' calculated; then the rules these rest on (record remapping, the steel library file, the toggles).
Imports System.Windows.Forms
Imports HelixPile
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Materials
Imports Xunit

Public Class PropertiesTests

    ' Types value into cell (row, col) of grid as a user would: rows are added through the new-row
    ' line (UserAddedRow) up to row, then the cell is set and validated.
    Private Shared Sub TypeCell(grid As DataGridView, row As Integer, col As Integer, value As String)
        While grid.Rows.Count - 1 <= row
            grid.Rows.Add()
            HelixPileTests.Raise(grid, "UserAddedRow", New DataGridViewRowEventArgs(grid.Rows(grid.Rows.Count - 1)))
        End While
        grid.Rows(row).Cells(col).Value = value
        HelixPileTests.Raise(grid, "CellValidated", New DataGridViewCellEventArgs(col, row))
    End Sub

    ' The main window without SPT, CPT or DCP records.
    Private Shared Function Window() As FRM_Main
        Dim frm = HelixPileTests.MainWindow()
        Project3D.SPT_Records.Clear() : Project3D.CPTlogs.Clear() : Project3D.DCP_Records.Clear()
        Return frm
    End Function

    ' SPT Records: a record of the blow counts given, added in the editor (which opens with no record).
    Private Shared Sub AddSptRecord(frm As FRM_Main, n1 As String, n2 As String)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "SPLT_SPT")),
            Sub(f)
                HelixPileTests.Press(f, "RBTN_Add")
                Dim g = CType(HelixPileTests.Ctl(f, "DGV"), DataGridView)
                TypeCell(g, 0, 1, n1)
                TypeCell(g, 1, 0, "200")
                TypeCell(g, 1, 1, n2)
                HelixPileTests.Press(f, "OK")
            End Sub)
    End Sub

    <Fact>
    Public Sub SptRecordOfTwoRowsIsKeptPickedAndUsedByTheSptBearingMethod()
        Dim frm = Window()
        AddSptRecord(frm, "12", "30")
        Assert.Equal(1, Project3D.SPT_Records.Count)
        Assert.Equal(2, Project3D.SPT_Records(0).DP.Length)
        Assert.Equal(30.0, Project3D.SPT_Records(0).DP(1).SPT)
        ' The bearing method "SPT values" (CBX_BearingCapacityEQ of the Analysis tab) with the record
        ' picked: the calculation keeps the method (with no record it says so and switches to
        ' Meyerhof/Hansen). The method gives a plate's bearing: a helical pile's plates (the new
        ' project's drilled pile bears by it only at its tip, which its settings leave out).
        Project3D.DesignSections(0).Stages(0).HelicalSettings.BearingCapEquation = MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings.BearingEq_SPT
        With Project3D.DesignSections(0).PileSupports(0).MyPile
            .GeneralType = Helical_Pile.GeneralType_HELICAL : .Index = 0 : .Lfix = 6 : .Lfree = 0
        End With
        CType(HelixPileTests.Ctl(frm, "CBX_SPTS"), Elegant.Ui.ComboBox).SelectedIndex = 1
        Assert.Equal(0, Project3D.DesignSections(0).SPTindex)
        Dim first = HelixPileTests.Calculate(frm).PultGEO(0)
        Assert.True(first > 0)
        Assert.Equal(MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings.BearingEq_SPT, Project3D.DesignSections(0).Stages(0).HelicalSettings.BearingCapEquation)
        ' A second record with half the blow counts, picked: the plate bears lambda N, so half.
        AddSptRecord(frm, "6", "15")
        CType(HelixPileTests.Ctl(frm, "CBX_SPTS"), Elegant.Ui.ComboBox).SelectedIndex = 2
        Assert.Equal(1, Project3D.DesignSections(0).SPTindex)
        Assert.Equal(first / 2, HelixPileTests.Calculate(frm).PultGEO(0), 6)
    End Sub

    <Fact>
    Public Sub CptLogIsKeptPickedAndChangesTheCapacity()
        Dim frm = Window()
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_CPT")),
            Sub(f)
                HelixPileTests.Press(f, "BTN_New")
                Dim g = CType(HelixPileTests.Ctl(f, "DGV_Data"), DataGridView)
                g.Rows.Add("1", "20", "0.1", "0")
                g.Rows.Add("200", "150", "1.5", "0")
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Equal(1, Project3D.CPTlogs.Count)
        Assert.Equal(2, Project3D.CPTlogs(0).Number_of_Samples)
        Dim unassigned = HelixPileTests.Calculate(frm).PultGEO(0)
        CType(HelixPileTests.Ctl(frm, "CBX_CPTs"), Elegant.Ui.ComboBox).SelectedIndex = 1
        Assert.Equal(0, Project3D.DesignSections(0).CPTindex)
        ' The shaft friction from the log, by LCPC 1982 (all pile types).
        CType(HelixPileTests.Ctl(frm, "CBX_CPT_SideMethod"), Elegant.Ui.ComboBox).SelectedIndex = 4
        Assert.Equal(MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings.CPT_fsSideMethod_LCPC, Project3D.DesignSections(0).Stages(0).HelicalSettings.CPT_fsSideMethod)
        Assert.NotEqual(unassigned, HelixPileTests.Calculate(frm).PultGEO(0))
    End Sub

    <Fact>
    Public Sub CptEditorOpenedAgainShowsAndKeepsTheReadings()
        Dim frm = Window()
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_CPT")),
            Sub(f)
                HelixPileTests.Press(f, "BTN_New")
                CType(HelixPileTests.Ctl(f, "DGV_Data"), DataGridView).Rows.Add("5", "20", "0.1", "2")
                HelixPileTests.Press(f, "BTN_New")
                CType(HelixPileTests.Ctl(f, "DGV_Data"), DataGridView).Rows.Add("5", "150", "1.5", "3")
                HelixPileTests.Press(f, "OK")
            End Sub)
        Dim shown As Object = Nothing
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_CPT")),
            Sub(f)
                shown = CType(HelixPileTests.Ctl(f, "DGV_Data"), DataGridView).Rows(0).Cells(1).Value
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Equal(20.0, CDbl(shown))
        Assert.Equal(20.0, Project3D.CPTlogs(0).Samples(0).MyData.qc)
        Assert.Equal(1.5, Project3D.CPTlogs(1).Samples(0).MyData.fs)
        Assert.Equal(3.0, Project3D.CPTlogs(1).Samples(0).MyData.u2)
    End Sub

    <Fact>
    Public Sub DcpRecordIsKeptPickedAndChangesTheCapacity()
        Dim frm = Window()
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "SPLT_DCP")),
            Sub(f)
                HelixPileTests.Press(f, "RBTN_Add")
                Dim g = CType(HelixPileTests.Ctl(f, "DGV"), DataGridView)
                TypeCell(g, 0, 0, "1")
                TypeCell(g, 0, 1, "3")
                TypeCell(g, 1, 0, "12")
                TypeCell(g, 1, 1, "25")
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Equal(1, Project3D.DCP_Records.Count)
        Assert.Equal(2, Project3D.DCP_Records(0).DP.Count)
        Assert.Equal(25, Project3D.DCP_Records(0).DP(1).N10)
        Dim unassigned = HelixPileTests.Calculate(frm).PultGEO(0)
        CType(HelixPileTests.Ctl(frm, "CBX_DCP_Index"), Elegant.Ui.ComboBox).SelectedIndex = 1
        Assert.Equal(0, Project3D.DesignSections(0).DCP_Index)
        ' DCP Methods: "TRM Ductile Driven (2022)" takes the shaft resistance from the record's N10.
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_DCP_TRM"))
        Assert.Equal(MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings.DCP_METHOD_TRM_DuctilePiles, Project3D.DesignSections(0).Stages(0).HelicalSettings.DCP_Method)
        Assert.Equal("DCP: TRM 22", CType(HelixPileTests.Ctl(frm, "SPLT_DCP_Methods"), Control).Text)
        Assert.NotEqual(unassigned, HelixPileTests.Calculate(frm).PultGEO(0))
    End Sub

    <Fact>
    Public Sub DcpPointDeletedWithTheDeleteKeyGoesAlone()
        ' DCP records: a point deleted with the Delete key goes, and the points around it stay.
        Dim frm = Window()
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "SPLT_DCP")),
            Sub(f)
                HelixPileTests.Press(f, "RBTN_Add")
                Dim g = CType(HelixPileTests.Ctl(f, "DGV"), DataGridView)
                TypeCell(g, 0, 0, "1") : TypeCell(g, 0, 1, "3")
                TypeCell(g, 1, 0, "2") : TypeCell(g, 1, 1, "5")
                TypeCell(g, 2, 0, "3") : TypeCell(g, 2, 1, "7")
                ' The Delete key's steps as Windows Forms takes them (Mono's grid raises neither
                ' user event there): the row at that index goes unless the handler cancels.
                Dim row = g.Rows(1), deleting As New DataGridViewRowCancelEventArgs(row)
                HelixPileTests.Raise(g, "UserDeletingRow", deleting)
                If Not deleting.Cancel Then
                    g.Rows.RemoveAt(1)
                    HelixPileTests.Raise(g, "UserDeletedRow", New DataGridViewRowEventArgs(row))
                End If
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Equal({1.0, 3.0}, Project3D.DCP_Records(0).DP.Select(Function(p) CDbl(p.Z)))
    End Sub

    <Fact>
    Public Sub MaterialsFromTheLibrariesAreKeptAndThePickedConcreteIsUsed()
        Dim frm = Window()
        Dim nSteel = Project3D.Steel.Length, nConc = Project3D.Concrete.Length
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnSteel")),
            Sub(f)
                Dim names = CType(HelixPileTests.Ctl(f, "CBX_SteelMat"), ComboBox)
                names.SelectedItem = "S355" : HelixPileTests.Press(f, "BTN_AddSteel")
                names.SelectedItem = "A500 Gr C" : HelixPileTests.Press(f, "BTN_AddSteel")
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Equal(nSteel + 2, Project3D.Steel.Length)
        Assert.Equal("S355", Project3D.Steel(nSteel).Name)
        ' 355 MPa in the project's ksi (the default project is in US units).
        Assert.Equal(51.5, Project3D.Steel(nSteel).Ft(0), 1)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "btnMaterialConcrete")),
            Sub(f)
                Dim names = CType(HelixPileTests.Ctl(f, "CBX_Conc"), ComboBox)
                names.SelectedItem = "C20/25" : HelixPileTests.Press(f, "BTN_Add_Conc")
                names.SelectedItem = "C35/45" : HelixPileTests.Press(f, "BTN_Add_Conc")
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Equal(nConc + 2, Project3D.Concrete.Length)
        Assert.Equal("C35/45", Project3D.Concrete(nConc + 1).Name)
        ' A grouted pile (its RC encasement) stiffens with the concrete picked for it.
        Dim ds = Project3D.DesignSections(0)
        Dim hp = ds.PileSupports(0).MyPile
        Dim h = HelicalAnchors(hp.Index)
        h.HasExternalRC = True : h.RC.A = 4 * h.A
        hp.Lexternal = 1000
        Dim k = Function(iConc As Integer) As Double
                    h.RC.ConcMatIndex = iConc
                    Return hp.Kaxial_Shaft(0, h, 1.0, ds.Stages(0).HelicalSettings, ds.ProjectInfo, False, False, 0.5, ds.PileSupports(0).MyRes)
                End Function
        Assert.True(k(nConc + 1) > k(nConc))
    End Sub
    <Fact>
    Public Sub DeletingAnSptRecordMovesTheSectionsPickAndCancelKeepsTheRecords()
        Dim frm = Window()
        AddSptRecord(frm, "5", "10")
        AddSptRecord(frm, "20", "40")
        Assert.Equal(2, Project3D.SPT_Records.Count)
        CType(HelixPileTests.Ctl(frm, "CBX_SPTS"), Elegant.Ui.ComboBox).SelectedIndex = 2
        Assert.Equal(1, Project3D.DesignSections(0).SPTindex)
        ' Cancel: the records stay as they were.
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "SPLT_SPT")),
            Sub(f)
                HelixPileTests.Press(f, "RBTN_Delete")
                HelixPileTests.Press(f, "Cancel")
            End Sub)
        Assert.Equal(2, Project3D.SPT_Records.Count)
        ' Deleting the first record: the section's record becomes the first one.
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "SPLT_SPT")),
            Sub(f)
                HelixPileTests.Press(f, "RBTN_Delete")
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Equal(1, Project3D.SPT_Records.Count)
        Assert.Equal(40.0, Project3D.SPT_Records(0).DP(1).SPT)
        Assert.Equal(0, Project3D.DesignSections(0).SPTindex)
    End Sub

    <Fact>
    Public Sub DeletingTheOnlySptRecordLeavesNoRecord()
        Dim frm = Window()
        AddSptRecord(frm, "12", "30")
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "SPLT_SPT")),
            Sub(f)
                HelixPileTests.Press(f, "RBTN_Delete")
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Equal(0, Project3D.SPT_Records.Count)
    End Sub

    <Fact>
    Public Sub SptRowGivenOnlyItsBlowCountKeepsTheDepthTheGridShows()
        ' The added row shows the depth above plus the step; the record keeps that depth.
        Dim frm = Window()
        Dim shown As Object = Nothing
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "SPLT_SPT")),
            Sub(f)
                HelixPileTests.Press(f, "RBTN_Add")
                Dim g = CType(HelixPileTests.Ctl(f, "DGV"), DataGridView)
                TypeCell(g, 0, 1, "12")
                TypeCell(g, 1, 1, "30")
                shown = g(0, 1).Value
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Equal(6.0, CDbl(shown))
        Assert.Equal({1.0, 6.0}, Project3D.SPT_Records(0).DP.Select(Function(p) p.Z))
        Assert.Equal(30.0, Project3D.SPT_Records(0).DP(1).SPT)
    End Sub

    <Fact>
    Public Sub SptLayerDeletedWithDeleteLayerGoesAlone()
        Dim frm = Window()
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "SPLT_SPT")),
            Sub(f)
                HelixPileTests.Press(f, "RBTN_Add")
                Dim g = CType(HelixPileTests.Ctl(f, "DGV"), DataGridView)
                TypeCell(g, 0, 0, "1") : TypeCell(g, 0, 1, "3")
                TypeCell(g, 1, 0, "2") : TypeCell(g, 1, 1, "5")
                TypeCell(g, 2, 0, "3") : TypeCell(g, 2, 1, "7")
                g.CurrentCell = g(0, 1)
                HelixPileTests.Press(f, "BTN_DeleteLayer")
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Equal({1.0, 3.0}, Project3D.SPT_Records(0).DP.Select(Function(p) p.Z))
        Assert.Equal({3.0, 7.0}, Project3D.SPT_Records(0).DP.Select(Function(p) p.SPT))
    End Sub

    <Fact>
    Public Sub CptAnalysisOptionsSetOnlyTheirOwnStageSetting()
        Dim frm = Window()
        Dim h = Project3D.DesignSections(0).Stages(0).HelicalSettings
        Dim ignore = h.IgnoreCPTsoilStrengths
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "CHK_CPT_EstTipProp"))
        Assert.Equal(CType(HelixPileTests.Ctl(frm, "CHK_CPT_EstTipProp"), Elegant.Ui.ToggleButton).Pressed, h.CPT_EstTipProperties)
        Assert.Equal(ignore, h.IgnoreCPTsoilStrengths)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_CPT_IgnoreSamplePoints"))
        Assert.Equal(Not ignore, h.IgnoreCPTsoilStrengths)
        ' The tip method combo leaves the shaft method alone.
        Dim side = h.CPT_fsSideMethod
        CType(HelixPileTests.Ctl(frm, "CBX_CPT_TipMethod"), Elegant.Ui.ComboBox).SelectedIndex = 4
        Assert.Equal(4, h.CPT_TipMethod)
        Assert.Equal(side, h.CPT_fsSideMethod)
    End Sub

    <Fact>
    Public Sub SteelLibraryFileGivesEachSteelWithItsThicknessRanges()
        ModMain.ParentDirectory = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "\"
        ModMain.SetNewUnitConversions(ModMain.UnitConvert)
        Dim file = ModMain.ParentDirectory & "stlw\materlib.CSV"
        ' The names start on line 4; the US set-up (SetUS_SteelBeamMaterials) asks for A36 and A50.
        Dim names() As String = Nothing
        Material_ReadNamesfromSteelWDatabase(names, file)
        Assert.Equal("S235", names(0))
        Assert.Contains("A36", names) : Assert.Contains("A50", names)
        ' A name in any case; metric (unit system 2) as stored: t in cm, g = 7.85 * 9.806 kN/m3.
        Dim m As StructuralMaterial
        ResetMat(m)
        Assert.True(Material_fromSteelWDatabase("s355", file, m, 2))
        Assert.Equal("S355", m.Name)
        Assert.Equal(2, m.Ft.Length)
        Assert.Equal(335.0, m.Ft(1))
        Assert.Equal(470.0, m.Fut(1))
        Assert.Equal(8.0, m.TH(1), 9)
        Assert.Equal(77.0, m.g, 9)
        ' A name the library lacks leaves the material as it was.
        Assert.False(Material_fromSteelWDatabase("S999", file, m, 2))
        Assert.Equal("S355", m.Name)
    End Sub

    <Fact>
    Public Sub MicheWaveSetUpPlacesTheCrestOfTheWaveLoadOnAPileStandingInWater()
        ' A pile standing in 10 of still water (ground at -10, water at 0, top at +10), waves by the
        ' Miche method (design method 5) from the wave settings: the calculation loads the pile from
        ' the crest EL water + Hinc + ho down, ho the Miche set-up
        ' pi H^2/(4 L) (1 + 3/(4 sinh^2 kd) - 1/(4 cosh^2 kd)) coth kd, Hinc 2.2 Hs (Leidraad).
        Dim frm = Window()
        Dim DS = Project3D.DesignSections(0)
        Dim ST = DS.Stages(0)
        With DS.PileSupports(0).MyPile
            .GeneralType = Helical_Pile.GeneralType_HELICAL : .Index = 0 : .Z = 10
        End With
        For i = 0 To ST.SurfaceL.GetUpperBound(0)
            ST.SurfaceL(i).Y = -10
        Next
        ST.Water.Z = 0
        Dim w = ST.WaveSettings
        w.DesignMethod = MOD_WavePressures.WaveAnalysisSettings.DesignMethod_Miche
        w.Hdesign_Option = MOD_WavePressures.WaveAnalysisSettings.Hdesign_Leidraad
        w.WaveLengthMethod = MOD_WavePressures.WaveAnalysisSettings.WaveLengthMethod_User
        w.Hs = 3 : w.H = 3 : w.L = 100
        Dim kd As Double = 2 * Math.PI * 10 / 100
        Dim ho As Double = Math.PI * 3 ^ 2 / (4 * 100) * (1 + 3 / (4 * Math.Sinh(kd) ^ 2) - 1 / (4 * Math.Cosh(kd) ^ 2)) / Math.Tanh(kd)
        With HelixPileTests.Calculate(frm).StressPoints(0)
            ' The two highest loaded points lie above the peak, on the line falling to zero at the crest.
            Dim k As Integer = Array.FindIndex(.uWaveX, Function(u) u > 0)
            Dim crest As Double = .Z(k) + .uWaveX(k) * (.Z(k) - .Z(k + 1)) / (.uWaveX(k + 1) - .uWaveX(k))
            Assert.Equal(0 + 2.2 * 3 + ho, crest, 3)
        End With
    End Sub

    <Fact>
    Public Sub DuplicateSupportTagIsRenamedFromTheSupportCounter()
        ' Two supports tagged SUP_0, the support counter at 0 (SUP_0 handed out) and no support
        ' element yet: the adjust renames the duplicate SUP_1 and moves the support counter on, so the
        ' next support made gets SUP_2, and the first support element still gets SUPE_0.
        Dim DS As New DesignSection
        DS.TagManager.NextTagSupport = 0
        DS.Supports.Add(New MOD_Supports.Support With {.Tag = "SUP_0"})
        DS.Supports.Add(New MOD_Supports.Support With {.Tag = "SUP_0"})
        DS.TagManager.AdjustSupportTagAndCounterIfNotUnique(DS, DS.Supports(1).Tag)
        Assert.Equal({"SUP_0", "SUP_1"}, DS.Supports.Select(Function(s) s.Tag))
        DS.TagManager.SetNextTagSupport()
        Assert.Equal("SUP_2", DS.TagManager.ReturnCurrentSupportTag())
        Assert.Equal("SUPE_0", DS.TagManager.ReturnSetNextSupportElementTag())
    End Sub
End Class
