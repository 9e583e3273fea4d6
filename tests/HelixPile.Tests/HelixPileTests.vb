' Tests of HelixPile through its own code: one test per job (project file, new project and its
' analysis, SPT estimate, CFA pile friction, p-y curve, plate settlement, pile-cap punching with its
' calculation report), then the rules and error paths these rest on.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports HelixPile
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_PileSettlementAnalysis
Imports HelixPile.MOD_Pile_CFA
Imports HelixPile.MOD_RCsolver_Calculations
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MODprojectInfo
Imports Xunit

' The tests share the program's project (Project3D and the other module state), so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class HelixPileTests

    ' The start's steps before a project exists (FRM_Main.New): the program folder, the unit tables,
    ' then the default project of File > New ("No" = hard coded project), without its view tab.
    Friend Shared Sub NewProject()
        Project3D = New Project3D_Deep ' as in a process that has just started (the tests share one)
        ModMain.ParentDirectory = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "\"
        ModMain.SetNewUnitConversions(ModMain.UnitConvert)
        Dim frm = CType(FormatterServices.GetUninitializedObject(GetType(FRM_Main)), FRM_Main)
        GC.SuppressFinalize(frm) ' never built, so never disposed
        ' FRM_Main.New: CreateNewProject, then CopyOpenDefaultFile opens Default.HELX (its data part,
        ' GetFromXML, which sets the plate disturbance factors and profiles); File > New: CreateNewProject.
        For pass = 1 To 2
            Dim args As Object() = {Project3D.DesignSections, True, False, Project3D}
            GetType(FRM_Main).GetMethod("CreateNewProject", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, args)
            Project3D.DesignSections = CType(args(0), DesignSection())
            If pass = 1 Then GetFromXML(Path.Combine(ModMain.ParentDirectory, "TXTdata", "Default.HELX"))
        Next
        ' FRM_Main.New then sets up the structural code tables.
        MOD_PileStrFactors.SetUpPILEstrCodes(MOD_PileStrFactors.PileSTRCodes) : MOD_TimberDesign.SetUpTimberDesignCodes()
    End Sub

    ' The main window as FRM_Main.New builds it up to its ShowDialog, behind the licence check (the
    ' test sets the state a granted licence leaves itself): its controls, view tables and code
    ' tables, with the new project open in a section view (OpenAFile's WrapUpOpenFile).
    Friend Shared Function MainWindow() As FRM_Main
        ModMain.nDesignSection = 0 ' the first section current, as at the start (a test before may have left another)
        NewProject()
        MOD_ecense.MyLicCheck = True
        Dim frm = CType(FormatterServices.GetUninitializedObject(GetType(FRM_Main)), FRM_Main)
        GetType(Form).GetConstructor(Type.EmptyTypes).Invoke(frm, Nothing) ' the window without New's licence check and ShowDialog
        GetType(FRM_Main).GetMethod("InitializeComponent", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, Nothing)
        frm.tabFormHash = New Dictionary(Of TabPage, FormMainNew)
        frm.tabFormHashPlan = New Dictionary(Of TabPage, FRM_DrawPlanNew)
        frm.tabFormHash3D = New Dictionary(Of TabPage, FRM_3DVIEW)
        frm.Tag = "HelixPile: "
        frm.UpdateCBX_PileSTRmethod()
        frm.WrapUpOpenFile("")
        ExamineTemporaryFileDirectory() ' the start's working folders (FRM_Main.New): the analysis log goes to ScratchFiles
        MOD_PileSettlementAnalysis.EnableLateralPileAnalysis = False ' axial only: the lateral run meshes with gmsh.exe and solves with OpenSees.exe, Windows programs not here
        ' FRM_Main.Main joins the idle handler that enables again the forms no visible dialog covers
        ' (Mono leaves them disabled after a dialog that hides); a test's idle step is RaiseIdle.
        Dim idle = CType([Delegate].CreateDelegate(GetType(EventHandler), GetType(FRM_Main).GetMethod("EnableFormsNoDialogCovers", BindingFlags.NonPublic Or BindingFlags.Static)), EventHandler)
        RemoveHandler Application.Idle, idle : AddHandler Application.Idle, idle
        Return frm
    End Function

    Private Shared dialogDepth As Integer

    ' Runs act while a timer hands each modal dialog that it opens (message boxes too) to answer,
    ' once, from the message loop: answer stands for the user, filling the dialog and pressing a
    ' button (Press). Called inside an answer, the inner call answers the dialogs opened after it. An
    ' answer that fails closes its dialog and fails the test after act; the answered dialogs are
    ' disposed then (the program only hides some, and Mono's finalizer fails on their owner).
    Friend Shared Sub WithDialogs(act As Action, answer As Action(Of Form))
        dialogDepth += 1
        Dim depth As Integer = dialogDepth
        Dim answered As New List(Of Form)
        Dim openBefore = Application.OpenForms.Cast(Of Form).ToList()
        Dim failed As Exception = Nothing
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               If dialogDepth <> depth Then Exit Sub
                               For Each f As Form In Application.OpenForms
                                   If f.Modal AndAlso f.Visible AndAlso Not answered.Contains(f) AndAlso Not openBefore.Contains(f) Then
                                       answered.Add(f)
                                       f.BeginInvoke(Sub()
                                                         Try
                                                             answer(f)
                                                         Catch ex As Exception
                                                             If failed Is Nothing Then failed = ex
                                                             f.Close()
                                                         End Try
                                                     End Sub)
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            act()
        Finally
            t.Dispose()
            dialogDepth -= 1
            For Each f In answered
                f.Dispose()
            Next
        End Try
        If failed IsNot Nothing Then Throw New Exception("a dialog's answer failed", failed)
    End Sub

    ' Clicks control or menu item c as the user would (its OnClick, so the handlers joined to it
    ' run), also in a window that is not shown, where PerformClick does nothing. A toggle flips.
    Friend Shared Sub ClickOn(c As Object)
        Raise(c, "Click")
    End Sub

    ' Presses the button of form f whose text (without its "&") or name is text.
    Friend Shared Sub Press(f As Form, text As String)
        ClickOn(AllControls(f).OfType(Of Button).First(Function(x) x.Text.Replace("&", "") = text OrElse x.Name = text))
    End Sub

    ' The controls inside c, level by level.
    Friend Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Dim all = c.Controls.Cast(Of Control).ToList()
        For i = 0 To Integer.MaxValue
            If i >= all.Count Then Exit For
            all.AddRange(all(i).Controls.Cast(Of Control))
        Next
        Return all
    End Function

    ' A control or member of owner by its property name (the designer's WithEvents fields are private).
    Friend Shared Function Ctl(owner As Object, name As String) As Object
        Return owner.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(owner)
    End Function

    ' Raises event eventName of control c (its protected OnXxx, e.g. LostFocus) as the user's action would.
    Friend Shared Sub Raise(c As Object, eventName As String, Optional args As EventArgs = Nothing)
        args = If(args, EventArgs.Empty)
        c.GetType().GetMethod("On" & eventName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance, Nothing, {args.GetType()}, Nothing).Invoke(c, {args})
    End Sub

    ' Types text into box c and leaves it, as a user does: its Validating, then Validated unless
    ' refused. Returns whether the box took it.
    Friend Shared Function TypeInto(c As Control, text As String) As Boolean
        c.Text = text
        Dim e As New CancelEventArgs
        Raise(c, "Validating", e)
        If Not e.Cancel Then Raise(c, "Validated")
        Return Not e.Cancel
    End Function

    ' Mono's file dialog f: types file in its file-name box (the editable combo box) and presses button.
    ' The dialog lists a folder on a worker thread that reports back to it, and a report after the
    ' dialog has closed ends the process, so each step waits for the listing first.
    Friend Shared Sub FileDialog(f As Form, file As String, button As String)
        WaitForFolderListing(f)
        AllControls(f).OfType(Of ComboBox).Last(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
        Press(f, button)
        WaitForFolderListing(f)
    End Sub

    Private Shared Sub WaitForFolderListing(f As Form)
        Dim view = AllControls(f).FirstOrDefault(Function(c) c.GetType().Name = "MWFFileView")
        Dim vfs = view?.GetType().GetField("vfs", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(view)
        Dim worker = TryCast(vfs?.GetType().GetField("worker", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(vfs), Threading.Thread)
        While worker IsNot Nothing AndAlso worker.IsAlive
            Application.DoEvents()
        End While
        Application.DoEvents()
    End Sub

    ' The text of Mono's message box f (Nothing for another window).
    Friend Shared Function MessageText(f As Form) As String
        Return CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f))
    End Function

    ' A new file name with extension ext in the temporary folder.
    Friend Shared Function TempFile(ext As String) As String
        Return Path.Combine(Path.GetTempPath(), "helx_" & Guid.NewGuid().ToString("N") & ext)
    End Function

    ' Calculate (PerformAllCalcs), then the results of the first section's first pile.
    Friend Shared Function Calculate(frm As FRM_Main) As MOD_HelicalPileResults.HelicalPileResults
        frm.PerformAllCalcs(True)
        Return Project3D.DesignSections(0).PileSupports(0).MyRes
    End Function

    ' The analysis settings of the first section's first stage.
    Friend Shared ReadOnly Property Settings As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings
        Get
            Return Project3D.DesignSections(0).Stages(0).HelicalSettings
        End Get
    End Property

    <Fact>
    Public Sub ProjectSavedToHelxOpensWithItsData()
        ' File > Save (SaveXMLFileProject) then File > Open (GetFromXML, as OpenAFile does).
        NewProject()
        Project3D.DesignSections(0).Name = "Pier 7"
        Project3D.Soils(4).FR = 33.5
        Project3D.Borings(1).Name = "B-12"
        Dim file = TempFile(".HELX")
        Try
            SaveXMLFileProject(file)
            Project3D.DesignSections(0).Name = "changed"
            Project3D.Soils(4).FR = 20
            Project3D.Borings(1).Name = "changed"
            GetFromXML(file)
            Assert.Equal("Pier 7", Project3D.DesignSections(0).Name)
            Assert.Equal(33.5, Project3D.Soils(4).FR)
            Assert.Equal("B-12", Project3D.Borings(1).Name)
            Assert.Equal(1, Project3D.DesignSections(0).PileSupports.Count)
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub DcpRecordSavedToHelxOpensWithOnlyItsPoints()
        ' A DCP record of readings at 1 and 12 saved and opened again: no point at 0.1 with N10 0 (the
        ' seed point of a new record) comes before them.
        NewProject()
        Project3D.DCP_Records.Clear()
        Dim rec As New MOD_DCP.DCP_Record
        rec.DP.Clear()
        rec.DP.Add(New MOD_DCP.DCP_Point With {.Z = 1, .N10 = 3})
        rec.DP.Add(New MOD_DCP.DCP_Point With {.Z = 12, .N10 = 25})
        Project3D.DCP_Records.Add(rec)
        Dim file = TempFile(".HELX")
        Try
            SaveXMLFileProject(file)
            GetFromXML(file)
            Assert.Equal({1.0, 12.0}, Project3D.DCP_Records(0).DP.Select(Function(p) p.Z))
            Assert.Equal({3, 25}, Project3D.DCP_Records(0).DP.Select(Function(p) p.N10))
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub WalerResultsOfAConcreteSectionReadBackAsWritten()
        ' The result tables of two walers of a concrete section (the second row layout) written and
        ' read again: each keeps its stage row and its summary values, the second read from its own lines.
        NewProject()
        Dim wls As New List(Of MOD_Wales.WaleSection) From {New MOD_Wales.WaleSection With {.Type = 1}}
        Dim beams As New List(Of MOD_WaleBeams.WaleBeam)
        For k = 1 To 2
            Dim w As New MOD_WaleBeams.WaleBeam
            w.ResetResults(0)
            w.P(0) = 10 * k : w.StressCheck(0) = 0.25 * k
            w.LunbracedY = 2 * k : w.StressCheckmax = 0.5 * k : w.StressCheckMmax = 0.75 * k
            w.PmaxGlobal = 5 * k : w.StressCheckVmaxGlobal = 0.125 * k
            beams.Add(w)
        Next
        Dim e As String = "", ver As Double = 26, d As String = ";"
        MOD_WaleBeams.WriteWalebeamResults(beams, e, ver, d, Project3D.DesignSections(0), wls)
        Dim file = TempFile(".txt")
        System.IO.File.WriteAllText(file, e)
        Dim read As New List(Of MOD_WaleBeams.WaleBeam) From {New MOD_WaleBeams.WaleBeam, New MOD_WaleBeams.WaleBeam}
        ' The program reads it through its own file number (VB file numbers belong to the assembly that opens
        ' them), with any file another job left open in the program closed first.
        Dim program = GetType(ModMain).Assembly, n As Integer = 1
        Dim closeAll = GetType(FileSystem).GetMethod("CloseAllFiles", BindingFlags.NonPublic Or BindingFlags.Static, Nothing, {GetType(Assembly)}, Nothing)
        closeAll.Invoke(Nothing, {program})
        GetType(FileSystem).GetMethod("vbIOOpenFile", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {program, n, file, OpenMode.Input, OpenAccess.Default, OpenShare.Default, -1})
        Try
            MOD_WaleBeams.ReadwalebeamResults(read, 0, "", ver, d, n)
        Finally
            closeAll.Invoke(Nothing, {program})
            System.IO.File.Delete(file)
        End Try
        For k = 1 To 2
            Dim w = read(k - 1)
            Assert.Equal({10.0 * k, 0.25 * k}, {w.P(0), w.StressCheck(0)})
            Assert.Equal({2.0 * k, 0.5 * k, 0.75 * k, 5.0 * k, 0.125 * k}, {w.LunbracedY, w.StressCheckmax, w.StressCheckMmax, w.PmaxGlobal, w.StressCheckVmaxGlobal})
        Next
    End Sub

    <Fact>
    Public Sub NewProjectAnalysisGivesPileCapacities()
        ' Calculate (FRM_Main.PerformAllCalcs): the default pile of File > New in the default fill
        ' (c = 0, phi = 30) must get a positive geotechnical capacity in compression and tension.
        NewProject()
        ExamineTemporaryFileDirectory() ' the start's working folders (FRM_Main.New): the analysis log goes to ScratchFiles
        MOD_PileSettlementAnalysis.EnableLateralPileAnalysis = False ' axial only: the lateral run meshes with gmsh.exe and solves with OpenSees.exe, Windows programs not here
        Dim ds = Project3D.DesignSections(0)
        ds.CalculateDesignSection(Project3D.Soils, 0, Project3D)
        Assert.True(ds.IsCalculated)
        Dim res = ds.PileSupports(0).MyRes
        Assert.True(res.PultGEO(0) > 0)
        Assert.True(res.PultGEOtension(0) > 0)
        Assert.True(res.PultGEO(0) >= res.PallGEO(0))
    End Sub

    <Fact>
    Public Sub SptBlowCountIsNormalisedByLiaoWhitman()
        ' Estimate (N1)60 (ESTform_N60): N (ER/60) (pa/sve)^0.58, metric pa = 98 kPa.
        ' N = 20, ER = 60, sve = 49: 20 * 1 * 2^0.58 = 20 * 1.49485 = 29.897.
        Dim pa As Double = 0
        Assert.Equal(29.897, MODsoils.Soil_EST_N60_LiaoWhitman(20, 49, 60, 2, pa), 3)
        Assert.Equal(98.0, pa)
    End Sub

    <Fact>
    Public Sub N60StressAdjustmentCapsCnAndRefusesBadStress()
        ' Cn = sqrt(100/sve) capped at 2: sve1 = 10 gives 3.16 -> 2, sve2 = 100 gives 1, so 10 -> 20.
        Assert.Equal(20.0, MODsoils.AdjustN60ByStress(10, 10, 100), 9)
        ' From 200 to 50: Cn 0.7071 / 1.4142, so 10 -> 5.
        Assert.Equal(5.0, MODsoils.AdjustN60ByStress(10, 200, 50), 9)
        Assert.Throws(Of ArgumentException)(Function() MODsoils.AdjustN60ByStress(10, 0, 100))
        Assert.Throws(Of ArgumentException)(Function() MODsoils.AdjustN60ByStress(-1, 100, 100))
    End Sub

    <Fact>
    Public Sub CfaPileShaftFrictionInSandFollowsGec8()
        ' CFA pile side resistance in sand (FHWA GEC 8), US units (ksf): fines 5%, 50% well graded:
        ' intercept 1.0 * 0.5 = 0.5, fs = 0.1 * 20 + 0.5 = 2.5 (below the cap 3.4 + 0.5 = 3.9).
        Dim m As New FHWA_CFA_Methods
        Dim us As New ProjectInformation : us.UnitSystem = 1
        Assert.Equal(2.5, m.FHWA_DDpiles_fs_N60_SandsSilts(20, us, 5, 2, 50), 9)
    End Sub

    <Fact>
    Public Sub CfaFrictionRulesForSiltsHighNAndGrading()
        Dim m As New FHWA_CFA_Methods
        Dim us As New ProjectInformation : us.UnitSystem = 1
        ' Silt (fines 20%): no intercept; N60 80 is capped at 50: 0.1 * 50 = 5 -> limit 4.4.
        Assert.Equal(4.4, m.FHWA_DDpiles_fs_N60_SandsSilts(80, us, 20, 2, 0), 9)
        ' Silt, N60 30: 0.1 * 30 + 0 = 3.0.
        Assert.Equal(3.0, m.FHWA_DDpiles_fs_N60_SandsSilts(30, us, 20, 2, 0), 9)
        ' Clean sand, grading over 100% is clamped to 1: cap 4.4, 0.1 * 45 + 1.0 = 5.5 -> 4.4;
        ' grading 0%: intercept 0 and cap 3.4, 0.1 * 45 = 4.5 -> 3.4.
        Assert.Equal(4.4, m.FHWA_DDpiles_fs_N60_SandsSilts(45, us, 5, 2, 150), 9)
        Assert.Equal(3.4, m.FHWA_DDpiles_fs_N60_SandsSilts(45, us, 5, 2, 0), 9)
    End Sub

    <Fact>
    Public Sub CptEc7TipResistanceOfConcreteDisplacementPiles()
        ' CPT tip resistance, EC7 method (pile settlement, method 3): 0.5 alphaP Bcoeff Nc ((qCI + qCII) / 2 + qCIII),
        ' capped at 15000. Concrete displacement piles, square or circular: alphaP 0.8 halved to 0.4.
        ' Lb/D 1 gives Nc 1 and no base height Bcoeff 1: 0.5 * 0.4 * (10000 + 8000) = 3600.
        Dim m As New MOD_CPT_EC7_Methods.CPT_EC7_Method
        Dim si As New ProjectInformation : si.UnitSystem = 2
        Assert.Equal(3600.0, m.Return_qUlt(PileType.DISPLACEMENT_CONC_CIRCULAR, 0, 10000, 10000, 8000, si, 0.5, 1, 0, 0.5, 0.5), 6)
        Assert.Equal(3600.0, m.Return_qUlt(PileType.DISPLACEMENT_CONC_SQUARE, 0, 10000, 10000, 8000, si, 0.5, 1, 0, 0.5, 0.5), 6)
    End Sub

    <Fact>
    Public Sub DuctileIronPileFactorsRunFromLowToHighWithThePercentile()
        ' Ductile iron piles (TRM), SI: the factor is the low one at the 10th percentile, the average
        ' at the 50th and the high one at the 90th. CPT sand: fs = CF sqrt(qc MPa), CF 50/60/70, qc 16 MPa.
        Dim cpt As New MOD_CPT_DUCTILE_IRON_PILES.CPT_DIP_TRM_Piles
        Dim si As New ProjectInformation : si.UnitSystem = 2
        Assert.Equal({200.0, 240.0, 280.0}, {10.0, 50.0, 90.0}.Select(Function(p) cpt.Returnfs(0, 16000, si, p, 0, 0)))
        ' DCP granular: fs = CF sqrt(N10), CF 18/29/37, N10 16.
        Dim dcp As New MOD_DCP_TRM_MethodN10.DCP_TRM_DuctileN10
        Assert.Equal({72.0, 116.0, 148.0}, {10.0, 50.0, 90.0}.Select(Function(p) dcp.Returnfs(1, 16, si, p, 0, 0)))
    End Sub

    <Fact>
    Public Sub SoftClayPyCurveUltimateResistanceFollowsMatlock()
        ' Lateral p-y (PyPile's ClayMatlock layer): pu = min(9 cu D, cu D (3 + g'z/cu + s/cu + J z/D)).
        ' cu 20, g 18, J 0.5, D 0.5, layer from 0: at 2 below the top 10 * (3 + 1.8 + 0 + 2) = 68 < 90.
        Dim clay As New ClayMatlock
        clay.inputClayMatlock(-100, 0, -20, 20, 0, 18, 0.5, 0.01, False)
        Assert.Equal(68.0, CDbl(clay.Pu(-2, 0.5, 0)), 3)
        ' y50 = 2.5 e50 D = 2.5 * 0.01 * 0.5.
        Assert.Equal(0.0125, CDbl(clay.y50(-2, 0.5)), 6)
    End Sub

    <Fact>
    Public Sub MatlockDeepFlowLimitAndStrainDefault()
        Dim clay As New ClayMatlock
        ' e50 0 falls back to 0.02: y50 = 2.5 * 0.02 * 0.5 = 0.025.
        clay.inputClayMatlock(-100, 0, -20, 20, 0, 18, 0.5, 0, False)
        Assert.Equal(0.025, CDbl(clay.y50(-10, 0.5)), 6)
        ' At 10 below: 10 * (3 + 9 + 10) = 220 > 9 * 20 * 0.5 = 90, so the flow-around limit governs.
        Assert.Equal(90.0, CDbl(clay.Pu(-10, 0.5, 0)), 3)
        ' Sloping ground theta 10: alpha = 0.00005*100 + 0.114 + 0.9887 = 1.1077 -> 99.693.
        Assert.Equal(99.693, CDbl(clay.Pu(-10, 0.5, 10)), 2)
    End Sub

    <Fact>
    Public Sub MatlockCyclicShallowResidualGrowsWithDepth()
        ' Cyclic clay above the transition depth Xr = 6 cu D / (g' D + cu J) = 60 / 19 = 3.158:
        ' the residual at 15 y50 is 0.72 pu z / Xr, at 2 below 0.72 * 68 * 2 / 3.158 = 31.01.
        Dim clay As New ClayMatlock
        clay.inputClayMatlock(-100, 0, -20, 20, 0, 18, 0.5, 0.01, True)
        Dim p() As Object = Nothing, y() As Object = Nothing
        clay.MaterialRecorderDeepFEM(p, y, 0, -2, 0.5, 1, 0)
        Assert.Equal(31.008, CDbl(p(15)), 2)
    End Sub

    <Fact>
    Public Sub SubmergedPyLayerBottomStressUsesBuoyantWeight()
        ' Under water the layer's weight is 18 - 10 = 8, so 2 below its top the effective stress is 16.
        Dim clay As New ClayMatlock
        clay.UnderWater = True
        clay.inputClayMatlock(10, 0, -2, 20, 0, 18, 0.5, 0.01, False)
        Assert.Equal(16.0, CDbl(clay.BottomStress()), 3)
    End Sub

    <Fact>
    Public Sub PlateSettlementFollowsElasticCircularFooting()
        ' Plate load-settlement (SetPYresponse_Plate): s = (pi/4) (q/E) D (1 - v^2) 0.85.
        ' q 200, E 5000, D 0.5, v 0.5: 0.785398 * 0.04 * 0.5 * 0.75 * 0.85 = 0.0100138.
        Dim calc As New PileAnalysisCalculator
        Assert.Equal(0.0100138, CDbl(calc.CircularFooting_Settlement(200, 5000, 0.5, 0.5)), 6)
        ' No stiffness: no settlement instead of a division by zero.
        Assert.Equal(0.0, CDbl(calc.CircularFooting_Settlement(200, 0, 0.5, 0.5)))
    End Sub

    <Fact>
    Public Sub VesicNqSquaresThePassiveTangent()
        ' Nq = e^(pi tan phi) tan^2(45 + phi/2), the factor of the friction torque method: at 30
        ' degrees 6.1337 * 3 = 18.401.
        Assert.Equal(18.401, MOD_BearingCapacityFactors.BearingCapacityFactors.Vesic_Nq(Math.PI / 6), 3)
    End Sub

    <Fact>
    Public Sub InclinedWallPassiveFactorStopsAtTheSteepestCurve()
        ' DM7.2 inclined-wall correction, phi 30: a face 50 degrees from vertical takes the 40 degree
        ' curve, the last one, over the vertical one: 1.98205 / 6.47475 = 0.3061.
        Dim kp As Double = 1, fr As Double = 30, beta As Double = 40, isRad As Boolean = False
        Assert.Equal(0.3061, New MOD_DM7_Calcs.DM72_Calculations().Adjust_Kp_InclinedWall(kp, fr, beta, isRad), 4)
    End Sub

    <Fact>
    Public Sub ClaySuFromStressIsCappedAtTheUnfactoredSuOutsideVariation()
        ' A clay left out of the variation, Su from stress: 20 + 0.25 x 100 = 45, capped at its Su of
        ' 40; the stage's Su factor 1.25 divides neither.
        Dim clay As New MODsoils.Soil(False)
        clay.SoilType = MODsoils.SOIL_TYPE_CLAY : clay.UseClaySVEslope = True : clay.UseInVariation = False
        clay.SuStart = 20 : clay.fClaySVEslope = 0.25 : clay.Su = 40 : clay.IsDrained = False
        Dim sp As New MOD_SoilSpringDeepEX.SoilSpring
        sp.IsActive = {True} : sp.SoilIndex = {0} : sp.c = {0.0}
        Dim si As New ProjectInformation : si.ConvC = 1
        Dim n As Integer = 0, lfSu As Double = 1.25, sve As Double = 100
        MOD_DeepCalculator.DeepCalculatorSimple.SetUpClaySoilSpringC_ForSuSVE(sp, n, lfSu, sve, New List(Of MODsoils.Soil) From {clay}, New MOD_StageClass.Stage, si)
        Assert.Equal(40.0, sp.c(0), 6)
    End Sub

    <Fact>
    Public Sub PileCapPunchingStressIsReportedWithItsSteps()
        ' Pile cap punching (SlabStripGenerator.CalculatePunchingCapacitiesAndChecks), ACI 318-19:
        ' phi vc = 0.75 * 4 sqrt(fc psi); fc 4 ksi = 4000 psi -> 3 * 63.2456 = 189.737 psi = 0.189737 ksi.
        ModMain.SetNewUnitConversions(ModMain.UnitConvert)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US") ' as the start sets it
        Dim us As New ProjectInformation : us.UnitSystem = 1
        Dim report As New MyXML_Result
        Assert.Equal(0.189737, New RCsolver().ACI_318_2019_PunchingShearStressVc(4, report, us), 6)
        ' The calculation report (its rows feed the printed report) shows the converted strength.
        Dim lines As New List(Of String)
        report.AddToListOfString(lines)
        Assert.Equal(3, lines.Count)
        Assert.Contains("= 4000  psi", lines(0))
        Assert.Contains("189.74", lines(1))
    End Sub

    <Fact>
    Public Sub SlabCrackWidthGrossInertiaUsesTheTransformedCentroid()
        ' Slab crack width (ACI_RectCrackWidth) starts from RECT_IgrossXX: Bf 300, H 500, aE 15, two
        ' bars of 300 top and bottom at cover 50 (set area 600). Aeq = 150000 + 14 * 1200 = 166800, the
        ' centroid of the symmetric section is at 250 and Ig = 300 * 500^3 / 12 + 14 * 2 * 600 * 200^2.
        HelixPileTests.NewProject()
        Dim sec As New MOD_ConcreteSections.ConcreteSection(0)
        sec.Bf = 300 : sec.H = 500
        For Each rs In {sec.RStop(0), sec.RSbot(0)}
            rs.N = 2 : rs.R.Ast = 300 : rs.Ast = 600 : rs.C = 50
        Next
        Dim xU As Double, Aeq As Double
        Dim Ig As Double = sec.RECT_IgrossXX(15, xU, Aeq)
        Assert.Equal(166800.0, Aeq, 6)
        Assert.Equal(250.0, xU, 6)
        Assert.Equal(3797000000.0, Ig, 0)
    End Sub

    <Fact>
    Public Sub ReportTableLinesJoinCellsAndEscapeQuotes()
        ' A results table S(column, row) becomes one line per row, cells joined by four spaces,
        ' with an apostrophe turned into a backtick (it would end the v='' attribute).
        Dim report As New MyXML_Result
        Dim t(1, 1) As String
        t(0, 0) = "Plate" : t(1, 0) = "Q (kips)"
        t(0, 1) = "10'' plate" : t(1, 1) = "42.5"
        report.Add_Table(t, "Plate capacities")
        Dim lines As New List(Of String)
        report.AddToListOfString(lines)
        Assert.Equal(3, lines.Count)
        Assert.Contains("Plate capacities", lines(0))
        Assert.Contains("Plate    Q (kips)", lines(1))
        Assert.Contains("10`` plate    42.5", lines(2))
        ' A missing table adds nothing, not even its title.
        report.Add_Table(Nothing, "Empty")
        lines.Clear() : report.AddToListOfString(lines)
        Assert.Equal(3, lines.Count)
    End Sub

    <Fact>
    Public Sub MseAllenDtmaxRisesToOneThroughTheTopZone()
        ' MSE Allen stiffness method, Dtmax from the original Allen diagrams (MSE_DTmax_AllenDiagram*):
        ' geosynthetics go from 0.2 at z/H = 0 to 1 at 0.3, so z/H = 0.15 gives 0.2 + 0.8 * 0.5 = 0.6;
        ' steel strips go from 0.2 at 0 to 1 at 0.7, so z/H = 0.35 gives 0.6 too.
        Assert.Equal(0.6, MOD_DeepCalculator.DeepCalculatorSimple.MSE_DTmax_AllenDiagramGeosynthetics(0.15, Nothing), 6)
        Assert.Equal(0.6, MOD_DeepCalculator.DeepCalculatorSimple.MSE_DTmax_AllenDiagramSteelStrips(0.35, Nothing), 6)
    End Sub

    <Fact>
    Public Sub MseEdgeLineForceBetweenTwoElevationsIsCutAtTheLineEnds()
        ' An MSE edge line of three nodes at EL 10, 5 and 0 with a uniform value of 2 (per unit
        ' height) at stage 0. Between EL 12 (above the line) and 3 the force is 2 * (10 - 3) = 14.
        Dim r As New MOD_RT_Line.RT_Line
        r.np = 2
        r.xp = {0.0, 0.0, 0.0}
        r.yp = {10.0, 5.0, 0.0}
        ReDim r.EQx(2, 0)
        For i = 0 To 2 : r.EQx(i, 0) = 2.0 : Next
        Dim m As Double
        Assert.Equal(14.0, MOD_DeepCalculator.DeepCalculatorSimple.MSE_RTline_FX_MEQ_Exact(r, 0, 12.0, 3.0, m, 0.0), 6)
    End Sub

    <Fact>
    Public Sub WallNodesSnapToEveryLayerBoundaryWhateverTheStageCount()
        ' Wall nodes (SetUpSideWallElevations): top 0, length 10, 20 elements give nodes every 0.5;
        ' a section with two stages (both surfaces at EL 0) and a boring whose layers start at 0,
        ' -3.2 and -7.7. The nodes nearest the boundaries move onto them: node 6 to -3.2 and
        ' node 15 to -7.7.
        Dim ds As New MOD_DesignSection.DesignSection
        Dim holder As New MOD_StageHolders.StageHolder
        ds.Staging.Add(holder)
        For k = 0 To 1
            Dim st As New MOD_StageClass.Stage
            st.SurfaceL = {New MODgraphs.Dpoint With {.X = -10, .Y = 0}, New MODgraphs.Dpoint With {.X = 0, .Y = 0}}
            holder.S.Add(st)
        Next
        Dim b As New MOD_BoringClass.Boring(True)
        For Each el In {0.0, 0.0, -3.2, -7.7}
            b.MyLayers.Add(New MOD_BoringClass.SoilLayer With {.EL = el})
        Next
        Dim w As New MOD_WallBeamResults.WallBeamResults
        w.Top = 0 : w.L = 10
        ReDim w.EL(20)
        MOD_DeepCalculator.DeepCalculatorSimple.SetUpSideWallElevations(b, ds, w)
        Assert.Equal(-3.2, w.EL(6), 6)
        Assert.Equal(-7.7, w.EL(15), 6)
        Assert.Equal(-10.0, w.EL(20), 6)
    End Sub

    <Fact>
    Public Sub DingoOxfordClayLayerIsAClay()
        ' Dingo import, a GEOL layer with main code OXC (Oxford Clay) and no description: the code
        ' alone makes it a clay (type 1) in CreateSoilFromCode, not the default sand (type 0).
        HelixPileTests.NewProject()
        Dim geo As New MOD_ImportDingo.GeologyLayer With {.LocationId = "P1", .TopDepth = 4, .BaseDepth = 12, .GeologyCode = "OXC", .Description = ""}
        Dim s = MOD_ImportDingo.DingoImporter.CreateSoilFromCode(New MOD_ImportDingo.DingoFile, "OXC", geo, 3.0, geo.Description, "P1")
        Assert.Equal(MODsoils.SOIL_TYPE_CLAY, s.SoilType)
    End Sub

    <Fact>
    Public Sub DingoConcreteClassC40SetsTheSectionConcrete()
        ' Dingo import of a bored concrete pile whose strength class is written "C40/50": its
        ' section takes a concrete of Fc 40 (found or added to the project's concretes).
        HelixPileTests.NewProject()
        Dim p As New MOD_ImportDingo.DingoPile With {.Id = "B", .Material = "Concrete", .InstallationMethod = "Bored", .Dimension = 0.6, .GroundLevel = 0, .ConcreteStrengthClass = "C40/50"}
        Dim made = CType(New MOD_ImportDingo.DingoImporter().ImportPileNonHelicalSection(p, New MOD_PileClass.Pile, Project3D.Borings(1), 0), List(Of Object))
        Dim sec = CType(made(0), ConcreteCirSec)
        Assert.Equal(40.0, Project3D.Concrete(sec.ConcreteId).Fc, 6)
    End Sub

    <Fact>
    Public Sub DingoExcelSheetWithoutUnitsRowKeepsItsFirstRow()
        ' Import > Dingo (Excel): a GEOL sheet with a header row, a key row and no units row. The
        ' first data row (a description in words) is read as data, so both layers are imported.
        Dim file = TempFile(".xlsx")
        Try
            Using wb As New ClosedXML.Excel.XLWorkbook()
                Dim ws = wb.AddWorksheet("GEOL")
                Dim rows = {({"Location", "Top", "Base", "Geology", "Description"}),
                            ({"LOCA_ID", "GEOL_TOP", "GEOL_BASE", "GEOL_GEOL", "GEOL_DESC"}),
                            ({"P1", "0", "4", "ALV", "Soft grey sandy CLAY"}),
                            ({"P1", "4", "20", "RTD", "Dense sandy GRAVEL"})}
                For r = 0 To 3 : For c = 0 To 4 : ws.Cell(r + 1, c + 1).Value = rows(r)(c) : Next : Next
                wb.SaveAs(file)
            End Using
            Dim d = New MOD_ImportDingo.DingoExcelImporter().ImportDingoFileExcel(file)
            Assert.Equal({"ALV", "RTD"}, d.GeologyLayers.Select(Function(g) g.GeologyCode))
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub TSectionFinsWrapOnceAroundEachFlange()
        ' Shaft perimeter around four T-section fins (GetPerimeterForDfinsNH and the grout diameter
        ' at a point take it where it is below the full outline): pile 0.3, fins 0.1 out, flanges
        ' 0.1 wide. Each flange edge sits at (0.05, 0.25) from the axis and the next fin's at
        ' (0.25, 0.05), so the outline is 4 x (0.1 + 0.2 sqrt 2) = 1.5313708.
        Dim fin As New MOD_PileFins.PileFinConfiguration
        fin.SECTION_TYPE = MOD_PileFins.PileFinConfiguration.SECTION_T
        fin.NPLATES = 4 : fin.Bf = 0.1 : fin.t = 0.01
        Dim si As New ProjectInformation : si.ConvDX = 1
        Dim per As Double = Math.PI * 0.3, dp As Double = 0.3, dFin As Double = 0.1
        Assert.Equal(1.5313708, fin.ReturnPerimeterArroundFinsNH(per, dFin, si), 6)
        Assert.Equal(1.5313708, fin.ReturnPerimeterArroundFins(dp, dFin, si), 6)
    End Sub

    <Fact>
    Public Sub FinFlangeWidthFollowsTheUnitsLikeTheOtherFinSizes()
        ' Project units changed (ModifyUnits of the fin configurations): a T-section fin 10 thick
        ' with a 100 wide flange, converted by 0.1, becomes 1 thick and 10 wide.
        Dim fin As New MOD_PileFins.PileFinConfiguration
        fin.SECTION_TYPE = MOD_PileFins.PileFinConfiguration.SECTION_T
        fin.t = 10 : fin.Bf = 100
        fin.ModifyUnits(0.1, True, 3)
        Assert.Equal(1.0, fin.t, 6)
        Assert.Equal(10.0, fin.Bf, 6)
    End Sub

    <Fact>
    Public Sub FinArrangementTableNamesTheEndItsStartIsMeasuredFrom()
        ' The fin arrangement table (report): a start measured from the pile bottom reads "Bottom",
        ' one measured from the top reads "Top".
        HelixPileTests.NewProject()
        Dim l As New List(Of MOD_PileFins.PileFinArrangement) From {
            New MOD_PileFins.PileFinArrangement With {.LSTART = 2, .FromBottom = True},
            New MOD_PileFins.PileFinArrangement With {.LSTART = 1, .FromBottom = False}}
        Dim t = MOD_PileFins.PileFinArrangement.GenerateTable(l, New ProjectInformation)
        Assert.Equal("Bottom", t(1, 1))
        Assert.Equal("Top", t(1, 2))
    End Sub

    <Fact>
    Public Sub CsaConcreteShearStressIsPointEighteenRootFc()
        ' CSA A23.3-19 concrete shear stress (CSA_23_2019_Shear_stress_vc, beams and circular columns):
        ' vc = 0.18 sqrt(f'c MPa), in the project's stress unit. SI f'c 30 MPa -> 0.18 * 5.4772 =
        ' 0.985901 MPa; US f'c 4 ksi = 27.586 MPa -> 0.18 * 5.2523 MPa = 0.137084 ksi.
        ModMain.SetNewUnitConversions(ModMain.UnitConvert)
        Dim si As New ProjectInformation : si.UnitSystem = 2
        Dim us As New ProjectInformation : us.UnitSystem = 1
        Assert.Equal(0.985901, New RCsolver().CSA_23_2019_Shear_stress_vc(30, New MyXML_Result, 0, 0, 0, 0, 0, 0, si), 6)
        Assert.Equal(0.137084, New RCsolver().CSA_23_2019_Shear_stress_vc(4, New MyXML_Result, 0, 0, 0, 0, 0, 0, us), 6)
    End Sub

    <Fact>
    Public Sub ColumnShearDemandIsTheLargerShearMagnitude()
        ' Column shear design demand (Return_VE1, which Calculate_Shear_Reinforcement_for_Column passes
        ' to each column section): Vx -50 and Vy 10 at the load case give 50, the larger size, not the
        ' signed maximum 10.
        HelixPileTests.NewProject()
        Dim columnSections = MOD_ConcreteSections.Sections_Columns
        MOD_ConcreteSections.Sections_Columns = {New MOD_ConcreteSections.ConcreteSection(1)} ' the column section list a new column takes its section from
        Try
            Dim col As New MOD_ConcreteElements.ConcreteElement(MOD_ConcreteElements.ConcreteElement.Element_Column)
            col.Load_Max(1).Vxx = -50 : col.Load_Max(1).Vyy = 10
            Assert.Equal(50.0, New RCsolver().Return_VE1(col, 1), 6)
        Finally
            MOD_ConcreteSections.Sections_Columns = columnSections
        End Try
    End Sub

    <Fact>
    Public Sub CsaSlabConcreteShearStressIsPointThirtyEightRootFc()
        ' CSA A23.3-19 slab concrete shear stress (CSA_23_2019_Shear_stress_vc_Slab, slab shear capacity):
        ' vc = 0.38 sqrt(f'c MPa), in the project's stress unit. SI f'c 30 MPa -> 0.38 * 5.4772 =
        ' 2.081346 MPa; US f'c 4 ksi = 27.586 MPa -> 0.38 * 5.2523 MPa = 0.289399 ksi.
        ModMain.SetNewUnitConversions(ModMain.UnitConvert)
        Dim si As New ProjectInformation : si.UnitSystem = 2
        Dim us As New ProjectInformation : us.UnitSystem = 1
        Assert.Equal(2.081346, New RCsolver().CSA_23_2019_Shear_stress_vc_Slab(30, New MyXML_Result, 0, 0, 0, 0, 0, 0, si), 6)
        Assert.Equal(0.289399, New RCsolver().CSA_23_2019_Shear_stress_vc_Slab(4, New MyXML_Result, 0, 0, 0, 0, 0, 0, us), 6)
    End Sub

    <Fact>
    Public Sub SlopeVerticalSurchargeLineAcrossTheWholeSliceLoadsIt()
        ' Slope slice 0..2 wide, base at EL 0, top at EL 5 (Surcharge_GenerateMFXonSlice): a vertical
        ' load line at x 1 from EL 8 down to EL -3, 10 per unit length sideways, spans the slice from
        ' its top to its base, so the part inside (5 long) adds 10 * 5 = 50 to the slice's QsurX.
        Dim sl As New MOD_SlopeStabl.SlopeSlice(0)
        sl.Xs1 = 0 : sl.Xs2 = 2 : sl.ZT1 = 5 : sl.ZT2 = 5
        Dim q As New MOD_StripSurcharges.Surcharge With {.X1 = 1, .X2 = 1, .WallIndex = -1}
        q.Q.Add(New MOD_StripSurcharges.SurchargeStageParameters With {.IsActive = True, .Z1 = 8, .Z2 = -3, .qX1 = 10, .qX2 = 10})
        sl.Surcharge_GenerateMFXonSlice(q, 0, -1, 1.0, False, True)
        Assert.Equal(50.0, sl.QsurX, 6)
    End Sub

    <Fact>
    Public Sub SlopeSliceTopWaterPushesTheSameWayWithOrWithoutSupports()
        ' Horizontal force sum of a slice under water with a sloping top (SetSumFx, used when soil
        ' nails act, and SetSumFxNoSupports): top water force 10 on a top inclined 0.3 rad and no
        ' support force give the same horizontal part, -10 sin 0.3 = -2.955202, in both.
        Dim sl As New MOD_SlopeStabl.SlopeSlice(0)
        sl.UtF = 10 : sl.aT = 0.3
        sl.SetSumFxNoSupports()
        Assert.Equal(-2.955202, sl.SUM_FX, 6)
        sl.SetSumFx()
        Assert.Equal(-2.955202, sl.SUM_FX, 6)
    End Sub

    <Fact>
    Public Sub SlopeSliceTiebackShearResistsWhicheverSideDrives()
        ' Base resistance of a slice (MP_SetRiTi): a base that carries tieback shear 12 and nothing
        ' else resists with Ri = 12 whether the left (DR_Side -1) or the right (1) side drives.
        For Each side In {-1, 1}
            Dim sl As New MOD_SlopeStabl.SlopeSlice(0)
            sl.DR_Side = side : sl.tBtiebacks = 12
            sl.MP_SetRiTi()
            Assert.Equal(12.0, sl.MP_Ri, 6)
        Next
    End Sub
End Class
