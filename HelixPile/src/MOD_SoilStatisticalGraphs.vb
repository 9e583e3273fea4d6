' Draws soil parameter estimates with System.Drawing: columns of estimated values plotted against
' elevation or depth, a legend box, and histograms of one value distribution with fitted normal
' and cumulative curves. Styling is shared state. SetDSETS builds DSETS and MyListRef from the
' same equation list, so a position in one matches a position in the other, and it must run before
' any legend or point drawing that indexes DSETS. DrawOnDS and DrawCustomForReport lay columns out
' left to right, each through DrawDepthGraph, which sizes the x axis from the data limits and
' hands each matching distribution set to DrawDepthGraphPointGraph.
Imports System.Drawing.Drawing2D
Imports ZedGraph

Module MOD_SoilStatisticalGraphs
    ''' <summary>
    ''' Every member is Shared, so the colours, flags and series styles below form one process-wide
    ''' configuration, and changing a flag changes every later drawing.
    ''' </summary>
    Public Class SoilStatisticalDrawGraph
        ''' <summary>
        ''' SetDataSeriesSettings picks pen colours by equation-number range: Color_FR for 0 to 999,
        ''' Color_Su for the 1000s, Color_G for the 2000s, Color_E for the 4000s, Color_DR for the
        ''' 5000s, Color_e50 for exactly 6000 and Color_Kreese for 6001 to 6999. The fill colour is
        ''' chosen separately for each equation.
        ''' </summary>
        Public Shared Color_Su As Color = Color.Red
        Public Shared Color_FR As Color = Color.DarkOrange
        Public Shared Color_G As Color = Color.Blue
        Public Shared Color_E As Color = Color.DarkGreen
        Public Shared Color_DR As Color = Color.DarkBlue
        Public Shared Color_e50 As Color = Color.DarkMagenta
        Public Shared Color_Kreese As Color = Color.Magenta

        ''' <summary>
        ''' Holds one style entry per equation, in the order of MyListRef. SetDSETS fills it, and
        ''' DrawLegendBase and DrawDepthGraphPointGraph index it by position. It is Nothing after
        ''' SetDSETS when no set lists any equation.
        ''' </summary>
        Public Shared DSETS As New List(Of DataSeriesSettings)
        ''' <summary>
        ''' Holds equation numbers in the same order as DSETS, so MyListRef.IndexOf(equation) gives
        ''' that equation's DSETS entry; DrawLegendFull relies on this lookup.
        ''' </summary>
        Public Shared MyListRef As New List(Of Integer)
        ''' <summary>
        ''' Each Show_Estimate flag turns one parameter column on in DrawOnDS, where the column's
        ''' ItemType is fixed: Friction 0, Su 1, Density 2, E 4, DR 5, e50 6, kReese 7, OCR 8, BOND
        ''' 9. Only the Friction, Density, Su and E flags also prune legend entries.
        ''' </summary>
        Public Shared Show_Estimate_Density As Boolean = False
        Public Shared Show_Estimate_Friction As Boolean = False
        Public Shared Show_Estimate_Su As Boolean = False
        Public Shared Show_Estimate_E As Boolean = False
        Public Shared Show_Estimate_DR As Boolean = False
        Public Shared Show_Estimate_e50 As Boolean = False
        Public Shared Show_Estimate_kReese As Boolean = False
        Public Shared Show_Estimate_OCR As Boolean = False
        Public Shared Show_Estimate_BOND As Boolean = False
        ''' <summary>
        ''' When set, each plotted point is labelled with its value rounded to three decimals.
        ''' </summary>
        Public Shared Show_PointValues As Boolean = False
        ''' <summary>
        ''' Default legend placement. DrawLegendBase places the box only for 0 and 3; any other
        ''' value leaves it at pixel 0,0. DrawOnDS uses this value unless it is passed a
        ''' non-negative location.
        ''' </summary>
        Public Shared Show_LegendPosition As Integer = 3

        Public Shared Show_Legend As Boolean = True

        ''' <summary>
        ''' Returns True as soon as any Show_Estimate flag is set. Show_PointValues and Show_Legend
        ''' do not count.
        ''' </summary>
        Public Shared Function ResultTobeDisplayed() As Boolean
            If Show_Estimate_Density = True Then Return True
            If Show_Estimate_E = True Then Return True
            If Show_Estimate_Friction = True Then Return True
            If Show_Estimate_Su = True Then Return True
            If Show_Estimate_DR = True Then Return True
            If Show_Estimate_e50 = True Then Return True
            If Show_Estimate_kReese = True Then Return True
            If Show_Estimate_OCR = True Then Return True
            If Show_Estimate_BOND = True Then Return True
            Return False
        End Function
        ''' <summary>
        ''' Lays out one report row: the boring section table at Xo, then optionally the SPT graph
        ''' with its own depth axis, then one column per entry of ListItemsPlot sharing the
        ''' remaining width. All parts use MyLocalGR, so every column shares the boring's elevation
        ''' scale. ListItemsPlot must hold at least one entry, because the remaining width is
        ''' divided by its count.
        ''' </summary>
        Public Shared Sub DrawCustomForReport(ByRef gr As Graphics, ByRef DS As DesignSection, ByRef S As List(Of SoilEstimationSet), ByRef Xo As Integer, ByRef Yo As Integer, ByRef B As Boring, ByRef BoringIndex As Integer, ByRef iSPT As Integer, ByRef MySPT As List(Of SPT_Record), ByRef MyGraphWidth As Integer, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef MyFontC As Font, ByRef AddTitleY As Integer, ByRef ShowTransparentB As Boolean, ByRef TransLevel As Integer, ByRef ListItemsPlot As List(Of Integer), ByRef SoilType As Integer, ByRef Soils As List(Of Soil))
            Dim MyLocalGR As New GraphSetting
            MyLocalGR.TickSizeY = 10
            MyLocalGR.TickSizeYmin = 8
            MyLocalGR.TickSizeX = 10
            MyLocalGR.TickSizeXmin = 8
            MyLocalGR.XaxisPen = Pens.Black
            MyLocalGR.YaxisPen = Pens.Black
            MyLocalGR.MajorGridPenY = Pens.Black
            MyLocalGR.MinorGridPenY = Pens.DarkGray
            MyLocalGR.MajorGridY = 10
            MyLocalGR.MinorGridY = 5
            ' Unit systems above 1 use a finer elevation grid, with major lines every 5 and minor
            ' lines every 1 instead of 10 and 5.
            If DS.ProjectInfo.UnitSystem > 1 Then
                MyLocalGR.MajorGridY = 5
                MyLocalGR.MinorGridY = 1

            End If
            MyLocalGR.UseMajorTickY = True
            MyLocalGR.UseMinorTickY = True
            MyLocalGR.Xmax = DS.ProjectInfo.Right
            MyLocalGR.Xmin = DS.ProjectInfo.Left

            MyLocalGR.Ymax = DS.ProjectInfo.Top
            MyLocalGR.Ymin = DS.ProjectInfo.Bottom
            ' Snaps the elevation range outward to major grid lines. Int floors toward negative
            ' infinity. With a grid of 10, a Top of 103.4 gives 100, which is below Top and is
            ' bumped to 110. A Bottom of -17.2 gives Int(-1.72) = -2, so Ymin becomes -20.
            MyLocalGR.Ymax = Int(MyLocalGR.Ymax / MyLocalGR.MajorGridY) * MyLocalGR.MajorGridY
            If MyLocalGR.Ymax < DS.ProjectInfo.Top Then MyLocalGR.Ymax += MyLocalGR.MajorGridY
            MyLocalGR.Ymin = Int(MyLocalGR.Ymin / MyLocalGR.MajorGridY) * MyLocalGR.MajorGridY
            If MyLocalGR.Ymin > DS.ProjectInfo.Bottom Then MyLocalGR.Ymin -= MyLocalGR.MajorGridY

            ' Pixel rows in this file are computed as Yo + (Ymax - elevation) * ScaleY, so Ymax
            ' sits at row Yo and lower elevations lie further down.
            MyLocalGR.UseAutoScale = True
            MyLocalGR.ReverseY = True
            ' The ScaleY set here is reused by the boring table, the SPT graph and every column.
            ' The height handed over is what lies below Yo, less 20 pixels.
            SetDrawingScales(MyLocalGR, MyWidth, MyHeight - Yo - 20, 20, 0)


            MyLocalGR.Ytitle = DS.ProjectInfo.UnitL
            Dim BoringWidth As Integer = 150
            Dim SPTwidth As Integer = 150

            Dim DistanceFromBoring As Integer = 35

            ' Draws the boring table 150 pixels wide at Xo on the shared elevation scale; the next
            ' part starts 35 pixels to its right.
            DrawDeepEX2D.DrawBoringSectionTableCustomX(gr, B, MyLocalGR, Xo, Yo, ShowTransparentB, TransLevel, MyFont, MyFontC, BoringWidth, Soils, DS.ProjectInfo)

            Dim Xp As Integer = Xo + BoringWidth + DistanceFromBoring
            ' Draws the SPT graph only when a record list exists and iSPT is not negative. It gets
            ' its own Y axis 20 pixels to its left, and the following column starts 35 pixels past
            ' its 150-pixel width.
            If MySPT IsNot Nothing And iSPT >= 0 Then
                DrawYAxis(gr, Xp, Yo, MyLocalGR, MyFontLarge, MyFontLarge, 0)
                Xp += 20
                Dim MyXPOs As Integer = Xp
                MySPT(iSPT).DrawSPTgraph(gr, DS.ProjectInfo, MyLocalGR.ScaleY, MySPT(iSPT).TopEL, Xo, Yo, MyFontLarge, MyFontLarge, SPTwidth, MyLocalGR, DS, AddTitleY, MyXPOs)
                Xp += SPTwidth + 35
            End If


            Dim STARTGraphWidth As Integer = 100
            ' Pixel row of the top of layer 1 of this boring, measured from the depth axis top; the
            ' depth graphs hang from it.
            Dim YTopGR As Integer = Yo + (MyLocalGR.Ymax - B.MyLayers(1).EL) * MyLocalGR.ScaleY
            ' Splits the remaining width evenly, then takes the 35-pixel gap off each share. With
            ' MyWidth 1200, Xp 400 and four items, each column is 200 - 35 = 165 pixels wide.
            STARTGraphWidth = (MyWidth - Xp) / ListItemsPlot.Count
            STARTGraphWidth -= DistanceFromBoring
            ' Each column passes OptDrawDepth False, so points are placed by elevation on the
            ' shared axis. They are filtered to BoringIndex and, when it is positive, to SoilType.
            For Each MyValueType As Integer In ListItemsPlot
                DrawDepthGraph(gr, STARTGraphWidth, S, MyValueType, BoringIndex, DSETS, MyLocalGR, False, True, Xp, YTopGR, Yo, DS.ProjectInfo, MyFontTitle, MyFont, AddTitleY, SoilType)
                Xp += STARTGraphWidth + DistanceFromBoring
            Next

        End Sub
        ''' <summary>
        ''' Draws the enabled parameter columns beside a design section, starting at XPixelStart and
        ''' stepping right by the column width plus 50 pixels, then draws the legend. Nothing is
        ''' drawn when S is empty. Column width is 150 unless MyGraphWidth is positive.
        ''' </summary>
        Public Shared Sub DrawOnDS(ByRef gr As Graphics, ByRef DS As DesignSection, ByRef S As List(Of SoilEstimationSet), ByRef MyLocalGR As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef XPixelStart As Integer, ByRef B As List(Of Boring), ByRef MyGraphWidth As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef AddTitleY As Integer, ByRef SoilTypeIndex As Integer, Optional ByVal MyLegendLocate As Integer = -1)
            If S.Count = 0 Then Exit Sub
            Dim GraphWidth As Integer = 150
            Dim DistancefromLastGraph As Integer = 50
            If MyGraphWidth > 0 Then GraphWidth = MyGraphWidth
            ' The section's horizontal extent in pixels goes into TotalHeight and its vertical
            ' extent into TotalWidht; DrawLegendFull receives them in that order as view width and
            ' view height.
            Dim TotalHeight As Integer = (DS.ProjectInfo.Right - DS.ProjectInfo.Left) * MyLocalGR.ScaleX
            Dim TotalWidht As Integer = (DS.ProjectInfo.Top - DS.ProjectInfo.Bottom) * MyLocalGR.ScaleY
            Dim Xgraph As Integer = XPixelStart
            ' Points are filtered to the section's own boring, DS.BoringIndex. The top of that
            ' boring's layer 1 gives the pixel row the columns hang from.
            Dim MMyI As Integer = DS.BoringIndex
            Dim YPixelDraw As Integer = Yo + (MyLocalGR.Ymax - B(MMyI).MyLayers(1).EL) * MyLocalGR.ScaleY
            ' The order of these blocks fixes the column order: DR, Density, Friction, Su, E, e50,
            ' kReese, OCR, BOND. The DR column's x maximum is forced to 100 through MaxValue.
            If Show_Estimate_DR Then
                DrawDepthGraph(gr, GraphWidth, S, 5, BoringIndex:=MMyI, DD:=DSETS, MyGR:=MyLocalGR, OptDrawDepth:=False, OptSetScaleToAllBorings:=True, XPixelDraw:=Xgraph, YPixelDraw:=YPixelDraw, Yo:=Yo, MyI:=DS.ProjectInfo, MyFontTitle:=MyFontTitle, MyFont:=MyFont, AddTitleY:=AddTitleY, SoilIndex:=SoilTypeIndex, MaxValue:=100)
                Xgraph += GraphWidth + DistancefromLastGraph
            End If
            If Show_Estimate_Density Then
                DrawDepthGraph(gr, GraphWidth, S, 2, BoringIndex:=MMyI, DD:=DSETS, MyGR:=MyLocalGR, OptDrawDepth:=False, OptSetScaleToAllBorings:=True, XPixelDraw:=Xgraph, YPixelDraw:=YPixelDraw, Yo:=Yo, MyI:=DS.ProjectInfo, MyFontTitle:=MyFontTitle, MyFont:=MyFont, AddTitleY:=AddTitleY, SoilIndex:=SoilTypeIndex)
                Xgraph += GraphWidth + DistancefromLastGraph
            End If
            If Show_Estimate_Friction Then
                DrawDepthGraph(gr, GraphWidth, S, 0, BoringIndex:=MMyI, DD:=DSETS, MyGR:=MyLocalGR, OptDrawDepth:=False, OptSetScaleToAllBorings:=True, XPixelDraw:=Xgraph, YPixelDraw:=YPixelDraw, Yo:=Yo, MyI:=DS.ProjectInfo, MyFontTitle:=MyFontTitle, MyFont:=MyFont, AddTitleY:=AddTitleY, SoilIndex:=SoilTypeIndex)
                Xgraph += GraphWidth + DistancefromLastGraph
            End If
            If Show_Estimate_Su Then
                DrawDepthGraph(gr, GraphWidth, S, 1, BoringIndex:=MMyI, DD:=DSETS, MyGR:=MyLocalGR, OptDrawDepth:=False, OptSetScaleToAllBorings:=True, XPixelDraw:=Xgraph, YPixelDraw:=YPixelDraw, Yo:=Yo, MyI:=DS.ProjectInfo, MyFontTitle:=MyFontTitle, MyFont:=MyFont, AddTitleY:=AddTitleY, SoilIndex:=SoilTypeIndex)
                Xgraph += GraphWidth + DistancefromLastGraph
            End If
            If Show_Estimate_E Then
                DrawDepthGraph(gr, GraphWidth, S, 4, BoringIndex:=MMyI, DD:=DSETS, MyGR:=MyLocalGR, OptDrawDepth:=False, OptSetScaleToAllBorings:=True, XPixelDraw:=Xgraph, YPixelDraw:=YPixelDraw, Yo:=Yo, MyI:=DS.ProjectInfo, MyFontTitle:=MyFontTitle, MyFont:=MyFont, AddTitleY:=AddTitleY, SoilIndex:=SoilTypeIndex)
                Xgraph += GraphWidth + DistancefromLastGraph
            End If


            If Show_Estimate_e50 Then
                DrawDepthGraph(gr, GraphWidth, S, 6, BoringIndex:=MMyI, DD:=DSETS, MyGR:=MyLocalGR, OptDrawDepth:=False, OptSetScaleToAllBorings:=True, XPixelDraw:=Xgraph, YPixelDraw:=YPixelDraw, Yo:=Yo, MyI:=DS.ProjectInfo, MyFontTitle:=MyFontTitle, MyFont:=MyFont, AddTitleY:=AddTitleY, SoilIndex:=SoilTypeIndex)
                Xgraph += GraphWidth + DistancefromLastGraph
            End If
            If Show_Estimate_kReese Then
                DrawDepthGraph(gr, GraphWidth, S, 7, BoringIndex:=MMyI, DD:=DSETS, MyGR:=MyLocalGR, OptDrawDepth:=False, OptSetScaleToAllBorings:=True, XPixelDraw:=Xgraph, YPixelDraw:=YPixelDraw, Yo:=Yo, MyI:=DS.ProjectInfo, MyFontTitle:=MyFontTitle, MyFont:=MyFont, AddTitleY:=AddTitleY, SoilIndex:=SoilTypeIndex)
                Xgraph += GraphWidth + DistancefromLastGraph
            End If
            If Show_Estimate_OCR Then
                DrawDepthGraph(gr, GraphWidth, S, 8, BoringIndex:=MMyI, DD:=DSETS, MyGR:=MyLocalGR, OptDrawDepth:=False, OptSetScaleToAllBorings:=True, XPixelDraw:=Xgraph, YPixelDraw:=YPixelDraw, Yo:=Yo, MyI:=DS.ProjectInfo, MyFontTitle:=MyFontTitle, MyFont:=MyFont, AddTitleY:=AddTitleY, SoilIndex:=SoilTypeIndex)
                Xgraph += GraphWidth + DistancefromLastGraph
            End If
            If Show_Estimate_BOND Then
                DrawDepthGraph(gr, GraphWidth, S, 9, BoringIndex:=MMyI, DD:=DSETS, MyGR:=MyLocalGR, OptDrawDepth:=False, OptSetScaleToAllBorings:=True, XPixelDraw:=Xgraph, YPixelDraw:=YPixelDraw, Yo:=Yo, MyI:=DS.ProjectInfo, MyFontTitle:=MyFontTitle, MyFont:=MyFont, AddTitleY:=AddTitleY, SoilIndex:=SoilTypeIndex)
                Xgraph += GraphWidth + DistancefromLastGraph
            End If
            ' MyLegendLocate overrides Show_LegendPosition only when it is zero or more; the
            ' default of -1 keeps the shared setting.
            If Show_Legend Then
                Dim LOC As Integer = Show_LegendPosition
                If MyLegendLocate >= 0 Then LOC = MyLegendLocate
                DrawLegendFull(gr, S, Xo, Yo, MyLocalGR, DSETS, TotalHeight, TotalWidht, LOC)
            End If
        End Sub
        ''' <summary>
        ''' Builds the legend's entry list. It starts with every equation used in S, drops those
        ''' that belong to a hidden Friction, Density, Su or E column, and converts the rest to
        ''' DSETS positions through MyListRef. Equations of the other parameter kinds stay listed
        ''' even when their column is off. Nothing is drawn when no equation remains.
        ''' </summary>
        Public Shared Sub DrawLegendFull(ByRef gr As Graphics, ByRef S As List(Of SoilEstimationSet), ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyLocalGR As GraphSetting, ByRef MyDS As List(Of DataSeriesSettings), ByRef MyViewWidth As Integer, ByRef MyViewHeight As Integer, ByRef MyLegendLocate As Integer)
            Dim EqList As New List(Of Integer) : EqList = SetListOfEquations(S)
            If EqList.Count = 0 Then Exit Sub

' Removing from EqList inside a For Each over it would break the enumeration, so the scan restarts
' from this label after each removal. It ends once a full pass removes nothing.
Chk:
            For Each EQEQEQ As Integer In EqList
                If Not Show_Estimate_Friction Then
                    If SoilEquationReferenceList.ReturnListOfFrictionEquations.Contains(EQEQEQ) Then
                        EqList.Remove(EQEQEQ)
                        GoTo CHK
                    End If
                End If
                If Not Show_Estimate_Density Then
                    If SoilEquationReferenceList.ReturnListOfDensityEquations.Contains(EQEQEQ) Then
                        EqList.Remove(EQEQEQ)
                        GoTo CHK
                    End If
                End If
                If Not Show_Estimate_Su Then
                    If SoilEquationReferenceList.ReturnListOfSuEquations.Contains(EQEQEQ) Then
                        EqList.Remove(EQEQEQ)
                        GoTo CHK
                    End If
                End If

                If Not Show_Estimate_E Then
                    If SoilEquationReferenceList.ReturnListOfElasticityEquations.Contains(EQEQEQ) Then
                        EqList.Remove(EQEQEQ)
                        GoTo CHK
                    End If
                End If
            Next
            If EqList.Count = 0 Then Exit Sub

            Dim ListnRef As New List(Of Integer)
            ' Skips equations missing from MyListRef, so the legend shows only equations that were
            ' present when SetDSETS last ran.
            For Each EQQ As Integer In EqList
                Dim Index As Integer = MyListRef.IndexOf(EQQ)
                If Index >= 0 Then ListnRef.Add(Index)
            Next

            DrawLegendBase(gr, Xo, Yo, MyLocalGR, MyDS, MyViewWidth, MyViewHeight, ListnRef, MyLegendLocate)
        End Sub
        ''' <summary>
        ''' Draws a white box with a 2-pixel black border and one row per entry of LEQ; each row is
        ''' a mark in the series style followed by its title. LEQ holds positions in MyD, not
        ''' equation numbers.
        ''' </summary>
        Public Shared Sub DrawLegendBase(ByRef g As Graphics, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByRef MyD As List(Of DataSeriesSettings), ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef LEQ As List(Of Integer), ByRef MyLegendLocate As Integer)
            Dim MyPen As System.Drawing.Pen = New Drawing.Pen(System.Drawing.Color.Black)
            Dim MyFontRegular As System.Drawing.Font = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular)
            Dim BlackBrushRegular As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
            Dim WhiteBrushRegular As New System.Drawing.SolidBrush(System.Drawing.Color.White)

            Dim ix As Integer
            Dim BoxLeft As Integer
            Dim BoxTop As Integer


            Dim LegendWidth As Integer = 0
            ' Box width is the widest title plus 30 pixels for the mark, with a minimum of 60.
            ' Height is 1.2 line heights per entry plus 10, so three entries with a 12-pixel line
            ' give 3 * 12 * 1.2 + 10 = 53 pixels.
            For ix = 0 To LEQ.Count - 1

                LegendWidth = Math.Max(LegendWidth, g.MeasureString(MyD(LEQ(ix)).Title, MyFontSmall).Width + 30)

            Next

            LegendWidth = Math.Max(LegendWidth, 60)
            Dim LegendHeight As Integer = (LEQ.Count) * MyFontSmall.GetHeight(g) * 1.2 + 10

            ' Both handled locations put the box 50 pixels in from the view's right edge. With Y
            ' reversed, 0 puts it 60 pixels below Yo and 3 puts it 60 pixels above the bottom.
            ' Otherwise 0 puts it at MyHeight + 10, and 3 ends it 10 pixels above Yo.
            Select Case MyLegendLocate
                Case 0
                    BoxLeft = Xo + MyWidth - LegendWidth - 50
                    If MyG.ReverseY = True Then
                        BoxTop = Yo + 60
                    Else
                        BoxTop = Yo + (MyHeight - Yo) + 10
                    End If

                Case 3
                    BoxLeft = Xo + MyWidth - LegendWidth - 50
                    If MyG.ReverseY = True Then
                        BoxTop = Yo + MyHeight - 60 - LegendHeight
                    Else
                        BoxTop = Yo - LegendHeight - 10
                    End If
            End Select

            MyPen.Width = 2
            g.FillRectangle(WhiteBrushRegular, BoxLeft, BoxTop, LegendWidth, LegendHeight)
            g.DrawRectangle(MyPen, BoxLeft, BoxTop, LegendWidth, LegendHeight)
            MyPen.Dispose()

            ' Places each mark 15 pixels into the box and 5 pixels below its row's top, and starts
            ' the title 30 pixels in. Rows advance by 1.2 line heights, matching the height
            ' reserved above.
            Dim xSymbol As Integer = BoxLeft + 15
            Dim ySymbol As Integer = BoxTop + 5
            Dim xText As Integer = BoxLeft + 25

            Dim dataIndex As Integer
            For ix = 0 To LEQ.Count - 1
                dataIndex = LEQ(ix)
                MyPen = MyD(dataIndex).MyPen

                DrawSimpleMark(g, xSymbol, ySymbol + 5, MyD(dataIndex).MarkStyle, MyD(dataIndex).UseBackColor, MyD(dataIndex).MarkSize, MyD(dataIndex).MyPen, MyD(dataIndex).MyFillBrush, Nothing)

                g.DrawString(MyD(dataIndex).Title, MyFontSmall, BlackBrushRegular, xText + 5, ySymbol)
                ySymbol = ySymbol + MyFontSmall.GetHeight(g) * 1.2
            Next
            MyFontRegular.Dispose()
            BlackBrushRegular.Dispose()
            WhiteBrushRegular.Dispose()


        End Sub
        ''' <summary>
        ''' Rebuilds the shared styles and the equation list from the same estimation sets. Both
        ''' come from SetListOfEquations, which keeps DSETS and MyListRef in step. Call it whenever
        ''' S changes and before drawing.
        ''' </summary>
        Public Shared Sub SetDSETS(ByRef S As List(Of SoilEstimationSet))
            DSETS = SetDataSeriesSettings(S)
            MyListRef = SetListOfEquations(S)
        End Sub
        ''' <summary>
        ''' Gives each equation in S one style: a title from its reference description, a pen in its
        ''' range colour, a mark shape from its number and a fill colour from ReturnFillKnownColor.
        ''' Returns Nothing, not an empty list, when there are no equations.
        ''' </summary>
        Public Shared Function SetDataSeriesSettings(ByRef S As List(Of SoilEstimationSet)) As List(Of DataSeriesSettings)
            Dim EQList As New List(Of Integer)
            EQList = SetListOfEquations(S)
            If EQList.Count = 0 Then Return Nothing
            Dim myL As New List(Of DataSeriesSettings)
            For Each EQ As Integer In EQList
                Dim MyDED As DataSeriesSettings
                MyDED.Title = SoilEquationReferenceList.ReturnReferenceDescription(EQ)
                MyDED.UseBackColor = True
                MyDED.MarkSize = 10
                Dim COlorOffset As Integer
                If EQ >= 2000 And EQ <= 2999 Then
                    MyDED.BackColor = Color_G
                    MyDED.MyPen = New Pen(Color_G)
                    COlorOffset = 2000
                ElseIf EQ >= 0 And EQ <= 999 Then
                    MyDED.BackColor = Color_FR
                    MyDED.MyPen = New Pen(Color_FR)
                    COlorOffset = 0
                ElseIf EQ >= 1000 And EQ <= 1999 Then
                    MyDED.BackColor = Color_Su
                    MyDED.MyPen = New Pen(Color_Su)
                    COlorOffset = 1000
                ElseIf EQ >= 4000 And EQ <= 4999 Then
                    MyDED.BackColor = Color_E
                    MyDED.MyPen = New Pen(Color_E)
                    COlorOffset = 4000
                ElseIf EQ >= 5000 And EQ <= 5999 Then
                    MyDED.BackColor = Color_DR
                    MyDED.MyPen = New Pen(Color_DR)
                    COlorOffset = 4998
                ElseIf EQ = 6000 Then
                    MyDED.BackColor = Color_e50
                    MyDED.MyPen = New Pen(Color_e50)
                    COlorOffset = 6002
                ElseIf EQ >= 6001 And EQ <= 6999 Then
                    MyDED.BackColor = Color_Kreese
                    MyDED.MyPen = New Pen(Color_Kreese)
                    COlorOffset = 6000
                End If
                ' Mark shapes cycle through 1 to 6 within each range: take the number minus the
                ' range offset plus 1, reduce it modulo 7 with Int, and turn 0 into 1. For 1005
                ' that gives 6; 1006 gives 7, which reduces to 0 and then becomes 1. The offsets
                ' 4998 and 6002 shift the start: 5000 gives 3, and 6000 gives -1, which Int(-1/7)
                ' = -1 turns into -1 + 7 = 6.
                MyDED.MarkStyle = EQ - COlorOffset + 1
                MyDED.MarkStyle = MyDED.MarkStyle - Int(MyDED.MarkStyle / 7) * 7
                If MyDED.MarkStyle > 7 Then MyDED.MarkStyle = 1
                If MyDED.MarkStyle = 0 Then MyDED.MarkStyle = 1

                ' The fill colour replaces the range colour set above with a KnownColor chosen by
                ' the equation number, so each equation gets its own fill while the pen keeps the
                ' range colour.
                Dim dcolorNEW As Integer = ReturnFillKnownColor(EQ)
                MyDED.BackColor = Drawing.Color.FromKnownColor(dcolorNEW)
                MyDED.MyFillBrush = New SolidBrush(MyDED.BackColor)
                myL.Add(MyDED)
            Next
            Return myL
        End Function
        ''' <summary>
        ''' Maps an equation number to a colour by its position in the KnownColor enumeration with
        ''' Transparent left out. Mod wraps numbers past the end and Math.Abs handles negatives, so
        ''' numbers that differ by the list's length share a colour.
        ''' </summary>
        Private Shared Function ReturnFillKnownColor(ByVal EQ As Integer) As KnownColor
            Dim MyColors As New List(Of KnownColor)
            For Each KC As KnownColor In System.Enum.GetValues(GetType(KnownColor))
                If KC <> KnownColor.Transparent Then MyColors.Add(KC)
            Next
            Return MyColors(Math.Abs(EQ) Mod MyColors.Count)
        End Function
        ''' <summary>
        ''' Collects the equation numbers used by every set in S and drops duplicates with
        ''' ListRemoveDuplicates. DSETS and MyListRef are built on the resulting order.
        ''' </summary>
        Public Shared Function SetListOfEquations(ByRef S As List(Of SoilEstimationSet)) As List(Of Integer)
            Dim MyList As New List(Of Integer)
            For Each SET1 As SoilEstimationSet In S
                MyList.AddRange(SET1.ListEq)
            Next
            ListRemoveDuplicates(MyList)

            Return MyList
        End Function
        ''' <summary>
        ''' Draws one parameter column. It sets the x range from the data of ItemType, draws the x
        ''' axis above the column, then plots every distribution set of that ItemType. ScaleX is
        ''' GraphWidth divided by the final range, so the range fills the column width. Nothing is
        ''' drawn when S uses no equation.
        ''' </summary>
        Public Shared Sub DrawDepthGraph(ByRef gr As Graphics, ByRef GraphWidth As Integer, ByRef S As List(Of SoilEstimationSet), ByRef ItemType As Integer, ByRef BoringIndex As Integer, ByRef DD As List(Of DataSeriesSettings), ByRef MyGR As GraphSetting, ByRef OptDrawDepth As Boolean, ByVal OptSetScaleToAllBorings As Boolean, ByRef XPixelDraw As Integer, ByRef YPixelDraw As Integer, ByRef Yo As Integer, ByRef MyI As ProjectInformation, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef AddTitleY As Integer, ByRef SoilIndex As Integer, Optional ByVal MaxValue As Double = -1)

            Dim EQList As New List(Of Integer) : EQList = SetListOfEquations(S)
            If EQList.Count = 0 Then Exit Sub

            Dim CHKBoringindex As Integer = BoringIndex
            If OptSetScaleToAllBorings = True Then CHKBoringindex = -1

            Dim EtaMax As Double = ReturnMaximumGraphLimit(S, ItemType, CHKBoringindex)
            Dim EtaMin As Double = ReturnMinGraphLimit(S, ItemType, CHKBoringindex)
            Dim MajorGridX As Double = SoilEstimateResultsGroup.ReturnStandardDivisionValue(ItemType, MyI)


            ' Rounds the range outward to the parameter's standard division. The maximum always
            ' rises to the next step, so 37 with a step of 10 gives 40 and 40 gives 50. The
            ' minimum floors, so 12.5 gives 10.
            EtaMax = MajorGridX * (Int(EtaMax / MajorGridX) + 1)
            EtaMin = Int(EtaMin / MajorGridX) * MajorGridX
            ' Sets per-parameter floors. ItemType 0 starts no higher than 30; types 5, 6, 7 and 9
            ' start at 0; type 8 starts at 1 with a maximum of at least 2. Type 2 starts no higher
            ' than 100, or in unit systems above 1 no higher than 15 scaled by the ratio of
            ' UnitConvert(1).g to the current system's g.
            Select Case ItemType
                Case 0
                    EtaMin = Math.Min(EtaMin, 30)
                Case 5
                    EtaMin = 0
                Case 6
                    EtaMin = 0
                Case 7
                    EtaMin = 0
                Case 2

                    Dim EtaKpaMax As Double = 100
                    If MyI.UnitSystem > 1 Then
                        EtaKpaMax = 15
                        EtaKpaMax *= UnitConvert(1).g / UnitConvert(MyI.UnitSystem - 1).g
                    End If
                    EtaMin = Math.Min(EtaMin, EtaKpaMax)
                Case 8
                    EtaMin = 1
                    EtaMax = Math.Max(EtaMax, 2)
                Case 9
                    EtaMin = 0
            End Select
            ' A zero maximum becomes 1, so a range starting at 0 is never zero wide when ScaleX is
            ' computed.
            If EtaMax = 0 Then EtaMax = 1

            Dim MyLocalGR As GraphSetting = MyGR
            With MyLocalGR
                .Xmin = EtaMin
                .Xmax = EtaMax
                ' A positive MaxValue replaces the computed maximum; DrawOnDS passes 100 for the
                ' DR column. ScaleX is pixels per unit, so a 150-pixel column from 0 to 100 gives
                ' 1.5.
                If MaxValue > 0 Then .Xmax = MaxValue
                .ScaleX = GraphWidth / (.Xmax - .Xmin)
                .UseMajorGridX = True
                .XaxisPen = New Pen(Color.Black)
                .UseMajorTickX = True
                .UseMinorTickX = True
                .MajorGridX = MajorGridX
                .MinorGridX = MajorGridX / 2
                .XaxisPen = New Pen(Color.Black)
                .XaxisPen.Width = 1
                .UseAutoScale = False
                .MajorGridPenX = New Pen(Color.DarkGray)
                .MajorGridPenX.Width = 1
                .MajorGridPenY = New Pen(Color.LightGray)
                .MajorGridPenY.Width = 1
                .MinorGridPenX = New Pen(Color.LightGray)
                .MinorGridPenX.Width = 1
                .MinorGridPenY = New Pen(Color.DarkGray)
                .MinorGridPenY.Width = 1
                .TickSizeX = 8
                .TickSizeY = 10

                ' ItemType 0 gets minor grid lines every 1 unit instead of every half major step.
                If ItemType = 0 Then .MinorGridX = 1
                .Xtitle = SoilEstimateResultsGroup.ReturnDescription(ItemType, MyI)

                Dim YPixelX As Integer = YPixelDraw
                ' The x axis sits 40 pixels plus AddTitleY above YPixelDraw, the row the column
                ' hangs from.
                DrawXAxis(gr, XPixelDraw, YPixelX - 40 - AddTitleY, MyLocalGR, MyFontTitle, MyFont)
                ' Plots every distribution set of every estimation set that has this ItemType.
                ' EQList maps equation numbers to positions in DD, so DD must have been built from
                ' the same S.
                For Each iSET As SoilEstimationSet In S
                    For Each r1 As StatisticalDistributionSet In iSET.DistributionSets
                        Dim DRAWThis As Boolean = True
                        If r1.ItemType <> ItemType Then DRAWThis = False
                        If DRAWThis Then
                            DrawDepthGraphPointGraph(r1, EQList, OptDrawDepth, BoringIndex, gr, DD, MyLocalGR, XPixelDraw, YPixelDraw, Yo, SoilIndex)
                        End If
                    Next
                Next
            End With

        End Sub
        ''' <summary>
        ''' Returns the largest value of ItemType across all sets. Each matching set contributes its
        ''' maxVal and the upper bound of its last group. The result starts at 0, so it is never
        ''' negative.
        ''' </summary>
        Public Shared Function ReturnMaximumGraphLimit(ByRef S As List(Of SoilEstimationSet), ByRef ItemType As Integer, ByRef BoringIndex As Integer) As Double
            Dim Etamax As Double = 0
            For Each SET1 As SoilEstimationSet In S
                Etamax = Math.Max(Etamax, ReturnMaximumGraphLimit(SET1.DistributionSets, ItemType, BoringIndex))
            Next
            Return Etamax
        End Function

        ''' <summary>
        ''' A matching set with no groups contributes only its maxVal, because of the Count check.
        ''' </summary>
        Public Shared Function ReturnMaximumGraphLimit(ByRef S As List(Of StatisticalDistributionSet), ByRef ItemType As Integer, ByRef BoringIndex As Integer) As Double
            Dim Etamax As Double = 0
            For Each SSS1 As StatisticalDistributionSet In S
                If SSS1.ItemType = ItemType Then
                    Etamax = Math.Max(Etamax, SSS1.maxVal)
                    If SSS1.Sets.Count > 0 Then Etamax = Math.Max(Etamax, SSS1.Sets(SSS1.Sets.Count - 1).ValMax)
                End If
            Next
            Return Etamax
        End Function
        ''' <summary>
        ''' Returns the smallest value across all estimation sets. The inner function returns 0 for
        ''' a set without this ItemType, so any such set pulls the result down to 0 when the data
        ''' are positive. With no sets at all, the 1E+99 starting value is replaced by 0.
        ''' </summary>
        Public Shared Function ReturnMinGraphLimit(ByRef S As List(Of SoilEstimationSet), ByRef ItemType As Integer, ByRef BoringIndex As Integer) As Double
            Dim EtaMin As Double = 1.0E+99
            For Each SET1 As SoilEstimationSet In S
                EtaMin = Math.Min(EtaMin, ReturnMinimumGraphLimit(SET1.DistributionSets, ItemType, BoringIndex))
            Next
            If EtaMin = 1.0E+99 Then EtaMin = 0
            Return EtaMin
        End Function

        ''' <summary>
        ''' Takes the smallest minVal and first-group ValMin among sets of this ItemType. GOTVAL
        ''' records whether any set matched; with none, the result is 0.
        ''' </summary>
        Public Shared Function ReturnMinimumGraphLimit(ByRef S As List(Of StatisticalDistributionSet), ByRef ItemType As Integer, ByRef BoringIndex As Integer) As Double
            Dim EtaMin As Double = 1.0E+100
            Dim GOTVAL As Boolean
            For Each SSS1 As StatisticalDistributionSet In S
                If SSS1.ItemType = ItemType Then
                    EtaMin = Math.Min(EtaMin, SSS1.minVal)
                    GOTVAL = True
                    If SSS1.Sets.Count > 0 Then EtaMin = Math.Min(EtaMin, SSS1.Sets(0).ValMin)
                End If
            Next
            If GOTVAL = False Then EtaMin = 0
            Return EtaMin
        End Function
        ''' <summary>
        ''' Plots each point of one distribution set whose equation is in EQREF, styled by the MyDS
        ''' entry at that equation's position in EQREF. A non-negative BoringIndex keeps only that
        ''' boring's points. A positive SoilTypeIndex keeps only that soil type; 0 or less shows all
        ''' soil types.
        ''' </summary>
        Public Shared Sub DrawDepthGraphPointGraph(ByRef S As StatisticalDistributionSet, ByRef EQREF As List(Of Integer), ByVal OptDrawDepths As Boolean, ByRef BoringIndex As Integer, ByRef gr As Graphics, ByRef MyDS As List(Of DataSeriesSettings), ByRef MyG As GraphSetting, ByRef Xstart As Integer, ByRef Ystart As Integer, ByRef Yo As Integer, ByRef SoilTypeIndex As Integer)
            If OptDrawDepths Then
                For Each mysp As SoilStatPoint In S.vals
                    If EQREF.Contains(mysp.EquationReference) Then
                        Dim OKtoDraw As Boolean = True
                        If BoringIndex >= 0 Then
                            If BoringIndex <> mysp.BoringIndex Then OKtoDraw = False
                        End If
                        If SoilTypeIndex > 0 Then
                            If SoilTypeIndex <> mysp.soiltypeindex Then OKtoDraw = False
                        End If
                        If OKtoDraw = True Then
                            ' The x pixel is Xstart plus the value's distance from Xmin in pixels.
                            ' With Xmin 10, ScaleX 1.5 and VAL 30, the point sits 30 pixels right
                            ' of Xstart.
                            Dim XPIX As Integer = Xstart + (mysp.VAL - MyG.Xmin) * MyG.ScaleX
                            ' In depth mode, y is measured down from Ystart by the point's depth.
                            Dim YPIx As Integer = Ystart + (mysp.depth) * MyG.ScaleY
                            Dim DSI As Integer = EQREF.IndexOf(mysp.EquationReference)
                            DrawSimpleMark(gr, XPIX, YPIx, MyDS(DSI).MarkStyle, MyDS(DSI).UseBackColor, MyDS(DSI).MarkSize, MyDS(DSI).MyPen, MyDS(DSI).MyFillBrush, Nothing)

                            If Show_PointValues Then
                                Dim InputVAL As Double = mysp.VAL
                                InputVAL = Math.Round(InputVAL, 3)
                                ' The value label starts 10 pixels right of the mark and is
                                ' centred on its row.
                                gr.DrawString(InputVAL, MyFontSmall, Brushes.Black, XPIX + 10, YPIx - MyFontSmall.Height / 2)
                            End If

                        End If
                    End If
                Next
            Else
                ' In elevation mode, y comes from the point's elevation z on the shared axis as Yo
                ' + (Ymax - z) * ScaleY. With Ymax 100 and ScaleY 4, a point at z = 90 lands 40
                ' pixels below Yo.
                For Each mysp As SoilStatPoint In S.vals
                    If EQREF.Contains(mysp.EquationReference) Then
                        Dim OKtoDraw As Boolean = True
                        If BoringIndex >= 0 Then
                            If BoringIndex <> mysp.BoringIndex Then OKtoDraw = False
                        End If
                        If SoilTypeIndex > 0 Then
                            If SoilTypeIndex <> mysp.soiltypeindex Then OKtoDraw = False
                        End If

                        If OKtoDraw = True Then
                            Dim XPIX As Integer = Xstart + (mysp.VAL - MyG.Xmin) * MyG.ScaleX
                            Dim YPIx As Integer = Yo + (MyG.Ymax - mysp.z) * MyG.ScaleY
                            Dim DSI As Integer = EQREF.IndexOf(mysp.EquationReference)
                            ' Hands a fresh GraphicsPath to DrawSimpleMark for each point and
                            ' disposes it right after.
                            Dim MyPath As New System.Drawing.Drawing2D.GraphicsPath
                            DrawSimpleMark(gr, XPIX, YPIx, MyDS(DSI).MarkStyle, MyDS(DSI).UseBackColor, MyDS(DSI).MarkSize, MyDS(DSI).MyPen, MyDS(DSI).MyFillBrush, MyPath)
                            MyPath.Dispose()
                            If Show_PointValues Then
                                Dim InputVAL As Double = mysp.VAL
                                InputVAL = Math.Round(InputVAL, 3)
                                gr.DrawString(InputVAL, MyFontSmall, Brushes.Black, XPIX + 10, YPIx - MyFontSmall.Height / 2)
                            End If
                        End If
                    End If
                Next

            End If


        End Sub
        ''' <summary>
        ''' Draws a histogram of one distribution set on a 0 to 100 percent axis. It draws a bar per
        ''' group, stacked sample marks, the fitted normal density and cumulative curves, a line at
        ''' the average and one at the confidence value, then the axes on top. r1.Sets must hold at
        ''' least one group, because the first group sets the grid step.
        ''' </summary>
        Public Shared Sub DrawStatisticalDistributionSetGraph(ByRef gr As Graphics, ByRef r1 As StatisticalDistributionSet, ByRef GraphWidth As Integer, ByRef GraphHeight As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPen As Pen, ByRef MyBrush As Brush, ByRef MyFont As Font, ByRef MyFontTitle As Font, ByRef MyI As ProjectInformation)
            Dim Etamax As Double = 0
            Dim EtaMin As Double = 0
            Dim MaxBinDepth As Integer = 0
            Dim CountSa As Integer = 0
            Dim YPIxEl As Integer



            ' CountSa is the set's SampleCount, so each bar shows its group's share of all samples
            ' in percent.
            Etamax = Math.Max(Etamax, r1.maxVal)
            EtaMin = r1.minVal
            MaxBinDepth = Math.Max(MaxBinDepth, r1.SampleCount)
            CountSa += r1.SampleCount

            ' The first group's width sets the grid: the minor step is one group width and the
            ' major step four widths. Xmax rises to the next major line and Xmin floors to one.
            ' With a width of 2.5 the major step is 10, so a max of 37 becomes 40 and a min of 3
            ' becomes 0.
            Dim MajorGridX As Double = (r1.Sets(0).ValMax - r1.Sets(0).ValMin)
            Dim MyLocalGR As New GraphSetting
            With MyLocalGR
                .TickSizeY = 10
                .TickSizeYmin = 8
                .TickSizeX = 10
                .TickSizeXmin = 8
                .XaxisPen = Pens.Black
                .YaxisPen = Pens.Black
                .MajorGridPenY = Pens.Black
                .MinorGridPenY = Pens.DarkGray
                .UseAutoScale = True
                .ReverseY = True
                .Ymax = 100
                .MajorGridY = 10
                .MinorGridY = 2
                .ReverseY = True
                .Ymin = 0
                .Xmax = Etamax
                .Xmin = EtaMin
                .Ytitle = "%"
                .Xtitle = r1.ReturnQuickParameter & " " & r1.ReturnUnit(MyI)
                .MajorGridX = MajorGridX * 4
                .MinorGridX = MajorGridX
                .Xmax = Int(.Xmax / .MajorGridX) * .MajorGridX + .MajorGridX
                .Xmin = Int(.Xmin / .MajorGridX) * .MajorGridX
                .UseMajorTickX = True
                .UseMinorTickX = True
                .UseMajorTickY = True
                .UseMinorTickY = True

                SetDrawingScales(MyLocalGR, GraphWidth, GraphHeight, 0, 0)

                ' YPIxEl is the pixel row of 0 percent, the bars' baseline.
                YPIxEl = Yo + (.Ymax - .Ymin) * .ScaleY

            End With

            For Each r2 As StatisticalGroup In r1.Sets

                ' Each bar reaches its group's percentage; 3 of 20 samples gives 15.
                Dim perrcnt As Double = 100 * r2.nVals / CountSa

                If perrcnt > 0 Then
                    Dim XPIX As Integer = Xo + (r2.ValMin - MyLocalGR.Xmin) * MyLocalGR.ScaleX
                    Dim XPIX2 As Integer = Xo + (r2.ValMax - MyLocalGR.Xmin) * MyLocalGR.ScaleX

                    Dim YPIX As Integer = Yo + (MyLocalGR.Ymax - perrcnt) * MyLocalGR.ScaleY
                    Dim MyW As Integer = XPIX2 - XPIX
                    Dim MyH As Integer = YPIxEl - YPIX
                    gr.FillRectangle(MyBrush, XPIX, YPIX, MyW, MyH)
                    gr.DrawRectangle(MyPen, XPIX, YPIX, MyW, MyH)


                    ' Centres the percentage label over the bar, 5 pixels above its top.
                    Dim MyTXT As String = Math.Round(perrcnt, 2) & "%"
                    Dim XCenter As Double = 0.5 * (XPIX + XPIX2)
                    Dim X1 As Integer = XCenter - gr.MeasureString(MyTXT, MyFontSmall).Width / 2
                    Dim Y1 As Integer = YPIX - gr.MeasureString(MyTXT, MyFontSmall).Height - 5
                    gr.DrawString(MyTXT, MyFontSmall, Brushes.Black, X1, Y1)

                End If
                ' Marks the k-th sample that falls in this group at 100 * k / CountSa percent, so
                ' the marks climb inside the bar. With 20 samples, a group of 3 gets marks at 5,
                ' 10 and 15 percent, the last at the bar's top.
                Dim SampleNumber As Integer = 0
                For Each mySP As SoilStatPoint In r1.vals
                    If r2.ValIsWithin(mySP.VAL) Then
                        SampleNumber += 1
                        perrcnt = 100 * SampleNumber / CountSa
                        Dim XPIX As Integer = Xo + (mySP.VAL - MyLocalGR.Xmin) * MyLocalGR.ScaleX
                        Dim YPIX As Integer = Yo + (MyLocalGR.Ymax - perrcnt) * MyLocalGR.ScaleY
                        DrawSimpleMark(gr, XPIX, YPIX, 4, True, 6, System.Drawing.Pens.Black, Brushes.DarkRed, Nothing)


                    End If
                Next


            Next

            ' Both curves share one dashed black pen and the histogram's axis ranges.
            Dim MyPEN2 As New Pen(Color.Black)
            MyPEN2.DashStyle = Drawing2D.DashStyle.Dash
            DrawNormalDistribution(gr, r1, MyLocalGR, Xo, Yo, MyPEN2)
            DrawCumulativeDistribution(gr, r1, MyLocalGR, Xo, Yo, MyPEN2)

            'AVE
            Dim LinePen As New Pen(Brushes.DarkGreen, 2)
            LinePen.DashStyle = Drawing2D.DashStyle.DashDotDot
            ' The average line runs from the baseline, kept in YPIX0, up to Yo. Its label sits 5
            ' pixels to the right and 10 pixels below the top.
            Dim XPIX0 As Integer = Xo + (r1.ave - MyLocalGR.Xmin) * MyLocalGR.ScaleX
            Dim YPIX0 As Integer = YPIxEl
            ' YPIxEl holds the top row from here on.
            YPIxEl = Yo
            gr.DrawLine(LinePen, XPIX0, YPIX0, XPIX0, YPIxEl)
            Dim MyTXT1 As String = "Ave:" & Math.Round(r1.ave, 2) & " " & r1.ReturnUnit(myI)
            XPIX0 += 5
            Dim YPIX1 As Integer = YPIxEl + 10
            gr.DrawString(MyTXT1, MyFontSmall, Brushes.Black, XPIX0, YPIX1)


            LinePen = New Pen(Brushes.Red, 2)
            LinePen.DashStyle = Drawing2D.DashStyle.Dash
            ' Draws the confidence value as a red dashed line; its two-line label ends 5 pixels
            ' left of the line.
            XPIX0 = Xo + (r1.ConfidenceLevelVal - MyLocalGR.Xmin) * MyLocalGR.ScaleX
            YPIxEl = Yo
            gr.DrawLine(LinePen, XPIX0, YPIX0, XPIX0, YPIxEl)
            Dim RangeTXT As String = Math.Round(r1.Range_Percent, 3) & "% Range" & vbNewLine
            RangeTXT = RangeTXT & Math.Round(r1.ConfidenceLevelVal, 2) & " " & r1.ReturnUnit(myI)
            XPIX0 = XPIX0 + (-gr.MeasureString(RangeTXT, MyFontSmall).Width - 5)
            YPIX1 = YPIxEl + 10
            gr.DrawString(RangeTXT, MyFontSmall, Brushes.Black, XPIX0, YPIX1)

            DrawGraphAxes(gr, Xo, Yo, MyLocalGR, MyFontTitle, MyFont)

            ' YPIX0 still holds the 0 percent row, so the bottom x axis lines up with the bar
            ' baseline.
            DrawXAxisBottom(gr, Xo, YPIX0, MyLocalGR, MyFontTitle, MyFont)


        End Sub
        ''' <summary>
        ''' Overlays the groups of several distribution sets on one percent axis, each bar a share
        ''' of all sets' samples together. r and the first set's groups must be non-empty. Unlike
        ''' the single-set version, the range is not rounded to grid lines, and the axes are drawn
        ''' before the bars. EtaMin starts at 0, so the axis never starts above 0, and the grid
        ''' comes from the first group of r(0).
        ''' </summary>
        Public Shared Sub DrawStatisticalDistributionSetGraph(ByRef gr As Graphics, ByRef r As List(Of StatisticalDistributionSet), ByRef GraphWidth As Integer, ByRef GraphHeight As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPen As Pen, ByRef MyBrush As Brush, ByRef MyFont As Font, ByRef MyFontTitle As Font, ByRef MyI As ProjectInformation)
            Dim Etamax As Double = 0
            Dim EtaMin As Double = 0
            Dim MaxBinDepth As Integer = 0
            Dim CountSa As Integer = 0
            For Each r1 As StatisticalDistributionSet In r
                Etamax = Math.Max(Etamax, r1.maxVal)
                EtaMin = Math.Min(EtaMin, r1.minVal)

                MaxBinDepth = Math.Max(MaxBinDepth, r1.SampleCount)
                CountSa += r1.SampleCount
            Next

            Dim MyLocalGR As New GraphSetting
            With MyLocalGR
                .TickSizeY = 10
                .TickSizeYmin = 8
                .TickSizeX = 10
                .TickSizeXmin = 8
                .XaxisPen = Pens.Black
                .YaxisPen = Pens.Black
                .MajorGridPenY = Pens.Black
                .MinorGridPenY = Pens.DarkGray
                .UseAutoScale = True
                .ReverseY = True
                .Ymax = 100
                .MajorGridY = 10
                .MinorGridY = 2
                .Ymin = 0
                .Xmax = Etamax
                .Xmin = EtaMin
                .Ytitle = "%"
                .Xtitle = r(0).ReturnQuickParameter & " " & r(0).ReturnUnit(MyI)


                Dim MajorGridX As Double = (r(0).Sets(0).ValMax - r(0).Sets(0).ValMin)

                .MajorGridX = MajorGridX * 4
                .MinorGridX = MajorGridX
            End With

            SetDrawingScales(MyLocalGR, GraphWidth, GraphHeight, 0, 0)

            DrawGraphAxes(gr, Xo, Yo, MyLocalGR, MyFontTitle, MyFont)


            Dim YPIxEl As Integer = Yo + (MyLocalGR.Ymax - MyLocalGR.Ymin) * MyLocalGR.ScaleY


            For Each r1 As StatisticalDistributionSet In r
                For Each r2 As StatisticalGroup In r1.Sets
                    Dim perrcnt As Double = 100 * r2.nVals / CountSa
                    If perrcnt > 0 Then
                        Dim XPIX As Integer = Xo + (r2.ValMin - MyLocalGR.Xmin) * MyLocalGR.ScaleX
                        Dim XPIX2 As Integer = Xo + (r2.ValMax - MyLocalGR.Xmin) * MyLocalGR.ScaleX

                        Dim YPIX As Integer = Yo + (MyLocalGR.Ymax - perrcnt) * MyLocalGR.ScaleY
                        Dim MyW As Integer = XPIX2 - XPIX
                        Dim MyH As Integer = YPIxEl - YPIX
                        gr.FillRectangle(MyBrush, XPIX, YPIX, MyW, MyH)
                        gr.DrawRectangle(MyPen, XPIX, YPIX, MyW, MyH)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Traces 100 times the normal density, using the set's average and standard deviation,
        ''' across the axis range in 100 equal steps, joining 101 points with lines. Nothing is
        ''' drawn when StdDev is 0, which would divide by zero.
        ''' </summary>
        Public Shared Sub DrawNormalDistribution(ByRef gr As Graphics, ByRef r As StatisticalDistributionSet, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPEN As Pen)
            Dim EtaX As Double
            Dim EtaY As Double

            EtaX = MyG.Xmin
            Dim XJUMP As Double = (MyG.Xmax - MyG.Xmin) / 100
            If r.StdDev <> 0 Then

                EtaY = NormalDistributionY(EtaX, r.ave, r.StdDev)
                Dim XPIX1 As Integer = Xo + (EtaX - MyG.Xmin) * MyG.ScaleX
                Dim YPIX1 As Integer = Yo + (MyG.Ymax - EtaY) * MyG.ScaleY
                Dim XPIX2 As Integer
                Dim YPIX2 As Integer
                For i = 1 To 100
                    EtaX = EtaX + XJUMP
                    EtaY = NormalDistributionY(EtaX, r.ave, r.StdDev)
                    XPIX2 = Xo + (EtaX - MyG.Xmin) * MyG.ScaleX
                    YPIX2 = Yo + (MyG.Ymax - EtaY) * MyG.ScaleY
                    gr.DrawLine(MyPEN, XPIX1, YPIX1, XPIX2, YPIX2)
                    XPIX1 = XPIX2
                    YPIX1 = YPIX2

                Next i



            End If
        End Sub

        ''' <summary>
        ''' Builds a cumulative curve in percent, skipped when StdDev is 0. The first point is
        ''' NORMAL_Integrate between 0 and Xmin with 100 steps. Each later step adds the integral
        ''' over that step with 10 steps, and the running sum is capped at 99.9 to stay within the
        ''' 100 percent axis.
        ''' </summary>
        Public Shared Sub DrawCumulativeDistribution(ByRef gr As Graphics, ByRef r As StatisticalDistributionSet, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPEN As Pen)
            Dim EtaX As Double
            Dim EtaY As Double
            If r.StdDev <> 0 Then
                EtaX = MyG.Xmin
                Dim XJUMP As Double = (MyG.Xmax - MyG.Xmin) / 100
                EtaY = MOD_Statistics.NORMAL_Integrate(EtaX, 0, r.ave, r.StdDev, 100) * 100
                Dim XPIX1 As Integer = Xo + (EtaX - MyG.Xmin) * MyG.ScaleX
                Dim YPIX1 As Integer = Yo + (MyG.Ymax - EtaY) * MyG.ScaleY
                Dim XPIX2 As Integer
                Dim YPIX2 As Integer
                Dim XTEMP As Double
                For i = 1 To 100
                    XTEMP = EtaX
                    EtaX = EtaX + XJUMP
                    EtaY += MOD_Statistics.NORMAL_Integrate(EtaX, XTEMP, r.ave, r.StdDev, 10) * 100
                    EtaY = Math.Min(EtaY, 99.9)
                    XPIX2 = Xo + (EtaX - MyG.Xmin) * MyG.ScaleX
                    YPIX2 = Yo + (MyG.Ymax - EtaY) * MyG.ScaleY
                    gr.DrawLine(MyPEN, XPIX1, YPIX1, XPIX2, YPIX2)
                    XPIX1 = XPIX2
                    YPIX1 = YPIX2

                Next i



            End If
        End Sub

        ''' <summary>
        ''' Returns the normal probability density times 100, matching the percent axis. At x = AVE
        ''' with std 1 it gives 100 / sqrt(2 * pi), about 39.9.
        ''' </summary>
        Public Shared Function NormalDistributionY(ByRef x As Double, ByRef AVE As Double, ByRef std As Double) As Double
            Return 100 / (Math.Sqrt(2 * Math.PI * (std ^ 2))) * Math.Exp(
                    -((x - AVE) ^ 2) / (2 * std ^ 2))
        End Function

    End Class


End Module
