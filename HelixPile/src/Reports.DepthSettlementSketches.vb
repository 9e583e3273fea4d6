' Builds DevExpress report sections for one design section, chosen by dsIndex from
' MOD_3D_Project.DesignSections. The three kinds of section are stage sketches with an optional
' capacity-versus-depth table, stage sketches with per-stage P-y settlement tables, and tables of
' stage analysis assumptions. Each function fills a new XtraReportBuilder with a bordered title,
' intro text from ReportContent, tables and bitmaps, then returns builder.getReport. The sketch
' functions draw each included stage by overriding shared display flags and DrawMyResults entries,
' calling UpdateExcavationStages into a bitmap, and then restoring the saved values. Any exception
' makes a function return Nothing instead of a report.
Option Strict Off
Option Explicit On

Imports DevExpress.XtraPrinting

Partial Module Reports

    Partial Public Class SubReport

        ''' <summary>
        ''' Produces the stage sketch section for the design section at dsIndex. It adds the
        ''' capacity-versus-depth table only when the first stage requests depth analysis, then adds
        ''' one sketch for every stage marked IncludeInReport, in stage order.
        ''' </summary>
        Public Shared Function stageSketchesWithDepthAnalysis(ByRef dsIndex As Integer) As DevExpress.XtraReports.UI.XtraReport

            Dim builder As New XtraReportBuilder

            Try

                ' Looks up the design section once for the stage loop. An out-of-range dsIndex
                ' throws here and the Catch returns Nothing.
                Dim section As DesignSection = MOD_3D_Project.DesignSections(dsIndex)

                ' This is the last stage index. With zero stages it is -1, so the sketch loop
                ' below runs no times.
                Dim iCount As Integer = section.Stages.Count - 1

                Dim tmpFilename As String = MyProjectFilename
                ' Shortens long names for the info rectangle to the first 5 characters, "..", and
                ' the last 60 characters. A 100-character name becomes 5 + 2 + 60 = 67 characters.
                ' A name of 60 characters or fewer is kept as is.
                If tmpFilename.Length > 60 Then
                    tmpFilename = MyProjectFilename.Substring(0, 5) + ".." + MyProjectFilename.Substring(tmpFilename.Length - 60)
                End If
                ' addLine returns the added control, so the With block can give the title a 2-wide
                ' bottom border.
                With builder.addLine(SECTION_TITLE_LEFT, 600, ReportContent.getBlock("StageSketch", "title"), SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                builder.addSpace(5)
                builder.addLines(0, ReportContent.getBlock("StageSketch", "text"), SECTION_TEXT_FONT)

                '-----------------------------------------
                'add depth analysis
                '-----------------------------------------
                If MOD_3D_Project.DesignSections(dsIndex).Stages(0).HelicalSettings.PerformDepthAnalysis Then

                    ' Sets the three column widths for the depth table, one for each of depth,
                    ' compression and tension.
                    Dim td(3) As Integer
                    td(0) = 120
                    td(1) = 120
                    td(2) = 120
                    ' The first index is the column (0 to 2). The second index is the row: row 0
                    ' is the header and there is one row per Zdepth entry. For example, 10 depths
                    ' (upper bound 9) give rows 0 to 10. All values come from the first pile
                    ' support only.
                    Dim txt(2, MOD_3D_Project.DesignSections(dsIndex).PileSupports(0).MyRes.Zdepth.GetUpperBound(0) + 1) As String

                    ' The header texts take their units from GeneralInfo, length for depth and
                    ' force for the capacities.
                    txt(0, 0) = "Depth (" + MOD_3D_Project.GeneralInfo.UnitL + ")"
                    txt(1, 0) = "Compression capacity (" + MOD_3D_Project.GeneralInfo.UnitF + ")"
                    txt(2, 0) = "Tension capacity (" + MOD_3D_Project.GeneralInfo.UnitF + ")"

                    For i As Integer = 0 To MOD_3D_Project.DesignSections(dsIndex).PileSupports(0).MyRes.Zdepth.GetUpperBound(0)
                        ' Math.Round returns a Double, and Option Strict Off lets it convert
                        ' implicitly into the String cell. Depth is rounded to 3 decimals and both
                        ' capacities to GeneralInfo.RoundF. FdepthCOMP and FdepthTEN are read at
                        ' the same indices as Zdepth, so they need at least as many entries.
                        txt(0, i + 1) = Math.Round(MOD_3D_Project.DesignSections(dsIndex).PileSupports(0).MyRes.Zdepth(i), 3)
                        txt(1, i + 1) = Math.Round(MOD_3D_Project.DesignSections(dsIndex).PileSupports(0).MyRes.FdepthCOMP(i), Project3D.GeneralInfo.RoundF)
                        txt(2, i + 1) = Math.Round(MOD_3D_Project.DesignSections(dsIndex).PileSupports(0).MyRes.FdepthTEN(i), Project3D.GeneralInfo.RoundF)
                    Next

                    ' Adds the finished grid as one table under the given caption, with all
                    ' borders and the section text font.
                    builder.addTable(0, "Table: Min. capacity vs. depth", td, txt, BorderSide.All, SECTION_TEXT_FONT, 2, True)

                End If


                ' Each stage is drawn separately. The flag overrides below are set and undone
                ' inside each pass, so one stage's drawing does not change the settings for the
                ' next.
                For iStage As Integer = 0 To iCount

                    If section.Stages(iStage).IncludeInReport Then

                        Dim Wp As Integer = 560 ' page width
                        Dim Hp As Integer = 745 ' page height

                        ' Creates a 622 x 745 canvas (Wp + 62 by Hp) and clears it to white,
                        ' because a new Bitmap starts out transparent.
                        Dim hBit As Bitmap = New Bitmap(Wp + 62, Hp) ' A1 300% --> white border
                        Dim g As Graphics = Graphics.FromImage(hBit)
                        g.Clear(Color.White)

                        '--------------------------------------------------------
                        ' set drawing of Soil and CF
                        '--------------------------------------------------------

                        Dim oldShow_Soil_CF As Boolean = Show_Soil_CF
                        ' Saves the shared display flags, the Show_Result* flags and
                        ' DrawMyResults(28), so that the user's on-screen settings can be put back
                        ' after the print rendering.
                        Dim oldShow_XY As Boolean = Show_XY
                        Dim oldShow_MinMax As Boolean = Show_MinMax
                        Dim oldShow_Envelopes As Boolean = Show_Envelopes
                        Dim oldShow_AnalysisSummary As Boolean = Show_AnalysisSummary
                        Dim oldShow_Dimensions As Boolean = Show_Dimensions
                        Dim oldShow_ToeFS As Boolean = Show_ToeFS
                        Dim oldShow_Assumptions As Boolean = Show_Assumptions
                        Dim oldShow_WaterElevations As Boolean = Show_WaterElevations
                        Dim oldshow_GlobalEnvelopes As Boolean = Show_GlobalEnvelopes
                        Dim oldShow_Ratio_Combined As Boolean = Show_Ratio_Combined
                        Dim oldShow_Ratio_Moment As Boolean = Show_Ratio_Moment
                        Dim oldShow_Ratio_Shear As Boolean = Show_Ratio_Shear
                        Dim oldAuto_SoilKP As Boolean = Auto_SoilKP
                        Dim oldAuto_SoilKP_Caquot As Boolean = Auto_SoilKP_Caquot
                        Dim oldShow_InfoOnSide As Boolean = Show_InfoOnSide
                        Dim oldShow_InfoOnSideInPrint As Boolean = Show_InfoOnSideInPrint
                        Dim oldShow_WallRatiosAsDiagrams As Boolean = Show_WallRatiosAsDiagrams
                        Dim oldShowAxes As Boolean = ShowAxes
                        Dim oldShowGrid As Boolean = ShowGrid
                        Dim oldHelicalSetting_Show_ResultControling As Boolean = Show_ResultControling
                        Dim oldHelicalSetting_Show_ResultCylinder As Boolean = Show_ResultCylinder
                        Dim oldHelicalSetting_Show_ResultPlates As Boolean = Show_ResultPlates
                        Dim oldHelicalSetting_Show_ResultTension As Boolean = Show_ResultTension
                        Dim oldDrawMyResults8 As Boolean = DrawMyResults(28)

                        ' Forces result entry 28 on for this sketch only. It is reset to the saved
                        ' value after the image is added.
                        DrawMyResults(28) = True

                        ' Print overrides turn off axes, grid, envelopes, ratios, side info and
                        ' automatic soil Kp, and keep min/max values and dimensions on, so every
                        ' stage sketch has the same plain layout.
                        Show_XY = False
                        Show_MinMax = True
                        Show_Envelopes = False
                        Show_AnalysisSummary = False
                        Show_Dimensions = True
                        Show_ToeFS = False
                        Show_Assumptions = False
                        Show_WaterElevations = False
                        Show_GlobalEnvelopes = False
                        Show_Ratio_Combined = False
                        Show_Ratio_Moment = False
                        Show_Ratio_Shear = False
                        Auto_SoilKP = False
                        Auto_SoilKP_Caquot = False
                        Show_InfoOnSide = False
                        Show_InfoOnSideInPrint = False
                        Show_WallRatiosAsDiagrams = False
                        ShowAxes = False
                        ShowGrid = False

                        ' Draws the stage into g through the shared flags just set, with a 560 x
                        ' 775 drawing area and an origin moved from ModMain.XoGen and ZoGen by -30
                        ' and -50. The override flags must already be in place when this call
                        ' runs.
                        UpdateExcavationStages(section, _
                                               g, 560, 775, _
                                               section.Stages(iStage), section.MyInfo, section.GlobalXY, iStage, ModMain.XoGen - 30, ModMain.ZoGen - 50, ModMain.Show_InfoOnSide, False, True, DrawMyResults, dsIndex, False)

                        ' Puts back every flag overridden above, in the same order they were
                        ' saved.
                        Show_XY = oldShow_XY
                        Show_MinMax = oldShow_MinMax
                        Show_Envelopes = oldShow_Envelopes
                        Show_AnalysisSummary = oldShow_AnalysisSummary
                        Show_Dimensions = oldShow_Dimensions
                        Show_ToeFS = oldShow_ToeFS
                        Show_Assumptions = oldShow_Assumptions
                        Show_WaterElevations = oldShow_WaterElevations
                        Show_GlobalEnvelopes = oldshow_GlobalEnvelopes
                        Show_Ratio_Combined = oldShow_Ratio_Combined
                        Show_Ratio_Moment = oldShow_Ratio_Moment
                        Show_Ratio_Shear = oldShow_Ratio_Shear
                        Auto_SoilKP = oldAuto_SoilKP
                        Auto_SoilKP_Caquot = oldAuto_SoilKP_Caquot
                        Show_InfoOnSide = oldShow_InfoOnSide
                        Show_InfoOnSideInPrint = oldShow_InfoOnSideInPrint
                        Show_WallRatiosAsDiagrams = oldShow_WallRatiosAsDiagrams
                        ShowAxes = oldShowAxes
                        ShowGrid = oldShowGrid

                        ' With the info rectangle on, the bitmap goes through
                        ' Utils.insertInfoRectangle. It adds a label such as "DS: 2, Stage 1", the
                        ' engineer, the company, the owner and version details, the shortened file
                        ' name, today's short date and the StageSketch logo.
                        If useInfoRectInSketches Then
                            builder.addImage(0, Utils.insertInfoRectangle(hBit, "DS: " + CStr(dsIndex) + ", " + MOD_3D_Project.DesignSections(dsIndex).Stages(iStage).Name, _
                                                                          Project3D.GeneralInfo.Engineer, Project3D.GeneralInfo.Company, Utils.infoRectOwner(), Utils.infoRectVersion(), tmpFilename, Date.Now.ToShortDateString, ReportContent.getImage("StageSketch", "logo")))
                        Else
                            builder.addImage(0, hBit)
                        End If

                        ' Adds vertical space after each sketch, reusing the title indent value as
                        ' the height.
                        builder.addSpace(SECTION_TITLE_LEFT)

                        ' Resets the Show_Result* flags to the values they had before this stage
                        ' was drawn.
                        Show_ResultControling = oldHelicalSetting_Show_ResultControling
                        Show_ResultCylinder = oldHelicalSetting_Show_ResultCylinder
                        Show_ResultPlates = oldHelicalSetting_Show_ResultPlates
                        Show_ResultTension = oldHelicalSetting_Show_ResultTension

                        ' Restores result entry 28, which closes the override started before
                        ' drawing.
                        DrawMyResults(28) = oldDrawMyResults8

                    End If

                Next


                ' This point is reached only if no exception occurred while building the section.
                Return builder.getReport

            Catch ex As Exception
                ' Any failure, such as a missing stage or an empty PileSupports list, makes the
                ' whole section Nothing rather than a partial report.
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Produces sketches for the stages that have settlement analysis switched on. Each such
        ''' stage gets its P-y table first and then its sketch, which is drawn with result entry 24
        ''' on and entry 28 off.
        ''' </summary>
        Public Shared Function stageSketchesWithSettlementAnalysis(ByRef dsIndex As Integer) As DevExpress.XtraReports.UI.XtraReport

            Dim builder As New XtraReportBuilder

            Try

                Dim section As DesignSection = MOD_3D_Project.DesignSections(dsIndex)

                Dim iCount As Integer = section.Stages.Count - 1

                '-----------------------------------------
                ' check settlement analysis
                '-----------------------------------------

                Dim performdev As Boolean = False
                ' Checks whether any stage requests settlement analysis. This lets the function
                ' exit before any content is built if none does.
                For k As Integer = 0 To iCount
                    If MOD_3D_Project.DesignSections(dsIndex).Stages(k).HelicalSettings.PerformSettlementAnalysis Then performdev = True
                Next
                ' With no stage requesting settlement analysis, the thrown exception is caught
                ' below, so the caller gets Nothing instead of a report with only a title.
                If Not performdev Then Throw New Exception

                Dim tmpFilename As String = MyProjectFilename
                If tmpFilename.Length > 60 Then
                    tmpFilename = MyProjectFilename.Substring(0, 5) + ".." + MyProjectFilename.Substring(tmpFilename.Length - 60)
                End If
                With builder.addLine(SECTION_TITLE_LEFT, 600, ReportContent.getBlock("StageSketch", "title"), SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                builder.addSpace(5)
                builder.addLines(0, ReportContent.getBlock("StageSketch", "text"), SECTION_TEXT_FONT)

                '-----------------------------------------
                'add settlement analysis
                '-----------------------------------------

                For iStage As Integer = 0 To iCount

                    ' A stage must be both included in the report and have its own settlement flag
                    ' set. Stages that only pass the earlier check are skipped here.
                    If section.Stages(iStage).IncludeInReport And section.Stages(iStage).HelicalSettings.PerformSettlementAnalysis Then

                        '------------------------------------------
                        'add table of settlement analysis
                        '------------------------------------------

                        Dim td(1) As Integer
                        td(0) = 200
                        td(1) = 200
                        ' Builds a two-column grid with a header row plus one row for each y value
                        ' in this stage's P-y response from the first pile support. For example, 8
                        ' points (upper bound 7) give rows 0 to 8.
                        Dim txt(1, MOD_3D_Project.DesignSections(dsIndex).PileSupports(0).MyRes.PYresponse(iStage).y.GetUpperBound(0) + 1) As String

                        txt(0, 0) = "Axial load P (" + MOD_3D_Project.GeneralInfo.UnitF + ")"
                        txt(1, 0) = "Pile settlement y (" + MOD_3D_Project.GeneralInfo.UnitD + ")"

                        For i As Integer = 0 To MOD_3D_Project.DesignSections(dsIndex).PileSupports(0).MyRes.PYresponse(iStage).y.GetUpperBound(0)
                            ' Load P is rounded to GeneralInfo.RoundF and settlement y to 3
                            ' decimals, with implicit conversion to String. P is read at the
                            ' indices of y, so it needs at least as many entries.
                            txt(0, i + 1) = Math.Round(MOD_3D_Project.DesignSections(dsIndex).PileSupports(0).MyRes.PYresponse(iStage).P(i), Project3D.GeneralInfo.RoundF)
                            txt(1, i + 1) = Math.Round(MOD_3D_Project.DesignSections(dsIndex).PileSupports(0).MyRes.PYresponse(iStage).y(i), 3)
                        Next

                        ' The table caption ends with the zero-based stage index, so the first
                        ' stage is labelled "stage 0".
                        builder.addTable(0, "Table: Estimated P-y pile response stage " + CStr(iStage), td, txt, BorderSide.All, SECTION_TEXT_FONT, 2, True)

                        Dim Wp As Integer = 560 ' page width
                        Dim Hp As Integer = 745 ' page height

                        Dim hBit As Bitmap = New Bitmap(Wp + 62, Hp) ' A1 300% --> white border
                        Dim g As Graphics = Graphics.FromImage(hBit)
                        g.Clear(Color.White)

                        '--------------------------------------------------------
                        ' set drawing of Soil and CF
                        '--------------------------------------------------------

                        Dim oldShow_Soil_CF As Boolean = Show_Soil_CF
                        Dim oldShow_XY As Boolean = Show_XY
                        Dim oldShow_MinMax As Boolean = Show_MinMax
                        Dim oldShow_Envelopes As Boolean = Show_Envelopes
                        Dim oldShow_AnalysisSummary As Boolean = Show_AnalysisSummary
                        Dim oldShow_Dimensions As Boolean = Show_Dimensions
                        Dim oldShow_ToeFS As Boolean = Show_ToeFS
                        Dim oldShow_Assumptions As Boolean = Show_Assumptions
                        Dim oldShow_WaterElevations As Boolean = Show_WaterElevations
                        Dim oldshow_GlobalEnvelopes As Boolean = Show_GlobalEnvelopes
                        Dim oldShow_Ratio_Combined As Boolean = Show_Ratio_Combined
                        Dim oldShow_Ratio_Moment As Boolean = Show_Ratio_Moment
                        Dim oldShow_Ratio_Shear As Boolean = Show_Ratio_Shear
                        Dim oldAuto_SoilKP As Boolean = Auto_SoilKP
                        Dim oldAuto_SoilKP_Caquot As Boolean = Auto_SoilKP_Caquot
                        Dim oldShow_InfoOnSide As Boolean = Show_InfoOnSide
                        Dim oldShow_InfoOnSideInPrint As Boolean = Show_InfoOnSideInPrint
                        Dim oldShow_WallRatiosAsDiagrams As Boolean = Show_WallRatiosAsDiagrams
                        Dim oldShowAxes As Boolean = ShowAxes
                        Dim oldShowGrid As Boolean = ShowGrid
                        Dim oldHelicalSetting_Show_ResultControling As Boolean = Show_ResultControling
                        Dim oldHelicalSetting_Show_ResultCylinder As Boolean = Show_ResultCylinder
                        Dim oldHelicalSetting_Show_ResultPlates As Boolean = Show_ResultPlates
                        Dim oldHelicalSetting_Show_ResultTension As Boolean = Show_ResultTension
                        Dim oldDrawMyResults8 As Boolean = DrawMyResults(28)
                        ' Also saves DrawMyResults(24), because this sketch switches entry 24 on
                        ' and entry 28 off. This is the reverse of the depth sketch.
                        Dim oldDrawMyResults9 As Boolean = DrawMyResults(24)

                        DrawMyResults(24) = True

                        DrawMyResults(28) = False

                        Show_XY = False
                        Show_MinMax = True
                        Show_Envelopes = False
                        Show_AnalysisSummary = False
                        Show_Dimensions = True
                        Show_ToeFS = False
                        Show_Assumptions = False
                        Show_WaterElevations = False
                        Show_GlobalEnvelopes = False
                        Show_Ratio_Combined = False
                        Show_Ratio_Moment = False
                        Show_Ratio_Shear = False
                        Auto_SoilKP = False
                        Auto_SoilKP_Caquot = False
                        Show_InfoOnSide = False
                        Show_InfoOnSideInPrint = False
                        Show_WallRatiosAsDiagrams = False
                        ShowAxes = False
                        ShowGrid = False

                        UpdateExcavationStages(section, _
                                               g, 560, 775, _
                                               section.Stages(iStage), section.MyInfo, section.GlobalXY, iStage, ModMain.XoGen - 30, ModMain.ZoGen - 50, ModMain.Show_InfoOnSide, False, True, DrawMyResults, dsIndex, False)

                        ' Restores the display flags right after drawing. The result entries are
                        ' restored only after the image has been added.
                        Show_XY = oldShow_XY
                        Show_MinMax = oldShow_MinMax
                        Show_Envelopes = oldShow_Envelopes
                        Show_AnalysisSummary = oldShow_AnalysisSummary
                        Show_Dimensions = oldShow_Dimensions
                        Show_ToeFS = oldShow_ToeFS
                        Show_Assumptions = oldShow_Assumptions
                        Show_WaterElevations = oldShow_WaterElevations
                        Show_GlobalEnvelopes = oldshow_GlobalEnvelopes
                        Show_Ratio_Combined = oldShow_Ratio_Combined
                        Show_Ratio_Moment = oldShow_Ratio_Moment
                        Show_Ratio_Shear = oldShow_Ratio_Shear
                        Auto_SoilKP = oldAuto_SoilKP
                        Auto_SoilKP_Caquot = oldAuto_SoilKP_Caquot
                        Show_InfoOnSide = oldShow_InfoOnSide
                        Show_InfoOnSideInPrint = oldShow_InfoOnSideInPrint
                        Show_WallRatiosAsDiagrams = oldShow_WallRatiosAsDiagrams
                        ShowAxes = oldShowAxes
                        ShowGrid = oldShowGrid

                        If useInfoRectInSketches Then
                            builder.addImage(0, Utils.insertInfoRectangle(hBit, "DS: " + CStr(dsIndex) + ", " + MOD_3D_Project.DesignSections(dsIndex).Stages(iStage).Name, _
                                                                          Project3D.GeneralInfo.Engineer, Project3D.GeneralInfo.Company, Utils.infoRectOwner(), Utils.infoRectVersion(), tmpFilename, Date.Now.ToShortDateString, ReportContent.getImage("StageSketch", "logo")))
                        Else
                            builder.addImage(0, hBit)
                        End If

                        builder.addSpace(SECTION_TITLE_LEFT)

                        Show_ResultControling = oldHelicalSetting_Show_ResultControling
                        Show_ResultCylinder = oldHelicalSetting_Show_ResultCylinder
                        Show_ResultPlates = oldHelicalSetting_Show_ResultPlates
                        Show_ResultTension = oldHelicalSetting_Show_ResultTension

                        DrawMyResults(28) = oldDrawMyResults8
                        ' Puts back entry 24 as well. Skipping it would leave entry 24 forced on
                        ' for later drawing after this report is built.
                        DrawMyResults(24) = oldDrawMyResults9

                    End If

                Next

                Return builder.getReport

            Catch ex As Exception
                ' Any failure, including the exception raised when no stage has settlement
                ' analysis, returns Nothing.
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Produces the assumptions section. It has two tables filled by the design section itself:
        ''' main pile analysis assumptions and effective stress shaft friction assumptions.
        ''' </summary>
        Public Shared Function stageAssumptions(ByVal dsIndex As Integer) As DevExpress.XtraReports.UI.XtraReport

            Dim builder As New XtraReportBuilder

            Try

                ' Starts the section on a new page, which the sketch sections do not do.
                builder.addPageBreak()

                With builder.addLine(SECTION_TITLE_LEFT, 600, "Stage assumptions for pile analysis", SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                builder.addSpace(5)

                builder.addLines(0, ReportContent.getBlock("StageAssumptions", "text"), SECTION_TEXT_FONT)

                Dim section As DesignSection = MOD_3D_Project.DesignSections(dsIndex)
                Dim td() As Integer
                Dim txt(,) As String

                builder.addLine(16, lstr(378), TABLE_TITLE_FONT)
                ' txt is filled by this call, since nothing else assigns it before it is used in
                ' the lines below.
                section.GenerateHelicalAnalysisAssumptionsTable(txt)
                ' There is one width entry per index of the first dimension of txt. The loop sets
                ' the middle entries to 70, and the first and last entries are set next.
                ReDim td(txt.GetUpperBound(0))
                For i As Integer = 1 To td.GetUpperBound(0)
                    td(i) = 70
                Next
                ' For a grid whose first-dimension upper bound is 4, the widths become 80, 70, 70,
                ' 70, 100. With an upper bound of 0, both assignments hit the same entry and the
                ' last one (100) wins.
                td(0) = 80 : td(td.GetUpperBound(0)) = 100
                builder.addTable(0, "Table: Pile main analysis assumptions", td, txt, BorderSide.All, SECTION_TEXT_FONT, 2, True)

                builder.addSpace(10)
                ' txt is refilled for the second table, and td is resized to match it.
                section.GenerateHelicalAnalysisAssumptionsTable_EffectiveStressMethod(txt)
                ReDim td(txt.GetUpperBound(0))
                For i As Integer = 1 To td.GetUpperBound(0)
                    td(i) = 70
                Next
                ' Widens entries 0 and 3 to 100. This needs at least four entries; a smaller grid
                ' raises an index error, which the Catch turns into Nothing.
                td(0) = 100 : td(3) = 100
                builder.addTable(0, "Table: Pile shaft friction effective stress method assumptions", td, txt, BorderSide.All, SECTION_TEXT_FONT, 2, True)

                Return builder.getReport

            Catch ex As Exception
                ' A failure in either table generator drops the whole assumptions section.
                Return Nothing
            End Try

        End Function

    End Class


End Module
