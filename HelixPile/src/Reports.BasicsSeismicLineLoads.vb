' Builds the individual report sections as XtraReport objects, most of them through
' XtraReportBuilder. Fixed sections take their titles, text and images from ReportContent blocks;
' seismic lays out one table row per stage; lineLoads nests one hand-built subreport per line
' load; shadingGraphs renders one sketch image per reportable stage with a single result shading
' switched on. Every function returns the finished report, or Nothing if any exception is raised
' while building it. shadingGraphs changes the shared DrawMyResults flags and puts them back in a
' Finally block, so callers see them unchanged afterwards.
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_DesignSection
Imports HelixPile.SubReport

Partial Module Reports

    Partial Public Class SubReport


        ''' <summary>
        ''' Returns a report of stage sketches for design section dsIndex, each drawn with the one
        ''' shading layer chosen by the shading code (0 to 5). Only stages whose flow net is
        ''' calculated and that are marked for the report produce an image, followed by a 10-unit
        ''' gap.
        ''' </summary>
        Public Shared Function shadingGraphs(ByVal shading As Integer, ByVal dsIndex As Integer) As XtraReport
            Try
                Dim d As New XtraReportBuilder
                Dim DS As DesignSection = DesignSections(dsIndex)
                Dim dsFilename As String = MOD_DesignSection.MyProjectFilename
                ' Long project paths are shortened for the info box to the first 5 characters,
                ' "..", then the last 60 characters. For example, an 80-character path becomes
                ' characters 0 to 4, then "..", then characters 20 to 79, which is 67 characters
                ' in all.
                If dsFilename.Length > 60 Then
                    dsFilename = MOD_DesignSection.MyProjectFilename.Substring(0, 5) + ".." + _
                        MOD_DesignSection.MyProjectFilename.Substring(dsFilename.Length - 60)
                End If

                ' DrawMyResults is shared state and is passed to PrintStageSketch, so a full copy
                ' is kept here and written back in the Finally block below.
                Dim DrawMySavedResults(0 To DrawMyResults.GetUpperBound(0)) As Boolean
                Dim i As Integer
                For i = 0 To DrawMyResults.GetUpperBound(0)
                    DrawMySavedResults(i) = DrawMyResults(i)
                Next

                Try
                ' All six shading flags are cleared first so that, after the Select below, at most
                ' one of them is on.
                DrawMyResults(11) = False
                DrawMyResults(12) = False
                DrawMyResults(14) = False
                DrawMyResults(15) = False
                DrawMyResults(16) = False
                DrawMyResults(17) = False

                ' The shading code does not map to the indices in order: 0→11, 1→12, 2→14, 3→17,
                ' 4→15, 5→16. Any other value leaves all six flags off, so sketches are drawn
                ' without any of these shadings.
                Select Case shading
                    Case 0
                        DrawMyResults(11) = True
                    Case 1
                        DrawMyResults(12) = True
                    Case 2
                        DrawMyResults(14) = True
                    Case 3
                        DrawMyResults(17) = True
                    Case 4
                        DrawMyResults(15) = True
                    Case 5
                        DrawMyResults(16) = True
                End Select

                ' One bitmap and one Graphics object serve every stage. The bitmap is cleared to
                ' white before each sketch, and the print arguments wrap the same Graphics so
                ' PrintStageSketch draws straight into it.
                Dim b As New Bitmap(622, 325)
                Dim g As Graphics = Graphics.FromImage(b)
                Dim GraphArea As New System.Drawing.Printing.PrintPageEventArgs(g, _
                    New Rectangle(0, 0, 622, 350), New Rectangle(0, 0, 622, 350), Nothing)

                For i = 0 To DS.Stages().Count - 1
                    If DS.Stages(i).FlowNetIsCalculated And DS.Stages(i).IncludeInReport Then
                        g.Clear(Color.White)
                        ' The sketch goes into the region starting at (10, 50) with size 560 by
                        ' 275, inside the 622 by 325 bitmap. The local DrawMyResults flags are
                        ' what select the shading.
                        PrintStageSketch( _
                            GraphArea, _
                            i, _
                            DS.Stages(i), _
                            DS.ProjectInfo, _
                            DS.GlobalXY, _
                            10, 50, 560, 275, _
                            ModMain.Show_Envelopes, True, DS, ShowInfoOnSideInReports, ShowAssumptionsOnBottomReports, _
                            DrawMyResults, dsIndex, False)
                        ' When info rectangles are enabled, the sketch is framed with a caption
                        ' naming the design section and stage index, plus engineer, company,
                        ' owner, version, the shortened file name and today's short date.
                        If (useInfoRectInSketches) Then
                            d.addImage(0, Utils.insertInfoRectangle(b, _
                                    "DS: " & dsIndex & ", Stage: " & i, _
                                    MOD_3D_Project.Project3D.GeneralInfo.Engineer, _
                                    MOD_3D_Project.Project3D.GeneralInfo.Company, _
                                    Utils.infoRectOwner(), _
                                    Utils.infoRectVersion, _
                                    dsFilename, _
                                    Date.Now.ToShortDateString))
                        Else
                            d.addImage(0, b)
                        End If
                        d.addSpace(10)
                    End If
                Next
                g.Dispose()

                Finally
                ' Runs whether or not drawing failed, so a failed sketch never leaves the global
                ' result flags in the single-shading state. Any exception still reaches the outer
                ' Catch, which returns Nothing.
                For i = 0 To DrawMyResults.GetUpperBound(0)
                    DrawMyResults(i) = DrawMySavedResults(i)
                Next
                End Try

                shadingGraphs = d.getReport()
            Catch ex As Exception
                shadingGraphs = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns the basics and units section: two titled parts, each made of text, image, text,
        ''' image, all taken from the "BasicUnits" content block under keys title_1/2, text_1 to
        ''' text_4 and image_1 to image_4.
        ''' </summary>
        Public Shared Function basicsAndUnits() As XtraReport
            Try
                Dim d As New XtraReportBuilder

                ' Section titles are 600 wide with a 2-width bottom border that acts as an
                ' underline. The same pattern, followed by a 4-unit gap, starts every section in
                ' this class.
                With d.addLine(SECTION_TITLE_LEFT, 600, _
                         ReportContent.getBlock("BasicUnits", "title_1"), _
                         SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                d.addSpace(4)

                d.addLines(0, ReportContent.getBlock("BasicUnits", "text_1"), SECTION_TEXT_FONT)
                d.addImage(0, ReportContent.getImage("BasicUnits", "image_1"))
                d.addLines(0, ReportContent.getBlock("BasicUnits", "text_2"), SECTION_TEXT_FONT)
                d.addImage(0, ReportContent.getImage("BasicUnits", "image_2"))

                With d.addLine(SECTION_TITLE_LEFT, 600, _
                            ReportContent.getBlock("BasicUnits", "title_2"), _
                            SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                d.addSpace(4)

                d.addLines(0, ReportContent.getBlock("BasicUnits", "text_3"), SECTION_TEXT_FONT)
                d.addImage(0, ReportContent.getImage("BasicUnits", "image_3"))
                d.addLines(0, ReportContent.getBlock("BasicUnits", "text_4"), SECTION_TEXT_FONT)
                d.addImage(0, ReportContent.getImage("BasicUnits", "image_4"))

                basicsAndUnits = d.getReport()
            Catch ex As Exception
                basicsAndUnits = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns the codes section: a title and one text block from the "Codes" content.
        ''' </summary>
        Public Shared Function codes() As XtraReport
            Try
                Dim d As New XtraReportBuilder

                With d.addLine(SECTION_TITLE_LEFT, 600, _
                         ReportContent.getBlock("Codes", "title"), _
                         SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                d.addSpace(4)

                d.addLines(0, ReportContent.getBlock("Codes", "text"), SECTION_TEXT_FONT)

                codes = d.getReport()
            Catch ex As Exception
                codes = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns the scope section: a title and one text block from the "Scope" content.
        ''' </summary>
        Public Shared Function scope() As XtraReport
            Try
                Dim d As New XtraReportBuilder

                With d.addLine(SECTION_TITLE_LEFT, 600, _
                         ReportContent.getBlock("Scope", "title"), _
                         SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                d.addSpace(4)

                d.addLines(0, ReportContent.getBlock("Scope", "text"), SECTION_TEXT_FONT)

                scope = d.getReport()
            Catch ex As Exception
                scope = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns the references section: a title and one text block from the "References"
        ''' content.
        ''' </summary>
        Public Shared Function references() As XtraReport
            Try
                Dim d As New XtraReportBuilder

                With d.addLine(SECTION_TITLE_LEFT, 600, _
                         ReportContent.getBlock("References", "title"), _
                         SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                d.addSpace(4)

                d.addLines(0, ReportContent.getBlock("References", "text"), SECTION_TEXT_FONT)

                references = d.getReport()
            Catch ex As Exception
                references = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns the general assumptions section. It is the only section here that forces a page
        ''' break before its title, so it always starts on a new page.
        ''' </summary>
        Public Shared Function generalAssumptions() As XtraReport
            Try
                Dim d As New XtraReportBuilder

                d.addPageBreak()
                With d.addLine(SECTION_TITLE_LEFT, 600, _
                                    ReportContent.getBlock("GeneralAssumptions", "title"), _
                                    SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                d.addSpace(4)

                d.addLines(0, ReportContent.getBlock("GeneralAssumptions", "text"), SECTION_TEXT_FONT)

                generalAssumptions = d.getReport()
            Catch ex As Exception
                generalAssumptions = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns the design parameters section: a title, the text block, then the legend block,
        ''' all from the "DesignParameters" content.
        ''' </summary>
        Public Shared Function designParameters() As XtraReport
            Try
                Dim d As New XtraReportBuilder

                With d.addLine(SECTION_TITLE_LEFT, 600, _
                         ReportContent.getBlock("DesignParameters", "title"), _
                         SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                d.addSpace(4)

                d.addLines(0, ReportContent.getBlock("DesignParameters", "text"), SECTION_TEXT_FONT)
                d.addLines(0, ReportContent.getBlock("DesignParameters", "legend"), SECTION_TEXT_FONT)

                designParameters = d.getReport()
            Catch ex As Exception
                designParameters = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns the seismic section for design section dsIndex: title and text, then a table of
        ''' each stage's seismic settings, then the legend.
        ''' </summary>
        Public Shared Function seismic(ByVal dsIndex As Integer) As XtraReport
            Try
                Dim d As New XtraReportBuilder

                'Seismic Section
                With d.addLine(SECTION_TITLE_LEFT, 600, _
                         ReportContent.getBlock("Seismic", "title"), _
                         SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                d.addSpace(4)

                d.addLines(0, ReportContent.getBlock("Seismic", "text"), SECTION_TEXT_FONT)

                Dim DS As DesignSection = DesignSections(dsIndex)
                ' This loop runs exactly once, so exactly one table is produced.
                For iii = 0 To 0
                    Dim Stages As List(Of Stage) = DS.Stages()

                    ' Seven column widths, one per column of S, for 580 units in all.
                    Dim WidthArray() As Integer = New Integer() {80, 80, 80, 80, 80, 80, 100}
                    ' S is indexed (column, row). Rows 0 and 1 hold a two-line header and each
                    ' stage takes row i + 2, so three stages give rows 0 to 4.
                    Dim S(0 To 6, 0 To Stages.Count - 1 + 2) As String

                    S(0, 0) = "Stage"
                    S(1, 0) = "Seismic g"
                    S(2, 0) = "Method"
                    S(3, 0) = "aX"
                    S(4, 0) = "aY"
                    S(5, 0) = "Beta"
                    S(6, 0) = "Building Code Used"

                    S(0, 1) = "Number"
                    S(1, 1) = "Used"
                    S(2, 1) = "Used"
                    S(3, 1) = "(g)"
                    S(4, 1) = "(g)"
                    S(5, 1) = ""
                    S(6, 1) = "(Name)"

                    For i = 0 To Stages.Count - 1
                        S(0, i + 2) = i.ToString

                        ' Shows whether the stage uses its seismic load at all. The remaining
                        ' columns are filled either way.
                        If Stages(i).EQ_Use Then
                            S(1, i + 2) = "Yes"
                        Else
                            S(1, i + 2) = "No"
                        End If

                        ' EQ_Method codes 0 to 3 are named here. Any other value leaves the cell
                        ' Nothing.
                        Select Case Stages(i).EQ_Method
                            Case 0
                                S(2, i + 2) = "Semi-rigid wall with B"
                            Case 1
                                S(2, i + 2) = "Richards-Shi 1994"
                            Case 2
                                S(2, i + 2) = "Building Code"
                            Case 3
                                S(2, i + 2) = "User Specified"
                        End Select

                        ' Accelerations and Beta are rounded to 4 decimals before display. EQ_az
                        ' is what fills the "aY" column.
                        S(3, i + 2) = Math.Round(Stages(i).EQ_ax, 4).ToString
                        S(4, i + 2) = Math.Round(Stages(i).EQ_az, 4).ToString
                        S(5, i + 2) = Math.Round(Stages(i).EQ_B, 4).ToString

                        ' The building code name is shown only for method 2 (Building Code). Codes
                        ' 0 to 4 are named, any other index leaves the cell Nothing, and every
                        ' other method shows "N/A".
                        If Stages(i).EQ_Method = 2 Then
                            Select Case Stages(i).EQ_CodeIndex
                                Case 0
                                    S(6, i + 2) = "California"
                                Case 1
                                    S(6, i + 2) = "Massachussetts"
                                Case 2
                                    S(6, i + 2) = "New York City"
                                Case 3
                                    S(6, i + 2) = "IBC 2004"
                                Case 4
                                    S(6, i + 2) = "AASHTO 2004"
                            End Select
                        Else
                            S(6, i + 2) = "N/A"
                        End If

                    Next

                    d.addSpace(4)

                    d.addLine(16, lstr(394), TABLE_TITLE_FONT)

                    ' The table is drawn with all four borders on its cells, in the section text
                    ' font.
                    d.addTable(0, WidthArray, S, _
                               BorderSide.Top + BorderSide.Bottom + BorderSide.Left + BorderSide.Right, _
                               SECTION_TEXT_FONT, 2, True)
                Next

                d.addLines(0, ReportContent.getBlock("Seismic", "legend"), SECTION_TEXT_FONT)

                seismic = d.getReport()
            Catch ex As Exception
                seismic = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Builds one line load's subreport by placing controls in a single report header band.
        ''' currentTop tracks the next free vertical position as labels are stacked, and the table
        ''' goes underneath them. index is the load's position in the design section's list.
        ''' </summary>
        Private Shared Function lineLoadReport(ByRef load As LineLoad, ByVal index As Integer) As XtraReport
            Try
                Dim subRep As New XtraReport

                Dim band As New ReportHeaderBand()
                band.Height = 0
                Dim currentTop As Integer = 0
                '-------------------------
                Dim lbl As New XRLabel()
                ' Heading label: a localized prefix from the strings XML, then the load index and
                ' its X position.
                lbl.Text = strings.SelectSingleNode("Str259").InnerText & index & ": X = " & load.X
                lbl.Top = currentTop
                lbl.Left = 16
                lbl.Height = 16
                lbl.Width = 500
                lbl.Font = TABLE_TITLE_FONT
                band.Controls.Add(lbl)
                currentTop += 16
                '-------------------------
                lbl = New XRLabel()
                ' Second line is one localized phrase when the load type counts as permanent, and
                ' another phrase otherwise.
                lbl.Text = IIf(LoadType.IsPermanent(load.Type), strings.SelectSingleNode("Str260").InnerText, strings.SelectSingleNode("Str261").InnerText)
                lbl.Top = currentTop
                lbl.Left = 0
                lbl.Height = SECTION_TEXT_HEIGHT
                lbl.Width = 600
                lbl.Font = SECTION_TEXT_FONT
                band.Controls.Add(lbl)
                currentTop += SECTION_TEXT_HEIGHT
                '-------------------------
                If load.IsOnWall Then
                    lbl = New XRLabel()
                    lbl.Text = strings.SelectSingleNode("Str262").InnerText & load.WallIndex
                    lbl.Top = currentTop
                    lbl.Left = 0
                    lbl.Height = SECTION_TEXT_HEIGHT
                    lbl.Width = 600
                    lbl.Font = SECTION_TEXT_FONT
                    band.Controls.Add(lbl)
                    currentTop += SECTION_TEXT_HEIGHT
                End If

                Dim WidthArray() As Integer = New Integer() {80, 80, 70, 70, 70, 70}

                Dim activeS As String = strings.SelectSingleNode("Str263").InnerText
                Dim nonactiveS As String = strings.SelectSingleNode("Str264").InnerText

                ' The number of stages comes from the length of IsActive. Z, Px and Pz are read
                ' with the same stage index, so each needs at least that many entries. Rows 0 and
                ' 1 are the header and unit rows.
                Dim S(0 To 5, 0 To load.IsActive.Length + 1) As String
                S(0, 0) = "Stage No"
                S(1, 0) = "Active"
                S(2, 0) = "X"
                S(3, 0) = "Z"
                S(4, 0) = "Px"
                S(5, 0) = "Py"
                S(0, 1) = ""
                ' The unit row of the Active column lists both localized words, for example
                ' active/inactive, so readers know which values can appear.
                S(1, 1) = activeS & "/" & nonactiveS
                ' X and Z are shown in the project length unit, and the two load columns in the
                ' UnitS unit from GeneralInfo.
                S(2, 1) = "(" & GeneralInfo().UnitL & ")"
                S(3, 1) = "(" & GeneralInfo().UnitL & ")"
                S(4, 1) = "(" & GeneralInfo().UnitS & ")"
                S(5, 1) = "(" & GeneralInfo().UnitS & ")"
                For i = 0 To load.IsActive.GetUpperBound(0)
                    S(0, i + 2) = i.ToString
                    S(1, i + 2) = IIf(load.IsActive(i), activeS, nonactiveS)
                    ' X does not vary by stage, so every row repeats the same value. Pz fills the
                    ' column headed "Py".
                    S(2, i + 2) = load.X
                    S(3, i + 2) = load.Z(i)
                    S(4, i + 2) = load.Px(i)
                    S(5, i + 2) = load.Pz(i)
                Next


                ' The row count passed here, IsActive.Length + 2, must match the row dimension of
                ' S so the two header rows and all stage rows are laid out.
                Dim t As DevExpress.XtraReports.UI.XRTable = _
                        Utils.createTable(load.IsActive.Length + 2, 8, WidthArray, S, _
                             BorderSide.Top + BorderSide.Bottom + BorderSide.Left + BorderSide.Right, _
                             TABLE_FONT, Color.Black, TABLE_BACKCOLOR1, TABLE_BACKCOLOR2, 2, TABLE_HEAD_BACKCOLOR)
                ' Placed directly below the last label, using the running currentTop.
                t.Top = 0 + currentTop
                t.Left = 0
                band.Controls.Add(t)

                subRep.Bands.Add(band)
                lineLoadReport = subRep
            Catch ex As Exception
                lineLoadReport = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns the line loads section for design section dsIndex: title and text, one subreport
        ''' per load in list order numbered from 0, then the legend. With no loads, only the title,
        ''' text and legend appear.
        ''' </summary>
        Public Shared Function lineLoads(ByVal dsIndex As Integer) As XtraReport
            Try
                Dim d As New XtraReportBuilder
                Dim loadList As List(Of LineLoad) = DesignSections(dsIndex).LineLoads

                With d.addLine(SECTION_TITLE_LEFT, 600, _
                         ReportContent.getBlock("LineLoads", "title"), _
                         SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                d.addSpace(4)

                d.addLines(0, ReportContent.getBlock("LineLoads", "text"), SECTION_TEXT_FONT)
                For i As Integer = 0 To loadList.Count - 1
                    d.addSubreport(0, lineLoadReport(loadList(i), i))
                Next
                d.addLines(0, ReportContent.getBlock("LineLoads", "legend"), SECTION_TEXT_FONT)

                lineLoads = d.getReport()
            Catch ex As Exception
                lineLoads = Nothing
            End Try
        End Function


    End Class

End Module
