' Builds DevExpress report sections for pile design output: a property table for the selected
' helical anchors with one plate table per anchor, per-segment section reports for non-helical
' piles, pile fin tables, and an axial-load versus moment interaction graph placed as an image.
' Each function creates its own XtraReportBuilder, appends titles, lines, tables, images and
' subreports in display order, and finishes with getReport. PileSectionData sends helical piles to
' Helicals. For other piles it adds one ConcSectionRep subreport per segment, then for non-steel
' sections the AddDetaileSectionEnvelopeToReport graph, then fin tables with a GenerateFinConfgig
' subreport per used configuration. Helicals reads shared project state (HelicalAnchors,
' DesignSections, GeneralInfo), and Helicals and GenerateFinConfgig return Nothing when any
' exception is raised.
Imports System.Drawing
Imports DevExpress.Utils.Animation
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports HelixPile.MOD_3D_Project
Imports HelixPile.Reports.SubReport

Partial Module Reports

    Partial Public Class SubReport

        ''' <summary>
        ''' Builds the helical anchor section: a title, intro text, one property table covering all
        ''' anchors used by DesignSections, then a plate table and torque rating lines for each of
        ''' those anchors, then a legend. Any exception, including an empty selection, yields
        ''' Nothing rather than a partial report.
        ''' </summary>
        Public Shared Function Helicals() As DevExpress.XtraReports.UI.XtraReport

            Dim RPT As New XtraReportBuilder
            Dim NUM As Integer
            Dim HL(,) As String

            Try
                Dim SelectedHelicals() As Integer
                ' This first value of NUM is replaced by the selected-anchor upper bound before it
                ' is used.
                NUM = HelicalAnchors.GetUpperBound(0)

                ' UsedHelicals fills SelectedHelicals with indexes into HelicalAnchors, and every
                ' later lookup goes through those indexes. A False result throws so the Catch
                ' returns Nothing.
                If HelicalAnchors(0).UsedHelicals(DesignSections, SelectedHelicals) = False Then Throw New System.Exception

                Dim SEC_TITLE As String

                ' Add Section title
                SEC_TITLE = ReportContent.getBlock("Helical", "title")
                Dim LBL As XRLabel = RPT.addLine(SECTION_TITLE_LEFT, 600, SEC_TITLE, SECTION_TITLE_FONT)
                ' The bottom border of width 2 draws an underline beneath the section title.
                LBL.Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                LBL.BorderWidth = 2

                RPT.addSpace(4)

                ' Add section text
                RPT.addLines(0, ReportContent.getBlock("Helical", "text"), SECTION_TEXT_FONT)

                ' NUM is an upper bound, so each loop below runs NUM + 1 times, once per selected
                ' anchor.
                NUM = SelectedHelicals.GetUpperBound(0)

                ' Load Necessary info 
                lstr(263)
                lstr(264)

                ' Add standard data table
                Dim W(15) As Integer
                ' The wide first column holds the "index: name" label, and the 15 numeric columns
                ' are 40 each. W needs one entry per first index of HL.
                W(0) = 100
                For i As Integer = 1 To 15
                    W(i) = 40
                Next

                ' HL is indexed (column, row): 16 columns, with row 0 for symbols, row 1 for units
                ' and rows 2 to NUM + 2 for anchors. For example, three selected anchors give NUM
                ' = 2 and rows 0 to 4.
                ReDim HL(15, NUM + 2)
                HL(0, 0) = "Section"
                HL(1, 0) = "Fy"
                HL(2, 0) = "Fu"
                HL(3, 0) = "Dp"
                HL(4, 0) = "tP"
                HL(5, 0) = "Ap"
                HL(6, 0) = "I"
                HL(7, 0) = "Sxx"
                HL(8, 0) = "Zxx"
                HL(9, 0) = "J"
                HL(10, 0) = "rx"
                HL(11, 0) = "Tel"
                HL(12, 0) = "Tpl"
                HL(13, 0) = "Qy"
                HL(14, 0) = "Qult"
                HL(15, 0) = "Number"

                HL(0, 1) = "Name"
                HL(1, 1) = "(" & GeneralInfo.UnitFy & ")"
                HL(2, 1) = "(" & GeneralInfo.UnitFy & ")"
                HL(3, 1) = "(" & GeneralInfo.UnitD & ")"
                HL(4, 1) = "(" & GeneralInfo.UnitD & ")"
                HL(5, 1) = "(" & GeneralInfo.UnitA & ")"
                HL(6, 1) = "(" & GeneralInfo.UnitI & ")"
                HL(7, 1) = "(" & GeneralInfo.UnitSxx & ")"
                HL(8, 1) = "(" & GeneralInfo.UnitSxx & ")"
                HL(9, 1) = "(" & GeneralInfo.UnitI & ")"
                HL(10, 1) = "(" & GeneralInfo.UnitD & ")"
                HL(11, 1) = "(" & GeneralInfo.UnitM & ")"
                HL(12, 1) = "(" & GeneralInfo.UnitM & ")"
                HL(13, 1) = "(" & GeneralInfo.UnitF & ")"
                HL(14, 1) = "(" & GeneralInfo.UnitF & ")"
                HL(15, 1) = "Helix"

                For i As Integer = 0 To NUM
                    ' The label pairs the anchor's position in HelicalAnchors with its name, so
                    ' readers can match it to other tables.
                    HL(0, i + 2) = SelectedHelicals(i) & ": " & HelicalAnchors(SelectedHelicals(i)).Name
                    HL(1, i + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).Fy, 2).ToString
                    HL(2, i + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).Fu, 2).ToString
                    HL(3, i + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).Dp, 2).ToString
                    HL(4, i + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).Tp, 2).ToString
                    ' Box-shaped sections show "N/A" instead of the rounded tP value written just
                    ' above.
                    If HelicalAnchors(SelectedHelicals(i)).SectionType = HEADER_TYPE.BOX_SHAPE Then
                        HL(4, i + 2) = "N/A"
                    End If

                    HL(5, i + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).A, 2).ToString
                    HL(6, i + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).I, 2).ToString
                    HL(7, i + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).Sxx, 2).ToString
                    HL(8, i + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).Zxx, 1).ToString
                    HL(9, i + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).J, 1).ToString
                    HL(10, i + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).r, 2).ToString
                    HL(11, i + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).Ty, 2).ToString
                    HL(12, i + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).Tplastic, 2).ToString
                    HL(13, i + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).Qshaft, 1).ToString
                    HL(14, i + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).QuT, 1).ToString
                    ' With a mechanical connection, Qult is capped by the connection capacity: QuT
                    ' 120 and QyMechanical 95 print 95.0.
                    If HelicalAnchors(SelectedHelicals(i)).HasMechanicalConnection = True Then
                        HL(14, i + 2) = Math.Round(Math.Min(HelicalAnchors(SelectedHelicals(i)).QuT, HelicalAnchors(SelectedHelicals(i)).QyMechanical), 1).ToString
                    End If
                    HL(15, i + 2) = Math.Round(CDec(HelicalAnchors(SelectedHelicals(i)).Nhelix), 1).ToString
                Next

                RPT.addTable(0, W, HL, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)


                ' Add plates size use tables 

                ReDim W(6)

                W(0) = 60
                W(1) = 60
                W(2) = 60
                W(3) = 60
                W(4) = 60
                W(5) = 60
                W(6) = 60

                ' Each selected anchor gets a sentence about its plates, a plate table and its
                ' torque rating, in that order.
                For i As Integer = 0 To NUM
                    Dim Nplates As Integer
                    If HelicalAnchors(SelectedHelicals(i)).UseDifferentPlates = True Then
                        RPT.addLine(0, "Helical anchor: " & HelicalAnchors(SelectedHelicals(i)).Name & ", uses different plate sizes.", SECTION_TEXT_FONT)
                        ' With different plate sizes there is one table row per entry of MyPlates.
                        Nplates = HelicalAnchors(SelectedHelicals(i)).MyPlates.GetUpperBound(0)
                    Else
                        ' With identical plates Nplates is 0, so only MyPlates(0) is listed, and
                        ' the sentence states how many plates share that size.
                        Nplates = 0
                        RPT.addLine(0, "Helical anchor: " & HelicalAnchors(SelectedHelicals(i)).Name & ", uses " & HelicalAnchors(SelectedHelicals(i)).Nhelix & "  same sized plate.", SECTION_TEXT_FONT)
                    End If
                    ' Seven columns and Nplates + 3 rows (symbols, units, plates). For example,
                    ' MyPlates with upper bound 2 gives HL(6, 4).
                    ReDim HL(1 + 4 + 1, 1 + Nplates + 1)
                    HL(0, 0) = "Plate"
                    HL(1, 0) = "Dhel"
                    HL(2, 0) = "Shel"
                    HL(3, 0) = "Ahel"
                    HL(4, 0) = "Qhel"
                    HL(5, 0) = "B"
                    HL(6, 0) = "Bext"

                    HL(0, 1) = "Number"
                    HL(1, 1) = "(" & GeneralInfo.UnitD & ")"
                    HL(2, 1) = "(" & GeneralInfo.UnitL & ")"
                    HL(3, 1) = "(" & GeneralInfo.UnitL & "2)"
                    HL(4, 1) = "(" & GeneralInfo.UnitF & ")"
                    HL(5, 1) = "(" & GeneralInfo.UnitD & ")"
                    HL(6, 1) = "(" & GeneralInfo.UnitD & ")"

                    For J As Integer = 0 To Nplates
                        ' Plate numbers are 1-based for display while J indexes MyPlates from 0.
                        HL(0, J + 2) = J + 1
                        HL(2, J + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).MyPlates(J).S, 2).ToString
                        HL(3, J + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).MyPlates(J).AhelixEffective, 3).ToString
                        HL(4, J + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).MyPlates(J).Qs, 1).ToString
                        ' B and Bext default to "-" and are overwritten only for the plate shapes
                        ' that use them.
                        HL(5, J + 2) = "-"
                        HL(6, J + 2) = "-"
                        ' PlateShape selects the dimension columns: 0 or 1 fills Dhel only, 2
                        ' fills Dhel and B, and 3 blanks Dhel and writes the same B into both B
                        ' and Bext.
                        Select Case HelicalAnchors(SelectedHelicals(i)).PlateShape
                            Case 0, 1
                                HL(1, J + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).MyPlates(J).Dh, 2).ToString
                            Case 2
                                HL(1, J + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).MyPlates(J).Dh, 2).ToString
                                HL(5, J + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).MyPlates(J).B, 2).ToString
                            Case 3
                                HL(1, J + 2) = "-"
                                HL(5, J + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).MyPlates(J).B, 2).ToString
                                HL(6, J + 2) = Math.Round(HelicalAnchors(SelectedHelicals(i)).MyPlates(J).B, 2).ToString
                        End Select
                    Next

                    ' The same W array of seven widths serves every plate table, since the column
                    ' count never changes.
                    RPT.addTable(0, W, HL, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)

                    ' CT is the HelicalAnchors index of the current anchor, used for its torque
                    ' rating line.
                    Dim CT As Integer = SelectedHelicals(i)
                    RPT.addLine(0, " ", SECTION_TEXT_FONT)
                    RPT.addLines(0, "Torque rating method parameters for helical anchor.", SECTION_TEXT_FONT)
                    RPT.addLines(0, "Torque rating (by Manufacturer) = " & Math.Round(HelicalAnchors(CT).TorqueRating, 3) & " " & (GeneralInfo.UnitM), SECTION_TEXT_FONT)

                Next i

                ' Add section notes / legend
                RPT.addLines(0, ReportContent.getBlock("Helical", "legend"), SECTION_TEXT_FONT)


                ' The report is returned only if every step above completed without an exception.
                Helicals = RPT.getReport

            Catch ex As Exception
                Helicals = Nothing
            End Try
        End Function


        ''' <summary>
        ''' Returns the section report for one pile: the helical anchor report when SP is helical,
        ''' otherwise per-segment section reports, interaction diagrams and fin tables.
        ''' </summary>
        Public Shared Function PileSectionData(ByRef SP As MOD_Helical.Helical_Pile, ByRef IsExtended As Boolean) As DevExpress.XtraReports.UI.XtraReport
            If SP.IsHelical Then
                ' Helical piles are reported through the Helicals call, and none of the segment or
                ' fin output below is built for them.
                Return Helicals(MOD_3D_Project.HelicalAnchors(SP.Index))
            Else
                Dim RPT As New XtraReportBuilder

                ' Load  table 
                ' Sorted table 
                For R As Integer = 0 To SP.Li.Count - 1

                    ' The ConcreteSection created here is replaced by getConcreteSection on the
                    ' next assignment.
                    Dim sect As New MOD_ConcreteSections.ConcreteSection(1)
                    Dim Index As Integer = SP.Li(R).NonHelicalIndex
                    sect = MOD_3D_Project.NonHelicalSections(Index).getConcreteSection
                    Dim LI As New List(Of String)
                    Dim LOC As New DevExpress.XtraReports.UI.XtraReport
                    ' Section numbers are 1-based and the length is rounded to 3 decimals.
                    LI.Add("Section: " & R + 1 & ", Segment Length DL= " & Math.Round(SP.Li(R).dL, 3) & GeneralInfo.UnitL)
                    ' The Li to Lf range is shown only when the pile has several segments.
                    If SP.Li.Count > 1 Then
                        LI.Add("Starting from top at Li= " & Math.Round(SP.Li(R).Li, 3) & GeneralInfo.UnitL & " to Lf= " & Math.Round(SP.Li(R).Lf, 3) & GeneralInfo.UnitL)
                    End If
                    LOC = ConcSectionRep(sect, IsExtended, LI)
                    RPT.addSubreport(0, LOC)

                    ' Steel sections (AISC or user) skip the interaction diagram. For other types,
                    ' any exception while building the detailed section drops only that segment's
                    ' graph, and the loop continues.
                    If Not (NonHelicalSections(Index).SectionType = MOD_NON_HELICAL_ELEMENT.NON_HELICAL_TYPE.STEEL_AISC Or NonHelicalSections(Index).SectionType = MOD_NON_HELICAL_ELEMENT.NON_HELICAL_TYPE.STEEL_USER) Then
                        Try

                            Dim SECTION_DETAIL As New MOD_ConcreteDetailSection.ConcreteDetailedSection

                            SECTION_DETAIL = NonHelicalSections(Index).getDetailedSection

                            AddDetaileSectionEnvelopeToReport(RPT, SECTION_DETAIL)
                        Catch ex As Exception

                        End Try



                    End If
                Next

                ' Fin tables are added only for GeneralType 0 piles that have at least one fin.
                If SP.GeneralType = 0 Then
                    If SP.MyFins.Count > 0 Then
                        Dim ARR(,) As String = MOD_PileFins.PileFinArrangement.GenerateTable(SP.MyFins, MOD_3D_Project.Project3D.GeneralInfo)
                        If ARR IsNot Nothing Then


                            Dim W() As Integer

                            ' W gets one entry per first index of ARR, that is one 80-wide column
                            ' per table column.
                            ReDim W(ARR.GetUpperBound(0))

                            Mod_Math.ArraySetVal(W, 80)
                            RPT.addTable(0, W, ARR, DevExpress.XtraPrinting.BorderSide.All, ModMain.MyFontMedium, 1, True)

                            ' One configuration subreport is added for each configuration returned
                            ' for SP.MyFins. Nothing or an empty list adds none.
                            Dim LIST As List(Of MOD_PileFins.PileFinConfiguration) = MOD_PileFins.PileFinArrangement.GenerateListOfUsedConfigs(SP.MyFins)
                            If LIST IsNot Nothing Then
                                If LIST.Count > 0 Then
                                    For Each CONFIG As MOD_PileFins.PileFinConfiguration In LIST
                                        RPT.addSubreport(0, GenerateFinConfgig(CONFIG, MOD_3D_Project.Project3D.GeneralInfo))
                                    Next
                                End If
                            End If


                        End If
                    End If

                End If


                Return RPT.getReport




            End If
        End Function

        ''' <summary>
        ''' Describes one fin configuration: name, thickness and plate count, then either the
        ''' rectangular dimensions inline or a profile table. Any exception returns Nothing.
        ''' </summary>
        Public Shared Function GenerateFinConfgig(ByRef o As MOD_PileFins.PileFinConfiguration, ByRef MyI As MODprojectInfo.ProjectInformation) As DevExpress.XtraReports.UI.XtraReport
            Dim RPT As New XtraReportBuilder

            Try

                RPT.addText(0, "Fin configuration name: " & o.NAME, SECTION_TEXT_FONT)
                ' Lengths are rounded to the project's RoundDX digits and labelled with UnitD.
                RPT.addText(0, "Thickness= " & Math.Round(o.t, MyI.RoundDX) & MyI.UnitD, SECTION_TEXT_FONT)
                RPT.addText(0, "Plates= " & o.NPLATES, SECTION_TEXT_FONT)

                ' PROFILE_TYPE 0 is written as a rectangle with depth and length. Every other type
                ' uses GenerateUserPTtable, and nothing is added when that returns Nothing.
                If o.PROFILE_TYPE = 0 Then
                    RPT.addText(0, "Shape: Rectangular" & " - Depth= " & Math.Round(o.D, MyI.RoundDX) & MyI.UnitD & ", Length= " & Math.Round(o.L, MyI.RoundDX) & MyI.UnitD, SECTION_TEXT_FONT)

                Else

                    Dim Tab As String(,) = o.GenerateUserPTtable(MyI)

                    If Tab IsNot Nothing Then
                        ' W has one entry per first index of Tab, each set to 100.
                        Dim W(Tab.GetUpperBound(0)) As Integer

                        Mod_Math.ArraySetVal(W, 100)

                        RPT.addTable(0, W, Tab, DevExpress.XtraPrinting.BorderSide.All, ModMain.MyFontMedium, 1, True)
                    End If

                End If


                Return RPT.getReport
            Catch ex As Exception
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Renders the detailed section's axial-moment envelope as a chart, captures it as a bitmap
        ''' and appends it to REP1 as an image. A non-empty GraphTitle replaces the default chart
        ''' title.
        ''' </summary>
        Public Shared Sub AddDetaileSectionEnvelopeToReport(ByRef REP1 As XtraReportBuilder, ByRef DET As MOD_ConcreteDetailSection.ConcreteDetailedSection, Optional GraphTitle As String = "")

            Dim CCP As New correlationControl.CorrelationValuePicker

            CCP.GraphControl.GraphPane.Border.IsVisible = False
            CCP.GraphControl.GraphPane.Border.IsVisible = False
            CCP.Width = 650
            CCP.Height = 400
            CCP.GraphTitle = "Axial load vs Moment Interaction Diagram"
            If GraphTitle <> "" Then
                CCP.GraphTitle = GraphTitle
            End If

            CCP.XAxisTitle = "Bending moment M (" + GeneralInfo.UnitM + ")"
            CCP.YAxisTitle = "Axial Load N (" + GeneralInfo.UnitF + ")"


            ' The curve plots Menv on the x axis and NEnv on the y axis, matching the axis titles
            ' set above.
            Dim GCUX As New correlationControl.GraphCurve("P-N", Color.Black, DET.Menv, DET.NEnv)
            CCP.addCurve(GCUX)

            Dim D1img As Image = CCP.GraphControl.GetImage()

            ' The capture is drawn at the origin of a white 600 x 400 bitmap, so any part of the
            ' captured image beyond that size is cut off.
            Dim BM = New Bitmap(600, 400)
            Dim graph As Graphics = Graphics.FromImage(BM)
            graph.Clear(Color.White)
            graph.DrawImage(D1img, 0, 0)
            ' The Graphics object and the captured image are released before the bitmap goes to
            ' the report. BM stays undisposed because the report keeps it, and the picker is
            ' disposed only after its image is captured.
            graph.Dispose()
            D1img.Dispose()
            REP1.addImage(0, BM)
            CCP.Dispose()

        End Sub

    End Class
End Module
