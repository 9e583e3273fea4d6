' Builds report sections of per-stage pile sketches for one design section: a failure-mode report
' and a lateral-analysis report, plus a wrapper that joins the x-axis and y-axis lateral reports.
' Each builder walks the section's stages and skips those not flagged IncludeInReport. For each
' remaining stage it saves the shared display flags in ModMain and MOD_Helical, sets its own
' values, and draws two panels side by side into bitmaps through the MOD_DesignSection drawing
' routines. The bitmaps go to an XtraReportBuilder, and a Finally block puts the flags back. The
' MOD_Helical flags are switched between drawing calls, so the order of those assignments and
' calls decides which combination each panel is drawn under.
Imports System.Drawing.Imaging
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraExport
Imports System.Drawing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.Utils

Partial Module Reports


    Partial Public Class SubReport


        ''' <summary>
        ''' Returns a report with failure mode sketches of a pile for each stage included in the report.
        ''' </summary>
        ''' <param name="dsIndex">design section index from 3D project</param>
        ''' <param name="iH">Index of pile support for given design section</param>
        Public Shared Function stageSketchesFailureModes(ByRef dsIndex As Integer, ByRef iH As Integer) As DevExpress.XtraReports.UI.XtraReport
            ' One builder collects the page break, title, warnings and every stage image, so the
            ' whole result is a single report returned at the end.
            Dim xrb As New XtraReportBuilder
            Dim subGraphWidth As Integer = 700

            ' Any exception inside, including one raised while drawing, ends at the empty Catch
            ' below, so the caller gets Nothing rather than a partial report.
            Try
                'find how many stages are to be included for the section
                Dim myDS As MOD_DesignSection.DesignSection = MOD_3D_Project.DesignSections(dsIndex)
                ' Highest stage index. With an empty Stages list this is -1 and the loop below
                ' never runs, which leaves a report with only the title.
                Dim nStages As Integer = myDS.Stages.Count - 1

                Dim iMaxStages As Integer = nStages
                ' Shortened project file name. It is computed here and not used again in this
                ' method.
                Dim oneFile As String = MOD_DesignSection.MyProjectFilename

                ' A name longer than 60 characters keeps its first 5 characters, then "..", then
                ' its last 60. A 100-character name becomes characters 0–4, "..", and characters
                ' 40–99, for 67 characters in all.
                If oneFile.Length > 60 Then
                    oneFile = MOD_DesignSection.MyProjectFilename.Substring(0, 5) + ".." +
                        MOD_DesignSection.MyProjectFilename.Substring(oneFile.Length - 60)
                End If


                ' In analysis mode 1 no failure-mode report is produced. The check runs before
                ' anything is added to the builder, so the caller gets Nothing, not an empty
                ' report.
                If myDS.DaldaDexanalysisMode = 1 Then Return Nothing

                Dim myLabel As New DevExpress.XtraReports.UI.XRLabel

                'Insert page break
                xrb.addPageBreak()

                ' The title is read from the project list by dsIndex again; it is the same section
                ' as myDS.
                Dim oneName As String = "Design section " _
                    & MOD_3D_Project.DesignSections(dsIndex).Name _
                    & ", failure mode results"

                Dim xlB As DevExpress.XtraReports.UI.XRLabel
                ' Section title line drawn at the shared left offset and font, 600 wide, with a
                ' 2-unit bottom border so it reads as a heading rule.
                xlB = xrb.addLine(SECTION_TITLE_LEFT, 600, oneName, SECTION_TITLE_FONT)
                xlB.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                xlB.BorderWidth = 2

                xrb.addSpace(10)

                ' Stages are visited in index order, so images appear in the report in stage
                ' order.
                For iWS As Integer = 0 To iMaxStages

                    'Add stage results if requested.
                    If myDS.Stages(iWS).IncludeInReport Then
                        ' When the stage's capacity comes from settlement rather than strength, a
                        ' warning line with the stage name goes in before that stage's images.
                        If myDS.Stages(iWS).HelicalSettings.DefineCapFromSettlement Then
                            xrb.addText(0, "Warning stage " & myDS.Stages(iWS).Name & ": Design capacity determined from settlement P-y response and acceptance criteria.", ModMain.MyFontSmall)
                        End If

                        ' Drawing happens at 2.5 times the base size and at 225 DPI, so the image
                        ' prints sharper in the PDF at the same physical size.
                        Dim iSectionScale As Double = 2.5
                        Dim wResolution As Integer = 225
                        Dim wwidth As Integer = 700
                        Dim wheight As Integer = 360
                        Dim wUtilHeight As Integer = wheight
                        ' Half the base width minus 50 gives each of the two panels its width.
                        ' Integer division by / yields a Double here, and 700 / 2 - 50 = 300.0 is
                        ' stored as 300.
                        Dim wUtilWidth As Integer = wwidth / 2 - 50

                        ' Scaled sizes: height 360 × 2.5 = 900, width 700 × 2.5 = 1750, panel
                        ' height 900, and panel width 300 × 2.5 = 750. Two panels therefore fill
                        ' the 1750-wide image up to the left offset iXoGen.
                        wheight = wheight * iSectionScale
                        wwidth = wwidth * iSectionScale
                        wUtilHeight = wUtilHeight * iSectionScale
                        wUtilWidth = wUtilWidth * iSectionScale

                        ' Two canvases per stage: imRatios holds the first pair of panels,
                        ' im2Ratios the second pair (used only for helical piles).
                        Dim imRatios As New Bitmap(wwidth, wheight)
                        imRatios.SetResolution(wResolution, wResolution)
                        Dim im2Ratios As New Bitmap(wwidth, wheight)
                        im2Ratios.SetResolution(wResolution, wResolution)
                        Dim myGraphic As Graphics = Graphics.FromImage(imRatios)
                        Dim myGraphic2 As Graphics = Graphics.FromImage(im2Ratios)

                        ' The bitmaps are cleared to white so the report images have an opaque
                        ' background.
                        myGraphic.Clear(Color.White)
                        myGraphic2.Clear(Color.White)

                        ' Each shared display flag is copied before being overwritten, so the
                        ' Finally block can restore the user's settings even if drawing throws.
                        Dim bShow_Soil_CF As Boolean = ModMain.Show_Soil_CF
                        Dim bShow_XY As Boolean = ModMain.Show_XY
                        Dim bShow_MinMax As Boolean = ModMain.Show_MinMax
                        Dim bShow_Envelopes As Boolean = ModMain.Show_Envelopes
                        Dim bShow_AnalysisSummary As Boolean = ModMain.Show_AnalysisSummary
                        Dim bShow_Dimensions As Boolean = ModMain.Show_Dimensions
                        Dim bShow_ToeFS As Boolean = ModMain.Show_ToeFS
                        Dim bShow_Assumptions As Boolean = ModMain.Show_Assumptions
                        Dim bShow_WaterElevations As Boolean = ModMain.Show_WaterElevations
                        Dim bShow_GlobalEnvelopes As Boolean = ModMain.Show_GlobalEnvelopes
                        Dim bShow_Ratio_Combined As Boolean = ModMain.Show_Ratio_Combined
                        Dim bShow_Ratio_Moment As Boolean = ModMain.Show_Ratio_Moment
                        Dim bShow_Ratio_Shear As Boolean = ModMain.Show_Ratio_Shear
                        Dim bAuto_SoilKP As Boolean = ModMain.Auto_SoilKP
                        Dim bAuto_SoilKP_Caquot As Boolean = ModMain.Auto_SoilKP_Caquot
                        Dim bShow_InfoOnSide As Boolean = ModMain.Show_InfoOnSide
                        Dim bShow_InfoOnSideInPrint As Boolean = ModMain.Show_InfoOnSideInPrint
                        Dim bShow_WallRatiosAsDiagrams As Boolean = ModMain.Show_WallRatiosAsDiagrams
                        Dim bShowAxes As Boolean = ModMain.ShowAxes
                        Dim bShowGrid As Boolean = ModMain.ShowGrid

                        ' The four MOD_Helical result flags are saved too, because they are
                        ' switched between every drawing call below.
                        Dim bShow_ResultControling As Boolean = MOD_Helical.Show_ResultControling
                        Dim bShow_ResultCylinder As Boolean = MOD_Helical.Show_ResultCylinder
                        Dim bShow_ResultPlates As Boolean = MOD_Helical.Show_ResultPlates
                        Dim bShow_ResultTension As Boolean = MOD_Helical.Show_ResultTension

                        ' The overrides start inside the Try so that the Finally always runs once
                        ' any flag has been changed.
                        Try
                        ModMain.Show_Soil_CF = False
                        ModMain.Show_XY = False
                        ' Min/max labels and dimensions stay on for the failure-mode sketches, and
                        ' every other overlay is turned off. The lateral report below differs by
                        ' also turning dimensions off.
                        ModMain.Show_MinMax = True
                        ModMain.Show_Envelopes = False
                        ModMain.Show_AnalysisSummary = False
                        ModMain.Show_Dimensions = True
                        ModMain.Show_ToeFS = False
                        ModMain.Show_Assumptions = False
                        ModMain.Show_WaterElevations = False
                        ModMain.Show_GlobalEnvelopes = False
                        ModMain.Show_Ratio_Combined = False
                        ModMain.Show_Ratio_Moment = False
                        ModMain.Show_Ratio_Shear = False
                        ModMain.Auto_SoilKP = False
                        ModMain.Auto_SoilKP_Caquot = False
                        ModMain.Show_InfoOnSide = False
                        ModMain.Show_InfoOnSideInPrint = False
                        ModMain.Show_WallRatiosAsDiagrams = False
                        ModMain.ShowAxes = False
                        ModMain.ShowGrid = False

                        ' Cylinder-only setting for the first panel of the stage.
                        MOD_Helical.Show_ResultControling = False
                        MOD_Helical.Show_ResultTension = False
                        MOD_Helical.Show_ResultCylinder = True
                        MOD_Helical.Show_ResultPlates = False


                        Dim CurrentInfo As MODprojectInfo.ProjectInformation
                        ' The section's graph setting and project info are read here and passed on
                        ' to every drawing call for this stage.
                        Dim globalXY_orig As MODgraphs.GraphSetting = myDS.GlobalXY
                        CurrentInfo = myDS.MyInfo

                        ' The pile is prepared for this stage with the section's project info
                        ' before any panel is drawn.
                        myDS.PileSupports(iH).MyPile.SetProjectInfoForPile(CurrentInfo, iWS, myDS)

                        ' Vertical and horizontal origins are scaled by the same 2.5 factor as the
                        ' canvas. 25 × 2.5 = 62.5 becomes 62 under the banker's rounding of the
                        ' Double-to-Integer conversion.
                        Dim iy0 As Integer = 25 * iSectionScale
                        Dim iXoGen As Integer = ModMain.XoGen * iSectionScale

                        ' Helical piles get two images per stage (1A and 1B, two panels each).
                        ' Other piles get one image with two panels.
                        If myDS.PileSupports(iH).IsHelical Then
                            'Add failure modes for depth of foundation

                            ' 1A --- Internal stability

                            'display generalized event
                            Dim CurrentLoads As MOD_StageClass.Stage = myDS.Stages(iWS)
                            ' Left panel of image 1A, drawn at origin iXoGen with the
                            ' cylinder-only flag setting.
                            MOD_DesignSection.UpdateExcavationStagesOnlyPile(
                                myDS, myGraphic, wUtilWidth, wUtilHeight,
                                  CurrentLoads, CurrentInfo, globalXY_orig, iWS, iXoGen, iy0,
                                  ModMain.Show_InfoOnSide, 0, True, ModMain.DrawMyResults, dsIndex,
                                  False, iH, True, "", False, True)

                            ' The flags switch to plates-only before the right panel of image 1A
                            ' is drawn.
                            MOD_Helical.Show_ResultControling = False
                            MOD_Helical.Show_ResultTension = False
                            MOD_Helical.Show_ResultCylinder = False
                            MOD_Helical.Show_ResultPlates = True

                            'display generalized event
                            CurrentLoads = myDS.Stages(iWS)
                            ' Right panel of image 1A. It is shifted right by one panel width (750
                            ' after scaling), so both panels share one bitmap.
                            MOD_DesignSection.UpdateExcavationStagesOnlyPile(
                                myDS, myGraphic, wUtilWidth, wUtilHeight,
                                  CurrentLoads, CurrentInfo, globalXY_orig, iWS, iXoGen + wUtilWidth, iy0,
                                  ModMain.Show_InfoOnSide, 0, True, ModMain.DrawMyResults, dsIndex,
                                  False, iH, True, "", False, True)

                            'Draw border around image
                            myGraphic.DrawRectangle(Pens.Red, 1, 1, wwidth - 2, wheight - 2)

                            'add to PDF report
                            xrb.addImage(0, imRatios)


                            ' 1B --- External stability

                            'display generalized event
                            MOD_Helical.Show_ResultControling = False
                            ' The 1B image uses tension together with cylinder for its left panel,
                            ' and tension with plates for its right panel.
                            MOD_Helical.Show_ResultTension = True
                            MOD_Helical.Show_ResultCylinder = True
                            MOD_Helical.Show_ResultPlates = False

                            ' Project info and graph setting are read again and reapplied to the
                            ' pile, so image 1B is drawn after the same set-up step as image 1A.
                            CurrentInfo = myDS.MyInfo
                            globalXY_orig = myDS.GlobalXY
                            myDS.PileSupports(iH).MyPile.SetProjectInfoForPile(CurrentInfo, iWS, myDS)

                            CurrentLoads = myDS.Stages(iWS)
                            ' Left panel of image 1B on the second canvas, at the same origin as
                            ' the 1A left panel.
                            MOD_DesignSection.UpdateExcavationStagesOnlyPile(
                                myDS, myGraphic2, wUtilWidth, wUtilHeight,
                                  CurrentLoads, CurrentInfo, globalXY_orig, iWS, iXoGen, iy0,
                                  ModMain.Show_InfoOnSide, 0, True, ModMain.DrawMyResults, dsIndex,
                                  False, iH, True, "", False, True)

                            ' The cylinder flag goes off and plates on for the right panel of 1B;
                            ' tension stays on.
                            MOD_Helical.Show_ResultControling = False
                            MOD_Helical.Show_ResultTension = True
                            MOD_Helical.Show_ResultCylinder = False
                            MOD_Helical.Show_ResultPlates = True

                            CurrentLoads = myDS.Stages(iWS)
                            ' Right panel of image 1B, offset by one panel width on the second
                            ' canvas.
                            MOD_DesignSection.UpdateExcavationStagesOnlyPile(
                                myDS, myGraphic2, wUtilWidth, wUtilHeight,
                                  CurrentLoads, CurrentInfo, globalXY_orig, iWS, iXoGen + wUtilWidth, iy0,
                                  ModMain.Show_InfoOnSide, 0, True, ModMain.DrawMyResults, dsIndex,
                                  False, iH, True, "", False, True)

                            'Draw border around image
                            myGraphic2.DrawRectangle(Pens.Red, 1, 1, wwidth - 2, wheight - 2)

                            'add to PDF report
                            xrb.addImage(0, im2Ratios)
                        Else
                            'Add failure modes for depth of foundation

                            ' 1A --- Internal stability

                            'display generalized event
                            Dim CurrentLoads As MOD_StageClass.Stage = myDS.Stages(iWS)
                            ' For a pile that is not helical, the left panel is drawn with the
                            ' cylinder-only setting from the overrides above.
                            MOD_DesignSection.UpdateExcavationStagesOnlyPile(
                                myDS, myGraphic, wUtilWidth, wUtilHeight,
                                  CurrentLoads, CurrentInfo, globalXY_orig, iWS, iXoGen, iy0,
                                  ModMain.Show_InfoOnSide, 0, True, ModMain.DrawMyResults, dsIndex,
                                  False, iH, True, "", False, True)

                            ' The right panel adds tension to cylinder, which is the same flag mix
                            ' as the 1B left panel of the helical branch.
                            MOD_Helical.Show_ResultControling = False
                            MOD_Helical.Show_ResultTension = True
                            MOD_Helical.Show_ResultCylinder = True
                            MOD_Helical.Show_ResultPlates = False

                            'display generalized event
                            CurrentLoads = myDS.Stages(iWS)
                            ' Right panel on the same first canvas, one panel width to the right.
                            ' No red border is drawn in this branch.
                            MOD_DesignSection.UpdateExcavationStagesOnlyPile(
                                myDS, myGraphic, wUtilWidth, wUtilHeight,
                                  CurrentLoads, CurrentInfo, globalXY_orig, iWS, iXoGen + wUtilWidth, iy0,
                                  ModMain.Show_InfoOnSide, 0, True, ModMain.DrawMyResults, dsIndex,
                                  False, iH, True, "", False, True)

                            'add to PDF report
                            xrb.addImage(0, imRatios)
                            ' The second canvas is not used for a pile that is not helical, so its
                            ' graphics and bitmap are released here. The Finally block disposes
                            ' myGraphic2 again.
                            myGraphic2.Dispose()
                            im2Ratios.Dispose()
                        End If

                        Finally
                        'restore variables
                        ModMain.Show_Soil_CF = bShow_Soil_CF
                        ' The saved values go back in the same order they were taken, so no shared
                        ' flag is left in its report-time state.
                        ModMain.Show_XY = bShow_XY
                        ModMain.Show_MinMax = bShow_MinMax
                        ModMain.Show_Envelopes = bShow_Envelopes
                        ModMain.Show_AnalysisSummary = bShow_AnalysisSummary
                        ModMain.Show_Dimensions = bShow_Dimensions
                        ModMain.Show_ToeFS = bShow_ToeFS
                        ModMain.Show_Assumptions = bShow_Assumptions
                        ModMain.Show_WaterElevations = bShow_WaterElevations
                        ModMain.Show_GlobalEnvelopes = bShow_GlobalEnvelopes
                        ModMain.Show_Ratio_Combined = bShow_Ratio_Combined
                        ModMain.Show_Ratio_Moment = bShow_Ratio_Moment
                        ModMain.Show_Ratio_Shear = bShow_Ratio_Shear
                        ModMain.Auto_SoilKP = bAuto_SoilKP
                        ModMain.Auto_SoilKP_Caquot = bAuto_SoilKP_Caquot
                        ModMain.Show_InfoOnSide = bShow_InfoOnSide
                        ModMain.Show_InfoOnSideInPrint = bShow_InfoOnSideInPrint
                        ModMain.Show_WallRatiosAsDiagrams = bShow_WallRatiosAsDiagrams
                        ModMain.ShowAxes = bShowAxes
                        ModMain.ShowGrid = bShowGrid

                        ' The MOD_Helical flags are restored last, after whatever mix the final
                        ' drawing call left them in.
                        MOD_Helical.Show_ResultControling = bShow_ResultControling
                        MOD_Helical.Show_ResultCylinder = bShow_ResultCylinder
                        MOD_Helical.Show_ResultPlates = bShow_ResultPlates
                        MOD_Helical.Show_ResultTension = bShow_ResultTension
                        ' The graphics objects are released here on both success and failure. The
                        ' bitmaps themselves stay referenced by the report builder.
                        myGraphic.Dispose()
                        myGraphic2.Dispose()
                        End Try
                    End If

                Next

                ' Reached only when every included stage was drawn without an exception.
                Return xrb.getReport()

            Catch ex As Exception

            End Try

            ' Reached after an exception was caught; an exception from the mode check above does
            ' not apply, since that check returns Nothing directly.
            Return Nothing
        End Function

        ''' <summary>
        ''' creates a report with two subreports (Axis 1 and Axis 2 analysis) and returns it as a report object.
        ''' </summary>
        ''' <param name="dsIndex">design section index from 3D project</param>
        ''' <param name="iH">Index of wall profile for given design section</param>
        Public Shared Function stageSketchesLateralAnalysisResultsFull(ByRef dsIndex As Integer, ByRef iH As Integer) As DevExpress.XtraReports.UI.XtraReport
            ' The x-axis subreport is always added. The y-axis subreport is added only when
            ' DaldaDexanalysisMode > 0. In mode 0 the y-axis charts are already included inside the
            ' x-axis subreport. Axis type 2 is never requested here.
            Dim xrb As New XtraReportBuilder

            Try
                ' The x-axis report comes first, so it leads the combined report.
                xrb.addSubreport(0, stageSketchesLateralAnalysisResults(dsIndex, iH, 0))

                ' In mode 0, the x-axis report already holds the y-y diagrams, so a second
                ' subreport would repeat them.
                If MOD_3D_Project.DesignSections(dsIndex).DaldaDexanalysisMode > 0 Then
                    xrb.addSubreport(0, stageSketchesLateralAnalysisResults(dsIndex, iH, 1))
                End If

                ' An exception from either builder call falls to the empty Catch, and the caller
                ' then gets Nothing for the whole combined report.
                Return xrb.getReport()

            Catch ex As Exception

            End Try

            Return Nothing
        End Function


        ''' <summary>
        ''' creates a report with results from an analysis in lateral direction 
        ''' (displacements, bending moment, shear, wall reaction, deep foundation capacity, embedment)
        ''' </summary>
        ''' <param name="dsIndex">design section index from 3D project</param>
        ''' <param name="iH">Index of wall profile for given design section</param>
        ''' <param name="ShowAxisType">0 for x-axis (default), 1 for y-axis </param>
        Public Shared Function stageSketchesLateralAnalysisResults(ByRef dsIndex As Integer, ByRef iH As Integer,
                                                                   Optional ByVal ShowAxisType As Integer = 0) As DevExpress.XtraReports.UI.XtraReport
            ' Collects, for each included stage, up to four images of two panels each, in report
            ' order.
            Dim xrb As New XtraReportBuilder

            ' The outer Try turns any failure, including one raised inside the per-stage Finally
            ' path, into a return of Nothing.
            Try
                'find how many stages are to be included for the section
                Dim myDS As MOD_DesignSection.DesignSection = MOD_3D_Project.DesignSections(dsIndex)
                ' An empty Stages list gives -1, so the loop is skipped and only the title is
                ' produced.
                Dim nStages As Integer = myDS.Stages.Count - 1

                Dim iMaxStages As Integer = nStages
                ' Same shortening rule as the failure-mode report: names over 60 characters keep 5
                ' leading characters, "..", and 60 trailing characters. The result is not used
                ' later in this method.
                Dim oneFile As String = MOD_DesignSection.MyProjectFilename

                If oneFile.Length > 60 Then
                    oneFile = MOD_DesignSection.MyProjectFilename.Substring(0, 5) + ".." +
                        MOD_DesignSection.MyProjectFilename.Substring(oneFile.Length - 60)
                End If


                Dim myLabel As New DevExpress.XtraReports.UI.XRLabel

                'Insert page break
                xrb.addPageBreak()

                ' Unlike the failure-mode report there is no early return by analysis mode; every
                ' mode produces this report.
                Dim oneName As String = "Design section " _
                    & MOD_3D_Project.DesignSections(dsIndex).Name _
                    & ", lateral analysis results"

                ' The axis suffix goes on the title. A value other than 0, 1 or 2 leaves the title
                ' without a suffix.
                Select Case ShowAxisType
                    Case 0
                        oneName = oneName & " x axis"
                    Case 1
                        oneName = oneName & " y axis"
                    Case 2
                        oneName = oneName & " total"
                End Select

                Dim xlB As DevExpress.XtraReports.UI.XRLabel
                xlB = xrb.addLine(SECTION_TITLE_LEFT, 600, oneName, SECTION_TITLE_FONT)
                xlB.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                xlB.BorderWidth = 2

                ' Gap under the title before the first stage's content.
                xrb.addSpace(10)

                For iWS As Integer = 0 To iMaxStages

                    'Add stage results if requested.
                    If myDS.Stages(iWS).IncludeInReport Then
                        ' Lateral diagrams are drawn at base size, with no 2.5 scaling and no
                        ' SetResolution call, so the bitmaps keep their default resolution.
                        Dim wResolution As Integer = 225
                        Dim wwidth As Integer = 700
                        Dim wheight As Integer = 360
                        Dim wUtilHeight As Integer = wheight
                        ' 700 / 2 - 50 = 300. This is stored but not passed on; the drawing calls
                        ' below use a fixed SubGraphWidth of 300, which matches it.
                        Dim wUtilWidth As Integer = wwidth / 2 - 50

                        ' imRatios takes displacement and moment; im2Ratios takes shear and soil
                        ' reaction.
                        Dim imRatios As New Bitmap(wwidth, wheight)
                        Dim im2Ratios As New Bitmap(wwidth, wheight)
                        Dim myGraphic As Graphics = Graphics.FromImage(imRatios)
                        Dim myGraphic2 As Graphics = Graphics.FromImage(im2Ratios)

                        myGraphic.Clear(Color.White)
                        myGraphic2.Clear(Color.White)

                        ' The shared flags are saved before being overridden, so the Finally block
                        ' can restore them.
                        Dim bShow_Soil_CF As Boolean = ModMain.Show_Soil_CF
                        Dim bShow_XY As Boolean = ModMain.Show_XY
                        Dim bShow_MinMax As Boolean = ModMain.Show_MinMax
                        Dim bShow_Envelopes As Boolean = ModMain.Show_Envelopes
                        Dim bShow_AnalysisSummary As Boolean = ModMain.Show_AnalysisSummary
                        Dim bShow_Dimensions As Boolean = ModMain.Show_Dimensions
                        Dim bShow_ToeFS As Boolean = ModMain.Show_ToeFS
                        Dim bShow_Assumptions As Boolean = ModMain.Show_Assumptions
                        Dim bShow_WaterElevations As Boolean = ModMain.Show_WaterElevations
                        Dim bShow_GlobalEnvelopes As Boolean = ModMain.Show_GlobalEnvelopes
                        Dim bShow_Ratio_Combined As Boolean = ModMain.Show_Ratio_Combined
                        Dim bShow_Ratio_Moment As Boolean = ModMain.Show_Ratio_Moment
                        Dim bShow_Ratio_Shear As Boolean = ModMain.Show_Ratio_Shear
                        Dim bAuto_SoilKP As Boolean = ModMain.Auto_SoilKP
                        Dim bAuto_SoilKP_Caquot As Boolean = ModMain.Auto_SoilKP_Caquot
                        Dim bShow_InfoOnSide As Boolean = ModMain.Show_InfoOnSide
                        Dim bShow_InfoOnSideInPrint As Boolean = ModMain.Show_InfoOnSideInPrint
                        Dim bShow_WallRatiosAsDiagrams As Boolean = ModMain.Show_WallRatiosAsDiagrams
                        Dim bShowAxes As Boolean = ModMain.ShowAxes
                        Dim bShowGrid As Boolean = ModMain.ShowGrid

                        Dim bShow_ResultControling As Boolean = MOD_Helical.Show_ResultControling
                        Dim bShow_ResultCylinder As Boolean = MOD_Helical.Show_ResultCylinder
                        Dim bShow_ResultPlates As Boolean = MOD_Helical.Show_ResultPlates
                        Dim bShow_ResultTension As Boolean = MOD_Helical.Show_ResultTension

                        ' The override block is inside the Try, so the restore runs whether
                        ' drawing succeeds or throws.
                        Try
                        ModMain.Show_Soil_CF = False
                        ModMain.Show_XY = False
                        ModMain.Show_MinMax = True
                        ModMain.Show_Envelopes = False
                        ModMain.Show_AnalysisSummary = False
                        ' Dimensions are off for lateral diagrams, where the failure-mode sketches
                        ' turn them on.
                        ModMain.Show_Dimensions = False
                        ModMain.Show_ToeFS = False
                        ModMain.Show_Assumptions = False
                        ModMain.Show_WaterElevations = False
                        ModMain.Show_GlobalEnvelopes = False
                        ModMain.Show_Ratio_Combined = False
                        ModMain.Show_Ratio_Moment = False
                        ModMain.Show_Ratio_Shear = False
                        ModMain.Auto_SoilKP = False
                        ModMain.Auto_SoilKP_Caquot = False
                        ModMain.Show_InfoOnSide = False
                        ModMain.Show_InfoOnSideInPrint = False
                        ModMain.Show_WallRatiosAsDiagrams = False
                        ModMain.ShowAxes = False
                        ModMain.ShowGrid = False

                        ' Starting flag mix for the first (displacement) panel.
                        MOD_Helical.Show_ResultControling = False
                        MOD_Helical.Show_ResultTension = False
                        MOD_Helical.Show_ResultCylinder = True
                        MOD_Helical.Show_ResultPlates = False

                        Dim CurrentInfo As MODprojectInfo.ProjectInformation
                        Dim globalXY_orig As MODgraphs.GraphSetting = myDS.GlobalXY
                        CurrentInfo = myDS.MyInfo

                        ' By default the pile drawn is the support at index iH of this section.
                        Dim pSupport As MOD_PileClass.Pile = myDS.PileSupports(iH)

                        ' In a mode above 0 with footings present and both critical indices set
                        ' (not negative), the critical pile of the critical footing replaces the
                        ' default. Both index checks use And, so both are evaluated.
                        If myDS.DaldaDexanalysisMode > 0 AndAlso myDS.Footings.Count > 0 AndAlso (myDS.iCritFoot >= 0 And myDS.iCritFTpile >= 0) Then
                            pSupport = myDS.Footings(myDS.iCritFoot).Piles(myDS.iCritFTpile).MyPile
                            ' When the critical footing pile is used, a text line names the pile
                            ' and its pile cap above that stage's images, so the reader knows
                            ' which pile is drawn.
                            xrb.addText(0, "Results for pile " & pSupport.MyPile.Name & " at pile cap " & myDS.Footings(myDS.iCritFoot).Name, SECTION_TEXT_FONT)
                        End If
                        ' The chosen pile is prepared for this stage before any lateral diagram is
                        ' drawn.
                        pSupport.MyPile.SetProjectInfoForPile(CurrentInfo, iWS, myDS)


                        ''--------Displacement------
                        Dim iY0 = SECTION_TITLE_HEIGHT
                        ' Fixed 140 passed to every lateral drawing call. It is the same for all
                        ' four diagrams and both axes.
                        Dim iUtilHeightWastedAbove As Integer = 140

                        ' Caption suffix by axis: 0 or any other value gives " x-x", 1 gives "
                        ' y-y", and 2 gives " tot.".
                        Dim strFig As String = " x-x"
                        Select Case ShowAxisType
                            Case 1 : strFig = " y-y"
                            Case 2 : strFig = " tot."
                        End Select

                        ' Each diagram is 300 wide. Two side by side, at XoGen and XoGen + 300,
                        ' fill the 700-wide bitmap past the left offset.
                        Dim SubGraphWidth As Integer = 300

                        Dim CurrentLoads As MOD_StageClass.Stage = myDS.Stages(iWS)

                        ' Displacement panel, at the left of the first bitmap. The 0 argument goes
                        ' with the "Displacement" caption, and ShowAxisType picks the axis drawn.
                        MOD_DesignSection.UpdateExcavationStagesOnlyPileLateral(
                                        myDS,
                                        myGraphic,
                                        SubGraphWidth,
                                        wheight,
                                        CurrentLoads,
                                        CurrentInfo,
                                        globalXY_orig,
                                        iWS,
                                        ModMain.XoGen,
                                        iY0,
                                       ModMain.Show_InfoOnSide, 0,
                                           True, ModMain.DrawMyResults,
                                           dsIndex, False, pSupport,
                                           True, 0,
                                           iUtilHeightWastedAbove, "Displacement " & strFig & ": ", ShowAxisType)


                        ''--------Moment------
                        'display generalized event

                        MOD_Helical.Show_ResultControling = False
                        ' The plates-only mix is set before the moment panel.
                        MOD_Helical.Show_ResultTension = False
                        MOD_Helical.Show_ResultCylinder = False
                        MOD_Helical.Show_ResultPlates = True

                        CurrentLoads = myDS.Stages(iWS)

                        SubGraphWidth = 300

                        ' Moment panel, right half of the first bitmap at XoGen + 300, paired with
                        ' argument 1.
                        MOD_DesignSection.UpdateExcavationStagesOnlyPileLateral(
                                        myDS,
                                        myGraphic,
                                        SubGraphWidth,
                                        wheight,
                                        CurrentLoads,
                                        CurrentInfo,
                                        globalXY_orig,
                                        iWS,
                                        ModMain.XoGen + 300,
                                        iY0,
                                       ModMain.Show_InfoOnSide, 0,
                                           True, ModMain.DrawMyResults,
                                           dsIndex, False, pSupport,
                                           True, 1,
                                           iUtilHeightWastedAbove, "Moment " & strFig & ": ", ShowAxisType)


                        'add to PDF report
                        xrb.addImage(0, imRatios)

                        ''--------Shear------
                        'display generalized event
                        MOD_Helical.Show_ResultControling = False
                        ' Tension with cylinder is set before the shear panel.
                        MOD_Helical.Show_ResultTension = True
                        MOD_Helical.Show_ResultCylinder = True
                        MOD_Helical.Show_ResultPlates = False

                        CurrentLoads = myDS.Stages(iWS)

                        SubGraphWidth = 300

                        ' Shear panel, left half of the second bitmap, paired with argument 2.
                        MOD_DesignSection.UpdateExcavationStagesOnlyPileLateral(
                                        myDS,
                                        myGraphic2,
                                        SubGraphWidth,
                                        wheight,
                                        CurrentLoads,
                                        CurrentInfo,
                                        globalXY_orig,
                                        iWS,
                                        ModMain.XoGen,
                                        iY0,
                                       ModMain.Show_InfoOnSide, 0,
                                           True, ModMain.DrawMyResults,
                                           dsIndex, False, pSupport,
                                           True, 2,
                                           iUtilHeightWastedAbove, "Shear " & strFig & ": ", ShowAxisType)

                        ''--------Soil Reaction------

                        MOD_Helical.Show_ResultControling = False
                        ' Tension with plates is set before the soil-reaction panel.
                        MOD_Helical.Show_ResultTension = True
                        MOD_Helical.Show_ResultCylinder = False
                        MOD_Helical.Show_ResultPlates = True

                        CurrentLoads = myDS.Stages(iWS)

                        SubGraphWidth = 300

                        ' Horizontal soil-reaction panel, right half of the second bitmap, paired
                        ' with argument 3.
                        MOD_DesignSection.UpdateExcavationStagesOnlyPileLateral(
                                        myDS,
                                        myGraphic2,
                                        SubGraphWidth,
                                        wheight,
                                        CurrentLoads,
                                        CurrentInfo,
                                        globalXY_orig,
                                        iWS,
                                        ModMain.XoGen + 300,
                                        iY0,
                                       ModMain.Show_InfoOnSide, 0,
                                           True, ModMain.DrawMyResults,
                                           dsIndex, False, pSupport,
                                           True, 3,
                                           iUtilHeightWastedAbove, "Hor. soil react " & strFig & ": ", ShowAxisType)

                        ' Once this image is added, every stage has a displacement/moment image
                        ' followed by a shear/soil-reaction image.
                        xrb.addImage(0, im2Ratios)


                        'add results for Y-Y axis if applicable
                        If myDS.DaldaDexanalysisMode = 0 And ShowAxisType = 0 Then

                            ' In mode 0 an x-axis report also carries y-y diagrams for the same
                            ' stage. New canvases are made even when they may be thrown away
                            ' below.
                            Dim imLatRatiosYY As New Bitmap(wwidth, wheight)
                            Dim imLat2RatiosYY As New Bitmap(wwidth, wheight)
                            Dim myGraphicYY As Graphics = Graphics.FromImage(imLatRatiosYY)
                            Dim myGraphic2YY As Graphics = Graphics.FromImage(imLat2RatiosYY)

                            myGraphicYY.Clear(Color.White)
                            myGraphic2YY.Clear(Color.White)

                            ' Y-y diagrams are drawn only if the stage has a nonzero maximum or
                            ' minimum Y load. For example, Ymax = 0 with Ymin = -5 still draws
                            ' them. Because this block runs only in mode 0, pSupport is still
                            ' PileSupports(iH) here, so the load check and the drawing refer to
                            ' the same pile.
                            If myDS.PileSupports(iH).MyLoads.TotalLoadYmax(iWS) <> 0D Or
                                    myDS.PileSupports(iH).MyLoads.TotalLoadYmin(iWS) <> 0D Then


                                SubGraphWidth = 300

                                CurrentLoads = myDS.Stages(iWS)

                                ' Y-y displacement, with the axis argument fixed at 1 whatever
                                ' ShowAxisType is (it is 0 here).
                                MOD_DesignSection.UpdateExcavationStagesOnlyPileLateral(
                                        myDS,
                                        myGraphicYY,
                                        SubGraphWidth,
                                        wheight,
                                        CurrentLoads,
                                        CurrentInfo,
                                        globalXY_orig,
                                        iWS,
                                        ModMain.XoGen,
                                        iY0,
                                       ModMain.Show_InfoOnSide, 0,
                                           True, ModMain.DrawMyResults,
                                           dsIndex, False, pSupport,
                                           True, 0,
                                           iUtilHeightWastedAbove, "Displacement y-y: ", 1)

                                ''--------Moment------
                                'display generalized event

                                MOD_Helical.Show_ResultControling = False
                                ' The flag mix repeats the x-axis sequence, so each y-y panel is
                                ' drawn under the same settings as its x-x counterpart.
                                MOD_Helical.Show_ResultTension = False
                                MOD_Helical.Show_ResultCylinder = False
                                MOD_Helical.Show_ResultPlates = True

                                CurrentLoads = myDS.Stages(iWS)

                                SubGraphWidth = 300

                                ' Y-y moment panel, right half of the first y-y bitmap.
                                MOD_DesignSection.UpdateExcavationStagesOnlyPileLateral(
                                        myDS,
                                        myGraphicYY,
                                        SubGraphWidth,
                                        wheight,
                                        CurrentLoads,
                                        CurrentInfo,
                                        globalXY_orig,
                                        iWS,
                                        ModMain.XoGen + 300,
                                        iY0,
                                       ModMain.Show_InfoOnSide, 0,
                                           True, ModMain.DrawMyResults,
                                           dsIndex, False, pSupport,
                                           True, 1,
                                           iUtilHeightWastedAbove, "Moment y-y: ", 1)




                                'add to PDF report
                                xrb.addImage(0, imLatRatiosYY)

                                ''--------Shear------
                                'display generalized event
                                MOD_Helical.Show_ResultControling = False
                                ' Tension with cylinder again, before the y-y shear panel.
                                MOD_Helical.Show_ResultTension = True
                                MOD_Helical.Show_ResultCylinder = True
                                MOD_Helical.Show_ResultPlates = False

                                CurrentLoads = myDS.Stages(iWS)

                                SubGraphWidth = 300

                                ' Y-y shear panel, left half of the second y-y bitmap.
                                MOD_DesignSection.UpdateExcavationStagesOnlyPileLateral(
                                        myDS,
                                        myGraphic2YY,
                                        SubGraphWidth,
                                        wheight,
                                        CurrentLoads,
                                        CurrentInfo,
                                        globalXY_orig,
                                        iWS,
                                        ModMain.XoGen,
                                        iY0,
                                       ModMain.Show_InfoOnSide, 0,
                                           True, ModMain.DrawMyResults,
                                           dsIndex, False, pSupport,
                                           True, 2,
                                           iUtilHeightWastedAbove, "Shear y-y: ", 1)

                                ''--------Soil Reaction------

                                MOD_Helical.Show_ResultControling = False
                                ' Tension with plates again, before the y-y soil-reaction panel.
                                MOD_Helical.Show_ResultTension = True
                                MOD_Helical.Show_ResultCylinder = False
                                MOD_Helical.Show_ResultPlates = True

                                CurrentLoads = myDS.Stages(iWS)

                                SubGraphWidth = 300

                                ' Y-y soil-reaction panel, right half of the second y-y bitmap.
                                MOD_DesignSection.UpdateExcavationStagesOnlyPileLateral(
                                        myDS,
                                        myGraphic2YY,
                                        SubGraphWidth,
                                        wheight,
                                        CurrentLoads,
                                        CurrentInfo,
                                        globalXY_orig,
                                        iWS,
                                        ModMain.XoGen + 300,
                                        iY0,
                                       ModMain.Show_InfoOnSide, 0,
                                           True, ModMain.DrawMyResults,
                                           dsIndex, False, pSupport,
                                           True, 3,
                                           iUtilHeightWastedAbove, "Hor. soil react y-y: ", 1)

                                ' Only the graphics are released; the bitmaps stay with the report
                                ' builder.
                                xrb.addImage(0, imLat2RatiosYY)
                                myGraphicYY.Dispose()
                                myGraphic2YY.Dispose()
                            Else
                                ' With no Y load, nothing was drawn, so both graphics and both
                                ' bitmaps are released and no y-y images appear for this stage.
                                myGraphicYY.Dispose()
                                myGraphic2YY.Dispose()
                                imLatRatiosYY.Dispose()
                                imLat2RatiosYY.Dispose()
                            End If
                        End If

                        Finally
                        'restore variables
                        ModMain.Show_Soil_CF = bShow_Soil_CF
                        ' The saved values go back, so shared settings are unchanged after this
                        ' stage whatever happened while drawing.
                        ModMain.Show_XY = bShow_XY
                        ModMain.Show_MinMax = bShow_MinMax
                        ModMain.Show_Envelopes = bShow_Envelopes
                        ModMain.Show_AnalysisSummary = bShow_AnalysisSummary
                        ModMain.Show_Dimensions = bShow_Dimensions
                        ModMain.Show_ToeFS = bShow_ToeFS
                        ModMain.Show_Assumptions = bShow_Assumptions
                        ModMain.Show_WaterElevations = bShow_WaterElevations
                        ModMain.Show_GlobalEnvelopes = bShow_GlobalEnvelopes
                        ModMain.Show_Ratio_Combined = bShow_Ratio_Combined
                        ModMain.Show_Ratio_Moment = bShow_Ratio_Moment
                        ModMain.Show_Ratio_Shear = bShow_Ratio_Shear
                        ModMain.Auto_SoilKP = bAuto_SoilKP
                        ModMain.Auto_SoilKP_Caquot = bAuto_SoilKP_Caquot
                        ModMain.Show_InfoOnSide = bShow_InfoOnSide
                        ModMain.Show_InfoOnSideInPrint = bShow_InfoOnSideInPrint
                        ModMain.Show_WallRatiosAsDiagrams = bShow_WallRatiosAsDiagrams
                        ModMain.ShowAxes = bShowAxes
                        ModMain.ShowGrid = bShowGrid

                        ' The MOD_Helical flags are restored after the final soil-reaction mix
                        ' left them with tension and plates on.
                        MOD_Helical.Show_ResultControling = bShow_ResultControling
                        MOD_Helical.Show_ResultCylinder = bShow_ResultCylinder
                        MOD_Helical.Show_ResultPlates = bShow_ResultPlates
                        MOD_Helical.Show_ResultTension = bShow_ResultTension
                        ' The graphics for the two x-axis canvases are released; their bitmaps
                        ' remain with the builder.
                        myGraphic.Dispose()
                        myGraphic2.Dispose()
                        End Try
                    End If

                Next

                ' Returned only if every included stage was drawn without an exception.
                Return xrb.getReport()

            Catch ex As Exception

            End Try

            ' Reached after a caught exception, so callers must be ready for Nothing.
            Return Nothing
        End Function

    End Class

End Module
