' Builds DevExpress XtraReport documents from a ReportTemplate by walking its list of numeric
' section ids and inserting one generated subreport for each id it recognises.
' createReportFromTemplate is the core: for one calculated design section it can emit the
' project-wide sections, the section-specific ones, or both, advancing a running top offset by 32
' for each subreport. createReportFromTemplateSelDS and createReportFromTemplateAllDS start from a
' cover page or a first report, render each per-section report with CreateDocument and append its
' finished pages, so sections appear in DesignSections order. These builders read and write shared
' module state: DesignSections, logoImage and the ReportContent flags. The SubReport class at the
' end holds the layout constants, fonts and colours that the subreports draw with.
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports System.Drawing


Partial Module Reports


    ' logo

    Public Function createReportFromTemplate(ByRef templ As ReportTemplate, ByVal dsIndex As Integer, ByVal OptionIncludeGlobal As Boolean, ByVal OptionIncludeLocal As Boolean, ByVal OptionIncludeWallElementsB As Boolean) As XtraReport

        ' Builds the report for DesignSections(dsIndex). It returns Nothing when that section is
        ' uncalculated or when any step throws, because the outer Catch swallows the exception and
        ' falls through to the final Return Nothing. OptionIncludeGlobal adds the project-wide
        ' sections and OptionIncludeLocal adds the heading and the section-specific results. The
        ' wrappers below call it with global only, local only, or both. The order of ids in the
        ' template decides the order of the subreports.
        Try
            ' only if section is calculated
            Dim ds As DesignSection = DesignSections(dsIndex)
            ' An index outside the DesignSections array throws here and ends as Nothing through
            ' the outer Catch. An uncalculated section returns Nothing before logoImage or
            ' ReportContent is touched.
            If Not ds.IsCalculated Then Return Nothing

            ' load logo
            Try
                ' The preferred logo is a file under the user's Personal folder, reached through
                ' TemporaryFilesDirectory and Default\logoDefault.jpg. The inner Try keeps a bad
                ' path or an unreadable image from aborting the whole report.
                Dim logoFilepath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal).ToString + "\"
                logoFilepath = logoFilepath + TemporaryFilesDirectory + "Default\logoDefault.jpg"
                If My.Computer.FileSystem.FileExists(logoFilepath) Then
                    ' logoImage is shared module state, so a successful load replaces whatever
                    ' image an earlier call left there. If the file is missing, the previous image
                    ' stays.
                    logoImage = Drawing.Bitmap.FromFile(logoFilepath)
                End If
            Catch ex As Exception

            End Try

            ' The bundled logo is tried only when no image is loaded yet. The first attempt looks
            ' one folder above the startup path and the second looks beside it. If both loads
            ' throw, logoImage stays Nothing.
            If logoImage Is Nothing Then
                Try
                    logoImage = Bitmap.FromFile(Application.StartupPath & "\..\Icons\logo.JPG")
                Catch ex As Exception
                    Try
                        logoImage = Bitmap.FromFile(Application.StartupPath & "\Icons\logo.JPG")
                    Catch ex2 As Exception
                        logoImage = Nothing
                    End Try
                End Try
            End If

            ' enable variable replacement and set design section 
            ReportContent.enableVariableReplacement = True
            ' Records in the shared ReportContent which design section this build refers to.
            ' Replacement is switched on here but is switched off again before any section is
            ' generated.
            ReportContent.defaultDesignSectionIndex = dsIndex

            ' create output report
            Dim output As XtraReport
            ' The report's bands are cleared, so it starts with none. Because output is only
            ' handed to insertReport and this method, any report header found later came from one
            ' of them.
            output = New XtraReport()
            output.Bands.Clear()
            Dim pageHeader As PageHeaderBand
            pageHeader = New PageHeaderBand
            ' Starts at zero height. Its only control is the page counter, which is added after
            ' the global pass.
            pageHeader.Height = 0
            ' This is the running vertical offset handed to insertReport. It rises by 32 after
            ' every inserted subreport, so the first section goes in at 0, the second at 32 and
            ' the third at 64.
            Dim currentTop As Integer = 0


            ' add each section to the report
            Dim count As Integer = templ.sections.count
            ' Replacement stays off while sections are generated. It is also reset at the top of
            ' every loop pass, so each section starts from the off state whatever the previous
            ' builder did.
            ReportContent.enableVariableReplacement = False
            Dim detail As New DetailBand
            detail.Height = 0
            ' A zero-height detail band is added up front, so the report has a detail band even
            ' when neither option inserts any section.
            output.Bands.Add(detail)

            ' This is the global pass, where only ids naming project-wide content produce output.
            ' The coverpage and seismic-legend ids 59 and 66 to 70 have empty branches, and any id
            ' not listed is ignored as well.
            If OptionIncludeGlobal Then
                For i As Integer = 0 To count - 1

                    ReportContent.enableVariableReplacement = False

                    ' The same number can mean different things in the two passes. Here 71 yields
                    ' the helicals table, but the local pass ignores it. Ids 59 and 66 are ignored
                    ' here, but locally they give the extended summary and the seismic report.
                    Select Case templ.sections.getSection(i)
                        Case 59             'coverpage
                        Case 66             'seismic legend
                        Case 67             'seismic legend
                        Case 68             'seismic legend
                        Case 69             'seismic legend
                        Case 70             'seismic legend

                        Case 60             'basics & units
                            ' Every branch follows one pattern: build the subreport, insert it at
                            ' currentTop, then add 32 so the next one is placed lower.
                            Dim rep = SubReport.basicsAndUnits()
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32


                        Case 61             'scope
                            Dim rep = SubReport.scope()
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32


                        Case 62             'references
                            Dim rep = SubReport.references()
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32


                        Case 63             'codes
                            Dim rep = SubReport.codes()
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32


                        Case 64             'general assumptions
                            Dim rep = SubReport.generalAssumptions()
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32


                        Case 65             'assumptions for design
                            Dim rep = SubReport.designParameters()
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 8              'structural materials
                            ' Structural materials, tiebacks and helicals are project-wide, so
                            ' their builders take no section index.
                            Dim rep = SubReport.structuralMaterials()
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32


                        Case 14             'tiebacks
                            Dim rep = SubReport.tiebacks()
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32


                        Case 71             'helicals
                            Dim rep = SubReport.Helicals()
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                    End Select


                Next
            End If

            ' add page count to the page header
            Dim xrPageInfo1 = New XRPageInfo()
            ' The page counter reuses the table-title font so that it matches the subreport
            ' titles.
            xrPageInfo1.Font = SubReport.TABLE_TITLE_FONT
            ' NumberOfTotal shows the current page number together with the total number of pages.
            xrPageInfo1.PageInfo = PageInfo.NumberOfTotal
            ' Left is 576 + 4 = 580 and the width is 64, so the counter spans 580 to 644. That is
            ' just right of the section title area, which runs from 24 to 24 + 600 = 624.
            xrPageInfo1.Left = 576 + 4
            xrPageInfo1.Top = 0
            xrPageInfo1.Width = 64
            xrPageInfo1.Height = 25
            pageHeader.Controls.Add(xrPageInfo1)


            ' The page header is added after the global pass, so it is present whether or not
            ' either option is set.
            output.Bands.Add(pageHeader)

            ' add heading for this design section
            Dim Hband As ReportHeaderBand = output.Bands.GetBandByType(GetType(ReportHeaderBand))
            ' If no report header band is on output yet, a new one 8 high is created. Either way
            ' the band grows by 24 to hold the heading subreport, so a new band ends up 8 + 24 =
            ' 32 high.
            If Hband Is Nothing Then
                Hband = New ReportHeaderBand
                Hband.Height = 8
                output.Bands.Add(Hband)
            End If
            Hband.Height += 24
            output.Bands.Add(detail)

            ' This is the local pass. The design-section heading goes into the report header band
            ' first, then one subreport follows for each recognised id, in template order.
            If OptionIncludeLocal = True Then
                Dim subreport4 As New DevExpress.XtraReports.UI.XRSubreport
                ' dsHeading is built for dsIndex, so each per-section report opens with its own
                ' heading.
                subreport4.ReportSource = SubReport.dsHeading(dsIndex)
                Hband.Controls.Add(subreport4)


                For i As Integer = 0 To count - 1
                    ReportContent.enableVariableReplacement = False


                    ' A long run of ids has empty branches and produces nothing in this pass.
                    ' These are the surface and line elements, supports, water head tables, the
                    ' global ids 60 to 65, seismic legends 67 to 70, id 71, the oversections and
                    ' coordinate systems.
                    Dim sectionId As Integer = templ.sections.getSection(i)
                    Select Case sectionId
                        Case 15             'surface elements ---------------------------------
                        Case 29             'surface support properties
                        Case 30             'surface support properties
                        Case 31             'surface support properties
                        Case 32             'surface support properties

                        Case 35             'line elements
                        Case 36             'spring supports

                        Case 40             'pile supports

                        Case 47             'water head tables
                        Case 48             'water head tables
                        Case 49             'water head tables
                        Case 50             'water head tables
                        Case 51             'water head tables
                        Case 52             'water head tables
                        Case 53             'water head tables
                        Case 54             'water head tables
                        Case 55             'water head tables
                        Case 56             'water head tables
                        Case 57             'water head tables
                        Case 60             'basics & units
                        Case 61             'scope
                        Case 62             'references
                        Case 63             'codes
                        Case 64             'general assumptions
                        Case 65             'assumptions for design

                        Case 67             'seismic legend
                        Case 68             'seismic legend
                        Case 69             'seismic legend
                        Case 70             'seismic legend
                        Case 71             'stratum

                        Case 72             'oversections
                        Case 73             'oversections
                        Case 74             'oversections
                        Case 75             'oversections
                        Case 76             'oversections
                        Case 89             'coordinate systems

                        Case 28             'section summary
                            ' Both summary builders are called with dsIndex and the two True
                            ' flags.
                            Dim rep = SubReport.quickSummary(dsIndex, True, True)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 59             'extended summary 
                            Dim rep = SubReport.ExtendedSummary(dsIndex, True, True)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 58             'index
                            ' The index is built from the template itself rather than from the
                            ' design section, so it reflects the ids selected in templ.
                            Dim rep = SubReport.index(templ)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 6              'ground stratification 
                            ' Ground stratification takes no section index, unlike the soil types
                            ' that follow it.
                            Dim rep = SubReport.soilLayersForHelicals()
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 7              'soil types
                            Dim rep = SubReport.soilTypes(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 27             'support properties
                            Dim rep = SubReport.supportProperties(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 66             'seismic legend
                            ' Only id 66 produces the seismic report in this pass; ids 67 to 70
                            ' are ignored in both passes.
                            Dim rep = SubReport.seismic(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 33             'line loads
                            Dim rep = SubReport.lineLoads(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 34             'surcharges
                            Dim rep = SubReport.surcharges(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 41             'water pressure graph
                            ' Ids 41 to 46 map to graph kinds 0 to 5 in the same order as the
                            ' SHADING_ constants in SubReport. For example, id 43 passes 2, which
                            ' is SHADING_WATER_HEAD_GRID.
                            Dim rep = SubReport.shadingGraphs(0, dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 42             'water head graph
                            Dim rep = SubReport.shadingGraphs(1, dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 43             'water head grid
                            Dim rep = SubReport.shadingGraphs(2, dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 44             'uplift graph
                            Dim rep = SubReport.shadingGraphs(3, dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 45             'total vertical stress graph 
                            Dim rep = SubReport.shadingGraphs(4, dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 46             'effective vertical stress graph
                            Dim rep = SubReport.shadingGraphs(5, dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 37             'pile reactions
                            ' Reactions, stress checks and capacities are skipped with Continue
                            ' For when the section has no PileSupports collection. An empty
                            ' collection still gets through this check.
                            If ds.PileSupports Is Nothing Then Continue For
                            Dim rep = SubReport.reactions(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 38             'stress check
                            If ds.PileSupports Is Nothing Then Continue For
                            Dim rep = SubReport.stressChecks(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 39             'capacities
                            If ds.PileSupports Is Nothing Then Continue For
                            Dim rep = SubReport.capacities(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 5              'design codes
                            Dim rep = SubReport.designCodes(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 25             'stage sketches
                            Dim rep = SubReport.stageSketches(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32


                        Case 77             'Best subreport
                            ' bestIndex is reset to 0 on each pass before it is handed to the
                            ' builder; id 86 follows the same pattern.
                            Dim bestIndex As Integer = 0
                            Dim rep = SubReport.stageSketchesFailureModes(dsIndex, bestIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 86             'Combined subreport
                            Dim bestIndex As Integer = 0
                            Dim rep = SubReport.stageSketchesLateralAnalysisResultsFull(dsIndex, bestIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 83             'Plate with setlement results
                            Dim rep = SubReport.stagePlateResults(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 79             'stage sketches with Depth result
                            Dim rep = SubReport.stageSketchesWithDepthAnalysis(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 80             'stage sketches with settlement result
                            Dim rep = SubReport.stageSketchesWithSettlementAnalysis(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 81             'Py pile response contour
                            ' This builder and several later ones receive the DesignSection
                            ' itself, read again from DesignSections(dsIndex), rather than just
                            ' the index.
                            Dim rep = SubReport.InsertPYresponse(DesignSections(dsIndex))
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 82             'installation torque table
                            ' Installation torque and the three stress-points reports pass only
                            ' PileSupports(0), so they need at least one pile support. OrElse
                            ' keeps Count from being read when the collection is missing. A
                            ' section with several pile supports reports only the first one.
                            If ds.PileSupports Is Nothing OrElse ds.PileSupports.Count = 0 Then Continue For
                            Dim rep = SubReport.InstallationTorqueTable(DesignSections(dsIndex).PileSupports(0), dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 84             'Stress points along pile
                            If ds.PileSupports Is Nothing OrElse ds.PileSupports.Count = 0 Then Continue For
                            Dim rep = SubReport.StressPointsAlongPile(DesignSections(dsIndex).PileSupports(0), dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 87             'Stress points along pile Lateral Analysis
                            If ds.PileSupports Is Nothing OrElse ds.PileSupports.Count = 0 Then Continue For
                            Dim rep = SubReport.StressPointsAlongPileLateral(DesignSections(dsIndex).PileSupports(0), dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 88             'Stress points along pile Lateral Analysis table results
                            If ds.PileSupports Is Nothing OrElse ds.PileSupports.Count = 0 Then Continue For
                            ' The lateral table variant also receives ds, alongside the first pile
                            ' support and the index.
                            Dim rep = SubReport.StressPointsAlongPileLateralTableResults(DesignSections(dsIndex).PileSupports(0), dsIndex, ds)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 85             'Pile design properties formulae
                            Dim rep = SubReport.InsertPileStageEquationsCritical(DesignSections(dsIndex))
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32


                        Case 78             'Load group data
                            ' The load group data builder is always called with a final argument
                            ' of 0.
                            Dim rep = SubReport.LoadGroupData(DesignSections(dsIndex), dsIndex, 0)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 26             'assumptions
                            Dim rep = SubReport.stageAssumptions(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 97             'Pile group pile cap input variables
                            ' Unlike ids 37 to 39 and 82 to 88, the pile group and pile cap ids 90
                            ' to 99 are inserted without any pile-support check here.
                            Dim rep = SubReport.PileGroupPileCapInput(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 90             'Pile group pile cap and pile design stage summary (individual pile based report)
                            Dim rep = SubReport.PileGroupStageSummaryResults(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 91             'Pile group, pile cap and pile Graph results
                            Dim rep = SubReport.PileGroupLateralPileResultGraphs(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 94             'Pile group deflection contour
                            Dim rep = SubReport.PileGroupPileCapLateralContours(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 95             'Pile group deflection contour
                            Dim rep = SubReport.PileGroupPileCapDZcontours(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 93             'Pile group shear contour 
                            Dim rep = SubReport.PileGroupPileCapShearContours(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 92             'Pile group moment contour 
                            Dim rep = SubReport.PileGroupPileCapMomentContours(dsIndex)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 96             'Pile group pile cap analysis summary over all stages
                            Dim rep = SubReport.PileGroupPileIndividualStageSummary(DesignSections(dsIndex))
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 98             'Pile cap slab strips summary results
                            Dim rep = SubReport.PileCapSlabStripsSummaryResults(dsIndex, True)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                        Case 99             'Pile cap punching checks
                            Dim rep = SubReport.PileCapPunchingChecks(dsIndex, True)
                            insertReport(output, rep, currentTop, False, False)
                            currentTop += 32

                    End Select

                Next

            End If

            ' The single-file RTF mode exports the whole report, page header and subreports
            ' included, as one continuous RTF document.
            output.ExportOptions.Rtf.ExportMode = RtfExportMode.SingleFile

            Return output

        Catch ex As Exception

        End Try
        ' This is reached only after the outer Catch has swallowed an exception, so callers must
        ' treat Nothing as meaning no report.
        Return Nothing

    End Function

    ''' <summary>
    ''' Builds one combined report: a cover page, the project-wide sections once, then the local
    ''' part of each calculated design section whose IncludeInReport flag is set. The global part is
    ''' built directly here rather than through createReportFromTemplate, so it does not depend on
    ''' any design section being calculated.
    ''' </summary>
    Public Function createReportFromTemplateSelDS(ByRef templ As ReportTemplate, ByVal OptionIncludeWallElementsB As Boolean) As XtraReport

        Try


            ' exit if there are no design sections 
            '==============================================
            If DesignSections is Nothing Then Return Nothing


            ' create cover and index pages 
            '==============================================
            Dim output As XtraReport
            ' coverPage is called with -1 rather than a section index. CreateDocument generates
            ' its pages, and the global and local pages are appended after them.
            output = SubReport.coverPage(-1)
            output.CreateDocument()

            Dim j As Integer


            ' create and add the project wide global report
            '=================================================
            Dim outputGlobal As XtraReport
            ' The global part gets its own report so it can be rendered separately and its pages
            ' appended after the cover.
            outputGlobal = New XtraReport()
            outputGlobal.Bands.Clear()
            Dim detail As New DetailBand
            detail.Height = 0
            outputGlobal.Bands.Add(detail)
            Dim currentTop As Integer = 0

            ' add each section to the report
            Dim count As Integer = templ.sections.count
            ReportContent.enableVariableReplacement = False

            ' This uses the same id handling as the global pass of createReportFromTemplate,
            ' including skipping 59 and 66 to 70. The two lists are separate code, so adding an id
            ' to one does not change the other.
            For i As Integer = 0 To count - 1

                ReportContent.enableVariableReplacement = False

                Select Case templ.sections.getSection(i)
                    Case 59             'coverpage
                    Case 66             'seismic legend
                    Case 67             'seismic legend
                    Case 68             'seismic legend
                    Case 69             'seismic legend
                    Case 70             'seismic legend

                    Case 60             'basics & units
                        Dim rep = SubReport.basicsAndUnits()
                        insertReport(outputGlobal, rep, currentTop, False, False)
                        currentTop += 32


                    Case 61             'scope
                        Dim rep = SubReport.scope()
                        insertReport(outputGlobal, rep, currentTop, False, False)
                        currentTop += 32


                    Case 62             'references
                        Dim rep = SubReport.references()
                        insertReport(outputGlobal, rep, currentTop, False, False)
                        currentTop += 32


                    Case 63             'codes
                        Dim rep = SubReport.codes()
                        insertReport(outputGlobal, rep, currentTop, False, False)
                        currentTop += 32


                    Case 64             'general assumptions
                        Dim rep = SubReport.generalAssumptions()
                        insertReport(outputGlobal, rep, currentTop, False, False)
                        currentTop += 32


                    Case 65             'assumptions for design
                        Dim rep = SubReport.designParameters()
                        insertReport(outputGlobal, rep, currentTop, False, False)
                        currentTop += 32

                    Case 8              'structural materials
                        Dim rep = SubReport.structuralMaterials()
                        insertReport(outputGlobal, rep, currentTop, False, False)
                        currentTop += 32


                    Case 14             'tiebacks
                        Dim rep = SubReport.tiebacks()
                        insertReport(outputGlobal, rep, currentTop, False, False)
                        currentTop += 32


                    Case 71             'helicals
                        Dim rep = SubReport.Helicals()
                        insertReport(outputGlobal, rep, currentTop, False, False)
                        currentTop += 32

                End Select


            Next
            ' The global report must be rendered before its Pages are copied onto the cover
            ' report.
            outputGlobal.CreateDocument()
            ' -------------------------------------


            ' add global report to output
            '---------------------------------------------------------------------------
            output.Pages.AddRange(outputGlobal.Pages)
            ' ------------------------------


            ' now do the report for the loadgroups (or design sections if there are no loadgroups)
            '----------------------------------------------------------------------------------------------
            For j = 0 To DesignSections.GetUpperBound(0)
                ' And evaluates both conditions. A section is included only if it is calculated
                ' and flagged for the report; createReportFromTemplate would return Nothing for an
                ' uncalculated one anyway.
                If DesignSections(j).IsCalculated _
                    And DesignSections(j).IncludeInReport = True Then

                    ' create report for this loadgroup design section
                    Dim outputLocal As XtraReport
                    ' Global is False and local is True, so only the heading and the
                    ' section-specific results are built, since the project-wide part was appended
                    ' once above.
                    outputLocal = createReportFromTemplate(templ, j, False, True, OptionIncludeWallElementsB)

                    ' add local report to output
                    If outputLocal Is Nothing Then
                        Continue For
                    Else
                        ' Each local report is rendered and its pages appended. For example, if
                        ' sections 0 and 2 qualify, the output reads cover, global, section 0,
                        ' section 2.
                        outputLocal.CreateDocument()
                        output.Pages.AddRange(outputLocal.Pages)
                    End If

                End If
            Next j
            '-----------------------------------------------------------------------------------------------------------


            output.ExportOptions.Rtf.ExportMode = RtfExportMode.SingleFile

            ' The cover-led document is returned even when no design section contributed any
            ' pages.
            Return output

        Catch ex As Exception

        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Builds a report whose first document holds the global and local parts of the first
    ''' calculated design section, then appends the local part of each later calculated section.
    ''' Unlike the SelDS variant, there is no cover page and IncludeInReport is not consulted.
    ''' </summary>
    Public Function createReportFromTemplateAllDS(ByRef templ As ReportTemplate, ByVal OptionIncludeWallElementsB As Boolean) As XtraReport

        Try

            ' exit if there are no design sections 
            '==============================================
            If DesignSections() Is Nothing Then Return Nothing


            ' find the first report
            '==============================================
            Dim j = 0
            ' The first call below builds a global-only report for section 0. It is Nothing when
            ' section 0 is uncalculated, and an empty DesignSections array makes it throw, which
            ' the outer Catch turns into Nothing.
            Dim output As XtraReport = Nothing

            ' create and add the project wide global report
            '=================================================
            output = createReportFromTemplate(templ, 0, True, False, OptionIncludeWallElementsB)


            ' now do the report for the first calculated design section
            '==============================================================
            For j = 0 To DesignSections.GetUpperBound(0)
                ' The first calculated section replaces that report with a combined global and
                ' local one, and j keeps its index after Exit For. If no section is calculated,
                ' nothing replaces it and output stays the Nothing from section 0.
                If DesignSections(j).IsCalculated Then
                    output = createReportFromTemplate(templ, j, True, True, OptionIncludeWallElementsB)
                    Exit For
                End If
            Next

            ' if no reports then exit
            '============================================
            If output Is Nothing Then Return Nothing
            '==============================================================

            output.CreateDocument()
            Dim i As Integer

            ' add global report to output
            '---------------------------------------------------------------------------
            Dim outputGlobal As XtraReport
            ' This is a second global-only report for section 0. It is Nothing when section 0 is
            ' uncalculated, in which case nothing is appended.
            outputGlobal = createReportFromTemplate(templ, 0, True, False, OptionIncludeWallElementsB)
            If outputGlobal IsNot Nothing Then output.Pages.AddRange(outputGlobal.Pages)
            ' ------------------------------


            ' now do the report for the loadgroups (or design sections if there are no loadgroups)
            '----------------------------------------------------------------------------------------------
            For i = j + 1 To DesignSections.GetUpperBound(0)
                ' The loop starts at j + 1, so the first calculated section, whose local part is
                ' already in output, is not repeated. For example, with section 0 uncalculated and
                ' sections 1 and 2 calculated, j is 1 and only section 2 is appended here.
                If DesignSections(i).IsCalculated Then

                    ' create report for this loadgroup design section
                    Dim outputLocal As XtraReport
                    ' Local only, because the global part is already present in output.
                    outputLocal = createReportFromTemplate(templ, i, False, True, OptionIncludeWallElementsB)

                    ' add local report to output
                    If outputLocal Is Nothing Then
                        Continue For
                    Else
                        outputLocal.CreateDocument()
                        output.Pages.AddRange(outputLocal.Pages)
                    End If

                End If
            Next i


            ' This uses the same single-file RTF setting as the other builders.
            output.ExportOptions.Rtf.ExportMode = RtfExportMode.SingleFile

            Return output

        Catch ex As Exception

        End Try
        Return Nothing

    End Function


    ''' <summary>
    ''' Builds only the global part for dsIndex from the shared default template. The template is
    ''' created on first use, and later calls reuse the same instance. The result is Nothing when
    ''' the section is uncalculated.
    ''' </summary>
    Public Function createSectionReport(ByVal dsIndex As Integer, ByRef rep As PrintReport, ByVal OptionIncludeWallElementsB As Boolean) As XtraReport
        ' if no template is selected then choose the default template
        If FRM_Reports.defaultTemplate Is Nothing Then FRM_Reports.defaultTemplate = New ReportTemplate

        ' create the report from the default template
        Return createReportFromTemplate(FRM_Reports.defaultTemplate, dsIndex, True, False, OptionIncludeWallElementsB)

    End Function

    ''' <summary>
    ''' Creates the default template if it is missing, as createSectionReport does, then returns the
    ''' quick summary screen report for dsIndex and stIndex. The template is not passed on.
    ''' </summary>
    Public Function createCurrentScreenReport(ByVal dsIndex As Integer, ByVal stIndex As Integer) As XtraReport
        ' if no template is selected then choose the default template
        If FRM_Reports.defaultTemplate Is Nothing Then FRM_Reports.defaultTemplate = New ReportTemplate

        ' create the report from the default template
        Return createReportQuickSummaryScreen(dsIndex, stIndex)

    End Function

    ''' <summary>
    ''' Wraps quickSummaryScreen with the same single-file RTF setting as the template reports, and
    ''' returns Nothing if the builder throws.
    ''' </summary>
    Public Function createReportQuickSummaryScreen(ByVal dsIndex As Integer, ByVal stIndex As Integer) As XtraReport
        Try
            ' create the report
            Dim rep = SubReport.quickSummaryScreen(dsIndex, stIndex)

            rep.ExportOptions.Rtf.ExportMode = RtfExportMode.SingleFile
            Return rep
        Catch ex As Exception
        End Try

        Return Nothing
    End Function




    Public Partial Class SubReport

        ' Section Titles
        Public Const SECTION_TITLE_TOP As Integer = 0
        Public Const SECTION_TITLE_LEFT As Integer = 24
        Public Const SECTION_TITLE_HEIGHT As Integer = 20
        Public Const SECTION_TITLE_WIDTH As Integer = 600
        Public Const SECTION_TITLE_LINE_WIDTH As Integer = 2

        ' section text
        Public Const SECTION_TEXT_LEFT As Integer = 0
        Public Const SECTION_TEXT_HEIGHT As Integer = 14
        Public Const SECTION_TEXT_WIDTH As Integer = 600

        ' Table Titles
        Public Const TABLE_TITLE_TOP As Integer = 0
        ''' <summary>
        ''' Table titles are indented by 16, are 500 wide and are 16 high, the same height as a
        ''' table row.
        ''' </summary>
        Public Const TABLE_TITLE_LEFT As Integer = 16
        Public Const TABLE_TITLE_HEIGHT As Integer = 16
        Public Const TABLE_TITLE_WIDTH As Integer = 500

        'Tables
        Public Const TABLE_TOP As Integer = 0
        Public Const TABLE_LEFT As Integer = 0
        ''' <summary>
        ''' Tables start at the left edge, 500 wide, with rows 16 high. For example, a header plus
        ''' ten rows needs 11 × 16 = 176 units.
        ''' </summary>
        Public Const TABLE_ROW_HEIGHT As Integer = 16
        Public Const TABLE_WIDTH As Integer = 500

        ' Structural Materials
        Public Const STRUCTURAL_MATERIAL_STEEL = 0
        Public Const STRUCTURAL_MATERIAL_CONCRETE = 1
        Public Const STRUCTURAL_MATERIAL_STEEL_REBAR = 2
        Public Const STRUCTURAL_MATERIAL_USER_MATERIALS = 3
        Public Const STRUCTURAL_MATERIAL_WOOD = 4
        Public Const STRUCTURAL_MATERIAL_COUNT = 5

        ' Water Pressure Strings
        Public Const SHADING_WATER_PRESSURE = 0
        Public Const SHADING_WATER_HEAD = 1
        Public Const SHADING_WATER_HEAD_GRID = 2
        Public Const SHADING_UPLIFT_FT = 3
        Public Const SHADING_TOTAL_VERTICAL_STRESS = 4
        Public Const SHADING_EFFECTIVE_VERTICAL_STRESS = 5

        ' fonts
        '-------------------------------------------------
        Public Shared SECTION_TITLE_FONT As New System.Drawing.Font("Calibri", 14, Drawing.FontStyle.Bold)
        ''' <summary>
        ''' The shared fonts are created once and reused by every subreport and by the page counter.
        ''' Sizes are in points, from the 14-point bold titles down to 6 points for TABLE_FONT2.
        ''' </summary>
        Public Shared SECTION_TEXT_FONT As New System.Drawing.Font("Calibri", 9.5, Drawing.FontStyle.Regular)
        Public Shared TABLE_TITLE_FONT As New System.Drawing.Font("Calibri", 11, Drawing.FontStyle.Regular)
        Public Shared TABLE_FONT As New System.Drawing.Font("Calibri", 8, Drawing.FontStyle.Regular)
        Public Shared TABLE_FONT2 As New System.Drawing.Font("Calibri", 6, Drawing.FontStyle.Regular)

        ' colors
        '------------------------------------------------
        Public Shared TABLE_HEAD_BACKCOLOR = Color.LightCyan
        ''' <summary>
        ''' These fields have no declared type, so they are typed Object. TABLE_BACKCOLOR2 is the
        ''' same light cyan as the table header colour.
        ''' </summary>
        Public Shared TABLE_BACKCOLOR1 = Color.White
        Public Shared TABLE_BACKCOLOR2 = Color.LightCyan

        Public Shared Sub initialize()
        End Sub

        Public Shared Function structuralMaterialString(ByRef mat As StructuralMaterial) As String
            ' Joins strings looked up through lstr with the material's Name. The last key comes
            ' from the material Type: + binds tighter than &, so 100 + mat.Type is added first,
            ' and Type 1 gives the key "Str101".
            Return lstr("Str326") & mat.Name & ": " & lstr("Str327") & lstr("Str" & 100 + mat.Type)
        End Function


        ' SUMMARY WIZARD SUBREPORTS 
        ' ======================================
    End Class


End Module
