' Builds the printed report sections for helical anchors, for concrete sections and for
' excavation-stage sketches. Each function fills an XtraReportBuilder line by line and returns its
' finished report, or Nothing if any step throws. Helicals nests the report from ConcSectionRep
' when the anchor has an external concrete header. stageSketches temporarily overrides shared
' display flags in ModMain so every stage is drawn with the same fixed settings, then writes the
' saved values back.
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting

Partial Module Reports

    Partial Public Class SubReport


#Region "Global Settings for Subreports"

        '//margins and positions

#End Region

#Region "Np reports"


        ''' <summary>
        ''' Builds the section report for one helical anchor: a property table, a plate table,
        ''' manufacturer torque values, and then the concrete header and fin details where the
        ''' anchor has them.
        ''' </summary>
        Public Shared Function Helicals(ByVal H As Helical_Anchor) As XtraReport

            Dim MyReport As New XtraReportBuilder

            ' Any exception in the body is caught and the function returns Nothing instead of a
            ' report, so callers get either a whole report or none.
            Try

                '//------------------------------------------------------------
                '// Anchor geometry 
                '//------------------------------------------------------------

                Dim ColCount As Integer = 0

                MyReport.addSpace(4)

                lstr(263)


                Dim W() As Integer
                Dim MyText(,) As String

                ' Sixteen widths, one for each entry of the first dimension of MyText (indices 0
                ' to 15); the label entry gets 100 and the others 40.
                W = New Integer() {100, 40, 40, 40, 40, 40, 40, 40, 40, 40, 40, 40, 40, 40, 40, 40}

                lstr(264)

                ' With ColCount = 0 this gives MyText(15, 2): 16 entries by 3 columns, where
                ' column 0 holds labels, column 1 holds units and column 2 holds values.
                ReDim MyText(15, 0 + ColCount + 2)

                MyText(0, 0) = "Section"
                MyText(1, 0) = "Fy"
                MyText(2, 0) = "Fu"
                MyText(3, 0) = "Dp"
                MyText(4, 0) = "tP"
                MyText(5, 0) = "Ap"
                MyText(6, 0) = "I"
                MyText(7, 0) = "Sxx"
                MyText(8, 0) = "Zxx"
                MyText(9, 0) = "J"
                MyText(10, 0) = "rx"
                MyText(11, 0) = "Tel"
                MyText(12, 0) = "Tpl"
                MyText(13, 0) = "Qy"
                MyText(14, 0) = "Qult"
                MyText(15, 0) = "Number"


                MyText(0, 1) = "Name"
                ' Unit strings come from GeneralInfo, so the headers follow the project's unit
                ' system; Fy and Fu share one stress unit.
                MyText(1, 1) = "(" & GeneralInfo.UnitFy & ")"
                MyText(2, 1) = "(" & GeneralInfo.UnitFy & ")"
                MyText(3, 1) = "(" & GeneralInfo.UnitD & ")"
                MyText(4, 1) = "(" & GeneralInfo.UnitD & ")"
                MyText(5, 1) = "(" & GeneralInfo.UnitA & ")"
                MyText(6, 1) = "(" & GeneralInfo.UnitI & ")"
                MyText(7, 1) = "(" & GeneralInfo.UnitSxx & ")"
                MyText(8, 1) = "(" & GeneralInfo.UnitSxx & ")"
                MyText(9, 1) = "(" & GeneralInfo.UnitI & ")"
                MyText(10, 1) = "(" & GeneralInfo.UnitD & ")"
                MyText(11, 1) = "(" & GeneralInfo.UnitM & ")"
                MyText(12, 1) = "(" & GeneralInfo.UnitM & ")"
                MyText(13, 1) = "(" & GeneralInfo.UnitF & ")"
                MyText(14, 1) = "(" & GeneralInfo.UnitF & ")"
                MyText(15, 1) = "Helix"

                ' Runs once with ColCount = 0 and writes column i + 2 = 2, which sits next to the
                ' label and unit columns.
                For i As Integer = 0 To 0 + ColCount

                    MyText(0, i + 2) = H.Name
                    MyText(1, i + 2) = Math.Round(H.Fy, 2).ToString
                    MyText(2, i + 2) = Math.Round(H.Fu, 2).ToString
                    MyText(3, i + 2) = Math.Round(H.Dp, 2).ToString
                    MyText(4, i + 2) = Math.Round(H.Tp, 2).ToString
                    ' When SectionType is 1, the thickness value written on the line above is
                    ' replaced with "N/A".
                    If H.SectionType = 1 Then MyText(4, i + 2) = "N/A"
                    MyText(5, i + 2) = Math.Round(H.A, 2).ToString
                    MyText(6, i + 2) = Math.Round(H.I, 2).ToString
                    MyText(7, i + 2) = Math.Round(H.Sxx, 2).ToString
                    ' Zxx, J, Qy, Qult and Number are rounded to one decimal place; the other
                    ' values use two.
                    MyText(8, i + 2) = Math.Round(H.Zxx, 1).ToString
                    MyText(9, i + 2) = Math.Round(H.J, 1).ToString
                    MyText(10, i + 2) = Math.Round(H.r, 2).ToString
                    MyText(11, i + 2) = Math.Round(H.Ty, 2).ToString
                    MyText(12, i + 2) = Math.Round(H.Tplastic, 2).ToString
                    MyText(13, i + 2) = Math.Round(H.Qshaft, 1).ToString
                    MyText(14, i + 2) = Math.Round(H.QuT, 1).ToString
                    ' When a mechanical connection exists, Qult is the smaller of the two
                    ' capacities, e.g. QuT = 120 and QyMechanical = 95 prints 95.
                    If H.HasMechanicalConnection Then MyText(14, i + 2) = Math.Round(Math.Min(H.QuT, H.QyMechanical), 1).ToString
                    MyText(15, i + 2) = Math.Round(H.Nhelix, 1).ToString


                Next

                MyReport.addTable(0, "Helical anchor section data", W, MyText, BorderSide.All, TABLE_FONT, 2, True)

                Dim nL As Integer

                ' One width for each of the five entries (Plate, Dhel, Shel, Ahel, Qhel) in the
                ' first dimension of the plate table.
                W = New Integer() {60, 60, 60, 60, 60}

                For i As Integer = 0 To 0 + ColCount


                    If H.UseDifferentPlates Then
                        MyReport.addLine(0, "Helical anchor: " & H.Name & ", uses different plate sizes.", SECTION_TEXT_FONT)
                        ' nL becomes the upper bound of MyPlates, so every plate gets a row; with
                        ' three plates nL = 2 and rows 2 to 4 hold plates 1 to 3.
                        nL = H.MyPlates.GetUpperBound(0)
                    Else
                        ' When all plates match, only MyPlates(0) is printed, and the line below
                        ' states how many plates there are.
                        nL = 0
                        MyReport.addLine(0, "Helical anchor: " & H.Name & ", uses " & H.Nhelix & "  same sized plate.", SECTION_TEXT_FONT)
                    End If

                    '//Create Table Contenre
                    '//header
                    ReDim MyText(4, 2 + nL)
                    MyText(0, 0) = "Plate"
                    MyText(1, 0) = "Dhel"
                    MyText(2, 0) = "Shel"
                    MyText(3, 0) = "Ahel"
                    MyText(4, 0) = "Qhel"
                    '//units
                    MyText(0, 1) = "Number"
                    MyText(1, 1) = "(" & GeneralInfo.UnitD & ")"
                    MyText(2, 1) = "(" & GeneralInfo.UnitL & ")"
                    MyText(3, 1) = "(" & GeneralInfo.UnitL & "2)"
                    MyText(4, 1) = "(" & GeneralInfo.UnitF & ")"

                    ' Each plate d goes in row d + 2, after the header and unit rows, and is
                    ' numbered from 1.
                    For d = 0 To 0 + nL

                        MyText(0, d + 2) = d + 1
                        MyText(1, d + 2) = Math.Round(H.MyPlates(d).Dh, 2).ToString
                        MyText(2, d + 2) = Math.Round(H.MyPlates(d).S, 2).ToString
                        ' The effective area is rounded to three decimals, one more than diameter
                        ' and spacing.
                        MyText(3, d + 2) = Math.Round(H.MyPlates(d).AhelixEffective, 3).ToString
                        MyText(4, d + 2) = Math.Round(H.MyPlates(d).Qs, 1).ToString

                    Next
                    ' This table is added without a title, unlike the section data table above.
                    MyReport.addTable(0, W, MyText, BorderSide.All, TABLE_FONT, 2, True)

                    '//////////////////////////////////////////////////////////////////////////////
                    MyReport.addLine(0, " ", SECTION_TEXT_FONT)
                    MyReport.addLine(0, "Manufacturer: " & H.MAN, SECTION_TEXT_FONT)
                    MyReport.addLines(0, "Torque rating method parameters for helical anchor.", SECTION_TEXT_FONT)
                    ' Tel is the same H.Ty value that fills the Tel row of the section table, here
                    ' rounded to three decimals.
                    MyReport.addLines(0, "Torque rating (by Manufacturer) Tel= " & Math.Round(H.Ty, 3) & " " & GeneralInfo.UnitM, SECTION_TEXT_FONT)
                    MyReport.addLines(0, "Torque installation factor kT = " & Math.Round(H.kT, 3) & "/" & GeneralInfo.UnitF, SECTION_TEXT_FONT)


                Next

                If H.HasExternalRC Then
                    MyReport.addLine(0, "Helical section has external concrete pile header", SECTION_TEXT_FONT)
                    ' The concrete header is reported through ConcSectionRep, not extended and
                    ' with no description lines, so any steel sections are listed as text.
                    MyReport.addSubreport(0, ConcSectionRep(H.RC, False, Nothing))
                    If H.DetailedSection IsNot Nothing Then
                        ' The M-N envelope is added only when a detailed section exists for the
                        ' header.
                        Call AddDetaileSectionEnvelopeToReport(MyReport, H.DetailedSection, "Extrernal Helical RC M-N ultimate envelope (without FS)")
                    End If
                End If


                ' The legend text is taken from the "Helical"/"legend" content block.
                MyReport.addLines(0, ReportContent.getBlock("Helical", "legend"), SECTION_TEXT_FONT)

                If (H.HasFins) Then
                    MyReport.addText(0, "Fins start at depth = " & Math.Round(H.MyFin.LSTART, 3) & Project3D.GeneralInfo.UnitL, SECTION_TEXT_FONT)
                    MyReport.addText(0, "Start orientation from x = " & Math.Round(H.MyFin.THETA_DEG, 3) & " deg", SECTION_TEXT_FONT)
                    ' A negative index means no configuration in Project3D.PileFinConfigs matches
                    ' the fin's tag, and a text note is printed in place of the sub-report.
                    Dim j As Integer = PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, H.MyFin.CONFIG_TAG)
                    If (j >= 0) Then
                        Dim config As PileFinConfiguration = Project3D.PileFinConfigs(j)
                        MyReport.addSubreport(0, GenerateFinConfgig(config, Project3D.GeneralInfo))
                    Else
                        MyReport.addText(0, "Fin configuration not found", SECTION_TEXT_FONT)
                    End If


                End If

                ' The builder's finished report is returned only if no exception occurred above.
                Return MyReport.getReport

            Catch ex As Exception

                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Reports one concrete section: a drawing, shape and material text, steel sections, and a
        ''' reinforcement table. MyDES supplies optional description lines and is only read here.
        ''' </summary>
        Public Shared Function ConcSectionRep(ByVal C As ConcreteSection, IsExtended As Boolean, ByRef MyDES As List(Of String)) As XtraReport

            Dim MyReport As New XtraReportBuilder
            Try

                MyReport.addSpace(4)

                lstr(263)
                lstr(264)


                Dim MyText As String

                ' MyDS is a working detailed section built from C, and the drawing and rebar table
                ' below are generated from it.
                Dim MyDS As New ConcreteDetailedSection
                With MyDS
                    MyReport.addLine(0, "Section data: " & C.Name, SECTION_TITLE_FONT)

                    ' Description lines are printed only when the list is not Nothing and not
                    ' empty, and they go right below the title.
                    If MyDES IsNot Nothing AndAlso MyDES.Count > 0 Then
                        For i As Integer = 0 To MyDES.Count - 1
                            MyReport.addLine(0, MyDES(i), SECTION_TEXT_FONT)
                        Next
                    End If

                    ' MyDS is filled from C and the project materials before it is drawn or asked
                    ' for rebar, since both of those read its state.
                    .SetFromConcreteSection(C, 0, True, False, True, 0, C.IsBeam, 1, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)

                    ' The bitmap is 700 wide (D1) by 350 high (D2). SetDrawScale takes the two
                    ' values as height then width and returns the scale SK that Draw uses to fit
                    ' the section.
                    Dim D2 As Integer = 350
                    Dim D1 As Integer = 700
                    Dim bmp0 As New Bitmap(D1, D2)
                    Dim g0 As Graphics = Graphics.FromImage(bmp0)

                    Dim myPI As New ProjectInformation
                    Dim SK As Double = .SetDrawScale(0, 0, D2, D1, myPI)
                    .Draw(g0, False, True, SK, 0, 0, myPI, .GRP, 0, False, True)
                    ' The Graphics object is released once drawing is done and before the bitmap
                    ' is handed to the report.
                    g0.Dispose()
                    MyReport.addImage(0, bmp0)

                    MyText = C.ReturnQuickDescribeShape

                    ' The shape description line is skipped when the text is empty.
                    If MyText <> "" Then MyReport.addLine(0, MyText, SECTION_TEXT_FONT)
                    ' Concrete and rebar strengths are printed for every type except PILE, rounded
                    ' to GeneralInfo.RoundF digits.
                    If Not C.Type = ConcreteSectionType.PILE Then
                        MyText = "Concrete strength f'c= " & Math.Round(C.Fc, Project3D.GeneralInfo.RoundF) & " " & GeneralInfo.UnitFy
                        MyReport.addLine(0, MyText, SECTION_TEXT_FONT)
                        MyText = "Reinforcement strength f'yr= " & Math.Round(C.Fy, Project3D.GeneralInfo.RoundF) & " " & GeneralInfo.UnitFy
                        MyReport.addLine(0, MyText, SECTION_TEXT_FONT)
                    End If
                    '///steel section
                    Dim MyTextL As New List(Of String)
                    If (C.HasSteelBeams) Then

                        MyTextL = C.ReturnExtShapeDescribe()
                        ' When not extended, steel sections are listed as text lines, external
                        ' then internal, and each group has its heading only if it has entries.
                        If Not IsExtended Then
                            If MyTextL.Count > 0 Then
                                MyReport.addLine(0, "External steel sections", SECTION_TEXT_FONT)
                                For i As Integer = 0 To MyTextL.Count - 1
                                    MyReport.addLine(0, MyTextL(i), SECTION_TEXT_FONT)
                                Next
                            End If
                            MyTextL.Clear()
                            MyTextL = C.ReturnIntShapeDescribe()
                            If MyTextL.Count > 0 Then
                                MyReport.addLine(0, "Internal steel sections", SECTION_TEXT_FONT)
                                For i As Integer = 0 To MyTextL.Count - 1
                                    MyReport.addLine(0, MyTextL(i), SECTION_TEXT_FONT)
                                Next
                            End If
                        Else
                            ' When extended, each SteelBMS entry adds its beam to MySteelBM and a
                            ' matching "Internal"/"External" label at the same index, so the two
                            ' lists stay parallel for GenerateSteelBeamTable.
                            Dim MySteelBM As New List(Of SteelBeam)
                            Dim InternalList As New List(Of String)

                            If C.SteelBMS.Count > 0 Then
                                For ii As Integer = 0 To C.SteelBMS.Count - 1
                                    MySteelBM.Add(C.SteelBMS(ii).BM)
                                    If C.SteelBMS(ii).IsInternal Then
                                        InternalList.Add("Internal")
                                    Else
                                        InternalList.Add("External")
                                    End If

                                Next
                                Dim nCof(,) As String, nCofW() As Integer
                                ' GenerateSteelBeamTable fills both the cell array nCof and its
                                ' widths nCofW, which are used straight away for the table.
                                Call GenerateSteelBeamTable(nCof, nCofW, MySteelBM, InternalList, Project3D.GeneralInfo)
                                MyReport.addTable(0, "Steel section data", nCofW, nCof, BorderSide.All, TABLE_FONT, 2, True)

                            End If
                        End If


                    End If
                    '///

                    If .MyRB IsNot Nothing AndAlso .MyRB.Count >= 0 Then
                        Dim f(,) As String, w() As Integer
                        ' The rebar table is built whenever MyRB exists, and GenerateRebarTable
                        ' fills the array f.
                        .GenerateRebarTable(True, f, False)

                        ' There is one width for each entry of the first dimension, all 120; e.g.
                        ' if f's upper bound is 3, there are 4 widths.
                        ReDim w(f.GetUpperBound(0))
                        For i As Integer = 0 To w.Count - 1
                            w(i) = 120
                        Next
                        MyReport.addTable(0, "Section reinforcement", w, f, BorderSide.All, TABLE_FONT, 2, True)

                    End If
                End With

                Return MyReport.getReport

            Catch ex As Exception

                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Builds one page image for each stage of design section dsIndex that is marked
        ''' IncludeInReport, below a title and intro text.
        ''' </summary>
        Public Shared Function stageSketches(ByRef dsIndex As Integer) As XtraReport

            Dim MyReport As New XtraReportBuilder

            Try


                Dim MyDS As DesignSection = DesignSections(dsIndex)
                ' nStg is the last stage index, so a section with no stages adds only the title
                ' and text.
                Dim nStg As Integer = MyDS.Stages.Count - 1
                Dim fname As String = MyProjectFilename
                ' Long project paths keep their first 5 characters, "..", and their last 60
                ' characters; an 80-character name becomes 67 characters.
                If fname.Length > 60 Then fname = MyProjectFilename.Substring(0, 5) & ".." & MyProjectFilename.Substring(fname.Length - 60)

                Dim myLabel = MyReport.addLine(SECTION_TITLE_LEFT, 600, ReportContent.getBlock("StageSketch", "title"), SECTION_TITLE_FONT)
                ' Only the bottom border of the title label is drawn, 2 units wide.
                myLabel.Borders = BorderSide.Bottom
                myLabel.BorderWidth = 2
                MyReport.addSpace(5)
                MyReport.addLines(0, ReportContent.getBlock("StageSketch", "text"), SECTION_TEXT_FONT)


                For K As Integer = 0 To nStg

                    If MyDS.Stages(K).IncludeInReport Then

                        Dim bmp As New Bitmap(622, 745)
                        Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)

                        g.Clear(System.Drawing.Color.White)

                        ' Every shared display flag that is changed below is saved first, so it
                        ' can be written back once this stage has been drawn.
                        Dim _SoilS As Boolean = ModMain.Show_Soil_CF
                        Dim _XYS As Boolean = ModMain.Show_XY
                        Dim _MM As Boolean = ModMain.Show_MinMax
                        Dim _ENV As Boolean = ModMain.Show_Envelopes
                        Dim _AN As Boolean = ModMain.Show_AnalysisSummary
                        Dim _DIMS As Boolean = ModMain.Show_Dimensions
                        Dim _FSTOE As Boolean = ModMain.Show_ToeFS
                        Dim _CAS As Boolean = ModMain.Show_Assumptions
                        Dim _WAT As Boolean = ModMain.Show_WaterElevations
                        Dim _GENV As Boolean = ModMain.Show_GlobalEnvelopes
                        Dim _RCOMB As Boolean = ModMain.Show_Ratio_Combined
                        Dim _RFL As Boolean = ModMain.Show_Ratio_Moment
                        Dim _RFV As Boolean = ModMain.Show_Ratio_Shear
                        Dim _KPAUTO As Boolean = ModMain.Auto_SoilKP
                        Dim _KPAuto_C As Boolean = ModMain.Auto_SoilKP_Caquot
                        Dim _ShowInfoOnSide As Boolean = ModMain.Show_InfoOnSide
                        Dim _ShowInfoOnSideX As Boolean = ModMain.Show_InfoOnSideInPrint
                        Dim _ShowRatioAsD As Boolean = ModMain.Show_WallRatiosAsDiagrams
                        Dim showaxe As Boolean = ModMain.ShowAxes
                        Dim showGrid As Boolean = ModMain.ShowGrid
                        Dim ResCont As Boolean = MOD_Helical.Show_ResultControling
                        Dim ResCyl As Boolean = MOD_Helical.Show_ResultCylinder
                        Dim ResPlate As Boolean = MOD_Helical.Show_ResultPlates
                        Dim ResTen As Boolean = MOD_Helical.Show_ResultTension
                        ' These fixed settings make each sketch show dimensions and min/max
                        ' values, without axes, grid, envelopes, ratios or side information.
                        ModMain.Show_XY = False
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

                        ' The stage is drawn while the overridden flags are in effect;
                        ' ModMain.Show_InfoOnSide, passed here, has just been set to False.
                        UpdateExcavationStages(MyDS, g, 560, 775, MyDS.Stages(K), MyDS.MyInfo, MyDS.GlobalXY, K, ModMain.XoGen - 30, ModMain.ZoGen - 50, ModMain.Show_InfoOnSide, False, True, DrawMyResults, dsIndex, False, False, 0, 0)
                        g.Dispose()

                        ' Restoring the flags must come after drawing, because
                        ' UpdateExcavationStages reads them while it draws.
                        ModMain.Show_XY = _XYS
                        ModMain.Show_MinMax = _MM
                        ModMain.Show_Envelopes = _ENV
                        ModMain.Show_AnalysisSummary = _AN
                        ModMain.Show_Dimensions = _DIMS
                        ModMain.Show_ToeFS = _FSTOE
                        ModMain.Show_Assumptions = _CAS
                        ModMain.Show_WaterElevations = _WAT
                        ModMain.Show_GlobalEnvelopes = _GENV
                        ModMain.Show_Ratio_Combined = _RCOMB
                        ModMain.Show_Ratio_Moment = _RFL
                        ModMain.Show_Ratio_Shear = _RFV
                        ModMain.Auto_SoilKP = _KPAUTO
                        ModMain.Auto_SoilKP_Caquot = _KPAuto_C
                        ModMain.Show_InfoOnSide = _ShowInfoOnSide
                        ModMain.Show_InfoOnSideInPrint = _ShowInfoOnSideX
                        ModMain.Show_WallRatiosAsDiagrams = _ShowRatioAsD
                        ModMain.ShowAxes = showaxe
                        ModMain.ShowGrid = showGrid


                        ' With useInfoRectInSketches, the sketch is stamped with an info box
                        ' holding the section and stage, engineer, company, owner, version,
                        ' shortened file name, today's date and logo.
                        If (useInfoRectInSketches) Then
                            MyReport.addImage(0, Utils.insertInfoRectangle(bmp, "DS: " & dsIndex & ", " & DesignSections(dsIndex).Stages(K).Name, Project3D.GeneralInfo.Engineer, Project3D.GeneralInfo.Company, Utils.infoRectOwner(), Utils.infoRectVersion(), fname, Date.Now.ToShortDateString(), ReportContent.getImage("StageSketch", "logo")))
                        Else
                            MyReport.addImage(0, bmp)
                        End If
                        ' SECTION_TITLE_LEFT is used here as the space height between consecutive
                        ' sketches.
                        MyReport.addSpace(SECTION_TITLE_LEFT)

                        ' The helical result flags captured before drawing are written back after
                        ' the image has been added.
                        MOD_Helical.Show_ResultControling = ResCont
                        MOD_Helical.Show_ResultCylinder = ResCyl
                        MOD_Helical.Show_ResultPlates = ResPlate
                        MOD_Helical.Show_ResultTension = ResTen

                    End If
                Next
                Return MyReport.getReport

            Catch ex As Exception
                ' An exception at any stage drops the whole sketch report, including stages
                ' already added.
                Return Nothing
            End Try

        End Function




#End Region

    End Class

End Module
