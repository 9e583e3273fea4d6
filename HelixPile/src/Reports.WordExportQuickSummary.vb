' Builds pile-design reports with DevExpress XtraReports and, for the Word export, joins them into
' one Word document. exportToWordSelDS writes several numbered RTF files to the temporary folder:
' the cover page first, then the template's general sections, then a heading and that section's
' template items for each calculated design section included in the report. Word, driven
' late-bound, then inserts those files in number order, adds a page-number header, fits the tables
' and saves. The quick-summary functions build one section's summary or chain the pages of every
' calculated section into one report, returning Nothing on failure. insertReport places a report
' as a subreport in another report's detail band, and the thin wrappers create
' FRM_Reports.defaultTemplate when it is missing before delegating.
' ReportContent.enableVariableReplacement and defaultDesignSectionIndex are shared state that is
' set before each sub-report is built.
Imports HelixPile.MOD_Reports
Imports DevExpress.XtraReports.UI
Imports System.Drawing.Printing
Imports HelixPile.MOD_DesignSection
Imports HelixPile.Reports.SubReport

Partial Module Reports

    ''' <summary>
    ''' Returns True after Word saves fileName and quits. A failure outside the per-file and header
    ''' blocks shows the exception and returns False. The numbered RTF files carry the output of the
    ''' report builders to Word. Numbering starts at 0 for the cover page and rises by one for each
    ''' exported report. RTFcounter ends as the highest number written, and the Word loop uses it as
    ''' its inclusive upper bound.
    ''' </summary>
    Function exportToWordSelDS(ByRef templ As ReportTemplate, ByRef fileName As String, ByRef OptionIncludeWallElementsB As Boolean) As Boolean
        Try
            Dim tmpFileName As String
            Dim RTFcounter As Integer
            Dim reportLocal As DevExpress.XtraReports.UI.XtraReport
            Dim cnt, dsIndex As Integer
            Dim dsCount As Integer
            Dim word As Object

            Try
                ' The logo search runs in steps, each in its own Try, so a missing or unreadable
                ' image only skips that step. The first step looks in the temporary folder under
                ' My Documents and, when the file exists, disposes and replaces any logoImage
                ' already loaded.
                Dim logoFileName As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments).ToString & "\"
                logoFileName = logoFileName & TemporaryFilesDirectory & "Default\logoDefault.jpg"
                If My.Computer.FileSystem.FileExists(logoFileName) Then
                    Dim loadedLogo As Image = Image.FromFile(logoFileName)
                    If logoImage IsNot Nothing Then logoImage.Dispose()
                    logoImage = loadedLogo
                End If
            Catch ex As Exception

            End Try

            ' These Icons folders are tried only when nothing has been loaded so far: first the
            ' one above the startup path, then the one beside it. If both fail, logoImage stays
            ' Nothing.
            Try
                If logoImage Is Nothing Then
                    logoImage = Bitmap.FromFile(Application.StartupPath & "\..\Icons\logo.JPG")
                End If
            Catch ex As Exception
                Try
                    If logoImage Is Nothing Then
                        logoImage = Bitmap.FromFile(Application.StartupPath & "\Icons\logo.JPG")
                    End If
                Catch ex_01 As Exception
                    logoImage = Nothing
                End Try
            End Try

            ' This step has no condition: whenever this file loads, it disposes and replaces
            ' whatever logo the earlier steps found, so it decides the final logo.
            Try
                Dim defaultLogo As Image = Bitmap.FromFile(ParentDirectory & "Report\Images\logoDefault.JPG")
                If logoImage IsNot Nothing Then logoImage.Dispose()
                logoImage = defaultLogo
            Catch ex_04 As Exception
            End Try

            ' This is the temporary base name in the My Documents temporary folder. Each report
            ' file name is made by replacing ".doc" with the file's number plus ".rtf". For
            ' example, fileName "C:\Out\Job.doc" gives Job0.rtf for the cover page, Job1.rtf for
            ' the next report, and so on.
            tmpFileName = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments).ToString & "\" & TemporaryFilesDirectory & IO.Path.GetFileName(fileName)
            RTFcounter = 0

            ' The cover page is built with variable replacement on and is always file 0.
            ' SingleFile mode makes each report one continuous RTF file.
            ReportContent.enableVariableReplacement = True
            reportLocal = coverPage(-1)
            reportLocal.ExportOptions.Rtf.ExportMode = DevExpress.XtraPrinting.RtfExportMode.SingleFile
            reportLocal.ExportToRtf(tmpFileName.Replace(".doc", RTFcounter & ".rtf"))
            ' Clearing reportLocal after every export lets the Select below leave it Nothing for
            ' codes it does not handle, so those codes write no file and use up no number.
            reportLocal = Nothing

            ' dsCount is the number of template items. Both passes index them from 0 to dsCount -
            ' 1 through getSection, whose numeric code is matched against the Select cases.
            dsCount = templ.sections.count

            ' This list holds the numbers of files that must be followed by a page break in Word.
            ' Its first entry, 0, puts a break after the cover page.
            Dim ReportPageBreaks As New ArrayList
            ReportPageBreaks.Add(0)
            ' In this first pass, only the section-independent codes 60–65, 8, 14 and 71 produce
            ' files, with variable replacement off. Codes 59 and 66–70 are listed but assign
            ' nothing, so they write no file here; code 66 is handled per section below.
            For cnt = 0 To dsCount - 1
                ReportContent.enableVariableReplacement = False

                Select Case templ.sections.getSection(cnt)
                    Case 60
                        reportLocal = basicsAndUnits()
                    Case 61
                        reportLocal = scope()
                    Case 62
                        reportLocal = references()
                    Case 63
                        reportLocal = SubReport.codes()
                    Case 64
                        reportLocal = generalAssumptions()
                    Case 65
                        reportLocal = designParameters()
                    Case 8
                        reportLocal = structuralMaterials()
                    Case 14
                        reportLocal = tiebacks()
                    Case 71
                        reportLocal = Helicals()

                    Case 59
                        ' continue 
                    Case 66
                        ' continue
                    Case 67
                        ' continue
                    Case 68
                        ' continue 
                    Case 69
                        ' continue 
                    Case 70
                        ' continue

                End Select

                If Not reportLocal Is Nothing Then
                    RTFcounter = RTFcounter + 1
                    reportLocal.ExportOptions.Rtf.ExportMode = DevExpress.XtraPrinting.RtfExportMode.SingleFile
                    reportLocal.ExportToRtf(tmpFileName.Replace(".doc", RTFcounter & ".rtf"))
                    reportLocal = Nothing

                End If
            Next

            ' In the second pass, a design section is skipped unless it is both calculated and
            ' marked for the report. For an included section, variable replacement is switched on
            ' and the default section index is set, so the heading resolves that section's values.
            For dsIndex = 0 To DesignSections().GetUpperBound(0)
                Dim dS As MOD_DesignSection.DesignSection = DesignSections(dsIndex)
                If dS.IsCalculated = False Or dS.IncludeInReport = False Then Continue For
                ReportContent.enableVariableReplacement = True
                ReportContent.defaultDesignSectionIndex = dsIndex

                ' The heading's number goes into ReportPageBreaks, so in Word a page break follows
                ' each section heading. For example, with the cover page as 0 and two general
                ' files as 1 and 2, the first section heading becomes file 3 and is added as a
                ' break.
                RTFcounter = RTFcounter + 1
                ReportPageBreaks.Add(RTFcounter)
                reportLocal = dsHeading(dsIndex)
                reportLocal.ExportOptions.Rtf.ExportMode = DevExpress.XtraPrinting.RtfExportMode.SingleFile
                reportLocal.ExportToRtf(tmpFileName.Replace(".doc", RTFcounter & ".rtf"))
                reportLocal = Nothing

                ' The whole template is walked again for this section, and the codes handled here
                ' receive dsIndex. Codes 8, 14 and 71 appear in both passes, so when the template
                ' lists them they are exported once in the general part and again under every
                ' included section.
                For cnt = 0 To dsCount - 1
                    ReportContent.enableVariableReplacement = False

                    Select Case templ.sections.getSection(cnt)
                        Case 58
                            reportLocal = index(templ)

                        Case 66
                            reportLocal = seismic(dsIndex)

                        Case 33
                            reportLocal = lineLoads(dsIndex)

                        Case 34
                            reportLocal = surcharges(dsIndex)

                        Case 27
                            reportLocal = supportProperties(dsIndex)

                        Case 37
                            ' Reactions (37), stress checks (38) and capacities (39) are produced
                            ' only when the section has a PileSupports collection. Otherwise
                            ' reportLocal stays Nothing and no file is written.
                            If dS.PileSupports IsNot Nothing Then
                                reportLocal = reactions(dsIndex) ' 37
                            End If

                        Case 38
                            ' stress checks and settlement analysis results
                            If dS.PileSupports IsNot Nothing Then
                                reportLocal = stressChecks(dsIndex) ' 38
                            End If

                        Case 39
                            If dS.PileSupports IsNot Nothing Then
                                reportLocal = capacities(dsIndex) ' 39
                            End If
                        Case 5
                            reportLocal = designCodes(dsIndex)
                        Case 6
                            reportLocal = soilLayersForHelicals()

                        Case 7
                            reportLocal = SubReport.soilTypes(dsIndex)

                        Case 25
                            reportLocal = stageSketches(dsIndex)
                        Case 77
                            Dim n As Integer = 0
                            reportLocal = stageSketchesFailureModes(dsIndex, n)
                        Case 86
                            Dim n As Integer = 0
                            reportLocal = stageSketchesLateralAnalysisResultsFull(dsIndex, n)
                        Case 83
                            reportLocal = stagePlateResults(dsIndex)
                        Case 79
                            reportLocal = stageSketchesWithDepthAnalysis(dsIndex)
                        Case 80
                            reportLocal = stageSketchesWithSettlementAnalysis(dsIndex)

                        ' Codes 81–88 pass either the DesignSection object or its first pile
                        ' support (index 0), together with dsIndex. Codes 87 and 88 build the same
                        ' lateral stress-points report.
                        Case 81
                            reportLocal = InsertPYresponse(DesignSections(dsIndex))

                        Case 82
                            reportLocal = InstallationTorqueTable(DesignSections(dsIndex).PileSupports(0), dsIndex)

                        Case 84
                            reportLocal = StressPointsAlongPile(DesignSections(dsIndex).PileSupports(0), dsIndex)

                        Case 87
                            reportLocal = StressPointsAlongPileLateral(DesignSections(dsIndex).PileSupports(0), dsIndex)

                        Case 88
                            reportLocal = StressPointsAlongPileLateral(DesignSections(dsIndex).PileSupports(0), dsIndex)

                        Case 85
                            reportLocal = InsertPileStageEquationsCritical(DesignSections(dsIndex))

                        Case 26
                            reportLocal = stageAssumptions(dsIndex)
                        Case 78
                            reportLocal = LoadGroupData(DesignSections(dsIndex), dsIndex, 0)

                        ' Code 28 embeds this section's quick summary with sketch and diagrams,
                        ' using the same builder as createReportQuickSummary.
                        Case 28
                            reportLocal = quickSummary(dsIndex, True, True)
                        Case 8
                            reportLocal = structuralMaterials()

                        Case 97
                            reportLocal = PileGroupPileCapInput(dsIndex)

                        Case 90
                            reportLocal = PileGroupStageSummaryResults(dsIndex)
                        Case 91
                            reportLocal = PileGroupLateralPileResultGraphs(dsIndex)

                        Case 94
                            reportLocal = PileGroupPileCapLateralContours(dsIndex)
                        Case 95
                            reportLocal = PileGroupPileCapDZcontours(dsIndex)


                        Case 93
                            reportLocal = PileGroupPileCapShearContours(dsIndex)
                        Case 92
                            reportLocal = PileGroupPileCapMomentContours(dsIndex)

                        Case 14
                            reportLocal = tiebacks()
                        Case 71
                            reportLocal = Helicals()
                        Case 96
                            reportLocal = PileGroupPileIndividualStageSummary(DesignSections(dsIndex))
                        Case 98
                            reportLocal = PileCapSlabStripsSummaryResults(dsIndex, True)
                        Case 99
                            reportLocal = PileCapPunchingChecks(dsIndex, True)

                    End Select


                    ' This export step matches the general pass. The number rises only when a
                    ' report was actually built, so the file numbers have no gaps.
                    If Not reportLocal Is Nothing Then
                        RTFcounter = RTFcounter + 1
                        reportLocal.ExportOptions.Rtf.ExportMode = DevExpress.XtraPrinting.RtfExportMode.SingleFile
                        reportLocal.ExportToRtf(tmpFileName.Replace(".doc", RTFcounter & ".rtf"))
                        reportLocal = Nothing
                    End If
                Next
            Next


            ' cycle all rtf files and add them one by one to the template file
            ' Word is bound late through its ProgID. If Word is not registered, CreateObject
            ' throws, and the function returns False after the loop has already written the temp
            ' files.
            word = CreateObject("Word.Application")

            Dim documents As Object
            Dim document As Object


            ' Each Word call goes through Type.InvokeMember on the COM wrapper, which dispatches
            ' by member name to the target argument. A new blank document is added to receive the
            ' files.
            documents = word.GetType.InvokeMember("Documents", Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.GetProperty, Nothing, word, Nothing)
            document = documents.GetType.InvokeMember("Add", Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.GetProperty, Nothing, documents, Nothing)

            ' Files 0 to RTFcounter are inserted in number order. Each one goes in at the range of
            ' the document's current last paragraph, so every file is appended after the previous
            ' one.
            For cnt = 0 To RTFcounter
                Try
                    Dim InsertPosition As Object = document.GetType.InvokeMember("Range", Reflection.BindingFlags.InvokeMethod, Nothing, document, Nothing)

                    Dim paragraphs = InsertPosition.GetType.InvokeMember("Paragraphs", Reflection.BindingFlags.GetProperty, Nothing, InsertPosition, Nothing)
                    Dim Last_para = paragraphs.GetType.InvokeMember("Last", Reflection.BindingFlags.GetProperty, Nothing, paragraphs, Nothing)
                    Dim lastRange = Last_para.GetType.InvokeMember("Range", Reflection.BindingFlags.GetProperty, Nothing, Last_para, Nothing)
                    lastRange.GetType.InvokeMember("InsertFile", Reflection.BindingFlags.InvokeMethod, Nothing, lastRange, New Object() {tmpFileName.Replace(".doc", cnt & ".rtf")})

                    ' For files listed in ReportPageBreaks, a new paragraph is added and the last
                    ' paragraph is fetched again before InsertBreak. InsertBreak with no arguments
                    ' inserts a page break in Word, so the next file starts on a new page.
                    If ReportPageBreaks.Contains(cnt) Then
                        InsertPosition = document.GetType.InvokeMember("Range", Reflection.BindingFlags.InvokeMethod, Nothing, document, Nothing)
                        paragraphs = InsertPosition.GetType.InvokeMember("Paragraphs", Reflection.BindingFlags.GetProperty, Nothing, InsertPosition, Nothing)
                        paragraphs.GetType.InvokeMember("Add", Reflection.BindingFlags.InvokeMethod, Nothing, paragraphs, Nothing)
                        InsertPosition = document.GetType.InvokeMember("Range", Reflection.BindingFlags.InvokeMethod, Nothing, document, Nothing)
                        paragraphs = InsertPosition.GetType.InvokeMember("Paragraphs", Reflection.BindingFlags.GetProperty, Nothing, InsertPosition, Nothing)
                        Last_para = paragraphs.GetType.InvokeMember("Last", Reflection.BindingFlags.GetProperty, Nothing, paragraphs, Nothing)
                        lastRange = Last_para.GetType.InvokeMember("Range", Reflection.BindingFlags.GetProperty, Nothing, Last_para, Nothing)
                        lastRange.GetType.InvokeMember("InsertBreak", Reflection.BindingFlags.InvokeMethod, Nothing, lastRange, Nothing)
                    End If

                    ' The temporary file is deleted only after a successful insert. If any step
                    ' fails, the exception is shown, that file stays on disk, and the loop moves
                    ' on to the next number.
                    IO.File.Delete(tmpFileName.Replace(".doc", cnt & ".rtf"))
                Catch ex As Exception
                    MessageBox.Show(ex.ToString)
                End Try
            Next


            ' Insert PAGE page_1
            Try
                ' This block writes a right-aligned "page / total" line into the current page
                ' header, for example "3 / 12". It switches the pane's view to the header, adds a
                ' PAGE field, types " / " and adds a NUMPAGES field. A failure here is shown, but
                ' the document is still saved.
                Dim wdFieldNumPages As Object = Microsoft.Office.Interop.Word.WdFieldType.wdFieldNumPages
                Dim wdFieldPage As Object = Microsoft.Office.Interop.Word.WdFieldType.wdFieldPage
                Dim param1(0) As Object
                Dim param2(1) As Object
                Dim Active_Window = word.GetType.InvokeMember("ActiveWindow", Reflection.BindingFlags.GetProperty, Nothing, word, Nothing)
                Dim Active_Pane = Active_Window.GetType.InvokeMember("ActivePane", Reflection.BindingFlags.GetProperty, Nothing, Active_Window, Nothing)
                Dim view = Active_Pane.GetType.InvokeMember("View", Reflection.BindingFlags.GetProperty, Nothing, Active_Pane, Nothing)
                param1(0) = Microsoft.Office.Interop.Word.WdSeekView.wdSeekCurrentPageHeader
                view.GetType.InvokeMember("SeekView", Reflection.BindingFlags.SetProperty, Nothing, view, param1)
                Dim selection = Active_Pane.GetType.InvokeMember("Selection", Reflection.BindingFlags.GetProperty, Nothing, Active_Pane, Nothing)
                ' The Paragraphs property is read from the selection, which is passed as the
                ' target. The Alignment set on these paragraphs right-aligns the header line.
                Dim selparagraphs = Active_Pane.GetType.InvokeMember("Paragraphs", Reflection.BindingFlags.GetProperty, Nothing, selection, Nothing)
                param1(0) = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphRight
                selparagraphs.GetType.InvokeMember("Alignment", Reflection.BindingFlags.SetProperty, Nothing, selparagraphs, param1)
                Dim Global_Selection = Active_Window.GetType.InvokeMember("Selection", Reflection.BindingFlags.GetProperty, Nothing, Active_Window, Nothing)
                Dim Global_Selection_Range = Global_Selection.GetType.InvokeMember("Range", Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.GetProperty, Nothing, Global_Selection, Nothing)
                Dim Global_Selection_Fields = Global_Selection.GetType.InvokeMember("Fields", Reflection.BindingFlags.GetProperty, Nothing, Global_Selection, Nothing)

                param2(0) = Global_Selection_Range
                param2(1) = wdFieldPage
                Global_Selection_Fields.GetType.InvokeMember("Add", Reflection.BindingFlags.InvokeMethod, Nothing, Global_Selection_Fields, param2)

                ' The selection is fetched again after each insertion, so the next text or field
                ' lands after what was just added.
                Global_Selection = Active_Window.GetType.InvokeMember("Selection", Reflection.BindingFlags.GetProperty, Nothing, Active_Window, Nothing)
                param1(0) = " / "
                Global_Selection.GetType.InvokeMember("TypeText", Reflection.BindingFlags.InvokeMethod, Nothing, Global_Selection, param1)

                Global_Selection = Active_Window.GetType.InvokeMember("Selection", Reflection.BindingFlags.GetProperty, Nothing, Active_Window, Nothing)
                Global_Selection_Range = Global_Selection.GetType.InvokeMember("Range", Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.GetProperty, Nothing, Global_Selection, Nothing)
                Global_Selection_Fields = Global_Selection.GetType.InvokeMember("Fields", Reflection.BindingFlags.GetProperty, Nothing, Global_Selection, Nothing)

                param2(0) = Global_Selection_Range
                param2(1) = wdFieldNumPages
                Global_Selection_Fields.GetType.InvokeMember("Add", Reflection.BindingFlags.InvokeMethod, Nothing, Global_Selection_Fields, param2)
            Catch ex As Exception
                MessageBox.Show(ex.ToString)
            End Try
            ' Word collections are 1-based, so the loop runs from 1 to Count. Every table is set
            ' to fit the window width, with 2-point left and right cell padding and rows of
            ' automatic height, so tables imported from RTF adjust to the page.
            Dim tables = document.GetType.InvokeMember("Tables", Reflection.BindingFlags.GetProperty, Nothing, document, Nothing)

            For tbl As Integer = 1 To tables.GetType.InvokeMember("Count", Reflection.BindingFlags.GetProperty, Nothing, tables, Nothing)
                Dim tableItem = tables.GetType.InvokeMember("Item", Reflection.BindingFlags.InvokeMethod, Nothing, tables, {tbl})
                tableItem.GetType.InvokeMember("AutoFitBehavior", Reflection.BindingFlags.InvokeMethod, Nothing, tableItem, {Microsoft.Office.Interop.Word.WdAutoFitBehavior.wdAutoFitWindow})
                tableItem.GetType.InvokeMember("AllowAutoFit", Reflection.BindingFlags.SetProperty, Nothing, tableItem, {True})
                tableItem.GetType.InvokeMember("LeftPadding", Reflection.BindingFlags.SetProperty, Nothing, tableItem, {2})
                tableItem.GetType.InvokeMember("RightPadding", Reflection.BindingFlags.SetProperty, Nothing, tableItem, {2})

                Dim rowsItem = tableItem.GetType.InvokeMember("Rows", Reflection.BindingFlags.GetProperty, Nothing, tableItem, Nothing)
                rowsItem.GetType.InvokeMember("HeightRule", Reflection.BindingFlags.SetProperty, Nothing, rowsItem, {Microsoft.Office.Interop.Word.WdRowHeightRule.wdRowHeightAuto})
            Next

            ' This saves to the caller's fileName and closes Word. It is reached even when some
            ' individual files failed to insert.
            document.GetType.InvokeMember("SaveAs", Reflection.BindingFlags.InvokeMethod, Nothing, document, {fileName})
            word.GetType.InvokeMember("Quit", Reflection.BindingFlags.InvokeMethod, Nothing, word, Nothing)

            exportToWordSelDS = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            exportToWordSelDS = False
        End Try
    End Function


    ''' <summary>
    ''' Creates FRM_Reports.defaultTemplate if it is missing, then builds the combined quick summary
    ''' of all calculated sections.
    ''' </summary>
    Function createQuickSummaryAllDSReport(ByRef rep As PrintReport) As DevExpress.XtraReports.UI.XtraReport
        If FRM_Reports.defaultTemplate Is Nothing Then FRM_Reports.defaultTemplate = New ReportTemplate
        createQuickSummaryAllDSReport = createReportQuickSummaryAllDS()
        Exit Function
    End Function

    ''' <summary>
    ''' The quick summaries of the calculated design sections, one after the other in
    ''' DesignSections order. Nothing when no section is calculated or the build fails.
    ''' </summary>
    Function createReportQuickSummaryAllDS() As DevExpress.XtraReports.UI.XtraReport
        Try
            Dim output As DevExpress.XtraReports.UI.XtraReport = Nothing
            ' Sections that are not calculated get Nothing from createReportQuickSummary and are
            ' skipped. For example, if section 0 is not calculated but sections 1 and 2 are,
            ' section 1's report becomes the output and section 2's pages are appended to it.
            For dsIndex As Integer = 0 To DesignSections.GetUpperBound(0)
                Dim rep = createReportQuickSummary(dsIndex, True, True)
                If rep Is Nothing Then Continue For
                ' Pages exist only after CreateDocument; the later sections' pages follow the first's.
                rep.CreateDocument()
                If output Is Nothing Then
                    output = rep
                Else
                    output.Pages.AddRange(rep.Pages)
                End If
            Next
            Return output
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates the default template if it is missing, then builds the quick summary of one section.
    ''' Diagrams are always on, and the sketch follows withSketch.
    ''' </summary>
    Function createQuickSummaryReport(ByVal dsIndex As Integer, ByRef rep As PrintReport, withSketch As Boolean) As DevExpress.XtraReports.UI.XtraReport
        If FRM_Reports.defaultTemplate Is Nothing Then FRM_Reports.defaultTemplate = New ReportTemplate
        createQuickSummaryReport = createReportQuickSummary(dsIndex, withSketch, True)
        Exit Function

    End Function

    ''' <summary>
    ''' The quick summary of one calculated design section (its sketch, piles, loads and
    ''' capacities). Nothing for a section that is not calculated or when the build fails.
    ''' </summary>
    Function createReportQuickSummary(ByVal dsIndex As Integer, ByVal withSketch As Boolean, ByVal withDiagrams As Boolean) As DevExpress.XtraReports.UI.XtraReport
        Try
            ' An index outside DesignSections also throws here, and the Catch turns it into
            ' Nothing.
            If Not DesignSections(dsIndex).IsCalculated Then Return Nothing
            Dim rep = SubReport.quickSummary(dsIndex, withSketch, withDiagrams)
            ' SingleFile mode is set so that callers who export the report to RTF get one
            ' continuous file.
            rep.ExportOptions.Rtf.ExportMode = DevExpress.XtraPrinting.RtfExportMode.SingleFile
            Return rep
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates the default template if it is missing, then builds the full report from it across
    ''' all design sections, passing the wall-elements option through.
    ''' </summary>
    Function createAllSectionsReport(ByRef rep As PrintReport, ByVal OptionIncludeWallElementsB As Boolean) As DevExpress.XtraReports.UI.XtraReport
        If FRM_Reports.defaultTemplate Is Nothing Then FRM_Reports.defaultTemplate = New ReportTemplate
        createAllSectionsReport = createReportFromTemplateAllDS(FRM_Reports.defaultTemplate, OptionIncludeWallElementsB)

    End Function

    ''' <summary>
    ''' Places subReport as an XRSubreport in the report's detail band at vertical offset y,
    ''' creating the band if there is none, and returns True when it completes. The band grows to at
    ''' least y + 8, and the optional page breaks sit just above and below the subreport. For y =
    ''' 100, the band is at least 108 high, the break before is at 102, the subreport at 104 and the
    ''' break after at 106. These Top values set whether each break falls before or after the
    ''' subreport.
    ''' </summary>
    Function insertReport(ByRef report As DevExpress.XtraReports.UI.XtraReport, ByRef subReport As DevExpress.XtraReports.UI.XtraReport, y As Integer, pageBreakBefore As Boolean, pageBreakAfter As Boolean) As Boolean
        Dim detail As DetailBand = CType(report.Bands.GetBandByType(GetType(DetailBand)), DetailBand)
        If detail Is Nothing Then
            detail = New DetailBand()
            report.Bands.Add(detail)
        End If
        If detail.Height < y + 8 Then
            detail.Height = y + 8
        End If
        Dim SubreportActivitySummary As XRSubreport = New XRSubreport()
        SubreportActivitySummary.ReportSource = subReport
        SubreportActivitySummary.Top = y + 4
        detail.Controls.Add(SubreportActivitySummary)
        If pageBreakBefore = True Then
            Dim PageBreak1 As DevExpress.XtraReports.UI.XRPageBreak = New DevExpress.XtraReports.UI.XRPageBreak
            PageBreak1.Top = y + 2
            detail.Controls.Add(PageBreak1)
        End If

        If pageBreakAfter = True Then
            Dim PageBreak1 As DevExpress.XtraReports.UI.XRPageBreak = New DevExpress.XtraReports.UI.XRPageBreak
            PageBreak1.Top = y + 6
            detail.Controls.Add(PageBreak1)
        End If
        insertReport = True

    End Function

    ''' <summary>
    ''' Loads a ReportTemplate from templ and passes it to the overload that takes a ReportTemplate.
    ''' Any exception while loading or building returns Nothing.
    ''' </summary>
    Function createReportFromTemplate(ByRef templ As String, ByVal dsIndex As Integer, ByVal OptionIncludeGlobal As Boolean, ByVal OptionIncludeLocal As Boolean, ByVal OptionIncludeWallElementsB As Boolean) As DevExpress.XtraReports.UI.XtraReport
        Try
            Dim t As New ReportTemplate
            t.load(templ)
            createReportFromTemplate = createReportFromTemplate(t, dsIndex, OptionIncludeGlobal, OptionIncludeLocal, OptionIncludeWallElementsB)
        Catch ex As Exception
            createReportFromTemplate = Nothing
        End Try
    End Function

End Module
