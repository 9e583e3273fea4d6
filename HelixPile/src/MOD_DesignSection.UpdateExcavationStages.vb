' Draws one stage (index MyN) of a design section onto a Graphics surface as a layered
' cross-section picture. It first picks fonts and the plot width, depending on whether assumption
' and result tables sit at the side or the bottom. It then fixes the drawing scales from the
' section bounds, and paints back to front: soil, borings and test logs, the stage surface,
' groundwater, loads, piles or pile caps, result graphs, legends, assumption and code tables,
' axes, the section name and any excavate or backfill preview. PL carries the position of the next
' result legend, and TopPosA is the running vertical cursor for the side column, so the order of
' the table steps matters. Scales must be set before anything is drawn, and only fonts created
' here are disposed at the end.
Option Strict Off
Option Explicit On
Imports HelixPile.DeepEX_Interop_Utility_Code
Imports MathNet.Numerics.Statistics.Correlation
Imports Elegant.Ui
Imports HelixPile.Wall_Type
Imports HelixPile.HelicalCalcs
Imports System.Numerics
Imports netDxf.Entities
Imports MathNet.Numerics
Partial Module MOD_DesignSection

    ''' <summary>
    ''' MyWidth and MyHeight give the canvas size and Xo/Zo the pixel origin of the plot. When
    ''' ConsiderYlims is True, y3Dmin and y3Dmax replace the Y window otherwise taken from DS.ViewY
    ''' and DS.ViewWidth; that window is used when drawing pile caps and their results.
    ''' </summary>
    Public Sub UpdateExcavationStages(ByRef DS As DesignSection, ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef MyS As Stage, ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef MyN As Integer, Xo As Integer, Zo As Integer, ShowInfoOnSideB As Boolean, Show_AssumptionsInBottomB As Boolean, ByRef UseScreenFontsB As Boolean, ByRef MyDrawMyResults As Boolean(), ByRef DSindex As Integer, OptShowY As Boolean, Optional ByRef ConsiderYlims As Boolean = False, Optional ByRef y3Dmin As Double = 0, Optional ByRef y3Dmax As Double = 0)
        'ShowInfoOnSideB true -> show assumptions to the right of the graph
        'Show_AssumptionsInBottomB indicates show assumptions in the bottom rather than at the side
        'UseScreenFontsB uses screen font settings rather than the printer font settings
        '#### CREATE OBJECTS ####
        Dim Project3D As Project3D_Deep = MOD_3D_Project.Project3D
        '#### DIMENSION VARIABLES ####
        Dim Intensity As Integer
        Dim LinetypeWidth As Integer
        Dim HOLEY As Boolean
        Dim DrawHatch As Boolean
        Dim DoHiddenResults As Boolean
        Dim ResultsTableOnSide As Boolean
        Dim Y3 As Integer
        Dim Y2 As Integer
        Dim DoImportExcav As Boolean
        Dim SoilM As Boolean
        Dim XCollectorDimension As Integer
        Dim CptX As Double
        Dim RqdCount As Integer
        '#### INITIALIZE VARIABLES ####
        Dim L As Integer
        Dim LoadScaleB As Double = 20
        Dim LoadScaleY As Double = 20
        Dim PlateLoadScaleB As Double = 20

        '#### USE COMMANDS ####
        If DS.MyInfo.UnitSystem >= 2 Then
            LoadScaleB = 0.5
        End If
        Dim stradd As String
        ' TopPosA starts 40 pixels above the plot origin and acts as the vertical cursor for
        ' tables drawn in the side column; each side table advances it so the next one starts
        ' below.
        Dim TopPosA As Integer = Zo - 40
        ' t is passed to every side-table drawer and also sets how far TopPosA moves after a code
        ' table: (t + 7) * 19 + 20 = 14 * 19 + 20 = 286 pixels.
        Dim t As Integer = 7
        Dim PS, PL As System.Drawing.Point
        PS = New System.Drawing.Point
        PL = New System.Drawing.Point
        Dim strX As String
        Dim ResultCount As Integer
        Dim ResultSpacing As Integer
        Dim ResultsTextOnSide As Boolean
        Dim ShowResults As Boolean
        Dim MinSpace As Integer
        Dim Load3D As Boolean
        Dim SPTgraphShift As Integer
        Dim PlotWidth As Integer
        Dim PlotHeight As Integer
        Dim AssumptionWidth As Integer
        Dim FontMain As Font
        Dim FontDim As Font
        Dim FontLargeText As Font
        Dim APress As Boolean
        Dim YCollectorMin As Double
        Dim YCollectorMax As Double
        Dim YCollector As Integer
        Dim TextCollD As System.Drawing.Color
        Dim DrawLoad As Boolean
        Dim XPosition As Integer
        Dim YPosition As Integer

        '#### START OF COMMANDS ####
        ResultCount = -1
        ' ResultSpacing is the horizontal step between result legends. It is negated when info is
        ' not on the side, so legends then march leftward from the right edge.
        ResultSpacing = 80
        ResultsTextOnSide = False
        ShowResults = False
        MinSpace = 180
        Load3D = False
        ResultsTextOnSide = False
        SPTgraphShift = 0

        PlotWidth = MyWidth
        PlotHeight = MyHeight

        ' The side column is at least 220 pixels wide, and is widened to the measured width of a
        ' sample digit string in FontDim so table text fits.
        AssumptionWidth = 220

        FontMain = New Font("Calibri", 6)

        FontDim = New Font("Calibri", 8)
        FontLargeText = New Font("Calibri", 10)

        ' The measurement uses the Calibri 8 font created just above, before screen fonts can
        ' replace it.
        Dim TextSize As SizeF = g.MeasureString("012345678910112131415161718202122232425", FontDim)
        AssumptionWidth = CInt(Math.Max(CSng(AssumptionWidth), TextSize.Width))

        ' With screen fonts, the fonts created here are disposed at once and the shared ModMain
        ' fonts are borrowed instead; for that reason the final disposal runs only when
        ' UseScreenFontsB is False.
        If UseScreenFontsB Then

            FontMain.Dispose()
            FontDim.Dispose()
            FontLargeText.Dispose()
            FontMain = ModMain.MyFontSmall
            FontDim = ModMain.MyFontMedium
            FontLargeText = ModMain.MyFontLarge

        End If

        ResultsTextOnSide = False

        ' Both branches work out ShowResults the same way. Without assumptions, a soil-code stage
        ' or any shown result moves the results text to the side. With assumptions, the plot is
        ' always narrowed by AssumptionWidth + 40, e.g. 1000 - 220 - 40 = 740.
        If Not ModMain.Show_Assumptions Then
            If DS.Stages(MyN).SoilCode_Use Or DS.Stages(MyN).UseMultipleCodes Then
                ResultsTextOnSide = True
            End If
            ' Flow-net result flags 11, 12, 15, 16 and 17 count only once the stage flow net is
            ' calculated.
            If DS.Stages(MyN).FlowNetIsCalculated Then
                If MyDrawMyResults(12) Then
                    ShowResults = True
                End If
                If MyDrawMyResults(11) Then
                    ShowResults = True
                End If
                If MyDrawMyResults(16) Then
                    ShowResults = True
                End If
                If MyDrawMyResults(17) Then
                    ShowResults = True
                End If
                If MyDrawMyResults(15) Then
                    ShowResults = True
                End If
            End If
            If DS.IsCalculated Then
                DrawHatch = False
                ' Flag 25 turns on DrawHatch, which by itself also satisfies the ratio test that
                ' follows.
                If MyDrawMyResults(25) Then
                    DrawHatch = True
                    ShowResults = True
                End If
                If ModMain.Show_Ratio_Combined Or DrawHatch Or ModMain.Show_Ratio_Moment Or ModMain.Show_Ratio_Shear Then
                    ShowResults = True
                End If
            End If
            If ShowResults = True Then
                ResultsTextOnSide = True
            End If
        Else
            PlotWidth = MyWidth - AssumptionWidth - 40

            If DS.Stages(MyN).FlowNetIsCalculated Then
                If MyDrawMyResults(12) Then
                    ShowResults = True
                End If
                If MyDrawMyResults(11) Then
                    ShowResults = True
                End If
                If MyDrawMyResults(16) Then
                    ShowResults = True
                End If
                If MyDrawMyResults(17) Then
                    ShowResults = True
                End If
                If MyDrawMyResults(15) Then
                    ShowResults = True
                End If
            End If
            If DS.IsCalculated Then
                DrawHatch = False
                If MyDrawMyResults(25) Then
                    DrawHatch = True
                    ShowResults = True
                End If
                If ModMain.Show_Ratio_Combined Or DrawHatch Or ModMain.Show_Ratio_Moment Or ModMain.Show_Ratio_Shear Then
                    ShowResults = True
                End If
            End If

        End If

        ' Side results reserve AssumptionWidth + 20 pixels, e.g. MyWidth 1000 and AssumptionWidth
        ' 220 give PlotWidth 760.
        If ResultsTextOnSide = True Then
            PlotWidth = MyWidth - AssumptionWidth - 20
            TopPosA = PL.Y + 140
        End If

        ' PS.X is the left edge of the side column, 35 pixels right of the plot area; side tables
        ' are drawn from here.
        PS.X = PlotWidth + 35

        PL.X = PS.X
        PL.Y = Zo - 20

        ' Without side info the plot takes the full width, and legends start ResultSpacing left of
        ' the right edge, 20 pixels below the origin. With Xo 50 and MyWidth 1000, the first
        ' legend sits at x 970 and, after the sign flip, the next would sit at 890.
        If Not ShowInfoOnSideB Then
            PlotWidth = MyWidth
            PL.X = (Xo + MyWidth) - ResultSpacing
            PL.Y = Zo + 20
            ResultSpacing = -ResultSpacing
            ResultsTableOnSide = False
        End If

        ' A soil-code block placed at the bottom takes 50 pixels from the plot height.
        If DS.Stages(MyN).SoilCode_Use Or DS.Stages(MyN).UseMultipleCodes Then

            If Not ShowInfoOnSideB Then
                If Show_AssumptionsInBottomB Then
                    PlotHeight = PlotHeight - 50
                End If
            End If

        End If

        '#### FIND GLOBAL MINIMUMS AND MAXIMUMS ####
        MyG.Xmax = DS.MyInfo.Right
        MyG.Xmin = DS.MyInfo.Left

        MyG.Ymax = DS.MyInfo.Top
        MyG.Ymin = DS.MyInfo.Bottom


        '#### FIND DRAWING SIZE AND SCALE ####
        If Not ShowInfoOnSideB And Show_AssumptionsInBottomB Then

            PlotHeight = PlotHeight - 20

        End If

        ' This must run before any call that reads MyG.ScaleX or MyG.ScaleY. It receives the plot
        ' width plus 60 and the height below the origin Zo.
        SetDrawingScales(MyG, PlotWidth + 60, PlotHeight - Zo, 40, 50)

        ' Surcharges use the horizontal scale LoadScaleB, while line and pile loads use
        ' LoadScaleY, which is enlarged by 1.25. When result axes are displayed both are divided
        ' by 3, e.g. 30 becomes 10, so loads stay small beside the result curves.
        LoadScaleB = DetermineLoadDrawingScale(MyN, DS, MyG, False, True)
        PlateLoadScaleB = DeterminePlateLoadDrawingScale(MyN, DS, MyG)
        LoadScaleY = 1.25 * DetermineLoadDrawingScale(MyN, DS, MyG, True, False)

        If ResultAxesDisplayed(DS, MyN, DrawMyResults) Then
            LoadScaleB = LoadScaleB / 3
            LoadScaleY = LoadScaleY / 3
        End If

        ' ShowResults is recomputed here and replaces the value from the layout branches, which
        ' only steered the layout; this new value drives transparency.
        ShowResults = ResultsAreShown(DS, MyN, MyDrawMyResults)

        ' In the transparent model, HOLEY follows ShowResults and LinetypeWidth = max(Intensity -
        ' 25, 0), e.g. 40 gives 15 and 20 gives 0. Otherwise HOLEY stays False and both numbers
        ' stay 0.
        If DS.IsCalculated And ModMain.ShowTransparentModel Then
            HOLEY = ShowResults
            Intensity = CInt(ModMain.ShowTransparentLevel)
            LinetypeWidth = System.Math.Max(Intensity - 25, 0)
        End If

        APress = False

        ' Each drawing step has its own Try with an empty Catch, so an exception in one layer
        ' leaves the later layers to draw.
        Try

            ' With borings on the side in custom-line mode, a soil property table drawn through
            ' the first layer line takes the boring's place at Xo + 40, Zo + 30. It is left out
            ' when the stage is calculated and toe FS is shown.
            If ModMain.ShowBoringOnSide And DS.UseCustomLineMode Then

                If ModMain.Show_Soil_CF Then

                    If (DS.Stages(MyN).IsCalculated And ModMain.Show_ToeFS) Then
                    Else
                        Dim LR As SurfaceLine = DS.LayerLines(0)
                        Call LR.DrawSoilPropertyTable(g, DS, MyN, Xo + 40, Zo + 30, DS.ProjectInfo, MyG, FontMain, Color.White, Project3D.Soils)
                    End If
                End If
            Else
                Call DrawMyBorings(g, MyWidth, MyHeight, Project3D.Borings, MyG, DS.MyInfo, Xo, Zo, MyN, DS, HOLEY, Intensity, FontDim, FontMain, ShowBoringOnSide, APress, Project3D.Soils)
            End If
        Catch ex As Exception
        End Try
        '#### DRAW SOIL PARAMETERS ####
        If Not DS.UseCustomLineMode Then
            Try


                Call DrawLayers(g, MyWidth, MyHeight, DS.Stages(MyN), MyG, DS.MyInfo, Xo, Zo, DS.BoringIndex, HOLEY, Intensity, DS.UseRightWall, DS.ProjectInfo.Bottom, Project3D)

            Catch ex As Exception
            End Try
        End If


        Try

            If DS.UseCustomLineMode Then
                DrawCustomSoilLayers(g, MyG, MyN, DS, Xo, Zo, HOLEY, Intensity)

                DrawCustomLayerLines(g, DS, MyG, Xo, Zo, MyFontSmall)
            End If


            ' Pore pressure lines are drawn in both modes, after the soil fill so they stay
            ' visible.
            DrawPorePressureLines(g, DS, MyG, Xo, Zo, FontMain, MyN)


        Catch ex As Exception
        End Try
        Try
            ' Borings are painted again after the soil layers, which puts them on top of the fill.
            If Not (ModMain.ShowBoringOnSide And DS.UseCustomLineMode) Then

                Call DrawMyBorings(g, MyWidth, MyHeight, Project3D.Borings, MyG, DS.MyInfo, Xo, Zo, MyN, DS, HOLEY, Intensity, FontDim, FontMain, ShowBoringOnSide, APress, Project3D.Soils) 'Draw borings

            End If
        Catch ex As Exception
        End Try
        Try
            ' CptX is the pixel room left of the first pile, or of the section midline when there
            ' are no piles, after a 100-pixel margin. Under 140 the CPT graphs shift right by 60.
            ' Each extra graph (flags 45, 46, 47) adds 65 more, so offsets run 60, 125, 190 and
            ' the graphs sit side by side.
            If DS.CPTindex >= 0 Then
                Dim SBTraddition As Integer = 0
                If DS.PileSupports.Count > 0 Then
                    CptX = (DS.PileSupports(0).MyPile.X - MyG.Xmin) * MyG.ScaleX - 100 - Xo
                Else
                    CptX = ((0.5 * (DS.ProjectInfo.Right + DS.ProjectInfo.Left) - MyG.Xmin) * MyG.ScaleX - 100) - Xo
                End If
                If CptX < 140 Then
                    SBTraddition = 60
                End If

                If Show_CPT_SBTN Then
                    Call Project3D.CPTlogs(DS.CPTindex).DrawSBTNgraph(g, DS.MyInfo, MyG.ScaleY, Project3D.Borings(DS.BoringIndex).EL(1), Xo, Zo, FontDim, FontMain, 150, MyG, DS, SBTraddition)
                End If

                If DrawMyResults(45) Then
                    SBTraddition = SBTraddition + 65
                    Call Project3D.CPTlogs(DS.CPTindex).Draw_qtgraph(g, DS.MyInfo, MyG.ScaleY, Project3D.Borings(DS.BoringIndex).EL(1), Xo, Zo, FontDim, FontMain, 150, MyG, DS, SBTraddition)
                End If
                If DrawMyResults(46) Then
                    SBTraddition = SBTraddition + 65
                    Call Project3D.CPTlogs(DS.CPTindex).Draw_fsgraph(g, DS.MyInfo, MyG.ScaleY, Project3D.Borings(DS.BoringIndex).EL(1), Xo, Zo, FontDim, FontMain, 150, MyG, DS, SBTraddition)
                End If
                If DrawMyResults(47) Then
                    SBTraddition = SBTraddition + 65
                    Call Project3D.CPTlogs(DS.CPTindex).Draw_u2graph(g, DS.MyInfo, MyG.ScaleY, Project3D.Borings(DS.BoringIndex).EL(1), Xo, Zo, FontDim, FontMain, 150, MyG, DS, SBTraddition)
                End If


            End If
        Catch ex As Exception
        End Try

        Try
            ' The SPT graph needs flag 35 or Show_Soil_CF, plus either a setting that derives soil
            ' values from SPT, BearingCapEquation 2, or 7 with an IsTexasCone record. Show_Soil_CF
            ' alone also qualifies, and a valid SPTindex is required.
            If DrawMyResults(35) Or ModMain.Show_Soil_CF Then
                If DS.Stages(MyN).HelicalSettings.Soil_EstimateE_FromSPT Then
                    DoImportExcav = True
                End If
                If DS.Stages(MyN).HelicalSettings.Soil_EstimateSu_FromSPT Then
                    DoImportExcav = True
                End If
                If DS.Stages(MyN).HelicalSettings.SoilFrictionFromSPT > 0 Then
                    DoImportExcav = True
                End If
                If DS.Stages(MyN).HelicalSettings.BearingCapEquation = 2 Then
                    DoImportExcav = True
                End If
                If DS.Stages(MyN).HelicalSettings.BearingCapEquation = 7 Then
                    If Project3D.SPT_Records(DS.SPTindex).IsTexasCone Then
                        DoImportExcav = True
                    End If
                End If

                If (DoImportExcav Or ModMain.Show_Soil_CF) AndAlso DS.SPTindex >= 0 Then

                    Dim SPTgraphX As Integer = 0
                    If DS.PileSupports.Count > 0 Then
                        ' SPTgraphX moves the SPT graph 40 pixels right when less than 200 pixels
                        ' remain left of the pile after 350 pixels are reserved. For example, 500
                        ' - 350 - 50 = 100 shifts it, but 700 - 350 - 50 = 300 does not.
                        If (((DS.PileSupports(0).MyPile.X - MyG.Xmin) * MyG.ScaleX) - 250 - 100 - Xo) < 200 Then
                            SPTgraphX = 40
                        End If
                    End If


                    Call Project3D.SPT_Records(DS.SPTindex).DrawSPTgraph(g, DS.MyInfo, MyG.ScaleY, Project3D.Borings(DS.BoringIndex).EL(1), Xo, Zo, FontDim, FontMain, 75, MyG, DS, SPTgraphX)

                    ' The RQD graph goes 50 pixels right of the SPT graph and is drawn only when
                    ' the record has a positive MaxRQD.
                    If Project3D.SPT_Records(DS.SPTindex).MaxRQD > 0 Then
                        Call Project3D.SPT_Records(DS.SPTindex).DrawRQDgraph(g, DS.MyInfo, MyG.ScaleY, Project3D.Borings(DS.BoringIndex).EL(1), Xo, Zo, FontDim, FontMain, 75, MyG, DS, SPTgraphX + 50)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try


        Try
            If DrawMyResults(35) Or ModMain.Show_Soil_CF Then
                If DS.Stages(MyN).HelicalSettings.Soil_EstimateE_FromSPT Then
                    SoilM = True
                End If
                If DS.Stages(MyN).HelicalSettings.Soil_EstimateSu_FromSPT Then
                    SoilM = True
                End If
                If DS.Stages(MyN).HelicalSettings.SoilFrictionFromSPT > 0 Then
                    SoilM = True
                End If
                If DS.Stages(MyN).HelicalSettings.BearingCapEquation = 2 Then
                    SoilM = True
                End If

                ' The DCP graph uses the same test as the SPT graph without the equation 7 case,
                ' and needs a valid DCP_Index.
                If (SoilM Or ModMain.Show_Soil_CF) AndAlso DS.DCP_Index >= 0 Then

                    Dim SPTgraphX As Integer = 0
                    If DS.PileSupports.Count > 0 Then
                        If (((DS.PileSupports(0).MyPile.X - MyG.Xmin) * MyG.ScaleX) - 250 - 100 - Xo) < 200 Then
                            SPTgraphX = 40
                        End If
                    End If

                    Call Project3D.DCP_Records(DS.DCP_Index).DrawDCPgraph(g, DS.MyInfo, MyG.ScaleY, Project3D.Borings(DS.BoringIndex).EL(1), Xo, Zo, FontDim, FontMain, 75, MyG, DS, SPTgraphX)


                End If
            End If
        Catch ex As Exception
        End Try

        Try
            Call DrawStageSurface(g, Xo, Zo, DS.Stages(MyN), DS.MyInfo, MyG, DS, FontMain)

        Catch ex As Exception
        End Try

        'GROUNDWATER

        If DS.IsCalculated Then
            ' The pore-pressure grid needs both section and stage calculated, a computed flow net
            ' and flag 14; the water table below is always attempted.
            If DS.Stages(MyN).FlowNetIsCalculated Then
                If MyDrawMyResults(14) Then
                    Try
                        Call DrawGroundWaterGrid(g, DS.Stages(MyN).Pwp, MyG, DS.MyInfo, Xo, Zo)
                    Catch ex As Exception
                    End Try
                End If
            End If
        End If


        Try
            Call DrawGroundWaterTable(g, DS.Stages(MyN).Water, DS.Stages(MyN), MyN, Xo, Zo, MyG, DS.MyInfo, True, DS.ProjectInfo.Left, DS.ProjectInfo.Right, HOLEY, Intensity, FontMain)

        Catch ex As Exception
        End Try

        '#### DRAW SURFACE DIRECT LOADS ####
        Try
            Call DrawSurcharges(g, DS.Surcharges, DS.Stages(), MyN, Xo, Zo, MyG, DS.MyInfo, LoadScaleB, DS, HOLEY, LinetypeWidth, FontDim)
        Catch ex As Exception
        End Try

        Try
            Call DrawLineLoads(g, DS.LineLoads, MyN, Xo, Zo, MyG, DS.MyInfo, LoadScaleY, HOLEY, LinetypeWidth, FontDim)
        Catch ex As Exception
        End Try

        ' The Y window is centred on ViewY with half the view width on each side, e.g. ViewY 10
        ' and ViewWidth 4 give 8 to 12.
        YCollectorMin = DS.ViewY - (DS.ViewWidth / 2)
        YCollectorMax = DS.ViewY + (DS.ViewWidth / 2)
        If ConsiderYlims Then
            YCollectorMax = y3Dmax
            YCollectorMin = y3Dmin
        End If


        L = 0
        Try
            ' L selects the pile result set: 0 by default, 1 for envelopes, 2 for global
            ' envelopes, with global winning when both are on. It is set only for flag 25 with
            ' section and stage calculated, and DoHiddenResults records that same case for the
            ' ratio legend.
            ShowResults = False

            DoHiddenResults = False
            If MyDrawMyResults(25) Then
                If DS.IsCalculated And DS.Stages(MyN).IsCalculated Then
                    ShowResults = True
                    DoHiddenResults = True
                    If ModMain.Show_Envelopes Then
                        L = 1
                    End If
                    If ModMain.Show_GlobalEnvelopes Then
                        L = 2
                    End If
                End If
            End If

            ' Mode 0 draws DS.PileSupports; any other value draws DS.Footings as pile caps,
            ' limited to the Y window.
            If DS.DaldaDexanalysisMode = 0 Then
                Call DrawPileSupports(g, DS.PileSupports, MyG, DS.MyInfo, Xo, Zo, PlateLoadScaleB, MyN, HOLEY, Intensity, ShowResults, L, FontDim, DS)
            Else
                Call DrawPileCaps(g, DS.Footings, MyG, DS.MyInfo, Xo, Zo, PlateLoadScaleB, MyN, HOLEY, Intensity, ShowResults, L, FontDim, DS, ConsiderYlims, YCollectorMin, YCollectorMax)

            End If

        Catch ex As Exception
        End Try

        Try
            If DS.DaldaDexanalysisMode = 0 Then
                ' For each pile, DetermineLoadDirection decides DrawLoad from the pile results and
                ' the controlling/tension settings. Both load sets and the moment are then drawn
                ' at LoadScaleY, and Load3D stays False.
                For Each Pile In DS.PileSupports
                    DrawLoad = Pile.MyLoads.DetermineLoadDirection(MyN, DS, Pile.MyRes, Show_ResultControling, Show_ResultTension)

                    Call Pile.MyLoads.Draw(g, MyN, Xo, Zo, MyG, DS.MyInfo, LoadScaleY, False, LinetypeWidth, FontDim, Pile.MyPile, DrawLoad, Load3D, OptShowY)
                    Call Pile.myLoadsTrap.Draw(g, MyN, Xo, Zo, MyG, DS.MyInfo, LoadScaleY, False, LinetypeWidth, FontDim, Pile.MyPile, DrawLoad, Load3D)

                    Pile.MyLoads.DrawMoment(g, MyN, MyG.ScaleX, MyG.ScaleY, Xo, Zo, DS.MyInfo, LoadScaleY, FontMain)

                Next
            End If
        Catch ex As Exception
        End Try

        Try
            If DS.DaldaDexanalysisMode = 0 Then
                ' The Y3 and Y2 values passed here are then used to place the depth, torque and
                ' settlement graphs.
                DS.PileSupports(0).SetGraphPositionsFromRight(DS, MyG, Y3, Y2, DrawMyResults)
            End If
        Catch ex As Exception
        End Try

        ' Flag 28 draws the depth-capacity graph when stage 0 requests depth analysis, and sets
        ' SPTgraphShift to 60 so the settlement graph moves aside. Flag 39 draws torque for a
        ' helical first pile with calculated torque at Y3 + Y2. Flag 24 draws settlement.
        If DS.DaldaDexanalysisMode = 0 Then
            Try
                If MyDrawMyResults(28) And DS.IsCalculated Then
                    If DS.Stages(0).HelicalSettings.PerformDepthAnalysis = True Then
                        SPTgraphShift = 60
                        Call DS.PileSupports(0).DrawDepthCapGraph(MyN, g, DS.MyInfo, MyG.ScaleY, Project3D.Borings(DS.BoringIndex).Z, Xo, Zo, FontDim, FontMain, Y3, MyG, DS)
                    End If
                End If
            Catch ex As Exception
            End Try
            Try
                If MyDrawMyResults(39) And DS.IsCalculated Then
                    If DS.PileSupports(0).IsHelical Then
                        If DS.PileSupports(0).MyRes.TorqueIsCalculated = True Then

                            Call DS.PileSupports(0).MyRes.DrawTorqueGraph(MyN, g, DS.MyInfo, MyG.ScaleY, Project3D.Borings(DS.BoringIndex).Z, Xo, Zo, FontDim, FontMain, Y2, MyG, DS, MyDrawMyResults(40), 0, (Y3 + Y2), DS.PileSupports(0))

                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
            Try
                If MyDrawMyResults(24) And DS.IsCalculated Then
                    If DS.Stages(MyN).HelicalSettings.PerformSettlementAnalysis Then
                        Call DS.PileSupports(0).DrawSettlementPY_Graph(MyN, g, DS.MyInfo, MyG.ScaleY, Project3D.Borings(DS.BoringIndex).Z, Xo, Zo, FontDim, FontMain, Y3, MyG, DS, 200, SPTgraphShift)
                    End If

                End If
            Catch ex As Exception
            End Try
        End If

        If DS.IsCalculated And DS.Stages(MyN).IsCalculated Then

            Try
                ' The legend label follows the last matching flag, so Shear overrides Mom. and
                ' Mom. overrides Comb; plain "RAT" remains when only the hatch results are on.
                ' After drawing, PL moves by one spacing and ResultCount rises.
                If ModMain.Show_Ratio_Combined Or DoHiddenResults Or ModMain.Show_Ratio_Moment Or ModMain.Show_Ratio_Shear Then

                    stradd = "RAT"
                    If ModMain.Show_Ratio_Combined Then
                        stradd = "RAT(Comb)"
                    End If
                    If ModMain.Show_Ratio_Moment Then
                        stradd = "RAT(Mom.)"
                    End If
                    If ModMain.Show_Ratio_Shear Then
                        stradd = "RAT(Shear)"
                    End If

                    Call DrawShadeMeasureWithInterColorUpperLimit1(g, PL.X, PL.Y, 15, 130, DS.STRmax, stradd, 8, FontMain)
                    If Not ResultsTableOnSide Then

                        PL.X = PL.X + ResultSpacing

                    Else

                        PL.Y = PL.Y + MinSpace
                    End If

                    ResultCount = ResultCount + 1
                End If
            Catch ex As Exception
            End Try

        End If

        ' In pile-cap modes, lateral results are drawn within the same Y window used for the caps.
        If DS.DaldaDexanalysisMode = 1 Then
            Call DrawHelicalPileResults.DrawLateralAnalysisResultsPileCaps(g, MyN, DrawMyResults, MyG, Xo, Zo, 100, 50, DS, YCollectorMin, YCollectorMax, DrawHelicalPileResults.ShowYYaxisType)

        End If


        ' Once a result legend exists, the side-table cursor drops to 140 pixels below the legend
        ' row.
        If ResultCount >= 0 Then

            If Not ResultsTableOnSide Then
                TopPosA = PL.Y + 140
            End If

        End If

        '#### SHOW ASSUMPTIONS AND RESULTS ####
        TextCollD = Color.White

        ' Side-table text is yellow on screen and white otherwise.
        If UseScreenFontsB Then
            TextCollD = Color.Yellow
        End If

        If ModMain.Show_Assumptions = True Then

            Try


                ' Assumptions go top-left at Xo - 60, Zo - 60 with a seismic line across the
                ' width, or below the plot, or in the side column. Below-plot example: Ymax - Ymin
                ' 20, ScaleY 30, Zo 50 give 50 + 600 + 10 = 660.
                If ShowInfoOnSideB = False Then

                    If Not Show_AssumptionsInBottomB Then
                        Call Draw_ClassicalAssumptions(g, MyN, DS.Stages(MyN), MyG, Xo - 60, Zo - 60, Xo - 60, DS.Stages(MyN).Water, DS.ProjectInfo, DS, FontMain)

                        Try
                            If DS.Stages(MyN).EQ_Use Then
                                Call Draw_SeismicAccel(g, MyN, DS.Stages(MyN), DS.GlobalXY, Xo, Zo - 60, Xo + MyWidth, FontDim)
                            End If
                        Catch ex As Exception
                        End Try
                    Else

                        YCollector = CInt(Zo + ((MyG.Ymax - MyG.Ymin) * MyG.ScaleY) + 10)

                        Call Draw_ClassicalAssumptions(g, MyN, DS.Stages(MyN), MyG, Xo - 20, YCollector, Xo - 20, DS.Stages(MyN).Water, DS.ProjectInfo, DS, FontMain)

                    End If

                Else

                    Call Draw_GeneralAssumptionTableOnSide(g, MyN, DS, PS.X, TopPosA, AssumptionWidth, t, FontDim, FontDim, False, TextCollD)
                End If
            Catch ex As Exception
            End Try
        End If


        ' Leaves a 10-pixel gap before the code tables.
        TopPosA = TopPosA + 10


        Try
            ' A single soil code goes 80 pixels above the plot bottom, 40 below it, or into the
            ' side column; the side column then advances TopPosA by 286 pixels.
            If DS.Stages(MyN).SoilCode_Use Then
                If Not DS.Stages(MyN).UseMultipleCodes Then
                    If Not ShowInfoOnSideB Then
                        If Not Show_AssumptionsInBottomB Then
                            YCollector = CInt(Zo + ((MyG.Ymax - MyG.Ymin) * MyG.ScaleY) - 80)
                            Call Draw_SoilCode(g, MyN, DS.Stages(MyN), MyG, Xo, YCollector, Xo + 40, False, FontMain)
                        Else
                            YCollector = CInt(Zo + ((MyG.Ymax - MyG.Ymin) * MyG.ScaleY) + 40)
                            Call Draw_SoilCode(g, MyN, DS.Stages(MyN), MyG, Xo, YCollector, Xo - 60, False, FontMain)

                        End If
                    Else

                        Call Draw_SoilCodeTableOnSide(g, SoilCodes(DS.Stages(MyN).SoilCode_Index), DS.Stages(MyN).SoilCode_Case, PS.X, TopPosA, 100, t, FontDim, FontDim, False, TextCollD, DS, MyN)

                        TopPosA = TopPosA + ((((t + 7) * 19)) + 20)
                    End If
                End If

            End If

            ' Multiple codes are counted from the Mult_Codes flags so the block rises 15 pixels
            ' per enabled code, e.g. 3 codes give y = MyHeight + Zo - 145. With bottom assumptions
            ' a side table is drawn instead.
            If DS.Stages(MyN).UseMultipleCodes Then
                If Not Show_AssumptionsInBottomB Then
                    RqdCount = 0
                    For i0 = 0 To DS.Stages(MyN).MultCode.Count - 1
                        If DS.Stages(MyN).Mult_Codes(i0) Then
                            RqdCount = RqdCount + 1
                        End If
                    Next

                    Call Draw_UserDesignCodesG(g, DS.Stages(MyN), UserSoilCodes, 6, MyWidth - 600, MyHeight + Zo - 100 - (15 * RqdCount), 300, FontDim, FontDim)

                Else

                    Call Draw_UserSoilCodeTableOnSide(g, DS.Stages(MyN).MultCode, UserSoilCodes, PS.X, TopPosA, 100, t, FontDim, FontDim, False, TextCollD, DS)

                    TopPosA = TopPosA + ((((t + 7) * 19)) + 20)

                End If
            End If
        Catch ex As Exception
        End Try


        '#### DRAW THE LEGEND FOR RESULTS ####
        Try
            If ModMain.ShowResultLegend = True Then
                If DS.Stages(MyN).IsCalculated And DS.IsCalculated Then
                    If DrawMyResults(28) And ModMain.Show_Assumptions Then
                        ' XCollectorDimension is the pixel width right of the drawn section. It is
                        ' set only with flag 28 and assumptions shown, otherwise it stays 0.
                        XCollectorDimension = CInt(MyWidth - (MyG.ScaleX * (MyG.Xmax - MyG.Xmin)) - Xo)
                    End If
                    Call DrawDesignSectionResultLegend(g, DS.GlobalXY, Zo, Zo + 30, MyWidth, DrawMyResults, ModMain.DrawResultsSettings, True, FontMain, APress, XCollectorDimension, DS)
                End If
            End If
        Catch ex As Exception
        End Try


        Try
            If Not DS.UseCustomLineMode Then
                If Not ModMain.Show_Assumptions Then
                    ' A negative position code skips the table. Otherwise the table starts at Xo +
                    ' 100, Zo - 30: code 0 moves it to Xo + 10, code 1 to the right edge, code 2
                    ' to the bottom-right corner and code 3 to the bottom at Xo + 100; other codes
                    ' keep the start.
                    If ModMain.Show_Soil_CF And DS.CustomSoilLineTablePosition >= 0 Then
                        XPosition = Xo + 100
                        YPosition = Zo - 30
                        Select Case DS.CustomSoilLineTablePosition
                            Case 0
                                XPosition = Xo + 10
                            Case 1
                                XPosition = CInt(Xo + (DS.MyInfo.Right - DS.MyInfo.Left) * MyG.ScaleX - 10)
                            Case 2
                                XPosition = CInt(Xo + (DS.MyInfo.Right - DS.MyInfo.Left) * MyG.ScaleX - 10)
                                YPosition = CInt(Zo + (DS.MyInfo.Top - DS.MyInfo.Bottom) * MyG.ScaleY - 10)
                            Case 3
                                YPosition = CInt(Zo + (DS.MyInfo.Top - DS.MyInfo.Bottom) * MyG.ScaleY - 10)
                        End Select
                        Call DrawSoilPropertyTableBoring(g, DS, MyN, XPosition, YPosition, DS.ProjectInfo, MyG, FontMain, Color.Yellow, Project3D.Borings, Project3D.Soils)
                    End If
                End If

            End If
        Catch ex As Exception
        End Try


        If ModMain.ShowAxes Then
            Try
                Call DrawGraphAxes(g, Xo, Zo, MyG, FontDim, FontDim)
            Catch ex As Exception
            End Try
        End If

        Try
            ' A linked section shows its parent's name as well, e.g. "Wall(PARENT: Base)".
            If Not DS.LinkToDesignSection Then
                Call DrawSectionName(g, MyWidth, MyHeight, Xo, Zo, DS.Name, FontLargeText)
            Else
                strX = DS.Name & "(PARENT: " & DesignSections(DS.LinkIndex).Name & ")"
                Call DrawSectionName(g, MyWidth, MyHeight, Xo, Zo, strX, FontLargeText)
            End If
        Catch ex As Exception
        End Try
        Try
            ' The excavate and backfill previews draw the same black shape at the clicked point,
            ' and only while ClickXY is positive and UseClickedXY is set.
            If ModMain.PushExcavate And ModMain.ClickXY > 0 And ModMain.UseClickedXY Then
                Call DrawExcavate(g, ModMain.ClickedX, ModMain.ClickedY, MyN, Xo, Zo, MyG, DS.MyInfo, DS, Color.Black)
            End If
        Catch ex As Exception
        End Try
        Try
            If ModMain.PushBackfill And ModMain.ClickXY > 0 And ModMain.UseClickedXY Then
                Call DrawExcavate(g, ModMain.ClickedX, ModMain.ClickedY, MyN, Xo, Zo, MyG, DS.MyInfo, DS, Color.Black)
            End If
        Catch ex As Exception
        End Try

        ' Only the fonts created in this routine are disposed; borrowed ModMain screen fonts stay
        ' alive for the rest of the program.
        If Not UseScreenFontsB Then
            FontMain.Dispose()
            FontDim.Dispose()
            FontLargeText.Dispose()
        End If

    End Sub
End Module
