' Tests of the reports as the Report tab reaches them (the report dialog's PDF and Word exports of the
' checked design sections, the quick summary of two sections, the calculation summaries) and of the
' Help tab's buttons; then the rules these rest on.
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports HelixPile
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_DesignSection
Imports Xunit

Public Class ReportsTests

    ' The main window with the start's language and working folders, its project of one or two
    ' (copied) design sections, the first named Pier 1, calculated axially (the lateral run needs
    ' gmsh.exe and OpenSees.exe).
    Private Shared Function Calculated(sections As Integer) As FRM_Main
        Dim frm = HelixPileTests.MainWindow()
        MyProjectFilename = ""
        MOD_Localization.Lang.initialize(ModMain.ParentDirectory)
        ModMain.CurrentLanguage = MOD_Localization.Lang.GetLanguageById(ModMain.LangNumber)
        Project3D.DesignSections(0).Name = "Pier 1"
        If sections = 2 Then
            HelixPileTests.ClickOn(frm.MNU_Sections_AddAsNew)
            nDesignSection = 0 ' back on the first section
        End If
        frm.PerformAllCalcs(True)
        Return frm
    End Function

    ' Report tab > Reports - Options, then the report dialog's button whose save dialog gets file;
    ' returns the titles of the other windows that opened (message boxes with their text).
    Private Shared Function ExportFromReportDialog(frm As FRM_Main, button As Func(Of FRM_Reports, Object), file As String) As List(Of String)
        Dim others As New List(Of String)
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "SPLT_Reports")),
                                   Sub(f)
                                       If TypeOf f Is FRM_Reports Then
                                           HelixPileTests.ClickOn(button(DirectCast(f, FRM_Reports)))
                                           f.Close()
                                       ElseIf f.GetType().Name = "DialogForm" Then ' Mono's file dialog
                                           HelixPileTests.FileDialog(f, file, "Save")
                                       Else
                                           others.Add(f.Text & ": " & HelixPileTests.MessageText(f))
                                           f.Close()
                                       End If
                                   End Sub)
        Return others
    End Function

    ' The PDF's streams, each decoded (a flate stream must inflate whole and end with its Adler-32
    ' check), with its dictionary; pictures must hold width x height x components bytes.
    Private Shared Function PdfStreams(path As String) As List(Of (Dict As String, Data As Byte()))
        Dim bytes = File.ReadAllBytes(path), s = Encoding.GetEncoding(28591).GetString(bytes)
        Dim res As New List(Of (Dict As String, Data As Byte()))
        For Each m As Match In Regex.Matches(s, "obj\s*<<((?:(?!endobj).)*?)>>\s*stream\r?\n", RegexOptions.Singleline)
            Dim d = m.Groups(1).Value, n = CInt(Regex.Match(d, "/Length (\d+)").Groups(1).Value)
            Dim data = bytes.Skip(m.Index + m.Length).Take(n).ToArray()
            If d.Contains("/FlateDecode") Then
                Dim raw As New MemoryStream
                Using inflate As New DeflateStream(New MemoryStream(data, 2, n - 6), CompressionMode.Decompress)
                    inflate.CopyTo(raw)
                End Using
                Dim a As UInteger = 1, b As UInteger = 0
                For Each x In raw.ToArray()
                    a = (a + x) Mod 65521UI : b = (b + a) Mod 65521UI
                Next
                Assert.Equal(New Byte() {CByte(b >> 8), CByte(b And 255), CByte(a >> 8), CByte(a And 255)}, data.Skip(n - 4).ToArray())
                data = raw.ToArray()
            End If
            If d.Contains("/Subtype/Image") Then
                Dim size = CInt(Regex.Match(d, "/Width (\d+)").Groups(1).Value) * CInt(Regex.Match(d, "/Height (\d+)").Groups(1).Value)
                Assert.Equal(size * If(d.Contains("/DeviceRGB"), 3, 1), data.Length)
            End If
            res.Add((d, data))
        Next
        Return res
    End Function

    <Fact>
    Public Sub ReportDialogPdfOfTheCheckedSectionsHasItsTextAndPictures()
        ' Report tab > Reports - Options > Export PDF: the template report of the checked sections
        ' (every section is checked), with its sketches and diagrams.
        Dim frm = Calculated(1)
        Dim pdf = HelixPileTests.TempFile(".pdf")
        Try
            Assert.Empty(ExportFromReportDialog(frm, Function(r) r.brep222, pdf))
            Dim streams = PdfStreams(pdf)
            Dim text = String.Concat(streams.Select(Function(x) Encoding.GetEncoding(28591).GetString(x.Data)))
            Assert.Contains("(Detailed calculations for design section " & Project3D.DesignSections(0).Name & ")", text)
            Assert.Contains("(Soil type property data)", text)
            ' The section sketches and the diagrams: pictures that are not blank.
            Assert.True(streams.Where(Function(x) x.Dict.Contains("/Subtype/Image") AndAlso x.Data.Any(Function(v) v <> 255)).Count() >= 3)
        Finally
            File.Delete(pdf)
        End Try
    End Sub

    <Fact>
    Public Sub ReportDialogWordExportOfTheCheckedSectionsHoldsTheirText()
        ' Export Word: each part of the report goes through an RTF file into the Word document (the
        ' stand-in Word program, found by its ProgId), saved as .doc. Two sections on one boring
        ' still give the soils part.
        Dim frm = Calculated(2)
        Dim doc = HelixPileTests.TempFile(".doc")
        Try
            Assert.Empty(ExportFromReportDialog(frm, Function(r) r.brep223, doc))
            Dim text = File.ReadAllText(doc)
            Assert.StartsWith("{\rtf1", text)
            Assert.Contains("Detailed calculations for design section " & Project3D.DesignSections(0).Name, text)
            Assert.Contains("Soil type property data", text)
            Assert.Contains("\fldinst PAGE", text) ' the page header
        Finally
            File.Delete(doc)
        End Try
    End Sub

    <Fact>
    Public Sub QuickSummaryOfTwoSectionsInWordHoldsEachSectionsPileTables()
        ' Report dialog > Quick Summary > All Design Sections > Export Word: both sections' summaries,
        ' with the pile's critical-stage capacities, in one RTF file and without a preview window.
        Dim frm = Calculated(2)
        Dim rtf = HelixPileTests.TempFile(".rtf")
        Try
            Assert.Empty(ExportFromReportDialog(frm, Function(r) r.brep123, rtf))
            Dim text = File.ReadAllText(rtf)
            For Each ds In Project3D.DesignSections
                Assert.Contains("Quick analysis summary for design section: " & ds.Name, text)
            Next
            Assert.Equal(2, Regex.Matches(text, "Table: Analysis summary for pile").Count)
            Assert.Equal(2, Regex.Matches(text, "Table: Lateral pile analysis results").Count)
            ' Each section's table holds its pile's allowable geotechnical capacity in compression.
            For Each ds In Project3D.DesignSections
                Dim cap = Math.Round(ds.PileSupports(0).MyRes.PallGEO(0), Project3D.GeneralInfo.RoundF)
                Assert.True(cap > 0)
                Assert.Contains(" " & cap.ToString(Globalization.CultureInfo.InvariantCulture) & "}", text)
            Next
        Finally
            File.Delete(rtf)
        End Try
    End Sub

    <Fact>
    Public Sub CalculationSummaryButtonsShowTheCurrentOrEverySection()
        ' Report tab > Calculation Summary (Current DS) shows the one-section page, Calculation
        ' Summary for All DS the table of every section.
        Dim frm = Calculated(2)
        Dim pages As New List(Of String), rows As Integer
        For Each b In {"RBTN_ShowSummary", "RBTN_ShowSummaryALL"}
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, b)),
                                       Sub(f)
                                           Dim s = DirectCast(f, FRM_SummaryPage)
                                           pages.Add(s.TabControl1.SelectedTab.Name)
                                           rows = s.DGV_ExtendedSummary.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow)
                                           f.Close()
                                       End Sub)
        Next
        Assert.Equal({"TAB_ExtendedOneDS", "TAB_SummaryVsDSextended"}, pages)
        Assert.Equal(2, rows)
    End Sub

    <Fact>
    Public Sub AboutAndLicenceButtonsOpenTheirPagesOfTheAboutForm()
        Dim frm = HelixPileTests.MainWindow()
        Dim pages As New List(Of String)
        For Each b In {"Button2", "Button3"}
            HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, b)),
                                       Sub(f)
                                           pages.Add(DirectCast(f, AboutForm).TabControl1.SelectedTab.Text)
                                           HelixPileTests.Press(f, "OK")
                                       End Sub)
        Next
        Assert.Equal({"About", "License Agreement"}, pages)
    End Sub

    <Fact>
    Public Sub KnowledgeBaseWithoutABrowserSaysSo()
        ' The knowledge base page opens in the system's browser; Mono finds none to open a web
        ' address with, so the program says so.
        Dim frm = HelixPileTests.MainWindow()
        Dim said As String = Nothing
        HelixPileTests.WithDialogs(Sub() HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_KnowledgeBase")),
                                   Sub(f)
                                       said = f.Text & ": " & HelixPileTests.MessageText(f)
                                       f.Close()
                                   End Sub)
        Assert.StartsWith("Error: Error launching website", said)
    End Sub

    <Fact>
    Public Sub CheckForUpdatesRunsTheUpdateCheck()
        ' The update check of the start (Deep_Updates): with no update service it only logs that it ran.
        Dim frm = HelixPileTests.MainWindow()
        Dim log = HelixPileTests.TempFile(".txt")
        Dim saved = AppLog
        Try
            AppLog = New ScratchWriter(FreeFile()) With {.DestinationFile = log}
            AppLog.StartFile()
            HelixPileTests.ClickOn(HelixPileTests.Ctl(frm, "BTN_CheckUpdates"))
            AppLog.CloseFile()
            Assert.Contains("Update check", File.ReadAllText(log))
        Finally
            AppLog = saved
            File.Delete(log)
        End Try
    End Sub

    <Fact>
    Public Sub LogFieldOfTheFinalSaturationPrintsTheConsolidationTestsFinalSaturation()
        Dim gt As New MOD_GeotechTest.GeotechTest
        gt.RawData.Add(New MOD_ConsolidationTests.ConsolidationRawData With {.SaturationInitial = 85, .SaturationFinal = 100})
        Dim field As New MOD_BoreholeLogTemplate.AdjustableText With {
            .TextType = MOD_BoreholeLogTemplate.AdjustableText.TYPE_GEOTECH_TEST_RAWDATA,
            .TextSubType = MOD_BoreholeLogTemplate.AdjustableText.RAWDATA_CONSOLIDATION_SAMPLE_SATURATION_FINAL}
        Assert.Equal("100", field.ReturnText(Nothing, Nothing, Nothing, 1, 1, gt))
    End Sub

    <Fact>
    Public Sub JsonPileConfigurationHoldsTheFreeAndFixedLengths()
        HelixPileTests.NewProject()
        Dim ds = Project3D.DesignSections(0)
        ds.PileSupports(0).MyPile.Lfree = 2 : ds.PileSupports(0).MyPile.Lfix = 30
        Using doc = System.Text.Json.JsonDocument.Parse(MOD_DaldaDextoJSON.ExportDaldaDextoJSON.GenerateDeepFoundationJSON(ds, 0, Project3D, False, False))
            Dim config = doc.RootElement.GetProperty("pile_configuration")
            Assert.Equal(2, config.GetProperty("length_free").GetDouble())
            Assert.Equal(30, config.GetProperty("length_fixed").GetDouble())
        End Using
    End Sub

    <Fact>
    Public Sub CptTableWithASingleRowHeaderPutsTheUnitsBesideTheNamesAboveEverySample()
        HelixPileTests.NewProject()
        Dim info = Project3D.DesignSections(0).ProjectInfo
        Dim log As New MOD_ImportCPT.CPTlog(0) With {.Samples = {New MOD_ImportCPT.CPTlogPoint With {.EndDepth = 2}}}
        Dim s(,) As String = Nothing
        log.CreateCPTGeneralTable(s, True, True, info)
        Assert.Equal("Depth (" & info.UnitL & ")", s(0, 0))
        Assert.Equal("2", s(0, 1))
    End Sub

    <Fact>
    Public Sub QuickSummariesLeaveOutSectionsThatAreNotCalculated()
        Calculated(2)
        Project3D.DesignSections(0).IsCalculated = False
        Assert.Null(Reports.createReportQuickSummary(0, True, True))
        Dim rtf = HelixPileTests.TempFile(".rtf")
        Try
            Reports.createReportQuickSummaryAllDS().ExportToRtf(rtf)
            Dim text = File.ReadAllText(rtf)
            Assert.DoesNotContain("design section: " & Project3D.DesignSections(0).Name, text)
            Assert.Contains("design section: " & Project3D.DesignSections(1).Name, text)
            Project3D.DesignSections(1).IsCalculated = False
            Assert.Null(Reports.createReportQuickSummaryAllDS())
        Finally
            File.Delete(rtf)
        End Try
    End Sub

    <Fact>
    Public Sub AllSectionsTemplateReportHoldsTheFirstSectionsResultsToo()
        ' Template report of all design sections: the first calculated section's own results come
        ' with the project-wide part, the later sections' after it.
        Calculated(2)
        Dim rtf = HelixPileTests.TempFile(".rtf")
        Try
            Reports.createReportFromTemplateAllDS(FRM_Reports.defaultTemplate, True).ExportToRtf(rtf)
            Dim text = File.ReadAllText(rtf)
            For Each ds In Project3D.DesignSections
                Assert.Contains("Detailed calculations for design section " & ds.Name, text)
            Next
        Finally
            File.Delete(rtf)
        End Try
    End Sub

    <Fact>
    Public Sub AllSectionsTemplateReportStartsAtTheFirstCalculatedSection()
        ' The first section not calculated: the report is built from the second, holding it once.
        Calculated(2)
        Project3D.DesignSections(0).IsCalculated = False
        Dim rtf = HelixPileTests.TempFile(".rtf")
        Try
            Reports.createReportFromTemplateAllDS(FRM_Reports.defaultTemplate, True).ExportToRtf(rtf)
            Dim heading = "Detailed calculations for design section " & Project3D.DesignSections(1).Name
            Assert.Equal(1, Regex.Matches(File.ReadAllText(rtf), Regex.Escape(heading)).Count)
        Finally
            File.Delete(rtf)
        End Try
    End Sub
End Class
