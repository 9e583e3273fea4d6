' Draws one stage of a design section as a pile-lateral view, and provides routines that shift a
' design section's geometry and that swap two design sections in an array. The drawing routine
' first works out the layout: graph width, side-column position, small-graph anchor and a running
' vertical cursor y1. It then sets the drawing window and scales, and draws in order the pile with
' its results, the loads, a ratio bar, assumption and soil-code tables, the legend, the axes and
' the name; later steps read the positions that earlier steps moved. Move_All dispatches on flags
' to Move_* helpers, each adding DX to horizontal and DZ to vertical coordinates. Most steps run
' in their own Try block, so one failing part is skipped and the rest still run.
Imports System.Drawing.Drawing2D

Partial Module MOD_DesignSection
    ''' <summary>
    ''' Renders stage MyN of DS into g, inside an area of MyWidth by MyHeight pixels with origin Xo,
    ''' Zo. The side-column and small-graph positions it computes are only local, so nothing outside
    ''' changes except MyG, whose window and scales are reset here.
    ''' </summary>
    Public Sub UpdateExcavationStagesOnlyPileLateral(ByRef DS As DesignSection, ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer,
                                         ByRef MyS As Stage, ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting,
                                         ByRef MyN As Integer, ByVal Xo As Integer, ByVal Zo As Integer, ByVal ShowInfoOnSideB As Boolean,
                                         ByVal Show_AssumptionsInBottomB As Boolean, ByRef UseScreenFontsB As Boolean, ByRef MyDrawMyResults() As Boolean, ByRef DSindex As Integer,
                                         ByRef Show_AssumptionsB As Boolean, ByRef MyPile As Pile, ByRef OptShowCapOnlyFailureModeB As Boolean,
                                         ByRef OptLatResultToShow As Integer, ByRef MyGraphWidth As Integer, ByRef AddDescribe As String, ByRef OptAxisType As Integer)


        Dim FootingScaleFac As Double = 20 '1 ' 1 kPa = 1m
        Dim PressScaleFac As Double = 20   ' 1 kPa = 1m 
        If MyI.UnitSystem >= 2 Then
            FootingScaleFac = 0.5
        End If
        Dim tempString As String

        Dim y1 As Integer
        ' y1 is the vertical cursor for side tables; it starts 40 px above Zo and is moved at the
        ' graph checks and after each table drawn.
        y1 = Zo - 40 ' starting for adhonc method description 
        ' N goes to the table routines and also sets the height each side table takes: (7 + 7) *
        ' 19 + 20 = 286 px.
        Dim N As Integer = 7 'max 10 methods
        Dim InfoTextPlaces As New System.Drawing.Point
        Dim LitGraphAxes As New System.Drawing.Point
        Dim IndexG As Integer = -1
        ' Horizontal step between successive small result graphs; it is negated below when there
        ' is no side column, so the graphs march leftward from the right edge.
        Dim LitGraphXshift As Integer = 80
        Dim ShowGraphAboveAssumption As Boolean = False
        Dim LitGraphOutSideAssump As Boolean = False
        Dim LitGraphAboveAssumptionHeight As Integer = 180
        Dim ShowTempAboveButStored As Boolean = False
        ShowGraphAboveAssumption = False
        Dim LoadScaleY As Double = 20
        Dim MyGraphWidth2 As Integer = MyWidth
        Dim MyGraphHeight As Integer = MyHeight


        ' Width kept free on the right for the assumption column; the graph width is reduced by it
        ' plus a margin.
        Dim AssumptColWidth As Integer = 220


        Dim MyText As Font = New Font("Calibri", 6)
        Dim MyFont As Font = New Font("Calibri", 8)
        Dim MyFont2 As Font = New Font("Calibri", 10)

        ' Screen mode swaps the freshly created fonts for the shared ones, disposing the local
        ' ones first; the end of the sub disposes fonts only when this swap did not happen, so the
        ' shared fonts are never disposed here.
        If UseScreenFontsB Then
            MyText.Dispose()
            MyFont.Dispose()
            MyFont2.Dispose()
            MyText = MyFontSmall
            MyFont = MyFontMedium
            MyFont2 = MyFontLarge
        End If
        ShowGraphAboveAssumption = False
        ' With assumptions hidden, a result graph goes above the assumption area when any flow-net
        ' flag (11, 12, 15, 16, 17) is set on a flow-net stage, or the stress-ratio flag 25 or a
        ' ratio option is on for a calculated section.
        If Show_AssumptionsB = False Then
            Dim ShowAnyB As Boolean = False
            If DS.Stages(MyN).FlowNetIsCalculated Then
                If MyDrawMyResults(12) = True Then ShowAnyB = True 'res head
                If MyDrawMyResults(11) = True Then ShowAnyB = True 'Q field
                If MyDrawMyResults(16) = True Then ShowAnyB = True 'grad ex
                If MyDrawMyResults(17) = True Then ShowAnyB = True 'Qpipe
                If MyDrawMyResults(15) = True Then ShowAnyB = True 'AbsVt
            End If
            If DS.IsCalculated Then
                Dim ShowControl As Boolean = False
                If MyDrawMyResults(25) = True Then
                    ShowControl = True  'Stress Ratio
                    ShowAnyB = True
                End If
                If Show_Ratio_Combined = True Or ShowControl = True Or Show_Ratio_Moment = True Or Show_Ratio_Shear = True Then ShowAnyB = True
            End If

            If ShowAnyB = True Then
                ShowGraphAboveAssumption = True
            End If
        Else
            ' Narrows the graph for the assumption column, e.g. MyWidth 1000 gives 1000 - 220 - 40
            ' = 740 px.
            MyGraphWidth2 = MyWidth - AssumptColWidth - 40
            ' shift only half assumption hight to make room for graph as it start at middle of section
            Dim ShowAnyB As Boolean = False
            If DS.Stages(MyN).FlowNetIsCalculated Then
                If MyDrawMyResults(12) = True Then ShowAnyB = True 'res head
                If MyDrawMyResults(11) = True Then ShowAnyB = True 'Q field
                If MyDrawMyResults(16) = True Then ShowAnyB = True 'grad ex
                If MyDrawMyResults(17) = True Then ShowAnyB = True 'Qpipe
                If MyDrawMyResults(15) = True Then ShowAnyB = True 'AbsVt
            End If
            If DS.IsCalculated Then
                Dim ShowControl As Boolean = False
                If MyDrawMyResults(25) = True Then
                    ShowControl = True  'Stress Ratio
                    ShowAnyB = True
                End If
                If Show_Ratio_Combined = True Or ShowControl = True Or Show_Ratio_Moment = True Or Show_Ratio_Shear = True Then ShowAnyB = True
            End If
        End If
        ' Here LitGraphAxes is still a new Point, so its Y is 0 and y1 becomes 140; with MyWidth
        ' 1000 the graph width is 760.
        If ShowGraphAboveAssumption Then
            MyGraphWidth2 = MyWidth - AssumptColWidth - 20
            y1 = LitGraphAxes.Y + 140
        End If

        ' The info column starts 35 px right of the graph area, and the small graphs start at the
        ' same X, 20 px above Zo.
        InfoTextPlaces.X = MyGraphWidth2 + 35
        LitGraphAxes.X = InfoTextPlaces.X
        LitGraphAxes.Y = Zo - 20

        ' Without a side column, the section uses the full width and the first small graph sits 80
        ' px in from the right edge, 20 px below Zo.
        If ShowInfoOnSideB = False Then
            MyGraphWidth2 = MyWidth
            LitGraphAxes.X = Xo + MyWidth - LitGraphXshift
            LitGraphAxes.Y = Zo + 20
            LitGraphXshift = -LitGraphXshift
            LitGraphOutSideAssump = False
        End If
        ' With soil codes in use and assumptions at the bottom, 50 px are taken off the height;
        ' the check after the window setup takes another 20, so 70 in all.
        If Show_AssumptionsB Then
            If (DS.Stages(MyN).SoilCode_Use = True Or DS.Stages(MyN).UseMultipleCodes = True) And ShowInfoOnSideB = False Then
                If Show_AssumptionsInBottomB = True Then
                    MyGraphHeight = MyGraphHeight - 50
                End If
            End If
        End If

        'set the bounds for window
        MyG.Xmax = MyI.Right
        ' With the line above, this copies the project extents into the graph window; Ymax takes
        ' Top and Ymin takes Bottom.
        MyG.Xmin = MyI.Left
        MyG.Ymax = MyI.Top
        MyG.Ymin = MyI.Bottom

        If Show_AssumptionsB Then
            If ShowInfoOnSideB = False And Show_AssumptionsInBottomB = True Then
                MyGraphHeight = MyGraphHeight - 20
            End If
        End If
        ' Scales must be set before the load scales below, since those are derived from MyG; the
        ' height passed excludes the Zo offset and 40 and 50 are the margins.
        SetDrawingScales(MyG, MyGraphWidth2, MyGraphHeight - Zo, 40, 50) 'MyG.ScaleX fro lagest
        LoadScaleY = DetermineLoadDrawingScale(MyN, DS, MyG, False, True)
        PressScaleFac = DeterminePlateLoadDrawingScale(MyN, DS, MyG)
        FootingScaleFac = DetermineLoadDrawingScale(MyN, DS, MyG, True, False)
        ' The footing scale is enlarged by 25% and then cut to a third when result axes are shown,
        ' e.g. 2.0 becomes 2.5 and then about 0.83.
        FootingScaleFac *= 1.25

        If ResultAxesDisplayed(DS, MyN, DrawMyResults) Then
            LoadScaleY /= 3
            FootingScaleFac /= 3
        End If

        'for result 

        ShowTempAboveButStored = ResultsAreShown(DS, MyN, MyDrawMyResults)

        Dim AlphaValue As Integer
        Dim HideTempB As Boolean
        Dim ShowTransTemB As Integer
        ' With a calculated section and the transparent model on, HideTempB follows whether
        ' results are shown, and loads use the alpha minus 25, floored at 0 (e.g. 20 gives 0).
        ' Otherwise both stay at their defaults of 0 and False.
        If DS.IsCalculated And ShowTransparentModel = True Then
            HideTempB = ShowTempAboveButStored
            AlphaValue = ShowTransparentLevel
            ShowTransTemB = Math.Max(AlphaValue - 25, 0)
        End If
        ' Envelope limit defaults to min/max; global envelopes win over parameter envelopes
        ' because they are checked last.
        Dim Lim_Env As Integer = enum_Max_Envelope.MinMax
        Dim ShowMyLitteGraphWithPileLateral As Boolean
        Dim ShowTempWithEnvelopes As Boolean

        Try
            ShowMyLitteGraphWithPileLateral = False
            ShowTempWithEnvelopes = False

            ' The small graph and envelope drawing are enabled only when flag 25 is set and both
            ' the section and this stage are calculated.
            If MyDrawMyResults(25) = True Then
                If DS.IsCalculated And DS.Stages(MyN).IsCalculated Then
                    ShowMyLitteGraphWithPileLateral = True
                    ShowTempWithEnvelopes = True
                    If Show_Envelopes = True Then Lim_Env = enum_Max_Envelope.Param
                    If Show_GlobalEnvelopes = True Then Lim_Env = enum_Max_Envelope.Global_Env
                End If
            End If
            ' Any failure while drawing the pile is caught and ignored, so the loads and
            ' annotations still draw.
            DrawPileAndLateralResult(g, MyPile, MyG, MyI, Xo, Zo, PressScaleFac, MyN, HideTempB, AlphaValue, ShowMyLitteGraphWithPileLateral, Lim_Env, MyFont,
                                     DS, OptShowCapOnlyFailureModeB, Show_ResultAllGEOvalues, OptLatResultToShow, MyGraphWidth, OptAxisType, Show_CapacityV)

        Catch ex As Exception
            'TEMP
        End Try

        'Load start-----------------
        Try
            If MyPile.MyLoads IsNot Nothing Then
                ' Big comes from the load direction under the current result flags and is passed
                ' to both load drawings, which share the footing scale and load transparency.
                Dim Big As Boolean = MyPile.MyLoads.DetermineLoadDirection(MyN, DS, MyPile.MyRes, Show_ResultControling, Show_ResultTension)

                MyPile.MyLoads.Draw(g, MyN, Xo, Zo, MyG, MyI, FootingScaleFac, False, ShowTransTemB, MyFont, DS.PileSupports(0).MyPile, Big, False, OptAxisType)
                MyPile.myLoadsTrap.Draw(g, MyN, Xo, Zo, MyG, MyI, FootingScaleFac, False, ShowTransTemB, MyFont, DS.PileSupports(0).MyPile, Big, False)
            End If
        Catch ex As Exception

        End Try
        'LOAD END ------------------------
        If DS.IsCalculated And DS.Stages(MyN).IsCalculated Then
            Try
                ' The label takes the last true flag in order, so shear beats moment beats
                ' combined; with only the envelope flag it stays "RAT". The bar is 15 by 130 px
                ' and capped at DS.STRmax. The anchor then moves by the signed X step, or down 180
                ' px when outside the assumption area, and IndexG counts the graphs drawn.
                If Show_Ratio_Combined = True Or ShowTempWithEnvelopes = True Or Show_Ratio_Moment = True Or Show_Ratio_Shear = True Then
                    tempString = "RAT"
                    If Show_Ratio_Combined Then tempString = "RAT(Comb)"
                    If Show_Ratio_Moment Then tempString = "RAT(Mom.)"
                    If Show_Ratio_Shear Then tempString = "RAT(Shear)"
                    DrawShadeMeasureWithInterColorUpperLimit1(g, LitGraphAxes.X, LitGraphAxes.Y, 15, 130, DS.STRmax, tempString, 8, MyText)
                    If LitGraphOutSideAssump = False Then
                        LitGraphAxes.X += LitGraphXshift
                    Else
                        LitGraphAxes.Y += LitGraphAboveAssumptionHeight
                    End If
                    IndexG += 1
                End If
            Catch ex As Exception
            End Try
        End If

        ' Once a graph is drawn inside the area, side tables start 140 px below its anchor so they
        ' don't overlap it.
        If IndexG >= 0 And LitGraphOutSideAssump = False Then
            y1 = LitGraphAxes.Y + 140
        End If

        'set adhonc methods info color
        Dim MyColor2 As Color = Color.White
        ' Info text is white, or yellow when screen fonts are used.
        If UseScreenFontsB Then MyColor2 = Color.Yellow

        ' Assumptions go in one of three places: above the section, 60 px left and up, with
        ' seismic acceleration when EQ is used; below the drawn window; or as a side table at y1.
        If Show_AssumptionsB Then   'draw the website description of assumptions
            Try
                If ShowInfoOnSideB = False Then
                    If Show_AssumptionsInBottomB = False Then
                        Draw_ClassicalAssumptions(g, MyN, DS.Stages(MyN), MyG, Xo - 60, Zo - 60, Xo - 60, DS.Stages(MyN).Water, DS.ProjectInfo, DS, MyText)
                        Try
                            If DS.Stages(MyN).EQ_Use = True Then
                                Draw_SeismicAccel(g, MyN, DS.Stages(MyN), DS.GlobalXY, Xo, Zo - 60, Xo + MyWidth, MyFont)
                            End If
                        Catch ex As Exception
                        End Try
                    Else
                        Dim DistanceY As Integer
                        ' The bottom of the window in pixels plus 10, e.g. Zo 50, height 20 and
                        ' ScaleY 10 give 50 + 200 + 10 = 260.
                        DistanceY = CInt(Zo + (MyG.Ymax - MyG.Ymin) * MyG.ScaleY + 10)
                        Draw_ClassicalAssumptions(g, MyN, DS.Stages(MyN), MyG, Xo - 20, DistanceY, Xo - 20, DS.Stages(MyN).Water, DS.ProjectInfo, DS, MyText)
                    End If
                Else
                    Draw_GeneralAssumptionTableOnSide(g, MyN, DS, InfoTextPlaces.X, y1, AssumptColWidth, N, MyFont, MyFont, False, MyColor2)
                End If
            Catch ex As Exception
                'TEMP
            End Try
            ' Leaves a 10 px gap before the soil-code table.
            y1 += 10

            Try

                ' A single soil code is drawn only when multiple codes are off. It sits 80 px
                ' above the window bottom, 40 px below it, or as a side table that advances y1 by
                ' 286 px.
                If DS.Stages(MyN).SoilCode_Use = True And DS.Stages(MyN).UseMultipleCodes = False Then
                    If ShowInfoOnSideB = False Then
                        If Show_AssumptionsInBottomB = False Then
                            Dim DistanceY As Integer

                            DistanceY = CInt(Zo + (MyG.Ymax - MyG.Ymin) * MyG.ScaleY - 80)
                            Draw_SoilCode(g, MyN, DS.Stages(MyN), MyG, Xo, DistanceY, Xo + 40, False, MyText)
                        Else
                            Dim DistanceY As Integer
                            DistanceY = CInt(Zo + (MyG.Ymax - MyG.Ymin) * MyG.ScaleY + 40)
                            Draw_SoilCode(g, MyN, DS.Stages(MyN), MyG, Xo, DistanceY, Xo - 60, False, MyText)
                        End If
                    Else
                        Draw_SoilCodeTableOnSide(g, SoilCodes(DS.Stages(MyN).SoilCode_Index), DS.Stages(MyN).SoilCode_Case, InfoTextPlaces.X, y1, 100, N, MyFont, MyFont, False, MyColor2, DS, MyN)
                        y1 += ((N + 7) * 19 + 20)
                    End If
                End If


                ' For multiple codes, counting the selected ones lifts the table 15 px per code so
                ' it ends near the bottom, e.g. 3 codes start at MyHeight + Zo - 145. Otherwise a
                ' side table is drawn and y1 advances.
                If DS.Stages(MyN).UseMultipleCodes = True Then
                    If Show_AssumptionsInBottomB = False Then
                        Dim TotalMultiCode As Integer = 0
                        For I = 0 To DS.Stages(MyN).MultCode.Count - 1
                            If DS.Stages(MyN).Mult_Codes(I) = True Then TotalMultiCode += 1
                        Next

                        Draw_UserDesignCodesG(g, DS.Stages(MyN), UserSoilCodes, 6, MyWidth - 600, MyHeight + Zo - 100 - 15 * TotalMultiCode, 300, MyFont, MyFont)
                    Else
                        Draw_UserSoilCodeTableOnSide(g, DS.Stages(MyN).MultCode, UserSoilCodes, InfoTextPlaces.X, y1, 100, N, MyFont, MyFont, False, MyColor2, DS)
                        y1 += ((N + 7) * 19 + 20)
                    End If

                End If

            Catch ex As Exception


            End Try
        End If


        Try
            If ShowResultLegend Then
                If DS.Stages(MyN).IsCalculated And DS.IsCalculated = True Then
                    ' The legend is drawn only when both the section and the stage are calculated.
                    DrawDesignSectionResultLegend(g, DS.GlobalXY, Zo, Zo + 30, MyWidth, DrawMyResults, DrawResultsSettings, True, MyText, False, 0, DS)
                End If
            End If
        Catch ex As Exception
        End Try

        If ShowAxes Then
            Try
                DrawGraphAxes(g, Xo, Zo, MyG, MyFont, MyFont)
            Catch ex As Exception
            End Try
        End If

        Try
            ' AddDescribe is prefixed to the stage name.
            DrawSectionName(g, MyWidth, MyHeight, Xo, Zo + 40, AddDescribe & DS.Stages(MyN).Name, MyFont2)
        Catch ex As Exception
        End Try
        If Not UseScreenFontsB Then
            MyText.Dispose()
            MyFont.Dispose()
            MyFont2.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Shifts the selected parts of DS by DX horizontally and DZ vertically. Each group is in its
    ''' own Try, so a failure in one does not stop the others; only a failure moving the graph
    ''' setting is reported in a message box.
    ''' </summary>
    Public Sub Move_All(DX As Double, DZ As Double, ByRef DS As DesignSection, MoveProjectInfoB As Boolean, MoveCurrentBoringB As Boolean, MoveAllBoringsB As Boolean,
                        MoveStagesB As Boolean, MoveWallB As Boolean, MoveSupportsB As Boolean, MoveSurchargesB As Boolean, Move3DloadsB As Boolean)
        Dim I As Integer
        If MoveProjectInfoB Then
            Try
                Move_ProjectInfo(DS.ProjectInfo, DX, DZ)
                Move_ProjectInfo(DS.MyInfo, DX, DZ)
            Catch ex As Exception
            End Try

            Try
                Move_GraphSetting(DS.GlobalXY, DX, DZ)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

        End If
        ' Moving all borings takes precedence, and the current boring is moved only when the
        ' all-borings flag is off.
        If MoveAllBoringsB Then
            'now move all boring in the project incase of a multiple boring calculation
            Try
                Move_Borings(Project3D.Borings, DX, DZ)
            Catch ex As Exception
            End Try
        ElseIf MoveCurrentBoringB Then
            'move the current boring
            Try
                Move_Boring(Project3D.Borings(DS.BoringIndex), DX, DZ)
            Catch ex As Exception
            End Try
        End If

        ' Stage surfaces, flow-net points and water levels are moved by three separate loops. The
        ' water Z and excavation-side Zexc take DZ only, while a custom water surface takes both
        ' offsets.
        If MoveStagesB Then
            Try
                For I = 0 To DS.Stages.Count - 1
                    Move_Stage(DS.Stages(I), DX, DZ)
                Next
            Catch ex As Exception
            End Try
            Try
                For I = 0 To DS.Stages.Count - 1
                    Move_StageWaterPoints(DS.Stages(I), DX, DZ)
                Next
            Catch ex As Exception
            End Try
            Try
                For I = 0 To DS.GetNumberOfStages()
                    DS.Stages(I).Water.Z += DZ
                    DS.Stages(I).Water.Zexc += DZ
                    If DS.Stages(I).Water.CustomSurface IsNot Nothing Then DS.Stages(I).Water.CustomSurface.Move(DX, DZ)
                Next
            Catch ex As Exception
            End Try
        End If

        If MoveSupportsB Then
            Try
                ' Each pile moves through its own Move method.
                For Each PS In DS.PileSupports
                    PS.MyPile.Move(DX, DZ)
                Next
            Catch ex As Exception
            End Try

        End If

        If MoveSurchargesB Then
            Try
                For I = 0 To DS.LineLoads.Count - 1
                    Move_LineLoad(DS.LineLoads(I), DX, DZ)
                Next
            Catch ex As Exception
            End Try
            Try
                For I = 0 To DS.Surcharges.Count - 1
                    DS.Surcharges(I).Move(DX, DZ)
                Next
            Catch ex As Exception

            End Try
        End If

    End Sub
    ''' <summary>
    ''' Swaps two design sections in DS and remaps every LinkIndex so links follow the moved
    ''' sections. Nothing happens when the array has a single entry, the indices are equal or either
    ''' index is out of range. The contents swap through DSINIT with three full copies. The link
    ''' fields of both entries are then set from the saved, remapped arrays, and all other entries
    ''' are remapped directly. Example: moving index 1 to 3, where entry 1 links to 3, leaves entry
    ''' 3 linked to 1, and any other entry linking to 1 now links to 3.
    ''' </summary>
    Public Function MoveDesignSection(ByRef DS() As DesignSection, ByRef IndexInitial As Integer, ByRef IndexNew As Integer)
        'IndexInitial to IndexNew
        'IndexNew to IndexInitial
        'do no move is were out of bonds
        Dim UB = DS.GetUpperBound(0)
        Dim DSINIT As DesignSection
        Dim I As Integer
        If UB <> 0 Then
            If IndexNew <> IndexInitial Then
                If Not (IndexNew < 0 Or IndexNew > UB) Then
                    If Not (IndexInitial < 0 Or IndexInitial > UB) Then
                        Dim LinkIndex(UB) As Integer
                        Dim LinkDesignSection(UB) As Boolean

                        ' The link values are saved before the copies overwrite the two swapped
                        ' entries.
                        For I = 0 To UB
                            LinkIndex(I) = DS(I).LinkIndex
                            LinkDesignSection(I) = DS(I).LinkToDesignSection
                        Next
                        'do Swapping
                        Copy_DesignSection(DS(IndexNew), DSINIT, True, True, True, True, True, True, True, True, True, True)
                        Copy_DesignSection(DS(IndexInitial), DS(IndexNew), True, True, True, True, True, True, True, True, True, True)
                        Copy_DesignSection(DSINIT, DS(IndexInitial), True, True, True, True, True, True, True, True, True, True)
                        'Swapping part 2
                        For I = 0 To UB
                            If LinkIndex(I) = IndexInitial Then
                                LinkIndex(I) = IndexNew
                            ElseIf LinkIndex(I) = IndexNew Then
                                LinkIndex(I) = IndexInitial
                            End If
                        Next

                        ' After the remap, exchanging the two slots makes each moved section keep
                        ' its own link flag and its remapped index.
                        SwapValues(LinkIndex(IndexNew), LinkIndex(IndexInitial))
                        SwapValues(LinkDesignSection(IndexNew), LinkDesignSection(IndexInitial))
                        DS(IndexNew).LinkIndex = LinkIndex(IndexNew)
                        DS(IndexNew).LinkToDesignSection = LinkDesignSection(IndexNew)
                        DS(IndexInitial).LinkIndex = LinkIndex(IndexInitial)
                        DS(IndexInitial).LinkToDesignSection = LinkDesignSection(IndexInitial)
                        'update all layer from new to old and old to new
                        For I = 0 To DS.GetUpperBound(0)
                            If I <> IndexNew And I <> IndexInitial Then
                                If DS(I).LinkIndex = IndexInitial Then
                                    DS(I).LinkIndex = IndexNew
                                ElseIf DS(I).LinkIndex = IndexNew Then
                                    DS(I).LinkIndex = IndexInitial
                                End If
                            End If
                        Next

                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Left and Right take DX and Top and Bottom take DZ; the graph setting below does the same
    ''' with its X and Y limits.
    ''' </summary>
    Public Sub Move_ProjectInfo(ByRef P As ProjectInformation, DX As Double, DZ As Double)
        P.Left += DX
        P.Right += DX
        P.Top += DZ
        P.Bottom += DZ
    End Sub
    Public Sub Move_GraphSetting(ByRef G As GraphSetting, DX As Double, DZ As Double)

        G.Xmax += DX
        G.Xmin += DX
        G.Ymax += DZ
        G.Ymin += DZ
    End Sub
    Public Sub Move_LineLoad(ByRef MyL As LineLoad, DX As Double, DZ As Double)
        ' The upper bound comes from Pz but indexes Z, so Z needs at least as many entries as Pz;
        ' the single X is shifted once.
        Dim Ubound As Integer = MyL.Pz.GetUpperBound(0)
        MyL.X += DX
        For I = 0 To Ubound
            MyL.Z(I) += DZ
        Next
    End Sub
    Public Sub Move_StageWaterPoints(ByRef S As Stage, DX As Double, DZ As Double)
        ' Only a calculated flow net has points to move. Each grid point moves by DX and DZ, and
        ' its head values H and Ho also take DZ so they stay consistent with the shifted
        ' elevations.
        If S.FlowNetIsCalculated Then
            Dim ULa As Double = S.Pwp.GetUpperBound(0)
            Dim Ulb As Double = S.Pwp.GetUpperBound(1)
            For I As Integer = 0 To ULa
                For J As Integer = 0 To Ulb
                    S.Pwp(I, J).X += DX
                    S.Pwp(I, J).Y += DZ
                    S.Pwp(I, J).H += DZ
                    S.Pwp(I, J).Ho += DZ
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Only the stage's SurfaceL points are shifted.
    ''' </summary>
    Public Sub Move_Stage(ByRef S As Stage, DX As Double, DZ As Double)
        Dim Ulb As Integer = S.SurfaceL.GetUpperBound(0)
        For J = 0 To Ulb
            S.SurfaceL(J).X += DX
            S.SurfaceL(J).Y += DZ
        Next

    End Sub
    ''' <summary>
    ''' Layers are indexed from 1 through Nlayers(); each boring's position and every layer
    ''' elevation EL are shifted, as in Move_Boring below.
    ''' </summary>
    Public Sub Move_Borings(ByRef B As List(Of Boring), DX As Double, Dz As Double)
        Dim Ubound As Integer
        For I = 0 To B.Count - 1
            Ubound = B(I).Nlayers()
            B(I).Z += Dz
            B(I).X += DX
            For J = 1 To Ubound
                B(I).MyLayers(J).EL += Dz
            Next
        Next
    End Sub
    Public Sub Move_Boring(ByRef B As Boring, DX As Double, Dz As Double)
        Dim Ubound As Integer

        Ubound = B.Nlayers()
        B.Z += Dz
        B.X += DX
        For J = 1 To Ubound
            B.MyLayers(J).EL += Dz
        Next

    End Sub

End Module
