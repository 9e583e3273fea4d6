Imports System.Windows.Forms.DataVisualization.Charting
Imports RenveVo
Imports MathNet.Numerics
Imports MathNet.Numerics.Optimization.LineSearch

Partial Module MOD_DesignSection


    ''' <summary>
    ''' Updates and draws the stages only - no design section - onto the graphic, such that no other software needs to draw it.
    ''' </summary>
    ''' <param name="DS">The desing section of concern.</param>
    ''' <param name="g">The graphic to put it on.</param>
    ''' <param name="MyWidth">The width of the drawing.</param>
    ''' <param name="MyHeight">The height of the drawing.</param>
    ''' <param name="MyS">The current stage to draw.</param>
    ''' <param name="MyI">The project info to display.</param>
    ''' <param name="MyG">GraphSetting</param>
    ''' <param name="MyN">Stage index</param>
    ''' <param name="Xo">Origin X</param>
    ''' <param name="Zo">Origin Y</param>
    ''' <param name="ShowInfoOnSideB">If TRUE, show the points as a table on the side. If FALSE, show them at the bottom of the drawing</param>
    ''' <param name="Show_AssumptionsInBottomB">if ShowInfoOnSide=FALSE, the Show_Assumptions at the bottom are shown, otherwise they will be shown on the side.</param>
    ''' <param name="UseScreenFontsB">If TRUE, larger fonts will be shown. If FALSE, standard smal fonts will be shown.</param>
    ''' <param name="MyDrawMyResults">Array to indicate which results need to be shown.</param>
    ''' <param name="Show_AssumptionsB">Indication if the assumptions need to be shown.</param>
    ''' <param name="iPile">Index of the Pile Support to show.</param>
    ''' <param name="OptShowCapOnlyFailureModeB">Boolean variable to determine if the only cap failure mode needs to be displayed. Deprecated, and will be deleted in the future.</param>
    ''' <param name="Add_Describe">string that holds additional describing info.</param>
    ''' <param name="OptShowY">Boolean indicating if additional Y-axes must be shown</param>
    ''' <param name="HideResultLegend">Optional boolean variable to determine if Result Legend must hidden</param>
    Friend Sub UpdateExcavationStagesOnlyPile(ByRef DS As DesignSection, ByRef g As Drawing.Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef MyS As Stage,
                                             ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef MyN As Integer, Xo As Integer, Zo As Integer,
                                             ShowInfoOnSideB As Boolean, Show_AssumptionsInBottomB As Boolean, ByRef UseScreenFontsB As Boolean, ByRef MyDrawMyResults() As Boolean, ByRef DSindex As Integer, ByRef Show_AssumptionsB As Boolean,
                                             ByRef iPile As Integer, ByRef OptShowCapOnlyFailureModeB As Boolean, ByRef Add_Describe As String, OptShowY As Boolean, Optional HideResultLegend As Boolean = False)
        'Draws the complete design,including results

        Dim i As Integer, iType As Integer, j As Integer, MySigText As String
        ' k is handed to the side tables and also sets the space reserved after each one: (7 + 7)
        ' * 19 + 20 = 286 px.
        Dim k = 7
        Dim ScaleLoadG As Double = 20, FactorSizeMaxPlateloads As Double = 20
        If MyI.UnitSystem >= 2 Then ScaleLoadG = 0.5
        Dim SidePoint As Point = Nothing, SidePoint2 As Point = Nothing
        Dim idx As Integer = -1
        Dim DeltaXBandG As Integer = 80
        Dim TopYFailure As Integer = Zo - 40
        Dim Neergezet As Boolean = False, NewYBand As Boolean
        Dim OU_MAXMIN As Boolean 'Only outer U points
        Dim YFailureBand As Integer = 180 'Starting values of the failure band /figure
        Dim ResultAvailableB As Boolean
        Dim Y_ScaleDrawingPlateLoad As Double = 20
        Dim MaxWidth As Integer = MyWidth
        Dim MaxHeight As Integer = MyHeight
        Dim ExtraWidth As Integer = 220 'Aditional width for additional info
        Dim FontTiny As New Drawing.Font("Calibri", 6), FontSmall As New Drawing.Font("Calibri", 8), FontNormal As New Drawing.Font("Calibri", 10)
        Dim ii As Integer


        ' Screen fonts replace all three Calibri fonts, so every size grows together.
        If UseScreenFontsB Then
            FontTiny = ModMain.MyFontSmall
            FontSmall = ModMain.MyFontMedium
            FontNormal = ModMain.MyFontLarge
        End If

        Dim IsResultAvailable As Boolean = False 'Determine first if some results are available.
        If Show_AssumptionsB = False Then
            'if classical assumptions are not drawn, then there is more space left on the sides and bottom.
            If DS.Stages(MyN).FlowNetIsCalculated = True Then
                ' Indices 11, 12, 15, 16 and 17 are flow-net results, so they count only once the
                ' flow net of this stage is calculated.
                If MyDrawMyResults(12) = True Then IsResultAvailable = True 'Water level and head
                If MyDrawMyResults(11) = True Then IsResultAvailable = True
                If MyDrawMyResults(16) = True Then IsResultAvailable = True 'water pressure and gradient
                If MyDrawMyResults(17) = True Then IsResultAvailable = True
                If MyDrawMyResults(15) = True Then IsResultAvailable = True 'Flownet
            End If
            If DS.IsCalculated = True Then
                OU_MAXMIN = False 'Only outer U points
                If MyDrawMyResults(25) = True Then
                    OU_MAXMIN = True
                    IsResultAvailable = True
                End If
                If Show_Ratio_Combined Or OU_MAXMIN Or Show_Ratio_Moment Or Show_Ratio_Shear Then
                    IsResultAvailable = True
                End If
            End If
            ' ResultAvailableB is set only in this branch, so the extra right-hand room below is
            ' taken only when the assumptions are hidden.
            If IsResultAvailable = True Then ResultAvailableB = True
        Else
            'Classical Assumptions must be drawn on the left side
            'Therefore, the drawing is moved a bit to the right
            MaxWidth = MyWidth - ExtraWidth - 40
            'space is allowed for the assumtions
            'But the assumptions can/could be on the right

            If DS.Stages(MyN).FlowNetIsCalculated = True Then
                If MyDrawMyResults(12) = True Then IsResultAvailable = True 'Water level and head
                If MyDrawMyResults(11) = True Then IsResultAvailable = True
                If MyDrawMyResults(16) = True Then IsResultAvailable = True 'water pressure and gradient
                If MyDrawMyResults(17) = True Then IsResultAvailable = True
                If MyDrawMyResults(15) = True Then IsResultAvailable = True 'Flownet
            End If
            If DS.IsCalculated = True Then
                OU_MAXMIN = False 'Only outer U points
                If MyDrawMyResults(25) = True Then
                    OU_MAXMIN = True
                    IsResultAvailable = True
                End If
                If Show_Ratio_Combined Or OU_MAXMIN Or Show_Ratio_Moment Or Show_Ratio_Shear Then
                    IsResultAvailable = True
                End If
            End If
        End If

        If ResultAvailableB = True Then
            'If results must be displayed, then make room for them on the right/left
            MaxWidth = MyWidth - ExtraWidth - 20 'Leave a bit more room if Ratio's are displayed...
            TopYFailure = SidePoint2.Y + 140 'Add 2 lines
        End If

        ' The side column starts 35 px to the right of the drawing width, and SidePoint2 shares
        ' its X so that bands and tables line up.
        SidePoint.X = MaxWidth + 35 'Add a tiny bit more space
        SidePoint2.X = SidePoint.X  'links are on the same X.
        ' Side items start 20 px above the origin line.
        SidePoint2.Y = Zo - 20 'Left align on the side with one small step down
        If ShowInfoOnSideB = False Then
            'if not displayed on the side, then right align and place under the graph.
            'there is space genoeg onder de hoek
            MaxWidth = MyWidth
            SidePoint2.X = Xo + MyWidth - DeltaXBandG
            SidePoint2.Y = Zo + 20
            ' Negating the step makes each ratio band sit to the left of the previous one,
            ' starting 80 px in from the right edge, instead of stepping to the right from the
            ' side column.
            DeltaXBandG = -DeltaXBandG
            NewYBand = False
        End If


        'For the information table, place a few things.
        If Show_AssumptionsB = True Then
            ' Soil codes drawn at the bottom need 50 px taken off the drawing height. The side
            ' layout keeps the full height.
            If DS.Stages(MyN).SoilCode_Use = True Or DS.Stages(MyN).UseMultipleCodes = True Then
                'if a soilcode is displayed, then reduce the size of the drawing
                If Show_AssumptionsInBottomB = True And ShowInfoOnSideB = False Then MaxHeight = MaxHeight - 50
            End If
        End If

        'Determine the available size.
        MyG.Xmax = MyI.Right
        ' The world extents come from the project information and set the scale for everything
        ' drawn after this.
        MyG.Xmin = MyI.Left
        MyG.Ymax = MyI.Top
        MyG.Ymin = MyI.Bottom
        ' The bottom assumptions take another 20 px off the height before the scales are fixed.
        If Show_AssumptionsB = True And ShowInfoOnSideB = False And Show_AssumptionsInBottomB = True Then
            MaxHeight = MaxHeight + -20 'reduce space a little bit
        End If
        'Determine Scale, based on screen ratio
        MyG.SetDrawingScales(MaxWidth, MaxHeight - Zo, 40, 50)
        'Bepaal vervolgens de schaalfactor en de belastingsfactoren: Oftewel, wat wordt op het scherm een moment of een "newton" van belasting.


        ScaleLoadG = ModMain.DetermineLoadDrawingScale(MyN, DS, MyG, False, True)
        Y_ScaleDrawingPlateLoad = ModMain.DeterminePlateLoadDrawingScale(MyN, DS, MyG)
        'Teken nu de belastingen: Eerst algemene belastingen
        FactorSizeMaxPlateloads = ModMain.DetermineLoadDrawingScale(MyN, DS, MyG, True, False) * 1.25

        If ModMain.ResultAxesDisplayed(DS, MyN, ModMain.DrawMyResults) = True Then
            ' When result axes are drawn, loads and plate loads are shrunk to a third so that they
            ' leave room for the result curves.
            ScaleLoadG = ScaleLoadG / 3
            FactorSizeMaxPlateloads = FactorSizeMaxPlateloads / 3
        End If

        ' Neergezet tells whether results are drawn, and it only decides whether the transparency
        ' level applies.
        Neergezet = ResultsAreShown(DS, MyN, MyDrawMyResults)

        Dim HasTransLevel As Boolean
        Dim UsetransLevel As Integer, MyLevel2 As Integer
        ' The transparency values are set only for a calculated section with the transparent model
        ' on. Otherwise HasTransLevel stays False and both levels stay 0.
        If DS.IsCalculated = True And ShowTransparentModel = True Then
            HasTransLevel = Neergezet
            UsetransLevel = ShowTransparentLevel
            ' The loads use a level 25 below the model transparency, clamped at 0 so it never goes
            ' negative.
            MyLevel2 = ShowTransparentLevel - 25
            If MyLevel2 < 0 Then MyLevel2 = 0
        End If
        ii = 0

        ' Each drawing step has its own Try with an empty Catch, so a failure in one part leaves
        ' the pile, loads, tables, legend, axes and title that follow still drawn.
        Try
            ' ResultAvailableB and OU_MAXMIN are reset and recomputed here for DrawPile,
            ' separately from the layout decision above. They are True only when result 25 is
            ' ticked and both the section and this stage are calculated.
            ResultAvailableB = False
            OU_MAXMIN = False
            If MyDrawMyResults(25) = True Then
                If DS.IsCalculated = True And DS.Stages(MyN).IsCalculated = True Then
                    ResultAvailableB = True 'No results are shown. only the outer most loads must be shown.
                    OU_MAXMIN = True
                    ' ii selects the envelope mode passed to DrawPile: 0 for none, 1 for
                    ' envelopes, 2 for global envelopes. Global envelopes win when both flags are
                    ' set, because they are checked last.
                    If Show_Envelopes = True Then
                        ii = 1
                    End If
                    If Show_GlobalEnvelopes = True Then
                        ii = 2
                    End If
                End If
            End If
            'General Results is on 
            DrawPile(g, DS.PileSupports(iPile), MyG, MyI, Xo, Zo, Y_ScaleDrawingPlateLoad, MyN, HasTransLevel, UsetransLevel, ResultAvailableB, ii, FontSmall, DS, OptShowCapOnlyFailureModeB, Show_ResultAllGEOvalues)
        Catch ex As Exception

        End Try

        Try
            'Draw the loads
            If DS.PileSupports(iPile).MyLoads IsNot Nothing Then
                ' The load direction is worked out once and passed to both the ordinary and the
                ' trapezoidal loads, so both are drawn with the same tension or compression sense.
                Dim IsTension As Boolean
                IsTension = DS.PileSupports(iPile).MyLoads.DetermineLoadDirection(MyN, DS, DS.PileSupports(iPile).MyRes, Show_ResultControling, Show_ResultTension)

                DS.PileSupports(iPile).MyLoads.Draw(g, MyN, Xo, Zo, MyG, MyI, FactorSizeMaxPlateloads, False, MyLevel2, FontSmall, DS.PileSupports(0).MyPile, IsTension, False, OptShowY)
                'This function will draw all the individual loads on that line.
                DS.PileSupports(iPile).myLoadsTrap.Draw(g, MyN, Xo, Zo, MyG, MyI, FactorSizeMaxPlateloads, False, MyLevel2, FontSmall, DS.PileSupports(0).MyPile, IsTension, False)

            End If
        Catch ex As Exception

        End Try

        If DS.IsCalculated = True And DS.Stages(MyN).IsCalculated = True Then
            Try

                'Write the work/Failure mode of the support
                If Show_Ratio_Combined = True Or OU_MAXMIN Or Show_Ratio_Moment Or Show_Ratio_Shear Then

                    ' Later assignments override earlier ones, so Shear beats Moment and Moment
                    ' beats Combined. Plain "RAT" remains when only the outer U points are asked
                    ' for.
                    MySigText = "RAT"
                    If Show_Ratio_Combined Then MySigText = "RAT(Comb)"
                    If Show_Ratio_Moment Then MySigText = "RAT(Mom.)"
                    If Show_Ratio_Shear Then MySigText = "RAT(Shear)"
                    Call DrawShadeMeasureWithInterColorUpperLimit1(g, SidePoint2.X, SidePoint2.Y, 15, 130, DS.STRmax, MySigText, 8, FontTiny)

                    ' After a band is drawn, the anchor moves to the next band position: sideways
                    ' by DeltaXBandG, or down by YFailureBand when bands are stacked.
                    If NewYBand = False Then
                        SidePoint2.X = SidePoint2.X + DeltaXBandG
                    Else
                        SidePoint2.Y = SidePoint2.Y + YFailureBand
                    End If
                    ' idx counts the bands drawn, and -1 means none. Only then is TopYFailure
                    ' moved below the band.
                    idx = idx + 1
                End If
            Catch ex As Exception

            End Try

        End If

        If idx >= 0 Then
            If NewYBand = False Then
                ' TopYFailure drops 140 px below the band anchor, which leaves two lines of space
                ' before the side tables.
                TopYFailure = SidePoint2.Y + 140 'Add 2 lines
            End If
        End If
        ' Side tables are drawn in white, or in yellow when screen fonts are used.
        Dim ColorForAssumptions As Drawing.Color = Drawing.Color.White
        If UseScreenFontsB = True Then ColorForAssumptions = Drawing.Color.Yellow

        If Show_AssumptionsB = True Then
            'First draw the code-non related assumption.

            Try
                If ShowInfoOnSideB = False Then
                    If Show_AssumptionsInBottomB = False Then
                        Call Draw_ClassicalAssumptions(g, MyN, DS.Stages(MyN), MyG, Xo - 60, Zo - 60, Xo - 60, DS.Stages(MyN).Water, DS.ProjectInfo, DS, FontTiny)
                        Try
                            If DS.Stages(MyN).EQ_Use = True Then
                                Call Draw_SeismicAccel(g, MyN, DS.Stages(MyN), DS.GlobalXY, Xo, Zo - 60, Xo + MyWidth, FontSmall)
                            End If
                        Catch ex As Exception

                        End Try
                    Else
                        ' Zo plus the plot height in pixels lands just below the drawing. For
                        ' example, a span of 20 with ScaleY = 15 and Zo = 40 gives 40 + 300 + 10 =
                        ' 350.
                        iType = Zo + (MyG.Ymax - MyG.Ymin) * MyG.ScaleY + 10
                        Draw_ClassicalAssumptions(g, MyN, DS.Stages(MyN), MyG, Xo - 20, iType, Xo - 20, DS.Stages(MyN).Water, DS.ProjectInfo, DS, FontTiny)
                    End If
                Else
                    Call Draw_GeneralAssumptionTableOnSide(g, MyN, DS, SidePoint.X, TopYFailure, ExtraWidth, k, FontSmall, FontSmall, False, ColorForAssumptions)
                End If
            Catch ex As Exception

            End Try
            ' A 10 px gap separates the assumptions from the soil-code table.
            TopYFailure = TopYFailure + 10
            'Additionally, the code must be drawn, if requested:
            Try
                If DS.Stages(MyN).SoilCode_Use = True And DS.Stages(MyN).UseMultipleCodes = False Then
                    If ShowInfoOnSideB = False Then
                        If Show_AssumptionsInBottomB = False Then
                            ' Subtracting 80 places the soil code inside the lower part of the
                            ' plot. In the bottom layout below, adding 40 puts it under the
                            ' assumptions.
                            iType = Zo + (MyG.Ymax - MyG.Ymin) * MyG.ScaleY - 80
                            Draw_SoilCode(g, MyN, DS.Stages(MyN), MyG, Xo, iType, Xo + 40, False, FontTiny)
                        Else
                            iType = Zo + (MyG.Ymax - MyG.Ymin) * MyG.ScaleY + 40
                            Draw_SoilCode(g, MyN, DS.Stages(MyN), MyG, Xo, iType, Xo - 60, False, FontTiny)
                        End If
                    Else
                        'Draw it as a table if requested.
                        Draw_SoilCodeTableOnSide(g, MOD_SoilCodes.SoilCodes(DS.Stages(MyN).SoilCode_Index), DS.Stages(MyN).SoilCode_Case,
                                                         SidePoint.X, TopYFailure, 100, k, FontSmall, FontSmall, False, ColorForAssumptions, DS, MyN)
                        'Space is extra needed, as explanation must be given.
                        TopYFailure = TopYFailure + ((k + 7) * 19 + 20)
                    End If
                End If
                If DS.Stages(MyN).UseMultipleCodes = True Then
                    If Show_AssumptionsInBottomB = False Then
                        j = 0
                        ' j counts the ticked user codes. The list is then raised by 15 px per
                        ' code, so with MyHeight = 600, Zo = 40 and j = 3 it starts at 600 + 40 -
                        ' 100 - 45 = 495.
                        For i = 0 To DS.Stages(MyN).MultCode.Count - 1
                            If DS.Stages(MyN).Mult_Codes(i) = True Then j = j + 1
                        Next
                        MOD_SoilCodes.Draw_UserDesignCodesG(g, DS.Stages(MyN), MOD_SoilCodes.UserSoilCodes, 6, MyWidth - 600, MyHeight + Zo - 100 - 15 * j, 300, FontSmall, FontSmall)
                    Else
                        Draw_UserSoilCodeTableOnSide(g,
                                               DS.Stages(MyN).MultCode, MOD_SoilCodes.UserSoilCodes,
                                               SidePoint.X, TopYFailure, 100, k, FontSmall, FontSmall, False, ColorForAssumptions, DS)
                        'Draw it as a table if requested.
                        'Space is extra needed, as explanation must be given.
                        TopYFailure = TopYFailure + ((k + 7) * 19 + 20)
                    End If
                End If
            Catch ex As Exception

            End Try
        End If

        ' HideResultLegend suppresses the legend even when ShowResultLegend is on. The legend is
        ' drawn only for a calculated stage and section.
        If HideResultLegend = False Then
            Try
                If ShowResultLegend = True Then
                    If DS.Stages(MyN).IsCalculated = True And DS.IsCalculated = True Then
                        DrawDesignSectionResultLegend(g, DS.GlobalXY, Zo, Zo + 30, MyWidth, DrawMyResults, DrawResultsSettings, True, FontTiny, False, 0, DS)
                    End If
                End If
            Catch ex As Exception

            End Try
        End If

        ' The axes are drawn after the pile and loads, so they sit on top of them.
        If ShowAxes = True Then
            Try
                Call DrawGraphAxes(g, Xo, Zo, MyG, FontSmall, FontSmall)
            Catch ex As Exception

            End Try
        End If

        ' The title is placed 40 px below the origin, with Add_Describe put in front of the stage
        ' name.
        Try
            'Draws a name for the design section.
            DrawSectionName(g, MyWidth, MyHeight, Xo, Zo + 40, Add_Describe & DS.Stages(MyN).Name, FontNormal)
        Catch ex As Exception

        End Try

    End Sub

End Module
