' Draws geotechnical lab results with GDI+: grain-size curves with soil-fraction bands and
' per-test fraction rows, the plasticity chart, void ratio against log stress, triaxial curves or
' Mohr circles with strength envelopes, and sample summary tables. Chart routines fill a
' GraphSetting, draw the axes first, then draw series onto the same settings, often after
' switching the auto-scale flags off. Tables pass column widths plus type/subtype codes to
' DrawGeobaseTable, which asks BoreholeLogView for each cell's text. A parallel set of instance
' methods builds the same triaxial curves and envelopes as curves on a CorrelationValuePicker
' instead of drawing on a Graphics.
Option Explicit On
Imports System.Drawing
Imports System.Math
Imports ZedGraph.WinForms
Imports ZedGraph

Imports HelixPile.GeotechTable
Imports HelixPile.MOD_Triaxial
Imports HelixPile.MODgraphs
Imports HelixPile.MODprojectInfo
Imports HelixPile.ModMain
Imports HelixPile.MOD_GeotechTest
Imports HelixPile.MOD_Math
Imports HelixPile.MOD_GeoTestProject
Imports HelixPile.MOD_SieveTests
Imports HelixPile.MOD_ConsolidationTests
Imports HelixPile.MOD_Plotting
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_BoreholeLog
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MODverySimpleGrid
Imports System.Drawing.Drawing2D

Module MOD_DrawGeotests
    ''' <summary>
    ''' Mixes Shared drawing routines with instance methods (DrawStrenthPoints,
    ''' DrawLN_FIT_Parameters, Draw_LN_Envelope and the correlation-picker builders), so the latter
    ''' need an object of this class to be called; the class holds no fields, only the axis selector
    ''' constants below.
    ''' </summary>
    Public Class DrawGeobaseGraphics
        ''' <summary>
        ''' Axis selector codes used by the Select Case blocks in DrawTriaxialTestGraph,
        ''' DrawStrenthPoints and GenerateCorrControlTriaxialGraph. The pair s1e (1) on x with q (9)
        ''' on y switches those routines to the Mohr circle view, and p (7) with q (9) adds a fitted
        ''' envelope on the picker.
        ''' </summary>
        Public Const TRIAXIAL_e1 = 0    'axial strain
        Public Const TRIAXIAL_s1e = 1   'effectinve vertical stress
        Public Const TRIAXIAL_s1t = 2   'total vertical stress
        Public Const TRIAXIAL_s3e = 3   'effectinve  horizontal stress
        Public Const TRIAXIAL_s3t = 4   'total horizontal stress 
        Public Const TRIAXIAL_u = 5
        Public Const TRIAXIAL_uExcess = 6
        Public Const TRIAXIAL_p = 7
        Public Const TRIAXIAL_pt = 8
        Public Const TRIAXIAL_q = 9
        Public Const TRIAXIAL_OBLIQUITY = 10
        Public Const TRIAXIAL_TestTimeMin = 11




        ''' <summary>
        ''' Draws one grain-size curve per entry of sl, then stacks labelled band rows under the
        ''' plot and one row of fraction percentages per test in gt. sl and gt are read in parallel
        ''' by index, so when gt is given it needs at least as many items as sl. The band rows start
        ''' at y = MyHeight and move down 20 pixels per row.
        ''' </summary>
        Public Shared Sub DrawSieveTest(ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef sl As List(Of SieveTestRawData), ByRef gt As List(Of GeotechTest))

            Dim G1 As New GraphSetting
            With G1
                .Xmin = 0.001
                .Xmax = 100.0
                .Ymax = 100
                .Ymin = 0
                .XaxisPen = New Pen(Color.Black)
                .YaxisPen = New Pen(Color.Black)
                .XaxisPen.Width = 1.0#
                .YaxisPen.Width = 1.0#
                .UseAutoScale = True
                .UseAutoScaleX = True
                .UseAutoScaleY = True
                .ScaleX = 1.0#
                .ScaleY = 1.0#

                ' The log x axis spans 0.001 to 100 mm, five decades.
                .LogScaleX = True

                .UseMajorTickX = True
                .UseMinorTickX = True
                .TickSizeX = 10

                .UseMajorTickY = True
                .UseMinorTickY = True
                .TickSizeY = 10


                .UseMajorGridX = False
                .UseMinorGridX = False
                .MajorGridX = 1.0#
                .MinorGridX = 0.25

                .UseMajorGridY = False
                .UseMinorGridY = False
                .MajorGridY = 10.0#
                .MinorGridY = 2.5#

                .ReverseX = False
                .ReverseY = True

                .MajorGridPenX = New Pen(Color.DarkGray)
                .MinorGridPenX = New Pen(Color.Gray)
                .MajorGridPenX.Width = 1.0#
                .MinorGridPenX.Width = 1.0#
                .MajorGridPenY = New Pen(Color.DarkGray)
                .MinorGridPenY = New Pen(Color.Gray)
                .MajorGridPenY.Width = 1.0#
                .MinorGridPenY.Width = 1.0#

                .Xtitle = "GRAIN SIZE (millimeters)"
                .Ytitle = "PERCENT FINER BY WEIGHT (%)"
                .ShowLegend = True
                .LegendLocate = 4
                ' These later assignments replace the False values set earlier in the block, so
                ' both major grids and the minor x grid end up on while the minor y grid stays
                ' off.
                .UseMajorGridX = True
                .UseMajorGridY = True

                .UseMinorGridX = True


                .XAxisLocationBottom = True
                ' This later True replaces the False set above; the band edges below are listed
                ' from Xmax downward to match a grain-size axis running from large sizes to small.
                .ReverseX = True
            End With


            Dim SieveList As New List(Of Sieve)
            ' Each standard US sieve contributes its size in mm and its name as one x-axis label
            ' through MyX.
            Sieve.SetStandardSievesForUS(SieveList)
            Dim MyX As New List(Of XtextVal)

            For j As Integer = 0 To SieveList.Count - 1

                Dim MyXtext As XtextVal
                MyXtext.x = SieveList(j).SizeMM
                MyXtext.val = SieveList(j).Name
                MyX.Add(MyXtext)
            Next

            ' Axes are drawn even when sl is empty; curves, band rows, per-test rows and the top
            ' arrows are only drawn when sl has entries.
            DrawLogGraphAxesGR(g, MyWidth, MyHeight, Xo, Yo, G1, MyFontMedium, MyFontSmall, MyX)
            If sl.Count <> 0 Then
                '------Draw Data series--------------------------

                Dim DS(sl.Count - 1) As DataSeriesSettings
                ' j tracks the position of sd in sl so DS and gt stay aligned with it; an entry
                ' with no data leaves its DS slot unset and draws nothing.
                Dim j As Integer = -1
                For Each sd As SieveTestRawData In sl
                    j += 1
                    If sd.Data.Count > 0 Then
                        ' The slot is reset to defaults first, and the titles, pen and fill
                        ' settings below then override parts of it.
                        DefaultSingleDataSeriesSettings(DS(j), Color.Black)
                        If Not gt Is Nothing Then
                            ' The title comes from gt(j), the test at the same index as this raw
                            ' data set.
                            DS(j).Title = "Test " & gt(j).name
                            DS(j).ShortTitle = "Test " & gt(j).name

                        Else
                            DS(j).Title = "Test " & j + 1
                            DS(j).ShortTitle = "Test " & j + 1
                        End If


                        ' Marker style follows the series index, so test 0 gets style 0, test 1
                        ' style 1, and so on.
                        DS(j).MarkStyle = j
                        DS(j).ForeColor = Color.Black
                        DS(j).MyPen.Color = Color.Black
                        DS(j).MyFillBrush = New SolidBrush(Color.Yellow)
                        DS(j).FillSeries = False
                        DS(j).ShowArrows = False
                        DS(j).ArrowsPointOut = False

                        Dim MysieveSize() As Double
                        Dim MysievePercentPassing() As Double
                        MysievePercentPassing = sd.ReturnSievePercentPassing()
                        MysieveSize = sd.ReturnSieveSize()
                        ' Both arrays must exist; nmax is the last index, so a test with six
                        ' sieves passes nmax = 5.
                        If Not MysieveSize Is Nothing And Not MysievePercentPassing Is Nothing Then
                            Dim nmax As Integer = MysieveSize.GetUpperBound(0)
                            DrawDataSeries(g, Xo, Yo, DS(j), G1, MysieveSize, MysievePercentPassing, nmax, MyFontSmall)
                        End If

                    End If
                Next

                ' SS holds band edges in mm from large to small and STR the label for the band
                ' between SS(j) and SS(j + 1); eight edges fit the widest row of seven bands.
                Dim SS(7) As Double
                Dim STR(7) As String
                SS(0) = G1.Xmax
                ' First band row: gravel above 4.75 mm, sand from 4.75 to 0.075 mm, fines from
                ' 0.075 to 0.001 mm.
                SS(1) = 4.75
                SS(2) = 0.075
                SS(3) = 0.001
                STR(0) = "GRAVEL"
                STR(1) = "SAND"
                STR(2) = "FINES"

                ' Band rows start at MyHeight, below the plot, each 20 pixels tall.
                Dim yloc As Integer = MyHeight
                'Draw rectangle boxes for verticla sieve descriptions
                For j = 0 To 2
                    ' The box edges are given in grain-size units, so box widths follow the log x
                    ' scale of G1 rather than fixed pixel widths.
                    DrawRectBoxOnGraphScale(g, STR(j), MyFontMedium, Brushes.Black, Pens.Black, G1, Xo, yloc, SS(j), SS(j + 1), 20)
                Next j

                ' Second band row, 20 pixels lower, splits gravel at 19.1 mm, sand at 2.0 and 0.42
                ' mm, and fines into silt and clay at 0.0075 mm.
                yloc = yloc + 20
                SS(0) = G1.Xmax
                SS(1) = 19.1
                SS(2) = 4.76
                SS(3) = 2.0
                SS(4) = 0.42
                SS(5) = 0.075
                SS(6) = 0.0075
                SS(7) = 0.001
                STR(0) = "Coarse"
                STR(1) = "Fine"
                STR(2) = "Coarse"
                STR(3) = "Medium"
                STR(4) = "Fine"
                STR(5) = "Silt"
                STR(6) = "Clay"

                'Draw rectangle boxes for horizontal sieve descriptions

                For j = 0 To 6
                    DrawRectBoxOnGraphScale(g, STR(j), MyFontMedium, Brushes.Black, Pens.Black, G1, Xo, yloc, SS(j), SS(j + 1), 20)
                Next j


                ' Each test gets its own row below the bands, with a 50-pixel name box placed just
                ' left of Xo at x0.
                Dim ntest As Integer = -1
                Dim x0 As Integer = Xo - 50
                ' If(gt, ...) turns a missing gt into an empty list, so no test rows are drawn
                ' instead of failing.
                For Each test As GeotechTest In If(gt, New List(Of GeotechTest))
                    yloc = yloc + 20
                    ntest = ntest + 1
                    DrawRectTextBox(g, test.name, MyFontMedium, Brushes.Black, Pens.Black, G1, x0, yloc, 50, 20)

                    Dim SiltVal As Double = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.Silt)
                    Dim ClayVal As Double = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.Clay)

                    ' A negative value marks a fraction that was not recorded. When neither silt
                    ' nor clay exists the row uses six boxes, with one Fines box spanning 0.075 to
                    ' 0.001 mm; otherwise seven boxes split silt and clay at 0.0075 mm, lining up
                    ' with the second band row.
                    If SiltVal < 0 And ClayVal < 0 Then
                        SS(0) = G1.Xmax
                        SS(1) = 19.1
                        SS(2) = 4.76
                        SS(3) = 2.0
                        SS(4) = 0.42
                        SS(5) = 0.075
                        SS(6) = 0.001
                        Dim V(5) As Double
                        V(0) = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.CoarseGravel)
                        V(1) = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.FineGravel)
                        V(2) = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.CoarseSand)
                        V(3) = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.MediumSand)
                        V(4) = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.FineSand)
                        V(5) = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.Fines)
                        For j = 0 To 5
                            STR(j) = " "
                            ' A missing (negative) fraction leaves a blank box; others show one
                            ' decimal, so 23.456 prints as 23.5.
                            If V(j) >= 0.0 Then STR(j) = Round(V(j), 1)
                            DrawRectBoxOnGraphScale(g, STR(j), MyFontMedium, Brushes.Black, Pens.Black, G1, Xo, yloc, SS(j), SS(j + 1), 20)
                        Next

                    Else
                        SS(0) = G1.Xmax
                        SS(1) = 19.1
                        SS(2) = 4.76
                        SS(3) = 2.0
                        SS(4) = 0.42
                        SS(5) = 0.075
                        SS(6) = 0.0075
                        SS(7) = 0.001
                        Dim V(6) As Double
                        V(0) = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.CoarseGravel)
                        V(1) = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.FineGravel)
                        V(2) = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.CoarseSand)
                        V(3) = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.MediumSand)
                        V(4) = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.FineSand)
                        V(5) = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.Silt)
                        V(6) = test.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.Clay)

                        For j = 0 To 6
                            STR(j) = " "
                            If V(j) >= 0.0 Then STR(j) = Round(V(j), 1)
                            DrawRectBoxOnGraphScale(g, STR(j), MyFontMedium, Brushes.Black, Pens.Black, G1, Xo, yloc, SS(j), SS(j + 1), 20)
                        Next
                    End If
                Next

                'Draw arrows at the top
                SS(0) = G1.Xmax
                ' Header labels over the plot group the sieve sizes: sizes in inches above 4.75
                ' mm, sieve numbers down to 0.075 mm, and the hydrometer range below that.
                SS(1) = 4.75
                SS(2) = 0.075
                SS(3) = 0.001
                STR(0) = "US Sieves (in)"
                STR(1) = "US Sieve Numbers"
                STR(2) = "Hydrometer"

                ' yloc is reused for the arrow row, placed 40 pixels above the plot's top edge at
                ' Yo.
                yloc = Yo - 40
                For j = 0 To 2
                    DrawXaxisArrowsOnGraphScale(g, STR(j), MyFontMedium, Brushes.Black, Pens.Black, G1, Xo, yloc, SS(j), SS(j + 1), 20)
                Next j


            End If

        End Sub
        ''' <summary>
        ''' Draws the plasticity chart, PI against LL, with the classification lines, zone labels
        ''' and one red marker per test whose rounded PI and LL are both positive. gt must not be
        ''' Nothing, since it is iterated directly.
        ''' </summary>
        Public Shared Sub DrawAtterbergLimitsPlasticityVsLL(ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef gt As List(Of GeotechTest))

            Dim G1 As New GraphSetting
            With G1
                .Xmin = 0
                .Xmax = 110
                .Ymax = 60
                .Ymin = 0
                .XaxisPen = New Pen(Color.Black)
                .YaxisPen = New Pen(Color.Black)
                .XaxisPen.Width = 1.0#
                .YaxisPen.Width = 1.0#
                .UseAutoScale = True
                .UseAutoScaleX = True
                .UseAutoScaleY = True
                .ScaleX = 1.0#
                .ScaleY = 1.0#

                .UseMajorTickX = False
                .UseMinorTickX = False
                .TickSizeX = 10

                .UseMajorTickY = True
                .UseMinorTickY = True
                .TickSizeY = 10


                .UseMajorGridX = False
                .UseMinorGridX = False
                .MajorGridX = 10
                .MinorGridX = 2

                .UseMajorGridY = False
                .UseMinorGridY = False
                .MajorGridY = 10.0#
                .MinorGridY = 2.0#

                .ReverseX = False
                .ReverseY = True

                .MajorGridPenX = New Pen(Color.DarkGray)
                .MinorGridPenX = New Pen(Color.Gray)
                .MajorGridPenX.Width = 1.0#
                .MinorGridPenX.Width = 1.0#
                .MajorGridPenY = New Pen(Color.DarkGray)
                .MinorGridPenY = New Pen(Color.Gray)
                .MajorGridPenY.Width = 1.0#
                .MinorGridPenY.Width = 1.0#

                .Xtitle = "LIQUID LIMIT (LL)"
                .Ytitle = "PLASTICITY INDEX (PI)"
                .ShowLegend = False
                .LegendLocate = 4
                .UseMajorGridX = True
                .UseMajorGridY = True
                .UseMinorGridX = False
                .UseMinorTickX = False

                .XAxisLocationBottom = True
                .UseAutoScale = True
            End With


            ' Index 0 keeps the array default (0, 0), so the polyline runs (0, 0), (4, 4), (25.5,
            ' 4), (102.2, 60).
            Dim Px_i(3) As Double
            Dim Py_i(3) As Double
            ' The leg from (25.5, 4) to (102.2, 60) follows PI = 0.73(LL - 20): 0.73 × 5.5 ≈ 4.0
            ' and 0.73 × 82.2 ≈ 60.0.
            Px_i(1) = 4.0
            Py_i(1) = 4.0
            Px_i(2) = 25.5
            Py_i(2) = 4.0
            Px_i(3) = 102.2
            Py_i(3) = 60.0

            G1.UseAutoScale = True

            ' Axes are drawn with auto-scaling on; the flags are cleared right after, so the lines
            ' and markers below reuse G1's scale as it stands once the axes are drawn.
            DrawGraphAxesGR(g, MyWidth, MyHeight, Xo, Yo, G1, MyFontLarge, MyFontMedium)
            G1.UseAutoScale = False
            G1.UseAutoScaleY = False
            G1.UseAutoScaleX = False

            ' Index 0 of both arrays keeps its default 0, so this first two-point series runs from
            ' (0, 0) to (60, 60).
            Dim Px_i1(1) As Double
            Dim Py_i1(1) As Double
            Px_i1(1) = 60.0
            Py_i1(1) = 60.0
            Dim MyPen As New Pen(Color.Black, 2.0)
            Dim DS As DataSeriesSettings
            'Draw the A-line and U-line
            DefaultSingleDataSeriesSettings(DS, Color.Black)
            DS.MyPen = New Pen(Color.Black, 2.0)
            DS.MarkStyle = 0
            DS.MarkSize = 1
            ' The last index, 3, is passed as the point bound, so all four vertices are joined.
            DrawDataSeriesGR(g, MyWidth, MyHeight, Xo, Yo, DS, G1, Px_i, Py_i, Px_i.GetUpperBound(0), 0, 0, MyFontSmall)

            DrawDataSeriesGR(g, MyWidth, MyHeight, Xo, Yo, DS, G1, Px_i1, Py_i1, Px_i1.GetUpperBound(0), 0, 0, MyFontSmall)
            ' The same two arrays are refilled for each short segment: next (7, 7) to (27.5, 7),
            ' then a vertical line at LL 50 from PI 0 to 50.
            Px_i1(0) = 7.0
            Py_i1(0) = 7.0
            Px_i1(1) = 27.5
            Py_i1(1) = 7.0

            DrawDataSeriesGR(g, MyWidth, MyHeight, Xo, Yo, DS, G1, Px_i1, Py_i1, Px_i1.GetUpperBound(0), 0, 0, MyFontSmall)

            Px_i1(0) = 50.0
            Py_i1(0) = 0.0
            Px_i1(1) = 50.0
            Py_i1(1) = 50.0
            DrawDataSeriesGR(g, MyWidth, MyHeight, Xo, Yo, DS, G1, Px_i1, Py_i1, Px_i1.GetUpperBound(0), 0, 0, MyFontSmall)
            ' The dash style is set on DS.MyPen itself, so it stays in force for every later line
            ' drawn with DS.
            DS.MyPen.DashStyle = DashStyle.Dash
            Dim DX(2), DY(2) As Double
            'first dashed line ==================================================
            DX(0) = 16.0
            ' The dashed polyline runs (16, 0), (16, 7), (74.6667, 60), with DY(0) at its default
            ' 0; the sloped leg reaches PI 60 where 0.9(LL - 8) = 60, at LL 74.6667.
            Py_i1(0) = 0.0
            DX(1) = 16.0
            DY(1) = 7.0
            DX(2) = 74.6667
            DY(2) = 60.0

            DrawDataSeriesGR(g, MyWidth, MyHeight, Xo, Yo, DS, G1, DX, DY, DX.GetUpperBound(0), 0, 0, MyFontSmall)

            '-----------Add data curves---------------------------------------
            Dim D1 As New List(Of Dpoint)
            ' PI and LL are Integer, so values are rounded before plotting, e.g. LL 45.6 becomes
            ' 46; a test is skipped unless both are above zero, which also drops negative values.
            Dim LL, PI As Integer
            For Each GS As MOD_GeotechTest.GeotechTest In gt
                PI = Round(GS.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.PI))
                LL = Round(GS.GetValByType(MOD_GeotechTest.GeotechTest.IndexDictionary.LL))
                If PI > 0 And LL > 0 Then
                    D1.Add(New Dpoint With {.X = LL, .Y = PI})
                End If
            Next

            '---------text graphics-----------------------------
            Dim MyFont As Font = New Font("Arial", 10, FontStyle.Bold)
            ' Zone labels are placed in data coordinates, so they move with the axis scale; the
            ' last numeric argument tilts the A-LINE and U-LINE captions by -32 and -38.
            DrawTextOnGraphCoordinates(g, G1, 70.0, 25.0, Xo, Yo, 0, 0, "OH or MH", 0.0, MyFont)
            DrawTextOnGraphCoordinates(g, G1, 70.0, 45.0, Xo, Yo, 0, 0, "CH or OH", 0.0, MyFont)

            DrawTextOnGraphCoordinates(g, G1, 15.0, 5.0, Xo, Yo, 0, 0, "CL or ML", 0.0, MyFont)
            DrawTextOnGraphCoordinates(g, G1, 30.0, 15.0, Xo, Yo, 0, 0, "CL or OL", 0.0, MyFont)
            DrawTextOnGraphCoordinates(g, G1, 45.0, 5.0, Xo, Yo, 0, 0, "ML or OL", 0.0, MyFont)

            DrawTextOnGraphCoordinates(g, G1, 65.0, 35.0, Xo, Yo, 0, 0, "A-LINE", -32.0, MyFontMedium)
            DrawTextOnGraphCoordinates(g, G1, 35.0, 25.0, Xo, Yo, 0, 0, "U-LINE", -38.0, MyFontMedium)

            If D1.Count > 0 Then
                ' Markers only: lines are turned off and style 4 markers of size 6 with a red fill
                ' are drawn, still using the DS settings built above.
                DS.UseLine = False
                DS.MarkSize = 6
                DS.MarkStyle = 4
                DS.BackColor = Color.Red
                DS.UseBackColor = True
                DrawDataSeriesGR(g, MyWidth, MyHeight, Xo, Yo, DS, G1, D1, 0, 0, MyFontSmall)
            End If

        End Sub
        ''' <summary>
        ''' Sets up the Atterberg/index table: eight columns, widths in pixels optionally scaled,
        ''' and for each column a type and subtype code that DrawGeobaseTable hands to
        ''' ReturnBoringDataAtDepth to fetch the cell text.
        ''' </summary>
        Public Shared Sub DrawTableAtterbergLimits(ByRef g As Graphics, ByRef gt As List(Of GeotechTest), ByRef gb As GeoBaseProject, ByRef BL As List(Of Boring), ByRef Xo As Integer, ByRef Yo As Integer, headerFont As Font, textFont As Font, Optional ByVal ScaleFactor As Double = 1.0)

            Dim nn As Integer = gt.Count - 1

            Dim col(7) As Integer ' columns width
            col(0) = 60
            col(1) = 60
            col(2) = 60
            col(3) = 250
            col(4) = 60
            col(5) = 60
            col(6) = 60
            col(7) = 60
            ' Widths are Integer, so scaled values are rounded: with ScaleFactor 0.75 the 60-pixel
            ' columns become 45 and the 250-pixel description becomes 188 (187.5 rounded to even).
            If ScaleFactor <> 1.0 Then
                For j = 0 To col.GetUpperBound(0)
                    col(j) *= ScaleFactor
                Next
            End If

            ' Header texts line up by index with col, colType and colSubType; DrawGeobaseTable
            ' reads all of them for each index of col.
            Dim sHeader As New List(Of String)
            sHeader.Add("Sample") '0
            sHeader.Add("Boring")
            sHeader.Add("Depth (" & GeneralInfo.UnitL & ")")
            sHeader.Add("Description")

            sHeader.Add("Natural M.C. (%)")
            sHeader.Add("LL (%)")
            sHeader.Add("PI (%)")
            sHeader.Add("Fines (%)")

            ' Codes are paired by position: the description column uses type 3, subtype 3, and the
            ' last four columns use type 4 with subtypes 19, 16, 15 and 21 for the moisture, LL,
            ' PI and fines headers.
            Dim colType As New List(Of Integer)
            Dim colSubType As New List(Of Integer)
            colType.Add(2)
            colSubType.Add(0)
            colType.Add(5)
            colSubType.Add(22)
            colType.Add(0)
            colSubType.Add(4)
            colType.Add(3)
            colSubType.Add(3)   'Descr

            colType.Add(4)
            colSubType.Add(19)

            colType.Add(4)
            colSubType.Add(16)
            colType.Add(4)
            colSubType.Add(15)

            colType.Add(4)
            colSubType.Add(21)  '% Fines

            ' The header row is 40 pixels tall and data rows 20; these heights are not scaled by
            ' ScaleFactor.
            Dim Hheader As Integer = 40
            Dim Hrows As Integer = 20

            DrawGeobaseTable(g, gt, gb, BL, Xo, Yo, headerFont, textFont, col, colType, colSubType, sHeader, Hheader, Hrows)

        End Sub

        ''' <summary>
        ''' Draws a bordered grid at (Xo, Yo): one header row, then one row per test, each cell a
        ''' text box col(j) wide. The column count comes from col; sHeader, colType and ColSubType
        ''' are indexed by the same j and need at least as many entries.
        ''' </summary>
        Public Shared Sub DrawGeobaseTable(ByRef g As Graphics, ByRef gtl As List(Of GeotechTest), ByRef gb As GeoBaseProject, ByRef bl As List(Of Boring), ByRef Xo As Integer, ByRef Yo As Integer, headerFont As Font, textFont As Font, ByRef col() As Integer,
            ByRef colType As List(Of Integer), ByRef ColSubType As List(Of Integer), ByRef sHeader As List(Of String), ByRef Hheader As Integer, ByRef Hrows As Integer)


            Dim centerFormat As New StringFormat()
            centerFormat.Alignment = StringAlignment.Center
            centerFormat.LineAlignment = StringAlignment.Center

            ' Header text is centred horizontally and placed at the bottom of its box, so short
            ' and wrapped headers share a bottom line; data cells are centred both ways.
            Dim BoldStringFormat As New StringFormat()
            BoldStringFormat.Alignment = StringAlignment.Center
            BoldStringFormat.LineAlignment = StringAlignment.Far

            ' x0 advances by each column width across a row and is reset to Xo for the next row,
            ' while y0 moves down by the row height.
            Dim x0 As Double = Xo
            Dim y0 As Integer = Yo
            'Draw the upper header

            For j As Integer = 0 To col.GetUpperBound(0)
                DrawRectTextBox(g, sHeader(j), headerFont, Brushes.Black, Pens.Black, BoldStringFormat, x0, y0, col(j), Hheader)
                x0 += col(j)
            Next

            'Fill in the table

            y0 += Hheader

            For Each gt As GeotechTest In gtl
                x0 = Xo
                For j = 0 To col.GetUpperBound(0)
                    Dim nBi As Integer = -1
                    Dim b As Boring
                    ' Only a positive BoringIndex looks a boring up in bl; otherwise no lookup is
                    ' done and nBi stays -1.
                    If gt.BoringIndex > 0 Then
                        b = bl(gt.BoringIndex)
                        nBi = gt.BoringIndex
                    End If
                    ' The depth window runs from the test depth to 0.01 deeper, so each cell is
                    ' taken at the sample's own depth.
                    Dim STR As String = BoreholeLogView.ReturnBoringDataAtDepth(b, nBi, gt.Position.Depth, gt.Position.Depth + 0.01, colType(j), ColSubType(j), gb, gt)
                    DrawRectTextBox(g, STR, textFont, Brushes.Black, Pens.Black, centerFormat, x0, y0, col(j), Hrows)
                    x0 += col(j)
                Next
                y0 += Hrows
            Next
        End Sub

        ''' <summary>
        ''' Plots void ratio against stress on a log stress axis, one curve per ConsolidationRawData
        ''' in sl, titled from gt by the same index when gt is given. The void ratio range is taken
        ''' from the data; the stress range is fixed by the unit system.
        ''' </summary>
        Public Shared Sub DrawConsolidationTests(ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef sl As List(Of ConsolidationRawData), ByRef gt As List(Of GeotechTest), ByRef MyI As ProjectInformation)

            Dim G1 As New GraphSetting
            With G1
                .XaxisPen = New Pen(Color.Black)
                .YaxisPen = New Pen(Color.Black)
                .XaxisPen.Width = 1.0#
                .YaxisPen.Width = 1.0#
                .UseAutoScale = True
                .UseAutoScaleX = True
                .UseAutoScaleY = True
                .ScaleX = 1.0#
                .ScaleY = 1.0#

                .LogScaleX = True

                .UseMajorTickX = True
                .UseMinorTickX = True
                .TickSizeX = 10

                .UseMajorTickY = True
                .UseMinorTickY = True
                .TickSizeY = 10


                .UseMajorGridX = False
                .UseMinorGridX = False
                .MajorGridX = 1.0#
                .MinorGridX = 0.25

                .UseMajorGridY = False
                .UseMinorGridY = False
                .MajorGridY = 0.1
                .MinorGridY = 0.05

                .ReverseX = False
                .ReverseY = True

                .MajorGridPenX = New Pen(Color.DarkGray)
                .MinorGridPenX = New Pen(Color.Gray)
                .MajorGridPenX.Width = 1.0#
                .MinorGridPenX.Width = 1.0#
                .MajorGridPenY = New Pen(Color.DarkGray)
                .MinorGridPenY = New Pen(Color.Gray)
                .MajorGridPenY.Width = 1.0#
                .MinorGridPenY.Width = 1.0#

                .Xtitle = "STRESS (" & MyI.UnitS & ")"
                .Ytitle = "VOID RATIO"

                .ShowLegend = True
                .LegendLocate = 4
                .UseMajorGridX = True
                .UseMajorGridY = True

                .UseMinorGridX = True

                .XAxisLocationBottom = True
                ' The stress axis spans 0.1 to 10 for UnitSystem 0 or 1 and 0.1 to 1000 for larger
                ' values, two or four decades.
                .Xmin = 0.1
                .Xmax = 10.0

                If MyI.UnitSystem > 1 Then .Xmax = 1000.0
                ' Ymax starts at 0 and Ymin at 2.0 so the loop below can only widen them with Max
                ' and Min; Ymin can fall below 2.0 but never rise above it.
                .Ymax = 0
                .Ymin = 2.0
            End With

            For Each p1 As ConsolidationRawData In sl
                ' A data set may return Nothing for either extreme, in which case it leaves that
                ' bound unchanged.
                Dim ovr As Object = p1.ReturnMaxVoidRatio()
                If ovr IsNot Nothing Then G1.Ymax = Math.Max(G1.Ymax, CDbl(ovr))
                Dim orv As Object = p1.ReturnMinVoidRatio()
                If orv IsNot Nothing Then G1.Ymin = Math.Min(G1.Ymin, CDbl(orv))
            Next

            ' Ymax still 0 means no maximum was reported, so 1.0 is used. Otherwise it is cut to
            ' one decimal and padded by 0.2: a maximum of 0.87 gives Int(8.7) × 0.1 + 0.2 = 1.0.
            If G1.Ymax = 0.0 Then
                G1.Ymax = 1.0
            Else
                Dim ym As Double = G1.Ymax
                G1.Ymax = Int(G1.Ymax / 0.1) * 0.1 + 0.2
                If ym > G1.Ymax Then G1.Ymax += 0.1
            End If
            ' Ymin still 2.0 means no minimum below 2.0 was found, so it is set 0.2 below Ymax,
            ' capped at 2.0 and floored at 0: with Ymax 1.0 that gives 0.8. Otherwise it is cut
            ' down to one decimal, so 0.53 becomes 0.5.
            If G1.Ymin = 2.0 Then
                G1.Ymin = Math.Max(Math.Min(G1.Ymax - 0.2, G1.Ymin), 0)
            Else
                G1.Ymin = Int(G1.Ymin / 0.1) * 0.1
            End If


            ' No custom x labels are passed here, unlike the sieve chart's sieve names.
            DrawLogGraphAxesGR(g, MyWidth, MyHeight, Xo, Yo, G1, MyFontMedium, MyFontSmall, Nothing)
            If sl.Count <> 0 Then
                '------Draw Data series--------------------------

                Dim DS(sl.Count - 1) As DataSeriesSettings
                Dim j As Integer = -1
                For Each cd As ConsolidationRawData In sl
                    j += 1
                    If cd.Data.Count > 0 Then
                        DefaultSingleDataSeriesSettings(DS(j), Color.Black)
                        If Not gt Is Nothing Then
                            DS(j).Title = "Test " & gt(j).name
                            DS(j).ShortTitle = "Test " & gt(j).name

                        Else
                            DS(j).Title = "Test " & j + 1
                            DS(j).ShortTitle = "Test " & j + 1
                        End If


                        ' Marker style follows the series index, as in the sieve chart.
                        DS(j).MarkStyle = j
                        DS(j).ForeColor = Color.Black
                        DS(j).MyPen.Color = Color.Black
                        DS(j).MyFillBrush = New SolidBrush(Color.Yellow)
                        DS(j).FillSeries = False
                        DS(j).ShowArrows = False
                        DS(j).ArrowsPointOut = False

                        ' The sieve-named locals hold stress for x and void ratio for y in this
                        ' chart.
                        Dim MysieveSize() As Double
                        Dim MysievePercentPassing() As Double
                        MysievePercentPassing = cd.ReturnVoidRatioPTS()
                        MysieveSize = cd.ReturnStressPTS()
                        If Not MysieveSize Is Nothing And Not MysievePercentPassing Is Nothing Then
                            Dim nmax As Integer = MysieveSize.GetUpperBound(0)
                            DrawDataSeries(g, Xo, Yo, DS(j), G1, MysieveSize, MysievePercentPassing, nmax, MyFontSmall)
                        End If

                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Builds a default GraphSetting and one DataSeriesSettings per test, gets default axis
        ''' divisions and graph settings from TriaxialTest for the chosen axes and unit system, then
        ''' draws through DrawTriaxialTestGraph with the module fonts MyFontMedium and MyFontSmall
        ''' and zero offsets.
        ''' </summary>
        Public Shared Sub DrawTriaxialTestGraphFull(ByRef gr As System.Drawing.Graphics, ByRef TL As List(Of TriaxialTest), ByRef XaxisType As Integer, ByRef YaxisType As Integer, ByRef MyXo As Integer,
        ByRef MyYo As Integer, ByRef mywidth As Integer, ByRef MyHeight As Integer, ByRef MyFontTitle As System.Drawing.Font, ByRef MyFont As System.Drawing.Font, ByRef Xsp As Integer, ByRef Ysp As Integer, ByRef sl As List(Of TriaxialAverageTestStrength))
            ' At least one series slot is created even when TL is empty, so DS(0) always exists.
            Dim nts As Integer = Max(TL.Count - 1, 0)
            Dim DS(nts) As DataSeriesSettings
            Dim cc As Integer = 1
            For j1 As Integer = 0 To nts
                ' Marker styles cycle 1, 2, 3, 4, 5, 0, 1, ...: cc starts at 1 and wraps to 0 once
                ' it passes 5, so the sixth test (j1 = 5) gets style 0.
                If cc > 5 Then cc = 0
                DefaultSingleDataSeriesSettings(DS(j1), Color.Black)
                DS(j1).MarkStyle = cc
                cc += 1
            Next
            Dim G As New GraphSetting
            G.Xmin = 0
            G.Xmax = 110
            G.Ymax = 60
            G.Ymin = 0
            G.XaxisPen = New Pen(Color.Black)
            G.YaxisPen = New Pen(Color.Black)
            G.XaxisPen.Width = 1.0#
            G.YaxisPen.Width = 1.0#
            G.UseAutoScale = True
            G.UseAutoScaleX = True
            G.UseAutoScaleY = True
            G.ScaleX = 1.0#
            G.ScaleY = 1.0#

            G.UseMajorTickX = False
            G.UseMinorTickX = False
            G.TickSizeX = 10

            G.UseMajorTickY = True
            G.UseMinorTickY = True
            G.TickSizeY = 10


            G.UseMajorGridX = False
            G.UseMinorGridX = False
            G.MajorGridX = 10
            G.MinorGridX = 2

            G.UseMajorGridY = False
            G.UseMinorGridY = False
            G.MajorGridY = 10.0#
            G.MinorGridY = 2.0#

            G.ReverseX = False
            G.ReverseY = True

            G.MajorGridPenX = New Pen(Color.DarkGray)
            G.MinorGridPenX = New Pen(Color.Gray)
            G.MajorGridPenX.Width = 1.0#
            G.MinorGridPenX.Width = 1.0#
            G.MajorGridPenY = New Pen(Color.DarkGray)
            G.MinorGridPenY = New Pen(Color.Gray)
            G.MajorGridPenY.Width = 1.0#
            G.MinorGridPenY.Width = 1.0#

            G.ShowLegend = False
            G.LegendLocate = 4
            G.UseMajorGridX = True
            G.UseMajorGridY = True
            G.UseMinorGridX = False
            G.UseMinorTickX = False


            G.XAxisLocationBottom = True

            G.UseAutoScale = True

            G.UseAutoScale = True
            G.ReverseY = True
            G.UseAutoScaleX = True
            G.UseAutoScaleY = True

            Dim ndx, ndy As Double
            ' ndx and ndy receive default axis divisions for the selected x and y quantities in
            ' the current unit system, and are then passed to SetDefault_TestGraphSettings.
            MOD_Triaxial.TriaxialTest.GetDefaultUnitDivisions(XaxisType, ndx, MOD_3D_Project.GeneralInfo.UnitSystem)
            MOD_Triaxial.TriaxialTest.GetDefaultUnitDivisions(YaxisType, ndy, MOD_3D_Project.GeneralInfo.UnitSystem)


            MOD_Triaxial.TriaxialTest.SetDefault_TestGraphSettings(TL, G, XaxisType, YaxisType, ndx, ndy, True, MOD_3D_Project.GeneralInfo.UnitSystem)

            DrawTriaxialTestGraph(gr, G, TL, XaxisType, YaxisType, MyXo, MyYo, mywidth, MyHeight, MyFontMedium, MyFontSmall, DS, 0, 0, sl)
        End Sub
        ''' <summary>
        ''' Draws triaxial test curves, or Mohr circles with the strength envelopes
        ''' </summary>
        Public Shared Sub DrawTriaxialTestGraph(ByRef target As Graphics, ByRef MyG As GraphSetting, ByRef T As List(Of TriaxialTest), ByRef nXI As Integer, ByRef nYI As Integer,
        ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef mywidth As Integer, ByRef MyHeight As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef DS() As MODgraphs.DataSeriesSettings,
        ByRef Xsp As Integer, ByRef Ysp As Integer, ByRef sl As List(Of TriaxialAverageTestStrength))

            ' Any exception during drawing is swallowed, so a bad test leaves a partly drawn graph
            ' rather than an error.
            Try
                Dim Px_i(), Py_i() As Double
                Dim nn As Integer
                ' Unless x is TRIAXIAL_s1e (1) and y is TRIAXIAL_q (9), each included test is
                ' drawn as a curve of the two chosen quantities; that exact pair switches to the
                ' Mohr circle view.
                If nXI <> 1 Or nYI <> 9 Then
                    DrawGraphAxesGR(target, mywidth, MyHeight, MyXo, MyYo, MyG, MyFontTitle, MyFont)
                    ' Auto-scaling is switched off after the axes so every test curve shares the
                    ' scale they were drawn with.
                    MyG.UseAutoScaleY = False
                    MyG.UseAutoScaleX = False
                    ' nn is 0 at this point, so these are one-element arrays; each included test
                    ' replaces them below.
                    ReDim Px_i(nn)
                    ReDim Py_i(nn)

                    For j = 0 To T.Count - 1
                        If T(j).Include_InGraphs Then
                            ' nn is the last reading index and is passed on as the point bound, so
                            ' each selected array is expected to hold at least Readings.Count
                            ' values.
                            nn = T(j).Readings.Count - 1
                            ReDim Px_i(nn)
                            ReDim Py_i(nn)
                            ' Fill in the data Xaxis
                            Select Case nXI
                                Case DrawGeobaseGraphics.TRIAXIAL_e1
                                    ' The arrays are taken straight from the test; a selector with
                                    ' no matching case keeps the zero-filled array from the ReDim
                                    ' above.
                                    Px_i = T(j).e1
                                Case DrawGeobaseGraphics.TRIAXIAL_s1e
                                    Px_i = T(j).s1e
                                Case DrawGeobaseGraphics.TRIAXIAL_s1t
                                    Px_i = T(j).s1t
                                Case DrawGeobaseGraphics.TRIAXIAL_s3e
                                    Px_i = T(j).s3e
                                Case DrawGeobaseGraphics.TRIAXIAL_s3t
                                    Px_i = T(j).s3t
                                Case DrawGeobaseGraphics.TRIAXIAL_u
                                    Px_i = T(j).u
                                Case DrawGeobaseGraphics.TRIAXIAL_uExcess
                                    Px_i = T(j).uExcess
                                Case DrawGeobaseGraphics.TRIAXIAL_p
                                    Px_i = T(j).p
                                Case DrawGeobaseGraphics.TRIAXIAL_pt
                                    Px_i = T(j).pt
                                Case DrawGeobaseGraphics.TRIAXIAL_q
                                    Px_i = T(j).q
                                Case DrawGeobaseGraphics.TRIAXIAL_OBLIQUITY
                                    Px_i = T(j).OBLIQUITY
                                Case DrawGeobaseGraphics.TRIAXIAL_TestTimeMin
                                    Px_i = T(j).TestTimeMin
                            End Select
                            Select Case nYI
                                Case DrawGeobaseGraphics.TRIAXIAL_e1
                                    Py_i = T(j).e1
                                Case DrawGeobaseGraphics.TRIAXIAL_s1e
                                    Py_i = T(j).s1e
                                Case DrawGeobaseGraphics.TRIAXIAL_s1t
                                    Py_i = T(j).s1t
                                Case DrawGeobaseGraphics.TRIAXIAL_s3e
                                    Py_i = T(j).s3e
                                Case DrawGeobaseGraphics.TRIAXIAL_s3t
                                    Py_i = T(j).s3t
                                Case DrawGeobaseGraphics.TRIAXIAL_u
                                    Py_i = T(j).u
                                Case DrawGeobaseGraphics.TRIAXIAL_uExcess
                                    Py_i = T(j).uExcess
                                Case DrawGeobaseGraphics.TRIAXIAL_p
                                    Py_i = T(j).p
                                Case DrawGeobaseGraphics.TRIAXIAL_pt
                                    Py_i = T(j).pt
                                Case DrawGeobaseGraphics.TRIAXIAL_q
                                    Py_i = T(j).q
                                Case DrawGeobaseGraphics.TRIAXIAL_OBLIQUITY
                                    Py_i = T(j).OBLIQUITY
                                Case DrawGeobaseGraphics.TRIAXIAL_TestTimeMin
                                    Py_i = T(j).TestTimeMin
                            End Select
                            ' DS(j) is indexed by test position, so DS needs an entry for every
                            ' test in T, including excluded ones.
                            DrawDataSeriesGR(target, mywidth, MyHeight, MyXo, MyYo, DS(j), MyG, Px_i, Py_i, nn, Xsp, Ysp, MyFont)

                        End If
                    Next
                    DrawLegend(target, MyXo, MyYo, MyG, DS, mywidth, MyHeight)
                Else
                    'Special Mohr Circles Graph
                    MyG.SameScales = True
                    ' SameScales is set just before these axes are drawn so circles keep equal
                    ' units on both axes.
                    DrawGraphAxesGR(target, mywidth, MyHeight, MyXo, MyYo, MyG, MyFontTitle, MyFont)
                    MyG.UseAutoScale = False
                    MyG.UseAutoScaleX = False
                    MyG.UseAutoScaleY = False
                    For j = 0 To T.Count - 1
                        ' Scales are saved and restored around each circle because DrawMohrCircle
                        ' rewrites MyG.ScaleX and ScaleY when an auto-scale flag is on; a failing
                        ' circle is skipped without stopping the rest.
                        Dim sxx As Double = MyG.ScaleX
                        Dim syy As Double = MyG.ScaleY
                        Try

                            If T(j).Include_InGraphs Then DrawMohrCircle(target, MyG, T(j), MyXo, MyYo, DS(j), mywidth, MyHeight)

                        Catch ex As Exception

                        End Try
                        MyG.ScaleX = sxx
                        MyG.ScaleY = syy
                    Next
                    ' Each averaged strength is drawn as a straight envelope with slope Tan(FR)
                    ' and intercept c, plus its c and friction text; FR = 0.5236 rad (30°) gives
                    ' slope 0.577. Envelope k uses the style of DS(k), so DS needs at least as
                    ' many entries as sl.
                    If sl.Count > 0 Then
                        Dim c As Integer = -1
                        For Each g As TriaxialAverageTestStrength In sl
                            c += 1
                            Try
                                DrawLineWithinGraphLimits(target, mywidth, MyHeight, MyG, Tan(g.FR), g.c, MyXo, MyYo, DS(c))
                                DrawCFparameters(target, MyG, g, MyXo, MyYo, MOD_3D_Project.GeneralInfo)
                            Catch ex As Exception

                            End Try
                        Next
                    End If


                    ' The legend is drawn last, over the circles and envelopes.
                    DrawLegendGR(target, mywidth, MyHeight, MyXo, MyYo, MyG, DS)
                End If


            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Marks the failure point of each included test for the chosen axes, using the single
        ''' values each test holds at failure rather than whole arrays. The total mean stress choice
        ''' is built as pf + uf, and obliquity and test time are read from their arrays at index nF.
        ''' </summary>
        Public Sub DrawStrenthPoints(ByRef target As Graphics, ByRef MyG As GraphSetting, ByRef T As List(Of TriaxialTest), ByRef nXI As Integer, ByRef nYI As Integer, ByRef MyXo As Integer, ByRef MyYo As Integer, ByVal MyD As DataSeriesSettings, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef MyFont As Font)


            ' Any exception is swallowed; tests before the failing one stay marked.
            Try
                ' Px_i and Py_i are scalars kept across tests, so a selector with no matching case
                ' leaves the previous test's value, or 0 for the first.
                Dim Px_i, Py_i As Double

                For j = 0 To T.Count - 1
                    If T(j).Include_InGraphs Then
                        ' Fill in the data Xaxis
                        Select Case nXI
                            Case DrawGeobaseGraphics.TRIAXIAL_e1
                                Px_i = T(j).e1f
                            Case DrawGeobaseGraphics.TRIAXIAL_s1e
                                Px_i = T(j).s1ef
                            Case DrawGeobaseGraphics.TRIAXIAL_s1t
                                Px_i = T(j).s1tf
                            Case DrawGeobaseGraphics.TRIAXIAL_s3e
                                Px_i = T(j).s3ef
                            Case DrawGeobaseGraphics.TRIAXIAL_s3t
                                Px_i = T(j).s3tf
                            Case DrawGeobaseGraphics.TRIAXIAL_u
                                Px_i = T(j).uf
                            Case DrawGeobaseGraphics.TRIAXIAL_uExcess
                                Px_i = T(j).uEf
                            Case DrawGeobaseGraphics.TRIAXIAL_p
                                Px_i = T(j).pf
                            Case DrawGeobaseGraphics.TRIAXIAL_pt
                                Px_i = T(j).pf + T(j).uf
                            Case DrawGeobaseGraphics.TRIAXIAL_q
                                Px_i = T(j).qf
                            Case DrawGeobaseGraphics.TRIAXIAL_OBLIQUITY
                                Px_i = T(j).OBLIQUITY(T(j).nF)
                            Case DrawGeobaseGraphics.TRIAXIAL_TestTimeMin
                                Px_i = T(j).TestTimeMin(T(j).nF)

                        End Select
                        Select Case nYI
                            Case DrawGeobaseGraphics.TRIAXIAL_e1
                                Py_i = T(j).e1f
                            Case DrawGeobaseGraphics.TRIAXIAL_s1e
                                Py_i = T(j).s1ef
                            Case DrawGeobaseGraphics.TRIAXIAL_s1t
                                Py_i = T(j).s1tf
                            Case DrawGeobaseGraphics.TRIAXIAL_s3e
                                Py_i = T(j).s3ef
                            Case DrawGeobaseGraphics.TRIAXIAL_s3t
                                Py_i = T(j).s3tf
                            Case DrawGeobaseGraphics.TRIAXIAL_u
                                Py_i = T(j).uf
                            Case DrawGeobaseGraphics.TRIAXIAL_uExcess
                                Py_i = T(j).uEf
                            Case DrawGeobaseGraphics.TRIAXIAL_p
                                Py_i = T(j).pf
                            Case DrawGeobaseGraphics.TRIAXIAL_pt
                                Py_i = T(j).pf + T(j).uf
                            Case DrawGeobaseGraphics.TRIAXIAL_q
                                Py_i = T(j).qf
                            Case DrawGeobaseGraphics.TRIAXIAL_OBLIQUITY
                                Py_i = T(j).OBLIQUITY(T(j).nF)
                            Case DrawGeobaseGraphics.TRIAXIAL_TestTimeMin
                                Py_i = T(j).TestTimeMin(T(j).nF)

                        End Select
                        DrawMarkAtXYGR(target, MyWidth, MyHeight, MyXo, MyYo, MyD, MyG, Px_i, Py_i, MyFont)

                    End If
                Next
            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Draws the upper half of a Mohr circle centred at pf on the stress axis with radius qf,
        ''' in pixel space derived from MyG. Nothing is drawn unless the point (pf, qf) lies inside
        ''' the graph's x and y limits.
        ''' </summary>
        Public Shared Sub DrawMohrCircle(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef T As TriaxialTest, ByRef Xo As Integer, ByRef Yo As Integer, ByVal MyD1 As DataSeriesSettings, ByRef Width As Integer, ByRef Height As Integer)


            Dim MyPen As New Pen(Color.Black)
            Dim MyBrush As New SolidBrush(Color.Empty)
            Dim Myfont As New Font("Times New Roman", 8, FontStyle.Regular)
            MyBrush.Color = (MyD1.BackColor)

            MyPen.Width = 1
            MyPen.DashStyle = DashStyle.Solid
            MyPen.Color = MyD1.ForeColor
            Dim x, y As Double

            x = T.pf
            y = T.qf
            If x <= MyG.Xmax And x >= MyG.Xmin And y <= MyG.Ymax And y >= MyG.Ymin Then
                Try
                    Dim sx, sy As Double
                    sx = MyG.ScaleX
                    sy = MyG.ScaleY

                    ' With auto-scaling, each axis gets pixels per unit from the space left after
                    ' the origin and a margin: 40 pixels on the right, 50 at the bottom, or for a
                    ' normal y axis a negative scale from the space above Yo.
                    If MyG.UseAutoScaleX Then
                        sx = (Width - Xo - 40) / Abs(MyG.Xmax - MyG.Xmin)
                        MyG.ScaleX = sx
                    End If

                    If MyG.UseAutoScaleY Then
                        If MyG.ReverseY Then
                            sy = (Height - Yo - 50) / Abs(MyG.Ymax - MyG.Ymin)
                        Else
                            sy = (0 - (Yo - 50)) / Abs(MyG.Ymax - MyG.Ymin)
                        End If
                        MyG.ScaleY = sy
                    End If

                    ' Both scales are set to the smaller magnitude, keeping each sign, so one unit
                    ' spans the same pixels on both axes: sx = 5 and sy = -3 become 3 and -3.
                    If MyG.UseAutoScaleX Or MyG.UseAutoScaleY Then
                        Dim s As Double = Min(Abs(sx), Abs(sy))
                        sx = s * sx / Abs(sx)
                        sy = s * sy / Abs(sy)
                        MyG.ScaleX = sx
                        MyG.ScaleY = sy
                    End If

                    Dim xI, yI As Integer
                    Dim Xmin, Ymin As Double
                    ' A reversed axis is measured from its opposite limit in the opposite
                    ' direction; with ReverseY, Ymax maps to the row Yo.
                    If Not MyG.ReverseX Then
                        xI = 1
                        Xmin = MyG.Xmin
                    Else
                        xI = -1
                        Xmin = MyG.Xmax
                    End If
                    If Not MyG.ReverseY Then
                        yI = 1
                        Ymin = MyG.Ymin
                    Else
                        yI = -1
                        Ymin = MyG.Ymax
                    End If


                    ' The local pen is replaced by the series pen, so the arc takes its colour,
                    ' width and dash style; the check at the end then leaves that shared pen
                    ' undisposed.
                    MyPen.Dispose()
                    MyPen = MyD1.MyPen


                    ' xc is the pixel column of the centre pf; yc is the pixel row of qf, used as
                    ' the top of the circle's bounding box.
                    Dim xc As Integer = Xo + (x - Xmin) * xI * sx
                    Dim yc As Integer = Yo + (y - Ymin) * yI * sy
                    ' The radius in pixels is qf times the y scale, which matches the x scale in
                    ' magnitude once the scales are equalised.
                    Dim xr As Integer = Abs(y * sy)
                    Dim yr As Integer = Yo - Ymin * yI * sy
                    Dim xleft, xright, ytop As Integer
                    xleft = xc - xr
                    xright = xc + xr
                    ytop = yr + xr
                    Dim xdim As Integer = 2 * xr
                    Try
                        ' The bounding box starts at (xleft, yc) with side 2 × radius, so its
                        ' centre row is yc + radius; with ReverseY that is Yo + (Ymax - qf) × sy +
                        ' qf × sy = Yo + Ymax × sy, the row of zero. Starting at 180° and sweeping
                        ' 180° clockwise covers the upper half.
                        g.DrawArc(MyPen, xleft, yc, xdim, xdim, 180, 180)
                    Catch ex As Exception

                    End Try

                Catch ex As Exception

                End Try
            End If

            ' Disposes only what this method created; when the series pen was adopted it is kept
            ' for its owner.
            Myfont.Dispose()
            MyBrush.Dispose()
            If Not MyPen Is MyD1.MyPen Then MyPen.Dispose()

        End Sub
        ''' <summary>
        ''' Writes the averaged c and friction angle as two lines of text near the top-left of the
        ''' plot area.
        ''' </summary>
        Public Shared Sub DrawCFparameters(ByRef g As Graphics, MyG As GraphSetting, ByRef SA As TriaxialAverageTestStrength, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As ProjectInformation)

            Dim MyPen As New Pen(Color.Black)
            Dim MyBrush As New SolidBrush(Color.Black)
            Dim Myfont As New Font("Times New Roman", 10, FontStyle.Bold)

            Dim sy As Double = MyG.ScaleY
            Dim Xmin, Ymin As Double
            Dim xi, yi As Double
            If Not MyG.ReverseX Then
                xi = 1
            Else
                xi = -1
            End If
            If Not MyG.ReverseY Then
                yi = 1
                Ymin = MyG.Ymin
            Else
                yi = -1
                Ymin = MyG.Ymax
            End If


            Dim xstr As Integer = Xo + 20
            ' With ReverseY, Ymin is taken as Ymax, so ystr reduces to Yo + 10, just below the top
            ' edge; with a normal y axis it is Yo + (Ymax - Ymin) × sy + 10.
            Dim ystr As Integer = Yo + (MyG.Ymax - Ymin) * yi * sy + 10.0
            Dim L1 As String
            ' c is rounded to the project's RoundF decimals, and FR, held in radians, is shown in
            ' degrees to one decimal: 0.6109 rad prints as 35.
            Dim C As String = Round(SA.c, MyI.RoundF) & " " & MyI.UnitC
            L1 = "c= " & C & vbCrLf
            L1 = L1 & GREEK_PHI & "= " & Round(SA.FR * 180 / PI, 1)
            L1 = L1 & " deg."
            g.DrawString(L1, Myfont, MyBrush, xstr, ystr)
        End Sub
        ''' <summary>
        ''' Writes the logarithmic envelope qf = a × Ln(p + 1) + c at the same place
        ''' DrawCFparameters uses, with a and c rounded to three decimals and c followed by UnitS.
        ''' </summary>
        Public Sub DrawLN_FIT_Parameters(ByRef g As Graphics, MyG As GraphSetting, ByRef SA As TriaxialAverageTestStrength, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As ProjectInformation)

            Dim MyPen As New Pen(Color.Black)
            Dim MyBrush As New SolidBrush(Color.Black)
            Dim Myfont As New Font("Times New Roman", 10, FontStyle.Bold)

            Dim sy As Double = MyG.ScaleY
            Dim Xmin, Ymin As Double
            Dim xi, yi As Double
            If Not MyG.ReverseX Then
                xi = 1
            Else
                xi = -1
            End If
            If Not MyG.ReverseY Then
                yi = 1
                Ymin = MyG.Ymin
            Else
                yi = -1
                Ymin = MyG.Ymax
            End If


            Dim xstr As Integer = Xo + 20
            Dim ystr As Integer = Yo + (MyG.Ymax - Ymin) * yi * sy + 10.0
            Dim L1, C, ps As String
            C = Round(SA.CF_Ln_c, 3) & " " & MyI.UnitS
            ' A positive c is joined with " + "; zero or negative c gets only a space, so a
            ' negative value shows its own minus sign, e.g. "Ln(p + 1) -4.2".
            If SA.CF_Ln_c > 0 Then ps = " + " Else ps = " "
            L1 = "qf= " & Round(SA.CF_Ln_a, 3) & "x Ln(p + 1)" & ps & C & vbCrLf
            g.DrawString(L1, Myfont, MyBrush, xstr, ystr)
        End Sub
        ''' <summary>
        ''' Draws y = a × Log(b + x) + c between two end points clipped to MyG's limits, as about 30
        ''' short straight segments. LN1_X_AT_Y reports success as a Boolean, and its x0 result is
        ''' used as the x where the curve reaches the requested y.
        ''' </summary>
        Public Sub Draw_LN_Envelope(ByRef g As Graphics, ByRef target As Object, ByRef MyG As GraphSetting, ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef Xo As Double, ByRef Yo As Double, ByRef MyD As MODgraphs.DataSeriesSettings)
            ' x0, Xl and Yl are Integer, so crossing points and the start value are rounded to
            ' whole units before use.
            Dim x0 As Integer
            Dim nmaxpt As Double = 30
            Dim Xl, Yl As Integer
            Dim j As Integer = 0
            Dim i As Integer = -1
            Dim Px_i(), Py_i() As Double
            ' Start point: where the curve reaches y = 0, moved right to Xmin if it lies left of
            ' it. If the curve there is below Ymin, the crossing with Ymin is used instead when it
            ' lies within the x range; above Ymax no start point is taken.
            If LN1_X_AT_Y(a, b, c, x0, 0.0) Then
                x0 = Max(x0, MyG.Xmin)
                Yl = a * Log(b + x0) + c
                If Yl <= MyG.Ymax And Yl >= MyG.Ymin Then
                    i += 1
                    ReDim Preserve Px_i(i)
                    ReDim Preserve Py_i(i)
                    Px_i(i) = x0
                ElseIf Yl < MyG.Ymin Then
                    If LN1_X_AT_Y(a, b, c, x0, MyG.Ymin) Then
                        If x0 >= MyG.Xmin And x0 <= MyG.Xmax Then
                            i += 1
                            ReDim Preserve Px_i(i)
                            ReDim Preserve Py_i(i)
                            Px_i(i) = x0
                        End If
                    End If
                End If
                ' End point: one unit beyond Xmax, rounded. If the curve is inside the y range
                ' there, that x is used; otherwise the crossing with Ymax, if within the x range.
                ' With a = 10, b = 1, c = 0, Xmax = 99 and y range 0 to 60: j = 100 and y = 10 ×
                ' Log(101) ≈ 46.15, kept as 46, inside the range.
                j = CInt(1 + MyG.Xmax)
                If j > 0 Then
                    Dim y As Integer = a * Log(b + j) + c
                    If y <= MyG.Ymax And y >= MyG.Ymin Then
                        i += 1
                        ReDim Preserve Px_i(i)
                        ReDim Preserve Py_i(i)
                        Px_i(i) = j
                    Else
                        If LN1_X_AT_Y(a, b, c, x0, MyG.Ymax) Then
                            If x0 <= MyG.Xmax And x0 >= MyG.Xmin Then
                                i += 1
                                ReDim Preserve Px_i(i)
                                ReDim Preserve Py_i(i)
                                Px_i(i) = x0
                            End If

                        End If
                    End If
                End If

                ' The curve is drawn only when exactly two end points were found; with fewer,
                ' nothing appears.
                If i = 1 Then
                    ' Only the start y is needed; later points are computed from the formula for
                    ' each x.
                    Py_i(0) = a * Log(b + Px_i(0)) + c
                    ' Pixel mapping here is direct, Xo + (x - Xmin) × ScaleX and Yo + (y - Ymin) ×
                    ' ScaleY, without the reversed-axis handling used in DrawMohrCircle.
                    Xl = CInt(Xo + (Px_i(0) - MyG.Xmin) * MyG.ScaleX)
                    Yl = CInt(Yo + (Py_i(0) - MyG.Ymin) * MyG.ScaleY)

                    ' The step is one thirtieth of the x span, so from 0 to 100 it is about 3.33;
                    ' each pass draws from the previous pixel point to the next.
                    Dim slope As Double = (Px_i(1) - Px_i(0)) / nmaxpt
                    For x = Px_i(0) To Px_i(1) Step slope
                        Dim X1 As Integer = CInt(Xo + (x - MyG.Xmin) * MyG.ScaleX)
                        Dim Y1 As Integer = CInt(Yo + (a * Log(b + x) + c - MyG.Ymin) * MyG.ScaleY)
                        g.DrawLine(MyD.MyPen, Xl, Yl, X1, Y1)
                        Xl = X1
                        Yl = Y1
                    Next

                End If

            End If


        End Sub
        ''' <summary>
        ''' Fills a CorrelationValuePicker with the views DrawTriaxialTestGraph draws: one curve per
        ''' included test for the chosen axes, or Mohr semicircles for the s1e/q pair. It then adds
        ''' a red strength envelope for the Mohr view and for the p/q view.
        ''' </summary>
        Public Sub GenerateCorrControlTriaxialGraph(ByRef gr As correlationControl.CorrelationValuePicker, ByRef T As List(Of TriaxialTest), ByRef nXI As Integer, ByRef nYI As Integer, ByRef DS() As MODgraphs.DataSeriesSettings,
                                            ByRef AverageStrength As TriaxialAverageTestStrength, ByRef EstimateSettings As TriaxialStrengthEstimateSettings)

            ' Cleared outside the Try, so the picker is emptied even when building the new curves
            ' fails.
            gr.clearCurves()
            Try
                Dim gc As correlationControl.GraphCurve = Nothing
                Dim Strx, Stry, Unitx, unitY As String
                Dim Px_i(), Py_i() As Double
                Dim nn As Integer
                ' Axis and graph titles are only set in the curve view; in the Mohr view the
                ' picker keeps the titles it already had.
                If nXI <> 1 Or nYI <> 9 Then
                    ReDim Px_i(nn)
                    ReDim Py_i(nn)
                    ' Fill in Strx String .. Xaxis
                    Select Case nXI
                        Case DrawGeobaseGraphics.TRIAXIAL_e1
                            Strx = "Strain " & GREEK_Epsilon & "1"
                            Unitx = " (%)"
                        Case DrawGeobaseGraphics.TRIAXIAL_s1e
                            Strx = GREEK_Sigma & "'.1"
                            Unitx = "(" & GeneralInfo.UnitS & ")"

                        Case DrawGeobaseGraphics.TRIAXIAL_s1t
                            Strx = GREEK_Sigma & ".t1"
                            Unitx = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_s3e
                            Strx = GREEK_Sigma & "'.3"
                            Unitx = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_s3t
                            Strx = GREEK_Sigma & ".t3"
                            Unitx = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_u
                            Strx = "u"
                            Unitx = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_uExcess
                            Strx = "u.Excess"
                            Unitx = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_p
                            Strx = "p"
                            Unitx = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_pt
                            Strx = "p.T"
                            Unitx = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_q
                            Strx = "q"
                            Unitx = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_OBLIQUITY
                            ' Obliquity and test time set no unit; the unset unit string adds
                            ' nothing, so the title is just "Obliquity" or "Test time (min)".
                            Strx = "Obliquity"
                        Case DrawGeobaseGraphics.TRIAXIAL_TestTimeMin
                            Strx = "Test time (min)"
                    End Select
                    ' Fill in Strx String ...Yaxis
                    Select Case nYI
                        Case DrawGeobaseGraphics.TRIAXIAL_e1
                            Stry = GREEK_Epsilon & "1"
                            unitY = " (%)"
                        Case DrawGeobaseGraphics.TRIAXIAL_s1e
                            Stry = GREEK_Sigma & "'.1"
                            unitY = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_s1t
                            Stry = GREEK_Sigma & ".t1"
                            unitY = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_s3e
                            Stry = GREEK_Sigma & "'.3"
                            unitY = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_s3t
                            Stry = GREEK_Sigma & ".t3"
                            unitY = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_u
                            Stry = "u"
                            unitY = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_uExcess
                            Stry = "u.Excess"
                            unitY = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_p
                            Stry = "p"
                            unitY = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_pt
                            Stry = "p.T"
                            unitY = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_q
                            Stry = "q"
                            unitY = "(" & GeneralInfo.UnitS & ")"
                        Case DrawGeobaseGraphics.TRIAXIAL_OBLIQUITY
                            Stry = "Obliquity"
                        Case DrawGeobaseGraphics.TRIAXIAL_TestTimeMin
                            Stry = "Test time (min)"
                    End Select
                    ' With x = TRIAXIAL_e1 and y = TRIAXIAL_q the titles are "Strain ε1 (%)", "q("
                    ' & UnitS & ")" and "q vs. Strain ε1".
                    gr.XAxisTitle = Strx & Unitx
                    gr.YAxisTitle = Stry & unitY
                    gr.GraphTitle = Stry & " vs. " & Strx
                    For j = 0 To T.Count - 1
                        If T(j).Include_InGraphs Then
                            ' The bound comes from TestTimeMin here; the ReDim only matters when a
                            ' selector has no matching case.
                            nn = T(j).TestTimeMin.GetUpperBound(0)
                            ReDim Px_i(nn)
                            ReDim Py_i(nn)
                            ' Fill in the data Xaxis
                            Select Case nXI
                                Case DrawGeobaseGraphics.TRIAXIAL_e1
                                    Px_i = T(j).e1
                                Case DrawGeobaseGraphics.TRIAXIAL_s1e
                                    Px_i = T(j).s1e
                                Case DrawGeobaseGraphics.TRIAXIAL_s1t
                                    Px_i = T(j).s1t
                                Case DrawGeobaseGraphics.TRIAXIAL_s3e
                                    Px_i = T(j).s3e
                                Case DrawGeobaseGraphics.TRIAXIAL_s3t
                                    Px_i = T(j).s3t
                                Case DrawGeobaseGraphics.TRIAXIAL_u
                                    Px_i = T(j).u
                                Case DrawGeobaseGraphics.TRIAXIAL_uExcess
                                    Px_i = T(j).uExcess
                                Case DrawGeobaseGraphics.TRIAXIAL_p
                                    Px_i = T(j).p
                                Case DrawGeobaseGraphics.TRIAXIAL_pt
                                    Px_i = T(j).pt
                                Case DrawGeobaseGraphics.TRIAXIAL_q
                                    Px_i = T(j).q
                                Case DrawGeobaseGraphics.TRIAXIAL_OBLIQUITY
                                    Px_i = T(j).OBLIQUITY
                                Case DrawGeobaseGraphics.TRIAXIAL_TestTimeMin
                                    Px_i = T(j).TestTimeMin
                            End Select
                            Select Case nYI
                                Case DrawGeobaseGraphics.TRIAXIAL_e1
                                    Py_i = T(j).e1
                                Case DrawGeobaseGraphics.TRIAXIAL_s1e
                                    Py_i = T(j).s1e
                                Case DrawGeobaseGraphics.TRIAXIAL_s1t
                                    Py_i = T(j).s1t
                                Case DrawGeobaseGraphics.TRIAXIAL_s3e
                                    Py_i = T(j).s3e
                                Case DrawGeobaseGraphics.TRIAXIAL_s3t
                                    Py_i = T(j).s3t
                                Case DrawGeobaseGraphics.TRIAXIAL_u
                                    Py_i = T(j).u
                                Case DrawGeobaseGraphics.TRIAXIAL_uExcess
                                    Py_i = T(j).uExcess
                                Case DrawGeobaseGraphics.TRIAXIAL_p
                                    Py_i = T(j).p
                                Case DrawGeobaseGraphics.TRIAXIAL_pt
                                    Py_i = T(j).pt
                                Case DrawGeobaseGraphics.TRIAXIAL_q
                                    Py_i = T(j).q
                                Case DrawGeobaseGraphics.TRIAXIAL_OBLIQUITY
                                    Py_i = T(j).OBLIQUITY
                                Case DrawGeobaseGraphics.TRIAXIAL_TestTimeMin
                                    Py_i = T(j).TestTimeMin
                            End Select
                            ' Curve name, colour and marker come from the test and its DS slot, so
                            ' DS needs an entry at every test index.
                            gc = New correlationControl.GraphCurve(T(j).Name, DS(j).MyPen.Color, Px_i, Py_i)
                            gc.Width = 1.0!
                            gc.Symbol = DS(j).MarkStyle
                            gc.ShowMarker = True
                            gr.addCurve(gc)
                        End If
                    Next
                Else

                    ' Each circle is built in its own Try, so one failing test does not stop the
                    ' others.
                    For j = 0 To T.Count - 1
                        Try
                            If T(j).Include_InGraphs Then GenerateCorrControlMohrCircle(gr, T(j), DS(j))
                        Catch ex As Exception
                        End Try
                    Next


                End If
                Dim G3_IsOK As Boolean = True
                ' For the Mohr view the envelope is y = c + x × Tan(FR), drawn red and labelled
                ' with c to three decimals and the friction angle in degrees; any error is shown
                ' in a message box.
                If G3_IsOK And nXI = 1 And nYI = 9 Then
                    Dim DS3 As New MODgraphs.DataSeriesSettings
                    DefaultSingleDataSeriesSettings(DS3, Color.Black)
                    DS3.MyPen.Color = Color.Red
                    DS3.UseLine = True
                    DS3.ForeColor = Color.Red
                    DS3.MyPen.Width = 2.0
                    DS3.MarkSize = 10
                    DS3.MarkStyle = 0

                    Try
                        Dim describe As String = "c= " & Round(AverageStrength.c, 3) & " " & MOD_3D_Project.GeneralInfo.UnitS & ", "
                        describe = describe & "Friction= " & Round(AverageStrength.FR * 180 / PI, 1) & " deg."
                        GenCVPLineWithinGraphLimits(gr, Tan(AverageStrength.FR), AverageStrength.c, DS3, describe)
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    End Try

                End If
                ' For p against q the envelope depends on CF_Type: types 0 and 2 add the line q =
                ' c × Cos(FR) + p × Sin(FR), so FR 30° and c = 10 give intercept 8.66 and slope
                ' 0.5; type 1 adds the log fit with b fixed at 1. Errors here are ignored.
                If G3_IsOK And nXI = 7 And nYI = 9 Then
                    Dim DS3 As New MODgraphs.DataSeriesSettings
                    DefaultSingleDataSeriesSettings(DS3, Color.Black)
                    DS3.MyPen.Color = Color.Red
                    DS3.UseLine = True
                    DS3.ForeColor = Color.Red
                    DS3.MyPen.Width = 2.0
                    DS3.MarkSize = 10
                    DS3.MarkStyle = 0
                    Try

                        Select Case EstimateSettings.CF_Type

                            Case 0
                                Dim describe As String = "c= " & Round(AverageStrength.c, 3) & " " & MOD_3D_Project.GeneralInfo.UnitS & ", "
                                describe = describe & "Friction= " & Round(AverageStrength.FR * 180 / PI, 1) & " deg."
                                GenCVPLineWithinGraphLimits(gr, Math.Sin(AverageStrength.FR), AverageStrength.c * Cos(AverageStrength.FR), DS3, describe)
                            Case 1
                                Dim C, ps, describe As String
                                C = Round(AverageStrength.CF_Ln_c, 3) & " " & MOD_3D_Project.GeneralInfo.UnitS
                                If AverageStrength.CF_Ln_c > 0 Then ps = " + " Else ps = " "
                                describe = "qf= " & Round(AverageStrength.CF_Ln_a, 3) & "x Ln(p + 1)" & ps & C & vbCrLf
                                GenCVP_LN_Envelope(gr, AverageStrength.CF_Ln_a, 1.0, AverageStrength.CF_Ln_c, DS3, describe)
                            Case 2
                                Dim describe As String = "c= " & Round(AverageStrength.c, 3) & " " & MOD_3D_Project.GeneralInfo.UnitS & ", "
                                describe &= "Friction= " & Round(AverageStrength.FR * 180 / PI, 1) & " deg."
                                GenCVPLineWithinGraphLimits(gr, Math.Sin(AverageStrength.FR), AverageStrength.c * Cos(AverageStrength.FR), DS3, describe)

                        End Select

                    Catch ex As Exception
                    End Try
                End If

            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Builds the upper half of the Mohr circle as 37 points from angle π down to 0 around (pf,
        ''' 0) with radius qf: j = 0 gives (pf - qf, 0), j = 18 the top (pf, qf), and j = 36 (pf +
        ''' qf, about 0).
        ''' </summary>
        Public Sub GenerateCorrControlMohrCircle(ByRef gr As correlationControl.CorrelationValuePicker, ByRef T As TriaxialTest, MyD1 As DataSeriesSettings)

            Dim n As Integer = 36
            Dim Px_i(n), py_i(n) As Double
            For j = 0 To n
                Px_i(j) = T.pf + T.qf * Cos(PI - j * PI / (n))
                py_i(j) = T.qf * Sin(PI - j * PI / (n))
            Next
            Dim gc As correlationControl.GraphCurve = Nothing
            gc = New correlationControl.GraphCurve("Mohr: " & T.Name, MyD1.MyPen.Color, Px_i, py_i)
            gc.Width = 1.0!
            gc.Symbol = MyD1.MarkStyle
            gc.ShowMarker = False
            gr.addCurve(gc)
        End Sub

        ''' <summary>
        ''' Adds a two-point line y = c + m × x from x = 0 (X(0) keeps its default) to the x-axis
        ''' maximum the pane holds at the time of the call; with m = 0.5, c = 10 and maximum 200 it
        ''' runs from (0, 10) to (200, 110). The line is not clipped to the y axis.
        ''' </summary>
        Public Sub GenCVPLineWithinGraphLimits(ByRef gr As correlationControl.CorrelationValuePicker, ByRef m As Double, ByRef c As Double, ByRef MyD As MODgraphs.DataSeriesSettings, ByRef MyDescribe As String)
            Dim X(1) As Double
            Dim Y(1) As Double
            Y(0) = c
            X(1) = gr.GraphControl.GraphPane.XAxis.Scale.Max
            Y(1) = c + m * gr.GraphControl.GraphPane.XAxis.Scale.Max
            Dim gc As correlationControl.GraphCurve = Nothing
            gc = New correlationControl.GraphCurve(MyDescribe, MyD.MyPen.Color, X, Y)
            gc.Width = 1.0!
            gc.Symbol = SymbolType.None
            gc.ShowMarker = False
            gr.addCurve(gc)

        End Sub
        ''' <summary>
        ''' Uses the same end-point search as Draw_LN_Envelope, but against the picker's axis scale
        ''' limits, and adds the curve as 31 evenly spaced sampled points instead of drawing it.
        ''' </summary>
        Public Sub GenCVP_LN_Envelope(ByRef gr As correlationControl.CorrelationValuePicker, ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef MyD As MODgraphs.DataSeriesSettings, ByRef MyDescribe As String)
            Dim Px_i(), Py_i() As Double
            Dim n As Integer = -1
            ' x0, Yl and Xu are Integer, so fractional axis limits and crossing points are
            ' rounded.
            Dim x0, Yl As Integer
            Dim Xu As Integer
            If LN1_X_AT_Y(a, b, c, x0, 0.0) Then
                x0 = Max(x0, gr.GraphControl.GraphPane.XAxis.Scale.Min)
                Yl = a * Log(b + x0) + c
                If Yl <= gr.GraphControl.GraphPane.YAxis.Scale.Max And Yl >= gr.GraphControl.GraphPane.YAxis.Scale.Min Then
                    n += 1
                    ReDim Preserve Px_i(n)
                    ReDim Preserve Py_i(n)
                    Px_i(n) = x0
                ElseIf Yl < gr.GraphControl.GraphPane.YAxis.Scale.Min Then
                    If LN1_X_AT_Y(a, b, c, x0, gr.GraphControl.GraphPane.YAxis.Scale.Min) Then
                        If x0 >= gr.GraphControl.GraphPane.XAxis.Scale.Min And x0 <= gr.GraphControl.GraphPane.XAxis.Scale.Max Then
                            n += 1
                            ReDim Preserve Px_i(n)
                            ReDim Preserve Py_i(n)
                            Px_i(n) = x0
                        End If
                    End If
                End If
                Xu = CInt(1 + gr.GraphControl.GraphPane.XAxis.Scale.Max)
                If Xu > 0 Then
                    Dim y As Integer = a * Math.Log(b + Xu) + c
                    If y <= gr.GraphControl.GraphPane.YAxis.Scale.Max And y >= gr.GraphControl.GraphPane.YAxis.Scale.Min Then
                        n += 1
                        ReDim Preserve Px_i(n)
                        ReDim Preserve Py_i(n)
                        Px_i(n) = Xu
                    Else
                        If LN1_X_AT_Y(a, b, c, x0, gr.GraphControl.GraphPane.YAxis.Scale.Max) Then
                            If x0 <= gr.GraphControl.GraphPane.XAxis.Scale.Max And x0 >= gr.GraphControl.GraphPane.XAxis.Scale.Min Then
                                n += 1
                                ReDim Preserve Px_i(n)
                                ReDim Preserve Py_i(n)
                                Px_i(n) = x0
                            End If

                        End If
                    End If
                End If
                ' Only two end points produce a curve; Cx runs in 30 equal steps, so 0 to 90 gives
                ' x = 0, 3, 6, ... 90.
                If n = 1 Then
                    Dim nPts As Integer = 30
                    Dim Cx(nPts), Cy(nPts) As Double
                    For k As Integer = 0 To nPts
                        Cx(k) = Px_i(0) + k * (Px_i(1) - Px_i(0)) / nPts
                        Cy(k) = a * Log(b + Cx(k)) + c
                    Next
                    Dim GCurve As correlationControl.GraphCurve = Nothing
                    GCurve = New correlationControl.GraphCurve(MyDescribe, MyD.MyPen.Color, Cx, Cy)
                    GCurve.Width = 1.0!
                    GCurve.Symbol = SymbolType.None
                    GCurve.ShowMarker = False
                    gr.addCurve(GCurve)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Sets up the triaxial summary table with the same first four columns as the Atterberg
        ''' table plus test, dry unit weight, shear strength and strain at failure, then draws it
        ''' through DrawGeobaseTable. Widths are fixed, with no scale factor.
        ''' </summary>
        Public Shared Sub DrawTableTriaxialTests(ByRef g As Graphics, ByRef gt As List(Of GeotechTest), ByRef gb As GeoBaseProject, ByRef Xo As Integer, ByRef Yo As Integer, headerFont As Font, textFont As Font, ByRef BL As List(Of Boring))


            Dim nn As Integer = gt.Count - 1

            Dim col(7) As Integer ' columns width
            col(0) = 60
            col(1) = 60
            col(2) = 60
            col(3) = 250
            col(4) = 60
            col(5) = 60
            col(6) = 60
            col(7) = 60


            Dim sHeader As New List(Of String)

            sHeader.Add("Sample") '0
            sHeader.Add("Boring")
            sHeader.Add("Depth (" & GeneralInfo.UnitL & ")")
            sHeader.Add("Description")
            sHeader.Add("Test")
            sHeader.Add(GREEK_GAMMA & ".dry (" & GeneralInfo.UnitDS & ")")
            sHeader.Add("Shear Strength (" & GeneralInfo.UnitC & ")")
            sHeader.Add("Strain " & GREEK_Epsilon & ".f")

            Dim colType As New List(Of Integer)
            Dim colSubType As New List(Of Integer)
            ' Codes are paired by position with the headers; the last four columns use type 4 with
            ' subtypes 14, 20, 13 and 23.
            colType.Add(2)
            colSubType.Add(0)
            colType.Add(5)
            colSubType.Add(22)
            colType.Add(0)
            colSubType.Add(4)
            colType.Add(3)
            colSubType.Add(3)   'Descr

            colType.Add(4)
            colSubType.Add(14)

            colType.Add(4)
            colSubType.Add(20)
            colType.Add(4)
            colSubType.Add(13)
            colType.Add(4)
            colSubType.Add(23)  'Strain at failure

            Dim Hheader As Integer = 40
            Dim Hrows As Integer = 20

            DrawGeobaseTable(g, gt, gb, BL, Xo, Yo, headerFont, textFont, col, colType, colSubType, sHeader, Hheader, Hrows)
        End Sub

    End Class

End Module
