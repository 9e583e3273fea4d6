' Builds DevExpress XtraReport documents for one design section of the shared project: one holds
' only a sketch of a chosen stage, the other a fuller quick summary. Both draw onto bitmaps
' through MOD_DesignSection.UpdateExcavationStages and pass images, text lines and string-grid
' tables to an XtraReportBuilder, whose getReport result is returned. While drawing its sketches,
' the summary temporarily changes shared display settings (DrawMyResults, the Show_ flags,
' ShowInfoOnSideInReports and the section's autoscale options), then restores them. Either
' function returns Nothing when an exception reaches its outer Try.
#Region "Imports"

Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports System.Linq
Imports System.Linq.Enumerable
Imports System.Drawing.Printing
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Drawing
Imports System.Windows.Forms
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports System.Numerics
#End Region

Partial Module Reports

    Partial Public Class SubReport

        ''' <summary>
        ''' returns XtraReport with the sketch of the selected design section and stage
        ''' </summary>
        Public Shared Function quickSummaryScreen(ByVal dsIndex As Integer, ByVal stIndex As Integer) As XtraReport

            ' The builder keeps content in the order it is added; this report gets a single image.
            Dim xrb As New XtraReportBuilder

            ' Any exception while drawing or building ends in Nothing rather than a thrown error,
            ' so callers must handle a missing report.
            Try

                ' The canvas is 622x780 pixels, but the drawing call below is given 570x780, which
                ' leaves a blank strip at the right edge.
                Dim img2 As New Bitmap(622, 780)
                Dim gx As Graphics = Graphics.FromImage(img2)

                Dim mproj As String = MyProjectFilename
                ' Names longer than 60 characters keep their first 5 characters, then "..", then
                ' their last 60 characters. For example, an 80-character name becomes 5 + 2 + 60 =
                ' 67 characters. Names of 60 characters or fewer are used unchanged.
                If mproj.Length > 60 Then mproj = MyProjectFilename.Substring(0, 5) & ".." & MyProjectFilename.Substring(mproj.Length - 60)

                gx.Clear(Color.White)
                Dim ds As DesignSection = MOD_3D_Project.DesignSections(dsIndex)

                ' Draws stage stIndex of the section using the shared view settings, with the
                ' vertical origin at ZoGen minus 50. Passing the section's own MyInfo and GlobalXY
                ' ties the sketch to that section's scaling.
                MOD_DesignSection.UpdateExcavationStages(ds, gx, 570, 780, MOD_3D_Project.DesignSections(dsIndex).Stages(stIndex), MOD_3D_Project.DesignSections(dsIndex).MyInfo, MOD_3D_Project.DesignSections(dsIndex).GlobalXY, stIndex,
                                      XoGen, ZoGen - 50, ShowInfoOnSideInReports, ShowAssumptionsOnBottomReports, True, DrawMyResults, dsIndex, False, False, 0, 0)

                ' Only the Graphics object is released here; the bitmap stays alive so it can be
                ' placed in the report.
                gx.Dispose()

                ' When useInfoRectInSketches is set, the sketch goes through
                ' Utils.insertInfoRectangle. That adds the stage name, engineer, company, owner
                ' and version fields, the shortened project name and today's short date. Otherwise
                ' the bare bitmap is added.
                If useInfoRectInSketches Then
                    xrb.addImage(0, Utils.insertInfoRectangle(img2, MOD_3D_Project.DesignSections(dsIndex).Stages(stIndex).Name, MOD_3D_Project.Project3D.GeneralInfo.Engineer, MOD_3D_Project.Project3D.GeneralInfo.Company,
                                                  Utils.infoRectOwner, Utils.infoRectVersion, mproj, Date.Now.ToShortDateString))
                Else
                    xrb.addImage(0, img2)
                End If

                ' The report holds whatever was added to the builder before this point.
                Return xrb.getReport
            Catch ex As Exception
                Return Nothing
            End Try


        End Function

        ''' <summary>
        ''' returns XtraReport 
        ''' </summary>
        Public Shared Function quickSummary(ByVal dsIndex As Integer, ByVal withSketch As Boolean, ByVal withDiagrams As Boolean) As XtraReport

            ' Report content follows the order of the xrb calls below: title, optional warning,
            ' sketches, then per-pile tables and charts or the pile-cap tables.
            Dim xrb As New XtraReportBuilder

            Try

                Dim ds As DesignSection = MOD_3D_Project.DesignSections(dsIndex)
                ' This defaults to the last stage index. The sketch block replaces it with the
                ' critical stage of the first pile support, and the y-y sketch then reuses that
                ' value.
                Dim lastStage As Integer = ds.Stages.Count - 1

                Dim mproj As String = MyProjectFilename
                If mproj.Length > 60 Then mproj = MyProjectFilename.Substring(0, 5) & ".." & MyProjectFilename.Substring(mproj.Length - 60)

                ' The section name is appended directly to a fixed title in the section title
                ' font.
                xrb.addLine(0, "Quick analysis summary for design section: " & ds.Name, SECTION_TITLE_FONT)

                'sketch with some important information:
                'capacity for each pile location

                'loading in y-y direction (diagram)
                'results for y direction

                'results for each pile location - summary for critical stage, 
                'pile capacity - diagram

                If RunsDX > 0 Then

                    ' Both warning lines are added whenever RunsDX is greater than zero, before
                    ' any sketch or table.
                    xrb.addText(0, "WARNING: Stability analysis 502 detected. Foundation model possibly unsafe.", SECTION_TEXT_FONT)
                    xrb.addText(0, "Please e-mail support@pilehelp.example for help with this model.", SECTION_TEXT_FONT)

                End If

                'first check if load in y-y direction will be included in reports
                Dim hasIncomingLoadInYY As Boolean 'positive y-y direction
                ' Only in pile group mode, stages are scanned using the first pile support's
                ' loads. The scan stops at the first stage where either the maximum or minimum
                ' total Y load is nonzero. The resulting flag later adds a y-y sketch and extra
                ' y-y lateral charts.
                If ds.DaldaDexanalysisMode = FoundationDesignMode.pileGroup Then
                    For st As Integer = 0 To ds.GetNumberOfStages()

                        'check for load in y direction
                        If ds.PileSupports(0).MyLoads.TotalLoadYmax(st) <> 0 Or ds.PileSupports(0).MyLoads.TotalLoadYmin(st) <> 0 Then
                            hasIncomingLoadInYY = True
                            Exit For
                        End If

                    Next
                End If


                ' The sketch block saves every shared setting it changes, so the report drawing
                ' does not alter what the screen shows afterward.
                If withSketch Then

                    'the size of the image (in mm):
                    Dim sizeXmm As Integer = 750
                    ' Worked through: the width 750 and height 650 become a drawing area of
                    ' 650x600. Scaling by 2.5 gives 1875x1625 and 1625x1500, and the two width
                    ' reductions of 100 give a 1775x1625 bitmap with a 1525x1500 drawing area.
                    Dim sizeYmm As Integer = 650

                    Dim MyWidthScreenInchesXL As Integer = sizeXmm - 100
                    Dim MyHeightScreenInchesXL As Integer = sizeYmm - 50

                    'reading the high-resolution printer vs screens scaling factor
                    Dim multiplRes As Double = 2.5
                    Dim res As Integer = 225

                    ' An Integer multiplied by a Double is stored back into an Integer; 650 x 2.5
                    ' = 1625 is exact, so no rounding happens with these values.
                    sizeYmm *= multiplRes
                    sizeXmm *= multiplRes

                    MyHeightScreenInchesXL *= multiplRes
                    MyWidthScreenInchesXL *= multiplRes
                    sizeXmm += -100
                    MyWidthScreenInchesXL += -100

                    Dim img3l As New Bitmap(sizeXmm, sizeYmm)
                    ' Setting 225 dpi makes the large pixel bitmap print at a smaller physical
                    ' size.
                    img3l.SetResolution(res, res)
                    Dim gr As Graphics = Graphics.FromImage(img3l)

                    'show envelopes off for sketch
                    Dim sh_env As Boolean = Show_Envelopes
                    ' This full copy of DrawMyResults lets every entry be restored by the loop
                    ' after drawing, including those changed below.
                    Dim dm_res(DrawMyResults.GetUpperBound(0)) As Boolean
                    For ig As Integer = 0 To DrawMyResults.GetUpperBound(0)
                        dm_res(ig) = DrawMyResults(ig)
                    Next
                    Dim ds_usas As Boolean = ds.GlobalXY.UseAutoScale
                    Dim ds_usasx As Boolean = ds.GlobalXY.UseAutoScaleX
                    Dim ds_usasy As Boolean = ds.GlobalXY.UseAutoScaleY

                    ' Autoscaling is forced on for all axes while the report sketch is drawn; the
                    ' values saved just above are written back after drawing.
                    ds.GlobalXY.UseAutoScale = True
                    ds.GlobalXY.UseAutoScaleX = True
                    ds.GlobalXY.UseAutoScaleY = True

                    Dim savedResultControling As Boolean = Show_ResultControling
                    Dim savedResultCylinder As Boolean = Show_ResultCylinder
                    Dim savedResultPlates As Boolean = Show_ResultPlates
                    Dim savedResultTension As Boolean = Show_ResultTension

                    Dim draw_stageNote As Boolean = DrawMyResults(28)
                    Dim draw_sectionTitle As Boolean = DrawMyResults(24)
                    Dim draw_SideInfo As Boolean = ShowInfoOnSideInReports

                    ' Drawing failures are swallowed here. The bitmap, possibly still blank, is
                    ' added anyway, and the restore steps below still run.
                    Try

                        ' Entries 8 and 13 are turned off and 24 and 28 turned on only for this
                        ' sketch; the copies taken above bring back their previous values.
                        DrawMyResults(8) = False
                        DrawMyResults(13) = False
                        DrawMyResults(24) = True
                        DrawMyResults(28) = True

                        gr.Clear(Color.White)

                        ' The drawing routine reads these shared flags, so they must be set before
                        ' the call below.
                        Show_ResultControling = True

                        'get critical stage and number
                        lastStage = ds.PileSupports(0).MyRes.iSTmaxCHK

                        ' Side information is forced on for the report sketch; its previous value
                        ' is kept in draw_SideInfo.
                        ShowInfoOnSideInReports = True

                        MOD_DesignSection.UpdateExcavationStages(ds, gr, MyWidthScreenInchesXL, MyHeightScreenInchesXL, ds.Stages(lastStage), ds.MyInfo, ds.GlobalXY, lastStage,
                                           XoGen, ZoGen - 50, ShowInfoOnSideInReports, ShowAssumptionsOnBottomReports, True, DrawMyResults, dsIndex, False, False, 0, 0)

                    Catch ex As Exception

                    End Try

                    ' The critical-stage sketch is placed right after the title and any warning.
                    xrb.addImage(0, img3l)



                    'condition for loading in y-y direction
                    If ds.DaldaDexanalysisMode = FoundationDesignMode.pileGroup Then

                        ' The y-y sketch is added only when the scan above found a nonzero Y load
                        ' at some stage.
                        If hasIncomingLoadInYY Then
                            'sketch for summary of loading in y-y direction
                            gr.Clear(Color.White)

                            Try

                                xrb.addText(0, "Summary: Loading in y-y direction", SECTION_TEXT_FONT)

                                ' This call matches the critical-stage call above except that the
                                ' argument after dsIndex is True. It redraws onto the same cleared
                                ' bitmap for the same critical stage.
                                MOD_DesignSection.UpdateExcavationStages(ds, gr, MyWidthScreenInchesXL, MyHeightScreenInchesXL, ds.Stages(lastStage), ds.MyInfo, ds.GlobalXY, lastStage,
                                                   XoGen, ZoGen - 50, ShowInfoOnSideInReports, ShowAssumptionsOnBottomReports, True, DrawMyResults,
                                                   dsIndex, True, False, 0, 0)

                                xrb.addImage(0, img3l)

                            Catch ex As Exception

                            End Try

                        End If

                    End If  'condition for loading in y-y direction

                    gr.Dispose()

                    ' Saved flags are written back once both sketches are done, whether or not
                    ' drawing succeeded.
                    Show_ResultControling = savedResultControling
                    Show_ResultCylinder = savedResultCylinder
                    Show_ResultPlates = savedResultPlates
                    Show_ResultTension = savedResultTension

                    DrawMyResults(28) = draw_stageNote
                    DrawMyResults(24) = draw_sectionTitle
                    ShowInfoOnSideInReports = draw_SideInfo
                    Show_Envelopes = sh_env

                    ' Restoring from the full copy also covers entries 24 and 28, so the array
                    ' ends exactly as it was before the block.
                    For ig As Integer = 0 To DrawMyResults.GetUpperBound(0)
                        DrawMyResults(ig) = dm_res(ig)
                    Next

                    ' Autoscale options are restored so the section's screen view keeps its own
                    ' scaling choice.
                    ds.GlobalXY.UseAutoScale = ds_usas
                    ds.GlobalXY.UseAutoScaleX = ds_usasx
                    ds.GlobalXY.UseAutoScaleY = ds_usasy

                End If 'with sketch

                'next create summary if condition if pile group:
                If ds.DaldaDexanalysisMode = FoundationDesignMode.pileGroup Then

                    ' Each pile support contributes, in order: a critical-stage table, an optional
                    ' settlement table, an optional depth table and optional lateral tables and
                    ' charts.
                    If Not ds.PileSupports Is Nothing Then 'If pile supports are defined

                        Dim pilecounter As Integer = ds.PileSupports.Count - 1

                        For pilecount As Integer = 0 To ds.PileSupports.Count - 1

                            Dim ssummROW As String(,)

                            ' ssummROW is filled by reference with this pile's critical-stage
                            ' grid.
                            ds.PileSupports(pilecount).MyPile.GenerateSummaryCriticalStage(ssummROW, ds, pilecount)

                            ' One column width is created per index of the table's first
                            ' dimension. For example, an upper bound of 4 gives five widths of 80
                            ' each.
                            Dim widthPrintsummROW(ssummROW.GetUpperBound(0)) As Integer

                            For icolumn = 0 To widthPrintsummROW.GetUpperBound(0)
                                widthPrintsummROW(icolumn) = 80
                            Next

                            xrb.addSpace(10)
                            Dim msg3 As String = "Table: Analysis summary for pile for critical stages"
                            ' The title wording depends on whether the first pile support is
                            ' helical, so every pile in the loop gets the same title.
                            If Not ds.PileSupports(0).IsHelical Then
                                msg3 = "Table: Analysis summary for pile - critical stages"
                            End If
                            xrb.addLine(0, msg3, MyFontLarge)
                            xrb.addTable(0, widthPrintsummROW, ssummROW, BorderSide.All, MyFontMedium, 2, True)
                            ' ssummROW is cleared so the Nothing check after the settlement call
                            ' shows whether that generator produced a table; if it did not, the
                            ' table is skipped.
                            ssummROW = Nothing

                            'settlement table insert for single pile at location after the summary?
                            ds.PileSupports(pilecount).MyRes.GenerateSummaryPYresponse(ssummROW, ds.PileSupports, pilecount, ds.GetNumberOfStages())
                            If Not ssummROW Is Nothing Then
                                widthPrintsummROW = New Integer(ssummROW.GetUpperBound(0)) {}

                                For icolumn = 0 To widthPrintsummROW.GetUpperBound(0)
                                    widthPrintsummROW(icolumn) = 80
                                Next

                                xrb.addSpace(10)
                                xrb.addLine(0, "Table: Settlement analysis result summary", MyFontLarge)
                                xrb.addTable(0, widthPrintsummROW, ssummROW, BorderSide.All, MyFontMedium, 2, True)

                            End If


                            'group depth summary
                            If ds.PileSupports(pilecount).MyRes.Zdepth Is Nothing Then
                            Else

                                'the group depth summary

                                'load summary for all stages into table ssumROW
                                ds.PileSupports(pilecount).MyRes.GenerateDepthCapacityTable(ssummROW, ds.PileSupports(pilecount).MyPile)

                                widthPrintsummROW = New Integer(ssummROW.GetUpperBound(0)) {}

                                For icolumn = 0 To widthPrintsummROW.GetUpperBound(0)
                                    widthPrintsummROW(icolumn) = 80
                                Next

                                xrb.addSpace(10)
                                xrb.addLine(0, "Table: Depth vs. capacity summary", MyFontLarge)
                                xrb.addTable(0, widthPrintsummROW, ssummROW, BorderSide.All, MyFontMedium, 2, True)

                            End If

                            'insert summary for lateral results if performed
                            If ds.LateralAnalysisToBePerformed Then

                                ' ssummROW is cleared again before the lateral generator fills it,
                                ' so it does not still hold the previous table.
                                ssummROW = Nothing
                                ds.PileSupports(pilecount).MyRes.GenerateLateralPY_ResultTable(ssummROW, ds)

                                widthPrintsummROW = New Integer(ssummROW.GetUpperBound(0)) {}

                                For icolumn = 0 To widthPrintsummROW.GetUpperBound(0)
                                    widthPrintsummROW(icolumn) = 80
                                Next

                                xrb.addSpace(10)
                                xrb.addLine(0, "Table: Lateral pile analysis results", MyFontLarge)
                                xrb.addTable(0, widthPrintsummROW, ssummROW, BorderSide.All, MyFontMedium, 2, True)

                                ' For push-over results, each chart control is rendered to an
                                ' image and drawn 50 pixels from the left on a 700x500 white
                                ' canvas, which is then added. The same canvas is cleared and
                                ' reused for each chart.
                                If ds.PushOverLateralAnalysisToBePerformed Then
                                    Dim MyHeightScreenInches As Integer = 500
                                    Dim SizeXSketch As Integer = 700

                                    Dim objImg As Bitmap = New Bitmap(SizeXSketch, MyHeightScreenInches)

                                    Dim canvas As Graphics = Graphics.FromImage(objImg)
                                    'set fonts and placements of text in the control:
                                    Dim picker As New correlationControl.CorrelationValuePicker

                                    ' The control is 400 pixels high, so the lower 100 pixels of
                                    ' the 500-pixel canvas stay white.
                                    picker.Height = MyHeightScreenInches - 100
                                    picker.Width = SizeXSketch
                                    picker.GraphControl.GraphPane.Border.IsVisible = False
                                    picker.GraphControl.GraphPane.Border.IsVisible = False

                                    'correlation pile axis:

                                    ds.PileSupports(pilecount).MyRes.UpdateCorrelationControlPYlateralAllStages(picker, False)
                                    ' GetImage is called only after the chart has been filled with
                                    ' data, so the snapshot includes the curves.
                                    Dim screenImage As Image = picker.GraphControl.GetImage()
                                    canvas.Clear(Color.White)
                                    canvas.DrawImage(screenImage, 50, 0)
                                    xrb.addImage(0, objImg)
                                    canvas.Clear(Color.White)

                                    Dim pickerM As New correlationControl.CorrelationValuePicker
                                    pickerM.Height = MyHeightScreenInches - 100
                                    pickerM.Width = SizeXSketch
                                    pickerM.GraphControl.GraphPane.Border.IsVisible = False
                                    pickerM.GraphControl.GraphPane.Border.IsVisible = False

                                    'correlation pile axis:

                                    ds.PileSupports(pilecount).MyRes.UpdateCorrelationControlPMlateralAllStages(pickerM, False)
                                    ' The PM chart goes through the same render-and-draw steps as
                                    ' the PY chart above.
                                    screenImage = pickerM.GraphControl.GetImage()
                                    canvas.Clear(Color.White)
                                    canvas.DrawImage(screenImage, 50, 0)
                                    xrb.addImage(0, objImg)

                                    ' When there is y-y load, the PY and PM charts are drawn again
                                    ' with the True flag, giving four charts instead of two.
                                    If hasIncomingLoadInYY Then

                                        picker.GraphControl.GraphPane.Border.IsVisible = False
                                        picker.GraphControl.GraphPane.Border.IsVisible = False


                                        'correlation pile axis:
                                        ds.PileSupports(pilecount).MyRes.UpdateCorrelationControlPYlateralAllStages(picker, True)
                                        Dim screenImageX As Image = picker.GraphControl.GetImage()

                                        canvas.Clear(Color.White)
                                        canvas.DrawImage(screenImageX, 50, 0)
                                        xrb.addImage(0, objImg)
                                        canvas.Clear(Color.White)


                                        pickerM.Height = MyHeightScreenInches - 100
                                        pickerM.Width = SizeXSketch

                                        pickerM.GraphControl.GraphPane.Border.IsVisible = False
                                        pickerM.GraphControl.GraphPane.Border.IsVisible = False

                                        'correlation pile axis:
                                        ds.PileSupports(pilecount).MyRes.UpdateCorrelationControlPMlateralAllStages(pickerM, True)
                                        screenImageX = pickerM.GraphControl.GetImage()

                                        canvas.Clear(Color.White)
                                        canvas.DrawImage(screenImageX, 50, 0)
                                        xrb.addImage(0, objImg)

                                    End If

                                    ' The canvas is released only after its last use; the chart
                                    ' controls are not disposed here.
                                    canvas.Dispose()

                                End If

                            End If

                        Next


                    End If  'pile groups should be drawn or performed




                Else  'condition for piles or pile groups
                    ' This branch is taken when the section is not in pile group mode. It needs
                    ' non-negative critical footing and critical pile indices; otherwise no tables
                    ' or plan are added.
                    If ds.iCritFoot >= 0 And ds.iCritFTpile >= 0 Then


                        'generate summary at critical stage
                        Dim ssummROW As String(,)

                        ' The group capacity table comes from the critical footing's results and
                        ' is skipped when the generator returns Nothing.
                        ssummROW = ds.Footings(ds.iCritFoot).RES.GenerateStageOveralGroupCapacity(True, ds.ProjectInfo, ds)

                        If Not ssummROW Is Nothing Then

                            Dim widthPrintsummROW(ssummROW.GetUpperBound(0)) As Integer

                            For icolumn = 0 To widthPrintsummROW.GetUpperBound(0)
                                ' Pile-cap tables use columns 70 wide, except the last cap table,
                                ' which uses 80.
                                widthPrintsummROW(icolumn) = 70
                            Next

                            xrb.addSpace(10)
                            xrb.addLine(0, "Table: Pile group capacity summary, pile cap " & ds.Footings(ds.iCritFoot).Name, MyFontLarge)
                            xrb.addTable(0, widthPrintsummROW, ssummROW, BorderSide.All, MyFontMedium, 2, True)

                        End If


                        ' insert pile group plan here:

                        Dim img_plan As System.Drawing.Bitmap = New System.Drawing.Bitmap(622, 500)
                        ' A 622x500 plan of the critical pile cap is drawn on a white background
                        ' and added between the capacity and critical-pile tables.
                        Dim gxl As Graphics = Graphics.FromImage(img_plan)
                        gxl.Clear(Color.White)

                        ds.Footings(ds.iCritFoot).DrawReportPlan(0, gxl, 622, 500,
                                                            ds, False, 0, 0)

                        xrb.addImage(0, img_plan)

                        ' The critical pile summary is taken from the footing itself rather than
                        ' from its RES results.
                        ssummROW = ds.Footings(ds.iCritFoot).GeneratePileCriticalSummary(ds.ProjectInfo)
                        If Not ssummROW Is Nothing Then
                            Dim widthPrintsummROW(ssummROW.GetUpperBound(0)) As Integer

                            For icolumn = 0 To widthPrintsummROW.GetUpperBound(0)
                                widthPrintsummROW(icolumn) = 70
                            Next

                            xrb.addSpace(10)
                            xrb.addLine(0, "Table: Pile critical results summary, pile cap " & ds.Footings(ds.iCritFoot).Name, MyFontLarge)
                            xrb.addTable(0, widthPrintsummROW, ssummROW, BorderSide.All, MyFontMedium, 2, True)

                        End If

                        'the critical pile cap insert

                        ssummROW = ds.Footings(ds.iCritFoot).RES.GenerateStageSummaryOnlyCap(True, ds.ProjectInfo, False)
                        ' The cap-only stage summary is added last, and only when the generator
                        ' returns a grid.
                        If Not ssummROW Is Nothing Then

                            'draw table if rows are not empty or something went wrong
                            Dim widthPrintsummROW(ssummROW.GetUpperBound(0)) As Integer

                            For icolumn = 0 To widthPrintsummROW.GetUpperBound(0)
                                widthPrintsummROW(icolumn) = 80
                            Next
                            xrb.addSpace(10)

                            xrb.addLine(0, "Table: Pile cap results summary, pile cap " & ds.Footings(ds.iCritFoot).Name, MyFontLarge)
                            xrb.addTable(0, widthPrintsummROW, ssummROW, BorderSide.All, MyFontMedium, 2, True)
                        End If


                    End If 'pile group condition
                End If  'condition for piles or pile groups

                ' Whatever was added before this point forms the report, even if some optional
                ' parts were skipped.
                Return xrb.getReport

            Catch ex As Exception
                ' Any unhandled failure in building the summary gives Nothing, with no partial
                ' report.
                Return Nothing
            End Try


        End Function


    End Class


End Module
