' Builds the DevExpress report sections that list surcharge loads and per-stage pile stress-point
' and lateral-analysis tables for a design section. surcharges lays out a titled section and
' appends one surcharge subreport per load, and surcharge draws that load's labels and a stage
' table in a single header band. Each pile report has a pair of functions: the two-argument form
' (three for the lateral results) loops over every stage from 0 to Nstages, inclusive, and for
' each active stage appends a subreport from a per-stage overload. The per-stage overload fills a
' string table from the pile or its results and lays it out. Every function catches all exceptions
' and returns Nothing instead.
Partial Module Reports

    '########################################################################################
    Partial Public Class SubReport

        ''' <summary>
        ''' Create surchage report
        ''' </summary>
        Private Shared Function surcharge(ByRef load As Surcharge, index As Integer) As DevExpress.XtraReports.UI.XtraReport
            ' Builds the whole subreport in one ReportHeaderBand, stacking controls downward with
            ' y as a running offset so that the table lands below the labels. Any failure, such as
            ' a missing strings node, makes the function return Nothing.
            Try
                Dim r As New DevExpress.XtraReports.UI.XtraReport

                Dim band As New DevExpress.XtraReports.UI.ReportHeaderBand()
                band.Height = 0
                Dim y As Integer = 0

                Dim l As DevExpress.XtraReports.UI.XRLabel = New DevExpress.XtraReports.UI.XRLabel
                l.Text = strings.SelectSingleNode("Str265").InnerText & index & ": X1 = " & load.X1 & ", X2 = " & load.X2
                l.Top = y
                l.Left = 16
                l.Height = 16
                l.Width = 500
                l.Font = TABLE_TITLE_FONT
                band.Controls.Add(l)
                ' The title label is a fixed 16 units tall, so y moves by that amount rather than
                ' by SECTION_TEXT_HEIGHT.
                y = y + 16

                l = New DevExpress.XtraReports.UI.XRLabel
                ' IIf evaluates both lookups before choosing, so Str266 and Str267 must both exist
                ' even though only one is shown.
                l.Text = CStr(IIf(load.IsPermanent, strings.SelectSingleNode("Str266").InnerText, strings.SelectSingleNode("Str267").InnerText))
                l.Top = y
                l.Left = 0
                l.Height = SECTION_TEXT_HEIGHT
                l.Width = 600
                l.Font = SECTION_TEXT_FONT
                band.Controls.Add(l)
                y = y + SECTION_TEXT_HEIGHT

                ' The wall line is added only for loads on a wall, so the table starts one
                ' SECTION_TEXT_HEIGHT lower in that case.
                If load.IsOnWall Then
                    l = New DevExpress.XtraReports.UI.XRLabel
                    l.Text = strings.SelectSingleNode("Str268").InnerText & load.WallIndex
                    l.Top = y
                    l.Left = 0
                    l.Height = SECTION_TEXT_HEIGHT
                    l.Width = 600
                    l.Font = SECTION_TEXT_FONT
                    band.Controls.Add(l)
                    y = y + SECTION_TEXT_HEIGHT
                End If

                ' Ten column widths, one per table column: 70 each for the stage and active
                ' columns and 60 for each coordinate or load value.
                Dim w As Integer() = New Integer(9) {}
                w(0) = 70
                w(1) = 70
                w(2) = 60
                w(3) = 60
                w(4) = 60
                w(5) = 60
                w(6) = 60
                w(7) = 60
                w(8) = 60
                w(9) = 60
                Dim act As String = strings.SelectSingleNode("Str263").InnerText
                Dim inact As String = strings.SelectSingleNode("Str264").InnerText

                ' The first index is the column (0..9) and the second is the row. Rows 0 and 1
                ' hold titles and units, and stage k goes in row k + 2. For example, Q.Count = 3
                ' gives a 10 x 5 array with stages 0, 1 and 2 in rows 2, 3 and 4.
                Dim data As String(,) = New String(9, load.Q.Count + 1) {}
                data(0, 0) = "Stage No"
                data(1, 0) = "Active"
                data(2, 0) = "X1"
                data(3, 0) = "Z1"
                data(4, 0) = "qX1"
                data(5, 0) = "qZ1"
                data(6, 0) = "X2"
                data(7, 0) = "Z2"
                data(8, 0) = "qX2"
                data(9, 0) = "qZ2"
                data(0, 1) = ""
                ' The unit row under Active shows both labels, separated by a slash.
                data(1, 1) = act & "/" & inact
                data(2, 1) = "(" & GeneralInfo.UnitL & ")"
                data(3, 1) = "(" & GeneralInfo.UnitL & ")"
                data(4, 1) = "(" & GeneralInfo.UnitS & ")"
                data(5, 1) = "(" & GeneralInfo.UnitS & ")"
                data(6, 1) = "(" & GeneralInfo.UnitL & ")"
                data(7, 1) = "(" & GeneralInfo.UnitL & ")"
                data(8, 1) = "(" & GeneralInfo.UnitS & ")"
                data(9, 1) = "(" & GeneralInfo.UnitS & ")"
                ' When Q is empty, N is -1, the loop does not run, and the table has only its two
                ' header rows.
                Dim N As Integer = load.Q.Count - 1
                For Nix As Integer = 0 To N
                    data(0, Nix + 2) = Nix.ToString
                    data(1, Nix + 2) = CStr(IIf(load.Q(Nix).IsActive, act, inact))
                    ' X1 and X2 come from the load itself and repeat on every stage row, while the
                    ' Z and q values are read per stage.
                    data(2, Nix + 2) = load.X1
                    data(3, Nix + 2) = load.Q(Nix).Z1
                    data(4, Nix + 2) = load.Q(Nix).qX1
                    data(5, Nix + 2) = load.Q(Nix).qZ1
                    data(6, Nix + 2) = load.X2
                    data(7, Nix + 2) = load.Q(Nix).Z2
                    data(8, Nix + 2) = load.Q(Nix).qX2
                    data(9, Nix + 2) = load.Q(Nix).qZ2
                Next

                ' The row argument is Q.Count + 1, one less than the array's row length of Q.Count
                ' + 2.
                Dim t As DevExpress.XtraReports.UI.XRTable = Utils.createTable(load.Q.Count + 1, 8, w, data,
                                                                               DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT,
                                                                               Color.Black,
                                                                               TABLE_BACKCOLOR1, TABLE_BACKCOLOR2, 2, TABLE_HEAD_BACKCOLOR)
                ' Places the table directly under the last label added.
                t.Top = 0 + y
                t.Left = 0
                band.Controls.Add(t)

                r.Bands.Add(band)

                Return r

            Catch ex As Exception
                Return Nothing

            End Try
        End Function
        Public Shared Function surcharges(ByVal dsIndex As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try
                ' dsIndex selects the design section whose surcharge list is reported. An index
                ' outside DesignSections raises an exception, which is caught and yields Nothing.
                Dim sls As List(Of Surcharge) = DesignSections(dsIndex).Surcharges
                Dim XTR As New XtraReportBuilder

                ' The section title is underlined by a two-unit bottom border, and the intro text
                ' follows after a small gap.
                With XTR.addLine(SECTION_TITLE_LEFT, 600, ReportContent.getBlock("SurchargeLoads", "title"), SECTION_TITLE_FONT)
                    .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                    .BorderWidth = 2
                End With
                XTR.addSpace(4)
                XTR.addLines(0, ReportContent.getBlock("SurchargeLoads", "text"), SECTION_TEXT_FONT)

                ' Surcharges are numbered from 0 in their subreport titles, following their order
                ' in the list. An empty list leaves only the title, the text and the legend.
                For i As Integer = 0 To sls.Count - 1
                    XTR.addSubreport(0, surcharge(sls(i), i))
                Next
                XTR.addLines(0, ReportContent.getBlock("SurchargeLoads", "legend"), SECTION_TEXT_FONT)

                Return XTR.getReport
            Catch ex As Exception
                Return Nothing
            End Try

        End Function


        ''' <summary>
        ''' Returns Nothing when SP is Nothing. Otherwise returns a report with a title and one
        ''' subreport for each active stage.
        ''' </summary>
        Public Shared Function StressPointsAlongPile(ByRef SP As Pile, index As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try
                If Not SP Is Nothing Then
                    Dim XTR As New XtraReportBuilder

                    With XTR.addLine(SECTION_TITLE_LEFT, lstr(374), SECTION_TITLE_FONT)
                        .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                        .BorderWidth = 2
                        .Width = 600
                    End With
                    ' The loop includes Nstages itself, so Nstages is taken as the last stage
                    ' index rather than a count. Inactive stages are skipped without leaving a
                    ' gap.
                    For MyN As Integer = 0 To SP.Nstages()
                        If SP.IsActive(MyN) Then

                            XTR.addSpace(4)
                            XTR.AddSubreport(0, StressPointsAlongPile(SP, index, MyN))

                        End If
                    Next
                    Return XTR.getReport()
                End If
            Catch ex As Exception

            End Try
            Return Nothing

        End Function
        ''' <summary>
        ''' Per-stage report: a title line naming the design section index and stage, then the
        ''' stress-point table for stage MyN.
        ''' </summary>
        Public Shared Function StressPointsAlongPile(ByRef sp As Pile, index As Integer, ByRef MyN As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try
                Dim XTR As New XtraReportBuilder
                Dim table As String(,)
                ' An inactive stage throws on purpose, so the shared catch returns Nothing for it.
                If Not sp.IsActive(MyN) Then Throw New Exception
                ' table is passed unassigned. If the call leaves it Nothing, GetUpperBound throws
                ' and the function returns Nothing.
                sp.MyPile.GenerateStressPointTable(sp.MyRes.StressPoints(MyN), table, True, Project3D.GeneralInfo)
                ' The first dimension counts columns, and each column gets a width of 80. For
                ' example, an upper bound of 5 gives six widths.
                Dim N As Integer = table.GetUpperBound(0)
                Dim w As Integer() = New Integer(N) {}
                For i As Integer = 0 To N
                    w(i) = 80
                Next
                N = table.GetUpperBound(1)

                XTR.addLine(16, "Stress-strength points along pile Design section: " & index & ", stage " & MyN, TABLE_TITLE_FONT)

                XTR.addTable(0, w, table, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)

                Return XTR.getReport
            Catch ex As Exception

            End Try
            Return Nothing

        End Function
        ''' <summary>
        ''' Same layout as StressPointsAlongPile, but each active stage gets a subreport from the
        ''' lateral soil-data overload.
        ''' </summary>
        Public Shared Function StressPointsAlongPileLateral(ByRef SP As Pile, index As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try
                If Not SP Is Nothing Then
                    Dim XTR As New XtraReportBuilder

                    With XTR.addLine(SECTION_TITLE_LEFT, lstr(374), SECTION_TITLE_FONT)
                        .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                        .BorderWidth = 2
                        .Width = 600
                    End With
                    For MyN As Integer = 0 To SP.Nstages()
                        If SP.IsActive(MyN) Then

                            XTR.addSpace(4)
                            XTR.AddSubreport(0, StressPointsAlongPileLateral(SP, index, MyN))

                        End If
                    Next
                    Return XTR.getReport()
                End If
            Catch ex As Exception

            End Try
            Return Nothing

        End Function
        ''' <summary>
        ''' Mirrors the per-stage stress-point overload but fills the table with
        ''' GenerateStressPointTableLateral.
        ''' </summary>
        Public Shared Function StressPointsAlongPileLateral(ByRef sp As Pile, index As Integer, ByRef MyN As Integer) As DevExpress.XtraReports.UI.XtraReport
            Try
                Dim XTR As New XtraReportBuilder
                Dim table As String(,)
                ' An inactive stage ends in the catch, which returns Nothing.
                If Not sp.IsActive(MyN) Then Throw New Exception
                sp.MyPile.GenerateStressPointTableLateral(sp.MyRes.StressPoints(MyN), table, True, Project3D.GeneralInfo)
                Dim N As Integer = table.GetUpperBound(0)
                Dim w As Integer() = New Integer(N) {}
                For i As Integer = 0 To N
                    w(i) = 80
                Next
                N = table.GetUpperBound(1)

                XTR.addLine(16, "Lateral soil data points along pile Design section: " & index & ", stage " & MyN, TABLE_TITLE_FONT)

                XTR.addTable(0, w, table, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)

                Return XTR.getReport
            Catch ex As Exception

            End Try
            Return Nothing

        End Function
        ''' <summary>
        ''' Before the per-stage subreports, lists the pile's section makeup. A helical pile shows
        ''' one anchor name. Any other pile gets one line per segment, with its start and end depths
        ''' rounded to 3 decimals in DS length units.
        ''' </summary>
        Public Shared Function StressPointsAlongPileLateralTableResults(ByRef SP As Pile, index As Integer, ByRef DS As DesignSection) As DevExpress.XtraReports.UI.XtraReport
            Try
                If Not SP Is Nothing Then
                    Dim XTR As New XtraReportBuilder

                    With XTR.addLine(SECTION_TITLE_LEFT, "Computed Values of Pile Loading and Deflection for all stages", SECTION_TITLE_FONT)
                        .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                        .BorderWidth = 2
                        .Width = 600
                    End With
                    If SP.IsHelical Then
                        ' The helical anchor is looked up by the pile's own Index in
                        ' HelicalAnchors.
                        XTR.addText(0, "Helical pile section: " & HelicalAnchors(SP.MyPile.Index).Name, SECTION_TEXT_FONT)
                    Else
                        XTR.addText(0, "Pile sections with depth", SECTION_TEXT_FONT)
                        ' Each Li entry supplies its depth range and the NonHelicalSections index
                        ' of the section used over that range.
                        For I As Integer = 0 To SP.MyPile.Li.Count - 1
                            XTR.addText(0, "From " & Math.Round(SP.MyPile.Li.Item(I).Li, 3) & DS.ProjectInfo.UnitL & " to " & Math.Round(SP.MyPile.Li.Item(I).Lf, 3) & DS.ProjectInfo.UnitL & " pile is: " &
                                        NonHelicalSections(SP.MyPile.Li.Item(I).NonHelicalIndex).Name, SECTION_TEXT_FONT)
                        Next I
                    End If
                    ' As in the other pile reports, stages 0 through Nstages are tried and only
                    ' active ones are added.
                    For MyN As Integer = 0 To SP.Nstages()
                        If SP.IsActive(MyN) Then

                            XTR.addSpace(4)
                            XTR.AddSubreport(0, StressPointsAlongPileLateralTableR(SP, index, MyN, DS))

                        End If
                    Next
                    Return XTR.getReport()
                End If
            Catch ex As Exception

            End Try
            Return Nothing

        End Function
        ''' <summary>
        ''' Per-stage lateral results: a summary of the pile-head loads from the first pile support
        ''' of DS, then the results table built by GenerateLateralAnalysisPointResultsTable for
        ''' stage MyN.
        ''' </summary>
        Public Shared Function StressPointsAlongPileLateralTableR(ByRef sp As Pile, index As Integer, ByRef MyN As Integer, ByRef DS As DesignSection) As DevExpress.XtraReports.UI.XtraReport
            Try
                Dim XTR As New XtraReportBuilder
                Dim table As String(,)
                If Not sp.IsActive(MyN) Then Throw New Exception
                sp.MyRes.GenerateLateralAnalysisPointResultsTable(sp.MyRes.StressPoints(MyN), table, True, Project3D.GeneralInfo, MyN)
                Dim N As Integer = table.GetUpperBound(0)
                Dim w As Integer() = New Integer(N) {}
                ' Every column starts at 80. Columns 0 and 1 are then narrowed to 50 and column 7
                ' is widened to 140, so the table needs at least eight columns. With fewer, the
                ' assignment to w(7) throws and the function returns Nothing.
                For i As Integer = 0 To N
                    w(i) = 80
                Next
                w(1) = 50
                w(0) = 50
                w(7) = 140

                N = table.GetUpperBound(1)

                ' Shear is the larger magnitude of the stage's maximum and minimum X loads, and
                ' its sign is dropped. For example, Xmax = 3 and Xmin = -5 give 5.
                Dim ShearF As Double = Math.Max(Math.Abs(DS.PileSupports(0).MyLoads.TotalLoadXmax(MyN)), Math.Abs(DS.PileSupports(0).MyLoads.TotalLoadXmin(MyN)))
                Dim AxialF As Double = DS.PileSupports(0).MyLoads.TotalLoadZcomp(MyN)
                ' Axial force is the compression value unless the tension value has a larger
                ' magnitude, and the chosen value keeps its sign. For example, comp = 10 and
                ' tension = -15 give -15.
                If Math.Abs(DS.PileSupports(0).MyLoads.TotalLoadZtension(MyN)) > Math.Abs(AxialF) Then AxialF = DS.PileSupports(0).MyLoads.TotalLoadZtension(MyN)
                ' The moment is taken directly, with its sign kept, and is not compared with any
                ' other value.
                Dim Mom As Double = DS.PileSupports(0).MyLoads.TotalLoadMx(MyN)

                XTR.addLine(0, "Load conditions at pile top for Design section: " & index & ", stage " & MyN, TABLE_TITLE_FONT)
                ' Forces are rounded to RoundF decimals and the moment to RoundM, each followed by
                ' its unit from DS.ProjectInfo.
                XTR.addText(0, "Shear force at pile head : " & Math.Round(ShearF, DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitF, SECTION_TEXT_FONT)
                XTR.addText(0, "Axial force at pile head : " & Math.Round(AxialF, DS.ProjectInfo.RoundF) & DS.ProjectInfo.UnitF, SECTION_TEXT_FONT)
                XTR.addText(0, "Moment force at pile head: " & Math.Round(Mom, DS.ProjectInfo.RoundM) & DS.ProjectInfo.UnitM, SECTION_TEXT_FONT)
                XTR.addLine(16, "Lateral analysis results points along pile Design section: " & index & ", stage " & MyN, TABLE_TITLE_FONT)

                ' Unlike the other two per-stage tables, this one passes False as the last
                ' addTable argument.
                XTR.addTable(0, w, table, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, False)

                Return XTR.getReport

            Catch ex As Exception

            End Try
            Return Nothing

        End Function

    End Class

End Module
