' Tests of the main window's project jobs through its own controls: File > New with the default
' file, the backup made on closing with a save, the Dingo import of a file with a PILE row, the
' PILOT database browse with a wrong file, the Model Wizard's default run and its section
' catalogue buttons, and the AI assistant's window; then the rules these rest on.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports HelixPile
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DesignSection
Imports Xunit

Public Class ProjectFileTests

    ' The first pile of design section 0, calculated (axial only) as Calculate does.
    Private Shared Function CalculatedCapacity() As Double
        Project3D.DesignSections(0).CalculateDesignSection(Project3D.Soils, 0, Project3D)
        Return Project3D.DesignSections(0).PileSupports(0).MyRes.PultGEO(0)
    End Function

    <Fact>
    Public Sub NewWithTheDefaultFileGivesAFullProjectThatCalculates()
        ' File > New: OK, then "Yes" opens TXTdata\Default.HELX (the program's own save of the
        ' hard-coded new project) in place of the current one.
        Dim frm = HelixPileTests.MainWindow()
        Project3D.DesignSections(0).Name = "changed"
        Project3D.Soils.RemoveAt(Project3D.Soils.Count - 1)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "ButtonNew")),
                                   Sub(f) HelixPileTests.Press(f, If(f.Text.Contains("default file"), "Yes", "OK")))
        Assert.EndsWith("New project", frm.Text) ' no file name yet, as after "No"
        Assert.Equal("", MyProjectFilename)
        Assert.Equal(8, Project3D.Soils.Count)
        Assert.Equal(2, Project3D.Borings.Count)
        Assert.Equal("Base model", Project3D.DesignSections(0).Name)
        Assert.Equal(1, Project3D.DesignSections(0).PileSupports.Count)
        Assert.True(CalculatedCapacity() > 0)
    End Sub

    <Fact>
    Public Sub ClosingWithASaveBacksUpTheFileUnderItsName()
        ' Closing the window, "Yes": the project is saved and copied to the backup folder under its
        ' own file name (a Mono path has slashes, not backslashes). Its FormClosing handler is
        ' called as the event would; FRM_Main.New, which MainWindow leaves out, joins it.
        Dim frm = HelixPileTests.MainWindow()
        Dim dir = HelixPileTests.TempFile("")
        Directory.CreateDirectory(dir)
        MyProjectFilename = Path.Combine(dir, "Site A.HELX")
        Dim backup = BackUp_Directory & "Site A.HELX"
        File.Delete(backup)
        Try
            Dim closing As New FormClosingEventArgs(CloseReason.UserClosing, False)
            HelixPileTests.WithDialogs(Sub() GetType(FRM_Main).GetMethod("Me_Close", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {frm, closing}),
                                       Sub(f) HelixPileTests.Press(f, "Yes"))
            Assert.False(closing.Cancel)
            Assert.True(File.Exists(MyProjectFilename))
            Assert.True(File.Exists(backup))
            Assert.Equal(File.ReadAllText(MyProjectFilename), File.ReadAllText(backup))
        Finally
            File.Delete(backup)
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub DingoImportWithAPileRowGivesASectionWithThatPile()
        ' Import > Dingo (CSV): DingoPile.csv holds a project, a location, two geology layers, SPT,
        ' a bored concrete pile P1 (12 m, 0.6 m, ground level 10) and a static load test of P1.
        Dim frm = HelixPileTests.MainWindow()
        Dim csv = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DingoPile.csv")
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(frm.BTN_ImportDingo),
                                   Sub(f)
                                       If f.Text <> "Select Dingo CSV File" Then HelixPileTests.Press(f, "OK") : Return
                                       ' Mono's file dialog: the folder first (the dialog's last folder may be
                                       ' gone), then the file
                                       For Each name In {Path.GetDirectoryName(csv), csv}
                                           HelixPileTests.FileDialog(f, name, "Open")
                                       Next
                                   End Sub)
        Dim ds = Project3D.DesignSections(0)
        Assert.Equal(1, Project3D.DesignSections.Length)
        Assert.Equal("P1", ds.PileSupports(0).MyPile.Name)
        Assert.StartsWith("Pile: P1", ds.Name)
        Assert.Equal(10.0, ds.PileSupports(0).MyPile.Z, 6)
        Assert.Equal(12.0, ds.PileSupports(0).Lfix + ds.PileSupports(0).Lfree, 6)
        Dim sec = NonHelicalSections(ds.PileSupports(0).MyPile.Li(0).NonHelicalIndex)
        Assert.IsType(Of ConcreteCirSec)(sec)
        Assert.Equal(60.0, CType(sec, ConcreteCirSec).D, 6)
        Assert.Equal("P1", Project3D.Borings(ds.BoringIndex).Name)
        Assert.True(CalculatedCapacity() > 0)
    End Sub

    <Fact>
    Public Sub PilotDatabaseBrowseWithAWrongFileShowsTheConnectionMessage()
        ' File > Import from databases > Pilot Database browse: its dialog, Browse to a file that is
        ' not an Access database, OK: the dialog's own connection check reports it (here OleDb,
        ' which needs the Windows Access drivers, is not there) and nothing is imported.
        Dim frm = HelixPileTests.MainWindow()
        Dim db = HelixPileTests.TempFile(".mdb")
        File.WriteAllText(db, "not an Access database")
        Dim messages As New List(Of String)
        Dim caption = frm.Text
        Try
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(frm.BTN_PilotDBbrowse),
                                       Sub(f)
                                           Select Case f.Text
                                               Case "Select PILOT Database"
                                                   HelixPileTests.Press(f, "Browse...")
                                                   HelixPileTests.Press(f, "OK")
                                                   If f.Visible Then HelixPileTests.Press(f, "Cancel")
                                               Case "Select PILOT Iowa Database"
                                                   For Each name In {Path.GetDirectoryName(db), db}
                                                       HelixPileTests.FileDialog(f, name, "Open")
                                                   Next
                                               Case Else
                                                   messages.Add(f.Text & ": " & HelixPileTests.MessageText(f))
                                                   HelixPileTests.Press(f, "OK")
                                           End Select
                                       End Sub)
        Finally
            File.Delete(db)
        End Try
        Assert.Equal(1, messages.Count)
        Assert.StartsWith("Connection Error: Unable to connect to the database:", messages(0))
        Assert.Contains("Failed to connect to PILOT database", messages(0))
        Assert.Equal(caption, frm.Text) ' no project was opened
        ' No connection was left for the collector to finalize (Mono's throws there and ends the program).
        GC.Collect() : GC.WaitForPendingFinalizers()
    End Sub

    <Fact>
    Public Sub DingoPileSectionsBecomeTheSectionClassOfTheirShape()
        ' A Dingo pile's section is built as a concrete section of Type 0 (rectangular), 4 (circular)
        ' or 9 (steel) and handed to the pile section class of that type.
        HelixPileTests.NewProject()
        Dim imp As New MOD_ImportDingo.DingoImporter
        Dim shapes = {
            New MOD_ImportDingo.DingoPile With {.Id = "B", .Material = "Concrete", .InstallationMethod = "Bored", .Dimension = 0.9, .GroundLevel = 0},
            New MOD_ImportDingo.DingoPile With {.Id = "S", .Material = "Concrete", .InstallationMethod = "Driven precast", .Shape = "Square", .Dimension = 0.35, .BaseDimension = 0.35, .GroundLevel = 0},
            New MOD_ImportDingo.DingoPile With {.Id = "P", .Material = "Steel", .InstallationMethod = "Driven", .Shape = "Circular", .Dimension = 0.324, .WallThickness = 0.0125, .GroundLevel = 0}}
        Dim made As New List(Of Object)
        For Each p In shapes
            Dim pile As New MOD_PileClass.Pile
            made.AddRange(CType(imp.ImportPileNonHelicalSection(p, pile, Project3D.Borings(1), 0), List(Of Object)))
        Next
        Assert.Equal(3, made.Count)
        Assert.IsType(Of ConcreteCirSec)(made(0))
        Assert.Equal(90.0, CType(made(0), ConcreteCirSec).D, 6)
        Assert.IsType(Of ConcreteRecSec)(made(1))
        Assert.IsType(Of SteelVarSec)(made(2))
    End Sub

    <Fact>
    Public Sub WallSectionReadFromTheProjectTextKeepsItsProperties()
        ' A wall section of f'c 35 and width 0.9 written to the project text and read back: the
        ' wall read has f'c 35 and width 0.9 (not a wall thrown away), and the read ends where the
        ' text ends.
        HelixPileTests.NewProject()
        Dim wall As New MOD_Walls.Wall With {.Fc = 35, .W = 0.9, .Diaphragm = {New MOD_ConcreteSections.ConcreteSection(0)}, .Lslabsection = {10.0}}
        Dim st As New List(Of MOD_StageClass.Stage) From {New MOD_StageClass.Stage}
        Dim e = "", divs = "|", ver = 21.0
        MOD_Walls.WallToString(e, wall, divs, ver, New WallInstance With {.Nd = 10, .L = 10}, st)
        Dim read As MOD_Walls.Wall = Nothing
        Dim n = MOD_Walls.StringToWallInstance(e, 0, ver, divs, False, New WallInstance, st, Project3D.GeneralInfo, Project3D, read)
        Assert.Equal(e.Length, n)
        Assert.Equal({35.0, 0.9}, {read.Fc, read.W})
    End Sub

    <Fact>
    Public Sub WizardDefaultRunGivesACapacityWithThePileAtTheGround()
        ' Model Wizard: "Next" through every page with what the wizard starts with (a helical pile,
        ' the first entry of each method list), then the analysis of all sections.
        Dim frm = HelixPileTests.MainWindow()
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTN_Wizard")),
                                   Sub(f)
                                       For k = 1 To CType(HelixPileTests.Ctl(f, "TAB_WIZ"), TabControl).TabPages.Count
                                           HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "BTNOk"))
                                       Next
                                   End Sub)
        Dim ds = Project3D.DesignSections(nDesignSection)
        Dim pile = ds.PileSupports(0)
        Assert.True(pile.IsHelical)
        Assert.Equal(ds.Stages(0).SurfaceL(0).Y, pile.Z, 6)
        Assert.Equal(Project3D.Borings(ds.BoringIndex).EL(1), pile.Z, 6)
        Assert.True(ds.IsCalculated)
        Assert.True(pile.MyRes.PultGEO(0) > 0)
    End Sub

    <Fact>
    Public Sub WizardEditorButtonsOpenTheirEditorsAndTheWizardGoesOn()
        ' The wizard's "Manually edit the pile section", "Edit soil types" and "Edit borings" open
        ' the program's editors; closed, the wizard is usable again.
        HelixPileTests.MainWindow()
        Dim seen As New List(Of String), usable As New List(Of Boolean)
        HelixPileTests.WithDialogs(Sub()
                                       Dim w As New FRM_HelicalWizard(False)
                                   End Sub,
                                   Sub(f)
                                       If TypeOf f Is FRM_HelicalWizard Then
                                           For Each b In {"BTN_SEC_Edit", "BTN_EDIT_SOIL_TYPES", "BTN_BORINGS"}
                                               HelixPileTests.ClickOn(HelixPileTests.Ctl(f, b))
                                               Application.RaiseIdle(EventArgs.Empty)
                                               usable.Add(f.Enabled)
                                           Next
                                           f.DialogResult = DialogResult.Cancel
                                       ElseIf TypeOf f Is SoilData Then
                                           seen.Add(f.GetType().Name)
                                           f.DialogResult = DialogResult.Cancel ' its OK and Cancel have no handler
                                       Else
                                           seen.Add(f.GetType().Name)
                                           HelixPileTests.Press(f, "Cancel") ' the editor hides itself
                                       End If
                                   End Sub)
        Assert.Equal({"FRM_Helical", "SoilData", "LayerData"}, seen)
        Assert.Equal({True, True, True}, usable)
    End Sub

    <Fact>
    Public Sub WizardUnbracedLengthPresetIsInTheProjectUnits()
        ' The preset "Firm soil Lu= 5 ft" gives 5 in a US project and 5 ft = 1.524 m in a metric one.
        For Each units In {1, 2}
            HelixPileTests.MainWindow()
            Project3D.GeneralInfo.UnitSystem = units
            Dim lu As String = Nothing
            HelixPileTests.WithDialogs(Sub()
                                           Dim w As New FRM_HelicalWizard(False)
                                       End Sub,
                                       Sub(f)
                                           HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "VeryStiffSoilLu5FtToolStripMenuItem"))
                                           lu = CType(HelixPileTests.Ctl(f, "TXT_LuV"), Control).Text
                                           f.Close()
                                       End Sub)
            Assert.Equal(If(units = 1, 5.0, 1.524), CDbl(lu), 6)
        Next
    End Sub

    <Fact>
    Public Sub WizardMakerButtonsAddTheSectionPickedInTheirFolder()
        ' The wizard's Chance, RAM JACK, Magnum, Ideal and Database buttons open their folder of helical
        ' sections; the file picked there becomes (Yes: as a new section) the wizard's pile section.
        HelixPileTests.MainWindow()
        Dim picked As New List(Of String)
        HelixPileTests.WithDialogs(Sub()
                                       Dim w As New FRM_HelicalWizard(False)
                                   End Sub,
                                   Sub(f)
                                       For Each b In {"BTN_CHANCE SS150_8-10-12.HELS", "BTN_RamJack RJ2875x217_12.HELS", "BTN_Magnum MH313BR12D.HELS", "BTN_Ideal IS2875x203_10-12.HELS", "BTN_DataBase RS2875x276_8-10-12.HELS"}
                                           HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(f, b.Split(" "c)(0))),
                                                                      Sub(d)
                                                                          If HelixPileTests.MessageText(d) Is Nothing Then HelixPileTests.FileDialog(d, b.Split(" "c)(1), "Open") Else HelixPileTests.Press(d, "Yes")
                                                                      End Sub)
                                           picked.Add(CType(HelixPileTests.Ctl(f, "CBX_PILE_SECTION"), ComboBox).Text)
                                       Next
                                       f.Close()
                                   End Sub)
        Assert.Equal({"SS150 8-10-12", "Shaft 2-7/8 x 12 inch helix", "MH313BR12D", "IS2875x203 10-12", "RS2875x276 8-10-12"}, picked)
    End Sub

    <Fact>
    Public Sub WizardMicropileWithItsCasingLengthClearedKeepsTheTotalLength()
        ' A micropile (a common pile) whose casing length box is cleared and left: the wizard keeps
        ' the total length it had and goes on.
        HelixPileTests.MainWindow()
        Dim took As Boolean, total As String = Nothing
        HelixPileTests.WithDialogs(Sub()
                                       Dim w As New FRM_HelicalWizard(False)
                                   End Sub,
                                   Sub(f)
                                       HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "RB_TYPE_COMMON"))
                                       HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "RB_PT_MICROPILE"))
                                       took = HelixPileTests.TypeInto(HelixPileTests.Ctl(f, "TXT_Lcasing"), "")
                                       total = CType(HelixPileTests.Ctl(f, "TXT_Lfix"), Control).Text
                                       f.Close()
                                   End Sub)
        Assert.True(took)
        Assert.Equal("20", total)
    End Sub

    <Fact>
    Public Sub WizardCaissonWithATypedConcreteStrengthTakesThatConcrete()
        ' Model Wizard, a common pile of type H-section caisson with a concrete strength typed in
        ' that is not in the list, then "Next" through every page: the H-section's concrete is the
        ' one added with that strength.
        Dim frm = HelixPileTests.MainWindow()
        Dim fc As Double = Project3D.Concrete.Max(Function(c) c.Fc) + 1
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "RBTN_Wizard")),
                                   Sub(f)
                                       HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "RB_TYPE_COMMON"))
                                       HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "RB_PT_CAISSON_H"))
                                       Dim box = CType(HelixPileTests.Ctl(f, "CBX_Fc"), ComboBox)
                                       box.SelectedIndex = -1 : box.Text = CStr(fc) ' typed in, as the box leaves it: no entry picked
                                       For k = 1 To CType(HelixPileTests.Ctl(f, "TAB_WIZ"), TabControl).TabPages.Count
                                           HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "BTNOk"))
                                       Next
                                   End Sub)
        Dim hSection = Project3D.NonHelicalSections.OfType(Of SteelVarSec)().Single()
        Assert.Equal(fc, Project3D.Concrete(hSection.ConcreteId).Fc, 6)
    End Sub

    <Fact>
    Public Sub AiAssistantWindowOpensAndAQuestionEndsInTheNoConnectionMessage()
        ' AI assistant: its settings dialog (OK), then the chat window; a question there meets no
        ' online service and ends in the program's own "Could not connect" message.
        Dim frm = HelixPileTests.MainWindow()
        Dim chatOpened, closable As Boolean, boxText As String = ""
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(frm.SPLT_AI_CHAT),
                                   Sub(f)
                                       If TypeOf f Is FRM_ForeCastingSettings Then
                                           HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "BTNOk"))
                                       ElseIf TypeOf f Is FRM_AI_CHAT Then
                                           chatOpened = True
                                           CType(HelixPileTests.Ctl(f, "txtInput"), TextBox).Text = "Which pile suits soft clay?"
                                           HelixPileTests.ClickOn(HelixPileTests.Ctl(f, "btnSend"))
                                           Application.RaiseIdle(EventArgs.Empty)
                                           closable = f.Enabled ' Mono's close box does nothing on a disabled window
                                           f.Enabled = True
                                           f.Close()
                                       Else
                                           boxText = HelixPileTests.MessageText(f) ' Mono's message box paints its text
                                           HelixPileTests.Press(f, "OK")
                                       End If
                                   End Sub)
        Assert.True(chatOpened)
        Assert.Contains("Could not connect", boxText)
        Assert.True(closable)
    End Sub

    <Fact>
    Public Sub PassiveCoefficientOfMethod6WithoutItsReport()
        ' Passive coefficient by method 6 (Coulomb after Das), report not recorded: friction 30
        ' degrees, vertical wall, level ground, no wall friction gives tan²(60°) = 3.
        Assert.Equal(3.0, MOD_PowerFoundationModels.PowerFoundationSpringModels.Return_KP(Math.PI / 6, 6, 0, Nothing, 0, Math.PI / 2, 0, False, 0, 0, False, Nothing), 6)
    End Sub

    <Fact>
    Public Sub SubCrewWrittenToXmlIsReadBackWithItsCrewCounts()
        ' A sub-crew's crew counts (Ncrews) written to XML come back as written.
        Dim crew As New SubCrew With {.Ncrews = {2, 3}}
        Dim sb As New Text.StringBuilder
        Using w = Xml.XmlWriter.Create(sb)
            WriteSubCrewToXML(w, crew, "SubCrew", "0")
        End Using
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(sb.ToString())
        Dim back As SubCrew
        ReadSubCrewXML(doc.DocumentElement, back)
        Assert.Equal({2, 3}, back.Ncrews)
    End Sub

    <Fact>
    Public Sub ExcavationCrewFileGivesTheCrewOfEveryLineAfterItsHeader()
        ' An excavation crew file: a header line, then one crew per line; every crew, the last too,
        ' reaches the crew table.
        Dim file = HelixPileTests.TempFile(".txt")
        Dim crew = Function(name As String) String.Join(vbTab, {"1", name, "crew", "10", "m3", "5", "100"})
        IO.File.WriteAllText(file, String.Join(vbCrLf, {String.Join(vbTab, {"USD", "1", "3", "a", "b", "c", "d"}), crew("Digger"), crew("Loader"), crew("Truck")}) & vbCrLf)
        Dim dt As New Data.DataTable
        For Each c In {"ID", "Name", "DES", "UN", "MAT", "INST", "PROD"}
            dt.Columns.Add(c)
        Next
        Dim cur As Currency
        Try
            Open_Default_ExcavationCrews(dt, New DataGrid, file, cur, 1, Project3D)
        Finally
            IO.File.Delete(file)
        End Try
        Assert.Equal({"Digger", "Loader", "Truck"}, dt.Rows.Cast(Of Data.DataRow).Select(Function(r) CStr(r("Name"))))
    End Sub

    <Fact>
    Public Sub CombinedSheetPileListOfAWallClassListsItsCatalogueByItsSheetManufacturer()
        ' The combined sheet pile list of wall class 26 (single H-pile) reads that class's catalogue
        ' beside the program and keeps the rows whose sheet manufacturer (column 36) is the one asked.
        Dim dir = HelixPileTests.TempFile("")
        Directory.CreateDirectory(Path.Combine(dir, "TXTdata"))
        Dim row = Function(des As String, man As String) des & vbTab & "HZ 1080 M A" & String.Concat(Enumerable.Repeat(vbTab & "0", 34)) & vbTab & man & vbTab & "LU"
        File.WriteAllLines(Path.Combine(dir, "TXTdata", "SingleHpileCombinedSheetData.txt"), {"DES", row("HZ-12/AZ 19", "Skyline Steel"), row("HZ-14/AZ 26", "Other Mill")})
        Dim before = ModMain.ParentDirectory
        ModMain.ParentDirectory = dir & "\"
        Try
            Dim cbx As New ComboBox
            PopulateCombinedSheetPileList(cbx, 26, "Skyline Steel")
            Assert.Equal({"HZ-12/AZ 19"}, cbx.Items.Cast(Of String))
            PopulateCombinedSheetPileList(cbx, 26, "All manufacturers")
            Assert.Equal(2, cbx.Items.Count)
        Finally
            ModMain.ParentDirectory = before
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub PierOnASurfaceFoundationIsSavedWithItsFoundationFile()
        ' A pier read with a surface foundation from footing.txt (B 4), saved and read again: it
        ' is still on that foundation.
        Dim dir = HelixPileTests.TempFile("")
        Directory.CreateDirectory(dir)
        Dim first = Path.Combine(dir, "first.txt"), second = Path.Combine(dir, "second.txt")
        File.WriteAllText(Path.Combine(dir, "footing.txt"), "B 4")
        File.WriteAllLines(first, {"Pier1:", "PierLength 8", "PierDeckConnection monolithic", "Prism 0", "foundation Surface footing.txt"})
        Try
            Dim pier As New Bent(New pointLornetia(0, 0, 0), 0, 0)
            Using sr As New StreamReader(first)
                pier.load(sr, first)
            End Using
            ' Visual Basic keeps file numbers per calling assembly, so file 1 is opened as the
            ' program's own.
            Dim vb = GetType(FileSystem), prog = GetType(Bent).Assembly
            vb.GetMethod("vbIOOpenFile", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {prog, 1, second, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1})
            pier.save()
            vb.GetMethod("CloseAllFiles", BindingFlags.NonPublic Or BindingFlags.Static, Nothing, {GetType(Assembly)}, Nothing).Invoke(Nothing, {prog})
            Dim back As New Bent(New pointLornetia(0, 0, 0), 0, 0)
            Using sr As New StreamReader(second)
                back.load(sr, second)
            End Using
            Assert.False(back.fixedFoundation)
            Assert.Equal(4.0, CDbl(back.foundation.B), 9)
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub RoadDataSavedForAProjectIsReadBackForIt()
        ' Roads with one intersection saved for project Site: reading the roads of Site gives that
        ' intersection back.
        Dim dir = HelixPileTests.TempFile("")
        Directory.CreateDirectory(dir)
        Try
            Dim roads As New MOD_CadMapperRoads.CadMapperRoads With {.Name = "Site"}
            roads.RoadInterSectionList.Add(New MOD_CadMapperRoads.RoadInterSection)
            roads.StartSaveToXML(Path.Combine(dir, "Site"))
            Dim back As MOD_CadMapperRoads.CadMapperRoads = roads.StartReadXML(Path.Combine(dir, "Site"))
            Assert.Single(back.RoadInterSectionList)
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub AdhesionFactorAtTheUpperCohesionLimitIsTheUpperFactor()
        ' Pile settings (metric defaults 80/160 with factors 0.8/0.5): cohesion exactly at the upper
        ' limit takes the upper factor, not zero.
        Dim ps As New MOD_Piles.PileSetting(2)
        Assert.Equal(0.5, ps.AdhesionFactor(ps, 160), 6)
    End Sub

    <Fact>
    Public Sub SeismicOnAWallAcrossTheAccelerationLeavesTheStageAccelerations()
        ' Seismic pressures of the first stage on a wall whose axis is at right angles to the
        ' stage acceleration (ax 0.2 g along x, the wall along y): the wall takes none of it, and
        ' the stage keeps ax 0.2 and ay 0 for the walls after it.
        HelixPileTests.MainWindow()
        Dim ds = Project3D.DesignSections(0)
        Dim st = ds.Stages(0)
        st.EQ_ax = 0.2 : st.EQ_ay = 0
        Dim w As New MOD_WallResults.WallResults
        w.RES.xAxisRAD = Math.PI / 2
        MOD_Seismic.SeismicWallResultCalculator.Calculate_Seismic_Pres(0, w, st, Nothing, Nothing, False, Nothing, ds, Project3D.Soils, False, Nothing, Nothing, Project3D)
        Assert.Equal(0.2, st.EQ_ax, 9)
        Assert.Equal(0.0, st.EQ_ay, 9)
    End Sub

    <Fact>
    Public Sub SeismicDm08CodeAccelerationOfTheCalculationKeepsTheVerticalToHorizontalRatio()
        ' The calculation's DM08 (Italian) code acceleration, R method 1: class "None" (a = 1), a
        ' large design displacement (b at its 0.2 floor), aHbase 0.25 and S 1.2 give
        ' aX = 0.25 * 1.2 * 1 * 0.2 * 1 = 0.06, and aZ keeps the stage's ratio 0.1/0.2, so 0.03.
        HelixPileTests.MainWindow()
        Dim st = Project3D.DesignSections(0).Stages(0)
        st.EQ_Method = 0 : st.EQ_Rmethod = 1 : st.EQ_SoilType = "None" : st.EQ_ITA_Us = 100000
        st.EQ_aHbase = 0.25 : st.EQ_S = 1.2 : st.EQ_St = 1 : st.EQ_Gamma = 1
        st.EQ_ax = 0.2 : st.EQ_az = 0.1
        MOD_Seismic.SeismicWallResultCalculator.Seismic_BuildingCodeAx(New MOD_WallResults.WallResults, st, Project3D.GeneralInfo.UnitSystem, 1)
        Assert.Equal(0.06, st.EQ_ax, 9)
        Assert.Equal(0.03, st.EQ_az, 9)
    End Sub

    <Fact>
    Public Sub SptAveragedFrictionAngleTakesTheStandardDeviationOfTheEstimates()
        ' Three SPT estimates of a sand with friction angles 30, 33 and 36 (mean 33) averaged at
        ' the 5% level: the deviation is the standard deviation, (18 / 3)^0.5 = 2.449, not the mean
        ' absolute deviation 2.
        Dim list As New List(Of MODsoils.Soil)
        For Each fr In {30.0, 33.0, 36.0}
            Dim s As New MODsoils.Soil(False)
            s.FR = fr
            list.Add(s)
        Next
        Dim eq As New MOD_Soil_Equations.Soil_Equations
        eq.RANGE_PERCENT = 5.0
        Dim sand As Integer = SoilClass.Soil_Sand
        Dim result = New MOD_DeepCommandCenter.DeepCommandCenters().SetAverageSoilFromList(list, eq, sand, New MODsoils.Soil(False))
        Assert.Equal(CDbl(MOD_Statistics.xAtCumulativeDensityFunction(33.0, Math.Sqrt(6.0), 0.05)), result.FR, 6)
    End Sub

    <Fact>
    Public Sub StatnamicCleaningKeepsTheAskedNumberOfPointsOfAGroup()
        ' An FHWA Statnamic import cleans each displacement group down to 10 points: a group of 20
        ' distinct forces (100, 110 ... 290) at one displacement keeps 10 of them, not 6.
        Dim raw As New List(Of MOD_StatnamicLoadTestCleaner.StatnamicDataPoint)
        For i = 0 To 19
            raw.Add(New MOD_StatnamicLoadTestCleaner.StatnamicDataPoint(100.0 + 10 * i, 1.0))
        Next
        Dim cleaned = MOD_StatnamicLoadTestCleaner.StatnamicDataCleaner.CleanData(raw, 10, 2.0, 0.001, 100.0)
        Assert.Equal(10, cleaned.Count)
        Assert.Equal(10, cleaned.Select(Function(p) p.Force).Distinct().Count())
    End Sub

    <Fact>
    Public Sub WallSegmentActivatedFromAStageIsActiveFromThatStageOnly()
        ' A wall segment added with an activation stage (as the perimeter's new top segment is):
        ' activated from stage 3, it is inactive at stages 0 to 2 and active from 3 on.
        Dim m As New MOD_StageItemActive.ItemActiveStateManager
        m.ActivateFromStage(3)
        Assert.Equal({False, False, False, True, True}, Enumerable.Range(0, 5).Select(Function(n) m.IsActive(n)).ToArray())
    End Sub
End Class
