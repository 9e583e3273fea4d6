' Builds DevExpress report sections for one design section, picked by index from the shared
' DesignSections list: per-stage plate results, pile-head and pile-cap loads, support properties
' per stage, and support reactions per stage. Each public function creates its own
' XtraReportBuilder, adds title lines, text and tables in order, and returns the result of
' getReport, or Nothing if an exception is thrown while building. Table grids either come filled
' from pile, load and footing objects or are assembled here with a header row, a units row and one
' row per stage. Most functions branch on the analysis mode: helixType reads DS.PileSupports,
' while the other mode walks the footings (pile caps) and their piles. reactions nests one
' sub-report per support, each built by the private reaction function.
Partial Module Reports
    Partial Public Class SubReport

#Region "group calculations and design"

        ''' <summary>
        ''' Walks every stage of the design section. In helixType mode only the first pile support
        ''' is reported, with one table per stage where it is active. In the other mode it reports
        ''' one table per active pile of each active footing, and only for stages marked
        ''' IncludeInReport. The grid s is refilled by GenerateSummaryTable_IndividualPlates before
        ''' each table is built from it.
        ''' </summary>
        Public Shared Function stagePlateResults(ByRef dsIndex As Integer) As DevExpress.XtraReports.UI.XtraReport
            Dim sr As New Reports.XtraReportBuilder
            Try
                ' The page break comes first so the section title starts on a new page.
                sr.addPageBreak()
                With sr.addLine(Reports.SubReport.SECTION_TITLE_LEFT, 600, "Individual plate results, DS: " & dsIndex, Reports.SubReport.SECTION_TITLE_FONT)
                    .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                    .BorderWidth = 2
                End With

                Dim s(,) As String
                Dim D As MOD_DesignSection.DesignSection = DesignSections(dsIndex)
                If D.DaldaDexanalysisMode = eDaldaDexanalysisMode.helixType Then
                    ' The caption starts as helical plates and switches to end bearing when
                    ' support 0 is not helical. Because it is declared before the loop, the switch
                    ' carries over to later stages.
                    Dim sPileEndBearing As String = "Helical plate results"
                    For i = 0 To D.Stages.Count - 1
                        If D.PileSupports(0).IsActive(i) Then
                            If D.PileSupports(0).IsHelical = False Then sPileEndBearing = "Pile end bearing results"
                            ' Fills s for stage i using the support's result object. The widths
                            ' below are sized from the grid's first dimension, so each entry of
                            ' that dimension gets one width.
                            D.PileSupports(0).MyPile.GenerateSummaryTable_IndividualPlates(s, D, i, D.PileSupports(0).MyRes)

                            ' Example: if s has an upper bound of 4 in its first dimension, this
                            ' gives five widths, 80, 60, 60, 60, 60.
                            Dim myWidths = New Integer(s.GetUpperBound(0)) {}
                            For j = 1 To myWidths.GetUpperBound(0)
                                myWidths(j) = 60
                            Next

                            ' Entry 0 is set after the loop, which starts at 1, so the first
                            ' column is wider than the rest.
                            myWidths(0) = 80
                            sr.addTable(0, "Table: " & sPileEndBearing & ", stage " & i, myWidths, s, DevExpress.XtraPrinting.BorderSide.All, Reports.SubReport.SECTION_TEXT_FONT, 2, True)

                            sr.addSpace(10)
                        End If
                    Next
                Else
                    'FEM
                    For i = 0 To D.Stages.Count - 1
                        ' Unlike the helix branch, stages here are filtered by IncludeInReport
                        ' first, and then by each footing's and pile's own activity.
                        If D.Stages(i).IncludeInReport Then
                            For Each fnd In D.Footings
                                If fnd.IsActive(i) Then
                                    sr.addText(0, "Individual plate results for pile cap:" & fnd.Name, Reports.SubReport.SECTION_TEXT_FONT)

                                    For Each footingPile In fnd.Piles
                                        If footingPile.MyPile.IsActive(i) Then
                                            Dim sType As String = "helical plate results"
                                            ' The caption for non-helical piles keeps its leading
                                            ' space, which sits after the comma in the table
                                            ' title.
                                            If footingPile.MyPile.IsHelical = False Then sType = " end bearing results"
                                            ' The footing entry wraps a pile whose own MyPile
                                            ' generates the grid. The wrapper's MyRes holds the
                                            ' results passed in.
                                            footingPile.MyPile.MyPile.GenerateSummaryTable_IndividualPlates(s, D, i, footingPile.MyPile.MyRes)

                                            Dim myWidths = New Integer(s.GetUpperBound(0)) {}
                                            For j = 1 To myWidths.GetUpperBound(0)
                                                myWidths(j) = 60
                                            Next

                                            myWidths(0) = 80
                                            sr.addTable(0, "Table: Pile " & footingPile.MyPile.MyPile.Name & ", " & sType & ", stage " & i, myWidths, s, DevExpress.XtraPrinting.BorderSide.All, Reports.SubReport.SECTION_TEXT_FONT, 2, True)

                                            sr.addSpace(10)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If
                Return sr.getReport
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Reports a single stage MyN of the first pile support only, with no mode or activity
        ''' check. The stage name goes into the section title, while the table caption uses the
        ''' numeric index. An out-of-range dsIndex or MyN throws inside the Try, so Nothing is
        ''' returned.
        ''' </summary>
        Public Shared Function stagePlateResults(ByRef dsIndex As Integer, ByRef MyN As Integer) As DevExpress.XtraReports.UI.XtraReport
            Dim sr As New Reports.XtraReportBuilder
            Try
                sr.addPageBreak()
                With sr.addLine(Reports.SubReport.SECTION_TITLE_LEFT, 600, "Individual plate results, stage: " & DesignSections(dsIndex).Stages(MyN).Name & ", DS: " & dsIndex, Reports.SubReport.SECTION_TITLE_FONT)
                    .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                    .BorderWidth = 2
                End With

                Dim D As MOD_DesignSection.DesignSection = DesignSections(dsIndex)
                Dim s(,) As String

                D.PileSupports(0).MyPile.GenerateSummaryTable_IndividualPlates(s, D, MyN, D.PileSupports(0).MyRes)

                Dim myWidths = New Integer(s.GetUpperBound(0)) {}
                For j = 1 To myWidths.GetUpperBound(0)
                    myWidths(j) = 60
                Next

                myWidths(0) = 80
                sr.addTable(0, "Table: Helical plate results, stage " & MyN, myWidths, s, DevExpress.XtraPrinting.BorderSide.All, Reports.SubReport.SECTION_TEXT_FONT, 2, True)

                sr.addSpace(10)
                Return sr.getReport
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Lists loads for the design section. In helixType mode these are the pile-head loads and
        ''' trapezoidal loads of support iH. In the other mode they are each footing's weight
        ''' setting plus its single-load summary or its load groups. Every table is sized from the
        ''' grid its generator fills.
        ''' </summary>
        Public Shared Function LoadGroupData(ByRef DS As MOD_DesignSection.DesignSection, ByVal dsIndex As Integer, ByRef iH As Integer) As DevExpress.XtraReports.UI.XtraReport
            Dim myWidths() As Integer
            Dim s1(,) As String
            Dim sr As New Reports.XtraReportBuilder
            Try
                sr.addPageBreak()
                With sr.addLine(Reports.SubReport.SECTION_TITLE_LEFT, 600, "Summary of loads on pile head", Reports.SubReport.SECTION_TITLE_FONT)
                    .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                    .BorderWidth = 2
                End With
                sr.addSpace(5)

                sr.addLine(16, lstr(378), Reports.SubReport.TABLE_TITLE_FONT)

                If DS.DaldaDexanalysisMode = eDaldaDexanalysisMode.helixType Then
                    ' Each pile-head load gets a name and type line, a data table with all columns
                    ' 100 wide, and a sign-convention note.
                    For j = 0 To DS.PileSupports(iH).MyLoads.MyLoads.Count - 1
                        sr.addLine(0, "Load: " & DS.PileSupports(iH).MyLoads.MyLoads(j).Name & ", type: " & LoadType.LoadType_Describe(DS.PileSupports(iH).MyLoads.MyLoads(j).Type), Reports.SubReport.SECTION_TEXT_FONT)

                        DS.PileSupports(iH).MyLoads.MyLoads(j).GenerateTable(s1, DS.ProjectInfo)
                        ' ReDim resizes the widths for each load, because each load's grid can
                        ' have a different number of columns.
                        ReDim myWidths(s1.GetUpperBound(0))

                        For i = 1 To myWidths.GetUpperBound(0)
                            myWidths(i) = 100
                        Next

                        myWidths(0) = 100
                        sr.addTable(0, "Table: Load " & DS.PileSupports(iH).MyLoads.MyLoads(j).Name & " data", myWidths, s1, DevExpress.XtraPrinting.BorderSide.All, Reports.SubReport.SECTION_TEXT_FONT, 2, True)
                        sr.addLine(0, "Note: Positive loads = compression, Negative loads= Tension", Reports.SubReport.SECTION_TEXT_FONT)
                        sr.addSpace(10)
                    Next

                    ' The trapezoidal-load section, including its title, appears only when at
                    ' least one such load exists. Its tables use 80-wide columns, and
                    ' GenerateTable is called without project info.
                    If DS.PileSupports(iH).myLoadsTrap.myLoads.Count > 0 Then
                        With sr.addLine(Reports.SubReport.SECTION_TITLE_LEFT, 600, "Summary of trapezoidal loads along the Pile ", Reports.SubReport.SECTION_TITLE_FONT)
                            .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                            .BorderWidth = 2
                        End With

                        For j = 0 To DS.PileSupports(iH).myLoadsTrap.myLoads.Count - 1
                            sr.addLine(0, "Load: " & DS.PileSupports(iH).myLoadsTrap.myLoads(j).name & ", type: " & LoadType.LoadType_Describe(DS.PileSupports(iH).myLoadsTrap.myLoads(j).Type), Reports.SubReport.SECTION_TEXT_FONT)

                            DS.PileSupports(iH).myLoadsTrap.myLoads(j).GenerateTable(s1)
                            ReDim myWidths(s1.GetUpperBound(0))

                            For i = 1 To myWidths.GetUpperBound(0)
                                myWidths(i) = 80
                            Next

                            myWidths(0) = 80
                            sr.addTable(0, "Table: Load " & DS.PileSupports(iH).myLoadsTrap.myLoads(j).name & " data", myWidths, s1, DevExpress.XtraPrinting.BorderSide.All, Reports.SubReport.SECTION_TEXT_FONT, 2, True)
                            sr.addLine(0, "Note: Positive loads = compression, Negative loads= Tension", Reports.SubReport.SECTION_TEXT_FONT)
                            sr.addSpace(10)
                        Next
                    End If
                Else
                    Dim iFnd As Integer = -1
                    For Each fnd As MOD_Footings.Footing In DS.Footings
                        iFnd += 1
                        ' Nothing entries in the footing list are skipped without output.
                        If fnd IsNot Nothing Then
                            With sr.addLine(Reports.SubReport.SECTION_TITLE_LEFT, 600, "Summary of pile cap loads: " & fnd.Name, Reports.SubReport.SECTION_TITLE_FONT)
                                .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                                .BorderWidth = 2
                            End With

                            If fnd.IgnorePileCapWeight Then
                                sr.addText(0, "Pile cap weight ignored.", Reports.SubReport.SECTION_TEXT_FONT)
                            Else
                                sr.addText(0, "Pile cap weight included.", Reports.SubReport.SECTION_TEXT_FONT)
                            End If

                            ' Only the single and multiple loading modes add tables. Any other
                            ' mode leaves just the footing title and the weight note.
                            Select Case fnd.LoadingMode
                                Case MOD_Footings.eElementLoadingMode.singleLoad
                                    sr.addLine(0, "Single load defined at pile cap center:", Reports.SubReport.SECTION_TEXT_FONT)
                                    Dim mySummary(,) As String = fnd.GenerateSingleLoadSummary(DS.ProjectInfo)
                                    Dim summaryWidths = New Integer(mySummary.GetUpperBound(0)) {}
                                    ' This loop starts at 0, so every summary column, including
                                    ' the first, is 80 wide.
                                    For i = 0 To summaryWidths.Length - 1
                                        summaryWidths(i) = 80
                                    Next
                                    ' This addTable overload takes no caption, so the table
                                    ' follows the preceding line directly.
                                    sr.addTable(0, summaryWidths, mySummary, DevExpress.XtraPrinting.BorderSide.All, Reports.SubReport.SECTION_TEXT_FONT, 2, True)
                                Case MOD_Footings.eElementLoadingMode.multipleLoads
                                    sr.addLine(0, "Multiple loads defined on pile cap:", Reports.SubReport.SECTION_TEXT_FONT)
                                    For Each load As MOD_LoadGroup.LoadGroup In fnd.MyLoads
                                        ' Coordinates are rounded to three decimals, e.g. 1.23456
                                        ' becomes 1.235.
                                        sr.addLine(0, "Loads at local coordinates, x=" & Math.Round(load.X, 3) & ", y= " & Math.Round(load.Y, 3), Reports.SubReport.SECTION_TEXT_FONT)
                                        For Each L In load.MyLoads
                                            Dim T(,) As String
                                            L.GenerateTable(T, DS.ProjectInfo)
                                            Dim loadWidths = New Integer(T.GetUpperBound(0)) {}
                                            For i = 0 To loadWidths.Length - 1
                                                loadWidths(i) = 80
                                            Next
                                            sr.addTable(0, loadWidths, T, DevExpress.XtraPrinting.BorderSide.All, Reports.SubReport.SECTION_TEXT_FONT, 2, True)
                                        Next
                                    Next
                            End Select

                        End If
                    Next
                End If
                Return sr.getReport
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#End Region
        ''' <summary>
        ''' For each pile support, adds a heading with its type, its coordinates, a length line that
        ''' depends on the type, and a per-stage table. The title, intro text and legend come from
        ''' ReportContent blocks. Returns Nothing when PileSupports is Nothing or building fails.
        ''' </summary>
        Public Shared Function supportProperties(ByVal dsIndex As Integer) As DevExpress.XtraReports.UI.XtraReport
            Dim mysupportRep As DevExpress.XtraReports.UI.XtraReport

            Try

                Dim D1 As MOD_DesignSection.DesignSection = DesignSections(dsIndex)
                Dim sp As List(Of Pile) = DesignSections(dsIndex).PileSupports
                If sp IsNot Nothing Then
                    Dim sr As New XtraReportBuilder
                    sr.addPageBreak()
                    With sr.addLine(SubReport.SECTION_TITLE_LEFT, ReportContent.getBlock("SupportProperties", "title"), SubReport.SECTION_TITLE_FONT)
                        .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                        .BorderWidth = 2
                        .Width = 600
                    End With
                    sr.addSpace()
                    sr.addLines(0, ReportContent.getBlock("SupportProperties", "text"), SubReport.SECTION_TEXT_FONT)

                    'titles
                    For iSup As Integer = 0 To sp.Count - 1
                        ' The type label is looked up at 365 plus the pile's Type value, so Type 0
                        ' reads entry 365 and Type 3 reads entry 368.
                        sr.addLine(0, lstr(363) & iSup & ": " & lstr(364) & lstr(365 + sp(iSup).MyPile.Type), SubReport.SECTION_TEXT_FONT)

                        'properties
                        sr.addLine(0, "X = " & sp(iSup).MyPile.X & " " & GeneralInfo().UnitL & ", Z = " & sp(iSup).MyPile.Z & " " & GeneralInfo().UnitL & ", S = " & sp(iSup).MyPile.S & " " & GeneralInfo().UnitL, SubReport.SECTION_TEXT_FONT)
                        ' Type 0 shows free and fixed lengths, adding Rfix only when stage 0 uses
                        ' springs. Types 1 to 3 show only L, taken from Lfree. Other types get no
                        ' length line.
                        If sp(iSup).MyPile.Type = 0 Then
                            Dim sExtra As String = "Lfree = " & Math.Round(sp(iSup).MyPile.Lfree, 3) & " " & GeneralInfo().UnitL & ", Lfix = " & Math.Round(sp(iSup).MyPile.Lfix, 3) & " " & GeneralInfo().UnitL
                            If D1.Stages(0).UseSprings = True Then sExtra += ", Rfix = " & sp(iSup).MyPile.Rfix & " %"
                            sr.addLine(0, sExtra, SubReport.SECTION_TEXT_FONT)
                        ElseIf sp(iSup).MyPile.Type = 1 Or sp(iSup).MyPile.Type = 2 Or sp(iSup).MyPile.Type = 3 Then
                            sr.addLine(0, "L = " & Math.Round(sp(iSup).MyPile.Lfree, 3) & " " & GeneralInfo().UnitL, SubReport.SECTION_TEXT_FONT)
                        End If

                        Dim s As String = "Properties"

                        sr.addLine(0, lstr(371) & s, SubReport.SECTION_TEXT_FONT)

                        ' Six widths match the six columns of myTable, whose first index is the
                        ' column.
                        Dim myWidths = New Integer() {100, 100, 100, 100, 100, 100}
                        ' Two labels read from the strings XML document become the active and
                        ' inactive cell values, and the units row shows them as a pair.
                        Dim s1 As String = strings.SelectSingleNode("Str263").InnerText
                        Dim s2 As String = strings.SelectSingleNode("Str264").InnerText
                        ' Rows are the header, the units row, then one row per IsActive entry.
                        ' Example: an IsActive upper bound of 3 (four stages) gives rows 0 to 5.
                        Dim myTable(5, sp(iSup).MyPile.IsActive.GetUpperBound(0) + 2) As String
                        myTable(0, 0) = "Stage No"
                        myTable(1, 0) = "Active"
                        myTable(2, 0) = "Prestress"
                        myTable(3, 0) = "Slab live load"
                        myTable(4, 0) = "User add. strain"
                        myTable(5, 0) = "Is base slab"

                        myTable(0, 1) = " "
                        myTable(1, 1) = s1 & "/" & s2
                        myTable(2, 1) = "(" & GeneralInfo().UnitF & ")"
                        myTable(3, 1) = "(" & GeneralInfo().UnitS & ")"
                        myTable(4, 1) = "+expansion"
                        myTable(5, 1) = "Yes/No"

                        For i = 0 To sp(iSup).MyPile.IsActive.GetUpperBound(0)
                            myTable(0, i + 2) = i.ToString
                            ' The row count comes from MyPile.IsActive, but each cell reads the
                            ' support's own IsActive for that stage. IIf returns an Object, which
                            ' is stored as its string form.
                            myTable(1, i + 2) = IIf(sp(iSup).IsActive(i), s1, s2)
                            ' Prestress is shown, rounded to three decimals, only for types other
                            ' than 3 and 4 and only in stages where that pile is prestressed.
                            ' Every other cell gets a dash.
                            If (sp(iSup).MyPile.Type <> 3) And sp(iSup).MyPile.Type <> 4 Then
                                If sp(iSup).MyPile.IsPrestressed(i) Then
                                    myTable(2, i + 2) = Math.Round(sp(iSup).MyPile.Prestress(i), 3).ToString
                                Else
                                    myTable(2, i + 2) = " - "
                                End If
                            Else
                                myTable(2, i + 2) = " - "
                            End If
                            If sp(iSup).MyPile.Type = 3 Then
                                myTable(3, i + 2) = "-"
                            Else
                                myTable(3, i + 2) = " - "
                            End If
                            ' The strain and base-slab columns are always dashes.
                            myTable(4, i + 2) = " - "
                            myTable(5, i + 2) = " - "
                        Next
                        ' The table is indented by 8, unlike the other tables built here.
                        sr.addTable(8, myWidths, myTable, DevExpress.XtraPrinting.BorderSide.All, SubReport.SECTION_TEXT_FONT, 2, True)
                        sr.addSpace()
                    Next
                    sr.addLines(0, ReportContent.getBlock("SupportProperties", "legend"), SubReport.SECTION_TEXT_FONT)
                    mysupportRep = sr.getReport
                Else
                    mysupportRep = Nothing
                End If
            Catch ex As Exception
                mysupportRep = Nothing
                Return mysupportRep
            End Try
            Return mysupportRep
        End Function

        ''' <summary>
        ''' Builds a two-column table of stage index against the rounded Fx result of one support,
        ''' captioned with the support index. Fx has one entry per stage. With Fx of length 3,
        ''' myTable gets rows 0 to 4: header, units, then three stage rows.
        ''' </summary>
        Private Shared Function reaction(ByRef sp As Pile, ByVal index As Integer) As DevExpress.XtraReports.UI.XtraReport
            Dim myResult As DevExpress.XtraReports.UI.XtraReport
            Try
                Dim sr As New Reports.XtraReportBuilder
                Dim myWidths = New Integer() {100, 100}
                Dim myTable(1, sp.MyRes.Fx.Length + 1) As String
                myTable(0, 0) = "Stage No"
                myTable(1, 0) = "R"
                myTable(0, 1) = ""
                myTable(1, 1) = "(" & GeneralInfo().UnitF & ")"

                For iStg As Integer = 0 To sp.MyRes.Fx.GetUpperBound(0)
                    myTable(0, iStg + 2) = iStg.ToString
                    myTable(1, iStg + 2) = Math.Round(sp.MyRes.Fx(iStg), 3).ToString
                Next

                sr.addTable(0, lstr(363) & index, myWidths, myTable, DevExpress.XtraPrinting.BorderSide.All, SubReport.SECTION_TEXT_FONT, 2, True)

                myResult = sr.getReport
            Catch ex As Exception
                Return Nothing
            End Try
            Return myResult
        End Function
        ''' <summary>
        ''' Assembles the reactions section: a title, intro text, one nested sub-report per support
        ''' from reaction, then a legend. No page break is added, so the section follows whatever
        ''' precedes it. Returns Nothing when PileSupports is Nothing or building fails.
        ''' </summary>
        Public Shared Function reactions(ByVal dsIndex As Integer) As DevExpress.XtraReports.UI.XtraReport
            Dim myResult As DevExpress.XtraReports.UI.XtraReport

            Try
                Dim D1 As MOD_DesignSection.DesignSection = DesignSections(dsIndex)
                Dim sp As List(Of Pile) = DesignSections(dsIndex).PileSupports
                If sp IsNot Nothing Then
                    Dim sr As New Reports.XtraReportBuilder
                    With sr.addLine(SubReport.SECTION_TITLE_LEFT, ReportContent.getBlock("SupportReactions", "title"), SubReport.SECTION_TITLE_FONT)
                        .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                        .BorderWidth = 2
                        .Width = 600
                    End With
                    sr.addSpace()
                    sr.addLines(0, ReportContent.getBlock("SupportReactions", "text"), SubReport.SECTION_TEXT_FONT)

                    For iSup As Integer = 0 To sp.Count - 1
                        sr.addSpace()
                        ' The support's list position is passed as index, so it numbers the
                        ' caption of that support's table.
                        sr.addSubreport(0, reaction(sp(iSup), iSup))

                    Next
                    sr.addLines(0, ReportContent.getBlock("SupportReactions", "legend"), SubReport.SECTION_TEXT_FONT)
                    myResult = sr.getReport
                Else
                    myResult = Nothing
                End If
            Catch ex As Exception
                myResult = Nothing
            End Try
            Return myResult
        End Function
    End Class
End Module
