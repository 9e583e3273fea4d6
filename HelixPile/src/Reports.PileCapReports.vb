' Builds DevExpress XtraReport sections for the pile caps (Footing objects) of a design section:
' contour plots, pile reaction and group factor tables, critical pile tables, reinforcement strip
' figures and punching check tables. Each SubReport function takes a DesignSection, either
' directly or by index into DesignSections, and returns Nothing when the section has no footings
' or when any exception is thrown. Otherwise it feeds a fresh XtraReportBuilder with lines,
' bitmaps drawn by Footing methods and string tables from Footing generators, then returns
' getReport. Per-stage output is kept only for stages whose IncludeInReport is set, and plots are
' also limited to stage indices where the cap's IsActive entry is True. ReportContent holds shared
' state for reading named text blocks from files in a Report folder beside the application.
Option Explicit On
Imports System.Drawing.Printing
Imports System.IO
Imports DevExpress.XtraReports.UI
Imports OpenTK.Graphics.OpenGL

Partial Module Reports
    Partial Public Class SubReport

#Region "Pile Cap Reports"


        ''' <summary>
        ''' For each footing and each stage index where the stage is reported and the cap is active,
        ''' adds a caption line and a 622 by 600 plan image drawn by DrawReportPlan with mode
        ''' argument 3. dsIndex is only read, as an index into DesignSections. Any exception
        ''' discards everything built so far and returns Nothing, so callers must handle a Nothing
        ''' result as well as the no-footings case.
        ''' </summary>
        Public Shared Function PileGroupPileCapDZcontours(ByRef dsIndex As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try
                Dim ds As DesignSection = DesignSections(dsIndex)
                If ds.Footings.Count = 0 Then Return Nothing
                Dim XtraReportBuilder As New XtraReportBuilder

                ' The page break comes before the title, so this section starts on a fresh page.
                XtraReportBuilder.addPageBreak()
                ' addLine returns the created control, and the With block underlines it with a
                ' 2-wide bottom border across a width of 600.
                With XtraReportBuilder.addLine(SECTION_TITLE_LEFT, "PILE CAP SETTLEMENT CONTOURS, DESIGN SECTION: " + ds.Name, SECTION_TITLE_FONT)
                    .Borders = DevExpress.XtraPrinting.BorderSide.Bottom : .BorderWidth = 2 : .Width = 600
                End With

                Dim ii As Integer, jj As Integer

                ii = DrawMyResults.GetUpperBound(0)
                For Each pileCap As Footing In ds.Footings
                    ' Stage indices come from the bounds of the cap's IsActive array but are also
                    ' used on ds.Stages. If Stages is shorter, the indexing throws and the whole
                    ' report becomes Nothing.
                    For jj = 0 To pileCap.IsActive.GetUpperBound(0)

                        ' With the non-short-circuit And, IsActive(jj) is evaluated even for
                        ' stages not included in the report.
                        If ds.Stages(jj).IncludeInReport And pileCap.IsActive(jj) Then
                            XtraReportBuilder.addLine(0, "Settlements pile cap:" + pileCap.Name + ", stage: " + ds.Stages(jj).Name, SECTION_TEXT_FONT)

                            ' The bitmap size and the width and height passed to DrawReportPlan
                            ' are the same 622 by 600, so the drawing call fills exactly this
                            ' image.
                            Dim bmp As New Bitmap(622, 600)
                            Dim g As Graphics = Graphics.FromImage(bmp)
                            g.Clear(Color.White)
                            pileCap.DrawReportPlan(jj, g, 622, 600, ds, True, 3, 0)
                            ' Only the Graphics wrapper is disposed here; the bitmap is handed on
                            ' to the builder.
                            g.Dispose()
                            XtraReportBuilder.addImage(0, bmp)
                        End If
                    Next jj
                Next pileCap

                Return XtraReportBuilder.getReport
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Same flow as the settlement contour report: page break, underlined title, then a caption
        ''' and a 622 by 600 image per active reported stage of each cap. Only the title, the
        ''' caption text and mode argument 4 to DrawReportPlan differ.
        ''' </summary>
        Public Shared Function PileGroupPileCapShearVxxcontours(ByRef dsIndex As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try
                Dim ds As DesignSection = DesignSections(dsIndex)
                If ds.Footings.Count = 0 Then Return Nothing
                Dim XtraReportBuilder As New XtraReportBuilder

                XtraReportBuilder.addPageBreak()
                With XtraReportBuilder.addLine(SECTION_TITLE_LEFT, "PILE CAP SHEAR X-X CONTOURS, DESIGN SECTION: " + ds.Name, SECTION_TITLE_FONT)
                    .Borders = DevExpress.XtraPrinting.BorderSide.Bottom : .BorderWidth = 2 : .Width = 600
                End With

                Dim ii As Integer, jj As Integer

                ii = DrawMyResults.GetUpperBound(0)
                For Each pileCap As Footing In ds.Footings
                    For jj = 0 To pileCap.IsActive.GetUpperBound(0)
                        If ds.Stages(jj).IncludeInReport And pileCap.IsActive(jj) Then
                            XtraReportBuilder.addLine(0, "Shear contours x-x pile cap:" + pileCap.Name + ", stage: " + ds.Stages(jj).Name, SECTION_TEXT_FONT)

                            Dim bmp As New Bitmap(622, 600)
                            Dim g As Graphics = Graphics.FromImage(bmp)
                            g.Clear(Color.White)
                            pileCap.DrawReportPlan(jj, g, 622, 600, ds, True, 4, 0)
                            XtraReportBuilder.addImage(0, bmp)
                        End If

                    Next jj
                Next pileCap

                Return XtraReportBuilder.getReport
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Same flow as the other contour reports, with the y-y shear title and caption and mode
        ''' argument 5 to DrawReportPlan.
        ''' </summary>
        Public Shared Function PileGroupPileCapShearVyycontours(ByRef dsIndex As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try
                Dim ds As DesignSection = DesignSections(dsIndex)
                If ds.Footings.Count = 0 Then Return Nothing
                Dim XtraReportBuilder As New XtraReportBuilder

                XtraReportBuilder.addPageBreak()
                With XtraReportBuilder.addLine(SECTION_TITLE_LEFT, "PILE CAP SHEAR Y-Y CONTOURS, DESIGN SECTION: " + ds.Name, SECTION_TITLE_FONT)
                    .Borders = DevExpress.XtraPrinting.BorderSide.Bottom : .BorderWidth = 2 : .Width = 600
                End With

                Dim ii As Integer, jj As Integer

                ii = DrawMyResults.GetUpperBound(0)
                For Each pileCap As Footing In ds.Footings
                    For jj = 0 To pileCap.IsActive.GetUpperBound(0)
                        If ds.Stages(jj).IncludeInReport And pileCap.IsActive(jj) Then
                            XtraReportBuilder.addLine(0, "Shear contours y-y pile cap:" + pileCap.Name + ", stage: " + ds.Stages(jj).Name, SECTION_TEXT_FONT)

                            Dim bmp As New Bitmap(622, 600)
                            Dim g As Graphics = Graphics.FromImage(bmp)
                            g.Clear(Color.White)
                            pileCap.DrawReportPlan(jj, g, 622, 600, ds, True, 5, 0)
                            XtraReportBuilder.addImage(0, bmp)
                        End If

                    Next jj
                Next pileCap

                Return XtraReportBuilder.getReport
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Same flow as the other contour reports, with the x-x moment title and caption and mode
        ''' argument 6 to DrawReportPlan.
        ''' </summary>
        Public Shared Function PileGroupPileCapMxxcontours(ByRef dsIndex As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try
                Dim ds As DesignSection = DesignSections(dsIndex)
                If ds.Footings.Count = 0 Then Return Nothing
                Dim XtraReportBuilder As New XtraReportBuilder

                XtraReportBuilder.addPageBreak()
                With XtraReportBuilder.addLine(SECTION_TITLE_LEFT, "PILE CAP MOMENT X-X CONTOURS, DESIGN SECTION: " + ds.Name, SECTION_TITLE_FONT)
                    .Borders = DevExpress.XtraPrinting.BorderSide.Bottom : .BorderWidth = 2 : .Width = 600
                End With

                Dim ii As Integer, jj As Integer

                ii = DrawMyResults.GetUpperBound(0)
                For Each pileCap As Footing In ds.Footings
                    For jj = 0 To pileCap.IsActive.GetUpperBound(0)
                        If ds.Stages(jj).IncludeInReport And pileCap.IsActive(jj) Then
                            XtraReportBuilder.addLine(0, "Moment contours x-x pile cap:" + pileCap.Name + ", stage: " + ds.Stages(jj).Name, SECTION_TEXT_FONT)

                            Dim bmp As New Bitmap(622, 600)
                            Dim g As Graphics = Graphics.FromImage(bmp)
                            g.Clear(Color.White)
                            pileCap.DrawReportPlan(jj, g, 622, 600, ds, True, 6, 0)
                            XtraReportBuilder.addImage(0, bmp)
                        End If

                    Next jj
                Next pileCap

                Return XtraReportBuilder.getReport
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Same flow as the other contour reports, with the y-y moment title and caption and mode
        ''' argument 7 to DrawReportPlan.
        ''' </summary>
        Public Shared Function PileGroupPileCapMyycontours(ByRef dsIndex As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try
                Dim ds As DesignSection = DesignSections(dsIndex)
                If ds.Footings.Count = 0 Then Return Nothing
                Dim XtraReportBuilder As New XtraReportBuilder

                XtraReportBuilder.addPageBreak()
                With XtraReportBuilder.addLine(SECTION_TITLE_LEFT, "PILE CAP MOMENT Y-Y CONTOURS, DESIGN SECTION: " + ds.Name, SECTION_TITLE_FONT)
                    .Borders = DevExpress.XtraPrinting.BorderSide.Bottom : .BorderWidth = 2 : .Width = 600
                End With

                Dim ii As Integer, jj As Integer

                ii = DrawMyResults.GetUpperBound(0)
                For Each pileCap As Footing In ds.Footings
                    For jj = 0 To pileCap.IsActive.GetUpperBound(0)
                        If ds.Stages(jj).IncludeInReport And pileCap.IsActive(jj) Then
                            XtraReportBuilder.addLine(0, "Moment contours y-y pile cap:" + pileCap.Name + ", stage: " + ds.Stages(jj).Name, SECTION_TEXT_FONT)

                            Dim bmp As New Bitmap(622, 600)
                            Dim g As Graphics = Graphics.FromImage(bmp)
                            g.Clear(Color.White)
                            pileCap.DrawReportPlan(jj, g, 622, 600, ds, True, 7, 0)
                            XtraReportBuilder.addImage(0, bmp)
                        End If

                    Next jj
                Next pileCap

                Return XtraReportBuilder.getReport
            Catch ex As Exception
                Return Nothing
            End Try

        End Function


        ''' <summary>
        ''' Takes the DesignSection itself rather than an index and adds no page break or title.
        ''' Stages form the outer loop and caps the inner one, so for each reported stage every cap
        ''' gets a reaction table and then a group factor table.
        ''' </summary>
        Public Shared Function PileGroupPileIndividualStageSummary(ByRef ds As DesignSection) As DevExpress.XtraReports.UI.XtraReport

            Try

                Dim XtraReportBuilder As New XtraReportBuilder
                If ds.Footings.Count = 0 Then Return Nothing
                ' The loop runs up to and including the value GetNumberOfStages returns, and
                ' ds.Stages must have an entry at each of those indices.
                For jj = 0 To ds.GetNumberOfStages
                    If Not ds.Stages(jj).IncludeInReport Then Continue For
                    For Each pileCap As Footing In ds.Footings
                        XtraReportBuilder.addText(0, "Pile reactions for pile cap: " & pileCap.Name & ", stage: " & ds.Stages(jj).Name, SECTION_TEXT_FONT)
                        ' When the generator returns Nothing, the caption above is still written
                        ' and only the table is skipped.
                        Dim results As String(,) = pileCap.GeneratePileStageSummary(jj, ds.ProjectInfo)
                        If Not results Is Nothing Then
                            ' One width per index of the table's first dimension, all 70. For
                            ' example, an upper bound of 4 gives five widths of 70.
                            Dim ww(results.GetUpperBound(0)) As Integer
                            For ii = 0 To results.GetUpperBound(0)
                                ww(ii) = 70
                            Next
                            XtraReportBuilder.addTable(0, ww, results, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)
                        End If
                        XtraReportBuilder.addText(0, "Pile group interaction factors for cap: " & pileCap.Name & ", stage: " & ds.Stages(jj).Name, SECTION_TEXT_FONT)
                        ' The results variable is reused for the group factor table, which gets
                        ' wider columns of 100.
                        results = pileCap.GeneratePileStageGroupFactorSummary(jj, ds.ProjectInfo)
                        If Not results Is Nothing Then
                            Dim ww(results.GetUpperBound(0)) As Integer
                            For ii = 0 To results.GetUpperBound(0)
                                ww(ii) = 100
                            Next
                            XtraReportBuilder.addTable(0, ww, results, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)

                        End If


                    Next pileCap
                Next jj

                Return XtraReportBuilder.getReport
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Produces one caption and one table per cap, covering all stages together, with widths of
        ''' 70 for each index of the first dimension. It passes 1 in the argument where the stage
        ''' tables pass 2.
        ''' </summary>
        Public Shared Function PileGroupPileCriticalSummary(ByRef ds As DesignSection) As DevExpress.XtraReports.UI.XtraReport
            Try
                Dim XtraReportBuilder As New XtraReportBuilder
                If ds.Footings.Count = 0 Then Return Nothing

                For Each pileCap As Footing In ds.Footings
                    XtraReportBuilder.addText(0, "Critical Pile results for pile cap: " & pileCap.Name, SECTION_TEXT_FONT)
                    Dim results As String(,) = pileCap.GeneratePileCriticalSummary(ds.ProjectInfo)
                    If Not results Is Nothing Then
                        Dim ww(results.GetUpperBound(0)) As Integer
                        For ii = 0 To results.GetUpperBound(0)
                            ww(ii) = 70
                        Next
                        XtraReportBuilder.addTable(0, ww, results, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 1, True)
                    End If
                Next pileCap

                Return XtraReportBuilder.getReport
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' For each cap, adds three figures drawn for stage index 0 with different flag
        ''' combinations. Then, for each reported stage where the cap is active, it adds two figures
        ''' drawn with mode arguments 1 and 2. Last comes the strip summary table. OptShowGraphs is
        ''' not read in this body.
        ''' </summary>
        Public Shared Function PileCapSlabStripsSummaryResults(ByRef dsIndex As Integer, ByVal OptShowGraphs As Boolean) As DevExpress.XtraReports.UI.XtraReport
            Try

                Dim ds As DesignSection = DesignSections(dsIndex)
                If ds.Footings.Count = 0 Then Return Nothing
                Dim XtraReportBuilder As New XtraReportBuilder

                XtraReportBuilder.addPageBreak()
                With XtraReportBuilder.addLine(SECTION_TITLE_LEFT, "PILE CAP REINFORCEMENT SUMMARY: " + ds.Name, SECTION_TITLE_FONT)
                    .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                    .BorderWidth = 2
                    .Width = 600
                End With
                For Each pileCap As Footing In ds.Footings
                    ' The summary table is generated before any drawing but is added only after
                    ' all the figures for this cap. If it comes back Nothing, the GetUpperBound
                    ' call further down throws and the whole report returns Nothing.
                    Dim tt As String(,) = pileCap.GenerateSlabStripSummaryTable(ds.ProjectInfo)

                    XtraReportBuilder.addLine(0, "Pile cap: " + pileCap.Name + " Reinforcement Checks Summary:", SECTION_TEXT_FONT)
                    Dim bmp As New Bitmap(622, 500)
                    Dim g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    pileCap.DrawReportPlanReinforcements(0, g, 622, 500, ds, False, 0, 0, True, False, False, 0, False)
                    XtraReportBuilder.addImage(0, bmp)

                    XtraReportBuilder.addLine(0, "Figure: Pile cap " + pileCap.Name + " Slab strips", SECTION_TEXT_FONT)
                    bmp = New Bitmap(622, 500)
                    g = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    pileCap.DrawReportPlanReinforcements(0, g, 622, 500, ds, False, 0, 0, False, False, True, 0, True)
                    XtraReportBuilder.addImage(0, bmp)

                    XtraReportBuilder.addLine(0, "Figure: Pile cap " + pileCap.Name + " Slab strip bottom reinforcements", SECTION_TEXT_FONT)
                    bmp = New Bitmap(622, 500)
                    g = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    pileCap.DrawReportPlanReinforcements(0, g, 622, 500, ds, False, 0, 0, False, True, False, 0, True)
                    XtraReportBuilder.addImage(0, bmp)

                    XtraReportBuilder.addLine(0, "Figure: Pile cap " + pileCap.Name + " Slab strip top reinforcements", SECTION_TEXT_FONT)
                    ' Unlike the contour reports, AndAlso is used here, so IsActive(stageIndex) is
                    ' read only for stages marked IncludeInReport.
                    For stageIndex As Integer = 0 To ds.GetNumberOfStages()
                        If ds.Stages(stageIndex).IncludeInReport AndAlso pileCap.IsActive(stageIndex) Then
                            bmp = New Bitmap(622, 500)
                            g = Graphics.FromImage(bmp)
                            g.Clear(Color.White)
                            pileCap.DrawReportPlanReinforcements(stageIndex, g, 622, 500, ds, False, 0, 0, True, False, False, 1, False)
                            XtraReportBuilder.addImage(0, bmp)

                            XtraReportBuilder.addLine(0, "Figure: Pile cap " + pileCap.Name + " Slab strip moments, stage " + ds.Stages(stageIndex).Name, SECTION_TEXT_FONT)
                            bmp = New Bitmap(622, 500)
                            g = Graphics.FromImage(bmp)
                            g.Clear(Color.White)
                            pileCap.DrawReportPlanReinforcements(stageIndex, g, 622, 500, ds, False, 0, 0, True, False, False, 2, False)
                            XtraReportBuilder.addImage(0, bmp)
                            XtraReportBuilder.addLine(0, "Figure: Pile cap " + pileCap.Name + " Slab strip shears, stage " + ds.Stages(stageIndex).Name, SECTION_TEXT_FONT)

                        End If


                    Next stageIndex
                    ' tt is copied cell by cell into w1, which has the same two bounds, and w1 is
                    ' what goes to addTable.
                    Dim ww(tt.GetUpperBound(0)) As Integer
                    Dim w1(tt.GetUpperBound(0), tt.GetUpperBound(1)) As String
                    For ii = 0 To tt.GetUpperBound(0)
                        ww(ii) = 80
                        For jj = 0 To tt.GetUpperBound(1)
                            w1(ii, jj) = tt(ii, jj)
                        Next
                    Next
                    ' These four overrides need at least five indices in the first dimension, or
                    ' the assignment throws and the report becomes Nothing. For an upper bound of
                    ' 6, the widths end up as 80, 50, 50, 50, 50, 80, 80.
                    ww(1) = 50 : ww(2) = 50 : ww(3) = 50 : ww(4) = 50
                    XtraReportBuilder.addTable(0, ww, w1, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)

                Next pileCap

                Return XtraReportBuilder.getReport
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Per cap, adds a plan figure drawn for stage 0, a compression punching table and a
        ''' tension punching table. Both tables come from PunchingResults.GenerateSummaryTable, with
        ''' the Boolean argument False for compression and True for tension. OptShowGraphs is not
        ''' read in this body.
        ''' </summary>
        Public Shared Function PileCapPunchingChecks(ByRef dsIndex As Integer, ByVal OptShowGraphs As Boolean) As DevExpress.XtraReports.UI.XtraReport

            ' This shared flag is set before the Try, so it is already True for every drawing call
            ' below. Only the Catch path sets it back to False; a successful run leaves it True.
            Footing.ShowPunchingChecks = True

            Try

                Dim ds As DesignSection = DesignSections(dsIndex)
                If ds.Footings.Count = 0 Then Return Nothing

                Dim XtraReportBuilder As New XtraReportBuilder
                XtraReportBuilder.addPageBreak()
                With XtraReportBuilder.addLine(SECTION_TITLE_LEFT, "PILE CAP PUNCHING CHECK SUMMARY: " + ds.Name, SECTION_TITLE_FONT)
                    .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                    .BorderWidth = 2
                    .Width = 600
                End With
                For Each pileCap As Footing In ds.Footings
                    ' If this table is Nothing, the GetUpperBound call when sizing ww throws, the
                    ' flag is reset and Nothing is returned.
                    Dim tt As String(,) = pileCap.PunchingResults.GenerateSummaryTable(ds.ProjectInfo, False)

                    XtraReportBuilder.addLine(0, "Pile cap: " + pileCap.Name + " Compression Punching Checks Summary:", SECTION_TEXT_FONT)
                    Dim bmp As New Bitmap(622, 500)
                    Dim g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    pileCap.DrawReportPlanReinforcements(0, g, 622, 500, ds, False, 0, 0, False, False, False, 0, False)
                    XtraReportBuilder.addImage(0, bmp)
                    XtraReportBuilder.addLine(0, "Figure: Pile cap " + pileCap.Name + " Punching Checks", SECTION_TEXT_FONT)
                    ' One width of 80 per index of the first dimension of the compression table.
                    Dim ww(tt.GetUpperBound(0)) As Integer
                    For ii = 0 To tt.GetUpperBound(0)
                        ww(ii) = 80
                    Next
                    XtraReportBuilder.addTable(0, ww, tt, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)


                    Dim tt1 As String(,) = pileCap.PunchingResults.GenerateSummaryTable(ds.ProjectInfo, True)
                    XtraReportBuilder.addLine(0, "Pile cap: " + pileCap.Name + " Tension Punching Checks Summary:", SECTION_TEXT_FONT)
                    ' ReDim resizes ww to the tension table's first dimension and drops the old
                    ' widths, so every entry is set to 80 again.
                    ReDim ww(tt1.GetUpperBound(0))
                    For ii = 0 To tt1.GetUpperBound(0)
                        ww(ii) = 80
                    Next
                    XtraReportBuilder.addTable(0, ww, tt1, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)

                Next pileCap

                Return XtraReportBuilder.getReport
            Catch ex As Exception
                Footing.ShowPunchingChecks = False
                Return Nothing
            End Try

        End Function


#End Region


    End Class

    Partial Public Class ReportContent
        ''' <summary>
        ''' The outer key is the fileName exactly as passed to getBlock. Each inner dictionary maps
        ''' a bracketed upper-case block name, such as "[INTRO]", to that block's text.
        ''' </summary>
        Public Shared files As New Dictionary(Of String, Dictionary(Of String, String))
        ''' <summary>
        ''' When the startup path ends in "bin", its last four characters (the separator and "bin")
        ''' are removed so the Report folder sits beside the bin folder. For a path ending in
        ''' "\App\bin", this gives a path ending in "\App\Report\". Otherwise "\Report\" is appended
        ''' to the startup path itself.
        ''' </summary>
        Public Shared fileDir As String = IIf(Application.StartupPath.EndsWith("bin"), Application.StartupPath.Substring(0, Application.StartupPath.Length - 4), Application.StartupPath) & "\Report\"
        Public Shared imageDir As String = fileDir + "Images\"
        ''' <summary>
        ''' While this is True, getBlock calls loadFile on every request, even when files already
        ''' holds an entry for that name.
        ''' </summary>
        Public Shared reloadContentsEveryTime As Boolean = True
        Public Shared enableVariableReplacement As Boolean = False
        Public Shared defaultDesignSectionIndex As Integer = 0
        Public Shared defaultStageIndex As Integer = 0


        ''' <summary>
        ''' Returns the text stored for blockName in the named report file, loading the file through
        ''' loadFile first when needed. The result is "" when the file has no entry after loading or
        ''' the block is absent, so callers cannot tell a missing block from an empty one.
        ''' </summary>
        Public Shared Function getBlock(ByRef fileName As String, ByRef blockName As String) As String

            ' Or evaluates both sides, which has no side effect here since both are plain Boolean
            ' reads.
            If Not files.ContainsKey(fileName) Or reloadContentsEveryTime Then loadFile(fileName)
            ' Checked again after loading, because the dictionary may still lack the key when
            ' loadFile adds nothing for this name.
            If files.ContainsKey(fileName) Then
                Dim file As Dictionary(Of String, String) = files(fileName)
                ' Lookup is case-insensitive only on the caller's side: blockName "intro" becomes
                ' the key "[INTRO]", so stored keys must already be upper case and bracketed.
                If file.ContainsKey("[" + blockName.ToUpper + "]") Then
                    Return file("[" + blockName.ToUpper + "]")
                End If
            End If

            ' Also the result when the file never loaded.
            Return ""
        End Function


    End Class
End Module
