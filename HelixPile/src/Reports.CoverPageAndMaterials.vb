' Builds the DevExpress report pieces for a printout: a contents list, a cover page, a
' design-section heading page and a structural materials section. Each public function stacks
' labels, spacing and page breaks, mostly through an XtraReportBuilder, and returns the finished
' XtraReport, or Nothing when any step throws. structuralMaterials calls the private
' structuralMaterial once per material array. Each call turns one array into a titled header table
' plus a data table, which is embedded as a subreport. coverPage and dsHeading set the shared
' ReportContent settings before reading any text block, and they leave those settings in place.
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting

Partial Module Reports

    Partial Public Class SubReport

        'Fonts

        Public Shared Function index(ByRef templ As ReportTemplate) As XtraReport

            ' Any exception while building the contents list is swallowed, and the caller receives
            ' Nothing instead of a partial report.
            Try

                Dim xbr As New XtraReportBuilder()
                ' The heading line gets a 2-unit bottom border, the same rule that
                ' structuralMaterials draws under its own title.
                Dim headder = xbr.addLine(SECTION_TITLE_LEFT, 600, lstr(22), SECTION_TITLE_FONT)

                headder.Borders = BorderSide.Bottom
                headder.BorderWidth = 2
                ' Adds one line per section, in template order, with 16 as the first argument. An
                ' empty sections collection yields just the heading and the page break.
                For i As Integer = 0 To templ.sections.count - 1
                    xbr.addLine(16, sstr(templ.sections.getSection(i)), TABLE_TITLE_FONT)
                Next

                'Return the report
                xbr.addPageBreak()
                ' The page break added just above makes whatever follows the contents list begin
                ' on a new page.
                Return xbr.getReport

            Catch ex As Exception
                Return Nothing
            End Try


        End Function

        ''' <summary>
        ''' Lays out one material family as a subreport. The group header carries the title and the
        ''' column header table, and the detail band carries one data column per material.
        ''' materialType selects which properties are shown and how wide each column is; only values
        ''' 0 to 4 fill the layout arrays. A Nothing array returns Nothing before any report object
        ''' is created.
        ''' </summary>
        Private Shared Function structuralMaterial(ByVal materialType As Integer, ByRef materials() As StructuralMaterial) As XtraReport
            If materials Is Nothing Then Return Nothing

            Dim r As XtraReport = Nothing

            Try

                ' Create a report.
                r = New XtraReport()


                'Reserve one details band for data
                Dim DetailBand1 As New DetailBand
                ' Both bands start at zero height; the controls added later set the space they
                ' use.
                DetailBand1.Height = 0


                'Reserve one header band for labels
                Dim GroupHeaderBand1 As New GroupHeaderBand
                GroupHeaderBand1.Height = 0

                ' Define table variable
                Dim table1 As XRTable = Nothing
                Dim table2 As XRTable = Nothing

                'Table title
                Dim tbl1Title As New XRLabel
                ' Because + binds tighter than &, the key is built from the sum, so materialType 4
                ' gives "Str104". If that node is missing, SelectSingleNode returns Nothing,
                ' reading InnerText throws, and the Catch returns Nothing.
                tbl1Title.Text = strings.SelectSingleNode("Str" & materialType + 100).InnerText
                tbl1Title.Top = 0
                tbl1Title.Left = 16
                tbl1Title.Height = 16
                tbl1Title.Width = 500
                tbl1Title.Font = TABLE_TITLE_FONT

                GroupHeaderBand1.Controls.Add(tbl1Title)

                ' cmTables holds column widths. hdrInfo holds, per column, a label (second index
                ' 0) and a unit text (second index 1). cmInfo holds, per column, the value for
                ' each material. The first index of all three is the column, so their column
                ' counts must agree.
                Dim cmTables() As Integer
                Dim hdrInfo(,) As String
                Dim cmInfo(,) As String

                Select Case materialType
                    ' Five equal columns of 100 give a 500-unit table; strength and modulus use
                    ' the UnitFy unit and density uses UnitDS.
                    Case 0
                        ReDim cmTables(4)
                        cmTables(0) = 100
                        cmTables(1) = 100
                        cmTables(2) = 100
                        cmTables(3) = 100
                        cmTables(4) = 100
                        ReDim hdrInfo(4, 1)
                        hdrInfo(0, 0) = "Name" : hdrInfo(0, 1) = ""
                        hdrInfo(1, 0) = "Strength Fy" : hdrInfo(1, 1) = "(" & GeneralInfo.UnitFy & ")"
                        hdrInfo(2, 0) = "Fu" : hdrInfo(2, 1) = "(" & GeneralInfo.UnitFy & ")"
                        hdrInfo(3, 0) = "Elastic E" : hdrInfo(3, 1) = "(" & GeneralInfo.UnitFy & ")"
                        hdrInfo(4, 0) = "Density g" : hdrInfo(4, 1) = "(" & GeneralInfo.UnitDS & ")"

                        ReDim cmInfo(4, materials.Length - 1)
                        ' With a zero-based array the lower bound is 0, so material i fills cmInfo
                        ' column i. Each value is stored into the String array through implicit
                        ' conversion.
                        For i = materials.GetLowerBound(0) To materials.Length - 1
                            cmInfo(0, i + materials.GetLowerBound(0)) = materials(i).Name
                            cmInfo(1, i + materials.GetLowerBound(0)) = materials(i).Ft(0)
                            cmInfo(2, i + materials.GetLowerBound(0)) = materials(i).Fut(0)
                            cmInfo(3, i + materials.GetLowerBound(0)) = materials(i).E
                            cmInfo(4, i + materials.GetLowerBound(0)) = materials(i).g
                        Next i
                    ' Five columns again; the tensile value comes from FcTP and is placed last,
                    ' after density.
                    Case 1
                        ReDim cmTables(4)
                        cmTables(0) = 100
                        cmTables(1) = 100
                        cmTables(2) = 100
                        cmTables(3) = 100
                        cmTables(4) = 100
                        ReDim hdrInfo(4, 1)
                        hdrInfo(0, 0) = "Name" : hdrInfo(0, 1) = ""
                        hdrInfo(1, 0) = "Strength Fc'" : hdrInfo(1, 1) = "(" & GeneralInfo.UnitFy & ")"
                        hdrInfo(2, 0) = "Elastic E" : hdrInfo(2, 1) = "(" & GeneralInfo.UnitFy & ")"
                        hdrInfo(3, 0) = "Density g" : hdrInfo(3, 1) = "(" & GeneralInfo.UnitDS & ")"
                        hdrInfo(4, 0) = "Tension Strength Ft" : hdrInfo(4, 1) = "(" & GeneralInfo.UnitFy & ")"

                        ReDim cmInfo(4, materials.Length - 1)
                        For i = materials.GetLowerBound(0) To materials.Length - 1
                            cmInfo(0, i + materials.GetLowerBound(0)) = materials(i).Name
                            cmInfo(1, i + materials.GetLowerBound(0)) = materials(i).Fc
                            cmInfo(2, i + materials.GetLowerBound(0)) = materials(i).E
                            cmInfo(3, i + materials.GetLowerBound(0)) = materials(i).g
                            cmInfo(4, i + materials.GetLowerBound(0)) = materials(i).FcTP
                        Next i
                    ' Three columns, 300 units wide in total; the strength value is read from Fb.
                    Case 2
                        ReDim cmTables(2)
                        cmTables(0) = 100
                        cmTables(1) = 100
                        cmTables(2) = 100
                        ReDim hdrInfo(2, 1)
                        hdrInfo(0, 0) = "Name" : hdrInfo(0, 1) = ""
                        hdrInfo(1, 0) = "Strength Fy" : hdrInfo(1, 1) = "(" & GeneralInfo.UnitFy & ")"
                        hdrInfo(2, 0) = "Elastic E" : hdrInfo(2, 1) = "(" & GeneralInfo.UnitFy & ")"

                        ReDim cmInfo(2, materials.Length - 1)
                        For i = materials.GetLowerBound(0) To materials.Length - 1
                            cmInfo(0, i + materials.GetLowerBound(0)) = materials(i).Name
                            cmInfo(1, i + materials.GetLowerBound(0)) = materials(i).Fb
                            cmInfo(2, i + materials.GetLowerBound(0)) = materials(i).E
                        Next i
                    ' Shows only name and modulus, in two 100-unit columns.
                    Case 3
                        ReDim cmTables(1)
                        cmTables(0) = 100
                        cmTables(1) = 100
                        ReDim hdrInfo(1, 1)
                        hdrInfo(0, 0) = "Name" : hdrInfo(0, 1) = ""
                        hdrInfo(1, 0) = "Elastic E" : hdrInfo(1, 1) = "(" & GeneralInfo.UnitFy & ")"

                        ReDim cmInfo(1, materials.Length - 1)
                        For i = materials.GetLowerBound(0) To materials.Length - 1
                            cmInfo(0, i + materials.GetLowerBound(0)) = materials(i).Name
                            cmInfo(1, i + materials.GetLowerBound(0)) = materials(i).E
                        Next i
                    ' Six columns of uneven width, 90 + 3×140 + 2×65 = 640 units, wider than the
                    ' other layouts. The long strength labels get the 140-unit columns.
                    Case 4
                        ReDim cmTables(5)
                        cmTables(0) = 90
                        cmTables(1) = 140
                        cmTables(2) = 140
                        cmTables(3) = 140
                        cmTables(4) = 65
                        cmTables(5) = 65
                        ReDim hdrInfo(5, 1)
                        hdrInfo(0, 0) = "Name" : hdrInfo(0, 1) = ""
                        hdrInfo(1, 0) = "Ultimate Bending Srtength Fbu" : hdrInfo(1, 1) = "(" & GeneralInfo.UnitFy & ")"
                        hdrInfo(2, 0) = "Ultimate Tensile Strength Ftu" : hdrInfo(2, 1) = "(" & GeneralInfo.UnitFy & ")"
                        hdrInfo(3, 0) = "Ultimate Shear Strength Fvu" : hdrInfo(3, 1) = "(" & GeneralInfo.UnitFy & ")"
                        hdrInfo(4, 0) = "Density g" : hdrInfo(4, 1) = "(" & GeneralInfo.UnitDS & ")"
                        hdrInfo(5, 0) = "Elastic E" : hdrInfo(5, 1) = "(" & GeneralInfo.UnitFy & ")"

                        ReDim cmInfo(5, materials.Length - 1)
                        For i = materials.GetLowerBound(0) To materials.Length - 1
                            cmInfo(0, i + materials.GetLowerBound(0)) = materials(i).Name
                            cmInfo(1, i + materials.GetLowerBound(0)) = materials(i).Fb
                            cmInfo(2, i + materials.GetLowerBound(0)) = materials(i).Ft(0)
                            cmInfo(3, i + materials.GetLowerBound(0)) = materials(i).Fv
                            cmInfo(4, i + materials.GetLowerBound(0)) = materials(i).g
                            cmInfo(5, i + materials.GetLowerBound(0)) = materials(i).E
                        Next i
                End Select

                'Display table

                table1 = Utils.createTable(2, 8, cmTables, hdrInfo, BorderSide.All, TABLE_FONT, Color.Black, TABLE_HEAD_BACKCOLOR, TABLE_HEAD_BACKCOLOR, 2, TABLE_HEAD_BACKCOLOR)
                ' Placed at Top 16 so it sits directly under the 16-unit-high title label.
                table1.Top = 16
                table1.Left = 0
                table1.KeepTogether = True

                ' The data table has no top border, so it meets the bottom edge of the header
                ' table. It passes TABLE_BACKCOLOR1 and TABLE_BACKCOLOR2 where the header table
                ' passes TABLE_HEAD_BACKCOLOR twice, and it passes materials.Length where the
                ' header table passes 2.
                table2 = Utils.createTable(materials.Length, 8, cmTables, cmInfo, BorderSide.Left Or BorderSide.Right Or BorderSide.Bottom, TABLE_FONT, Color.Black, TABLE_BACKCOLOR1, TABLE_BACKCOLOR2, 0, TABLE_HEAD_BACKCOLOR)
                table2.Top = 0
                table2.Left = 0
                table2.KeepTogether = True

                'Add the table to an existing DetailBand.
                GroupHeaderBand1.Controls.Add(table1)
                DetailBand1.Controls.Add(table2)

                ' The detail band, which holds the values, is added before the group header, which
                ' holds the title and column labels.
                r.Bands.Add(DetailBand1)
                r.Bands.Add(GroupHeaderBand1)

            Catch ex As Exception
                Return Nothing
            End Try

            ' Reached only when no exception occurred; any failure above returns Nothing rather
            ' than the half-built report.
            Return r
        End Function

        ''' <summary>
        ''' Assembles the materials section from the "StructuralMaterials" content blocks: a titled
        ''' heading with a bottom rule, intro text, one subreport per material family, then a legend
        ''' block.
        ''' </summary>
        Public Shared Function structuralMaterials() As XtraReport

            Try

                Dim xbr As New XtraReportBuilder()
                Dim header = xbr.addLine(SECTION_TITLE_LEFT, 600, ReportContent.getBlock("StructuralMaterials", "title"), SECTION_TITLE_FONT)
                header.Borders = BorderSide.Bottom
                header.BorderWidth = 2
                xbr.addSpace(4)
                xbr.addLines(0, ReportContent.getBlock("StructuralMaterials", "text"), SECTION_TEXT_FONT)

                ' The first argument picks the column layout, so it must match the array. Timber
                ' uses layout 4 and UserMat uses layout 3, which is why they are listed out of
                ' numeric order.
                xbr.addSubreport(0, structuralMaterial(0, Project3D.Steel))
                xbr.addSubreport(0, structuralMaterial(1, Project3D.Concrete))
                xbr.addSubreport(0, structuralMaterial(2, Project3D.RebarSteel))
                xbr.addSubreport(0, structuralMaterial(4, Project3D.Timber))
                xbr.addSubreport(0, structuralMaterial(3, Project3D.UserMat))

                xbr.addSpace(4)
                xbr.addLines(0, ReportContent.getBlock("StructuralMaterials", "legend"), SECTION_TEXT_FONT)


                'Return the report
                Return xbr.getReport

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Builds a one-page cover inside the report header band, placing each block at a fixed
        ''' distance from the top. The main title sits at 110, subtitle at 170, title at 250, image
        ''' at 280, details at 414, the text block at 532 and, when shown, the warning at 600.
        ''' </summary>
        Public Shared Function coverPage(ByVal dsIndex As Integer) As XtraReport
            Dim xdr As New XtraReportBuilder()

            Try

                Dim sect = "Cover"
                ' The band from getBand is cast to ReportHeaderBand; if it is another band type,
                ' the cast throws and the function returns Nothing.
                Dim header = CType(xdr.getBand(), ReportHeaderBand)
                header.Height = 0


                ' Both shared settings are set before any getBlock call below, and they stay set
                ' after return. A negative dsIndex is clamped, so -1 becomes 0, while 3 stays 3.
                ReportContent.enableVariableReplacement = True
                ReportContent.defaultDesignSectionIndex = IIf(dsIndex < 0, 0, dsIndex)
                Dim hAera As New XRLabel
                With hAera
                    .Text = ReportContent.getBlock(sect, "maintitle")
                    .Multiline = True
                End With
                ' The main title spans the full page width and, with CanGrow and Multiline, can
                ' wrap beyond its 30-unit height.
                hAera.Font = New Font("Times New Roman", 25, FontStyle.Bold Or FontStyle.Italic)
                hAera.Left = 0
                hAera.Top = 110
                hAera.Width = xdr.pageWidth()
                hAera.Height = 30
                hAera.CanGrow = True
                hAera.TextAlignment = TextAlignment.TopCenter
                header.Controls.Add(hAera)

                ' XRLabel for "Subtitle"
                hAera = New XRLabel
                With hAera
                    .Text = ReportContent.getBlock(sect, "subtitle")
                End With
                hAera.Font = New Font("Times New Roman", 11, FontStyle.Regular)
                ' Subtitle and title share Left 75 and Width 475, so both sit in the same centred
                ' column.
                hAera.Left = 75
                hAera.Top = 170
                hAera.Width = 475
                hAera.Height = 65
                hAera.CanGrow = True
                hAera.TextAlignment = TextAlignment.TopCenter
                header.Controls.Add(hAera)

                ' XRLabel for "Title"
                hAera = New XRLabel
                With hAera
                    .Text = ReportContent.getBlock(sect, "title")
                End With
                hAera.Font = New Font("Times New Roman", 11, FontStyle.Regular)
                hAera.Left = 75
                hAera.Top = 250
                hAera.Width = 475
                hAera.Height = 42
                hAera.CanGrow = True
                hAera.TextAlignment = TextAlignment.TopCenter
                header.Controls.Add(hAera)

                'logo
                Dim img = ReportContent.getImage(sect, "image")
                With hAera
                    Dim pb As New XRPictureBox
                    ' Falls back to logoImage when getImage returns Nothing. With AutoSize, the
                    ' control takes the image's own size rather than the 317 by 120 box.
                    pb.Image = IIf(img Is Nothing, logoImage, img)
                    pb.Left = 158
                    pb.Top = 280
                    pb.Width = 317
                    pb.Height = 120
                    pb.Sizing = ImageSizeMode.AutoSize
                    header.Controls.Add(pb)
                End With

                ' XRLabel for details
                Dim Logo As New XRLabel
                With Logo
                    ' The "details" block goes under the image at Top 414, spanning the page width
                    ' from Left 8.
                    .Text = ReportContent.getBlock(sect, "details")
                End With
                Logo.Font = New Font("Times New Roman", 12, FontStyle.Regular)
                Logo.Left = 8
                Logo.Top = 414
                Logo.Width = xdr.pageWidth()
                Logo.Height = SECTION_TITLE_LEFT
                Logo.CanGrow = True
                Logo.Multiline = True
                header.Controls.Add(Logo)

                ' XRLabel for Copyright notes
                Dim Copyrights As New XRLabel
                Copyrights = New XRLabel
                With Copyrights
                    ' The "text" block is placed near the bottom at Top 532, in a smaller 9-point
                    ' font.
                    .Text = ReportContent.getBlock(sect, "text")
                End With
                Copyrights.Font = New Font("Times New Roman", 9, FontStyle.Regular)
                Copyrights.Left = 0
                Copyrights.Top = 532
                Copyrights.Width = xdr.pageWidth
                Copyrights.Height = 50
                Copyrights.CanGrow = True
                Copyrights.Multiline = True
                header.Controls.Add(Copyrights)

                ' The warning label is added only when RunsDX is above zero; otherwise the gap
                ' down to the page break stays empty.
                If RunsDX > 0 Then
                    Dim Warning As New XRLabel
                    Warning = New XRLabel
                    With Warning
                        .Text = "Stability analysis 502 detected. Excavation potentially unsafe. Please contact support@vendor.example"
                    End With
                    Warning.Font = New Font("Times New Roman", 9, FontStyle.Regular)
                    Warning.Left = 0
                    Warning.Top = 600
                    Warning.Width = xdr.pageWidth
                    Warning.Height = 50
                    Warning.CanGrow = True
                    Warning.Multiline = True
                    header.Controls.Add(Warning)
                End If


                Dim pagebreak As New XRPageBreak
                ' At Top 667 the break sits below every control above, including the warning that
                ' ends at 650, so content after the cover starts on a new page.
                pagebreak.Top = 667
                header.Controls.Add(pagebreak)

                Return xdr.getReport

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Builds a heading page for one design section: 400 units of space, the section title,
        ''' optional text, 80 more units of space and a page break.
        ''' </summary>
        Public Shared Function dsHeading(ByVal dsIndex As Integer) As XtraReport

            Try

                ReportContent.enableVariableReplacement = True
                ' Uses the same clamping as coverPage, so negative indexes select section 0. It
                ' must come before the getBlock calls below.
                ReportContent.defaultDesignSectionIndex = IIf(dsIndex < 0, 0, dsIndex)
                Dim xbr As New XtraReportBuilder
                xbr.addSpace(400)
                Dim title As String = ReportContent.getBlock("Heading", "title")
                With xbr.addLine(SECTION_TITLE_LEFT, 600, title, New Font("Times New Roman", 18, FontStyle.Bold Or FontStyle.Italic))
                    .Multiline = True
                    .CanGrow = True
                End With
                xbr.addSpace(4)
                Dim text As String = ReportContent.getBlock("Heading", "text")
                ' The text block is skipped when it is Nothing or empty. VB compares Nothing as
                ' equal to "", so neither test throws.
                If Not (text Is Nothing Or text = "") Then xbr.addLines(0, text, SECTION_TEXT_FONT)
                xbr.addSpace(80)
                ' Ends the heading on its own page, so whatever follows starts on a fresh one.
                xbr.addPageBreak()

                'Return the report
                Return xbr.getReport
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

    End Class

End Module
