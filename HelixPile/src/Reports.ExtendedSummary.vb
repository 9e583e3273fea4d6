' Builds an extended analysis summary report for one design section by appending lines, images,
' tables and subreports to an XtraReportBuilder in a fixed order, then returning the finished
' report. An optional sketch is drawn into a bitmap through UpdateExcavationStages. Because that
' call reads shared display flags, the DrawMyResults array and the section's auto-scale settings,
' those values are copied first, overridden, and written back afterwards. Which tables follow
' depends on DaldaDexanalysisMode: mode 0 produces per-pile and first-pile tables, while other
' modes show section data for the first non-helical footing pile. Lateral tables and pushover
' graphs come last, and any exception anywhere makes the function return Nothing.
Imports DevExpress.XtraReports.UI
Imports HelixPile.MODgraphs
Imports HelixPile.mod_graphSupport
Imports HelixPile.MODsectionPile
Imports HelixPile.MODstratigraphy
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Clipper
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Footings
Imports HelixPile.MOD_Math
Imports HelixPile.MOD_PileClass
Imports HelixPile.MOD_StageClass
Imports HelixPile.ModCoordinateTransform
Imports HelixPile.ModGeneralFunctions
Imports HelixPile.ModMain
Imports HelixPile.ModStringFunctions
Imports Clipper2Lib
Imports System.Drawing.Imaging
Imports DevExpress.XtraPrinting
Imports System.Drawing.Drawing2D
Imports System.Security.Cryptography
Imports HelixPile.MODhorizontalCalculations
Imports HelixPile.WindowPileSingleEdit
Imports HelixPile.ModModelMain
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_Helical

Imports HelixPile.MOD_HelicalPileAnalysisSettings

Partial Module Reports

    Partial Public Class SubReport

        ''' <summary>
        ''' Returns a finished XtraReport for DesignSections(dsIndex), or Nothing if any step
        ''' throws, including an out-of-range dsIndex. withSketch adds the drawn section image and
        ''' the assumptions table.
        ''' </summary>
        Public Shared Function ExtendedSummary(dsIndex As Integer,
                                           withSketch As Boolean,
                                           withDiagrams As Boolean) As DevExpress.XtraReports.UI.XtraReport

            ' Every report element is appended to this builder in call order, so the order of the
            ' add calls below is the order of the report.
            Dim _mainReport As XtraReportBuilder = New XtraReportBuilder
            ' The outer Try makes any failure, such as an empty PileSupports list or a generator
            ' leaving results1 unset, end the whole report with Nothing instead of returning a
            ' partial one.
            Try


                Dim ds0 As DesignSection
                Dim DS_BLOCK_END As Integer
                Dim myFileName As String
                Dim myText As String
                Dim results1(,) As String

                ds0 = DesignSections(dsIndex)

                ' Starts as the index of the last stage. In the sketch branch it is replaced by
                ' the first pile support's iSTmaxCHK stage.
                DS_BLOCK_END = ds0.Stages.Count - 1

                myFileName = MyProjectFilename

                If myFileName.Length > 60 Then myFileName = MyProjectFilename.Substring(0, 5) +
                ".." + MyProjectFilename.Substring(myFileName.Length - 60)

                _mainReport.addLine(0, "Analysis summary for design section: " + ds0.Name, SECTION_TITLE_FONT)

                ' When RunsDX is positive, two warning lines are placed right under the title,
                ' before any sketch or table.
                If RunsDX > 0 Then
                    _mainReport.addText(0, "WARNING: Stability analysis 502 detected. Foundation model possibly unsafe.", SECTION_TEXT_FONT)
                    _mainReport.addText(0, "Please e-mail support@helpdesk.example for help with this model.", SECTION_TEXT_FONT)
                End If

            If withSketch Then

                Dim nP As Integer = ds0.PileSupports.Count
                ' nP is the number of pile supports.
                Dim OvrH As Double = (600 - (nP - 1) * 200)

                Dim ratio As Double = 2.5 ' 1= NOT SUITable for reports 4 = for high resolutions only 
                Dim pageResolution As Integer = 225 'Pixels/Inch
                Dim higth As Integer
                Dim width As Integer
                Dim whigth As Integer
                Dim wwidth As Integer

                Dim myImage As Bitmap
                Dim graphics5 As Graphics
                ' A4Size = 595 x 841 ->720 x 500
                ' B4Size = 729 x 1032 0> 720 x 500

                higth = 750
                'dev ex doesn=t support images>30cm (Lh=716)/ im/k
                width = 660

                ' A 25-unit margin is taken off each side before scaling, and the reduced size is
                ' what UpdateExcavationStages draws into.
                wwidth = width - 25
                whigth = higth - 25

                ' The scale factor of 2.5 turns 660 x 750 units into 1650 x 1875 pixels. The
                ' margins become 635 x 2.5 = 1587.5 and 725 x 2.5 = 1812.5, and assigning those to
                ' Integer rounds them to 1588 and 1812.
                width = width * ratio  'pixels of image
                higth = higth * ratio

                wwidth = wwidth * ratio  'pixels of image
                whigth = whigth * ratio

                ' The arguments are passed as (width: higth, height: width), so the bitmap is 1875
                ' wide and 1650 high. The 270-degree rotation later turns it into a 1650 x 1875
                ' portrait image.
                myImage = New Bitmap(higth, width)
                ' At 225 pixels per inch the final image measures 1650/225 ≈ 7.33 in by 1875/225 ≈
                ' 8.33 in.
                myImage.SetResolution(pageResolution, pageResolution)
                graphics5 = Graphics.FromImage(myImage)

                Dim showEnvelope As Boolean = Show_Envelopes


                ' Same bounds as the shared DrawMyResults array. The copy lets the global be
                ' restored element by element after drawing, since the drawing call receives the
                ' global array itself.
                Dim DrawMyResult(Ubound(DrawMyResults)) As Boolean

                For i = 0 To Ubound(DrawMyResults)
                    DrawMyResult(i) = DrawMyResults(i)
                Next

                ' The three auto-scale flags are saved here, forced on for the sketch, and written
                ' back from temp1..temp3 once drawing is done.
                Dim temp1 = ds0.GlobalXY.UseAutoScale
                Dim temp2 = ds0.GlobalXY.UseAutoScaleX
                Dim temp3 = ds0.GlobalXY.UseAutoScaleY
                ds0.GlobalXY.UseAutoScale = True
                ds0.GlobalXY.UseAutoScaleX = True
                ds0.GlobalXY.UseAutoScaleY = True

                ' Snapshot of the shared result-display flags, restored after drawing so the
                ' report leaves them as it found them.
                Dim tempShowContr As Boolean = Show_ResultControling
                Dim tempshowCyl As Boolean = Show_ResultCylinder
                Dim tempShowPl As Boolean = Show_ResultPlates
                Dim tempShowTen As Boolean = Show_ResultTension
                Dim tempShowAssumptions As Boolean = Show_Assumptions

                ' The inner Try swallows drawing errors. The globals are still restored and the
                ' image, possibly blank white, is still added to the report.
                Try

                    graphics5.Clear(Color.White)

                    Show_ResultControling = True

                    ' The sketch shows the stage stored in the first pile support's iSTmaxCHK. The
                    ' assumptions table below reuses this same index, so both refer to one stage.
                    DS_BLOCK_END = ds0.PileSupports(0).MyRes.iSTmaxCHK

                    ShowInfoOnSideInReports = True
                    Show_Assumptions = False

                    Dim myStage = ds0.Stages(DS_BLOCK_END)

                    ' The drawing works on the full bitmap through graphics5, using the
                    ' margin-reduced pixel sizes whigth and wwidth.
                    UpdateExcavationStages(ds0, graphics5, whigth, wwidth, myStage, ds0.ProjectInfo, ds0.GlobalXY,
                                           DS_BLOCK_END, 50, 100, ShowInfoOnSideInReports, False, False, DrawMyResults,
                                           dsIndex, False, False, 0, 0)

                Catch ex As Exception

                End Try
                ' The Graphics object is released before the bitmap is rotated and handed to the
                ' builder.
                graphics5.Dispose()

                Show_Assumptions = tempShowAssumptions

                Show_ResultControling = tempShowContr
                Show_ResultCylinder = tempshowCyl
                Show_ResultPlates = tempShowPl
                Show_ResultTension = tempShowTen

                Show_Envelopes = showEnvelope
                For i = 0 To Ubound(DrawMyResults)
                    DrawMyResults(i) = DrawMyResult(i)
                Next

                ds0.GlobalXY.UseAutoScale = temp1
                ds0.GlobalXY.UseAutoScaleX = temp2
                ds0.GlobalXY.UseAutoScaleY = temp3

                ' Rotating by 270 degrees turns the 1875 x 1650 drawing into a 1650 x 1875 upright
                ' page image.
                myImage.RotateFlip(RotateFlipType.Rotate270FlipNone)
                If useInfoRectInSketches Then
                    _mainReport.addImage(0, myImage)
                Else
                    _mainReport.addImage(0, myImage)
                End If

                        ' This title and table stay inside the withSketch block, so without a
                        ' sketch no assumptions table is printed.
                        _mainReport.addLine(0, "Table: Basic analysis assumptions Stage:" + ds0.Stages(DS_BLOCK_END).Name, MyFontLarge)

                ' Fills results1 for stage DS_BLOCK_END. Its first dimension is then used as the
                ' column count.
                ds0.Stages(DS_BLOCK_END).HelicalSettings.Generate_AssumptionsQuickTable(results1, DS_BLOCK_END, ds0, MyFontMedium, ds0.PileSupports(0))

                        ' One width per index along dimension 0. For example, an upper bound of 3
                        ' gives four columns of 250 each.
                        Dim ColumnSizes1(results1.GetUpperBound(0)) As Integer
                        For i = 0 To ColumnSizes1.GetUpperBound(0)
                            ColumnSizes1(i) = 250
                        Next

                        _mainReport.addTable(0, ColumnSizes1, results1, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)

                    End If

                    ' Mode 0 reports the section's pile supports directly. Any other mode takes
                    ' the footing branch after Else.
                    If ds0.DaldaDexanalysisMode = 0 Then

                    If ds0.PileSupports.Count > 0 Then

                        ' Each pile support gets its own critical-stage table, settlement table
                        ' and, when enabled, depth table, in that order.
                        For pileIndex = 0 To ds0.PileSupports.Count - 1

                            ds0.PileSupports(pileIndex).MyPile.GenerateSummaryCriticalStage(results1, ds0, pileIndex)


                            Dim ColumnSizes0(results1.GetUpperBound(0)) As Integer
                            For i = 0 To ColumnSizes0.GetUpperBound(0)
                                ColumnSizes0(i) = 80
                            Next

                            ' Only the title depends on IsHelical; the table layout is the same
                            ' for both kinds of pile.
                            If ds0.PileSupports(pileIndex).IsHelical Then
                                _mainReport.addLine(0, "Table: Analysis summary for helical pile for critical stages", MyFontLarge)
                            Else
                                _mainReport.addLine(0, "Table: Analysis summary for pile critical - critical stages", MyFontLarge)
                            End If

                            _mainReport.addTable(0, ColumnSizes0, results1, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)
                            ' results1 is cleared so that the Is Nothing check below reflects only
                            ' what GenerateSummaryPYresponse produced, not the previous table.
                            results1 = Nothing

                            ds0.PileSupports(pileIndex).MyRes.GenerateSummaryPYresponse(results1, ds0.PileSupports, pileIndex, ds0.GetNumberOfStages)


                            If Not results1 Is Nothing Then

                                Dim ColumnSizes2(results1.GetUpperBound(0)) As Integer
                                For i = 0 To ColumnSizes2.GetUpperBound(0)
                                    ColumnSizes2(i) = 120
                                Next

                                _mainReport.addLine(0, "Table: Settlement analysis result summary", MyFontLarge)
                                _mainReport.addTable(0, ColumnSizes2, results1, DevExpress.XtraPrinting.BorderSide.All, MyFontMedium, 2, True)
                            End If


                            ' The depth-analysis switch is read from the first stage's settings,
                            ' and a table is added only for piles whose Zdepth results exist.
                            If ds0.Stages(0).HelicalSettings.PerformDepthAnalysis Then
                                If Not ds0.PileSupports(pileIndex).MyRes.Zdepth Is Nothing Then
                                    ds0.PileSupports(pileIndex).MyRes.GenerateDepthCapacityTable(results1, ds0.PileSupports(pileIndex).MyPile)


                                    Dim ColumnSizes3(results1.GetUpperBound(0)) As Integer
                                    For i = 0 To ColumnSizes3.GetUpperBound(0)
                                        ColumnSizes3(i) = 80
                                    Next

                                    _mainReport.addSpace(10)

                                    _mainReport.addLine(0, "Table: Depth vs. capacity summary", MyFontLarge)
                                    _mainReport.addTable(0, ColumnSizes3, results1, DevExpress.XtraPrinting.BorderSide.All, MyFontMedium, 2, True)

                                End If
                            End If

                        Next


                        ' From here on only the first pile support is used: its section data, the
                        ' design and ultimate all-stage tables, plate tables and corrosion table.
                        Dim mainSubreport As DevExpress.XtraReports.UI.XtraReport = PileSectionData(ds0.PileSupports(0).MyPile, True)
                        _mainReport.addSubreport(0, mainSubreport)

                        Dim pileString As String = "Helical pile"
                        If Not ds0.PileSupports(0).IsHelical Then
                            pileString = "Pile"
                        End If

                        ' The design-value table uses a row-spacing argument of 3, where the other
                        ' tables pass 2.
                        ds0.PileSupports(0).MyPile.GenerateSummaryTableAllStages(results1, ds0, 0)

                        Dim ColumnSizes1(results1.GetUpperBound(0)) As Integer
                        For i = 0 To ColumnSizes1.GetUpperBound(0)
                            ColumnSizes1(i) = 80
                        Next

                        _mainReport.addSpace(10)
                        _mainReport.addLine(0, "Table: " + pileString + " analysis summary for all stages (Design values)", MyFontLarge)
                        _mainReport.addTable(0, ColumnSizes1, results1, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 3, True)

                        ' ReDim resizes ColumnSizes1 to the new table's column count, since this
                        ' table may be wider or narrower than the previous one.
                        ds0.PileSupports(0).MyPile.GenerateSummaryTableAllStagesUltimate(results1, ds0, 0)
                        ReDim ColumnSizes1(results1.GetUpperBound(0))
                        For i = 0 To ColumnSizes1.GetUpperBound(0)
                            ColumnSizes1(i) = 80
                        Next
                        _mainReport.addSpace(10)
                        _mainReport.addLine(0, "Table: " + pileString + "  analysis summary for all stages (Ultimate values)", MyFontLarge)
                        _mainReport.addTable(0, ColumnSizes1, results1, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)
                        results1 = Nothing

                        ' Plate results are first shown for the stage stored in iSTmaxGEOcomp. For
                        ' non-helical piles the title changes to end bearing.
                        Dim plateStage As Integer = ds0.PileSupports(0).MyRes.iSTmaxGEOcomp
                        ds0.PileSupports(0).MyPile.GenerateSummaryTable_IndividualPlates(results1, ds0, plateStage, ds0.PileSupports(0).MyRes)

                            If Not results1 Is Nothing Then

                                ReDim ColumnSizes1(results1.GetUpperBound(0))
                                For i = 0 To ColumnSizes1.GetUpperBound(0)
                                    ColumnSizes1(i) = 60
                                Next
                                _mainReport.addSpace(10)
                                pileString = "Table: Individual plate results stage for compression: "
                                If ds0.PileSupports(0).IsHelical = False Then pileString = "Table: End bearing results: "
                                _mainReport.addLine(0, pileString + ds0.Stages(plateStage).Name, MyFontLarge)
                                _mainReport.addTable(0, ColumnSizes1, results1, DevExpress.XtraPrinting.BorderSide.All, MyFontMedium, 2, True)
                            End If

                            ' A second plate table is added only when the tension stage
                            ' iSTmaxGEOtension differs from the compression stage and the pile is
                            ' helical. For example, if both are stage 4, only one table appears.
                            If ds0.PileSupports(0).MyRes.iSTmaxGEOtension <> plateStage Then
                                results1 = Nothing
                                plateStage = ds0.PileSupports(0).MyRes.iSTmaxGEOtension

                                If ds0.PileSupports(0).IsHelical Then

                                    ds0.PileSupports(0).MyPile.GenerateSummaryTable_IndividualPlates(results1, ds0, plateStage, ds0.PileSupports(0).MyRes)

                                    If Not results1 Is Nothing Then

                                        ReDim ColumnSizes1(results1.GetUpperBound(0))
                                        For i = 0 To ColumnSizes1.GetUpperBound(0)
                                            ColumnSizes1(i) = 60
                                        Next
                                    _mainReport.addSpace(10)
                                    _mainReport.addLine(0, "Table: Individual plate results stage for tension: " + ds0.Stages(plateStage).Name, MyFontLarge)
                                    _mainReport.addTable(0, ColumnSizes1, results1, DevExpress.XtraPrinting.BorderSide.All, MyFontMedium, 2, True)
                                End If
                                End If
                            End If

                            If ds0.PileSupports(0).IsHelical Then
                                ' Corrosion losses are reported only for helical piles. The last
                                ' column is widened to 200, while every other column stays at 100.
                                ds0.PileSupports(0).MyPile.GenerateSummaryCorrosionLosses(results1, ds0, ds0.PileSupports(0).MyRes)

                                ReDim ColumnSizes1(results1.GetUpperBound(0))
                                For i = 0 To ColumnSizes1.GetUpperBound(0)
                                    ColumnSizes1(i) = 100
                                Next
                                ColumnSizes1(ColumnSizes1.GetUpperBound(0)) = 200

                            _mainReport.addSpace(10)
                            _mainReport.addLine(0, "Table: Corrosion loss results", MyFontLarge)
                            _mainReport.addTable(0, ColumnSizes1, results1, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)
                            End If


                        End If

                Else
                    ' this is a foundation design section

                    Dim pileList As New List(Of Integer)
                    ' Holds the first non-helical footing pile met while scanning the footings in
                    ' order. It is the only one whose section data is printed.
                    Dim sectionPile As FootingPile = Nothing
                    For Each f0 In ds0.Footings
                        For Each p0 In f0.Piles
                            If p0.MyPile.IsHelical = False Then
                                If sectionPile Is Nothing Then sectionPile = p0
                                ' Every section of each non-helical pile adds its NonHelicalIndex,
                                ' so pileList can hold repeats before duplicates are removed.
                                For Each section0 In p0.MyPile.MyPile.Li
                                    pileList.Add(section0.NonHelicalIndex)
                                Next
                            End If
                        Next
                    Next

                    If pileList.Count > 0 Then
                        ListRemoveDuplicates(pileList)

                        ' Only the first non-helical pile found is shown. The list serves to decide
                        ' whether any non-helical section exists.
                        Dim mainSubreport As DevExpress.XtraReports.UI.XtraReport = PileSectionData(sectionPile.MyPile.MyPile, True)
                        _mainReport.addSubreport(0, mainSubreport)
                    End If

                End If

                ' Lateral tables are produced only in mode 0 and only for the first pile support.
                ' Because And does not short-circuit, LateralAnalysisToBePerformed is called even
                ' when the mode is not 0.
                If ds0.LateralAnalysisToBePerformed() And ds0.DaldaDexanalysisMode = 0 Then
                    results1 = Nothing
                    ds0.PileSupports(0).MyRes.GenerateLateralPY_ResultTable(results1, ds0)

                    ' Column widths use the same pattern as the other tables: one 80-unit entry
                    ' per index of dimension 0.
                    Dim ColumnSizes4(results1.GetUpperBound(0)) As Integer
                    For i = 0 To ColumnSizes4.GetUpperBound(0)
                        ColumnSizes4(i) = 80
                    Next
                    _mainReport.addSpace(10)
                    _mainReport.addLine(0, "Table: Lateral pile analysis results", MyFontLarge)
                    _mainReport.addTable(0, ColumnSizes4, results1, DevExpress.XtraPrinting.BorderSide.All, MyFontMedium, 2, True)

                    If ds0.PushOverLateralAnalysisToBePerformed() Then

                        ' The graphs render into 700 x 500 bitmaps. Each graph control is set 100
                        ' pixels shorter than the bitmap and drawn at the top-left corner after
                        ' the bitmap is cleared to white.
                        Dim pHeightMA As Integer = 500
                        Dim pWidthMA As Integer = 700

                        Dim myImage As Image
                        Dim newImage As New Bitmap(pWidthMA, pHeightMA)

                        Dim graphics1 As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(newImage)

                        Dim correlationGraph = New correlationControl.CorrelationValuePicker
                        correlationGraph.Height = pHeightMA - 100
                        correlationGraph.Width = pWidthMA
                        correlationGraph.GraphTitle = "Lateral pile load vs. horizontal displacement x-x"
                        correlationGraph.GraphControl.GraphPane.Border.IsVisible = False

                        ' The second argument is False for the graph titled x-x and True for the
                        ' one titled y-y.
                        ds0.PileSupports(0).MyRes.UpdateCorrelationControlPYlateralAllStages(correlationGraph, False)

                        ' The image returned by GetImage is disposed right after it is copied into
                        ' newImage.
                        myImage = correlationGraph.GraphControl.GetImage()
                        graphics1.Clear(Color.White)
                        graphics1.DrawImage(myImage, 0, 0)
                        myImage.Dispose()

                        _mainReport.addImage(0, newImage)

                        ' for Mx
                        Dim newImageMx As New Bitmap(pWidthMA, pHeightMA)

                        ' graphicsX stays open after the Mx graph so the My graph can be drawn
                        ' onto newImageMx, and it is disposed only after that.
                        Dim graphicsX As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(newImageMx)
                        Dim correlationGraphX = New correlationControl.CorrelationValuePicker

                        correlationGraphX.GraphTitle = "Max. bending moment Mx vs. Lateral pile load Fx"
                        correlationGraphX.Height = pHeightMA - 100
                        correlationGraphX.Width = pWidthMA
                        correlationGraphX.GraphControl.GraphPane.Border.IsVisible = False
                        correlationGraphX.GraphControl.GraphPane.Border.IsVisible = False

                        ds0.PileSupports(0).MyRes.UpdateCorrelationControlPMlateralAllStages(correlationGraphX, False)

                        Dim myImageX As Image = correlationGraphX.GraphControl.GetImage()
                        graphicsX.Clear(Color.White)
                        graphicsX.DrawImage(myImageX, 0, 0)
                        myImageX.Dispose()

                        _mainReport.addImage(0, newImageMx)


                        ' The same control and bitmap are reused for the y-y graph: newImage is
                        ' cleared and redrawn, then added to the report again.
                        correlationGraph.GraphTitle = "Lateral pile load vs. horizontal displacement y-y"
                        correlationGraph.GraphControl.GraphPane.Border.IsVisible = False

                        ds0.PileSupports(0).MyRes.UpdateCorrelationControlPYlateralAllStages(correlationGraph, True)

                        myImage = correlationGraph.GraphControl.GetImage()
                        graphics1.Clear(Color.White)
                        graphics1.DrawImage(myImage, 0, 0)
                        myImage.Dispose()
                        ' graphics1 is released only after its second use on newImage.
                        graphics1.Dispose()

                        _mainReport.addImage(0, newImage)

                        ' for My
                        correlationGraphX.GraphTitle = "Max. bending moment My vs. Lateral pile load Fy"
                        correlationGraphX.Height = pHeightMA - 100
                        correlationGraphX.Width = pWidthMA
                        correlationGraphX.GraphControl.GraphPane.Border.IsVisible = False
                        correlationGraphX.GraphControl.GraphPane.Border.IsVisible = False

                        ds0.PileSupports(0).MyRes.UpdateCorrelationControlPMlateralAllStages(correlationGraphX, True)

                        myImageX = correlationGraphX.GraphControl.GetImage()
                        graphicsX.Clear(Color.White)
                        graphicsX.DrawImage(myImageX, 0, 0)
                        myImageX.Dispose()
                        ' graphicsX is released only after both moment graphs have been drawn.
                        graphicsX.Dispose()

                        _mainReport.addImage(0, newImageMx)

                    End If

                End If

                ' Reached only when every step above has succeeded; otherwise the Catch returns
                ' Nothing.
                Return _mainReport.getReport()

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

    End Class

End Module
