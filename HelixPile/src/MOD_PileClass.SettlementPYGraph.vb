' Draws a pile's load–settlement (P–y) graph in two layouts: one beside the pile elevation
' drawing, and one standalone. It also sizes the side panels that hold those graphs and reports
' how deep the settlement axis must go. Each drawing routine chooses compression or tension from
' the stage results. It then widens the load axis to cover the result forces, load-test data and
' capacities, snaps that range to grid steps chosen by unit system, and fills a fresh
' GraphSetting. Axes are drawn first, then the measured load test, the settlement-criteria curves
' with their markers, and finally the computed response. The routines read shared results state
' (MyRes, LoadTestRecords, PileSettlementCriteria, DrawMyResults, DrawResultsSettings), indexed by
' stage number MyN.
Option Explicit On
Imports HelixPile.MOD_Projectpile
Imports HelixPile.MOD_3D_Project
Imports GeometryLibNet


Partial Module MOD_PileClass


    Partial Public Class Pile



        ''' <summary>
        ''' Draws the P–y graph for stage MyN to the left of the project's right edge, with its top
        ''' aligned to the pile head. MyHeight is ByRef and is overwritten with the pile length in
        ''' drawing pixels, so the caller sees the new value.
        ''' </summary>
        Public Sub DrawSettlementPY_Graph(ByRef MyN As Integer, ByRef g As Graphics, ByVal MyInfo As MODprojectInfo.ProjectInformation, ByRef SCLy As Double,
                                  ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef MyWidth As Integer,
                                  ByRef MyGS As MODgraphs.GraphSetting, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyHeight As Integer, ByVal AddYtitle As Integer)

            ' Any runtime error jumps to L0 and the method returns. Whatever was already drawn on
            ' g stays on the canvas.
            On Error GoTo L0

            Dim Xmax, Ytmax As Double

            'get Y max
            Dim MyGS2 As New MODgraphs.GraphSetting
            Dim MySer As New MODgraphs.DataSeriesSettings
            ' Ytmax is the settlement extent of the plot, in the project's distance units.
            Ytmax = DS.Stages(MyN).HelicalSettings.Settlement_Ymax
            Ytmax = Math.Min(SettlementPY_ReturnYmax(MyN, DS), Ytmax)
            Dim SCLy2 As Double
            Dim MyT As String = "Compression P"
            Xmax = Array_FindMax(MyRes.PYresponse(MyN).P)
            Dim Pmx As Double = Xmax
            ' Caps the depth-force extent at 1.25 times the computed response peak, so a response
            ' peaking at 200 limits that part of the axis to 250. Values added later can still
            ' push past the cap.
            Pmx = 1.25 * Pmx
            ' Uplift mode applies when the applied load is negative, or when it is compression but
            ' the tension load is larger in magnitude. For example, Fx = 100 with FxTension = −150
            ' selects uplift.
            Dim UP_Flag As Boolean = False
            If MyRes.Fx(MyN) >= 0 Then
                If Math.Abs(MyRes.FxTension(MyN)) > Math.Abs(MyRes.Fx(MyN)) Then
                    UP_Flag = True
                End If
            Else
                UP_Flag = True
            End If


            If UP_Flag = False Then

                ' The compression extent covers the largest depth force and the geotechnical
                ' capacity. After the cap, the ultimate depth forces (only when results 41 and 28
                ' are both shown) and the applied load are added.
                Xmax = Array_FindMax(MyRes.FdepthCOMP)
                Xmax = Math.Max(Xmax, MyRes.PultGEO(MyN))
                Xmax = Math.Min(Xmax, Pmx)
                If DrawMyResults(41) And DrawMyResults(28) Then
                    Xmax = Math.Max(Xmax, Array_FindMax(MyRes.FdepthCOMP_ULT))
                End If
                Xmax = Math.Max(Xmax, MyRes.Fx(MyN))
            Else

                ' The tension extent uses the tension depth forces, capped, and then at least the
                ' magnitude of the applied load.
                MyT = "Tension T"
                Xmax = Array_FindMax(MyRes.FdepthTEN)
                Xmax = Math.Min(Xmax, Pmx)
                Xmax = Math.Max(Xmax, Math.Abs(MyRes.Fx(MyN)))
            End If
            ' MyYmin takes the lowest measured settlement of the linked load test. It is only used
            ' below to extend the uplift axis downward.
            Dim MyYmin As Double = 0
            ' LoadTestIndex below zero means no load test is linked. The upper-bound check keeps
            ' the index inside LoadTestRecords.
            If DS.Stages(MyN).LoadTestIndex >= 0 Then
                If LoadTestRecords() IsNot Nothing AndAlso DS.Stages(MyN).LoadTestIndex <= LoadTestRecords.GetUpperBound(0) Then
                    Dim Ltemp As Double = Array_FindMax(LoadTestRecords(DS.Stages(MyN).LoadTestIndex).PY.P)
                    Xmax = Math.Max(Xmax, Ltemp)
                    MyYmin = Array_FindMin(LoadTestRecords(DS.Stages(MyN).LoadTestIndex).PY.y)
                End If
            End If
            ' The computed response peak is always kept inside the axis, even where the 1.25 cap
            ' trimmed it earlier.
            Xmax = Math.Max(Xmax, Array_FindMax(MyRes.PYresponse(MyN).P))

            ' Structural allowable and ultimate capacities widen the axis only when their lines
            ' will be drawn below.
            If DrawMyResults(37) Then
                Xmax = Math.Max(Xmax, MyRes.PallSTR(MyN))
            End If
            If DrawMyResults(38) Then
                Xmax = Math.Max(Xmax, MyRes.PultSTR(MyN))
            End If
            Dim Xmin As Double
            MyGS2.Xmax = Xmax
            ' Xmin is still its default 0 here, so the axis always starts at zero load.
            MyGS2.Xmin = Xmin
            MyGS2.MajorGridX = 10
            MyGS2.MinorGridX = 5
            ' Unit system 1 uses 10/5 load steps and 1/0.25 settlement steps. Any higher system
            ' uses 50/10 load steps and scales the settlement step by the UnitConvert Dx ratio
            ' against system 1.
            Select Case MyInfo.UnitSystem
                Case 1
                    Xmin = 0
                    MyGS2.MajorGridX = 10
                    MyGS2.MinorGridX = 5
                    MyGS2.MinorGridY = 0.25
                    MyGS2.MajorGridY = 1
                Case Is >= 2
                    Xmin = 0
                    MyGS2.MajorGridX = 50
                    MyGS2.MinorGridX = 10
                    Dim Dx As Double = UnitConvert(1).Dx / UnitConvert(MyInfo.UnitSystem - 1).Dx
                    MyGS2.MajorGridY = 2.5 * Dx
                    MyGS2.UseMinorGridY = Not (0.5 * Dx = 0)
                    MyGS2.MinorGridY = 0.5
            End Select
            ' Rounds the axis end up to a whole minor step. For example, 137 with a step of 10
            ' gives Int(13.7) = 13, so 130; that is below 137, so the end becomes 140.
            MyGS2.Xmax = Int(Xmax / MyGS2.MinorGridX) * MyGS2.MinorGridX
            If MyGS2.Xmax < Xmax Then
                MyGS2.Xmax += MyGS2.MinorGridX
            End If
            ' Keeps the plot at least as tall as the pile drawn at the main graph's vertical
            ' scale.
            MyHeight = CInt(Math.Max(MyHeight, (MyPile.Lfree + MyPile.Lfix) * MyGS.ScaleY))
            If (Xmax - Xmin) / MyGS2.MajorGridX > 5 Then
                ' Doubles both load steps until the local span fits in five major divisions. For
                ' example, 600 with a step of 50 (12 divisions) goes to 100 (6 divisions) and then
                ' 200 (3 divisions). Only the grid steps reach MyGS2; the local Xmin and Xmax are
                ' snapped outward but never copied back.
                Do While (Xmax - Xmin) / MyGS2.MajorGridX > 5
                    MyGS2.MajorGridX *= 2
                    MyGS2.MinorGridX *= 2
                    If -Int(Math.Abs(Xmin / MyGS2.MajorGridX)) * MyGS2.MajorGridX <> Xmin Then
                        Xmin = -Int(Math.Abs(Xmin / MyGS2.MajorGridX)) * MyGS2.MajorGridX - MyGS2.MajorGridX
                    Else
                        Xmin = -Int(Math.Abs(Xmin / MyGS2.MajorGridX)) * MyGS2.MajorGridX
                    End If
                    If Int(Xmax / MyGS2.MajorGridX) * MyGS2.MajorGridX <> Xmax Then
                        Xmax = Int(Xmax / MyGS2.MajorGridX) * MyGS2.MajorGridX + MyGS2.MajorGridX
                    Else
                        Xmax = Int(Xmax / MyGS2.MajorGridX) * MyGS2.MajorGridX
                    End If

                Loop
            End If
            ' Pads the axis end up to the next whole number of major divisions. MyGS2.Xmin is still
            ' 0 here, so Xmax 140 with a major step of 50 spans 2.8 divisions and the axis ends at
            ' 140 + 10 = 150. A whole number of divisions adds nothing.
            MyGS2.Xmax = (Math.Ceiling(Math.Round((MyGS2.Xmax - MyGS2.Xmin) / MyGS2.MajorGridX, 9)) - (MyGS2.Xmax - MyGS2.Xmin) / MyGS2.MajorGridX) * MyGS2.MajorGridX + MyGS2.Xmax
            ' Pens, ticks and legend are fixed styling, identical for compression and uplift.
            MyGS2.XaxisPen = New Pen(Color.Black)
            MyGS2.XaxisPen.Width = 1
            MyGS2.UseAutoScale = False
            MyGS2.MajorGridPenX = New Pen(Color.DarkGray)
            MyGS2.MajorGridPenX.Width = 1
            MyGS2.MajorGridPenY = New Pen(Color.LightGray)
            MyGS2.MajorGridPenY.Width = 1
            MyGS2.MinorGridPenX = New Pen(Color.LightGray)
            MyGS2.MinorGridPenX.Width = 1
            MyGS2.MinorGridPenY = New Pen(Color.DarkGray)
            MyGS2.MinorGridPenY.Width = 1
            MyGS2.LegendLocate = MODgraphs.LegendLocateEnum.Top
            MyGS2.ShowLegend = True
            MyGS2.TickSizeX = 8
            MyGS2.TickSizeY = 10
            MyGS2.UseMajorGridX = True
            MyGS2.UseMajorGridY = True
            MyGS2.UseMajorTickX = True
            MyGS2.UseMajorTickY = True
            MyGS2.UseMinorGridX = False
            MyGS2.UseMinorGridY = False
            MyGS2.UseMinorTickX = True
            MyGS2.UseMinorTickY = True
            MyGS2.ReverseY = True
            MyGS2.Xtitle = MyT & " (" & MyInfo.UnitF & ")"

            ' Pixels per settlement unit: the full plot height spans 0..Ytmax.
            SCLy2 = MyHeight / Ytmax
            MyGS2.ScaleY = SCLy2
            MyGS2.UseAutoScale = False
            MyGS2.ReverseX = False
            MyGS2.Ymax = Ytmax
            ' Uplift puts zero at the top and extends downward, floored to a whole major step. For
            ' example, −3.3 with a step of 1 gives Int(−3.3) = −4. The scale is then recomputed
            ' over the whole span.
            If UP_Flag Then
                MyGS2.Ymax = 0
                MyGS2.Ymin = Math.Min(MyYmin, -Ytmax)
                MyGS2.Ymin = MyGS2.MajorGridY * Int(MyGS2.Ymin / MyGS2.MajorGridY)
                SCLy2 = MyHeight / (MyGS2.Ymax - MyGS2.Ymin)
                MyGS2.ScaleY = SCLy2
            Else
                MyGS2.Ymin = 0
            End If
            MyGS2.CustomLocateZeroX = True
            MyGS2.Ytitle = "Settlement (" & MyInfo.UnitD & ")"
            ' The plot's right edge sits 30 px left of the project's right boundary on the main
            ' graph, so subtracting MyWidth gives its left edge.
            Dim Xo2 As Integer = Xo + (DS.ProjectInfo.Right - MyGS.Xmin) * MyGS.ScaleX - 30
            MyHeight = (MyPile.Lfix + MyPile.Lfree) * SCLy
            Xo2 = Xo2 - MyWidth
            ' Yo2 is the pixel row of the pile head, using the caller's vertical scale SCLy.
            Dim Yo2 As Integer = Yo + (MyInfo.Top - MyPile.Z) * SCLy
            MyGS2.CustomLocation.X = Xo2
            MyGS2.CustomLocation.Y = Yo2
            MyGS2.ReverseY = False
            If UP_Flag Then
                ' In uplift mode the custom location moves up by the full plot height, Ymax −
                ' Ymin, in pixels.
                MyGS2.CustomLocation.Y = Yo2 - MyGS2.ScaleY * (MyGS2.Ymax - MyGS2.Ymin)
            End If
            ' ScaleX must be set before any axis or series is drawn, since every call below maps
            ' loads through it.
            MyGS2.ScaleX = (MyWidth) / (MyGS2.Xmax - MyGS2.Xmin)
            If UP_Flag = False Then
                ' The X axis is drawn 20 px plus AddYtitle above the plot origin to leave room for
                ' titles. The branches differ only in the Y title.
                DrawXAxis(g, Xo2, Yo2 - 20 - AddYtitle, MyGS2, MyFontTitle, MyFont)
                DrawYAxis(g, Xo2, Yo2, MyGS2, MyFontTitle, MyFont, 2)
            Else
                MyGS2.Ytitle = "Uplift (" & MyInfo.UnitD & ")"
                DrawXAxis(g, Xo2, Yo2 - 20 - AddYtitle, MyGS2, MyFontTitle, MyFont)
                DrawYAxis(g, Xo2, Yo2, MyGS2, MyFontTitle, MyFont, 2)
            End If
            ' The measured load-test curve is drawn first, so the computed curves are painted over
            ' it.
            If DrawMyResults(36) Then
                If LoadTestRecords() IsNot Nothing Then
                    Dim Xtest As Integer = DS.Stages(MyN).LoadTestIndex
                    If Xtest >= 0 And Xtest <= LoadTestRecords.GetUpperBound(0) Then
                        Draw_NewSingleArrayGraph(g, LoadTestRecords(Xtest).PY.P, LoadTestRecords(Xtest).PY.y, 1, MyGS2, DrawResultsSettings(36), MyGS2.ScaleX, Xo2,
                                                 Xo, Yo2, False, "", 0, Brushes.LightBlue, False, MyGS2, 2, MyFont)
                    End If
                End If
            End If
            ' Draws one curve per settlement criterion. PileSettlementCriteria and
            ' PYcriteria(MyN).PY are read with the same index Zi, so the two arrays must line up.
            If MyRes.PYcriteria Is Nothing = False Then
                If MyRes.PYcriteria(MyN).PY Is Nothing = False Then
                    MySer.MarkStyle = MODgraphs.LineMarkerStyleEnum.None
                    MySer.UseLine = True
                    Dim Zi As Integer
                    For Zi = 0 To MyRes.PYcriteria(MyN).PY.GetUpperBound(0)
                        If PileSettlementCriteria(Zi).IsVisible And PileSettlementCriteria(Zi).IsActive Then
                            ' The series style is rebuilt from the criterion colour each pass,
                            ' clearing the diamond marker left by the previous criterion.
                            DefaultSingleDataSeriesSettings(MySer, PileSettlementCriteria(Zi).MyColor)
                            MySer.MarkStyle = MODgraphs.LineMarkerStyleEnum.None
                            MySer.ForeColor = PileSettlementCriteria(Zi).MyColor
                            MySer.MyPen.Color = PileSettlementCriteria(Zi).MyColor
                            MySer.FillSeries = False
                            MySer.CustomType = MODgraphs.CustomDataSeriesType.NoCustomFormat
                            Draw_NewSingleArrayGraph(g, MyRes.PYcriteria(MyN).PY(Zi).P, MyRes.PYcriteria(MyN).PY(Zi).y, 1, MyGS2, MySer, MyGS2.ScaleX, Xo2, Xo, Yo2, False, "", 2, Brushes.LightBlue, False, MyGS2, 2, MyFont)

                            ' Criteria that have an ultimate point get a labelled diamond at
                            ' (Pult, yUlt).
                            If MyRes.PYcriteria(MyN).HasPult(Zi) Then
                                MySer.MarkStyle = MODgraphs.LineMarkerStyleEnum.Diamond
                                MySer.MarkSize = 5
                                Dim MyTText As String
                                MyTText = vbCrLf & PileSettlementCriteria(Zi).Name & vbCrLf

                                Draw_NewSingleMarker(g, MyRes.PYcriteria(MyN).Pult(Zi), MyRes.PYcriteria(MyN).yUlt(Zi), 1, MyGS2, MySer, MyGS2.ScaleX, Xo2, Xo, Yo2, False, MyInfo.UnitF, 0, MyInfo.UnitD, MyGS2, 2, MyFont, True, MyTText)

                            End If
                        End If

                    Next
                    ' The design-capacity marker reuses MySer exactly as the loop left it,
                    ' including the last criterion's colour and marker.
                    If MyRes.PYcriteria(MyN).PallGEO > 0 Then
                        Dim MyTText As String
                        MyTText = vbCrLf & "      Design capacity"
                        Draw_NewSingleMarker(g, MyRes.PYcriteria(MyN).PallGEO, MyRes.PYcriteria(MyN).yALLGEO, 1, MyGS2, MySer, MyGS2.ScaleX, Xo2, Xo, Yo2, False, MyInfo.UnitF, 0, MyInfo.UnitD, MyGS2, 2, MyFont, True, MyTText)

                    End If
                End If
            End If
            ' The computed response is drawn last, with result style 24, so it sits on top of the
            ' other curves.
            Draw_NewSingleArrayGraph(g, MyRes.PYresponse(MyN).P, MyRes.PYresponse(MyN).y, 1, MyGS2, DrawResultsSettings(24), MyGS2.ScaleX, Xo2, Xo, Yo2, False, "", 2, Brushes.LightBlue, False, MyGS2, 2, MyFont)

            ' Yo3 is the pixel row of Ymax: the plot bottom for compression, and the pile head for
            ' uplift, where Ymax is 0.
            Dim Yo3 As Integer = Yo2 - MyGS2.ScaleY * (MyGS2.Ymax)
            PileResultsTracking.SetFromDY(MyN, Me, MyGS2, Xo2, Xo, Yo3, MyGS2)
            ' Two-point arrays for vertical capacity lines. y(0) keeps its default 0, so each line
            ' runs from zero settlement down to the final response settlement.
            Dim p(1) As Double
            Dim y(1) As Double
            If DrawMyResults(37) Then
                ' The magnitude is used, so a tension capacity of −80 draws its line at 80.
                p(0) = Math.Abs(MyRes.PallSTR(MyN))
                p(1) = p(0)
                y(1) = MyRes.PYresponse(MyN).y(MyRes.PYresponse(MyN).y.GetUpperBound(0))
                Draw_NewSingleArrayGraph(g, p, y, 1, MyGS2, DrawResultsSettings(37), MyGS2.ScaleX, Xo2, Xo, Yo2, False, "",
                                        0, Brushes.LightBlue, False, MyGS2, 2, MyFont)
            End If
            If DrawMyResults(38) Then
                p(0) = Math.Abs(MyRes.PultSTR(MyN))
                p(1) = p(0)
                y(1) = MyRes.PYresponse(MyN).y(MyRes.PYresponse(MyN).y.GetUpperBound(0))
                Draw_NewSingleArrayGraph(g, p, y, 1, MyGS2, DrawResultsSettings(38), MyGS2.ScaleX, Xo2, Xo, Yo2, False, "",
                                    0, Brushes.LightBlue, False, MyGS2, 2, MyFont)
            End If

' The error handler's target. Reaching it by either path simply ends the drawing.
L0:
        End Sub

        ''' <summary>
        ''' Draws the same P–y graph on its own canvas. The origin is (Xo, Yo), and MyWidth and
        ''' MyHeight are treated as the right and bottom pixel edges. There is no uplift inversion
        ''' and no display-flag filtering.
        ''' </summary>
        Public Sub DrawSettlementPY_GraphOnly(ByRef MyN As Integer, ByRef g As Graphics, ByVal MyInfo As MODprojectInfo.ProjectInformation, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByVal AddYtitle As Integer)

            ' Any runtime error skips the rest of the drawing.
            On Error GoTo L0


            Dim Xmax, Ytmax As Double

            'get Y max
            Dim MyGS As New MODgraphs.GraphSetting
            Dim MySer As New MODgraphs.DataSeriesSettings
            Ytmax = DS.Stages(MyN).HelicalSettings.Settlement_Ymax
            ' Overwrites the stage setting with SettlementPY_ReturnYmax, which is never smaller
            ' than it and grows to fit the criteria curves.
            Ytmax = SettlementPY_ReturnYmax(MyN, DS)
            Xmax = Array_FindMax(MyRes.PYresponse(MyN).P)
            ' Only the sign of the applied load picks the mode here. Tension adds the tension
            ' geotechnical capacity and the load magnitude, and no 1.25 cap is applied.
            If MyRes.Fx(MyN) >= 0 Then
                Xmax = Array_FindMax(MyRes.FdepthCOMP)
                Xmax = Math.Max(Xmax, MyRes.PultGEO(MyN))
                Xmax = Math.Max(Xmax, MyRes.Fx(MyN))
            Else
                Xmax = Array_FindMax(MyRes.FdepthTEN)
                Xmax = Math.Max(Xmax, MyRes.PultGEOtension(MyN))
                Xmax = Math.Max(Xmax, Math.Abs(MyRes.Fx(MyN)))
            End If
            ' AndAlso short-circuits, so LoadTestRecords is only indexed once the index is
            ' non-negative and the array exists.
            If DS.Stages(MyN).LoadTestIndex >= 0 AndAlso LoadTestRecords() IsNot Nothing AndAlso DS.Stages(MyN).LoadTestIndex <= LoadTestRecords.GetUpperBound(0) Then
                Dim Ltemp As Double = Array_FindMax(LoadTestRecords(DS.Stages(MyN).LoadTestIndex).PY.P)
                Xmax = Math.Max(Xmax, Ltemp)
            End If

            Dim Xmin As Double
            MyGS.Xmax = Xmax
            MyGS.Xmin = Xmin
            MyGS.MajorGridX = 10
            MyGS.MinorGridX = 5
            ' Grid steps follow the same unit-system rules as the side-panel graph.
            Select Case MyInfo.UnitSystem
                Case 1
                    Xmin = 0
                    MyGS.MajorGridX = 10
                    MyGS.MinorGridX = 5
                    MyGS.MinorGridY = 0.25
                    MyGS.MajorGridY = 1
                Case Is >= 2
                    Xmin = 0
                    MyGS.MajorGridX = 50
                    MyGS.MinorGridX = 10
                    Dim Dx As Double = UnitConvert(1).Dx / UnitConvert(MyInfo.UnitSystem - 1).Dx
                    MyGS.MajorGridY = 2.5 * Dx
                    MyGS.UseMinorGridY = Not (0.5 * Dx = 0)
            End Select
            ' Rounds the axis end up to a whole minor step, as in the side-panel graph. No later
            ' padding to major steps is done here.
            MyGS.Xmax = Int(Xmax / MyGS.MinorGridX) * MyGS.MinorGridX
            If MyGS.Xmax < Xmax Then
                MyGS.Xmax += MyGS.MinorGridX
            End If
            ' The same doubling loop as above. It limits the grid to five major divisions and only
            ' changes the grid steps in MyGS.
            If (Xmax - Xmin) / MyGS.MajorGridX > 5 Then
                Do While (Xmax - Xmin) / MyGS.MajorGridX > 5
                    MyGS.MajorGridX *= 2
                    MyGS.MinorGridX *= 2
                    If -Int(Math.Abs(Xmin / MyGS.MajorGridX)) * MyGS.MajorGridX <> Xmin Then
                        Xmin = -Int(Math.Abs(Xmin / MyGS.MajorGridX)) * MyGS.MajorGridX - MyGS.MajorGridX
                    Else
                        Xmin = -Int(Math.Abs(Xmin / MyGS.MajorGridX)) * MyGS.MajorGridX
                    End If
                    If Int(Xmax / MyGS.MajorGridX) * MyGS.MajorGridX <> Xmax Then
                        Xmax = Int(Xmax / MyGS.MajorGridX) * MyGS.MajorGridX + MyGS.MajorGridX
                    Else
                        Xmax = Int(Xmax / MyGS.MajorGridX) * MyGS.MajorGridX
                    End If

                Loop
            End If

            MyGS.XaxisPen = New Pen(Color.Black)
            MyGS.XaxisPen.Width = 1
            MyGS.UseAutoScale = False
            MyGS.MajorGridPenX = New Pen(Color.DarkGray)
            MyGS.MajorGridPenX.Width = 1
            MyGS.MajorGridPenY = New Pen(Color.LightGray)
            MyGS.MajorGridPenY.Width = 1
            MyGS.MinorGridPenX = New Pen(Color.LightGray)
            MyGS.MinorGridPenX.Width = 1
            MyGS.MinorGridPenY = New Pen(Color.DarkGray)
            MyGS.MinorGridPenY.Width = 1
            MyGS.LegendLocate = MODgraphs.LegendLocateEnum.Top
            MyGS.ShowLegend = True
            MyGS.TickSizeX = 8
            MyGS.TickSizeY = 10
            MyGS.UseMajorGridX = True
            MyGS.UseMajorGridY = True
            MyGS.UseMajorTickX = True
            MyGS.UseMajorTickY = True
            MyGS.UseMinorGridX = False
            MyGS.UseMinorGridY = False
            MyGS.UseMinorTickX = True
            MyGS.UseMinorTickY = False
            MyGS.ReverseY = True
            ' The load title follows the sign of Fx, matching the compression/tension choice
            ' above.
            MyGS.Xtitle = If(MyRes.Fx(MyN) >= 0, "Compression load P (", "Tension load T (") & MyInfo.UnitF & ")"

            ' Pixels per settlement unit over the height between Yo and the bottom edge MyHeight.
            Dim SCLy2 As Double = (MyHeight - Yo) / Ytmax
            MyGS.ScaleY = SCLy2
            MyGS.UseAutoScale = False
            MyGS.ReverseX = False
            MyGS.Ymax = Ytmax
            MyGS.Ymin = 0
            MyGS.CustomLocateZeroX = True
            MyGS.Ytitle = "Settlement (" & MyInfo.UnitD & ")"
            Dim Xo2 As Integer = Xo
            Dim Yo2 As Integer = Yo
            MyGS.CustomLocation.X = Xo2
            MyGS.CustomLocation.Y = Yo2
            MyGS.ReverseY = False

            ' Pixels per load unit over the width between Xo and the right edge MyWidth.
            MyGS.ScaleX = (MyWidth - Xo) / (MyGS.Xmax - MyGS.Xmin)

            ' The X axis sits AddYtitle pixels above the origin, without the extra 20 px used
            ' beside the pile drawing.
            DrawXAxis(g, Xo2, Yo2 - AddYtitle, MyGS, MyFontTitle, MyFont)
            DrawYAxis(g, Xo2, Yo2, MyGS, MyFontTitle, MyFont, 2)
            ' Unlike the side-panel graph, the load test is drawn whenever a valid record is
            ' linked, regardless of display flag 36.
            If LoadTestRecords() IsNot Nothing Then
                Dim Xtest As Integer = DS.Stages(MyN).LoadTestIndex
                If Xtest >= 0 And Xtest <= LoadTestRecords.GetUpperBound(0) Then
                    Draw_NewSingleArrayGraph(g, LoadTestRecords(Xtest).PY.P, LoadTestRecords(Xtest).PY.y, 1, MyGS, DrawResultsSettings(36), MyGS.ScaleX, Xo2,
                                             Xo, Yo2, False, "", 0, Brushes.LightBlue, False, MyGS, 2, MyFont)
                End If
            End If
            ' Criterion curves and markers follow the same rules as in the side-panel graph, but
            ' the marker labels carry no trailing line break or indent.
            If MyRes.PYcriteria Is Nothing = False Then
                If MyRes.PYcriteria(MyN).PY Is Nothing = False Then
                    MySer.MarkStyle = MODgraphs.LineMarkerStyleEnum.None
                    MySer.UseLine = True
                    Dim Zi As Integer
                    For Zi = 0 To MyRes.PYcriteria(MyN).PY.GetUpperBound(0)
                        If PileSettlementCriteria(Zi).IsVisible And PileSettlementCriteria(Zi).IsActive Then
                            DefaultSingleDataSeriesSettings(MySer, PileSettlementCriteria(Zi).MyColor)
                            MySer.MarkStyle = MODgraphs.LineMarkerStyleEnum.None
                            MySer.ForeColor = PileSettlementCriteria(Zi).MyColor
                            MySer.MyPen.Color = PileSettlementCriteria(Zi).MyColor
                            MySer.FillSeries = False
                            MySer.CustomType = MODgraphs.CustomDataSeriesType.NoCustomFormat
                            Draw_NewSingleArrayGraph(g, MyRes.PYcriteria(MyN).PY(Zi).P, MyRes.PYcriteria(MyN).PY(Zi).y, 1, MyGS, MySer, MyGS.ScaleX, Xo2, Xo, Yo2, False, "", 2, Brushes.LightBlue, False, MyGS, 2, MyFont)
                            If MyRes.PYcriteria(MyN).HasPult(Zi) Then
                                MySer.MarkStyle = MODgraphs.LineMarkerStyleEnum.Diamond
                                MySer.MarkSize = 5
                                Dim MyTText As String
                                MyTText = vbCrLf & PileSettlementCriteria(Zi).Name

                                Draw_NewSingleMarker(g, MyRes.PYcriteria(MyN).Pult(Zi), MyRes.PYcriteria(MyN).yUlt(Zi), 1, MyGS, MySer, MyGS.ScaleX, Xo2, Xo, Yo2, False, MyInfo.UnitF, 0, MyInfo.UnitD, MyGS, 2, MyFont, True, MyTText)

                            End If
                        End If

                    Next
                    ' The design-capacity marker again reuses MySer in the state the loop left it.
                    If MyRes.PYcriteria(MyN).PallGEO > 0 Then
                        Dim MyTText As String
                        MyTText = vbCrLf & "Design capacity"
                        Draw_NewSingleMarker(g, MyRes.PYcriteria(MyN).PallGEO, MyRes.PYcriteria(MyN).yALLGEO, 1, MyGS, MySer, MyGS.ScaleX, Xo2, Xo, Yo2, False, MyInfo.UnitF, 0, MyInfo.UnitD, MyGS, 2, MyFont, True, MyTText)

                    End If
                End If
            End If

            ' The computed response is drawn last so it stays visible over the other curves.
            Draw_NewSingleArrayGraph(g, MyRes.PYresponse(MyN).P, MyRes.PYresponse(MyN).y, 1, MyGS, DrawResultsSettings(24), MyGS.ScaleX, Xo2, Xo, Yo2, False, "", 2, Brushes.LightBlue, False, MyGS, 2, MyFont)
' The error handler's target: drawing stops here on any error or normal completion.
L0:
        End Sub

        ''' <summary>
        ''' Sets the widths of the graph panels to the right of the first pile. Width2 is only
        ''' assigned when the torque panel applies; otherwise the caller's value is kept.
        ''' </summary>
        Public Sub SetGraphPositionsFromRight(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyGS As MODgraphs.GraphSetting, ByRef Width1 As Integer, ByRef Width2 As Integer, ByRef MyDR() As Boolean)

            ' Pixel distance from the first pile to the project's right edge, less 120 px. For
            ' example, 10 units at ScaleX 50 gives 500 − 120 = 380.
            Dim SttX As Integer = (DS.ProjectInfo.Right - DS.PileSupports(0).MyPile.X) * MyGS.ScaleX
            SttX -= 120
            ' With one panel, the width is SttX − 40, never below 70 px, so 380 gives 340.
            Width1 = (SttX - 40)
            Width1 = Math.Max(Width1, 70)
            ' When torque results exist for a calculated helical pile, the space is split. With
            ' 380: Width1 = 190 − 25 = 165 and Width2 = 114 − 25 = 89, with floors of 70 and 50.
            If MyDR(39) And DS.IsCalculated AndAlso DS.PileSupports(0).IsHelical Then
                If DS.PileSupports(0).MyRes.TorqueIsCalculated Then
                    Width1 = 0.5 * SttX - 25
                    Width2 = 0.3 * SttX - 25
                    Width1 = Math.Max(Width1, 70)
                    Width2 = Math.Max(Width2, 50)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the settlement depth the graphs must reach. It starts at the stage's
        ''' Settlement_Ymax and only ever increases, so the result is never below that setting.
        ''' </summary>
        Public Function SettlementPY_ReturnYmax(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection) As Double
            Dim Out As Double = DS.Stages(MyN).HelicalSettings.Settlement_Ymax
            If MyRes.PYcriteria Is Nothing = False Then
                If MyRes.PYcriteria(MyN).PY Is Nothing = False Then
                    Dim Zi As Integer
                    ' Every criterion counts, visible or not. Each curve must hold at least two
                    ' settlement points because y(1) is read. An empty PY array has an upper bound
                    ' of −1, so the loop body never runs.
                    For Zi = 0 To MyRes.PYcriteria(MyN).PY.GetUpperBound(0)
                        If MyRes.PYcriteria(MyN).PY Is Nothing = False Then
                            ' Only the second point of each criterion curve raises the result. For
                            ' example, a stage setting of 1.5 with criterion y(1) values of 1.0
                            ' and 2.0 returns 2.0.
                            Out = Math.Max(Out, MyRes.PYcriteria(MyN).PY(Zi).y(1))
                        End If
                    Next
                End If
            End If
            Return Out
        End Function


    End Class


End Module
