' Builds the DevExpress sub-reports for one design section's pile caps (footings): an input
' summary, stage result tables, lateral pile diagrams and plan contour images. Each public
' function looks up `DesignSections(dsIndex)` and starts a fresh `XtraReportBuilder`. It adds a
' page break and a bottom-ruled title, then appends lines, tables and GDI+ bitmaps per footing in
' list order, and returns `getReport()`. Every function returns Nothing when the section has no
' footings or when anything inside its Try block throws. The three contour functions only stack
' two of these sub-reports into one report, so each child brings its own page break and title.
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports System.Drawing.Drawing2D
Imports HelixPile.ModMain

Partial Module Reports

    Partial Public Class SubReport

        ''' <summary>
        ''' Produces the input-data pages for every footing of the section: identity and geometry
        ''' lines, material and option notes, a plan image, load tables and a pile table. Nothing
        ''' comes back for an empty footing list, and any exception also yields Nothing rather than
        ''' a partial report.
        ''' </summary>
        Public Shared Function PileGroupPileCapInput(ByVal dsIndex As Integer) As XtraReport

            Try
                'get design section
                Dim ds As DesignSection = DesignSections(dsIndex)
                ' An empty footing list returns Nothing instead of a page holding only the section
                ' title.
                If ds.Footings.Count = 0 Then Return Nothing

                Dim RB As New XtraReportBuilder()
                ' The page break comes before the title, so the section always opens on a new
                ' page.
                RB.addPageBreak()

                ' `addLine` returns the created control, and the With block styles that title: a
                ' bottom border of width 2 and a width of 600.
                With RB.addLine(SubReport.SECTION_TITLE_LEFT, "PILE CAP INPUT DATA, DESIGN SECTION: " & ds.Name, SubReport.SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                    .Width = 600
                End With

                ' Footings are written in list order, each as one block: name, shape, coordinates,
                ' thickness, dimensions, material, option notes, plan image, loads and piles.
                For Each fshaft As Footing In ds.Footings
                    RB.addSpace(4)
                    RB.addLine(0, "Pile cap: " & fshaft.Name, SUBREPORT.SECTION_TEXT_FONT)
                    RB.addLine(0, "Shape: " & fshaft.ReturnShapeDescription(), SUBREPORT.SECTION_TEXT_FONT)
                    ' Coordinates are rounded to three decimals, so 12.34567 prints as 12.346. The
                    ' unit text is appended straight after the elevation value with no space.
                    RB.addLine(0, "Coordinates: x= " & Math.Round(fshaft.x, 3) & ", y= " & Math.Round(fshaft.y, 3) & ", Base Elev.= " & Math.Round(fshaft.z, 3) & ds.ProjectInfo.UnitL, SUBREPORT.SECTION_TEXT_FONT)

                    RB.addLine(0, "Thickness T= " & Math.Round(fshaft.T, 3) & GeneralInfo().UnitL, SUBREPORT.SECTION_TEXT_FONT)
                    ' Shape picks the dimension line: 0 prints Bx and By, 1 a radius, 3 and 4
                    ' share a corner-radius line, and 2 adds the chamfer. A Shape value outside 0
                    ' to 5 prints no dimension line.
                    Select Case fshaft.Shape
                        Case 0
                            RB.addLine(0, "Dimensions Bx = " & Math.Round(fshaft.Bx, 3) & ds.ProjectInfo.UnitL & ", By= " & Math.Round(fshaft.By, 3) & ds.ProjectInfo.UnitL, SUBREPORT.SECTION_TEXT_FONT)
                        Case 1
                            RB.addLine(0, "Radius r= " & Math.Round(fshaft.r, 3) & ds.ProjectInfo.UnitL, SUBREPORT.SECTION_TEXT_FONT)
                        Case 3, 4
                            RB.addLine(0, "Radius to corners r= " & Math.Round(fshaft.r, 3) & ds.ProjectInfo.UnitL, SUBREPORT.SECTION_TEXT_FONT)
                        Case 2
                            RB.addLine(0, "Dimensions Bx = " & Math.Round(fshaft.Bx, 3) & ds.ProjectInfo.UnitL & ", By= " & Math.Round(fshaft.By, 3) & ds.ProjectInfo.UnitL & ", chamfer c= " & Math.Round(fshaft.chamfer, 3) & ds.ProjectInfo.UnitL, SUBREPORT.SECTION_TEXT_FONT)
                        Case 5
                            RB.addLine(0, "User defined pile cap coordinates:", SUBREPORT.SECTION_TEXT_FONT)
                    End Select
                    ' The material name is looked up by `ConcMatIndex` in `Concrete`. An index
                    ' outside that collection throws, and the whole method then returns Nothing.
                    RB.addLine(0, "Concrete material: " & Concrete(fshaft.ConcMatIndex).Name, SUBREPORT.SECTION_TEXT_FONT)
                    ' The weight warning appears only when the footing flag is set. Nothing is
                    ' written when the weight is included.
                    If fshaft.IgnorePileCapWeight Then
                        RB.addText(0, "Warning: Pile cap weight ignored.", SUBREPORT.SECTION_TEXT_FONT)
                    End If
                    ' Only modes -1 to 2 produce a note. Any other lateral mode value leaves the
                    ' block without a lateral interaction line.
                    Select Case fshaft.LateralGroupMode
                        Case -1
                            RB.addText(0, "Warning: Lateral pile group interaction effects are ignored.", SUBREPORT.SECTION_TEXT_FONT)
                        Case 0
                            RB.addText(0, "Lateral pile group interaction effects considered with default approach.", SUBREPORT.SECTION_TEXT_FONT)
                        Case 1
                            RB.addText(0, "Lateral pile group interaction effects considered with user p factors.", SUBREPORT.SECTION_TEXT_FONT)
                        Case 2
                            RB.addText(0, "Lateral pile group interaction effects considered at x and y axis independent of loading direction.", SUBREPORT.SECTION_TEXT_FONT)
                    End Select

                    ' Same pattern as the lateral mode: -1 to 2 each print one sentence, and any
                    ' other value prints nothing.
                    Select Case fshaft.VerticalGroupMode
                        Case -1
                            RB.addText(0, "Warning: Vertical pile group interaction effects are ignored.", SUBREPORT.SECTION_TEXT_FONT)
                        Case 0
                            RB.addText(0, "Vertical pile interaction group effects considered with default approach.", SUBREPORT.SECTION_TEXT_FONT)
                        Case 1
                            RB.addText(0, "Vertical pile interaction effects considered with user p factors.", SUBREPORT.SECTION_TEXT_FONT)
                        Case 2
                            RB.addText(0, "Vertical pile interaction effects with Poulos and Davis floating pile charts.", SUBREPORT.SECTION_TEXT_FONT)
                    End Select

                    ' The plan is drawn at 622 by 500 pixels on a white background. The Graphics
                    ' object is disposed before the bitmap is handed to the builder, so the
                    ' drawing is finished when the image is added.
                    Dim BM As New Bitmap(622, 500)
                    Dim G As Graphics = graphics.FromImage(BM)
                    G.Clear(Color.White)
                    ' Stage index 0 is passed, so the input plan always shows the first stage. The
                    ' flag and the two trailing numbers differ from the contour calls further
                    ' down, which pass True, 1 and 0.
                    fshaft.DrawReportPlan(0, G, 622, 500, ds, False, 0, 0)
                    G.Dispose()
                    RB.addImage(0, BM)

                    'generate tables of loads

                    Select Case fshaft.LoadingMode
                        ' `LoadingMode` 0 gives one summary table and 1 gives one table per basic
                        ' load. Any other value adds no load table at all.
                        Case 0
                            RB.addLine(0, "Single load defined at pile cap center:", SUBREPORT.SECTION_TEXT_FONT)
                            Dim table As String(,) = fshaft.GenerateSingleLoadSummary(ds.ProjectInfo)
                            ' One width of 80 is created per first-dimension entry of the table.
                            ' An upper bound of 4 therefore gives five widths of 80.
                            Dim cw As Integer = table.GetUpperBound(0)
                            Dim intA(cw) As Integer
                            For Counter As Integer = 0 To cw
                                intA(Counter) = 80
                            Next Counter
                            RB.addTable(0, intA, table, BorderSide.All, SUBREPORT.SECTION_TEXT_FONT, 2, True)
                        Case 1
                            RB.addLine(0, "Multiple loads defined on pile cap:", SUBREPORT.SECTION_TEXT_FONT)
                            ' Multiple loads are grouped by location. Each group prints its local
                            ' x and y, then one table for every `BasicLoad` it holds.
                            For Each LC As LoadGroup In fshaft.MyLoads
                                RB.addLine(0, "Loads at local coordinates, x=" & Math.Round(LC.X, 3) & ", y= " & Math.Round(LC.Y, 3), SUBREPORT.SECTION_TEXT_FONT)
                                For Each acload As BasicLoad In LC.MyLoads
                                    Dim loadTable As String(,)
                                    ' `loadTable` is declared without a value and is expected to
                                    ' come back filled from `GenerateTable`. If it stays Nothing,
                                    ' `GetUpperBound` throws and the method returns Nothing.
                                    acload.GenerateTable(loadTable, ds.ProjectInfo)
                                    Dim cw As Integer = loadTable.GetUpperBound(0)
                                    Dim intA(cw) As Integer
                                    For Counter As Integer = 0 To cw
                                        intA(Counter) = 80
                                    Next Counter
                                    RB.addTable(0, intA, loadTable, BorderSide.All, SUBREPORT.SECTION_TEXT_FONT, 2, True)
                                Next
                            Next
                    End Select

                    'generate piles input
                    If fshaft.Piles.Count > 0 Then
                        ' The pile input table is added only when the cap has piles, which avoids
                        ' building a table from an empty pile list.
                        Dim tablePiles As String(,) = fshaft.GeneratePileInputTable(ds.ProjectInfo)
                        Dim cw As Integer = tablePiles.GetUpperBound(0)
                        Dim intA(cw) As Integer
                        For Counter As Integer = 0 To cw
                            intA(Counter) = 80
                        Next Counter
                        RB.addTable(0, intA, tablePiles, BorderSide.All, SUBREPORT.SECTION_TEXT_FONT, 2, True)
                    End If

                    ' Spacing after each footing separates it from the next footing's block in the
                    ' same report.
                    RB.addSpace(4)

                Next

                ' Returns the assembled report, which holds every footing of the section after the
                ' single title.
                Return RB.getReport()

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' For each footing, writes the stage summary split into two tables so it fits the page
        ''' width, followed by a critical-pile table. `dsIndex` is passed ByRef but is only read
        ''' here.
        ''' </summary>
        Public Shared Function PileGroupStageSummaryResults(ByRef dsIndex As Integer) As XtraReport

            Try
                'get design section
                Dim ds As DesignSection = DesignSections(dsIndex)
                If ds.Footings.Count = 0 Then Return Nothing

                Dim RB As New XtraReportBuilder()
                RB.addPageBreak()

                With RB.addLine(SubReport.SECTION_TITLE_LEFT, "PILE CAP STAGE RESULTS: " & ds.Name, SubReport.SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                    .Width = 600
                End With

                For Each fshaft As Footing In ds.Footings

                    Dim stageTable As String(,) = fshaft.RES.GenerateStageSummary(True, ds.ProjectInfo, True)
                    RB.addLine(0, "Pile cap: " & fshaft.Name & " Stage Results:", SubReport.SECTION_TEXT_FONT)

                    stageTable.GetUpperBound(0)
                    ' `ci` and `cj` are the upper bounds of the summary's two dimensions. The
                    ' first dimension is the one split across the two tables.
                    Dim ci As Integer = stageTable.GetUpperBound(0)
                    Dim cj As Integer = stageTable.GetUpperBound(1)
                    ' The first table always takes first-dimension entries 0 to 10, which is 11
                    ' entries. A summary with fewer than 11 such entries makes the copy throw, and
                    ' the method returns Nothing.
                    Dim intA(10) As Integer
                    Dim stageanoA(10, cj) As String 'for number of stages
                    For i = 0 To 10
                        intA(i) = 80
                        For j = 0 To cj
                            stageanoA(i, j) = stageTable(i, j)
                        Next
                    Next
                    RB.addTable(0, intA, stageanoA, BorderSide.All, SUBREPORT.TABLE_FONT, 2, True)

                    ' The second table has ci - 9 entries, holding original entries 10 to ci. For
                    ' ci = 15 that is six entries, built from originals 10 through 15.
                    Dim intB(ci - 10) As Integer
                    Dim stagebnoA(ci - 10, cj) As String 'for number of stages
                    For i = 0 To ci - 10
                        intB(i) = 80
                        For j = 0 To cj
                            stagebnoA(i, j) = stageTable(i + 10, j)
                        Next
                    Next
                    ' Slot 0 of the second table is then overwritten with original entry 0, so
                    ' both tables start with the same leading entry. For ci = 15 the second table
                    ' shows originals 0, 11, 12, 13, 14 and 15, and original 10 appears only in
                    ' the first table.
                    For j = 0 To cj
                        stagebnoA(0, j) = stageTable(0, j)
                    Next
                    RB.addTable(0, intB, stagebnoA, BorderSide.All, SUBREPORT.TABLE_FONT, 2, True)

                    ' Critical pile results are added after the stage tables for each footing,
                    ' with the same width of 80 per first-dimension entry.
                    Dim critical As String(,) = fshaft.GeneratePileCriticalSummary(ds.ProjectInfo)
                    Dim cw As Integer = critical.GetUpperBound(0)
                    Dim Critcw(cw) As Integer
                    For Counter As Integer = 0 To cw
                        Critcw(Counter) = 80
                    Next Counter
                    RB.addTable(0, Critcw, critical, BorderSide.All, SUBREPORT.SECTION_TEXT_FONT, 1, True)

                Next

                Return RB.getReport()

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' For each footing with piles, each stage marked for the report and each distinct pile y
        ''' value returned by `ListOfPileY`, draws six 720 by 350 side-view images. The images come
        ''' in three pairs, each pair followed by a page break. One boolean flag array is shared
        ''' across all six calls and steered by setting and clearing entries between them.
        ''' </summary>
        Public Shared Function PileGroupLateralPileResultGraphs(ByRef dsIndex As Integer) As XtraReport

            Try
                'get design section
                Dim ds As DesignSection = DesignSections(dsIndex)
                If ds.Footings.Count = 0 Then Return Nothing

                Dim RB As New XtraReportBuilder()
                RB.addPageBreak()

                With RB.addLine(SubReport.SECTION_TITLE_LEFT, "PILE CAP- LATERAL PILE DIAGRAMS: " & ds.Name, SubReport.SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                    .Width = 600
                End With

                Dim w As Integer = 720
                Dim h As Integer = 350

                ' The flag array is sized from `DrawMyResults`' upper bound, so it has one entry
                ' per slot of that array. The indices set below (8, 9, 10 and 26) must fall inside
                ' it, or the method throws and returns Nothing.
                Dim nDraw As Integer = DrawMyResults.GetUpperBound(0)

                For Each fshaft As Footing In ds.Footings

                    Dim verticalY As List(Of Double) = New List(Of Double)
                    ' A footing whose y list is empty gets no diagrams. Otherwise every listed y
                    ' value is drawn once per reported stage.
                    verticalY = fshaft.ListOfPileY()
                    If verticalY.Count > 0 Then

                        ' The flags persist across all six images and all loop passes. Each image
                        ' therefore sees whatever the previous steps left set, so the order of
                        ' assignments matters.
                        Dim drawpiles(nDraw) As Boolean

                        'only for stages marked for report
                        For gstage As Integer = 0 To fshaft.IsActive.GetUpperBound(0)
                            If ds.Stages(gstage).IncludeInReport = True Then
                                For Each PlY As Double In verticalY

                                    RB.addLine(0, "Pile moments and displacements x-x, at y=" & Math.Round(PlY, 3) & ds.ProjectInfo.UnitL, SUBREPORT.SECTION_TEXT_FONT)
                                    Dim BM1 As New Bitmap(w, h)
                                    Dim G1 As Graphics = graphics.FromImage(BM1)
                                    G1.Clear(Color.White)
                                    'X-X diagram displacement
                                    drawpiles(26) = True
                                    drawpiles(8) = True
                                    drawpiles(10) = False
                                    ' The side view is limited to a band of 0.2 on each side of
                                    ' the pile row's y, so PlY = 3.0 passes 2.8 and 3.2. The final
                                    ' argument is False for the first pair and True for the second
                                    ' pair.
                                    fshaft.DrawReportSideView(gstage, G1, w, h, PlY - 0.2, PlY + 0.2, ds, drawpiles, False)
                                    G1.Dispose()
                                    RB.addImage(0, BM1)

                                    Dim BM2 As New Bitmap(w, h)
                                    Dim G2 As Graphics = graphics.FromImage(BM2)
                                    G2.Clear(Color.White)
                                    'X-X diagram displacement
                                    drawpiles(8) = False
                                    drawpiles(10) = True
                                    fshaft.DrawReportSideView(gstage, G2, w, h, PlY - 0.2, PlY + 0.2, ds, drawpiles, False)
                                    G2.Dispose()
                                    RB.addImage(0, BM2)

                                    RB.addSpace(10)
                                    ' A page break after each pair keeps each heading and its two
                                    ' images together on one page.
                                    RB.addPageBreak()

                                    Dim BM3 As New Bitmap(w, h)
                                    Dim G3 As Graphics = graphics.FromImage(BM3)
                                    G3.Clear(Color.White)
                                    RB.addLine(0, "Pile moments and displacements y-y, at y=" & Math.Round(PlY, 3) & ds.ProjectInfo.UnitL, SUBREPORT.SECTION_TEXT_FONT)

                                    ' The second pair repeats the 8/10 swap of the first pair, but
                                    ' passes True as the final argument.
                                    drawpiles(8) = True
                                    drawpiles(10) = False
                                    fshaft.DrawReportSideView(gstage, G3, w, h, PlY - 0.2, PlY + 0.2, ds, drawpiles, True)
                                    G3.Dispose()
                                    RB.addImage(0, BM3)

                                    Dim BM4 As New Bitmap(w, h)
                                    Dim G4 As Graphics = graphics.FromImage(BM4)
                                    G4.Clear(Color.White)
                                    drawpiles(8) = False
                                    drawpiles(10) = True
                                    fshaft.DrawReportSideView(gstage, G4, w, h, PlY - 0.2, PlY + 0.2, ds, drawpiles, True)
                                    G4.Dispose()
                                    RB.addImage(0, BM4)

                                    RB.addSpace(10)
                                    RB.addPageBreak()

                                    Dim BM5 As New Bitmap(w, h)
                                    Dim G5 As Graphics = graphics.FromImage(BM5)
                                    G5.Clear(Color.White)
                                    RB.addLine(0, "Pile shears at x-x and y-y directions, at y=" & Math.Round(PlY, 3) & ds.ProjectInfo.UnitL, SUBREPORT.SECTION_TEXT_FONT)
                                    ' For the shear pair, 8, 10 and 26 are cleared and 9 is set.
                                    ' Both shear images use the same flags and differ only in the
                                    ' final argument.
                                    drawpiles(8) = False
                                    drawpiles(10) = False
                                    drawpiles(9) = True
                                    drawpiles(26) = False
                                    fshaft.DrawReportSideView(gstage, G5, w, h, PlY - 0.2, PlY + 0.2, ds, drawpiles, False)
                                    G5.Dispose()
                                    RB.addImage(0, BM5)

                                    Dim BM6 As New Bitmap(w, h)
                                    Dim G6 As Graphics = graphics.FromImage(BM6)
                                    G6.Clear(Color.White)
                                    fshaft.DrawReportSideView(gstage, G6, w, h, PlY - 0.2, PlY + 0.2, ds, drawpiles, True)
                                    G6.Dispose()
                                    RB.addImage(0, BM6)

                                    RB.addSpace(10)
                                    RB.addPageBreak()
                                    ' Clearing entry 9 leaves only 8, 10 and 26 to be reset at the
                                    ' top of the next pass, where 26 and 8 are set again.
                                    drawpiles(9) = False

                                Next
                            End If
                        Next
                    End If
                Next

                Return RB.getReport()

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Stacks the x-direction and y-direction movement contour sub-reports into one report, in
        ''' that order.
        ''' </summary>
        Public Shared Function PileGroupPileCapLateralContours(ByRef dsIndex As Integer) As XtraReport

            Try
                Dim RB As New XtraReportBuilder()
                RB.addSubreport(0, PileGroupPileCapDXcontours(dsIndex))
                RB.addSubreport(0, PileGroupPileCapDYcontours(dsIndex))
                Return RB.getReport()

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Stacks the xx and yy shear contour sub-reports into one report, xx first.
        ''' </summary>
        Public Shared Function PileGroupPileCapShearContours(ByRef dsIndex As Integer) As XtraReport

            Try
                Dim RB As New XtraReportBuilder()
                RB.addSubreport(0, PileGroupPileCapShearVxxcontours(dsIndex))
                RB.addSubreport(0, PileGroupPileCapShearVyycontours(dsIndex))
                Return RB.getReport()

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Stacks the xx and yy moment contour sub-reports into one report, xx first.
        ''' </summary>
        Public Shared Function PileGroupPileCapMomentContours(ByRef dsIndex As Integer) As XtraReport

            Try
                Dim RB As New XtraReportBuilder()
                RB.addSubreport(0, PileGroupPileCapMxxcontours(dsIndex))
                RB.addSubreport(0, PileGroupPileCapMyycontours(dsIndex))
                Return RB.getReport()

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Adds one 622 by 600 plan image per footing for every stage that is both marked for the
        ''' report and active for that footing. Each image is preceded by a line naming the cap and
        ''' the stage.
        ''' </summary>
        Public Shared Function PileGroupPileCapDXcontours(ByRef dsIndex As Integer) As XtraReport

            Try
                'get design section
                Dim ds As DesignSection = DesignSections(dsIndex)
                If ds.Footings.Count = 0 Then Return Nothing

                Dim RB As New XtraReportBuilder()

                RB.addPageBreak()

                With RB.addLine(SubReport.SECTION_TITLE_LEFT, "PILE CAP- LATERAL MOVEMENTS X-X DIRECTION, DESIGN SECTION: " & ds.Name, SubReport.SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                    .Width = 600
                End With

                DrawMyResults.GetUpperBound(0)

                For Each fshaft As Footing In ds.Footings

                    For np As Integer = 0 To fshaft.IsActive.GetUpperBound(0)
                        ' `And` evaluates both operands. Both are indexed by `np`, so `ds.Stages`
                        ' needs at least as many entries as the footing's `IsActive` array, or the
                        ' method returns Nothing.
                        If ds.Stages(np).IncludeInReport And fshaft.IsActive(np) Then

                            RB.addLine(0, "Lateral cap dx contours pile cap:" & fshaft.Name & ", stage: " & ds.Stages(np).Name, SubReport.SECTION_TEXT_FONT)
                            Dim BM1 As New Bitmap(622, 600)
                            Dim G1 As Graphics = graphics.FromImage(BM1)
                            G1.Clear(Color.White)
                            ' The plan is drawn for stage `np` with True, 1 and 0 as the trailing
                            ' arguments, unlike the input page, which passes False, 0 and 0 at
                            ' stage 0.
                            fshaft.DrawReportPlan(np, G1, 622, 600, ds, True, 1, 0)
                            RB.addImage(0, BM1)

                        End If
                    Next
                Next

                Return RB.getReport()

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Same structure as the x-direction method, with the y-y title and label text. It adds one
        ''' 622 by 600 plan image per active, reported stage of each footing.
        ''' </summary>
        Public Shared Function PileGroupPileCapDYcontours(ByRef dsIndex As Integer) As XtraReport

            Try
                'get design section
                Dim ds As DesignSection = DesignSections(dsIndex)
                If ds.Footings.Count = 0 Then Return Nothing

                Dim RB As New XtraReportBuilder()

                RB.addPageBreak()

                With RB.addLine(SubReport.SECTION_TITLE_LEFT, "PILE CAP- LATERAL MOVEMENTS Y-Y DIRECTION, DESIGN SECTION: " & ds.Name, SubReport.SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                    .Width = 600
                End With

                DrawMyResults.GetUpperBound(0)

                For Each fshaft As Footing In ds.Footings

                    For np As Integer = 0 To fshaft.IsActive.GetUpperBound(0)
                        ' As in the x-direction method, both operands are evaluated and both
                        ' arrays are indexed by `np`.
                        If ds.Stages(np).IncludeInReport And fshaft.IsActive(np) Then

                            RB.addLine(0, "Lateral cap dy contours pile cap:" & fshaft.Name & ", stage: " & ds.Stages(np).Name, SubReport.SECTION_TEXT_FONT)
                            Dim BM1 As New Bitmap(622, 600)
                            Dim G1 As Graphics = graphics.FromImage(BM1)
                            G1.Clear(Color.White)
                            ' Stage `np` is drawn with the same trailing arguments (True, 1, 0) as
                            ' the x-direction contour call.
                            fshaft.DrawReportPlan(np, G1, 622, 600, ds, True, 1, 0)
                            RB.addImage(0, BM1)

                        End If
                    Next
                Next

                Return RB.getReport()

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

    End Class
End Module
