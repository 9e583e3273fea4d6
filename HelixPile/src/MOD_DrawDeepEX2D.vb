' Draws the water, soil-strength and sheeting elements of the deep-excavation 2D section.
' DrawWaves finds the water stretches left and right of the wall or footing and hands each one to
' DrawWaveBetweenCoordinates, which settles the wave length and starting height and then calls
' DrawWaveBetweenCoordinatesBASIC to draw a dashed blue sine polyline. DrawSuGraphs builds a
' separate graph setting that shares the main drawing's vertical scale and plots each Su profile
' beside the section. The two corrugated-sheeting routines build a closed GraphicsPath outline and
' then fill and stroke it, one for the cross section and one for the rotated plan view. Screen
' points follow the graph mapping Xo + (x - Xmin)·ScaleX and Yo + (Ymax - y)·ScaleY.
Partial Module MOD_DrawDeepEX2D
    Public Show_WallSpacings As Boolean = False
    Public Show_SlopeSelectedSlice As Boolean = False
    Public Show_SlopeArrows As Boolean = True
    Public Show_SlopeNormal As Boolean = True
    Public Show_SlopeWater As Boolean = True
    Public Show_SlopeShear As Boolean = True
    Public Show_SlopeInterslice As Boolean = False
    Public Show_SlopeSideWater As Boolean = False
    Public Show_SlopeVALS As Boolean = False
    Public Show_SlopeCoordinates As Boolean = True
    Public Show_SlopeCriticalAssume As Boolean = True

    Public Partial Class DrawDeepEX2D
        ''' <summary>
        ''' Draws waves only when the wave design method is above NoModel, which relies on the order
        ''' of the enum values. Both inner limits start at the first pile support's X, so
        ''' PileSupports must hold at least one entry. The outer limits come from the graph extents,
        ''' or from XcL1/XcR1 when UseCustomXLIMs is set. In the analysis modes above
        ''' GrndSetOptions, the inner limits are moved to the outermost points where the first
        ''' footing's outline crosses mid-height between y1MIN and y1MAX. For example, y1MAX = 10
        ''' and y1MIN = 2 give a cut at 6.
        ''' </summary>
        Public Shared Sub DrawWaves(ByRef g As Graphics, MyWT As MODwater.GroundWaterStageData, MyST As MOD_StageClass.Stage, Xo As Integer, Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, MyI As MODprojectInfo.ProjectInformation, ByRef UseCustomXLIMs As Boolean, ByRef XcL1 As Double, ByRef XcR1 As Double, ByRef MyFontC As Font, ByRef DS As MOD_DesignSection.DesignSection, ByRef y1MAX As Double, ByRef y1MIN As Double)
            If MyST.WaveSettings.DesignMethod > CorrugatedSheetingDesignModel.NoModel Then
                'DRAW WAVES...
                Dim x1 As Double = MyG.Xmin
                Dim x1b As Double = DS.PileSupports(0).X
                Dim x2b As Double = DS.PileSupports(0).X
                Dim x2 As Double = MyG.Xmax
                If UseCustomXLIMs = True Then
                    x1 = XcL1
                    x2 = XcR1
                End If
                If DS.DaldaDexanalysisMode > DEEPanalysisMode.GrndSetOptions Then
                    'FOOTING
                    If DS.Footings.Count > 0 Then
                        Dim b As List(Of Double) = New List(Of Double)
                        Dim MyF As MOD_Footings.Footing = DS.Footings(0)

                        Dim yc As Double = 0.5 * (y1MAX + y1MIN)
                        b = MyF.ReturnListOfIntersectsAtY(yc)

                        If b.Count > 0 Then
                            x1b = List_FindMIN(b)
                            x2b = List_FindMAX(b)
                        End If
                    End If
                End If
                Dim Hw As Double = Y_SurfaceNoWalls(x1b, MyST)
                Dim DefineFromStart As Boolean
                Dim THETA As Double = 0.5 * PI
                Dim OptForceWave As Boolean = True
                ' The left wave is drawn only when the ground surface at the left inner limit lies
                ' below the water level. A direction code of 0 skips it, -1 starts the phase at
                ' -π/2 (trough), and any other value keeps +π/2 (crest).
                If Hw < MyWT.Z Then
                    Dim stwav As Integer = MyST.WaveSettings.WaterTypeDirectionLeft(MyST)
                    If stwav <> 0 Then
                        ' With DefineFromStart False, the wave is anchored at x1b and drawn
                        ' outward toward x1, so its phase starts at the wall face.
                        DefineFromStart = False
                        If stwav = -1 Then THETA = -0.5 * PI
                        DrawWaveBetweenCoordinates(OptForceWave, g, MyG, Xo, Yo, MyST, x1, x1b, MyWT.Z, DefineFromStart, MyI, THETA)
                    End If
                End If
                ' The right side repeats the test at x2b. THETA is set again in both branches
                ' because the left side may have left it at -π/2.
                If Y_SurfaceNoWalls(x2b, MyST) < MyWT.Z Then
                    Dim stwav As Integer = MyST.WaveSettings.WaterTypeDirectionRight(MyST)
                    If stwav <> 0 Then
                        DefineFromStart = True
                        If stwav = -1 Then
                            THETA = -0.5 * PI
                        Else
                            THETA = 0.5 * PI
                        End If
                        DrawWaveBetweenCoordinates(OptForceWave, g, MyG, Xo, Yo, MyST, x2b, x2, MyWT.Z, DefineFromStart, MyI, THETA)
                    End If
                End If
            End If

        End Sub
        ''' <summary>
        ''' Exits without drawing when the stage's wave length L is zero or its height Hs is not
        ''' positive. When OptForceDrawWave is set, the length passed on is replaced by a fixed 10,
        ''' or 5 outside SI. The stage's L still has to be nonzero to reach that point. An incident
        ''' height is looked up only for a positive start phase (a crest) and is passed on as the
        ''' starting amplitude.
        ''' </summary>
        Public Shared Sub DrawWaveBetweenCoordinates(OptForceDrawWave As Boolean, ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ST As MOD_StageClass.Stage, ByRef x1 As Double, ByRef x2 As Double, ByRef Zref As Double, DefineFromStart As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, Optional THETAstart As Double = 0.5 * PI)
            Dim b As Double = ST.WaveSettings.L
            Dim Hwave As Double = ST.WaveSettings.Hs
            If b = 0 Then Exit Sub
            If Hwave <= 0 Then Exit Sub
            If OptForceDrawWave = True Then 'VAIMOSYNHRONA TA DYO ANALOGA
                b = 10
                If MyI.UnitSystem > UnitSystemINTL.SI Then b = 5
            End If
            Dim Hinc As Double = 0
            If THETAstart > 0 Then Hinc = ST.WaveSettings.Return_Hinc(Nothing, MyI)
            DrawWaveBetweenCoordinatesBASIC(g, MyG, Xo, Yo, Hwave, b, x1, x2, Zref, DefineFromStart, MyI, THETAstart, Hinc)
        End Sub
        ''' <summary>
        ''' Phase grows as distance / Lwave, so one full cycle covers 2π·Lwave drawing units. With
        ''' Lwave = 10 that is about 62.8 units. The amplitude is half of Hwave unless Hstart is
        ''' nonzero, in which case Hstart is used for the first quarter cycle only.
        ''' </summary>
        Public Shared Sub DrawWaveBetweenCoordinatesBASIC(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Hwave As Double, ByRef Lwave As Double, ByRef x1 As Double, ByRef x2 As Double, ByRef Zref As Double, DefineFromStart As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, Optional THETAstart As Double = 0.5 * PI, Optional Hstart As Double = 0)
            Dim dX As Double = 5
            ' The step is at most 5 units and at most a tenth of the span. The step count comes
            ' from converting the span divided by the step to Integer, which rounds. The step is
            ' then recomputed so the count covers the span exactly. A span of 23 gives a step of
            ' 2.3 and 10 steps. A span of 100 gives a step of 5 and 20 steps.
            dX = Math.Min(dX, (x2 - x1) / 10)
            Dim A_w As Double = Hwave / 2
            Dim THETA As Double = THETAstart
            Dim n As Integer = Math.Abs(x1 - x2) / dX
            dX = Math.Abs(x2 - x1) / n
            Dim h As Double = A_w
            If Hstart <> 0 Then
                h = Hstart
            End If
            ' The first vertex sits at the start phase. With THETAstart = π/2 it lies at Zref + h,
            ' the crest. Subtracting from Ymax flips the Y axis because screen Y grows downward.
            Dim y1 As Integer = Yo + (MyG.Ymax - (Zref + Math.Sin(THETAstart) * h)) * MyG.ScaleY
            Dim MyPen As Pen = New Pen(Color.Blue)
            MyPen.DashStyle = Drawing2D.DashStyle.Dash

            ' Forward mode anchors the start phase at x1 and walks toward x2. The phase grows with
            ' the distance from x1.
            If DefineFromStart = True Then
                Dim x1dx As Integer = Xo + ((x1 - MyG.Xmin) * MyG.ScaleX)
                For i = x1 + dX To x2 Step dX
                    THETA = THETAstart + (i - x1) / Lwave
                    h = A_w
                    If Hstart <> 0 Then
                        ' Hstart holds only while the phase has advanced less than π/2. With Lwave
                        ' = 10 that is the first 15.7 units, after which the height switches to
                        ' A_w.
                        If (THETA - THETAstart) < 0.5 * PI Then
                            h = Hstart
                        End If
                    End If
                    Dim y2 As Integer = Yo + (MyG.Ymax - (Zref + Math.Sin(THETA) * h)) * MyG.ScaleY

                    Dim x2dx As Integer = Xo + ((i - MyG.Xmin) * MyG.ScaleX)
                    g.DrawLine(MyPen, x1dx, y1, x2dx, y2)
                    ' Carrying the previous endpoint forward joins the segments into one
                    ' continuous polyline.
                    x1dx = x2dx 'EKSACRIBOSI
                    y1 = y2 'EKSACRIBOSI
                Next
            Else
                ' Backward mode mirrors the forward one: it anchors the start phase at x2 and
                ' walks with a negative step toward x1, so the phase grows with the distance from
                ' x2.
                Dim x1dx As Integer = Xo + ((x2 - MyG.Xmin) * MyG.ScaleX)

                For i = x2 - dX To x1 Step -dX
                    THETA = THETAstart + (x2 - i) / Lwave
                    h = A_w
                    If Hstart <> 0 Then
                        If (THETA - THETAstart) < 0.5 * PI Then
                            h = Hstart
                        End If
                    End If
                    Dim y2 As Integer = Yo + (MyG.Ymax - (Zref + Math.Sin(THETA) * h)) * MyG.ScaleY

                    Dim x2dx As Integer = Xo + ((i - MyG.Xmin) * MyG.ScaleX)
                    g.DrawLine(MyPen, x1dx, y1, x2dx, y2)
                    x1dx = x2dx 'EKSACRIBOSI
                    y1 = y2 'EKSACRIBOSI
                Next i
            End If
            MyPen.Dispose()

        End Sub

        ''' <summary>
        ''' Any runtime error jumps to EndSub, so the brush and pens created here are still
        ''' disposed.
        ''' </summary>
        Public Shared Sub DrawSuGraphs(ByRef g As Graphics, ByRef MyInfo As MODprojectInfo.ProjectInformation, ByRef SCLy As Double, ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef MyWidth As Integer, ByRef MyGS As MODgraphs.GraphSetting, ByRef DS As MOD_DesignSection.DesignSection, ByRef AddYtittle As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            On Error GoTo EndSub
            If DS.SuProfileTags.Count = 0 Then Exit Sub
            'PREPARE PROFILES

            Dim SUsuProfiles As List(Of MOD_SuProfile.SuProfile) = New List(Of MOD_SuProfile.SuProfile)
            ' Tags that do not resolve to a profile in the project are dropped. If none resolve,
            ' nothing is drawn.
            For Each ff In DS.SuProfileTags
                Dim Cursf As MOD_SuProfile.SuProfile = MOD_SuProfile.SuProfile.ReturnFromTag(ff, P3.SuProfiles)
                If Cursf IsNot Nothing Then SUsuProfiles.Add(Cursf)
            Next
            If SUsuProfiles.Count = 0 Then GoTo EndSub

            ' The grid step is 1000 in SI. In other unit systems it is 50 scaled by the ratio of
            ' the SI factor to that system's UnitConvert factor.
            Dim dSu As Double = 1000
            If DS.ProjectInfo.UnitSystem > UnitSystemINTL.SI Then dSu = 50 * UnitConvert(UnitSystemINTL.SI).C / UnitConvert(DS.ProjectInfo.UnitSystem - 1).C
            Dim MaxSu As Double
            For Each sup In SUsuProfiles
                MaxSu = Math.Max(MaxSu, sup.ReturnMaxSu)
            Next
            ' The axis maximum is at least one grid step and is rounded up to the next multiple of
            ' it. With a step of 1000, a maximum of 2300 becomes 3000, while 2000 stays 2000.
            MaxSu = Math.Max(MaxSu, dSu)
            If MaxSu / dSu <> Int(MaxSu / dSu) Then
                MaxSu = Int(MaxSu / dSu) * dSu + dSu
            End If
            'PROFILE G.S
            Dim MyGi As MODgraphs.GraphSetting
            With MyGi
                .Xmax = MaxSu
                .Xmin = 0
                .MajorGridX = dSu
                .MinorGridX = dSu / 5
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


                .LegendLocate = ZedGraph.LegendPos.Bottom
                .ShowLegend = True

                .TickSizeX = 8
                .TickSizeY = 10

                .UseMajorGridX = True
                .UseMajorGridY = True
                .UseMajorTickX = True
                .UseMajorTickY = True
                .UseMinorGridX = False
                .UseMinorGridY = False
                .UseMinorTickX = True
                .UseMinorTickY = False

                .ReverseY = True

                .Xtitle = "Su (" & DS.ProjectInfo.UnitC & ")"


                ' The Y scale and range are copied from the main graph so that profile elevations
                ' line up with the section drawing. ReverseY is set above for the same axis.
                .ScaleY = SCLy
                .UseAutoScale = False
                .ReverseX = False
                .Ymax = MyGS.Ymax
                .Ymin = MyGS.Ymin

            End With
            'Input Data
            Dim xCenterNow As Integer = Xo + (DS.ProjectInfo.Left - MyGS.Xmin) * MyGS.ScaleX + 100
            MyWidth = Math.Max(70, 0.25 * (0.5 * (DS.ProjectInfo.Right - DS.ProjectInfo.Left) * MyGS.ScaleX - 100))

            Dim ycenter As Integer = Yo + (MyInfo.Top - Ymax) * SCLy
            With MyGi
                .CustomLocateZeroX = True
                .CustomLocation.X = xCenterNow
                .CustomLocation.Y = ycenter
                ' Sets the scale so that the rounded-up maximum Su spans exactly MyWidth pixels.
                .ScaleX = MyWidth / (.Xmax - .Xmin)
            End With
            ' The Su axis is drawn 40 px plus AddYtittle above the profile's top elevation.
            DrawXAxis(g, xCenterNow, ycenter - 40 - AddYtittle, MyGi, MyFontTitle, MyFont)

            ' An alpha of 120 makes the profile fill semi-transparent, so the section beneath
            ' stays visible.
            Dim MyBr As SolidBrush = New SolidBrush(Color.FromArgb(120, Color.OrangeRed))

            For Each su In SUsuProfiles
                ' Profiles with no points are skipped. The arrays hold one elevation and one Su
                ' per point, in the profile's point order.
                Dim n As Integer = su.PT.Count - 1
                If n < 0 Then Continue For
                Dim SUs(n) As Double
                Dim EL(n) As Double
                For i = 0 To n
                    EL(i) = su.PT(i).EL
                    SUs(i) = su.PT(i).Su
                Next
                'Draw
                Draw_NewSingleArrayGraph(g, SUs, EL, 1, MyGi, ModMain.DrawResultsSettings(41), MyGi.ScaleX, xCenterNow, Xo, Yo, False, "", 0, MyBr, False, MyGi, 2, MyFont)
            Next

' This cleanup runs both after normal completion and after a jump from the error handler.
EndSub:
            If MyBr IsNot Nothing Then MyBr.Dispose()
            If MyGi.XaxisPen IsNot Nothing Then MyGi.XaxisPen.Dispose()
            If MyGi.MajorGridPenX IsNot Nothing Then MyGi.MajorGridPenX.Dispose()
            If MyGi.MajorGridPenY IsNot Nothing Then MyGi.MajorGridPenY.Dispose()
            If MyGi.MinorGridPenX IsNot Nothing Then MyGi.MinorGridPenX.Dispose()
            If MyGi.MinorGridPenY IsNot Nothing Then MyGi.MinorGridPenY.Dispose()
        End Sub
        ''' <summary>
        ''' Outlines the sheeting cross section in pixels. Its profile width b runs down the Y axis,
        ''' scaled by SCLYdx. IsReverse mirrors the shape about the right edge at MyX1 + MyW, so it
        ''' opens the other way. Flange widths are kept at MinW pixels or more, and skin thickness
        ''' at 2 pixels or more, so thin parts stay visible at small scales.
        ''' </summary>
        Public Shared Sub DrawCorrugatedSheetingSection(ByRef g As Graphics, ByRef MyX1 As Double, ByRef MyY1 As Double, ByRef c As MOD_CorrugatedSheeting.CorrugatedSheeting, ByRef SCLXdx As Double, ByRef SCLYdx As Double, IsReverse As Boolean, ByRef MyPEN As Pen, ByRef MyB As Brush, ByRef MinW As Integer, ByRef MyW As Integer)

            Dim MyF As New System.Drawing.Drawing2D.GraphicsPath

            Dim points() As PointF
            Select Case c.Type
                Case CorrugatedSheetingBase.DoubleTrapezoidal
                    ' The double-trapezoidal shape is an 8-point C: a top flange, a web of
                    ' thickness tSkin along the outer side, and a bottom flange.
                    ReDim points(8 - 1)
                    If IsReverse Then
                        points(0).X = MyX1 + MyW
                        points(0).Y = MyY1
                        points(1).X = points(0).X - Math.Max(CDbl(MinW), c.SideFlangeH * SCLXdx)
                        points(1).Y = points(0).Y
                        points(2).X = points(1).X
                        points(2).Y = points(1).Y + c.tSkin * SCLYdx

                        points(3).X = points(0).X - Math.Max(2, c.tSkin * SCLXdx)
                        points(3).Y = points(2).Y
                        points(4).X = points(3).X
                        points(4).Y = points(0).Y + (c.b - c.tSkin) * SCLYdx
                        points(5).X = points(1).X
                        points(5).Y = points(4).Y
                        points(6).X = points(5).X
                        points(6).Y = points(0).Y + c.b * SCLYdx
                        points(7).X = points(0).X
                        points(7).Y = points(6).Y
                    Else
                        points(0).X = MyX1
                        points(0).Y = MyY1
                        points(1).X = MyX1 + Math.Max(CDbl(MinW), c.SideFlangeH * SCLXdx)
                        points(1).Y = points(0).Y
                        points(2).X = points(1).X
                        points(2).Y = points(1).Y + c.tSkin * SCLYdx

                        points(3).X = MyX1 + Math.Max(2, c.tSkin * SCLXdx)
                        points(3).Y = points(2).Y
                        points(4).X = points(3).X
                        points(4).Y = points(0).Y + (c.b - c.tSkin) * SCLYdx
                        points(5).X = points(1).X
                        points(5).Y = points(4).Y

                        points(6).X = points(5).X
                        points(6).Y = points(0).Y + c.b * SCLYdx
                        points(7).X = points(0).X
                        points(7).Y = points(6).Y
                    End If
                Case CorrugatedSheetingBase.Trapezoidal
                    ' The trapezoidal shape uses 18 points. The web between the two flanges is
                    ' split into quarters of dxt = (b - 2·SideFlangeH) / 4. For example, b = 600
                    ' and SideFlangeH = 100 give dxt = 100. Points 4 to 8 zigzag between the skin
                    ' line and the flange line at those quarter steps.
                    ReDim points(18 - 1)

                    Dim dxt As Double = c.b - 2 * c.SideFlangeH
                    dxt /= 4
                    If IsReverse = True Then
                        points(0).X = MyX1 + MyW
                        points(0).Y = MyY1
                        points(1).X = points(0).X - Math.Max(CDbl(MinW), c.SideFlangeH * SCLXdx)
                        points(1).Y = points(0).Y
                        points(2).Y = points(1).Y + c.tSkin * SCLYdx
                        points(2).X = points(1).X
                        points(3).X = points(0).X - Math.Max(2, c.tSkin * SCLXdx)
                        points(3).Y = points(2).Y
                        points(4).X = points(3).X
                        points(4).Y = points(0).Y + (c.SideFlangeH) * SCLYdx

                        points(5).X = points(1).X
                        points(5).Y = points(4).Y + dxt * SCLYdx
                        points(6).X = points(3).X
                        points(6).Y = points(4).Y + 2 * dxt * SCLYdx
                        points(7).X = points(1).X
                        points(7).Y = points(4).Y + 3 * dxt * SCLYdx

                        points(8).X = points(3).X
                        points(8).Y = MyY1 + (c.b - c.SideFlangeH) * SCLYdx
                        points(9).X = points(3).X
                        points(9).Y = points(0).Y + (c.b - c.tSkin) * SCLYdx
                        points(10).X = points(1).X
                        points(10).Y = points(9).Y
                        points(11).X = points(1).X
                        points(11).Y = MyY1 + c.b * SCLYdx

                        points(12).X = points(0).X
                        points(12).Y = points(11).Y
                        points(13).X = points(0).X
                        points(13).Y = points(8).Y

                        ' Points 14 to 17 trace back up the zigzag, offset by the skin thickness,
                        ' and close onto the outer edge. The offset sign is the opposite of the
                        ' reverse branch.
                        points(14).Y = points(7).Y
                        points(14).X = points(7).X + Math.Max(2, c.tSkin * SCLXdx)
                        points(15).Y = points(6).Y
                        points(15).X = points(0).X
                        points(16).Y = points(5).Y
                        points(16).X = points(14).X
                        points(17).Y = points(4).Y
                        points(17).X = points(0).X

                    Else
                        points(0).X = MyX1
                        points(0).Y = MyY1
                        points(1).X = MyX1 + Math.Max(CDbl(MinW), c.SideFlangeH * SCLXdx)
                        points(1).Y = points(0).Y
                        points(2).Y = points(1).Y + c.tSkin * SCLYdx
                        points(2).X = points(1).X
                        points(3).X = MyX1 + Math.Max(2, c.tSkin * SCLXdx)
                        points(3).Y = points(2).Y
                        points(4).X = points(3).X
                        points(4).Y = points(0).Y + (c.SideFlangeH) * SCLYdx

                        points(5).X = points(1).X
                        points(5).Y = points(4).Y + dxt * SCLYdx
                        points(6).X = points(3).X
                        points(6).Y = points(4).Y + 2 * dxt * SCLYdx
                        points(7).X = points(1).X
                        points(7).Y = points(4).Y + 3 * dxt * SCLYdx

                        points(8).X = points(3).X
                        points(8).Y = MyY1 + (c.b - c.SideFlangeH) * SCLYdx
                        points(9).X = points(3).X
                        points(9).Y = points(0).Y + (c.b - c.tSkin) * SCLYdx
                        points(10).X = points(1).X
                        points(10).Y = points(9).Y
                        points(11).X = points(1).X
                        points(11).Y = MyY1 + c.b * SCLYdx

                        points(12).X = points(0).X
                        points(12).Y = points(11).Y
                        points(13).X = points(0).X
                        points(13).Y = points(8).Y

                        points(14).Y = points(7).Y
                        points(14).X = points(7).X - Math.Max(2, c.tSkin * SCLXdx)
                        points(15).Y = points(6).Y
                        points(15).X = points(0).X
                        points(16).Y = points(5).Y
                        points(16).X = points(14).X
                        points(17).Y = points(4).Y
                        points(17).X = points(0).X

                    End If

            End Select
            ' Only the two shapes handled above fill the point array. For any other type, points
            ' stays Nothing and nothing is drawn.
            If points IsNot Nothing Then

                MyF.AddLines(points)
                MyF.CloseFigure()
                g.FillPath(MyB, MyF)
                g.DrawPath(MyPEN, MyF)

                'Draw Hole
                Dim Ldia As Integer = c.MyBolt.Diam * SCLXdx
                If Ldia >= 2 Then
                    Dim x As Integer
                    Select Case c.Type
                        Case CorrugatedSheetingBase.DoubleTrapezoidal
                            If IsReverse = False Then
                                ' Both branches centre the square hole at BoltDist from the outer
                                ' edge, measured inward in the direction the flange opens.
                                x = points(0).X + (c.BoltDist - c.MyBolt.Diam * 0.5) * SCLXdx
                            Else
                                x = points(0).X - (c.BoltDist + c.MyBolt.Diam * 0.5) * SCLXdx
                            End If
                            ' One hole sits just below the inner face of the top flange and one
                            ' just above the inner face of the bottom flange.
                            g.FillRectangle(Brushes.Black, x, points(2).Y, Ldia, Ldia)
                            g.FillRectangle(Brushes.Black, x, points(5).Y - Ldia, Ldia, Ldia)

                    End Select

                End If
            End If
            MyF.Dispose()

        End Sub


        ''' <summary>
        ''' Builds the 8-point plan outline in drawing units converted by ConvDX. The flange width
        ''' runs along X, with its sign set by m for the mirrored case, and the length L runs along
        ''' Y. The outline is rotated THETA degrees about its local origin, which maps to (MyX1,
        ''' MyY1), and then scaled by SCL.
        ''' </summary>
        Public Shared Sub DrawCorrugatedSheetingSectionPlan(ByRef g As Graphics, ByRef MyX1 As Double, ByRef MyY1 As Double, ByRef c As MOD_CorrugatedSheeting.CorrugatedSheeting, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef SCL As Double, IsReverse As Boolean, ByRef MyPEN As Pen, ByRef MyB As Brush, ByRef MinW As Integer, ByRef MyW As Integer, ByRef THETA As Double)

            Dim MyF As New System.Drawing.Drawing2D.GraphicsPath
            Dim m As Single = 1
            If IsReverse = True Then m = -1

            Dim points() As PointF
            Dim X() As Double
            Dim Y() As Double
            Select Case c.Type
                Case CorrugatedSheetingBase.DoubleTrapezoidal, CorrugatedSheetingBase.Trapezoidal
                    ReDim points(8 - 1)
                    ReDim X(8 - 1)
                    ReDim Y(8 - 1)

                    X(0) = 0
                    X(1) = m * c.SideFlangeH * MyI.ConvDX
                    X(2) = X(1)
                    X(3) = m * c.tSkin * MyI.ConvDX
                    X(4) = X(3)
                    X(5) = X(1)
                    X(6) = X(1)
                    X(7) = X(0)

                    Y(0) = 0
                    Y(1) = 0
                    Y(2) = c.tSkin * MyI.ConvDX
                    Y(3) = Y(2)
                    Y(4) = (c.L - c.tSkin) * MyI.ConvDX
                    Y(5) = Y(4)
                    Y(6) = c.L * MyI.ConvDX
                    Y(7) = Y(6)

            End Select
            If THETA <> 0 Then
                Dim myPHI As Double = THETA * PI / 180
                Rotate_CoordinatesMult(X, Y, 0, 0, myPHI)
            End If
            Dim xc1 As Integer = MyX1 + X(0) * SCL
            Dim yc1 As Integer = MyY1 - Y(0) * SCL

            ' Y is subtracted because screen Y grows downward. The point array is fixed at 8
            ' entries to match both handled types.
            Dim pointsInt(8 - 1) As Point
            For i = 0 To X.GetUpperBound(0)
                pointsInt(i).X = MyX1 + X(i) * SCL
                pointsInt(i).Y = MyY1 - Y(i) * SCL
            Next
            MyF.AddLines(pointsInt)
            MyF.CloseFigure()

            g.FillPath(MyB, MyF)
            g.DrawPath(MyPEN, MyF)

        End Sub

    End Class


End Module
