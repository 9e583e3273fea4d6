' Tests of the main window's Settlement and Lateral tabs through the program's own handlers: the
' settlement options, axial and lateral load test records, the lateral analysis options, the load
' test calibration (fit of the soils) and the JSON export, then the rules and error paths they rest on.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports HelixPile
Imports HelixPile.MOD_3D_Project
Imports Xunit

Public Class SettlementLateralTests

    Private Const ALL As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ' Presses the first of the buttons named that the dialog has (message boxes: Yes or OK).
    Private Shared Sub PressAny(f As Form, ParamArray texts As String())
        For Each t In texts
            Try
                HelixPileTests.Press(f, t) : Exit Sub
            Catch ex As InvalidOperationException
            End Try
        Next
    End Sub

    ' A load test of the default pile: its calculated load-settlement curve with the loads scaled.
    Private Shared Function TestFromCurve(name As String, py As MOD_HelicalPileResults.PYresponse, scale As Double) As MOD_LoadTest.LoadTest
        Dim t As New MOD_LoadTest.LoadTest With {.Name = name}
        t.PY.P = py.P.Select(Function(v) v * scale).ToArray()
        t.PY.y = py.y.ToArray()
        Return t
    End Function

    <Fact>
    Public Sub SettlementOptionsOfTheTabSetTheStage()
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "CHK_PerformSettlement"))
        Assert.True(HelixPileTests.Settings.PerformSettlementAnalysis)
        Assert.True(CType(HelixPileTests.Ctl(frm, "RGB_Settlement"), Control).Enabled) ' its parameters open with it
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_SETTLE_ONEIL"))
        Assert.Equal(MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings.SettlementAnalysis_UseOneilReeseWhenApplicable, HelixPileTests.Settings.SettlementAnalysisCurves)
        Dim box = HelixPileTests.Ctl(frm, "TXT_yMax")
        box.Text = "0.75"
        HelixPileTests.Raise(box, "LostFocus")
        Assert.Equal(0.75, HelixPileTests.Settings.Settlement_Ymax)
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "CHK_DefineCapfromPY"))
        Assert.True(HelixPileTests.Settings.DefineCapFromSettlement)
    End Sub

    <Fact>
    Public Sub SettlementBoxPutsBackTheStoredValueForAWord()
        Dim frm = HelixPileTests.MainWindow()
        Dim rm As Double = HelixPileTests.Settings.Settlement_Shaft_RM
        Dim box = HelixPileTests.Ctl(frm, "TXT_Rm")
        box.Text = "four"
        HelixPileTests.Raise(box, "LostFocus")
        Assert.Equal(rm, HelixPileTests.Settings.Settlement_Shaft_RM)
        Assert.Equal(CStr(rm), box.Text)
    End Sub

    <Fact>
    Public Sub CriteriaDialogTakesACoefficientTypedAfterADelete()
        ' Edit pile settlement acceptance criteria: Delete the selected criterion (the list then has
        ' no selection), type a coefficient and leave the box; OK stores the other criteria.
        Dim frm = HelixPileTests.MainWindow()
        Dim n As Integer = MOD_Helical.PileSettlementCriteria.Length
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_PY_Criteria")),
            Sub(f)
                Dim c = DirectCast(f, FRM_PileCriteria)
                HelixPileTests.ClickOn(c.RBTN_Delete1)
                HelixPileTests.TypeInto(c.TXT_A, "2")
                HelixPileTests.Press(f, "OK")
            End Sub)
        Assert.Equal(n - 1, MOD_Helical.PileSettlementCriteria.Length)
    End Sub

    ' A left click of the mouse on control c (button down and up at a point inside it): as in a user's
    ' click, the control takes the focus first, so the box being left is validated.
    Private Shared Sub MouseClick(c As Control)
        Dim wndProc = GetType(Control).GetMethod("WndProc", ALL)
        Dim at As New IntPtr((5 << 16) Or 5)
        wndProc.Invoke(c, {Message.Create(c.Handle, &H201, New IntPtr(1), at)}) ' WM_LBUTTONDOWN
        wndProc.Invoke(c, {Message.Create(c.Handle, &H202, IntPtr.Zero, at)}) ' WM_LBUTTONUP
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub AnalysisSettingsDialogRefusesAWordForMaxSettlement()
        ' Analysis settings, settlement page: a word typed in yMax keeps the dialog open when OK is
        ' clicked (its Validating handler) instead of throwing InvalidCastException; a number is stored.
        Dim frm = HelixPileTests.MainWindow()
        Dim refused As Boolean
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_AnalysisSettings")),
                                   Sub(f)
                                       If TypeOf f Is FRM_HelicalAnalysisSettings Then
                                           Dim box = CType(HelixPileTests.Ctl(f, "TXT_Ymax"), Control)
                                           Dim page = box.Parent
                                           Do Until TypeOf page Is TabPage : page = page.Parent : Loop
                                           CType(page.Parent, TabControl).SelectedTab = CType(page, TabPage)
                                           box.Focus()
                                           box.Text = "large"
                                           MouseClick(HelixPileTests.Ctl(f, "BTNOk"))
                                           refused = f.Visible
                                           box.Text = "1.5"
                                           MouseClick(HelixPileTests.Ctl(f, "BTNOk"))
                                       Else
                                           PressAny(f, "OK")
                                       End If
                                   End Sub)
        Assert.True(refused)
        Assert.Equal(1.5, HelixPileTests.Settings.Settlement_Ymax)
    End Sub

    <Fact>
    Public Sub VerticalSpringResultsListTheStagesSprings()
        ' Results > Vertical PY spring results: one row per T-z spring of the stage, with its elevation.
        Dim frm = HelixPileTests.MainWindow()
        Dim sp = HelixPileTests.Calculate(frm).StressPoints(0)
        Dim n = sp.AxialSpring.Length, z As Object = Nothing
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_PY_SoilSprings")),
                                   Sub(f)
                                       z = DirectCast(f, FRM_AxialSpringResults).DGV.Item(1, n - 1).Value
                                       f.Close()
                                   End Sub)
        Assert.True(n > 0)
        Assert.Equal(Math.Round(sp.Z(n - 1), 3), z)
    End Sub

    <Fact>
    Public Sub AxialLoadTestImportIsNamedAfterItsFile()
        ' Axial load test records > Import: a tab file (header, then load and settlement) becomes a
        ' record named after the file, also with the forward slashes of a path under Mono.
        Dim frm = HelixPileTests.MainWindow()
        Dim file As String = Path.Combine(Path.GetTempPath(), "lt_" & Guid.NewGuid().ToString("N"), "PT-7.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        System.IO.File.WriteAllText(file, "Load" & vbTab & "Settlement" & vbLf & "0" & vbTab & "0" & vbLf & "50" & vbTab & "0.2" & vbLf & "90" & vbTab & "0.8" & vbLf)
        Try
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_LoadTests")),
                                       Sub(f)
                                           If TypeOf f Is FRM_LoadTest Then
                                               Dim dlg = CType(HelixPileTests.Ctl(f, "OpenFileDialog1"), OpenFileDialog)
                                               dlg.FileName = file
                                               HelixPileTests.Raise(dlg, "FileOk", New CancelEventArgs) ' the file chosen; add as a new record: Yes
                                               HelixPileTests.Press(f, "BTNok")
                                           Else
                                               PressAny(f, "Yes")
                                           End If
                                       End Sub)
            Assert.Equal("PT-7.txt", Project3D.LoadTestRecords(0).Name)
            Assert.Equal({0.0, 50.0, 90.0}, Project3D.LoadTestRecords(0).PY.P)
        Finally
            Directory.Delete(Path.GetDirectoryName(file), True)
        End Try
    End Sub

    <Fact>
    Public Sub LateralLoadTestRecordIsLinkedToTheStage()
        ' Lateral load test records: a record added in the lateral editor, then picked for the stage.
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_LatTests")),
                                   Sub(f)
                                       HelixPileTests.Press(f, "RBTN_Add")
                                       HelixPileTests.Press(f, "BTNok")
                                   End Sub)
        Assert.True(Project3D.LoadTestRecordsLat(0).IsLateralLoadTest)
        Dim cbx = HelixPileTests.Ctl(frm, "CBX_LateralLoadTest")
        Assert.Equal(2, cbx.Items.Count) ' "Not assigned" and the record
        cbx.SelectedIndex = 1
        Assert.Equal(0, Project3D.DesignSections(0).Stages(0).LateralLoadIndex)
    End Sub

    <Fact>
    Public Sub LateralEditorKeepsTheStagesAxialLink()
        ' The lateral editor maps the stages' lateral links through its list, not their axial ones:
        ' a stage linked to axial test 2 of 2 keeps it when a lateral test is added.
        Dim frm = HelixPileTests.MainWindow()
        Project3D.LoadTestRecords = {New MOD_LoadTest.LoadTest, New MOD_LoadTest.LoadTest}
        Project3D.DesignSections(0).Stages(0).LoadTestIndex = 1
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_LatTests")),
                                   Sub(f)
                                       HelixPileTests.Press(f, "RBTN_Add")
                                       HelixPileTests.Press(f, "BTNok")
                                   End Sub)
        Assert.Equal(1, Project3D.DesignSections(0).Stages(0).LoadTestIndex)
    End Sub

    <Fact>
    Public Sub DeletingTheOnlyAxialLoadTestUnlinksTheStage()
        ' Axial load test records: Delete on the only record, then OK.
        Dim frm = HelixPileTests.MainWindow()
        Project3D.LoadTestRecords = {New MOD_LoadTest.LoadTest With {.Name = "PT-1"}}
        Project3D.DesignSections(0).Stages(0).LoadTestIndex = 0
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_LoadTests")),
                                   Sub(f)
                                       HelixPileTests.Press(f, "RBTN_Delete")
                                       HelixPileTests.Press(f, "BTNok")
                                   End Sub)
        Assert.Null(Project3D.LoadTestRecords)
        Assert.Equal(-1, Project3D.DesignSections(0).Stages(0).LoadTestIndex)
    End Sub

    <Fact>
    Public Sub LateralAnalysisOptionsSetTheStage()
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "TOG_LAT_PUSHOVER"))
        Assert.Equal(1, HelixPileTests.Settings.LateralAssume.AnalysisType)
        Assert.Equal("Pushover analysis", CType(HelixPileTests.Ctl(frm, "SPLT_LAT_ANALYSIS_TYPE"), Control).Text)
        HelixPileTests.Ctl(frm, "CBX_LAT_FIXITY").SelectedIndex = 1 ' "Fixed against rotation"
        Assert.True(HelixPileTests.Settings.LateralAssume.HeadIsFixedForRotation)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_LATERAL_ASSUME")),
                                   Sub(f)
                                       CType(HelixPileTests.Ctl(f, "CHK_Cyclic"), CheckBox).Checked = True
                                       HelixPileTests.Press(f, "BTNOk")
                                   End Sub)
        Assert.True(HelixPileTests.Settings.LateralAssume.IsCyclicLoading)
    End Sub

    <Fact>
    Public Sub CalibrationOnTwoLoadTestsChangesTheSoils()
        ' Perform calibration on the current stage: with settlement analysis on and two load tests
        ' made from the pile's own curve (loads x 1.5 and x 0.8), the stage linked to the first, the
        ' fit runs to its end and the fitted soils the user applies replace the project's.
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "CHK_PerformSettlement"))
        Dim py = HelixPileTests.Calculate(frm).PYresponse(0)
        Project3D.LoadTestRecords = {TestFromCurve("Stronger", py, 1.5), TestFromCurve("Weaker", py, 0.8)}
        Project3D.DesignSections(0).Stages(0).LoadTestIndex = 0
        Dim before = Project3D.Soils.Select(Function(s) s.E + s.FR + s.c + s.Su).ToList()
        Dim titles As New List(Of String)
        Dim console = System.Console.Out
        System.Console.SetOut(IO.TextWriter.Null) ' the fit writes each generation's trials (some 50,000 lines)
        Try
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_Calibrate")),
                                       Sub(f)
                                           titles.Add(f.Text)
                                           If TypeOf f Is FRM_SoilComparison Then
                                               HelixPileTests.Press(f, "BTN_SelectAll")
                                               HelixPileTests.Press(f, "BTNOk")
                                           Else
                                               PressAny(f, "Yes", "OK") ' complete; review the fitted soils: Yes; applied
                                           End If
                                       End Sub)
        Finally
            System.Console.SetOut(console)
        End Try
        Assert.Contains(titles, Function(t) t.Contains("Parameter optimization completed"))
        Dim after = Project3D.Soils.Select(Function(s) s.E + s.FR + s.c + s.Su).ToList()
        Assert.NotEqual(before, after)
    End Sub

    <Fact>
    Public Sub CalibrationTrialEstimatesSuFromSptWhenTheStageAsksForSu()
        ' One trial of the genetic fit (EvaluateFitness) on the pile's own curve, the stage asking
        ' for Su from SPT and not for E: the section's soil equations estimate Su, not E.
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "CHK_PerformSettlement"))
        Dim res = HelixPileTests.Calculate(frm)
        Dim ds = Project3D.DesignSections(0)
        HelixPileTests.Settings.Soil_EstimateE_FromSPT = False
        HelixPileTests.Settings.Soil_EstimateSu_FromSPT = True
        Dim console = System.Console.Out
        System.Console.SetOut(IO.TextWriter.Null)
        Try
            GetType(MOD_FitSettlementAnalysis.LoadTestFittingCalculator).GetMethod("EvaluateFitness", ALL).Invoke(New MOD_FitSettlementAnalysis.LoadTestFittingCalculator,
                {Project3D, Project3D.Soils, res.PYresponse(0), ds.PileSupports(0).MyPile, ds, HelixPileTests.Settings, res, 0, False, New MOD_PileSettlementAnalysis.PileAnalysisCalculator, 0.0, False, Nothing, Nothing})
        Finally
            System.Console.SetOut(console)
        End Try
        Assert.True(ds.Soil_Equation.EstimateSu_FromSPT)
        Assert.False(ds.Soil_Equation.EstimateE_FromSPT)
    End Sub

    <Fact>
    Public Sub OlderInitialEvaluationAsksForStifferSoilsWhenTheFitIsTooSoft()
        ' EvaluateInitialSolution_OLD on a plunging tension test (loads level at 400) with the
        ' capacity matched: a model carrying 0.8 of each load at twice the settlement asks for
        ' stiffer soils.
        Dim test As New MOD_HelicalPileResults.PYresponse With {.P = {0.0, 200, 300, 380, 400, 400, 400}, .y = {0.0, -0.1, -0.3, -0.6, -1.0, -1.5, -2.0}}
        Dim model As New MOD_HelicalPileResults.PYresponse With {.P = test.P.Select(Function(v) v * 0.8).ToArray(), .y = test.y.Select(Function(v) v * 2).ToArray()}
        Dim console = System.Console.Out
        System.Console.SetOut(IO.TextWriter.Null)
        Try
            Dim soft = MOD_FitSettlementAnalysis.LoadTestFittingCalculator.EvaluateInitialSolution_OLD(model, test, True, 400.0, 0.25)
            Assert.True(soft.NeedsStiffer)
            Assert.False(soft.NeedsSofter)
        Finally
            System.Console.SetOut(console)
        End Try
    End Sub

    <Fact>
    Public Sub JsonExportHoldsThePileBesideTheMetadata()
        ' Generate JSON file with calibrations: the default pile (no name, no CPT log) is written in
        ' full, and project_metadata is closed before the root's own fields. The project is the
        ' default file's, as at the start (File > New > Yes).
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "ButtonNew")),
                                   Sub(f) HelixPileTests.Press(f, If(f.Text.Contains("default file"), "Yes", "OK")))
        Dim file = HelixPileTests.TempFile(".json")
        Try
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_ExportDaldaDextoJSON")),
                                       Sub(f) HelixPileTests.FileDialog(f, file, "Save"))
            Using doc = System.Text.Json.JsonDocument.Parse(System.IO.File.ReadAllText(file))
                Dim root = doc.RootElement
                Dim meta As System.Text.Json.JsonElement
                Assert.True(root.TryGetProperty("project_metadata", meta))
                Assert.False(meta.TryGetProperty("design_sections", Nothing))
                Dim pile = root.GetProperty("design_sections")(0).GetProperty("piles")(0)
                Assert.True(pile.TryGetProperty("pile_configuration", Nothing))
                Assert.Equal(1, pile.GetProperty("stages").GetArrayLength())
            End Using
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub FindBestBoringsOffersTheBoringsForTheLoadTest()
        ' Find best borings: a section with an axial load test is calculated with each boring and the
        ' results are offered for reassignment.
        Dim frm = HelixPileTests.MainWindow()
        Dim second As New MOD_BoringClass.Boring(False, False)
        Project3D.Borings(1).CopyTo(second, False, False)
        Project3D.Borings.Add(second)
        Dim t As New MOD_LoadTest.LoadTest
        t.PY.P = {0.0, 50.0, 90.0} : t.PY.y = {0.0, 0.2, 0.8}
        Project3D.LoadTestRecords = {t}
        Project3D.DesignSections(0).Stages(0).LoadTestIndex = 0
        Dim offered As Boolean
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_FitBestBoring")),
                                   Sub(f)
                                       offered = offered OrElse TypeOf f Is FRM_BoringReassignment
                                       PressAny(f, "Cancel", "OK")
                                   End Sub)
        Assert.True(offered)
    End Sub

    <Fact>
    Public Sub StiffClayBelowWaterStaticCurveEndsOnTheResidual()
        ' Reese stiff clay with free water, static: past 18 As y50 p stays at the residual
        ' pc (0.5 (6 As)^0.5 - 0.411 - 0.75 As), so the 20 As y50 point is 0.999 of the 18 one.
        Dim clay As New StiffClayReeseW
        clay.inputStiffClayW(10, 0, -20, 100, 0, 18, 0.005, False)
        Dim p() As Object = Nothing, y() As Object = Nothing
        clay.MaterialRecorderDeepFEM(p, y, 0, -2, 0.5, 1, 0)
        Assert.Equal(0.999 * CDbl(p(19)), CDbl(p(20)), 3)
    End Sub

    <Fact>
    Public Sub SandCurveOfABatteredPileIsTheSameOnEveryCall()
        ' Reese sand, batter 10 degrees: the layer's curve at one depth must not change when the
        ' layer is asked again (one call per pile node), so its initial slope may not compound.
        Dim sand As New SandReese
        sand.inputSandReese(10, 0, -20, 35, 0, 18, False, 40000)
        Dim p1() As Object = Nothing, p2() As Object = Nothing, y() As Object = Nothing
        sand.MaterialRecorderDeepFEM(p1, y, 0, -2, 0.5, 1, 10)
        sand.MaterialRecorderDeepFEM(p2, y, 0, -2, 0.5, 1, 10)
        Assert.Equal(11, p1.Length)
        Assert.Equal(CDbl(p1(6)), CDbl(p2(6)), 6)
    End Sub

    <Fact>
    Public Sub WeakRockCurveThreeDiametersDownMeetsTheDeepCurve()
        ' Reese weak rock: the stiffness ratio runs from 100 at the rock surface to 500 at
        ' 3 D, where the deep branch holds it, so both branches give the same first point there.
        Dim rock As New weakRockReese
        rock.inputweakRockReese(10, 0, -20, 5000, 0, 22, 100000, 0, 0.0005)
        Dim p() As Object = Nothing, uShallow() As Object = Nothing, uDeep() As Object = Nothing
        rock.MaterialRecorderDeepFEM(p, uShallow, 0, -1.5, 0.5, 1, 0)
        rock.MaterialRecorderDeepFEM(p, uDeep, 0, -1.6, 0.5, 1, 0)
        Assert.Equal(CDbl(uDeep(11)), CDbl(uShallow(11)), 8)
    End Sub

    <Fact>
    Public Sub FootingSoilElementAtRestHasTheHalfDifferenceAsQ()
        ' Pile-raft settlement, p and q of a soil element: with no load and no shear, the stress
        ' circle through sv = 100 and sh = 50 is centred at 75 with radius 25.
        Dim c As New MOD_FootingSettlements.SimpleSoilCol With {.sv = 100, .sh0 = 50}
        Call New MOD_FootingSettlements.FootingSettlementCalculator(2.0).SetPQCurrentStress(c)
        Assert.Equal(75, c.p, 9)
        Assert.Equal(25, c.q, 9)
    End Sub

    <Fact>
    Public Sub FootingSoilElementPastTheBearingLimitSettlesMore()
        ' Pile-raft settlement of a soil element in reload (final stress 200 under its past 400):
        ' with the bearing limit on, the 50 of the increase past the bearing-limited stress takes
        ' 1 % of Eur, so the element settles 50.5 times as much as the whole 100 on Eur alone.
        Dim calc As New MOD_FootingSettlements.FootingSettlementCalculator(2.0)
        Dim c As New MOD_FootingSettlements.SimpleSoilCol With {.sv = 100, .svo = 100, .svPast = 400, .Eur = 10000, .DL = 1, .v = 0.3, .dsv_qBearingCap = 50}
        Dim info As New ProjectInformation With {.ConvLD = 1}
        Dim plain = calc.ElementSettlement(c, 100, info, Nothing, False, 0, 0, Nothing)
        Dim limited = calc.ElementSettlement(c, 100, info, Nothing, True, 0, 0, Nothing)
        Assert.Equal(50.5 * plain, limited, 9)
    End Sub

    <Fact>
    Public Sub HorizontalLoadDoesNotRaiseTheBearingOnClay()
        ' Ultimate bearing of a 2 x 2 footing on clay (phi 0, c 50), Vesic: a horizontal load of
        ' 10 beside the vertical 100 may lower the bearing, never raise it.
        Dim f As New MOD_Footings.Footing(False)
        Dim vertical = f.BearingCapacityEquation_qU(New MOD_XmlResults.MyXML_Result, 2, 2, False, False, 1, 0, 18, 50, 0, 18, 0, 50, 0, 100, 0)
        Dim inclined = f.BearingCapacityEquation_qU(New MOD_XmlResults.MyXML_Result, 2, 2, False, False, 1, 0, 18, 50, 0, 18, 0, 50, 10, 100, 0)
        Assert.True(vertical > 0)
        Assert.True(inclined <= vertical)
    End Sub

    <Fact>
    Public Sub HansenBearingOnClayWithoutFrictionIsANumber()
        ' Tip of the section's pile by the Hansen formulation in soils with no friction angle (all
        ' c = Su = 1 ksf): at phi = 0 the cohesion depth factor takes its limit 1 + 2 atan(D/B) / Nc,
        ' so the tip bears a finite load, not 0 / 0.
        Dim frm = HelixPileTests.MainWindow()
        For Each s In Project3D.Soils
            s.FR = 0 : s.c = 1 : s.Su = 1
        Next
        HelixPileTests.Settings.IncludeTipResistance = True
        HelixPileTests.Settings.BearingCapacityFormulation = MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings.BearingCAPFORM_GENERAL_WITH_FACTORS ' Hansen
        Dim tip = HelixPileTests.Calculate(frm).MyTipPlate.CAPGEOULT(0)
        Assert.False(Double.IsNaN(tip))
        Assert.True(tip > 0)
    End Sub

    <Fact>
    Public Sub CptPlateWithEstimatedStiffnessTakesTheShearModulusOfItsModulus()
        ' CPT bearing with the soil modulus estimated from the log: the plate's shear modulus follows
        ' the modulus the CPT gives it, G = E / (2 (1 + v)), as for the bearing equations.
        Dim frm = HelixPileTests.MainWindow()
        Project3D.CPTlogs.Clear()
        With Project3D.DesignSections(0).PileSupports(0).MyPile
            .GeneralType = Helical_Pile.GeneralType_HELICAL : .Index = 0 : .Lfix = 6 : .Lfree = 0
        End With
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_CPT")),
            Sub(f)
                Dim g = CType(HelixPileTests.Ctl(f, "DGV_Data"), DataGridView)
                HelixPileTests.Press(f, "BTN_New")
                For Each d In {"1", "5", "10", "20"}
                    g.Rows.Add(d, "100", "1", "0")
                Next
                HelixPileTests.Press(f, "OK")
            End Sub)
        HelixPileTests.Ctl(frm, "CBX_BearingCapacityEQ").SelectedIndex = 3 ' CPT
        HelixPileTests.Ctl(frm, "CBX_CPTs").SelectedIndex = 1
        HelixPileTests.Settings.Soil_EstimateE_FromSPT = True
        Dim plate = HelixPileTests.Calculate(frm).MyPlates(0)
        Assert.True(plate.Esoil(0) > 0)
        Assert.Equal(plate.Esoil(0) / (2 * (1 + plate.MySL(0).v)), plate.Gsoil(0), 6)
    End Sub

    <Fact>
    Public Sub HigherPoissonRatioLetsTheShaftSettleMore()
        ' Settlement of the section's pile on its shaft alone (tip resistance off): the shaft
        ' springs take the soil shear modulus G = E / (2 (1 + v)), so soils with v = 0.45 in place
        ' of 0.1 make the shaft softer and the pile settles more at half its capacity.
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "CHK_PerformSettlement"))
        HelixPileTests.Settings.IncludeTipResistance = False
        Dim settles = Function(v As Double)
                          For Each s In Project3D.Soils
                              s.v = v
                          Next
                          Dim py = HelixPileTests.Calculate(frm).PYresponse(0)
                          Dim p As Double = 0.5 * py.P(py.P.GetUpperBound(0))
                          Return MOD_PileSettlementAnalysis.PileAnalysisCalculator.ReturnYatP(py, p)
                      End Function
        Dim stiff As Double = settles(0.1)
        Dim soft As Double = settles(0.45)
        Assert.True(Math.Abs(soft) > Math.Abs(stiff))
    End Sub

    <Fact>
    Public Sub WaterFilledUtilityPipeWeighsTheWaterOfItsBore()
        ' Pipe weight along a utility alignment filled with water (method 1, no uplift, water 62.4):
        ' a pipe of D 1 with a 0.1 wall and no steel area weighs the water of its bore, pi 0.8^2 / 4.
        HelixPileTests.NewProject()
        Project3D.DesignSections(0).Staging(0).Water.g = 62.4
        Dim us As New MOD_UtilitySection.UtilitySection(True)
        us.BM.D = 1 : us.BM.tP = 0.1
        Project3D.UtilitySections.Add(us)
        Dim u As New MOD_SubwayAlignment.SubwayAlignment With {.UtilitySectionTag = us.TAG}
        Dim res As New MOD_MicroTunnelHYDcalculator.HydFractureStageResults
        res.PT.Add(New MOD_MicroTunnelHYDcalculator.HYDfractureResultPoint)
        Dim calc As New MOD_MicroTunnelHYDcalculator.MicroTunnelHydraulicFractureCalculator With {.PipeWeightMethod = 1, .PipeUpliftMethod = 0}
        calc.SetPipeWeightAndUpliftsEtc(res, u, Project3D)
        Dim gw As Double = Project3D.DesignSections(0).Water(0).g * Project3D.GeneralInfo.ConvG
        Assert.Equal(gw * Math.PI * 0.8 ^ 2 / 4 * Project3D.GeneralInfo.ConvDX ^ 2, res.PT(0).INST.sectionWeight, 9)
    End Sub

    <Fact>
    Public Sub SlabShearWithoutVerticalLinkSpacingCountsNoLinks()
        ' EC2 shear of a section treated as a slab (EC2_Column_Shear_Capacity): links take both
        ' spacings, so a horizontal spacing of 150 with no vertical spacing is a section without
        ' links, as with no spacing at all, not Asw / 0 capped to the strut limit VRd,max.
        HelixPileTests.NewProject()
        Dim info = Project3D.DesignSections(0).ProjectInfo
        Dim code = MOD_Concrete.ConcreteCodes.First(Function(c) c IsNot Nothing AndAlso c.IsEC2)
        Dim shear = Function(sh As Double)
                        Dim sec As New MOD_ConcreteSections.ConcreteSection(0)
                        sec.Bf = 300 : sec.Tw = 300 : sec.H = 500 : sec.Fc = 30 : sec.Fy = 500 : sec.Theta = 45
                        sec.Rv.Ast = 113 : sec.Sh = sh : sec.Sv = 0
                        For Each rs In {sec.RStop(0), sec.RSbot(0)}
                            rs.N = 2 : rs.R.Ast = 300 : rs.Ast = 600 : rs.C = 50
                        Next
                        Return New MOD_RCsolver_Calculations.RCsolver().EC2_Column_Shear_Capacity(sec, True, info, code, New MOD_XmlResults.MyXML_Result, False, 0.0)
                    End Function
        Dim noLinks As Double = shear(0)
        Assert.True(noLinks > 0)
        Assert.Equal(noLinks, shear(150), 6)
    End Sub

    <Fact>
    Public Sub SlipBaseShearTurnsAboutTheCentreWithTheFullRadius()
        ' Slope stability, friction shear that a tieback adds on a slice base (tan 45 = 1 times its
        ' force 10): on a circle of radius 5 about (0, 0) the base at (3, -4) runs along the
        ' tangent (4, 3) / 5, so the shear turns about the centre with the whole radius: 10 x 5.
        Dim f As Double = 10, theta As Double = Math.Atan2(3, 4) - Math.PI / 2, x As Double = 3, y As Double = -4
        Dim xc As Double = 0, yc As Double = 0, slope As Double = Math.Atan2(3, 4), fr As Double = Math.PI / 4
        Assert.Equal(50, Math.Abs(CDbl(MOD_SlopeStabl.Moment_ForceShearAtSlice(f, theta, x, y, xc, yc, slope, fr))), 6)
    End Sub

    <Fact>
    Public Sub NailShearCriterionFourTakesTheLateralPressureFormula()
        ' Soil nail shear, criterion C4 with no tension (Mo 10, Lo 2, D 0.1, pu 10): the combined
        ' limit 1.62 Mo / Lo + 0.24 pu D Lo = 8.58 lies below the moment limit 3.12 Mo / Lo = 15.6.
        Dim pu As Double = 10, po As Double = 10, mo As Double = 10, d As Double = 0.1, lo As Double = 2, tn As Double = 0, rn As Double = 100
        Dim info As New ProjectInformation With {.ConvDX = 1}
        Assert.Equal(8.58, New MOD_SlopeStabl.SoilNail().CriterionC4(pu, po, mo, d, lo, tn, rn, info), 9)
    End Sub

    <Fact>
    Public Sub SlopeWidthOfAVehicleFollowsItsStage()
        ' Slope stability across the wall (3D width from the active loads): a vehicle whose wheels
        ' stand at y 20 to 22 in stage 0 and at 40 to 42 in stage 1 widens stage 1 up to 42, and
        ' the stage asked for stays 1.
        Dim v As New MOD_PointLoads.Vehicle With {.AxleOffset = {0.0}, .IsActive = {True, True}}
        v.yA = New Double(0, 1, 1) {}
        v.yA(0, 0, 0) = 20 : v.yA(0, 1, 0) = 22 : v.yA(0, 0, 1) = 40 : v.yA(0, 1, 1) = 42
        Dim stage As Integer = 1, y1 As Double = 0, y2 As Double = 0
        Dim search As New MOD_SlopeStabl.SlopeSearch With {.L3D_Type = 1}
        MOD_SlopeStabl.Find_Ylimits_VehicleLoads(stage, New WallInstance, Nothing, {v}, y1, y2, search)
        Assert.Equal(42, y2)
        Assert.Equal(1, stage)
    End Sub
End Class
