' Draws two side panels for load case MyN beside a helical pile results drawing: one plots
' geotechnical capacity against depth, the other plots load against settlement. Both subs size
' their horizontal load axis the same way. They take the largest of the capacity arrays, the
' applied load RES.Fx(MyN) and any enabled structural limits, round it to the grid, and double the
' grid until the range spans at most five major divisions. The sign of RES.Fx(MyN) picks
' compression or tension data, and the shared DrawMyResults flags and DrawResultsSettings styles
' pick and style each curve by index. Both place the panel MyWidth pixels left of a point 30
' pixels inside the main graph's right edge, at the pile head row, and use On Error GoTo to jump
' to a label when a runtime error occurs.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Drawing2D
Imports MathNet.Numerics.Statistics
Imports System.Security
Imports System.Numerics
Partial Module MOD_DrawHelicalPileResults
    Partial Public Class DrawHelicalPileResults


        ''' <summary>
        ''' Depth panel for case MyN. It draws the capacity curves against elevation along the pile,
        ''' then vertical lines at the applied load and the optional structural capacities from pile
        ''' head to tip. Its Y range and scale come from MyGS and SCLy, so elevations follow the
        ''' main graph.
        ''' </summary>
        Public Shared Sub DrawDepthCapGraph(ByRef MyN As Integer, ByRef g As System.Drawing.Graphics, MyInfo As MODprojectInfo.ProjectInformation,
                                    ByRef SCLy As Double, ByRef Ymax As Double,
                            ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Drawing.Font, ByRef MyFont As Drawing.Font,
                                    ByRef MyWidth As Integer, ByRef MyGS As GraphSetting, ByRef DS As DesignSection, ByRef HP As Helical_Pile, ByRef RES As HelicalPileResults)
            '*******************************************************************************************************
            Dim MyGraph As New GraphSetting
            Dim Ydepth() As Double, YdepthCAP() As Double, Efficiency() As Double
            Dim Xtitle As String
            Dim Xstart As Double
            Dim MyX, MyY As Integer
            Dim MyPen As Pen
            Dim Yo_Surface As Integer


            ' Any runtime error from here through the curves jumps to Continue_NextPart. The
            ' constant-load lines below are still attempted with whatever MyGraph and Ydepth hold
            ' at that point.
            On Error GoTo Continue_NextPart

            '- GRAPH Z verse Pcap
            Xtitle = "Comp. GEO Cap."

            Dim MaxD As Double = 0.0
            ' A zero or positive applied load is treated as compression. A negative one is
            ' tension, and its magnitude enters the range.
            If RES.Fx(MyN) >= 0.0 Then   'COMP PILE
                MaxD = Mod_Math.Array_FindMax(RES.FdepthCOMP)
                MaxD = Math.Max(MaxD, RES.PultGEO(MyN))
                ' In compression, flag 41 also decides below whether the ultimate capacity curve
                ' is drawn, so the range grows for that curve only when it is plotted.
                If DrawMyResults(41) Then MaxD = Math.Max(MaxD, Mod_Math.Array_FindMax(RES.FdepthCOMP_ULT))
                MaxD = Math.Max(MaxD, RES.Fx(MyN))
            Else
                MaxD = Mod_Math.Array_FindMax(RES.FdepthTEN)
                MaxD = Math.Max(MaxD, RES.PultGEOtension(MyN))
                MaxD = Math.Max(MaxD, Math.Abs(RES.Fx(MyN)))
                Xtitle = "Tension GEO Cap."
            End If

            ' The peak load of this case's load-settlement response widens the range when it
            ' exists. Both the array and the entry's P are checked for Nothing first.
            If Not RES.PYresponse Is Nothing Then
                If RES.PYresponse(MyN).P IsNot Nothing Then
                    Dim MyMax As Double = Mod_Math.Array_FindMax(RES.PYresponse(MyN).P)
                    MaxD = Math.Max(MaxD, MyMax)

                End If
            End If
            ' Structural limits enter the range only when their flags are on, the same flags that
            ' draw their lines at the end of this sub.
            If DrawMyResults(37) Then MaxD = Math.Max(MaxD, RES.PallSTR(MyN))    'design hmax
            If DrawMyResults(38) Then MaxD = Math.Max(MaxD, RES.PultSTR(MyN))  'ultimate strength

            MyGraph.Xmax = MaxD
            MyGraph.Xmin = 0.0
            MyGraph.MajorGridX = 10.0
            MyGraph.MinorGridX = 5.0

            ' Load grid steps are 10/5 for unit system 1 and 50/10 for system 2 and above. Any
            ' other value keeps the 10/5 set just above. Xstart is 0 in every case.
            Select Case MyInfo.UnitSystem
                Case 1   'METRIC
                    Xstart = 0.0
                    MyGraph.MajorGridX = 10.0
                    MyGraph.MinorGridX = 5.0
                Case Is >= 2   'ENGLISH
                    Xstart = 0.0

                    MyGraph.MajorGridX = 50.0
                    MyGraph.MinorGridX = 10.0
            End Select

            'make the maximum always greater than or equal to the range
            MyGraph.Xmax = Int(MaxD / MyGraph.MinorGridX) * MyGraph.MinorGridX
            ' Rounds up to the minor grid. For example, MaxD 73 with minor 5 gives Int(14.6)*5 =
            ' 70, which is below 73, so Xmax becomes 75.
            If MyGraph.Xmax < MaxD Then
                MyGraph.Xmax += MyGraph.MinorGridX
            End If


            ' Doubles both steps until the range spans at most five major divisions, and rounds
            ' MaxD up to the new major step on each pass. Metric MaxD 73 has 7.3 divisions, so
            ' major becomes 20 and minor 10, MaxD becomes 80, and 80/20 = 4 ends the loop. Xmax is
            ' not changed here.
            Do While (MaxD - Xstart) / MyGraph.MajorGridX > 5
                MyGraph.MajorGridX *= 2.0
                MyGraph.MinorGridX *= 2.0
                ' With Xstart at 0 this test is false, and the Else branch leaves it at 0, so the
                ' axis starts at zero.
                If -Int(Math.Abs(Xstart / MyGraph.MajorGridX)) * MyGraph.MajorGridX <> Xstart Then
                    Xstart = -Int(Math.Abs(Xstart / MyGraph.MajorGridX)) * MyGraph.MajorGridX - MyGraph.MajorGridX
                Else
                    Xstart = -Int(Math.Abs(Xstart / MyGraph.MajorGridX)) * MyGraph.MajorGridX
                End If

                If Int(MaxD / MyGraph.MajorGridX) * MyGraph.MajorGridX <> MaxD Then
                    MaxD = Int(MaxD / MyGraph.MajorGridX) * MyGraph.MajorGridX + MyGraph.MajorGridX
                Else
                    MaxD = Int(MaxD / MyGraph.MajorGridX) * MyGraph.MajorGridX
                End If
            Loop

            'MAKE THE SCALE ACCURATELY REFLECT THE DEPTH
            MyGraph.Xmax = (Math.Abs((MyGraph.Xmax - MyGraph.Xmin) / MyGraph.MajorGridX) -
                                          Int((MyGraph.Xmax - MyGraph.Xmin) / MyGraph.MajorGridX)) * MyGraph.MajorGridX + MyGraph.Xmax

            ' Before this line, Xmax was raised by the fractional part of its major-division count
            ' times the major step. For example, Xmax 75 with major 20 is 3.75 divisions, which
            ' adds 0.75*20 = 15 and gives 90. The settings that follow enable major grids on both
            ' axes, minor ticks on X only, and legend position 3.
            MyGraph.XaxisPen = New Pen(Color.Black)
            MyGraph.XaxisPen.Width = 1
            MyGraph.UseAutoScale = False
            MyGraph.MajorGridPenX = New Pen(Color.DarkGray)
            MyGraph.MajorGridPenX.Width = 1.0!
            MyGraph.MajorGridPenY = New Pen(Color.LightGray)
            MyGraph.MajorGridPenY.Width = 1.0!
            MyGraph.MinorGridPenX = New Pen(Color.LightGray)
            MyGraph.MinorGridPenX.Width = 1.0!
            MyGraph.MinorGridPenY = New Pen(Color.DarkGray)
            MyGraph.MinorGridPenY.Width = 1.0!
            MyGraph.LegendLocate = 3
            MyGraph.ShowLegend = True
            MyGraph.TickSizeX = 8
            MyGraph.TickSizeY = 10
            MyGraph.UseMajorGridX = True
            MyGraph.UseMajorGridY = True
            MyGraph.UseMajorTickX = True
            MyGraph.UseMajorTickY = True
            MyGraph.UseMinorGridX = False
            MyGraph.UseMinorGridY = False
            MyGraph.UseMinorTickX = True
            MyGraph.UseMinorTickY = False

            ' Reversed Y with the range copied from MyGS and ScaleY = SCLy gives this panel the
            ' same elevation scale as the main graph.
            MyGraph.ReverseY = True
            MyGraph.Xtitle = Xtitle & MyInfo.UnitF
            MyGraph.ScaleY = SCLy
            MyGraph.UseAutoScale = False


            MyGraph.ReverseX = False
            MyGraph.Ymax = MyGS.Ymax   'make the scale use the same range as the other graphs
            MyGraph.Ymin = MyGS.Ymin
            MyGraph.CustomLocateZeroX = True


            '-Draw all other graphs to the right of the last one
            '- The lasttest x value, add the width
            MyX = Xo + (DS.ProjectInfo.Right - MyGS.Xmin) * MyGS.ScaleX - 30
            MyX -= MyWidth    'make space for the pileup graph
            ' The panel's top row is the pile head HP.Z, measured down from MyInfo.Top on the main
            ' vertical scale.
            MyY = Yo + (MyInfo.Top - HP.Z) * SCLy
            MyGraph.CustomLocation.X = MyX
            MyGraph.CustomLocation.Y = MyY


            Dim XstartDCS As Double = (MyX - Xo) / MyGS.ScaleX
            ' The load range fills the panel width exactly. For example, 90 units over 200 pixels
            ' gives about 2.22 pixels per unit.
            MyGraph.ScaleX = MyWidth / (MyGraph.Xmax - MyGraph.Xmin)
            If (RES.Fx(MyN) < 0.0) Then
                MyGraph.Xtitle = "Tension GEO Cap." & MyInfo.UnitF
            End If
            ' The load axis sits 20 pixels above the pile head row.
            DrawXAxis(g, MyX, MyY - 20, MyGraph, MyFontTitle, MyFont)


            ' Converts each distance along the pile to an elevation using the installation angle
            ' from horizontal. At 90 degrees the full distance is vertical. At 30 degrees, a point
            ' 10 units along the shaft lies 5 units below HP.Z.
            ReDim Ydepth(RES.Zdepth.GetUpperBound(0))
            For I = 0 To Ydepth.GetUpperBound(0)
                Ydepth(I) = HP.Z - RES.Zdepth(I) * Math.Sin(HP.Angle * Math.PI / 180.0)
            Next

            ' When flag 41 is on, the ultimate curve is drawn first with style 41, then the
            ' capacity curve with style 28, both against Ydepth and with Yo as origin. Tension
            ' uses the _TEN arrays.
            If RES.Fx(MyN) >= 0.0 Then
                If DrawMyResults(41) Then
                    Draw_NewSingleArrayGraph(g, RES.FdepthCOMP_ULT, Ydepth, 1.0, MyGraph, DrawResultsSettings(41),
                                          MyGraph.ScaleX, MyX, Xo, Yo, False, "", 2, DrawResultsSettings(41).MyFillBrush, False, MyGraph, 2, MyFont)
                End If
                Draw_NewSingleArrayGraph(g, RES.FdepthCOMP, Ydepth, 1.0, MyGraph, DrawResultsSettings(28),
                                          MyGraph.ScaleX, MyX, Xo, Yo, False, "", 2, DrawResultsSettings(28).MyFillBrush, False, MyGraph, 2, MyFont)
            Else
                If DrawMyResults(41) Then
                    Draw_NewSingleArrayGraph(g, RES.FdepthTEN_ULT, Ydepth, 1.0, MyGraph, DrawResultsSettings(41),
                                          MyGraph.ScaleX, MyX, Xo, Yo, False, "", 2, DrawResultsSettings(41).MyFillBrush, False, MyGraph, 2, MyFont)
                End If
                Draw_NewSingleArrayGraph(g, RES.FdepthTEN, Ydepth, 1.0, MyGraph, DrawResultsSettings(28),
                                          MyGraph.ScaleX, MyX, Xo, Yo, False, "", 2, DrawResultsSettings(28).MyFillBrush, False, MyGraph, 2, MyFont)
            End If

' Reached either after the curves or directly from a runtime error above.
Continue_NextPart:
            ReDim YdepthCAP(1)
            ReDim Efficiency(1)

            ' A two-point depth array from pile head to tip lets each constant value below plot as
            ' a vertical line over the whole pile.
            YdepthCAP(0) = HP.Z  'SET A NEGATIVE UP FOR GRAPHING
            ' If the error struck before Ydepth was built, the tip comes from the free and fixed
            ' lengths and the angle instead of the last depth point.
            If Ydepth Is Nothing Then
                YdepthCAP(1) = HP.Z - (HP.Lfree + HP.Lfix) * Math.Sin(HP.Angle * Math.PI / 180.0)
            Else
                YdepthCAP(1) = Ydepth(Ydepth.GetUpperBound(0))
            End If

            ' The same two-element Efficiency array is refilled for each line, and each draw call
            ' comes before the next overwrite.
            If DrawMyResults(26) Then   'PUSHOUT GEO STRENGTH
                ' The applied load is drawn by magnitude, so a tension load plots on the positive
                ' axis like the tension capacities.
                Efficiency(0) = Math.Abs(RES.Fx(MyN))
                Efficiency(1) = Efficiency(0)
                Draw_NewSingleArrayGraph(g, Efficiency, YdepthCAP, 1.0, MyGraph, DrawResultsSettings(26),
                                     MyGraph.ScaleX, MyX, Xo, Yo, True, "", 2, Brushes.LightBlue, False, MyGraph, 2, MyFont)
            End If

            If DrawMyResults(37) Then   'PUSHOUT STRUCTURAL
                Efficiency(0) = Math.Abs(RES.PallSTR(MyN))
                Efficiency(1) = Efficiency(0)
                Draw_NewSingleArrayGraph(g, Efficiency, YdepthCAP, 1.0, MyGraph, DrawResultsSettings(37),
                                         MyGraph.ScaleX, MyX, Xo, Yo, True, "", 2, Brushes.LightBlue, False, MyGraph, 2, MyFont)
            End If
            If DrawMyResults(38) Then   'PUSHOUT STRUCTURAL
                Efficiency(0) = Math.Abs(RES.PultSTR(MyN))
                Efficiency(1) = Efficiency(0)
                Draw_NewSingleArrayGraph(g, Efficiency, YdepthCAP, 1.0, MyGraph, DrawResultsSettings(38),
                                         MyGraph.ScaleX, MyX, Xo, Yo, True, "", 2, Brushes.LightBlue, False, MyGraph, 2, MyFont)
            End If


        End Sub


        ''' <summary>
        ''' Draws the SETTLEMENT vs PY curve
        ''' </summary>
        ''' <param name="AddYtitle">DOES THE YTITLE FOR MULTIPLE CASES - PROVIDES ROOM FOR THE Y-TITLE</param>
        Public Shared Sub DrawSettlementPY_Graph(ByRef MyN As Integer, ByRef g As System.Drawing.Graphics, MyInfo As MODprojectInfo.ProjectInformation,
                                    ByRef SCLy As Double, ByRef Ymax As Double,
                            ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Drawing.Font, ByRef MyFont As Drawing.Font,
                                    ByRef MyWidth As Integer, ByRef MyGS As GraphSetting, ByRef DS As DesignSection,
                                    ByRef MyHeight As Integer, AddYtitle As Integer, ByRef HP As Helical_Pile, ByRef RES As HelicalPileResults)
            '*******************************************************************************************************
            Dim MyGraph As New GraphSetting
            Dim Ydepth() As Double
            Dim Yo_Surface As Integer

            Dim Xstart As Double
            Dim MyX, MyY As Integer
            Dim MyPen As Pen
            ' Any runtime error jumps to the end, leaving the rest of the panel undrawn. This
            ' includes indexing RES.PYresponse when it is Nothing.
            On Error GoTo Continue_NextPart

            'SET THE MAXIMUM TO PREVENT LARGE SPACE FOR YTITLE
            Dim Ymax_Draw As Double = 4.0
            ' The settlement axis runs from 0 to the value from SettlementPY_ReturnYmax for this
            ' case, capped at 4 units.
            Ymax_Draw = Math.Min(SettlementPY_ReturnYmax(MyN, DS, RES), Ymax_Draw)

            '- GRAPH Z verse Pcap
            Dim ScaleY As Double
            Dim Xtitle As String
            Dim AllowableSettlement As Double
            Xtitle = "Compression P"
            Dim MyVALUE As Double = Mod_Math.Array_FindMax(RES.PYresponse(MyN).P)
            Dim MaxD = MyVALUE
            ' Capacity values may exceed the response's peak by at most 25 percent. A peak of 100
            ' with capacity 300 gives min(300, 125) = 125, and after that the applied load and the
            ' peak P can only raise it.
            MyVALUE = 1.25 * MyVALUE
            If RES.Fx(MyN) >= 0.0 Then   'COMP PILE
                MaxD = Mod_Math.Array_FindMax(RES.FdepthCOMP)
                MaxD = Math.Max(MaxD, RES.PultGEO(MyN))
                MaxD = Math.Min(MaxD, MyVALUE)
                ' The ultimate capacity widens the range only when both the ultimate (41) and
                ' capacity (28) flags are on. And evaluates both flags.
                If DrawMyResults(41) And DrawMyResults(28) Then MaxD = Math.Max(MaxD, Mod_Math.Array_FindMax(RES.FdepthCOMP_ULT))
                MaxD = Math.Max(MaxD, RES.Fx(MyN))
            Else
                Xtitle = "Tension T"
                MaxD = Mod_Math.Array_FindMax(RES.FdepthTEN)
                MaxD = Math.Min(MaxD, MyVALUE)
                MaxD = Math.Max(MaxD, Math.Abs(RES.Fx(MyN)))

            End If
            MaxD = Math.Max(MaxD, Mod_Math.Array_FindMax(RES.PYresponse(MyN).P))

            If DrawMyResults(37) Then MaxD = Math.Max(MaxD, RES.PallSTR(MyN))    'design hmax
            If DrawMyResults(38) Then MaxD = Math.Max(MaxD, RES.PultSTR(MyN))  'ultimate strength

            MyGraph.Xmax = MaxD
            MyGraph.Xmin = 0.0
            MyGraph.MajorGridX = 10.0
            MyGraph.MinorGridX = 5.0

            Dim ConvTo As Double
            ' Load steps are as in the depth panel. The settlement grid ends at major 1.0, with
            ' minor 0.25 for system 1 or 0.5 for system 2 and above.
            Select Case MyInfo.UnitSystem
                Case 1   'METRIC
                    Xstart = 0.0
                    MyGraph.MajorGridX = 10.0
                    MyGraph.MinorGridX = 5.0
                    MyGraph.MinorGridY = 0.25
                    MyGraph.MajorGridY = 1.0
                Case Is >= 2   'ENGLISH
                    Xstart = 0.0

                    MyGraph.MajorGridX = 50.0
                    MyGraph.MinorGridX = 10.0
                    ConvTo = UnitConvert(1).Dx / UnitConvert(MyInfo.UnitSystem - 1).Dx
                    MyGraph.MajorGridY = 2.5 * ConvTo
                    MyGraph.UseMinorGridY = If(0.5 * ConvTo = 0, False, True)
                    MyGraph.MinorGridY = 0.5
                    MyGraph.MajorGridY = 1.0
            End Select

            'make the maximum always greater than or equal to the range
            MyGraph.Xmax = Int(MaxD / MyGraph.MinorGridX) * MyGraph.MinorGridX
            ' Rounds up to the minor step, as in the depth panel.
            If MyGraph.Xmax < MaxD Then
                MyGraph.Xmax += MyGraph.MinorGridX
            End If

            '- Make the MyHeight only as big as it needs to be for the graph
            MyHeight = Math.Max(MyHeight, (HP.Lfree + HP.Lfix) * MyGS.ScaleY)

            ' Before this line, MyHeight (ByRef) was raised to at least the pile length in pixels
            ' on MyGS.ScaleY. That height fixes the settlement scale below. The loop is the same
            ' grid doubling as in the depth panel.
            Do While (MaxD - Xstart) / MyGraph.MajorGridX > 5
                MyGraph.MajorGridX *= 2.0
                MyGraph.MinorGridX *= 2.0
                If -Int(Math.Abs(Xstart / MyGraph.MajorGridX)) * MyGraph.MajorGridX <> Xstart Then
                    Xstart = -Int(Math.Abs(Xstart / MyGraph.MajorGridX)) * MyGraph.MajorGridX - MyGraph.MajorGridX
                Else
                    Xstart = -Int(Math.Abs(Xstart / MyGraph.MajorGridX)) * MyGraph.MajorGridX
                End If

                If Int(MaxD / MyGraph.MajorGridX) * MyGraph.MajorGridX <> MaxD Then
                    MaxD = Int(MaxD / MyGraph.MajorGridX) * MyGraph.MajorGridX + MyGraph.MajorGridX
                Else
                    MaxD = Int(MaxD / MyGraph.MajorGridX) * MyGraph.MajorGridX
                End If
            Loop

            'MAKE THE SCALE ACCURATELY REFLECT THE DEPTH
            MyGraph.Xmax = (Math.Abs((MyGraph.Xmax - MyGraph.Xmin) / MyGraph.MajorGridX) -
                                          Int((MyGraph.Xmax - MyGraph.Xmin) / MyGraph.MajorGridX)) * MyGraph.MajorGridX + MyGraph.Xmax

            MyGraph.XaxisPen = New Pen(Color.Black)
            MyGraph.XaxisPen.Width = 1
            MyGraph.UseAutoScale = False
            MyGraph.MajorGridPenX = New Pen(Color.DarkGray)
            MyGraph.MajorGridPenX.Width = 1.0!
            MyGraph.MajorGridPenY = New Pen(Color.LightGray)
            MyGraph.MajorGridPenY.Width = 1.0!
            MyGraph.MinorGridPenX = New Pen(Color.LightGray)
            MyGraph.MinorGridPenX.Width = 1.0!
            MyGraph.MinorGridPenY = New Pen(Color.DarkGray)
            MyGraph.MinorGridPenY.Width = 1.0!
            MyGraph.LegendLocate = 3
            MyGraph.ShowLegend = True
            MyGraph.TickSizeX = 8
            MyGraph.TickSizeY = 10
            MyGraph.UseMajorGridX = True
            MyGraph.UseMajorGridY = True
            MyGraph.UseMajorTickX = True
            MyGraph.UseMajorTickY = True
            MyGraph.UseMinorGridX = False
            MyGraph.UseMinorGridY = False
            MyGraph.UseMinorTickX = True
            MyGraph.UseMinorTickY = True

            MyGraph.ReverseY = True
            MyGraph.Xtitle = Xtitle & " (" & MyInfo.UnitF & ")"
            ' The whole Ymax_Draw range fits MyHeight. For example, 400 pixels over 4 units gives
            ' 100 pixels per unit of settlement.
            ScaleY = MyHeight / Ymax_Draw
            MyGraph.ScaleY = ScaleY
            MyGraph.UseAutoScale = False


            MyGraph.ReverseX = False
            MyGraph.Ymax = Ymax_Draw    'MAKE IT SO THE GRAPH IS LIMITED
            MyGraph.Ymin = 0.0
            MyGraph.CustomLocateZeroX = True
            MyGraph.Ytitle = "Settlement (" & MyInfo.UnitD & ")"


            '-Draw all other graphs to the right of the last one
            '- The lasttest x value, add the width
            MyX = Xo + (DS.ProjectInfo.Right - MyGS.Xmin) * MyGS.ScaleX - 30
            ' MyHeight is reset to the pile length on SCLy after the scale is fixed. Because it is
            ' passed ByRef, the caller receives this value.
            MyHeight = (HP.Lfix + HP.Lfree) * SCLy
            ' Horizontal placement matches the depth panel, so both use the same column.
            MyX -= MyWidth    'make space for the pileup graph
            MyY = Yo + (MyInfo.Top - HP.Z) * SCLy
            MyGraph.CustomLocation.X = MyX
            MyGraph.CustomLocation.Y = MyY


            MyGraph.ReverseY = False
            MyGraph.ScaleX = MyWidth / (MyGraph.Xmax - MyGraph.Xmin)
            ' AddYtitle lifts the load axis that many extra pixels above the pile head row.
            DrawXAxis(g, MyX, MyY - 20 - AddYtitle, MyGraph, MyFontTitle, MyFont)
            ' The Y axis starts at the pile head point. The curves below pass MyY rather than Yo
            ' as their vertical origin, unlike the depth panel.
            DrawYAxis(g, MyX, MyY, MyGraph, MyFontTitle, MyFont, 2)

            Dim I As Integer, J As Integer
            Dim Xvalue As Double
            Dim MyLABELAddXLocation As Integer
            ' Criteria curves are optional. A missing PYcriteria skips this block, and a missing
            ' PY list for this case jumps past it to the response curve.
            If Not RES.PYcriteria Is Nothing Then
                If RES.PYcriteria(MyN).PY Is Nothing Then GoTo SkipPY
                Dim CheckData As New DataSeriesSettings
                CheckData.MarkStyle = 0
                CheckData.UseLine = True
                ' PY(J) is paired by index with the global PileSettlementCriteria(J), which must
                ' have at least as many entries. Only criteria that are both visible and active
                ' are drawn.
                For J = 0 To RES.PYcriteria(MyN).PY.GetUpperBound(0)
                    If PileSettlementCriteria(J).IsVisible And PileSettlementCriteria(J).IsActive Then
                        ' CheckData is shared across iterations, so its style is reset from each
                        ' criterion's color on every pass. This also clears the Cross marker set
                        ' for the previous criterion.
                        DefaultSingleDataSeriesSettings(CheckData, PileSettlementCriteria(J).MyColor)
                        CheckData.MarkStyle = 0
                        CheckData.ForeColor = PileSettlementCriteria(J).MyColor
                        CheckData.MyPen.Color = PileSettlementCriteria(J).MyColor
                        CheckData.FillSeries = False

                        CheckData.CustomType = CurveFitDataType.No_A_Graph
                        ' Each criterion is drawn as a plain line, with load on X and settlement
                        ' on Y.
                        Draw_NewSingleArrayGraph(g, RES.PYcriteria(MyN).PY(J).P, RES.PYcriteria(MyN).PY(J).y, 1.0, MyGraph, CheckData,
                                                  MyGraph.ScaleX, MyX, Xo, MyY, False, "", 2, Brushes.LightBlue, False, MyGraph, 2, MyFont)
                        '- Add a marker for PULT
                        If RES.PYcriteria(MyN).HasPult(J) Then
                            ' Draws a size-5 cross at the criterion's ultimate load and
                            ' settlement, labelled with its name between line breaks and with load
                            ' and settlement units.
                            CheckData.MarkStyle = SeriesMarkerType.Cross
                            CheckData.MarkSize = 5
                            Dim MyLabel As String = VbCrLf & PileSettlementCriteria(J).Name & VbCrLf
                            Draw_NewSingleMarker(g, RES.PYcriteria(MyN).Pult(J), RES.PYcriteria(MyN).yUlt(J), 1.0, MyGraph, CheckData,
                                                  MyGraph.ScaleX, MyX, Xo, MyY, False, MyInfo.UnitF, 0, MyInfo.UnitD, MyGraph, 2, MyFont, True, MyLabel)
                        End If
                    End If
                Next

                '- ADD A DASHED LINE TO THE DESIGN CAPACITY VALUE
                If RES.PYcriteria(MyN).PallGEO > 0.0 Then
                    Dim MyLabel As String = VbCrLf & "      Design capacity"
                    ' The design-capacity marker uses CheckData as the loop left it, so its style
                    ' follows the last criterion drawn, or the initial plain-line settings if none
                    ' was.
                    Draw_NewSingleMarker(g, RES.PYcriteria(MyN).PallGEO, RES.PYcriteria(MyN).yALLGEO, 1.0, MyGraph, CheckData,
                                                  MyGraph.ScaleX, MyX, Xo, MyY, False, MyInfo.UnitF, 0, MyInfo.UnitD, MyGraph, 2, MyFont, True, MyLabel)
                End If
            End If

' The load-settlement response is drawn with style 24 whether or not any criteria were drawn.
SkipPY:

            '- DRAW THE PY RESPONSE
            Draw_NewSingleArrayGraph(g, RES.PYresponse(MyN).P, RES.PYresponse(MyN).y, 1.0, MyGraph, DrawResultsSettings(24),
                                     MyGraph.ScaleX, MyX, Xo, MyY, False, "", 2, Brushes.LightBlue, False, MyGraph, 2, MyFont)
            Dim Yend As Integer = MyY - MyGraph.ScaleY * MyGraph.Ymax

CheckPullOut:
            ' YdepthCAP(0) stays 0 from ReDim, so each structural line runs at constant load from
            ' zero settlement to the response's last settlement.
            Dim Efficiency(), YdepthCAP(), Ydepth_dxf() As Double
            ReDim Efficiency(1)
            ReDim YdepthCAP(1)
            If DrawMyResults(37) Then   'PUSHOUT STRUCTURAL
                Efficiency(0) = Math.Abs(RES.PallSTR(MyN))
                Efficiency(1) = Efficiency(0)
                YdepthCAP(1) = RES.PYresponse(MyN).y(RES.PYresponse(MyN).y.GetUpperBound(0))
                Draw_NewSingleArrayGraph(g, Efficiency, YdepthCAP, 1.0, MyGraph, DrawResultsSettings(37),
                                         MyGraph.ScaleX, MyX, Xo, MyY, False, "", 0, Brushes.LightBlue, False, MyGraph, 2, MyFont)

            End If
            ' The ultimate structural line reuses both arrays, overwriting the values just passed
            ' to the previous draw.
            If DrawMyResults(38) Then   'PUSHOUT STRUCTURAL
                Efficiency(0) = Math.Abs(RES.PultSTR(MyN))
                Efficiency(1) = Efficiency(0)
                YdepthCAP(1) = RES.PYresponse(MyN).y(RES.PYresponse(MyN).y.GetUpperBound(0))
                Draw_NewSingleArrayGraph(g, Efficiency, YdepthCAP, 1.0, MyGraph, DrawResultsSettings(38),
                                         MyGraph.ScaleX, MyX, Xo, MyY, False, "", 0, Brushes.LightBlue, False, MyGraph, 2, MyFont)
            End If

' Error target: an error anywhere above ends the sub with whatever was already drawn.
Continue_NextPart:

        End Sub


    End Class

End Module
