' Builds three DevExpress report sections for the pile design printout: a table of partial factors
' for a design section, a layer table for that section's boring, and two property tables for the
' soils in use. Each function starts a fresh XtraReportBuilder, adds an underlined title and a
' text block from ReportContent, then fills a string grid indexed as (column, row). Rows 0 and 1
' hold a two-line header and data starts at row 2. The grid goes to addTable, a legend block
' follows, and getReport returns the result. Any exception inside a function makes it return
' Nothing, so callers must handle a missing section.
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Partial Module Reports

    Partial Public Class SubReport

        ''' <summary>
        ''' Builds the design-approach section for DesignSections(dsIndex). It lists either every
        ''' user soil code or the soil code case picked by each stage of the section, with each
        ''' partial factor rounded to two decimals.
        ''' </summary>
        Public Shared Function designCodes(ByVal dsIndex As Integer) As XtraReport

            Try

                Dim isoc As New XtraReportBuilder
                ' An out-of-range dsIndex throws here, and the Catch turns that into a Nothing
                ' result.
                Dim ds As DesignSection = DesignSections(dsIndex)

                '------------HEADER
                Dim FAMILY As String = "DesignApproach"
                ' The builder hands back the title control, so the With block can add a 2-wide
                ' bottom border that underlines the title across the 600-wide line.
                With isoc.addLine(SECTION_TITLE_LEFT, 600,
                                  ReportContent.getBlock(FAMILY, "title"),
                                  SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                isoc.addSpace(4)
                isoc.addLines(0, ReportContent.getBlock(FAMILY, "text"), SECTION_TEXT_FONT)

                '--------Determino il numero di combinazioni da stampare: 1 o più SoilCodes, oppure 1 solo Stage
                Dim ncombinazioni As Integer
                ' Only the first stage's UseMultipleCodes flag picks the mode, and it applies to
                ' the whole table. ncombinazioni is an upper bound (Count - 1), not a count, so
                ' with 3 stages it is 2 and the data rows are 2, 3 and 4.
                If ds.Stages(0).UseMultipleCodes Then
                    ncombinazioni = UserSoilCodes.Count - 1
                Else
                    ncombinazioni = ds.Stages.Count - 1
                End If

                ' There are 19 widths, one for each column index 0 to 18 of tbl. The first three
                ' (Stage, code name, case name) are wider than the factor columns.
                Dim colW() As Integer =
                {
                    40, 80, 90, 50, 50, 50, 50, 50,
                    50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50
                }
                Dim tbl(,) As String
                ' The grid has 19 columns and ncombinazioni + 3 rows, which is two header rows
                ' plus one row per combination. An empty collection gives ncombinazioni = -1, so
                ' only the header rows exist and the fill loops below do not run.
                ReDim tbl(18, ncombinazioni + 2)

                tbl(0, 0) = "Stage"
                tbl(1, 0) = "Design Code"
                tbl(2, 0) = "Design Case"

                ' Each factor label is split across header rows 0 and 1 so that it reads as one
                ' label on two lines, for example "F(tan" above "fr)" and "F Earth" above
                ' "(Dstab)".
                tbl(3, 0) = "F(tan"
                tbl(4, 0) = "F"
                tbl(5, 0) = "F"
                tbl(6, 0) = "F"
                tbl(7, 0) = "F(perm"
                tbl(8, 0) = "F(temp"
                tbl(9, 0) = "F(perm"
                tbl(10, 0) = "F(temp"
                tbl(11, 0) = "F Earth"
                tbl(12, 0) = "F Earth"
                tbl(13, 0) = "F GWT"
                tbl(14, 0) = "F GWT"
                tbl(15, 0) = "F HYD"
                tbl(16, 0) = "F HYD"
                tbl(17, 0) = "F UPL"
                tbl(18, 0) = "F UPL"

                tbl(0, 1) = ""
                tbl(1, 1) = "Name"
                tbl(2, 1) = ""
                tbl(3, 1) = "fr)"
                tbl(4, 1) = "(c')"
                tbl(5, 1) = "(Su)"
                tbl(6, 1) = "(EQ)"
                tbl(7, 1) = "load)"
                tbl(8, 1) = "load)"
                tbl(9, 1) = "sup)"
                tbl(10, 1) = "sup)"
                tbl(11, 1) = "(Dstab)"
                tbl(12, 1) = "(stab)"
                tbl(13, 1) = "(Dstab)"
                tbl(14, 1) = "(stab)"
                tbl(15, 1) = "(Dstab)"
                tbl(16, 1) = "(stab)"
                tbl(17, 1) = "(Dstab)"
                tbl(18, 1) = "(stab)"

                ' In multiple-code mode there is one row per entry of UserSoilCodes, and the Stage
                ' column reads "ALL". Only the first case S(0) of each code is printed, whatever
                ' other cases it holds.
                If ds.Stages(0).UseMultipleCodes Then

                    For i = 0 To ncombinazioni

                        tbl(0, i + 2) = "ALL"
                        tbl(1, i + 2) = UserSoilCodes(i).Name
                        tbl(2, i + 2) = UserSoilCodes(i).S(0).Name
                        ' Math.Round uses its default to-even midpoint rule, so 0.125 shows as
                        ' 0.12 and 1.3456 shows as 1.35. ToString then formats the number with the
                        ' current culture.
                        tbl(3, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_Fr, 2).ToString
                        tbl(4, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_C, 2).ToString
                        tbl(5, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_Su, 2).ToString
                        tbl(6, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_EQ, 2).ToString
                        tbl(7, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_LP, 2).ToString
                        tbl(8, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_LV, 2).ToString
                        tbl(9, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_ANCH_P, 2).ToString
                        tbl(10, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_ANCH_T, 2).ToString
                        tbl(11, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_DriveEarth, 2).ToString
                        tbl(12, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_RES, 2).ToString
                        tbl(13, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_WaterDR, 2).ToString
                        tbl(14, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_WaterRES, 2).ToString
                        tbl(15, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_HYDgDST, 2).ToString
                        tbl(16, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_HYDgSTAB, 2).ToString
                        tbl(17, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_gDSTAB, 2).ToString
                        tbl(18, i + 2) = Math.Round(UserSoilCodes(i).S(0).F_gSTAB, 2).ToString

                    Next

                Else

                    ' In per-stage mode there is one row per stage of the section, and the Stage
                    ' column shows its zero-based position.
                    For i = 0 To ncombinazioni

                        ' SoilCode_Index selects the code in SoilCodes, and SoilCode_Case selects
                        ' the case inside that code's S list. Both must be in range, or the whole
                        ' section fails and returns Nothing.
                        Dim iscode As Integer = ds.Stages(i).SoilCode_Index
                        Dim isstage As Integer = ds.Stages(i).SoilCode_Case

                        If ds.Stages(i).SoilCode_Use Then

                            tbl(0, i + 2) = i.ToString
                            tbl(1, i + 2) = SoilCodes(iscode).Name
                            ' The "Comb. " prefix is stripped from the case name to keep the
                            ' Design Case column narrow.
                            tbl(2, i + 2) = SoilCodes(iscode).S(isstage).Name.Replace("Comb. ", "")
                            tbl(3, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_Fr, 2).ToString
                            tbl(4, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_C, 2).ToString
                            tbl(5, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_Su, 2).ToString
                            tbl(6, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_EQ, 2).ToString
                            tbl(7, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_LP, 2).ToString
                            tbl(8, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_LV, 2).ToString
                            tbl(9, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_ANCH_P, 2).ToString
                            tbl(10, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_ANCH_T, 2).ToString
                            tbl(11, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_DriveEarth, 2).ToString
                            tbl(12, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_RES, 2).ToString
                            tbl(13, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_WaterDR, 2).ToString
                            tbl(14, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_WaterRES, 2).ToString
                            tbl(15, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_HYDgDST, 2).ToString
                            tbl(16, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_HYDgSTAB, 2).ToString
                            tbl(17, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_gDSTAB, 2).ToString
                            tbl(18, i + 2) = Math.Round(SoilCodes(iscode).S(isstage).F_gSTAB, 2).ToString

                        Else

                            ' A stage whose SoilCode_Use flag is off is reported with the first
                            ' case of the first soil code. Its case name is printed without
                            ' removing the prefix.
                            tbl(0, i + 2) = i.ToString
                            tbl(1, i + 2) = SoilCodes(0).Name
                            tbl(2, i + 2) = SoilCodes(0).S(0).Name
                            tbl(3, i + 2) = Math.Round(SoilCodes(0).S(0).F_Fr, 2).ToString
                            tbl(4, i + 2) = Math.Round(SoilCodes(0).S(0).F_C, 2).ToString
                            tbl(5, i + 2) = Math.Round(SoilCodes(0).S(0).F_Su, 2).ToString
                            tbl(6, i + 2) = Math.Round(SoilCodes(0).S(0).F_EQ, 2).ToString
                            tbl(7, i + 2) = Math.Round(SoilCodes(0).S(0).F_LP, 2).ToString
                            tbl(8, i + 2) = Math.Round(SoilCodes(0).S(0).F_LV, 2).ToString
                            tbl(9, i + 2) = Math.Round(SoilCodes(0).S(0).F_ANCH_P, 2).ToString
                            tbl(10, i + 2) = Math.Round(SoilCodes(0).S(0).F_ANCH_T, 2).ToString
                            tbl(11, i + 2) = Math.Round(SoilCodes(0).S(0).F_DriveEarth, 2).ToString
                            tbl(12, i + 2) = Math.Round(SoilCodes(0).S(0).F_RES, 2).ToString
                            tbl(13, i + 2) = Math.Round(SoilCodes(0).S(0).F_WaterDR, 2).ToString
                            tbl(14, i + 2) = Math.Round(SoilCodes(0).S(0).F_WaterRES, 2).ToString
                            tbl(15, i + 2) = Math.Round(SoilCodes(0).S(0).F_HYDgDST, 2).ToString
                            tbl(16, i + 2) = Math.Round(SoilCodes(0).S(0).F_HYDgSTAB, 2).ToString
                            tbl(17, i + 2) = Math.Round(SoilCodes(0).S(0).F_gDSTAB, 2).ToString
                            tbl(18, i + 2) = Math.Round(SoilCodes(0).S(0).F_gSTAB, 2).ToString

                        End If

                    Next

                End If

                isoc.addSpace(4)
                ' The grid is added after a 4-unit gap, using the smaller TABLE_FONT2 font needed
                ' to fit 19 columns.
                isoc.addTable(0, colW, tbl, BorderSide.All, TABLE_FONT2, 2, True)

                isoc.addLines(0, ReportContent.getBlock(FAMILY, "legend"), SECTION_TEXT_FONT)

                ' The legend block has already been added after the table, so the finished report
                ' holds title, text, table and legend in that order.
                Return isoc.getReport
            Catch ex As Exception

                ' The exception is discarded, and the caller gets Nothing instead of a partial
                ' report.
                Return Nothing

            End Try
        End Function

        ''' <summary>
        ''' Builds the stratigraphy section for the boring that the design section refers to. For
        ''' each layer it prints the top elevation, soil name, OCR and Ko.
        ''' </summary>
        Public Shared Function soilTypes(ByVal dsIndex As Integer) As XtraReport

            Try
                Dim isoc As New XtraReportBuilder

                '--------- Struttura Tabella Litostratigrafica -----------
                Dim borings As List(Of Boring) = Project3D.Borings
                Dim nbor As Integer = borings.Count - 1

                With isoc.addLine(SECTION_TITLE_LEFT, 600,
                                  ReportContent.getBlock("SoilTypes", "title"), SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                isoc.addSpace(4)
                isoc.addLines(0, ReportContent.getBlock("SoilTypes", "text"), SECTION_TEXT_FONT)

                ' The loop bounds are both BoringIndex, so exactly one boring is printed. That is
                ' the boring stored on DesignSections(dsIndex).
                For i As Integer = DesignSections(dsIndex).BoringIndex To DesignSections(dsIndex).BoringIndex
                    Dim nlay As Integer = borings(i).Nlayers

                    Dim colW() As Integer =
                    {
                        80, 80, 60, 60
                    }
                    Dim alltable(,) As String
                    ' Row 0 is the header and rows 1 to nlay hold one layer each, so the per-layer
                    ' arrays EL, MyLayerIndex, OCR and Ko are read from index 1. With nlay = 3,
                    ' for example, rows 0 to 3 are used.
                    ReDim alltable(4, nlay) '5 x N° di layer

                    alltable(0, 0) = "Top elev."
                    alltable(1, 0) = "Soil type"
                    alltable(2, 0) = "OCR"
                    alltable(3, 0) = "Ko"

                    For j As Integer = 1 To nlay
                        alltable(0, j) = Math.Round(borings(i).EL(j), 2).ToString
                        ' A layer stores an index into Project3D.Soils rather than the soil
                        ' itself, so the name is looked up through that index.
                        alltable(1, j) = Project3D.Soils(borings(i).MyLayerIndex(j)).Name
                        alltable(2, j) = Math.Round(borings(i).OCR(j), 2).ToString
                        alltable(3, j) = Math.Round(borings(i).Ko(j), 2).ToString
                    Next

                    ' The table caption joins two entries of lstr with the boring name and its X
                    ' and Y coordinates. The coordinates are printed with plain ToString, without
                    ' rounding.
                    Dim bortit As String = lstr(376) & borings(i).Name & ", " & lstr(377) & "(" & borings(i).X.ToString & ", " & borings(i).Y.ToString & ")"
                    ' This addTable overload also takes the caption and the table colors,
                    ' including LightCyan, as arguments.
                    isoc.addTable(0, bortit, colW, alltable, BorderSide.All, SECTION_TEXT_FONT, Color.Black, Color.White, Color.White, 1, Color.LightCyan, True)
                    ' The legend is added inside the loop, so it appears once after each boring's
                    ' table.
                    isoc.addLines(0, ReportContent.getBlock("SoilTypes", "legend"), SECTION_TEXT_FONT)

                Next
                Return isoc.getReport
            Catch ex As Exception

                Return Nothing

            End Try
        End Function

        ''' <summary>
        ''' Builds the soil properties section from the soils that UsedSoilsInAllDesignSections
        ''' reports as used. It prints two tables that share the same row order, and the last column
        ''' of the first table shows each soil's color as a cell background.
        ''' </summary>
        Public Shared Function soilLayers() As XtraReport

            Try
                Dim isoc As New XtraReportBuilder

                ' This first value is replaced once the used-soil list is known.
                Dim nsoil As Integer = Project3D.Soils.Count - 1
                Dim list() As Integer

                With isoc.addLine(SECTION_TITLE_LEFT, 600,
                                  ReportContent.getBlock("SoilLayers", "title"), SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With
                isoc.addSpace(4)
                isoc.addLines(0, ReportContent.getBlock("SoilLayers", "text"), SECTION_TEXT_FONT)

                ' list is assigned only through this call. After it, each entry is an index into
                ' Project3D.Soils, and the entries' order sets the row order of both tables.
                UsedSoilsInAllDesignSections(DesignSections(), Project3D.Borings, list)
                ' nsoil is the upper bound of list, so with two used soils it is 1 and rows 2 and
                ' 3 hold data.
                nsoil = list.GetUpperBound(0)

                ' There are 17 widths for columns 0 to 16, and the last one is the empty color
                ' swatch column.
                Dim colW() As Integer =
                {
                    65, 46, 46, 33, 33, 33, 33, 33,
                    43, 43, 33, 33, 33, 33, 30, 40, 32
                }
                Dim tbl(,) As String
                ReDim tbl(16, nsoil + 2)

                tbl(0, 0) = "Name"
                tbl(1, 0) = "g tot"
                tbl(2, 0) = "g dry"
                tbl(3, 0) = "Frict"
                tbl(4, 0) = "C'"
                tbl(5, 0) = "Su"
                tbl(6, 0) = "FRp"
                tbl(7, 0) = "FRcv"
                tbl(8, 0) = "Eload"
                tbl(9, 0) = "rEur"
                tbl(10, 0) = "kAp"
                tbl(11, 0) = "kPp"
                tbl(12, 0) = "kAcv"
                tbl(13, 0) = "kPcv"
                tbl(14, 0) = "Vary"
                tbl(15, 0) = "Spring"
                tbl(16, 0) = "Color"

                tbl(0, 1) = " "
                ' Unit labels come from GeneralInfo(), so the headers follow the project's unit
                ' settings. Unit weights use UnitDS, strengths use UnitC and stiffness uses UnitS.
                tbl(1, 1) = "(" & GeneralInfo().UnitDS & ")"
                tbl(2, 1) = "(" & GeneralInfo().UnitDS & ")"
                tbl(3, 1) = "(deg)"
                tbl(4, 1) = "(" & GeneralInfo().UnitC & ")"
                tbl(5, 1) = "(" & GeneralInfo().UnitC & ")"
                tbl(6, 1) = "(deg)"
                tbl(7, 1) = "(deg)"
                tbl(8, 1) = "(" & GeneralInfo().UnitS & ")"
                tbl(9, 1) = " "
                tbl(10, 1) = "NL"
                tbl(11, 1) = "NL"
                tbl(12, 1) = "NL"
                tbl(13, 1) = "NL"
                tbl(14, 1) = ""
                tbl(15, 1) = "Model"
                tbl(16, 1) = ""

                For i As Integer = 0 To nsoil
                    Dim is1 As Integer = list(i)
                    tbl(0, i + 2) = Project3D.Soils(is1).Name
                    tbl(1, i + 2) = Math.Round(Project3D.Soils(is1).gt, 2).ToString
                    tbl(2, i + 2) = Math.Round(Project3D.Soils(is1).gd, 2).ToString
                    tbl(3, i + 2) = Math.Round(Project3D.Soils(is1).FR, 2).ToString
                    tbl(4, i + 2) = Math.Round(Project3D.Soils(is1).c, 2).ToString
                    ' Su, peak friction and constant-volume friction are printed only for SoilType
                    ' 1, and every other type shows N/A.
                    If (Project3D.Soils(is1).SoilType = 1) Then
                        tbl(5, i + 2) = Math.Round(Project3D.Soils(is1).Su, 2).ToString
                        tbl(6, i + 2) = Math.Round(Project3D.Soils(is1).FRpeak, 2).ToString
                        tbl(7, i + 2) = Math.Round(Project3D.Soils(is1).FRcv, 2).ToString
                    Else
                        tbl(5, i + 2) = "N/A"
                        tbl(6, i + 2) = "N/A"
                        tbl(7, i + 2) = "N/A"
                    End If
                    tbl(8, i + 2) = Math.Round(Project3D.Soils(is1).E, 2).ToString
                    tbl(9, i + 2) = Math.Round(Project3D.Soils(is1).rEur, 2).ToString
                    tbl(10, i + 2) = Math.Round(Project3D.Soils(is1).KaP, 2).ToString
                    tbl(11, i + 2) = Math.Round(Project3D.Soils(is1).KpP, 2).ToString
                    ' The same SoilType 1 rule applies to the constant-volume earth pressure
                    ' coefficients.
                    If (Project3D.Soils(is1).SoilType = 1) Then
                        tbl(12, i + 2) = Math.Round(Project3D.Soils(is1).KaCV, 2).ToString
                        tbl(13, i + 2) = Math.Round(Project3D.Soils(is1).KpCV, 2).ToString
                    Else
                        tbl(12, i + 2) = "N/A"
                        tbl(13, i + 2) = "N/A"
                    End If
                    tbl(14, i + 2) = Project3D.Soils(is1).UseInVariation.ToString
                    ' A model outside the four listed cases leaves the Model cell unset.
                    Select Case Project3D.Soils(is1).Model
                        Case SoilModels.LINEAR : tbl(15, i + 2) = "Linear"
                        Case SoilModels.EXP : tbl(15, i + 2) = "EXP"
                        Case SoilModels.SUB : tbl(15, i + 2) = "SUB"
                        Case SoilModels.SIMC : tbl(15, i + 2) = "SIMC"
                    End Select
                    ' The color cell gets no text, because it is painted through BackColor once
                    ' the table exists.
                    tbl(16, i + 2) = ""
                Next

                isoc.addSpace(4)
                ' The returned XRTable is kept so that cells can be styled after creation. Its
                ' rows match the second index of tbl.
                Dim table As XRTable = isoc.addTable(0, colW, tbl, BorderSide.All, TABLE_FONT, 2, True)

                ' Table rows 2 to nsoil + 2 are the data rows, and icolor - 2 maps each one back
                ' to its entry in list. With nsoil = 1, for example, rows 2 and 3 take the colors
                ' of list(0) and list(1).
                For icolor As Integer = 2 To nsoil + 2
                    table.Rows(icolor).Cells(16).BackColor = Project3D.Soils(list(icolor - 2)).Color
                Next

                isoc.addSpace(2)


                ' colW is cut down to 12 entries for the second table, and every entry is then set
                ' explicitly.
                ReDim Preserve colW(11)
                colW(0) = 65
                colW(1) = 45
                colW(2) = 45
                colW(3) = 45
                colW(4) = 45
                colW(5) = 45
                colW(6) = 45
                colW(7) = 45
                colW(8) = 45
                colW(9) = 45
                colW(10) = 45
                colW(11) = 45

                ' The grid is re-dimensioned without Preserve for the second table's 12 columns.
                ' The first table has already been handed to addTable at this point.
                ReDim tbl(11, nsoil + 2)

                tbl(0, 0) = "Name"
                tbl(1, 0) = "Poisson"
                tbl(2, 0) = "Min Ka"
                tbl(3, 0) = "Min sh"
                tbl(4, 0) = "ko.NC"
                tbl(5, 0) = "nOCR"
                tbl(6, 0) = "aH.EXP"
                tbl(7, 0) = "aV.EXP"
                tbl(8, 0) = "qSkin"
                tbl(9, 0) = "qNails"
                tbl(10, 0) = "kS.nails"
                tbl(11, 0) = "PL"

                tbl(0, 1) = " "
                tbl(1, 1) = "v"
                tbl(2, 1) = "(clays)"
                tbl(3, 1) = "(clays)"
                tbl(4, 1) = "-"
                tbl(5, 1) = "-"
                tbl(6, 1) = "(0 to 1)"
                tbl(7, 1) = "(0 to 1)"
                tbl(8, 1) = "(" & GeneralInfo().UnitC & ")"
                tbl(9, 1) = "(" & GeneralInfo().UnitC & ")"
                tbl(10, 1) = "(" & GeneralInfo().UnitF & "/" & GeneralInfo().UnitL & "3)"
                tbl(11, 1) = "(" & GeneralInfo().UnitE & ")"


                For i As Integer = 0 To nsoil
                    Dim is1 As Integer = list(i)
                    tbl(0, i + 2) = Project3D.Soils(is1).Name
                    tbl(1, i + 2) = Math.Round(Project3D.Soils(is1).v, 2).ToString

                    ' Minimum Ka and minimum shear are shown to three decimals only for SoilType
                    ' 1, and other types show "-".
                    If Project3D.Soils(is1).SoilType = 1 Then
                        tbl(2, i + 2) = Math.Round(Project3D.Soils(is1).MinK, 3).ToString
                        tbl(3, i + 2) = Math.Round(Project3D.Soils(is1).MinSh, 3).ToString
                    Else
                        tbl(2, i + 2) = "-"
                        tbl(3, i + 2) = "-"
                    End If
                    tbl(4, i + 2) = Math.Round(Project3D.Soils(is1).KoNC, 3).ToString
                    tbl(5, i + 2) = Math.Round(Project3D.Soils(is1).nOCR, 2).ToString
                    ' The horizontal and vertical EXP coefficients apply only to soils using the
                    ' EXP model, and every other model shows "-".
                    If (Project3D.Soils(is1).Model = SoilModels.EXP) Then
                        tbl(6, i + 2) = Math.Round(Project3D.Soils(is1).Coefh, 3).ToString
                        tbl(7, i + 2) = Math.Round(Project3D.Soils(is1).Coefv, 3).ToString
                    Else
                        tbl(6, i + 2) = "-"
                        tbl(7, i + 2) = "-"
                    End If
                    tbl(8, i + 2) = Math.Round(Project3D.Soils(is1).Bond, 3).ToString
                    tbl(9, i + 2) = Math.Round(Project3D.Soils(is1).BondNails, 3).ToString
                    tbl(10, i + 2) = Math.Round(Project3D.Soils(is1).Ks_Nails, 2).ToString
                    ' PL is printed only when it is positive, so zero or a negative value shows
                    ' "-".
                    If Project3D.Soils(is1).PL > 0 Then
                        tbl(11, i + 2) = Math.Round(Project3D.Soils(is1).PL, 2).ToString
                    Else
                        tbl(11, i + 2) = "-"
                    End If
                Next

                ' The return value is not kept here because no cell in the second table needs
                ' styling afterwards.
                isoc.addTable(0, colW, tbl, BorderSide.All, TABLE_FONT, 2, True)

                isoc.addSpace(2)
                ' A single legend follows both soil tables.
                isoc.addLines(0, ReportContent.getBlock("SoilLayers", "legend"), SECTION_TEXT_FONT)

                Return isoc.getReport
            Catch ex As Exception

                ' Any failure, including a list that was never assigned, returns Nothing.
                Return Nothing

            End Try
        End Function

    End Class

End Module
