' Builds DevExpress report fragments for the piles of a design section: stress-check ratio tables,
' capacity tables, settlement response tables with load-test data and a graph, installation torque
' tables, and rendered detailed calculations. Public entry points pick the piles from a design
' section and call private per-pile builders, nesting each result into an XtraReportBuilder as a
' subreport. Tables are string arrays indexed (column, row) with header rows first. Most functions
' end in an empty Catch and so return Nothing on any error, and several throw a bare Exception on
' purpose as an early exit when there is nothing to report.
Imports System.Drawing
Imports ModMathViewBridge
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports System.Math
Partial Module Reports

    Partial Public Class SubReport

        ''' <summary>
        ''' Produces one table with four columns and a row per stage: a header row, then stage i in
        ''' row 1+i. The row count comes from the upper bound of Fx, so an upper bound of 2 gives
        ''' stages 0..2 in rows 1..3. Inactive stages show "N/A" in every ratio column. Any
        ''' exception returns Nothing, which the caller still passes to addSubreport.
        ''' </summary>
        Private Shared Function stressCheck(ByRef sp As Pile, index As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try
                Dim builder As New XtraReportBuilder
                builder.addLine(16, lstr(363) + index.ToString, TABLE_TITLE_FONT)
                ' Column widths, one per table column; the length must match the first dimension
                ' of mytable.
                Dim tbl(3) As Integer
                tbl(0) = 80
                tbl(1) = 80
                tbl(2) = 80
                tbl(3) = 80

                ' The second dimension is the last row index: upper bound of Fx plus one, leaving
                ' row 0 for the headers.
                Dim mytable(3, sp.MyRes.Fx.GetUpperBound(0) + 1) As String
                mytable(0, 0) = "Stage No"
                mytable(1, 0) = "R/CAP"
                mytable(2, 0) = "R/STR"
                mytable(3, 0) = "R/GEO"

                For i = 0 To sp.MyRes.Fx.GetUpperBound(0)
                    mytable(0, 1 + i) = i.ToString
                    If sp.IsActive(i) Then
                        ' Ratios are rounded to three decimals with Math.Round's default
                        ' midpoint-to-even rule, so 0.12345 prints as 0.123.
                        mytable(1, 1 + i) = Round(sp.MyRes.StressCheck(i), 3).ToString
                        mytable(2, 1 + i) = Round(sp.MyRes.StressCheckSTR(i), 3).ToString
                        mytable(3, 1 + i) = Round(sp.MyRes.StressCheckGEO(i), 3).ToString
                    Else
                        mytable(1, 1 + i) = "N/A"
                        mytable(2, 1 + i) = "N/A"
                        mytable(3, 1 + i) = "N/A"
                    End If
                Next
                builder.addLine(16, lstr(438) + index.ToString + lstr(439), TABLE_TITLE_FONT)
                ' The last argument is 1 here, where the table has one header row; capacity passes
                ' 2 for its two header rows.
                builder.addTable(0, tbl, mytable, BorderSide.All, SECTION_TEXT_FONT, 1)
                Return builder.getReport
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Writes an underlined section title, then a spaced subreport per pile whose MyPile.Type
        ''' is 0 to 3; other types are skipped. The number shown is the pile's position in
        ''' PileSupports, so skipped piles leave gaps in the numbering. Returns Nothing when
        ''' PileSupports is Nothing or on any exception, for example a dsIndex outside
        ''' DesignSections.
        ''' </summary>
        Public Shared Function stressChecks(ByVal dsIndex As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try
                DesignSections(dsIndex)
                Dim splist As List(Of Pile) = DesignSections(dsIndex).PileSupports
                If Not splist Is Nothing Then
                    Dim builder As New XtraReportBuilder
                    ' addLine returns the title control, so its bottom border and 600 width can be
                    ' set in place.
                    With builder.addLine(SECTION_TITLE_LEFT, lstr(374), SECTION_TITLE_FONT)
                        .Borders = BorderSide.Bottom
                        .BorderWidth = 2
                        .Width = 600
                    End With
                    For i = 0 To splist.Count - 1
                        If splist(i).MyPile.Type = 0 Or _
                            splist(i).MyPile.Type = 1 Or _
                            splist(i).MyPile.Type = 2 Or _
                            splist(i).MyPile.Type = 3 Then
                            builder.addSpace()
                            builder.addSubreport(0, stressCheck(splist(i), i))
                        End If
                    Next
                    Return builder.getReport
                Else
                    Return Nothing
                End If

            Catch ex As Exception
            End Try
        End Function
        ''' <summary>
        ''' Builds a five-column table with two header rows, names then units, so stage i lands in
        ''' row 2+i. Rows are sized from Pall's length but the loop runs over Fx's upper bound; with
        ''' three stages in both, rows 0..4 are used. If Fx has more entries than Pall, the write
        ''' goes out of range and the function returns Nothing.
        ''' </summary>
        Private Shared Function capacity(ByRef sp As Pile, index As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try

                Dim builder As New XtraReportBuilder


                Dim tbl(4) As Integer
                tbl(0) = 80
                tbl(1) = 80
                tbl(2) = 80
                tbl(3) = 80
                tbl(4) = 80

                Dim mytable(4, sp.MyRes.Pall.Length + 1) As String
                mytable(0, 0) = "Stage No"
                mytable(1, 0) = "RCapMIN"
                mytable(2, 0) = "RCapSTR"
                mytable(3, 0) = "RCapGEO"
                mytable(4, 0) = "RCapGEO_TENS"

                mytable(0, 1) = ""
                ' All four capacity columns share the same force unit, taken from
                ' GeneralInfo.UnitF and wrapped in parentheses.
                mytable(1, 1) = "(" + GeneralInfo.UnitF + ")"
                mytable(2, 1) = mytable(1, 1)
                mytable(3, 1) = mytable(1, 1)
                mytable(4, 1) = mytable(1, 1)


                For i = 0 To sp.MyRes.Fx.GetUpperBound(0)
                    mytable(0, 2 + i) = i.ToString
                    If sp.IsActive(i) Then
                        mytable(1, 2 + i) = Round(sp.MyRes.Pall(i), 3).ToString
                        mytable(2, 2 + i) = Round(sp.MyRes.PallSTR(i), 3).ToString
                        mytable(3, 2 + i) = Round(sp.MyRes.PallGEO(i), 3).ToString
                        mytable(4, 2 + i) = Round(sp.MyRes.PallGEOtension(i), 3).ToString
                    Else
                        mytable(1, 2 + i) = "N/A"
                        mytable(2, 2 + i) = "N/A"
                        mytable(3, 2 + i) = "N/A"
                        mytable(4, 2 + i) = "N/A"
                    End If


                Next


                ' This addTable overload also takes the table title, built from two localized
                ' strings around the pile index.
                builder.addTable(0, lstr(438) + index.ToString + lstr(440), tbl, mytable, BorderSide.All, SECTION_TEXT_FONT, 2)

                Return builder.getReport

            Catch ex As Exception
            End Try

        End Function
        ''' <summary>
        ''' Mirrors stressChecks: same title styling and the same Type 0 to 3 filter, but it nests
        ''' capacity tables.
        ''' </summary>
        Public Shared Function capacities(ByVal dsIndex As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try
                DesignSections(dsIndex)
                Dim splist As List(Of Pile) = DesignSections(dsIndex).PileSupports
                If Not splist Is Nothing Then
                    Dim builder As New XtraReportBuilder
                    With builder.addLine(SECTION_TITLE_LEFT, lstr(375), SECTION_TITLE_FONT)
                        .Borders = BorderSide.Bottom
                        .BorderWidth = 2
                        .Width = 600
                    End With

                    For i = 0 To splist.Count - 1
                        If splist(i).MyPile.Type = 0 Or _
                            splist(i).MyPile.Type = 1 Or _
                            splist(i).MyPile.Type = 2 Or _
                            splist(i).MyPile.Type = 3 Then
                            builder.addSpace()
                            builder.addSubreport(0, capacity(splist(i), i))
                        End If
                    Next
                    Return builder.getReport
                Else
                    Return Nothing
                End If

            Catch ex As Exception
            End Try
        End Function
        ''' <summary>
        ''' Reports settlement only for the first pile support: a page break, the criteria summary,
        ''' then one subreport per stage. Stages without settlement analysis yield Nothing from the
        ''' private overload. An empty PileSupports list throws on index 0, so the function returns
        ''' Nothing.
        ''' </summary>
        Public Shared Function InsertPYresponse(ByRef DS As DesignSection) As DevExpress.XtraReports.UI.XtraReport
            Try
                ' Parsed as (DS.PileSupports Is Nothing) = False, that is, the list exists.
                If DS.PileSupports Is Nothing = False Then
                    Dim builder As New XtraReportBuilder
                    builder.addPageBreak()
                    builder.addSubreport(0, InsertPYcriteriaSummary(DS.PileSupports(0), DS))
                    For i = 0 To DS.Stages.Count - 1
                        builder.addSubreport(0, InsertPYresponse(DS.PileSupports(0), 0, DS, i))
                    Next

                    Return builder.getReport
                Else
                    Return Nothing
                End If
            Catch ex As Exception

            End Try
        End Function
        ''' <summary>
        ''' Emits the summary only when at least one stage has settlement analysis enabled;
        ''' otherwise the throw below exits and the function returns Nothing.
        ''' </summary>
        Private Shared Function InsertPYcriteriaSummary(ByRef sp As HelixPile.Pile, ByRef DS As DesignSection) As DevExpress.XtraReports.UI.XtraReport
            Dim HaveSettlement As Boolean

            Try
                For i = 0 To DS.Stages.Count - 1
                    If DS.Stages(i).HelicalSettings.PerformSettlementAnalysis Then
                        HaveSettlement = True
                    End If
                Next
                If HaveSettlement = False Then Throw New Exception

                Dim builder As New XtraReportBuilder
                builder.addLine(16, "Summary of settlement acceptance criteria methods " + DS.Name, TABLE_TITLE_FONT)
                Dim MyTable(,) As String
                ' The table is filled through the ByRef argument; its first dimension gives the
                ' column count for the 60-wide widths.
                sp.MyRes.GenerateSummaryTablePYcriteria(MyTable, PileSettlementCriteria, DS)
                Dim w(MyTable.GetUpperBound(0)) As Integer
                For i = 0 To MyTable.GetUpperBound(0)
                    w(i) = 60
                Next
                builder.addTable(0, w, MyTable, BorderSide.All, SECTION_TEXT_FONT, 2)
                Return builder.getReport
            Catch ex As Exception
            End Try
        End Function
        ''' <summary>
        ''' Builds one stage's settlement section: a response table, optional load-test details with
        ''' their own table, and a rendered graph. Stage MyN must have settlement analysis enabled,
        ''' otherwise the function returns Nothing. The index argument is not read.
        ''' </summary>
        Private Shared Function InsertPYresponse(ByRef sp As Pile, index As Integer, ByRef DS As DesignSection, ByVal MyN As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try

                If DS.Stages(MyN).HelicalSettings.PerformSettlementAnalysis = False Then Throw New Exception



                Dim builder As New XtraReportBuilder
                builder.addLine(16, "Settlement response for helical pile, stage " + DS.Stages(MyN).Name, TABLE_TITLE_FONT)
                Dim MyTable(,) As String
                sp.MyRes.GenerateSummaryPYdata(MyTable, sp.MyRes.PYresponse(MyN))
                Dim w(MyTable.GetUpperBound(0)) As Integer
                For i = 0 To MyTable.GetUpperBound(0)
                    w(i) = 120
                Next
                builder.addTable(0, w, MyTable, BorderSide.All, SECTION_TEXT_FONT, 2)

                'load test data
                If Project3D.LoadTestRecords Is Nothing = False AndAlso DS.Stages(MyN).LoadTestIndex >= 0 Then
                    Dim i As Integer = DS.Stages(MyN).LoadTestIndex
                    ' Guards against a stale index pointing past the end of the records array.
                    If i <= Project3D.LoadTestRecords.GetUpperBound(0) Then
                        builder.addText(0, "Load test data: " + Project3D.LoadTestRecords(i).Name, SECTION_TEXT_FONT)
                        ' Date removes the time part, and ToString formats it with the current
                        ' culture.
                        builder.addText(0, "Test performed: " + Project3D.LoadTestRecords(i).MyDate.Date.ToString, SECTION_TEXT_FONT)
                        builder.addText(0, "Company: " + Project3D.LoadTestRecords(i).MyCompany, SECTION_TEXT_FONT)
                        builder.addText(0, "Operator: " + Project3D.LoadTestRecords(i).MyOperator, SECTION_TEXT_FONT)

                        ' MyTable is reused for the test data, so the widths are resized to its
                        ' column count before the second table is added.
                        Project3D.LoadTestRecords(i).GenerateTable(MyTable)
                        ReDim w(MyTable.GetUpperBound(0))
                        For k = 0 To MyTable.GetUpperBound(0)
                            w(k) = 120
                        Next
                        builder.addTable(0, w, MyTable, BorderSide.All, SECTION_TEXT_FONT, 2)
                    End If

                End If





                ' The bitmap is cleared to white first, because a new bitmap starts transparent
                ' and undrawn areas would otherwise show through. The Graphics is disposed before
                ' the image goes to the report; the bitmap itself stays with the builder.
                Dim bmp As New Bitmap(622, 500)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    sp.DrawSettlementPY_GraphOnly(MyN, g, DS.ProjectInfo, 60, 60, MyFontLarge, MyFontMedium, 600, 450, DS, 0)
                End Using
                builder.addImage(0, bmp)

                Return builder.getReport
            Catch ex As Exception
            End Try

        End Function
        ''' <summary>
        ''' Returns Nothing when torque results have not been calculated. The column count of the
        ''' generated table sets the widths, 80 each. Both title lines use the passed index.
        ''' </summary>
        Public Shared Function InstallationTorqueTable(ByRef sp As Pile, index As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try

                Dim builder As New XtraReportBuilder
                Dim MyTable(,) As String
                If sp.MyRes.TorqueIsCalculated = False Then Throw New Exception

                builder.addLine(16, lstr(363) + index.ToString, TABLE_TITLE_FONT)
                sp.MyRes.GenerateTorqueInstallationTable(MyTable)

                Dim n As Integer = MyTable.GetUpperBound(0)
                Dim tbl(n) As Integer
                For i = 0 To n
                    tbl(i) = 80
                Next
                Dim m As Integer = MyTable.GetUpperBound(1)

                builder.addLine(16, "Installation torque (estimate) design section: " + index.ToString, TABLE_TITLE_FONT)
                builder.addTable(0, tbl, MyTable, BorderSide.All, SECTION_TEXT_FONT, 2)

                Return builder.getReport

            Catch ex As Exception
            End Try

        End Function
        ''' <summary>
        ''' In mode 0 the first pile support is used; otherwise the pile chosen by iCritFoot and
        ''' iCritFTpile is used, but only when both are non-negative. If neither case applies, sp
        ''' stays Nothing and the function returns Nothing.
        ''' </summary>
        Public Shared Function InsertPileStageEquationsCritical(ByRef DS As DesignSection) As DevExpress.XtraReports.UI.XtraReport
            Try
                Dim builder As New XtraReportBuilder
                Dim sp As Pile
                If DS.DaldaDexanalysisMode = 0 Then
                    sp = DS.PileSupports(0)
                ElseIf (DS.iCritFoot >= 0 And DS.iCritFTpile >= 0) Then
                    sp = DS.Footings(DS.iCritFoot).Piles(DS.iCritFTpile).MyPile
                End If
                If Not sp Is Nothing Then

                    builder.addSubreport(0, InsertPileStageEquations(sp, DS.Name))
                    Return builder.getReport
                Else
                    Return Nothing
                End If
            Catch ex As Exception
            End Try
        End Function
        ''' <summary>
        ''' Nstages is an inclusive upper bound, so stages 0 through Nstages are visited, and only
        ''' active ones get a subreport. Each stage subreport carries its own section title.
        ''' </summary>
        Public Shared Function InsertPileStageEquations(ByRef SP As Pile, ByVal DSname As String) As DevExpress.XtraReports.UI.XtraReport
            Try
                Dim builder As New XtraReportBuilder
                For i = 0 To SP.Nstages
                    If SP.IsActive(i) Then
                        builder.addSubreport(0, InsertPileStageEquations(SP, DSname, i))
                    End If

                Next

                Return builder.getReport
            Catch ex As Exception
            End Try
        End Function
        ''' <summary>
        ''' Collects the stage's calculation rows into one result in order: tip plate, each
        ''' individual plate (only when plates exist), then the pile's own rows. The result is then
        ''' rendered as images. An inactive stage exits through the throw and returns Nothing.
        ''' </summary>
        Public Shared Function InsertPileStageEquations(ByRef SP As Pile, ByVal DSname As String, ByRef MyN As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try
                Dim builder As New XtraReportBuilder
                If SP.IsActive(MyN) = False Then Throw New Exception

                Dim MyXML As New MOD_XmlResults.MyXML_Result


                With builder.addLine(SECTION_TITLE_LEFT, 600, "Detailed calculations for design section " + DSname, SECTION_TITLE_FONT)
                    .Borders = BorderSide.Bottom
                    .BorderWidth = 2
                End With

                If SP.IsHelical Then
                    builder.addLine(16, "Detailed calculations for helical pile, stage : " + MyN.ToString, TABLE_TITLE_FONT)
                Else
                    builder.addLine(16, "Detailed calculations for deep foundation pile, stage : " + MyN.ToString, TABLE_TITLE_FONT)
                End If


                If Not SP.MyRes.MyPlates Is Nothing Then
                    MyXML.Add_SimpleText("Tip resistance calculations:")
                    MyXML.MyRow.AddRange(SP.MyRes.MyTipPlate.MyXML(MyN).MyRow)
                    MyXML.Add_SimpleText("Invividual plate calculations for stage: " + MyN.ToString)
                    For i = 0 To SP.MyRes.MyPlates.GetUpperBound(0)
                        MyXML.MyRow.AddRange(SP.MyRes.MyPlates(i).MyXML(MyN).MyRow)
                    Next
                End If
                MyXML.MyRow.AddRange(SP.MyRes.MyXML(MyN).MyRow)

                builder.addSubreport(0, InsertXMLresults(MyXML))

                Return builder.getReport


            Catch ex As Exception
            End Try
        End Function
        ''' <summary>
        ''' Converts the rows into the shared MathReport.mathXml list, renders them into images, and
        ''' stacks each image at its own size. Because the list is shared, it is cleared first so
        ''' earlier content does not carry over, and two renders must not overlap. Returns Nothing
        ''' when there are no rows or rendering fails.
        ''' </summary>
        Public Shared Function InsertXMLresults(ByRef MyXML As MOD_XmlResults.MyXML_Result) As DevExpress.XtraReports.UI.XtraReport
            Dim builder As New XtraReportBuilder
            Try


                If MyXML.MyRow Is Nothing Then
                    Throw New Exception
                End If


                MathReport.mathXml.Clear()
                MyXML.AddToListOfString(MathReport.mathXml)




                Dim imgs As New List(Of Image)

                MathReport.produceMathReport(MathReport.mathXml, imgs)

                For i = 0 To imgs.Count - 1

                    builder.addImage(0, imgs(i), imgs(i).Width, imgs(i).Height, ImageSizeMode.AutoSize)

                Next

                Return builder.getReport
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class


End Module
