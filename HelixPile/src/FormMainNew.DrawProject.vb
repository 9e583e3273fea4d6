Partial Public Class FormMainNew
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' MyHeight is passed ByRef and is overwritten further down from the control height, so the
    ''' caller's variable gets the recomputed drawing height back. nSection indexes
    ''' Project3D.DesignSections and picks the section whose stage and results are shown.
    ''' </summary>
    Public Sub DrawProject(ByRef g As System.Drawing.Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, nSection As Integer)

        '3. BORINGS AND SOIL LAYERS
        '4. GROUND-WATER
        '5. SOIL-PROPERTIES TABLE
        '8. FOOTINGS
        '9. DISTRIBUTED (SURFACE) LOADS
        '11. PROJECT NAME
        '14. RESULTS TABLE
        '20. LEGEND OF RESULT COLORS

        STB.Panels(0).Text = "Stage: " & Project3D.DesignSections(nSection).StageCur
        WhatCalledMe = "CLEAR"
        STB.Panels(5).Text = "(" & GeneralInfo().UnitL & ", " & GeneralInfo().UnitD & ", " & GeneralInfo().UnitF & ")"

        Dim width1Result As Double
        Dim x As Double
        Dim z, j, i As Integer
        ' LeftResults below starts at this value and is passed to SetDrawingScales as the
        ' horizontal extent of the drawing. It only changes when result columns need room on the
        ' right.
        Dim LeftBorder As Integer = 125 'measure from left edge of graph to left edge of borings
        Dim LeftResults As Integer = LeftBorder
        Dim cc As String
        ' Running top of the side tables (assumptions and soil codes); each table drawn later adds
        ' its own height to it.
        Dim YbottomX As Integer = Zo - 60 'just inside bottom line
        ' Later reset to 60 when the depth-capacity graph is drawn, and then handed to the
        ' settlement graph, so the depth graph has to be drawn before the settlement graph.
        Dim YbottomXoriginal As Integer = YbottomX
        Dim DeltaYtext As Integer = 7
        Dim TopRight, BottomRight As New System.Drawing.Point
        ' Although declared Static, it is reset to -1 on every call further down, so a value never
        ' carries over between redraws; it goes up by one for each result column drawn.
        Static RowNo As Integer = -1 'has a row been printed yet?
        ' Horizontal pixel step between neighbouring result columns; BottomRight.X advances by
        ' this amount after a column is drawn.
        Dim RowWidth As Integer = 80
        Dim AxialPYwidth As Integer = 0 ' least height of the settlement p-y chart; DrawSettlementPY_Graph grows it to the scaled pile length
        Dim UseRows As Boolean = False
        Dim RowAlignRight, RowAlignBottom As Boolean
        ' Vertical step used in place of RowWidth when result columns stack downwards
        ' (RowAlignRight); it also enters the height threshold for that compact layout.
        Dim WidthAssumptionsAlign As Integer = 180
        Dim ResultsShown As Boolean = False 'only so many results are drawn
        Dim CurrentStageResultsAreShown As Boolean = False
        Dim fntBoring As Font = MyFontSmall
        Dim fntText As Font = MyFontMedium
        Dim fntTextLrg As Font = MyFontLarge
        Dim nSectionParent As Integer
        Dim fntAssump As Font = MyFontMedium
        Dim ShadeText As Boolean = False


        'find parent design section 
        nSectionParent = nSection
        ' Geometry is taken from the parent design section. A negative return means there is no
        ' parent, so the section is treated as its own parent.
        nSectionParent = GetMyDSparent(Project3D.DesignSections, nSectionParent)
        If nSectionParent < 0 Then
            nSectionParent = nSection
        End If

        ' Stage tabs are renamed from the parent's stages. If there are more stages than tab
        ' pages, the index error ends the loop quietly and the remaining tabs keep their old
        ' names.
        Try
            For i = 0 To Project3D.DesignSections(nSectionParent).Stages.Count - 1
                TBC_Stages.TabPages(i).Text = Project3D.DesignSections(nSectionParent).Stages(i).Name
            Next
        Catch ex As Exception

        End Try


        RowNo = -1 'reset number of rows each time the whole template is re-drawn
        ' Keeps StageCur in step with the selected tab and clamps it to 0..Stages.Count-1.
        ' Example: a SelectedIndex of -1 gives Min(-1, n-1) = -1 and then Max(-1, 0) = 0; a
        ' SelectedIndex of 5 with 3 stages gives 2.
        If Project3D.DesignSections(nSection).StageCur <> TBC_Stages.SelectedIndex Then
            Project3D.DesignSections(nSection).StageCur = Math.Min(TBC_Stages.SelectedIndex, Project3D.DesignSections(nSection).Stages.Count - 1)
            Project3D.DesignSections(nSection).StageCur = Math.Max(Project3D.DesignSections(nSection).StageCur, 0)
        End If
        ' From here on i is reused as the current stage index for every drawing call.
        i = Project3D.DesignSections(nSection).StageCur

        ' The plot window is copied from the section extents, with Top mapped to Ymax and Bottom
        ' to Ymin, so model Z increases upwards.
        Project3D.DesignSections(nSection).GlobalXY.Xmax = Project3D.DesignSections(nSection).MyInfo.Right
        Project3D.DesignSections(nSection).GlobalXY.Xmin = Project3D.DesignSections(nSection).MyInfo.Left
        Project3D.DesignSections(nSection).GlobalXY.Ymax = Project3D.DesignSections(nSection).MyInfo.Top
        Project3D.DesignSections(nSection).GlobalXY.Ymin = Project3D.DesignSections(nSection).MyInfo.Bottom
        Project3D.DesignSections(nSection).GlobalXY.Xtitle = "X (" & Project3D.DesignSections(nSection).ProjectInfo.UnitL & ")"
        Project3D.DesignSections(nSection).GlobalXY.Ytitle = "Z (" & Project3D.DesignSections(nSection).ProjectInfo.UnitL & ")"
        'set the scale of the section so that the selected area will fill the entire drawing template

        'HERE DETERMINE TEMPLATE WITDH
        Dim LeftTableWidth As Integer = MyWidth
        Dim RightTableWidth As Integer = 250
        ' Available height is the control height less the toolbar height and the top offset Zo.
        MyHeight = Me.Height - ZB_Tlb - Zo
        CurrentStageResultsAreShown = False


        'determine if we want to make space for right table
        'this puts a scale restriction on the drawing
        If (Project3D.DesignSections(nSection).Stages(i).SoilCode_Use = True) Or (Project3D.DesignSections(nSection).Stages(i).UseMultipleCodes = True) Then
            If Project3D.DesignSections(nSection).Stages(i).UseMultipleCodes = False Then
                Select Case Project3D.DesignSections(nSection).Stages(i).SoilCode_Index
                    Case 39, 40
                        RightTableWidth = 300
                End Select
            End If
        End If

        ' Both branches collect the same result flags. Without the assumption table, soil codes or
        ' shown results switch on row layout; with the table, the left area shrinks by
        ' RightTableWidth + 40 (for example 1000 - 250 - 40 = 710), a width used only for placing
        ' the section name.
        If Show_Assumptions = False Then
            If Project3D.DesignSections(nSection).Stages(i).SoilCode_Use = True Or Project3D.DesignSections(nSection).Stages(i).UseMultipleCodes = True Then
                UseRows = True
            End If
            ' Flow-net results 11, 12, 15, 16 and 17 count as shown results only once the stage
            ' flow net has been calculated.
            If Project3D.DesignSections(nSection).Stages(i).FlowNetIsCalculated Then
                If DrawMyResults(12) Then CurrentStageResultsAreShown = True
                If DrawMyResults(11) Then CurrentStageResultsAreShown = True
                If DrawMyResults(16) Then CurrentStageResultsAreShown = True
                If DrawMyResults(17) Then CurrentStageResultsAreShown = True
                If DrawMyResults(15) Then CurrentStageResultsAreShown = True
            End If
            ' Result 25 or any of the ratio flags counts as shown only when the section has been
            ' calculated.
            If Project3D.DesignSections(nSection).IsCalculated Then
                ResultsShown = False
                If DrawMyResults(25) Then
                    ResultsShown = True
                    CurrentStageResultsAreShown = True
                End If
                If Show_Ratio_Combined Or ResultsShown Or Show_Ratio_Moment Or Show_Ratio_Shear Then CurrentStageResultsAreShown = True
            End If
            If CurrentStageResultsAreShown = True Then
                UseRows = True
            End If
        Else
            LeftTableWidth = MyWidth - RightTableWidth - 40

            If Project3D.DesignSections(nSection).Stages(i).FlowNetIsCalculated Then
                If DrawMyResults(12) Then CurrentStageResultsAreShown = True
                If DrawMyResults(11) Then CurrentStageResultsAreShown = True
                If DrawMyResults(16) Then CurrentStageResultsAreShown = True
                If DrawMyResults(17) Then CurrentStageResultsAreShown = True
                If DrawMyResults(15) Then CurrentStageResultsAreShown = True
            End If
            If Project3D.DesignSections(nSection).IsCalculated Then
                ResultsShown = False
                If DrawMyResults(25) Then
                    ResultsShown = True
                    CurrentStageResultsAreShown = True
                End If
                If Show_Ratio_Combined Or ResultsShown Or Show_Ratio_Moment Or Show_Ratio_Shear Then CurrentStageResultsAreShown = True
            End If
        End If
        ' On short screens with soil codes, the text font is scaled so that about z rows of table
        ' text fit. Starting from 32, five is taken off for each missing spring type and five
        ' added for earthquake, all read from stage 0, then one more is added. Example: 300 px
        ' free and z = 33 gives Int(9.09) = 9 px, never below 7.
        If (Project3D.DesignSections(nSection).Stages(i).SoilCode_Use Or Project3D.DesignSections(nSection).Stages(i).UseMultipleCodes) And MyHeight - Zo < 370 Then
            z = 32 'base value of height
            If Not Project3D.DesignSections(nSection).Stages(0).UseConventional Then z = z - 5 'no conventinal spring
            If Not Project3D.DesignSections(nSection).Stages(0).UseSprings Then z = z - 5 'no soil springs
            If Project3D.DesignSections(nSection).Stages(0).EQ_Use Then z = z + 5
            z = z + 1 'base
            width1Result = (MyHeight - Zo - TBC_Stages.Height - STB.Height) / z
            width1Result = Int(width1Result)
            width1Result = Math.Max(width1Result, 7)
            fntText = New Font(MyFontMedium.FontFamily, width1Result, FontStyle.Regular, GraphicsUnit.Pixel)
        End If

        ' When results are shown, the drawing is narrowed so it ends RightTableWidth + 20 px from
        ' the right edge, leaving room for result columns. TopRight.Y is still 0 here, so with
        ' assumptions the side tables start at y = 140.
        If CurrentStageResultsAreShown Then
            LeftResults = MyWidth - RightTableWidth - 20
            If Show_Assumptions Then
                YbottomX = TopRight.Y + 140
            Else
                YbottomX = Zo
            End If
        End If

        '2. DRAW BORINGS AND LAYERS======================================================================
        TopRight.X = LeftResults + 20
        ' BottomRight is the anchor for the first result column: x at the right of the drawing
        ' area, y 20 px above Zo.
        BottomRight.X = TopRight.X
        BottomRight.Y = Zo - 20
        If Project3D.DesignSections(nSection).Stages(i).SoilCode_Use Or Project3D.DesignSections(nSection).Stages(i).UseMultipleCodes Then
            ' Compact layout for heights under 600 px (400 + 180 + 20) with results shown:
            ' everything moves 80 px left and result columns stack down instead of across.
            ' Example: LeftResults 730 becomes 650, and BottomRight.X becomes 670.
            If MyHeight < 400 + WidthAssumptionsAlign + 20 And CurrentStageResultsAreShown = True Then
                LeftResults = LeftResults - 80
                RowAlignBottom = False
                RowAlignRight = True
                TopRight.X = LeftResults + 80
                BottomRight.X = LeftResults + 20
                BottomRight.Y = Zo
                YbottomX = Zo - 20
            End If
        End If
        ' Every later conversion from model to pixel coordinates depends on the scales set here,
        ' so this call must come before any drawing.
        SetDrawingScales(Project3D.DesignSections(nSection).GlobalXY, LeftResults, MyHeight, Xo, Zo) 'set scales for this graph


        ' An optional user-fixed scale replaces the fitted scale just computed.
        If OptionSetActualScale Then
            SetDrawingScaleActual(g, Project3D.DesignSections(nSection).GlobalXY, Project3D.GeneralInfo, ActualUserScale) 'set scales for this graph
        End If

        'set the load scale for graphical illustration of loads on the drawing
        SCLLOAD = DetermineLoadDrawingScale(i, Project3D.DesignSections(nSection), Project3D.DesignSections(nSection).GlobalXY, False, True)
        'set the plate load scale (used for plate/conc footing loads)
        SCLPLATEresults = DeterminePlateLoadDrawingScale(i, Project3D.DesignSections(nSection), Project3D.DesignSections(nSection).GlobalXY)

        'set the line load scale for graphical illustration of line loads on the drawing
        SCLlineLoad = DetermineLoadDrawingScale(i, Project3D.DesignSections(nSection), Project3D.DesignSections(nSection).GlobalXY, True, False)
        SCLlineLoad *= 1.25 'increase line load scale
        Dim GRAPHpile As GraphSetting
        ' This copy is taken after the scales are set, so it carries them whether GraphSetting is
        ' copied or shared.
        GRAPHpile = Project3D.DesignSections(nSection).GlobalXY
        Dim UseXYlimitsPile As ProjectInformation
        UseXYlimitsPile = Project3D.DesignSections(nSection).MyInfo

        ' When result axes are displayed, load arrows are drawn at a third of their size so they
        ' do not crowd the result graphs.
        If ResultAxesDisplayed(Project3D.DesignSections(nSection), i, DrawMyResults) = True Then
            SCLLOAD /= 3
            SCLlineLoad /= 3
        End If


        ' The same flag later controls the transparent model and whether the demo-mode note is
        ' drawn.
        Dim UseDemoMode As Boolean = ResultsAreShown(Project3D.DesignSections(nSection), i, DrawMyResults)

        Dim UseTransparentMode As Boolean = False
        Dim TransparentLevel As Integer = 125
        Dim ShadeTransparentColorLevel As Integer = TransparentLevel
        ' Transparency applies only to calculated sections with ShowTransparentModel set. Shading
        ' is 25 levels lighter than the model, floored at 0; for example a level of 20 gives 0.
        If Project3D.DesignSections(nSection).IsCalculated = True Then
            If ShowTransparentModel Then
                UseTransparentMode = UseDemoMode
                TransparentLevel = ShowTransparentLevel
                ShadeTransparentColorLevel = Math.Max(TransparentLevel - 25, 0)
            End If
        End If

        ' Borings, layers and water are drawn without anti-aliasing; it is switched on before the
        ' loads and piles are drawn.
        g.SmoothingMode = Drawing2D.SmoothingMode.None

        'DRAW BORINGS
        Dim ShowArrowOnBoring As Boolean = False

        ' Borings are drawn once before the layers and again after them, so they show both under
        ' and over the layer fills. Both calls are skipped when borings are drawn on the side in
        ' custom-line mode.
        Try
            If Not (ShowBoringOnSide And Project3D.DesignSections(nSectionParent).UseCustomLineMode) Then
                DrawMyBorings(g, MyWidth, MyHeight, Project3D.Borings, GRAPHpile, UseXYlimitsPile, Xo, Zo, i, Project3D.DesignSections(nSectionParent), UseTransparentMode, TransparentLevel, fntBoring, fntText, ShowBoringOnSide, ShowArrowOnBoring, Project3D.Soils)
            End If
        Catch : End Try

        'DRAW SOIL LAYERS
        If Not Project3D.DesignSections(nSection).UseCustomLineMode Then
            Try
                ' Layers come from the parent's stage and the parent's boring; this call is gated
                ' on the section's own custom-line flag, whereas the custom layers below use the
                ' parent's flag.
                DrawLayers(g, MyWidth, MyHeight, Project3D.DesignSections(nSectionParent).Stages(i), GRAPHpile, UseXYlimitsPile, Xo, Zo, Project3D.DesignSections(nSectionParent).BoringIndex, UseTransparentMode, TransparentLevel, Project3D.DesignSections(nSectionParent).UseRightWall, Project3D.DesignSections(nSectionParent).ProjectInfo.Bottom, Project3D) 'show soil layers
            Catch : End Try
        End If


        Try
            ' Custom-line sections draw their own soil polygons and layer lines in place of
            ' boring-based layers.
            If Project3D.DesignSections(nSectionParent).UseCustomLineMode Then
                DrawCustomSoilLayers(g, GRAPHpile, i, Project3D.DesignSections(nSectionParent), Xo, Zo, UseTransparentMode, TransparentLevel)
                DrawCustomLayerLines(g, Project3D.DesignSections(nSectionParent), GRAPHpile, Xo, Zo, MyFontSmall)
            End If
        Catch : End Try


        'DRAW BORINGS
        Try
            If Not (ShowBoringOnSide And Project3D.DesignSections(nSectionParent).UseCustomLineMode) Then
                DrawMyBorings(g, MyWidth, MyHeight, Project3D.Borings, GRAPHpile, UseXYlimitsPile, Xo, Zo, i, Project3D.DesignSections(nSectionParent), UseTransparentMode, TransparentLevel, fntBoring, fntText, ShowBoringOnSide, ShowArrowOnBoring, Project3D.Soils)
            End If
        Catch : End Try

        Try
            ' CPT graphs sit side by side and each one moves the margin 75 px right. The margin
            ' starts at 60 when the first pile, less 100 px, falls within 140 px of the origin.
            ' Example: (X - Xmin) = 5, ScaleX = 40, Xo = 50 gives 200 - 100 - 50 = 50, so the
            ' margin is 60.
            If Project3D.DesignSections(nSectionParent).CPTindex >= 0 Then
                Dim CPT_leftMargin As Integer = 0
                If Project3D.DesignSections(nSectionParent).PileSupports.Count > 0 Then
                    x = (Project3D.DesignSections(nSectionParent).PileSupports(0).X - GRAPHpile.Xmin) * GRAPHpile.ScaleX - 100 - Xo
                    If x < 140 Then CPT_leftMargin = 60
                End If

                If Show_CPT_SBTN = True Then
                    ' Depths are measured from EL(1) of the parent's boring, which is passed to
                    ' every log graph.
                    Project3D.CPTlogs(Project3D.DesignSections(nSectionParent).CPTindex).DrawSBTNgraph(g, Project3D.DesignSections(nSectionParent).MyInfo, GRAPHpile.ScaleY, Project3D.Borings(Project3D.DesignSections(nSectionParent).BoringIndex).EL(1), Xo, Zo, fntText, fntBoring, 150, GRAPHpile, Project3D.DesignSections(nSectionParent), CPT_leftMargin)
                    CPT_leftMargin += 75
                End If
                If DrawMyResults(45) = True Then
                    Project3D.CPTlogs(Project3D.DesignSections(nSectionParent).CPTindex).Draw_qtgraph(g, Project3D.DesignSections(nSectionParent).MyInfo, GRAPHpile.ScaleY, Project3D.Borings(Project3D.DesignSections(nSectionParent).BoringIndex).EL(1), Xo, Zo, fntText, fntBoring, 150, GRAPHpile, Project3D.DesignSections(nSectionParent), CPT_leftMargin)
                    CPT_leftMargin += 75
                End If
                If DrawMyResults(46) = True Then
                    Project3D.CPTlogs(Project3D.DesignSections(nSectionParent).CPTindex).Draw_fsgraph(g, Project3D.DesignSections(nSectionParent).MyInfo, GRAPHpile.ScaleY, Project3D.Borings(Project3D.DesignSections(nSectionParent).BoringIndex).EL(1), Xo, Zo, fntText, fntBoring, 150, GRAPHpile, Project3D.DesignSections(nSectionParent), CPT_leftMargin)
                    CPT_leftMargin += 75
                End If
                If DrawMyResults(47) = True Then
                    Project3D.CPTlogs(Project3D.DesignSections(nSectionParent).CPTindex).Draw_u2graph(g, Project3D.DesignSections(nSectionParent).MyInfo, GRAPHpile.ScaleY, Project3D.Borings(Project3D.DesignSections(nSectionParent).BoringIndex).EL(1), Xo, Zo, fntText, fntBoring, 150, GRAPHpile, Project3D.DesignSections(nSectionParent), CPT_leftMargin)
                End If

            End If
        Catch : End Try

        Try

            ' The SPT log is drawn when soil properties are requested or when any helical setting
            ' derives soil values from SPT. Bearing equation 7 counts only for a Texas-cone
            ' record.
            If DrawMyResults(35) = True Or Show_Soil_CF = True Then
                Dim UseSPT_data As Boolean = False
                If Project3D.DesignSections(nSectionParent).Stages(i).HelicalSettings.Soil_EstimateE_FromSPT = True Then UseSPT_data = True
                If Project3D.DesignSections(nSectionParent).Stages(i).HelicalSettings.Soil_EstimateSu_FromSPT = True Then UseSPT_data = True
                If Project3D.DesignSections(nSectionParent).Stages(i).HelicalSettings.SoilFrictionFromSPT > 0 Then UseSPT_data = True
                If Project3D.DesignSections(nSectionParent).Stages(i).HelicalSettings.BearingCapEquation = 2 Then UseSPT_data = True
                If Project3D.DesignSections(nSectionParent).Stages(i).HelicalSettings.BearingCapEquation = 7 Then
                    If Project3D.SPT_Records(Project3D.DesignSections(nSectionParent).SPTindex).IsTexasCone = True Then
                        UseSPT_data = True
                    End If
                End If

                If UseSPT_data = True Or (Show_Soil_CF = True) Then
                    If Project3D.DesignSections(nSectionParent).SPTindex >= 0 Then
                        Dim SPT_leftMargin As Integer = 0
                        If Project3D.DesignSections(nSectionParent).PileSupports.Count > 0 Then
                            x = (Project3D.DesignSections(nSectionParent).PileSupports(0).X - GRAPHpile.Xmin) * GRAPHpile.ScaleX - 100 - Xo
                            If x < 140 Then SPT_leftMargin = 60
                        End If
                        Project3D.SPT_Records(Project3D.DesignSections(nSectionParent).SPTindex).DrawSPTgraph(g, Project3D.DesignSections(nSectionParent).MyInfo, GRAPHpile.ScaleY, Project3D.Borings(Project3D.DesignSections(nSectionParent).BoringIndex).EL(1), Xo, Zo, fntText, fntBoring, 150, GRAPHpile, Project3D.DesignSections(nSectionParent), SPT_leftMargin)
                        ' The RQD graph is added 50 px right of the SPT graph, and only when the
                        ' record has RQD values.
                        If Project3D.SPT_Records(Project3D.DesignSections(nSectionParent).SPTindex).MaxRQD > 0 Then
                            Project3D.SPT_Records(Project3D.DesignSections(nSectionParent).SPTindex).DrawRQDgraph(g, Project3D.DesignSections(nSectionParent).MyInfo, GRAPHpile.ScaleY, Project3D.Borings(Project3D.DesignSections(nSectionParent).BoringIndex).EL(1), Xo, Zo, fntText, fntBoring, 150, GRAPHpile, Project3D.DesignSections(nSectionParent), SPT_leftMargin + 50)
                        End If
                    End If
                End If
            End If
        Catch : End Try

        'DRAW GROUND SURFACE - reinforcement of layer shading
        Try
            ' The ground surface is redrawn over the layer shading to reinforce it.
            DrawStageSurface(g, Xo, Zo, Project3D.DesignSections(nSectionParent).Stages(i), UseXYlimitsPile, GRAPHpile, Project3D.DesignSections(nSectionParent), fntBoring)
        Catch : End Try

        'DRAW GROUND-WATER  
        If Project3D.DesignSections(nSection).IsCalculated AndAlso Project3D.DesignSections(nSection).Stages(i).FlowNetIsCalculated And DrawMyResults(14) Then
            Try
                DrawGroundWaterGrid(g, Project3D.DesignSections(nSection).Stages(i).Pwp, GRAPHpile, UseXYlimitsPile, Xo, Zo)
            Catch : End Try
        End If


        Try
            ' The water table's horizontal limits come from nSectionCur's project extents, not
            ' from nSection.
            DrawGroundWaterTable(g, Project3D.DesignSections(nSectionParent).Stages(i).Water, Project3D.DesignSections(nSectionParent).Stages(i), i, Xo, Zo, GRAPHpile, UseXYlimitsPile, True, Project3D.DesignSections(nSectionCur).ProjectInfo.Left, Project3D.DesignSections(nSectionCur).ProjectInfo.Right, UseTransparentMode, TransparentLevel, fntText)
        Catch : End Try

        Try
            ' Waves are drawn after the water table so they sit on top of it.
            DrawDeepEX2D.DrawWaves(g, Project3D.DesignSections(nSectionParent).Stages(i).Water, Project3D.DesignSections(nSectionParent).Stages(i), Xo, Zo, GRAPHpile, UseXYlimitsPile, False, 0, 0, fntText, Project3D.DesignSections(nSectionCur), limYmin, limYmax)
        Catch : End Try


        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        'DRAW SURCHARGES
        Try
            DrawSurcharges(g, Project3D.DesignSections(nSectionParent).Surcharges, Project3D.DesignSections(nSectionParent).Stages(), i, Xo, Zo, GRAPHpile, UseXYlimitsPile, SCLLOAD, Project3D.DesignSections(nSectionParent), UseTransparentMode, ShadeTransparentColorLevel, fntText) 'show our surcharges
        Catch : End Try

        'DRAW LINE LOADS
        Try
            DrawLineLoads(g, Project3D.DesignSections(nSectionParent).LineLoads, i, Xo, Zo, GRAPHpile, UseXYlimitsPile, SCLlineLoad, UseTransparentMode, ShadeTransparentColorLevel, fntText)
        Catch : End Try


        Dim UseEnvelopeMode As Integer = 0  '0: none   1: show current stage envelopes   2: show global (all stage) max envelopes
        Dim ShowLegend As Boolean = False
        ' Pile and load data default to the parent section and switch to the section itself once
        ' both it and the current stage are calculated.
        Dim UseResultsDS As Integer = nSectionParent
        Try
            If Project3D.DesignSections(nSection).IsCalculated = True And Project3D.DesignSections(nSection).Stages(i).IsCalculated = True Then
                UseResultsDS = nSection
            End If
        Catch : End Try
        Dim XminTemp As Double
        Dim XmaxTemp As Double

        ' Horizontal view window centred on ViewY. Example: ViewY = 10 and ViewWidth = 8 give
        ' 6..14; it bounds the pile-cap drawing and its midpoint 10 is used for cap results.
        XminTemp = Project3D.DesignSections(nSection).ViewY - Project3D.DesignSections(nSection).ViewWidth / 2
        XmaxTemp = Project3D.DesignSections(nSection).ViewY + Project3D.DesignSections(nSection).ViewWidth / 2

        '9. DRAW PILES====================================================================================
        Try
            ShowLegend = False
            ResultsShown = False
            ' The legend and envelopes are drawn only with result 25 on a calculated stage. Global
            ' envelopes win over current-stage envelopes because they are checked second.
            If DrawMyResults(25) And Project3D.DesignSections(nSection).IsCalculated = True And Project3D.DesignSections(nSection).Stages(i).IsCalculated = True Then
                UseResultsDS = nSection
                ShowLegend = True
                ResultsShown = True
                If ModMain.Show_Envelopes = True Then UseEnvelopeMode = 1
                If ModMain.Show_GlobalEnvelopes = True Then UseEnvelopeMode = 2
            End If
            ' Mode 0 draws pile supports; any other value draws pile caps from the footings.
            If Project3D.DesignSections(nSection).DaldaDexanalysisMode = 0 Then
                DrawPileSupports(g, Project3D.DesignSections(UseResultsDS).PileSupports, GRAPHpile, UseXYlimitsPile, Xo, Zo, SCLPLATEresults, i, UseTransparentMode, ShadeTransparentColorLevel, ShowLegend, UseEnvelopeMode, fntText, Project3D.DesignSections(nSection))
            Else
                DrawPileCaps(g, Project3D.DesignSections(UseResultsDS).Footings, GRAPHpile, UseXYlimitsPile, Xo, Zo, SCLPLATEresults, i, UseTransparentMode, ShadeTransparentColorLevel, ShowLegend, UseEnvelopeMode, fntText, Project3D.DesignSections(nSection), True, XminTemp, XmaxTemp)
            End If
        Catch : End Try


        ' Ratio displays also need results from the section itself, so they switch the data source
        ' in the same way.
        If Show_Ratio_Combined Or Show_Ratio_Moment Or Show_Ratio_Shear Then
            If Project3D.DesignSections(nSection).IsCalculated = True And Project3D.DesignSections(nSection).Stages(i).IsCalculated = True Then
                UseResultsDS = nSection
            End If
        End If

        If Project3D.DesignSections(nSection).DaldaDexanalysisMode = 0 Then
            ' '9. DRAW PILES & STRUCTURAL RATIO====================================================================================

            Try
                ' A non-zero pile count acts as True. Only the first pile's loads, trapezoidal
                ' loads and moments are drawn, and the load direction it returns decides whether
                ' bore pressures are shown.
                If Project3D.DesignSections(nSectionParent).PileSupports.Count Then
                    Dim UseMyborePressures As Boolean = Project3D.DesignSections(UseResultsDS).PileSupports(0).MyLoads.DetermineLoadDirection(i, Project3D.DesignSections(UseResultsDS), Project3D.DesignSections(UseResultsDS).PileSupports(0).MyRes, Show_ResultControling, Show_ResultTension)
                    Project3D.DesignSections(UseResultsDS).PileSupports(0).MyLoads.Draw(g, i, Xo, Zo, GRAPHpile, UseXYlimitsPile, SCLlineLoad, False, TransparentLevel, fntText, Project3D.DesignSections(UseResultsDS).PileSupports(0).MyPile, UseMyborePressures, ShadeText, DrawHelicalPileResults.ShowYYaxisType)
                    Project3D.DesignSections(UseResultsDS).PileSupports(0).myLoadsTrap.Draw(g, i, Xo, Zo, GRAPHpile, UseXYlimitsPile, SCLlineLoad, False, TransparentLevel, fntText, Project3D.DesignSections(UseResultsDS).PileSupports(0).MyPile, UseMyborePressures, ShadeText)
                    Project3D.DesignSections(UseResultsDS).PileSupports(0).MyLoads.DrawMoment(g, i, GRAPHpile.ScaleX, GRAPHpile.ScaleY, Xo, Zo, UseXYlimitsPile, SCLlineLoad, fntText)
                End If
            Catch : End Try
        End If

        If Project3D.DesignSections(nSection).DaldaDexanalysisMode = 0 Then
            Try
                ' Result graph positions are laid out rightwards from the current BottomRight.X in
                ' RowWidth steps, based on which results are selected.
                Project3D.DesignSections(UseResultsDS).PileSupports(0).SetGraphPositionsFromRight(Project3D.DesignSections(UseResultsDS), GRAPHpile, BottomRight.X, RowWidth, DrawMyResults)
            Catch : End Try

            '14. PRINT TABLE OF PILE MOMENTS/SHEARS==================================================

            Try
                ' The depth-capacity graph replaces YbottomXoriginal with 60 before the settlement
                ' graph below uses it.
                If DrawMyResults(28) = True And Project3D.DesignSections(UseResultsDS).IsCalculated = True Then
                    If Project3D.DesignSections(UseResultsDS).Stages(0).HelicalSettings.PerformDepthAnalysis = True Then
                        YbottomXoriginal = 60
                        Project3D.DesignSections(UseResultsDS).PileSupports(0).DrawDepthCapGraph(i, g, Project3D.DesignSections(nSectionParent).MyInfo, GRAPHpile.ScaleY, Project3D.Borings(Project3D.DesignSections(nSectionParent).BoringIndex).Z, Xo, Zo, fntText, fntBoring, BottomRight.X, GRAPHpile, Project3D.DesignSections(nSectionParent))
                    End If
                End If
            Catch : End Try


            Try
                If DrawMyResults(39) = True And Project3D.DesignSections(UseResultsDS).IsCalculated And Project3D.DesignSections(UseResultsDS).PileSupports(0).IsHelical = True Then
                    If Project3D.DesignSections(UseResultsDS).PileSupports(0).MyRes.TorqueIsCalculated Then
                        ' The torque graph starts one column to the right of the anchor; for
                        ' example 670 + 80 = 750.
                        Dim LeftMarginTorque As Integer = BottomRight.X + RowWidth
                        Project3D.DesignSections(UseResultsDS).PileSupports(0).MyRes.DrawTorqueGraph(i, g, Project3D.DesignSections(nSectionParent).MyInfo, GRAPHpile.ScaleY, Project3D.Borings(Project3D.DesignSections(nSectionParent).BoringIndex).Z, Xo, Zo, fntText, fntBoring, RowWidth, GRAPHpile, Project3D.DesignSections(nSectionParent), DrawMyResults(40), 0, LeftMarginTorque, Project3D.DesignSections(nSectionParent).PileSupports(0))
                    End If
                End If
            Catch : End Try


            'draw pile settlement results
            Try
                ' Settlement results are gated on nSectionCur's calculated state and the current
                ' stage's settlement setting.
                If DrawMyResults(24) = True And Project3D.DesignSections(nSectionCur).IsCalculated Then
                    If Project3D.DesignSections(nSectionCur).Stages(i).HelicalSettings.PerformSettlementAnalysis Then
                        Project3D.DesignSections(UseResultsDS).PileSupports(0).DrawSettlementPY_Graph(i, g, Project3D.DesignSections(nSectionParent).MyInfo, GRAPHpile.ScaleY, Project3D.Borings(Project3D.DesignSections(nSectionParent).BoringIndex).Z, Xo, Zo, fntText, fntBoring, BottomRight.X, GRAPHpile, Project3D.DesignSections(nSectionParent), AxialPYwidth, YbottomXoriginal)
                    End If
                End If
            Catch : End Try


            If Project3D.DesignSections(nSectionCur).IsCalculated = True AndAlso Project3D.DesignSections(nSectionCur).Stages(i).IsCalculated = True Then
                Try
                    If Show_Ratio_Combined Or Show_Ratio_Moment Or Show_Ratio_Shear Then
                        ' When several ratio flags are set, the last check wins: Shear over Moment
                        ' over Combined, so all three set gives "RAT(Shear)".
                        cc = "RAT"
                        If Show_Ratio_Combined Then cc = "RAT(Comb)"
                        If Show_Ratio_Moment Then cc = "RAT(Mom.)"
                        If Show_Ratio_Shear Then cc = "RAT(Shear)"

                        ' The colour scale is a 15 × 130 px bar at the anchor, topped by the
                        ' section's largest structural ratio STRmax.
                        DrawShadeMeasureWithInterColorUpperLimit1(g, BottomRight.X, BottomRight.Y, 15, 130, Project3D.DesignSections(nSectionCur).STRmax, cc, 8, fntBoring)

                        ' Moves the anchor for the next column, across by RowWidth or, in compact
                        ' layout, down by 180 px, and records that a column now exists.
                        If Not RowAlignRight Then
                            BottomRight.X += RowWidth
                        Else
                            BottomRight.Y += WidthAssumptionsAlign
                        End If
                        RowNo = RowNo + 1
                    End If
                Catch : End Try
            End If
        End If

        ' Lateral analysis curves are drawn only when no ratio or pile-result overlay occupies the
        ' piles.
        If Project3D.DesignSections(nSectionCur).IsCalculated = True AndAlso Project3D.DesignSections(nSectionCur).Stages(i).IsCalculated = True _
        AndAlso Not (Show_Ratio_Combined Or ResultsShown Or Show_Ratio_Moment Or Show_Ratio_Shear = True) Then
            Try
                If Project3D.DesignSections(nSectionCur).DaldaDexanalysisMode = 0 Then
                    Project3D.DesignSections(nSectionCur).DrawLateralAnalysisResults(g, i, Project3D.DesignSections(nSectionCur).PileSupports(0), DrawMyResults, GRAPHpile, Xo, Zo, DrawHelicalPileResults.ShowYYaxisType)
                End If

            Catch : End Try
        End If


        'draw cap results...
        If Project3D.DesignSections(nSection).DaldaDexanalysisMode = 1 Then
            ' Cap mode limits the cap results to the ViewY window computed above.
            Dim xthis As Double = XminTemp
            Dim xthis2 As Double = XmaxTemp
            DrawHelicalPileResults.DrawLateralAnalysisResultsPileCaps(g, i, DrawMyResults, GRAPHpile, Xo, Zo, 100, 50, Project3D.DesignSections(nSection), xthis, xthis2, DrawHelicalPileResults.ShowYYaxisType)

            If Project3D.DesignSections(nSectionCur).IsCalculated Then
                Try
                    'draw slab-on-grade or piled cap results
                    Dim MyFnDthickSCALE As Double = 150 're-scale footing draw scale
                    If Project3D.DesignSections(nSectionCur).Footings.Count Then
                        MyFnDthickSCALE = Math.Max(MyFnDthickSCALE, 2 * Project3D.DesignSections(nSectionCur).Footings(0).T)
                    End If
                    Dim ResultMinValue As Double
                    Dim ResultMaxValue As Double
                    Dim dblSCLy As Double = Project3D.DesignSections(nSectionCur).ReturnResultDrawScalePileCaps(SLabFEMresults, MyFnDthickSCALE, ResultMinValue, ResultMaxValue)
                    Dim dblXmid As Double = 0.5 * (xthis + xthis2)
                    For Each fnd In Project3D.DesignSections(nSectionCur).Footings
                        ' Results are hung from each footing's mid-thickness. Example: Zo = 50,
                        ' Ymax = 0, z = -2, T = 1, ScaleY = 40 gives 50 + 1.5 × 40 = 110; result
                        ' type 8 uses the footing level instead, giving 130.
                        Dim XplotBottomFndZoneSet As Integer = Zo + (GRAPHpile.Ymax - fnd.z - fnd.T / 2) * GRAPHpile.ScaleY
                        If SLabFEMresults = 8 Then XplotBottomFndZoneSet = Zo + (GRAPHpile.Ymax - fnd.z) * GRAPHpile.ScaleY
                        fnd.DrawCapResults2Dsection(i, dblXmid, g, Xo, Zo, GRAPHpile, Show_MinMax, SLabFEMresults, dblSCLy, XplotBottomFndZoneSet)
                    Next
                Catch : End Try
            End If
        End If


        'add one blank row at the bottom
        If RowNo >= 0 Then
            If Not RowAlignRight Then
                YbottomX = BottomRight.Y + 140
            End If
        End If

        '13. DRAW ASSUMPTION TABLE OF PARAMETERS=============================================================================================================================
        Try
            If Show_Assumptions = True Then
                ' The assumption table is drawn at the left edge of the results area, from the
                ' current YbottomX downwards.
                Draw_GeneralAssumptionTableOnSide(g, i, Project3D.DesignSections(nSection), LeftResults, YbottomX, RightTableWidth, DeltaYtext, fntText, fntAssump, True, Color.Yellow)
            End If

        Catch : End Try

        Try
            'DRAW SOIL CODE TABLE
            If Project3D.DesignSections(nSection).Stages(i).SoilCode_Use = True And Project3D.DesignSections(nSection).Stages(i).UseMultipleCodes = False Then
                YbottomX += 5 'add a bit more space between tables
                Draw_SoilCodeTableOnSide(g, SoilCodes(Project3D.DesignSections(nSection).Stages(i).SoilCode_Index), Project3D.DesignSections(nSection).Stages(i).SoilCode_Case, LeftResults, YbottomX, 100, DeltaYtext, fntText, fntAssump, True, Color.Yellow, Project3D.DesignSections(nSectionCur), i)
                ' The soil-code table is assumed to be 19 rows tall: (7 + 7) × 19 + 20 = 286 px
                ' further down.
                YbottomX += (DeltaYtext + 7) * 19 + 20 'update the bottom value of the table
            End If
            'DRAW USER-DEFINED SOIL CODE TABLE
            If Project3D.DesignSections(nSection).Stages(i).UseMultipleCodes = True Then
                'count the number of soil codes for this stage
                Dim ncount As Integer = 0
                For j = 0 To Project3D.DesignSections(nSection).Stages(i).MultCode.Count - 1
                    If Project3D.DesignSections(nSection).Stages(i).Mult_Codes(j) = True Then
                        ncount += 1
                    End If
                Next
                YbottomX += 5 'add a bit more space between tables
                Draw_UserSoilCodeTableOnSide(g, Project3D.DesignSections(nSection).Stages(i).MultCode, UserSoilCodes, LeftResults, YbottomX, 150, DeltaYtext, fntText, fntAssump, True, Color.Yellow, Project3D.DesignSections(nSectionCur))
                YbottomX += (DeltaYtext + 7) * 19 + 20 'update the bottom value of the table
            End If
        Catch : End Try

        Try
            If Project3D.DesignSections(nSectionParent).UseCustomLineMode Then
                ' Nothing is drawn here when soil properties and toe factors of safety are both
                ' requested on a calculated stage.
                If (Show_Soil_CF) And Project3D.DesignSections(nSectionParent).Stages(i).IsCalculated = True And Show_ToeFS Then

                ElseIf (Show_Soil_CF) Then
                    ' The property table defaults to the top-left corner. Positions 1–3 move it to
                    ' the right and/or bottom edge of the scaled section extent, 10 px inside.
                    Dim CustomSoilLinePosX As Integer = Xo + 20
                    Dim CustomSoilLinePosY As Integer = Zo + 10
                    Select Case Project3D.DesignSections(nSectionParent).CustomSoilLineTablePosition
                        Case 1 'top-right
                            CustomSoilLinePosX = Xo + (Project3D.DesignSections(nSectionParent).MyInfo.Right - Project3D.DesignSections(nSectionParent).MyInfo.Left) * GRAPHpile.ScaleX - 10
                        Case 2  'bottom-right
                            CustomSoilLinePosX = Xo + (Project3D.DesignSections(nSectionParent).MyInfo.Right - Project3D.DesignSections(nSectionParent).MyInfo.Left) * GRAPHpile.ScaleX - 10
                            CustomSoilLinePosY = Zo + (Project3D.DesignSections(nSectionParent).MyInfo.Top - Project3D.DesignSections(nSectionParent).MyInfo.Bottom) * GRAPHpile.ScaleY - 10
                        Case 3  'Bottom-left
                            CustomSoilLinePosY = Zo + (Project3D.DesignSections(nSectionParent).MyInfo.Top - Project3D.DesignSections(nSectionParent).MyInfo.Bottom) * GRAPHpile.ScaleY - 10
                    End Select
                    Project3D.DesignSections(nSectionParent).LayerLines(0).DrawSoilPropertyTable(g, Project3D.DesignSections(nSectionParent), i, CustomSoilLinePosX, CustomSoilLinePosY, Project3D.DesignSections(nSectionParent).ProjectInfo, GRAPHpile, fntText, Color.Yellow, Project3D.Soils)
                End If
            ElseIf Show_Soil_CF And Project3D.DesignSections(nSectionParent).CustomSoilLineTablePosition >= 0 Then
                Dim CustomSoilLineTableX As Integer = Xo + 100
                Dim CustomSoilLineTableY As Integer = Zo + 10
                Select Case Project3D.DesignSections(nSectionParent).CustomSoilLineTablePosition
                    Case 0  'top-left
                        'setup to move to defined boring location later
                        CustomSoilLineTableX = Xo + 10
                        CustomSoilLineTableY = Zo - 30
                    Case 1  'top-right
                        CustomSoilLineTableX = Xo + (Project3D.DesignSections(nSectionParent).MyInfo.Right - Project3D.DesignSections(nSectionParent).MyInfo.Left) * GRAPHpile.ScaleX - 10
                    Case 2  'bottom-right
                        CustomSoilLineTableX = Xo + (Project3D.DesignSections(nSectionParent).MyInfo.Right - Project3D.DesignSections(nSectionParent).MyInfo.Left) * GRAPHpile.ScaleX - 10
                        CustomSoilLineTableY = Zo + (Project3D.DesignSections(nSectionParent).MyInfo.Top - Project3D.DesignSections(nSectionParent).MyInfo.Bottom) * GRAPHpile.ScaleY - 10
                    Case 3  'Bottom-left
                        CustomSoilLineTableY = Zo + (Project3D.DesignSections(nSectionParent).MyInfo.Top - Project3D.DesignSections(nSectionParent).MyInfo.Bottom) * GRAPHpile.ScaleY - 10
                End Select
                DrawSoilPropertyTableBoring(g, Project3D.DesignSections(nSectionParent), i, CustomSoilLineTableX, CustomSoilLineTableY, Project3D.DesignSections(nSectionParent).ProjectInfo, GRAPHpile, fntText, Color.Yellow, Project3D.Borings, Project3D.Soils)
            End If
        Catch : End Try
        If ShowAxes Then
            Try
                DrawGraphAxes(g, Xo, Zo, GRAPHpile, fntText, fntText)
            Catch : End Try
        End If

        Try
            ' A linked section is labelled with its parent's name too, for example "S2 (PARENT:
            ' S1)".
            If Not (Project3D.DesignSections(nSection).LinkToDesignSection) Then
                DrawSectionName(g, LeftTableWidth, MyHeight, Xo, Zo, Project3D.DesignSections(nSection).Name, fntTextLrg) 'draw section name
            Else
                cc = Project3D.DesignSections(nSection).Name
                cc += " (PARENT: " & Project3D.DesignSections(Project3D.DesignSections(nSection).LinkIndex).Name & ")"
                DrawSectionName(g, LeftTableWidth, MyHeight, Xo, Zo, cc, fntTextLrg) 'draw section name
            End If
        Catch : End Try


        'SHOW A MESSAGE IF PACKAGE IS NOT LICENSED
        If UseDemoMode Then
            DrawGeneralDemoModeNote(g, GRAPHpile, Xo, Zo, UseXYlimitsPile)
        End If

        Try
            ' ShowBottomText stays 0 unless axes, result 28 and assumptions are all on. Then it
            ' holds the pixel gap between the right edge of the plot and the control width.
            If ShowResultLegend = True AndAlso Project3D.DesignSections(nSection).Stages(i).IsCalculated = True And Project3D.DesignSections(nSection).IsCalculated = True Then
                Dim ShowTopText As Boolean = CurrentStageResultsAreShown
                Dim ShowBottomText As Integer
                If ShowAxes And DrawMyResults(28) And Show_Assumptions Then ShowBottomText = Me.Width - GRAPHpile.ScaleX * (GRAPHpile.Xmax - GRAPHpile.Xmin) - Xo
                DrawDesignSectionResultLegend(g, GRAPHpile, Xo, Zo, LeftResults, DrawMyResults, DrawResultsSettings, True, fntText, ShowTopText, ShowBottomText, Project3D.DesignSections(nSection))
            End If
        Catch : End Try

        'show the limits to excavation soil area
        Try
            ' Each active drawing command shows a preview once a click has been recorded: black
            ' for excavate, backfill, custom layer and slope; blue for water lines; red for
            ' soil-nail faces and MSE walls.
            If DeepCommandManager.IsActive("PushExcavate") = True And ClickIs > 0 Then
                If UseClickedXY = True Then
                    DrawExcavate(g, ClickedX, ClickedY, i, Xo, Zo, GRAPHpile, UseXYlimitsPile, Project3D.DesignSections(nSectionParent), Color.Black)
                    TempLineDraw(g, GRAPHpile, Xo, Zo, Pens.Black)
                End If
            End If
        Catch : End Try

        'show the limits to excavation soil area
        Try
            If DeepCommandManager.IsActive("PushBackfill") = True And ClickIs > 0 Then
                If UseClickedXY = True Then
                    DrawExcavate(g, ClickedX, ClickedY, i, Xo, Zo, GRAPHpile, UseXYlimitsPile, Project3D.DesignSections(nSectionParent), Color.Black)
                    TempLineDraw(g, GRAPHpile, Xo, Zo, Pens.Black)
                End If
            End If
        Catch : End Try

        Try
            If DeepCommandManager.IsActive("PushDrawWater") = True And ClickIs > 0 Then
                If UseClickedXY = True Then
                    DrawExcavate(g, ClickedX, ClickedY, i, Xo, Zo, GRAPHpile, UseXYlimitsPile, Project3D.DesignSections(nSectionParent), Color.Blue)
                    TempLineDraw(g, GRAPHpile, Xo, Zo, Pens.Blue)
                End If
            End If
        Catch : End Try

        Try
            If DeepCommandManager.IsActive("PushDrawWaterPorePressureLine") = True And ClickIs > 0 Then
                If UseClickedXY = True Then
                    DrawExcavate(g, ClickedX, ClickedY, i, Xo, Zo, GRAPHpile, UseXYlimitsPile, Project3D.DesignSections(nSectionParent), Color.Blue)
                    TempLineDraw(g, GRAPHpile, Xo, Zo, Pens.Blue)
                End If
            End If
        Catch : End Try

        Try
            If DeepCommandManager.IsActive("PushDrawCustomLayer") = True And ClickIs > 0 Then
                If UseClickedXY = True Then
                    DrawExcavate(g, ClickedX, ClickedY, i, Xo, Zo, GRAPHpile, UseXYlimitsPile, Project3D.DesignSections(nSectionParent), Color.Black)
                    TempLineDraw(g, GRAPHpile, Xo, Zo, Pens.Black)
                End If
            End If
        Catch : End Try

        Try
            If DeepCommandManager.IsActive("PushDrawCustomSlope") = True And ClickIs > 0 Then
                If UseClickedXY = True Then
                    DrawExcavate(g, ClickedX, ClickedY, i, Xo, Zo, GRAPHpile, UseXYlimitsPile, Project3D.DesignSections(nSectionParent), Color.Black)
                    TempLineDraw(g, GRAPHpile, Xo, Zo, Pens.Black)
                End If
            End If
        Catch : End Try

        Try
            If DeepCommandManager.IsActive("PushAddSoilNailingFace") = True And ClickIs > 0 Then
                If UseClickedXY = True Then
                    DrawExcavate(g, ClickedX, ClickedY, i, Xo, Zo, GRAPHpile, UseXYlimitsPile, Project3D.DesignSections(nSectionParent), Color.Red)
                    TempLineDraw(g, GRAPHpile, Xo, Zo, Pens.Red)
                End If
            End If
        Catch : End Try


        Try
            If DeepCommandManager.IsActive("PushAddMSEWall") = True And ClickIs > 0 Then
                If UseClickedXY = True Then
                    DrawExcavate(g, ClickedX, ClickedY, i, Xo, Zo, GRAPHpile, UseXYlimitsPile, Project3D.DesignSections(nSectionParent), Color.Red)
                    TempLineDraw(g, GRAPHpile, Xo, Zo, Pens.Red)
                End If
            End If
        Catch : End Try


        'draw any temporary items on the current graph now
        Try
            ' Temporary items are drawn with the same load scales as the permanent loads, so their
            ' size matches them.
            DrawTemporaryItems(g, Project3D.DesignSections(nSectionParent), i, GRAPHpile, Xo, Zo, SCLLOAD, SCLlineLoad)
        Catch : End Try

        'DRAW SELECTED PATHS
        If UserIsZooming = False Then
            Try
                DrawSelectedPaths(g, Project3D.DesignSections(UseResultsDS), nSection, i, Color.Cyan)
            Catch : End Try
        End If

        ' Clears the section's request to rebuild bitmaps now that the drawing has been done.
        Project3D.DesignSections(nSectionCur).UpdateBitmapsNow = False
        UserIsZooming = False
        ' Only the font created for short screens is disposed; the shared MyFontMedium instance
        ' must stay usable for later redraws.
        If fntText IsNot MyFontMedium Then fntText.Dispose()

    End Sub

End Class
