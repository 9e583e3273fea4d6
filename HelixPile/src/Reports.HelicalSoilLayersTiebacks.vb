' Builds two DevExpress report sections: the soil-layer property tables for helical piles and the
' tieback table. Each function first collects the indices of the soils or tiebacks that the design
' sections use. It then fills a string grid indexed as (column, row), where rows 0 and 1 hold the
' header names and units and rows from 2 onward hold one item each, and passes the grid to an
' XtraReportBuilder. The soil section adds a user-defined bearing table and a lateral-analysis
' table only when the design-section checks call for them, and it colours cells after each table
' is built. Both functions return Nothing when anything throws, so callers must handle a missing
' section.
Imports DevExpress.XtraReports.UI

Partial Module Reports

    Public Partial Class SubReport

        ''' <summary>
        ''' Produces the soil section from the soils referenced by any design section, not from
        ''' every soil in the project. It reads DesignSections(0) for the bearing and lateral
        ''' checks, so an empty DesignSections throws and the function returns Nothing.
        ''' </summary>
        Public Shared Function soilLayersForHelicals() As XtraReport
            ' Filled by UsedSoilsInAllDesignSections and read as indices into Project3D.Soils;
            ' each entry maps one grid row to a soil.
            Dim UsedSoils() As Integer
            Try
                Dim XR As New XtraReportBuilder
                Dim i As Integer
                ' This starting value is replaced once the used soils are known, so every table is
                ' sized only to the referenced soils.
                Dim nSoils As Integer = Project3D.Soils.Count - 1

                XR.addSpace(4)
                XR.addLines(0, ReportContent.getBlock("SoilLayers", "text"), SECTION_TEXT_FONT)

                '-----------------------------------------
                ' GET ALL SOILS THAT ARE USED IN REPORT
                '-----------------------------------------
                MODsoils.UsedSoilsInAllDesignSections(DesignSections, Project3D.Borings, UsedSoils)
                Dim soilSection = DesignSections(0)
                ' The first section is asked on behalf of all DesignSections; the result decides
                ' later whether the lateral pile table is emitted.
                Dim LateralFlag = soilSection.LateralAnalysisToBePerformed(DesignSections)
                ' nSoils is an upper bound, not a count. With three used soils it is 2, and each
                ' grid needs nSoils + 3 rows: indices 0..4, that is two header rows plus rows 2..4
                ' for data.
                nSoils = UsedSoils.GetUpperBound(0)

                '---------------------------------
                ' 1. Soil type property data
                '---------------------------------
                Dim soilID As Integer

                ' Eleven widths, one for each grid column 0..10, so the first array dimension
                ' below must stay at 10.
                Dim colW() As Integer = {65, 65, 65, 65, 65, 65, 65, 65, 65, 50, 50}
                ' Eleven columns by nSoils + 3 rows; data for the soil at UsedSoils(i) goes in row
                ' i + 2.
                Dim tableModelText(10, nSoils + 2) As String


                ' HEADER 
                tableModelText(0, 0) = "Name"
                ' GREEK_GAMMA and GREEK_PHI are module constants concatenated into the header
                ' text; the unit row below pairs with these by column.
                tableModelText(1, 0) = GREEK_GAMMA & "tot"
                tableModelText(2, 0) = GREEK_GAMMA & "moist"
                tableModelText(3, 0) = GREEK_PHI
                tableModelText(4, 0) = "c'"
                tableModelText(5, 0) = "Su"
                tableModelText(6, 0) = "qBond"
                ' FOR EACH LAYER 
                tableModelText(0, 1) = " "
                ' Unit labels come from GeneralInfo, so the table headings follow the project's
                ' unit settings rather than fixed text.
                tableModelText(1, 1) = "(" & GeneralInfo.UnitDS & ")"
                tableModelText(2, 1) = "(" & GeneralInfo.UnitDS & ")"
                tableModelText(3, 1) = "(deg)"
                tableModelText(4, 1) = "(" & GeneralInfo.UnitC & ")"
                tableModelText(5, 1) = "(" & GeneralInfo.UnitC & ")"
                tableModelText(6, 1) = "(" & GeneralInfo.UnitQ & ")"


                ' Columns 7 to 10 are the elastic model, its modulus, its exponent and a colour
                ' swatch column whose text stays blank.
                tableModelText(7, 0) = "Elastic"
                tableModelText(7, 1) = "model"
                tableModelText(8, 0) = "E"
                tableModelText(8, 1) = "(" & GeneralInfo.UnitS & ")"
                tableModelText(9, 0) = "Exponent"
                tableModelText(9, 1) = "-"
                tableModelText(10, 0) = "Color"
                tableModelText(10, 1) = " "

                '------------------------------------
                ' CONTENT 
                '------------------------------------

                For i = 0 To nSoils
                    ' soilID indexes Project3D.Soils, while i indexes UsedSoils; the two differ
                    ' whenever some soils are unused.
                    soilID = UsedSoils(i)

                    ' name
                    tableModelText(0, i + 2) = Project3D.Soils(soilID).Name
                    ' gt
                    tableModelText(1, i + 2) = Math.Round(Project3D.Soils(soilID).gt, 2).ToString
                    ' gd
                    tableModelText(2, i + 2) = Math.Round(Project3D.Soils(soilID).gd, 2).ToString
                    ' FR
                    tableModelText(3, i + 2) = Math.Round(Project3D.Soils(soilID).FR, 2).ToString
                    ' c coh
                    tableModelText(4, i + 2) = Math.Round(Project3D.Soils(soilID).c, 2).ToString

                    ' Undrained strength is shown only for SoilType 1; every other type gets "N/A"
                    ' in the Su column.
                    If (Project3D.Soils(soilID).SoilType = 1) Then
                        ' s coh
                        tableModelText(5, i + 2) = Math.Round(Project3D.Soils(soilID).Su, 2).ToString
                    Else
                        ' A text placeholder keeps the column filled for soils where Su does not
                        ' apply.
                        tableModelText(5, i + 2) = "N/A"
                    End If

                    ' Bond
                    tableModelText(6, i + 2) = Math.Round(Project3D.Soils(soilID).Bond, 2).ToString
                    ' Color 
                    tableModelText(10, i + 2) = " "

                    ' Elastic Model
                    tableModelText(9, i + 2) = "-"
                    ' The exponent column defaults to "-" and is overwritten only for model 1
                    ' (EXP), rounded to 3 decimals. A Model value outside 0..3 leaves the model
                    ' cell unset, although E is still written below.
                    Select Case Project3D.Soils(soilID).Model
                        Case 0
                            tableModelText(7, i + 2) = "Linear"
                        Case 1
                            tableModelText(7, i + 2) = "EXP"
                            tableModelText(9, i + 2) = Math.Round(Project3D.Soils(soilID).m, 3)
                        Case 2
                            tableModelText(7, i + 2) = "SUB"
                        Case 3
                            tableModelText(7, i + 2) = "SIMC"
                    End Select
                    ' Elastic model E
                    tableModelText(8, i + 2) = Math.Round(Project3D.Soils(soilID).E, 2)

                Next

                '------------------------------------
                ' FINALIZE SOIL PROPERTIES TABLE 
                '------------------------------------
                XR.addSpace(4)
                ' The returned XRTable is kept so cell colours can be set afterwards, since the
                ' grid carries only strings.
                Dim table As XRTable = XR.addTable(0, "Soil type property data", colW, tableModelText, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)

                ' Grid row i maps to table row i + 1 and to soil UsedSoils(i - 2). For example,
                ' the first soil sits in grid row 2, table row 3, and gets
                ' Soils(UsedSoils(0)).Color in column 10.
                For i = 2 To nSoils + 2
                    table.Rows(i + 1).Cells(10).BackColor = Project3D.Soils(UsedSoils(i - 2)).Color
                Next
                ' A blank line separates this table from whatever follows.
                XR.addLine(0, " ", SECTION_TEXT_FONT)

                '-------------------------
                ' ULT BEARING FOR SOIL
                '--------------------------
                If (DesignSections(0).UsesUserDefinedBearing(DesignSections)) Then
                    '----------------------------------------------------------------
                    XR.addLines(0, "Atleast one design section uses user defined values for bearing:", SECTION_TEXT_FONT)
                    '----------------------------------------------------------------

                    Dim colW2() As Integer = {80, 120}
                    Dim tableModelText2(2, nSoils + 2) As String

                    ' HEADER 
                    tableModelText2(0, 0) = "Name"
                    ' Only the name and ultimate bearing are filled; the heading notes at least
                    ' one section uses user values, so every used soil is listed whether or not
                    ' its own section does.
                    tableModelText2(1, 0) = "q.Bearing.ULT"
                    ' FOR EACH LAYER 
                    tableModelText2(0, 1) = " "
                    tableModelText2(1, 1) = "(" & GeneralInfo.UnitS & ")"

                    For i = 0 To nSoils
                        soilID = UsedSoils(i)

                        ' name
                        tableModelText2(0, i + 2) = Project3D.Soils(soilID).Name
                        ' Bearing is rounded to one more decimal than
                        ' Project3D.GeneralInfo.RoundF, which gives one digit more than the Ksub
                        ' values in the lateral table.
                        tableModelText2(1, i + 2) = Math.Round(Project3D.Soils(soilID).qBearingULT, Project3D.GeneralInfo.RoundF + 1)
                    Next
                    ' The same header/units row layout is used as in the property table, so the
                    ' builder treats the first two grid rows as headers here too.
                    XR.addTable(0, "Soil type user defined Ultimate bearing values", colW2, tableModelText2, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)

                End If

                ' Seven widths, one for each lateral table column 0..6.
                Dim colW1() As Integer = {65, 130, 75, 75, 75, 75, 75}

                ' Built only when LateralFlag was set from the design sections; otherwise the soil
                ' section ends after the bearing table.
                If LateralFlag Then
                    '---------------------------------------------------------
                    ' Geomaterial properties Lateral pile analysis data
                    '---------------------------------------------------------
                    Dim tableModelText1(6, nSoils + 2) As String
                    ' HEADER 
                    tableModelText1(0, 0) = "Name"
                    tableModelText1(1, 0) = "Model"
                    tableModelText1(2, 0) = "Ksub"
                    tableModelText1(3, 0) = "e50"
                    tableModelText1(4, 0) = "qU"
                    tableModelText1(5, 0) = "RQD"
                    tableModelText1(6, 0) = "krm"

                    ' FOR EACH LAYER 
                    tableModelText1(0, 1) = " "
                    tableModelText1(1, 1) = "Model"
                    tableModelText1(2, 1) = "(" & GeneralInfo.UnitFSUB & ")"
                    tableModelText1(3, 1) = " "
                    tableModelText1(4, 1) = "(" & GeneralInfo.UnitS & ")"
                    tableModelText1(5, 1) = "(%)"
                    tableModelText1(6, 1) = " "

                    For i = 0 To nSoils

                        soilID = UsedSoils(i)

                        Dim model As String = " "

                        ' name
                        tableModelText1(0, i + 2) = Project3D.Soils(soilID).Name
                        ' Every lateral cell starts as "-", so parameters that the chosen p-y
                        ' model does not use read as a dash, not as empty.
                        tableModelText1(1, i + 2) = "-"
                        tableModelText1(2, i + 2) = "-"
                        tableModelText1(3, i + 2) = "-"
                        tableModelText1(4, i + 2) = "-"
                        tableModelText1(5, i + 2) = "-"
                        tableModelText1(6, i + 2) = "-"

                        model = " "
                        ' PYmodel picks which parameters appear: 0–2 show kReese as Ksub rounded
                        ' to RoundF, 3, 4 and 6 show e50 unrounded, and 5 shows rock qU (3
                        ' decimals), RQD and Krm. Case order does not matter because the values
                        ' are distinct, and an unlisted value leaves the model name as a blank.
                        Select Case Project3D.Soils(soilID).PYmodel
                            Case 0
                                model = "Sand API"
                                tableModelText1(2, i + 2) = Math.Round(Project3D.Soils(soilID).kReese, Project3D.GeneralInfo.RoundF)

                            Case 1
                                tableModelText1(2, i + 2) = Math.Round(Project3D.Soils(soilID).kReese, Project3D.GeneralInfo.RoundF)

                                model = "Sand Reese"

                            Case 2
                                tableModelText1(2, i + 2) = Math.Round(Project3D.Soils(soilID).kReese, Project3D.GeneralInfo.RoundF)

                                model = "Silt Reese"

                            Case 6
                                tableModelText1(3, i + 2) = Project3D.Soils(soilID).e50
                                model = "Soft clay"

                            Case 3
                                tableModelText1(3, i + 2) = Project3D.Soils(soilID).e50
                                model = "Stiff clay no free water"
                            Case 4
                                tableModelText1(3, i + 2) = Project3D.Soils(soilID).e50
                                model = "Stiff clay free water"
                            Case 5
                                model = "Soft rock"
                                tableModelText1(4, i + 2) = Math.Round(Project3D.Soils(soilID).RockQu, 3)
                                tableModelText1(5, i + 2) = Project3D.Soils(soilID).RQD
                                tableModelText1(6, i + 2) = Project3D.Soils(soilID).Krm

                        End Select
                        ' The model name is written after the Select so every branch only has to
                        ' set the local string.
                        tableModelText1(1, i + 2) = model
                    Next

                    Dim table1 As XRTable = XR.addTable(0, "Soil type: Lateral pile analysis data", colW1, tableModelText1, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)


                    ' This table has no colour column, so each soil's colour shades its Name cell
                    ' (column 0), using the same i + 1 table-row offset as above.
                    For i = 2 To nSoils + 2
                        table1.Rows(i + 1).Cells(0).BackColor = Project3D.Soils(UsedSoils(i - 2)).Color

                    Next
                    ' A blank line closes the lateral section.
                    XR.addLine(0, " ", SECTION_TEXT_FONT)

                End If

                '=========================================================
                Return XR.getReport
            Catch ex As Exception
                ' Any failure while building drops the whole section; the exception is not
                ' reported.
                Return Nothing

            End Try

        End Function

        ''' <summary>
        ''' Lists each tieback used by any design section with its structural, geotechnical and wire
        ''' settings in a single table.
        ''' </summary>
        Public Shared Function tiebacks() As XtraReport
            Dim XR As New XtraReportBuilder
            ' Despite its name this array holds indices into Project3D.Tiebacks, filled by
            ' UsedTiebacksInAllDesignSections.
            Dim UsedSoils() As Integer
            Try
                '--------------------------
                ' get used tiebacks
                '--------------------------------------------
                Dim nTiebacks As Integer = Project3D.Tiebacks.GetUpperBound(0)
                ' A False result is turned into an exception so control goes straight to the Catch
                ' and the function returns Nothing.
                If Not MOD_Tiebacks.UsedTiebacksInAllDesignSections(DesignSections, UsedSoils) Then Throw New Exception

                ' nTiebacks becomes the upper bound of the used list, replacing the total tieback
                ' bound, so the grid has one data row per used tieback.
                nTiebacks = UsedSoils.GetUpperBound(0)

                '------------------------------------------------------
                ' SECTION TIEBACKS
                '------------------------------------------------------
                With XR.addLine(SECTION_TITLE_LEFT, 600, ReportContent.getBlock("Tieback", "title"), SECTION_TITLE_FONT)
                    ' The bottom border on the title line acts as an underline for the section
                    ' heading.
                    .Borders = DevExpress.XtraPrinting.BorderSide.Bottom
                    .BorderWidth = 2
                End With
                XR.addSpace(4)
                XR.addLines(0, ReportContent.getBlock("Tieback", "text"), SECTION_TEXT_FONT)

                ' These two strings are shown joined by "/" in the WireModel unit cell and chosen
                ' per tieback from its UseWire flag.
                Dim UseWire As String = lstr(263)
                Dim NotUseWire As String = lstr(264)

                ' Sixteen widths, one for each grid column 0..15.
                Dim colW() As Integer = {50, 35, 35, 35, 35, 40, 35, 40, 40, 40, 40, 40, 50, 40, 40, 53}
                ' Sixteen columns by nTiebacks + 3 rows; with two used tiebacks that is rows 0..4.
                Dim tableText(15, nTiebacks + 2) As String
                Dim ID As Integer

                tableText(0, 0) = "Name"
                tableText(1, 0) = "Fy"
                tableText(2, 0) = "Fc'"
                tableText(3, 0) = "Dfix"
                tableText(4, 0) = "Number"
                tableText(5, 0) = "Dinside"
                tableText(6, 0) = "Afree"
                tableText(7, 0) = "Efree"
                tableText(8, 0) = "Pa STR"
                tableText(9, 0) = "Pu STR"
                tableText(10, 0) = "PresGr"
                tableText(11, 0) = "FSgeo"
                tableText(12, 0) = "UserGcap"
                tableText(13, 0) = "Pa GEO"
                tableText(14, 0) = "Pu GEO"
                tableText(15, 0) = "WireModel"

                ' units in heeader [1]
                tableText(0, 1) = ""
                tableText(1, 1) = "(" & GeneralInfo.UnitFy & ")"
                tableText(2, 1) = "(" & GeneralInfo.UnitFy & ")"
                tableText(3, 1) = "(" & GeneralInfo.UnitD & ")"
                tableText(4, 1) = "Strands"
                tableText(5, 1) = "(" & GeneralInfo.UnitD & ")"
                tableText(6, 1) = "(" & GeneralInfo.UnitA & ")"
                tableText(7, 1) = "(" & GeneralInfo.UnitFy & ")"
                tableText(8, 1) = "(" & GeneralInfo.UnitF & ")"
                tableText(9, 1) = "(" & GeneralInfo.UnitF & ")"
                tableText(10, 1) = "(" & GeneralInfo.UnitQ & ")"
                tableText(11, 1) = ""
                tableText(12, 1) = ""
                tableText(13, 1) = "(" & GeneralInfo.UnitF & ")"
                tableText(14, 1) = "(" & GeneralInfo.UnitF & ")"
                tableText(15, 1) = UseWire & "/" & NotUseWire

                '------------------------------------
                ' CONTENT 
                '------------------------------------

                For i As Integer = 0 To nTiebacks
                    ' ID indexes Project3D.Tiebacks; row i + 2 of the grid belongs to it.
                    ID = UsedSoils(i)

                    tableText(0, i + 2) = Project3D.Tiebacks(ID).Name
                    tableText(1, i + 2) = Math.Round(Project3D.Tiebacks(ID).Fy, 2).ToString
                    tableText(2, i + 2) = Math.Round(Project3D.Tiebacks(ID).Fc, 2).ToString
                    tableText(3, i + 2) = Math.Round(Project3D.Tiebacks(ID).Dfix, 3).ToString
                    tableText(4, i + 2) = Project3D.Tiebacks(ID).Nstrands.ToString
                    tableText(5, i + 2) = Math.Round(Project3D.Tiebacks(ID).Dinternal, 3).ToString
                    tableText(6, i + 2) = Math.Round(Project3D.Tiebacks(ID).Afree, 2).ToString
                    tableText(7, i + 2) = Math.Round(Project3D.Tiebacks(ID).Efree, 2).ToString
                    ' Fall and Fmax fill the structural Pa and Pu columns, rounded to one decimal
                    ' like the geotechnical capacities.
                    tableText(8, i + 2) = Math.Round(Project3D.Tiebacks(ID).Fall, 1).ToString
                    tableText(9, i + 2) = Math.Round(Project3D.Tiebacks(ID).Fmax, 1).ToString
                    ' Grout pressure is printed only for pressured tiebacks; others show "N/A".
                    If Project3D.Tiebacks(ID).IsPressured Then
                        tableText(10, i + 2) = Math.Round(Project3D.Tiebacks(ID).Pressure, 2).ToString
                    Else
                        tableText(10, i + 2) = "N/A"
                    End If
                    tableText(11, i + 2) = Math.Round(Project3D.Tiebacks(ID).FSgeo, 1).ToString
                    ' The UserGeoCap flag is printed as Boolean text and also gates the two
                    ' geotechnical capacity columns that follow.
                    tableText(12, i + 2) = Project3D.Tiebacks(ID).UserGeoCap.ToString
                    ' Geotechnical capacities appear only when the user supplied them; otherwise
                    ' both columns read "N/A".
                    If Project3D.Tiebacks(ID).UserGeoCap Then
                        tableText(13, i + 2) = Math.Round(Project3D.Tiebacks(ID).FallGEO, 1).ToString
                        tableText(14, i + 2) = Math.Round(Project3D.Tiebacks(ID).FmaxGEO, 1).ToString
                    Else
                        tableText(13, i + 2) = "N/A"
                        tableText(14, i + 2) = "N/A"
                    End If
                    ' IIf returns Object, and both branches are strings, so the result converts to
                    ' the label chosen by UseWire.
                    tableText(15, i + 2) = IIf(Project3D.Tiebacks(ID).UseWire, UseWire, NotUseWire)

                Next

                ' This overload takes no title, and no cells are recoloured afterwards, so the
                ' table reference is not kept.
                XR.addTable(0, colW, tableText, DevExpress.XtraPrinting.BorderSide.All, TABLE_FONT, 2, True)

                ' The legend text is placed directly under the table.
                XR.addLines(0, ReportContent.getBlock("Tieback", "legend"), SECTION_TEXT_FONT)

                Return XR.getReport
            Catch ex As Exception
                ' As in the soil section, any failure, including the thrown missing-tiebacks case,
                ' yields Nothing instead of a partial report.
                Return Nothing
            End Try

        End Function


    End Class
End Module
