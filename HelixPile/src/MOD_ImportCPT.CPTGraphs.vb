' Draws the panels of a CPT log beside a depth axis: qt, fs and u2 traces, plus an SBTn column of
' points with description labels. Each routine builds a local GraphSetting with fixed pens and
' tick flags, takes its Y range from the caller's MyGS, and rounds the X range to the major grid
' step. It then draws the X axis with DrawXAxis above the plot and hands either value and
' Ymax-minus-depth arrays to Draw_NewSingleArrayGraph, or single samples to DrawCPTpoint_SBTnBase.
' All routines read the class's Samples array and the Maxqt, Maxfs, MaxU and MinU values, so these
' must already hold the sounding being drawn. The first three routines place their panel from a
' DesignSection and read units from it; the Base variants take a pixel column xPixel and read
' units from Project3D.GeneralInfo.
Partial Module MOD_ImportCPT
    Partial Public Class CPTlog

        ''' <summary>
        ''' Draws the qt trace for a design section, 125 pixels right of the section's left edge and
        ''' sharing the caller's depth scale SCLy and Y range. MyWidth is ByRef, so the caller
        ''' receives 100 on a normal return rather than the width computed below.
        ''' </summary>
        Sub Draw_qtgraph(ByRef g As Graphics, ByRef MyInfo As ProjectInformation, ByRef SCLy As Double,
                    ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font,
                    ByRef MyWidth As Integer, ByRef MyGS As GraphSetting, ByRef DS As DesignSection, ByRef AddYtittle As Integer)
            ' Any runtime error, such as an empty or unset Samples array, jumps to ErrHand and
            ' leaves the routine silently with a partial drawing.
            On Error GoTo ErrHand
            Dim GSt As GraphSetting
            Dim MaxX As Double = Maxqt
            GSt.Xmin = 0.0
            GSt.MajorGridX = 100
            GSt.MinorGridX = 50
            ' A UnitSystem above 1 switches to much larger grid steps, because qt values are then
            ' on a far larger numeric scale.
            If DS.ProjectInfo.UnitSystem > 1 Then
                GSt.MajorGridX = 20000
                GSt.MinorGridX = 10000
            End If
            ' Rounds the maximum to the nearest grid step and adds one step of headroom. For
            ' example, Maxqt 437 gives Round(4.37)=4, so Xmax is 500. Math.Round rounds halves to
            ' even, so 450 also gives 500, while 550 gives Round(5.5)=6 and Xmax 700.
            GSt.Xmax = Math.Round(MaxX / GSt.MajorGridX, 0) * GSt.MajorGridX + GSt.MajorGridX
            GSt.XaxisPen = New Pen(Color.Black)
            GSt.XaxisPen.Width = 1
            GSt.UseAutoScale = False
            GSt.MajorGridPenX = New Pen(Color.DarkGray)
            GSt.MajorGridPenX.Width = 1
            GSt.MajorGridPenY = New Pen(Color.LightGray)
            GSt.MajorGridPenY.Width = 1
            GSt.MinorGridPenX = New Pen(Color.LightGray)
            GSt.MinorGridPenX.Width = 1
            GSt.MinorGridPenY = New Pen(Color.DarkGray)
            GSt.MinorGridPenY.Width = 1
            GSt.LegendLocate = 3
            GSt.ShowLegend = True
            GSt.TickSizeX = 8
            GSt.TickSizeY = ExplorationTypeCPT_SeismicCone15cm
            GSt.UseMajorGridX = True
            GSt.UseMajorGridY = True
            GSt.UseMajorTickX = True
            GSt.UseMajorTickY = True
            GSt.UseMinorGridX = False
            GSt.UseMinorGridY = False
            GSt.UseMinorTickX = True
            GSt.UseMinorTickY = False
            GSt.ReverseY = True
            GSt.Xtitle = "CPT qt" + " (" + MyInfo.UnitS + ")"
            GSt.ScaleY = SCLy
            GSt.UseAutoScale = False
            GSt.ReverseX = False
            ' The Y range is copied from MyGS so that this panel's depth rows line up with the
            ' main graph's rows.
            GSt.Ymax = MyGS.Ymax
            GSt.Ymin = MyGS.Ymin
            GSt.CustomLocateZeroX = True
            ' Converts the section's Left coordinate to pixels using the main graph's origin and X
            ' scale, then offsets the panel 125 pixels to the right.
            Dim x As Integer = Xo + (DS.ProjectInfo.Left - MyGS.Xmin) * MyGS.ScaleX + 125
            ' Sets the panel width to a quarter of the section's pixel half-width minus 125, with
            ' a floor of 70. For example, Right-Left=40 at ScaleX 40 gives (800-125)*0.25=168.75,
            ' stored as 169; Right-Left=20 gives 68.75, so the floor of 70 applies.
            MyWidth = Math.Max(70, 0.25 * ((DS.ProjectInfo.Right - DS.ProjectInfo.Left) * 0.5 * MyGS.ScaleX - 125))
            ' Pixel row of the panel top, measured from the project Top relative to Ymax.
            Dim y As Integer = Yo + (MyInfo.Top - Ymax) * SCLy
            GSt.CustomLocation.X = x
            GSt.CustomLocation.Y = y
            ' Pixels per X unit, so that Xmin..Xmax spans exactly MyWidth. For example,
            ' 169/(500-0) is about 0.34 px per unit.
            GSt.ScaleX = MyWidth / (GSt.Xmax - GSt.Xmin)
            GSt.CustomLocation = New Point(x, y)
            ' The axis is drawn 40 pixels plus AddYtittle above the plot top, which leaves room
            ' for the title.
            DrawXAxis(g, x, y - 40 - AddYtittle, GSt, MyFontTitle, MyFont)
            ' The width was needed only for ScaleX above; this value is what the ByRef caller sees
            ' afterwards.
            MyWidth = 100
            Dim n As Integer = Samples.GetUpperBound(0)
            Dim SVn(n) As Double
            Dim DLn(n) As Double
            Dim FirstPoint As Integer
            ' Finds the first sample with a positive SBTn. If no sample has one, the For counter
            ' ends at the upper bound plus 1, so no qt value is copied and the trace stays all
            ' zero.
            For FirstPoint = 0 To Samples.GetUpperBound(0)
                If Samples(FirstPoint).SBTn > 0 Then
                    Exit For
                End If
            Next
            ' Every sample gets a Y coordinate of Ymax minus its end depth. Samples before
            ' FirstPoint keep a value of 0, so the trace starts at the axis zero.
            For i = 0 To n
                DLn(i) = Ymax - Samples(i).EndDepth
                If i >= FirstPoint Then SVn(i) = Samples(i).MyData.qt
            Next
            ' DrawResultsSettings(45) provides the line style and fill brush for the qt trace, and
            ' x is the pixel column of the value 0.
            Draw_NewSingleArrayGraph(g, SVn, DLn, 1.0, GSt,
                    DrawResultsSettings(45), GSt.ScaleX, x, Xo, Yo, True, "", 0, DrawResultsSettings(45).MyFillBrush, False, GSt, 2, MyFont)
            x = GSt.CustomLocation.X
            Exit Sub
ErrHand:
        End Sub
        ''' <summary>
        ''' Same layout as Draw_qtgraph but for fs, with smaller grid steps and its own settings
        ''' entry. MyWidth again returns as 100.
        ''' </summary>
        Sub Draw_fsgraph(ByRef g As Graphics, ByRef MyInfo As ProjectInformation, ByRef SCLy As Double,
             ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font,
             ByRef MyWidth As Integer, ByRef MyGS As GraphSetting, ByRef DS As DesignSection, ByRef AddYtittle As Integer)
            On Error GoTo ErrHand
            Dim GSt As GraphSetting
            Dim MaxX As Double = Maxfs
            GSt.Xmin = 0.0
            GSt.MajorGridX = 10
            GSt.MinorGridX = 5
            ' For a UnitSystem above 1 the step is 100 with minor 20, so minor ticks do not divide
            ' the major step evenly in halves here.
            If DS.ProjectInfo.UnitSystem > 1 Then
                GSt.MajorGridX = 100
                GSt.MinorGridX = 20
            End If
            ' For example, Maxfs 63 with a step of 10 gives Round(6.3)=6, so Xmax is 70.
            GSt.Xmax = Math.Round(MaxX / GSt.MajorGridX, 0) * GSt.MajorGridX + GSt.MajorGridX
            GSt.XaxisPen = New Pen(Color.Black)
            GSt.XaxisPen.Width = 1
            GSt.UseAutoScale = False
            GSt.MajorGridPenX = New Pen(Color.DarkGray)
            GSt.MajorGridPenX.Width = 1
            GSt.MajorGridPenY = New Pen(Color.LightGray)
            GSt.MajorGridPenY.Width = 1
            GSt.MinorGridPenX = New Pen(Color.LightGray)
            GSt.MinorGridPenX.Width = 1
            GSt.MinorGridPenY = New Pen(Color.DarkGray)
            GSt.MinorGridPenY.Width = 1
            GSt.LegendLocate = 3
            GSt.ShowLegend = True
            GSt.TickSizeX = 8
            GSt.TickSizeY = ExplorationTypeCPT_SeismicCone15cm
            GSt.UseMajorGridX = True
            GSt.UseMajorGridY = True
            GSt.UseMajorTickX = True
            GSt.UseMajorTickY = True
            GSt.UseMinorGridX = False
            GSt.UseMinorGridY = False
            GSt.UseMinorTickX = True
            GSt.UseMinorTickY = False
            GSt.ReverseY = True
            GSt.Xtitle = "CPT fs" + " (" + MyInfo.UnitS + ")"
            GSt.ScaleY = SCLy
            GSt.UseAutoScale = False
            GSt.ReverseX = False
            GSt.Ymax = MyGS.Ymax
            GSt.Ymin = MyGS.Ymin
            GSt.CustomLocateZeroX = True
            Dim x As Integer = Xo + (DS.ProjectInfo.Left - MyGS.Xmin) * MyGS.ScaleX + 125
            MyWidth = Math.Max(70, 0.25 * ((DS.ProjectInfo.Right - DS.ProjectInfo.Left) * 0.5 * MyGS.ScaleX - 125))
            Dim y As Integer = Yo + (MyInfo.Top - Ymax) * SCLy
            GSt.CustomLocation.X = x
            GSt.CustomLocation.Y = y
            GSt.ScaleX = MyWidth / (GSt.Xmax - GSt.Xmin)
            GSt.CustomLocation = New Point(x, y)
            DrawXAxis(g, x, y - 40 - AddYtittle, GSt, MyFontTitle, MyFont)
            MyWidth = 100
            Dim n As Integer = Samples.GetUpperBound(0)
            Dim SVn(n) As Double
            Dim DLn(n) As Double
            Dim FirstPoint As Integer
            For FirstPoint = 0 To Samples.GetUpperBound(0)
                If Samples(FirstPoint).SBTn > 0 Then
                    Exit For
                End If
            Next
            ' Unlike the qt loop, this loop starts at FirstPoint, so earlier entries keep both
            ' depth 0 and value 0 in the arrays passed to the graph routine.
            For i = FirstPoint To n
                DLn(i) = Ymax - Samples(i).EndDepth
                SVn(i) = Samples(i).MyData.fs
            Next
            ' Moves x to the pixel of value 0. With Xmin fixed at 0 the shift is zero, but the
            ' step keeps the same form as in the u2 panel.
            x = x + GSt.ScaleX * (0.0 - GSt.Xmin)
            Draw_NewSingleArrayGraph(g, SVn, DLn, 1.0, GSt,
                    DrawResultsSettings(46), GSt.ScaleX, x, Xo, Yo, True, "", 0, DrawResultsSettings(46).MyFillBrush, False, GSt, 2, MyFont)
            x = GSt.CustomLocation.X
            Exit Sub
ErrHand:
        End Sub
        ''' <summary>
        ''' Draws the u2 trace. Its X range can go below zero, because Xmin is derived from MinU
        ''' instead of being fixed at 0.
        ''' </summary>
        Sub Draw_u2graph(ByRef g As Graphics, ByRef MyInfo As ProjectInformation, ByRef SCLy As Double,
               ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font,
               ByRef MyWidth As Integer, ByRef MyGS As GraphSetting, ByRef DS As DesignSection, ByRef AddYtittle As Integer)
            On Error GoTo ErrHand
            Dim GSt As GraphSetting
            Dim MaxX As Double = MaxU
            GSt.MajorGridX = 10
            GSt.MinorGridX = 5
            If DS.ProjectInfo.UnitSystem > 1 Then
                GSt.MajorGridX = 200
                GSt.MinorGridX = 100
            End If
            GSt.Xmax = Math.Round(MaxX / GSt.MajorGridX, 0) * GSt.MajorGridX + GSt.MajorGridX
            ' Rounds MinU to the nearest step and subtracts one step of margin. For example, MinU
            ' -23 with a step of 10 gives Round(-2.3)=-2, so Xmin is -30. With MaxU 87, Xmax is
            ' 100 and the range is 130 units wide.
            GSt.Xmin = Math.Round(MinU / GSt.MajorGridX, 0) * GSt.MajorGridX - GSt.MajorGridX
            GSt.XaxisPen = New Pen(Color.Black)
            GSt.XaxisPen.Width = 1
            GSt.UseAutoScale = False
            GSt.MajorGridPenX = New Pen(Color.DarkGray)
            GSt.MajorGridPenX.Width = 1
            GSt.MajorGridPenY = New Pen(Color.LightGray)
            GSt.MajorGridPenY.Width = 1
            GSt.MinorGridPenX = New Pen(Color.LightGray)
            GSt.MinorGridPenX.Width = 1
            GSt.MinorGridPenY = New Pen(Color.DarkGray)
            GSt.MinorGridPenY.Width = 1
            GSt.LegendLocate = 3
            GSt.ShowLegend = True
            GSt.TickSizeX = 8
            GSt.TickSizeY = ExplorationTypeCPT_SeismicCone15cm
            GSt.UseMajorGridX = True
            GSt.UseMajorGridY = True
            GSt.UseMajorTickX = True
            GSt.UseMajorTickY = True
            GSt.UseMinorGridX = False
            GSt.UseMinorGridY = False
            GSt.UseMinorTickX = True
            GSt.UseMinorTickY = False
            GSt.ReverseY = True
            GSt.Xtitle = "CPT u2" + " (" + MyInfo.UnitS + ")"
            GSt.ScaleY = SCLy
            GSt.UseAutoScale = False
            GSt.ReverseX = False
            GSt.Ymax = MyGS.Ymax
            GSt.Ymin = MyGS.Ymin
            GSt.CustomLocateZeroX = True
            Dim x As Integer = Xo + (DS.ProjectInfo.Left - MyGS.Xmin) * MyGS.ScaleX + 125
            MyWidth = Math.Max(70, 0.25 * ((DS.ProjectInfo.Right - DS.ProjectInfo.Left) * 0.5 * MyGS.ScaleX - 125))
            Dim y As Integer = Yo + (MyInfo.Top - Ymax) * SCLy
            GSt.CustomLocation.X = x
            GSt.CustomLocation.Y = y
            GSt.ScaleX = MyWidth / (GSt.Xmax - GSt.Xmin)
            GSt.CustomLocation = New Point(x, y)
            DrawXAxis(g, x, y - 40 - AddYtittle, GSt, MyFontTitle, MyFont)
            MyWidth = 100
            Dim n As Integer = Samples.GetUpperBound(0)
            Dim SVn(n) As Double
            Dim DLn(n) As Double
            Dim FirstPoint As Integer
            For FirstPoint = 0 To Samples.GetUpperBound(0)
                If Samples(FirstPoint).SBTn > 0 Then
                    Exit For
                End If
            Next
            For i = 0 To n
                DLn(i) = Ymax - Samples(i).EndDepth
                If i >= FirstPoint Then SVn(i) = Samples(i).MyData.u2
            Next
            ' Shifts x from the axis's left edge to the pixel of u2=0. For example, with ScaleX
            ' 169/130=1.3 and Xmin -30, the shift is 39 pixels.
            x = x + GSt.ScaleX * (0.0 - GSt.Xmin)
            ' CustomLocation is updated as well, so the graph routine draws relative to the zero
            ' column rather than to the left edge.
            GSt.CustomLocation.X = x
            Draw_NewSingleArrayGraph(g, SVn, DLn, 1.0, GSt,
                    DrawResultsSettings(47), GSt.ScaleX, x, Xo, Yo, True, "", 0, DrawResultsSettings(47).MyFillBrush, False, GSt, 2, MyFont)
            x = GSt.CustomLocation.X
            Exit Sub
ErrHand:
        End Sub
        ''' <summary>
        ''' Draws the SBTn column at pixel column xPixel on a fixed 0 to 10 axis, then labels
        ''' changes of SBTn with each sample's description. MyWidth is read but not altered.
        ''' </summary>
        Sub DrawSBTNgraphBase(ByRef g As Graphics,
                               ByRef SCLy As Double, ByRef Ymax As Double, ByRef Xo As Integer,
                          ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font,
                          ByRef MyWidth As Integer, ByRef MyGS As GraphSetting,
                               ByRef AddYtittle As Integer, ByRef xPixel As Integer)
            On Error GoTo ErrHand
            Dim GSt As GraphSetting
            ' The SBTn range is fixed rather than derived from the data, so ScaleX is MyWidth/10.
            GSt.Xmax = 10
            GSt.Xmin = 0.0
            GSt.MajorGridX = 10
            GSt.MinorGridX = 5
            GSt.XaxisPen = New Pen(Color.Black)
            GSt.XaxisPen.Width = 1
            GSt.UseAutoScale = False
            GSt.MajorGridPenX = New Pen(Color.DarkGray)
            GSt.MajorGridPenX.Width = 1
            GSt.MajorGridPenY = New Pen(Color.LightGray)
            GSt.MajorGridPenY.Width = 1
            GSt.MinorGridPenX = New Pen(Color.LightGray)
            GSt.MinorGridPenX.Width = 1
            GSt.MinorGridPenY = New Pen(Color.DarkGray)
            GSt.MinorGridPenY.Width = 1
            GSt.LegendLocate = 3
            GSt.ShowLegend = True
            GSt.TickSizeX = 8
            GSt.TickSizeY = ExplorationTypeCPT_SeismicCone15cm
            GSt.UseMajorGridX = True
            GSt.UseMajorGridY = True
            GSt.UseMajorTickX = True
            GSt.UseMajorTickY = True
            GSt.UseMinorGridX = False
            GSt.UseMinorGridY = False
            GSt.UseMinorTickX = True
            GSt.UseMinorTickY = False
            GSt.ReverseY = True
            GSt.Xtitle = "STBn"
            GSt.ScaleY = SCLy
            GSt.UseAutoScale = False
            GSt.ReverseX = False
            GSt.Ymax = MyGS.Ymax
            GSt.Ymin = MyGS.Ymin
            GSt.CustomLocateZeroX = True
            Dim x As Integer = xPixel
            ' Uses GSt.Ymax (copied from MyGS) as the reference for the panel top, where the
            ' non-Base routines use the project Top.
            Dim y As Integer = Yo + (GSt.Ymax - Ymax) * SCLy
            GSt.CustomLocation.X = x
            GSt.CustomLocation.Y = y
            GSt.ScaleX = MyWidth / (GSt.Xmax - GSt.Xmin)
            GSt.CustomLocation = New Point(x, y)
            DrawXAxis(g, x, y - 40 - AddYtittle, GSt, MyFontTitle, MyFont)
            Dim n As Integer = Samples.GetUpperBound(0)
            ' Only samples with a positive SBTn are drawn; others leave gaps in the column.
            For i = 0 To n
                If Samples(i).SBTn > 0 Then DrawCPTpoint_SBTnBase(Samples(i), g, GSt, Xo, Yo, SCLy, Ymax)
            Next
            Dim OverlayStringSpacing As Integer = 20
            ' Starts the spacing check at the pixel row of the first sample's top, so the first
            ' label must lie more than 20 pixels below it.
            Dim OverlayY0 As Integer = Yo + (GSt.Ymax - (Ymax - Samples(0).StartDepth)) * SCLy
            Dim OverlayX As Integer = GSt.CustomLocation.X
            Dim OverlayY As Integer
            Dim LastSBTnForDescriptor As Integer
            Dim AddToPointSize As Integer = 0
            ' Uses the last sample's thickness as a measure of row height. If that row is taller
            ' than 15 pixels, the labels grow from 6 to 10 points; for example, 0.5 depth units at
            ' ScaleY 40 is 20 pixels.
            If Samples(n).EndDepth - Samples(n).StartDepth > 0 AndAlso (Samples(n).EndDepth - Samples(n).StartDepth) * GSt.ScaleY > OverlayStringSpacing - 5 Then
                AddToPointSize = 4
            End If
            ' The font is created here and disposed on both the normal exit and the error exit.
            ' The variable is Nothing at ErrHand if the error occurred earlier.
            Dim MyFontRes As Font = New Font(MyFontSmall.FontFamily.ToString, 6 + AddToPointSize)
            For i = 0 To n
                ' LastSBTnForDescriptor starts at 0, so the first positive SBTn qualifies. It
                ' changes only when a label is drawn, so a change skipped for spacing can still be
                ' labelled on a later sample.
                If Samples(i).SBTn > 0 And Not Samples(i).SBTn = LastSBTnForDescriptor Then
                    OverlayY = Yo + (GSt.Ymax - (Ymax - Samples(i).StartDepth)) * SCLy
                    ' Keeps labels at least 20 pixels apart vertically so that the text does not
                    ' overlap.
                    If OverlayY - OverlayY0 > OverlayStringSpacing Then
                        ' Places the label 5 pixels right of the sample's own point. For example,
                        ' with MyWidth 100 (ScaleX 10) and SBTn 3, x is OverlayX+35.
                        x = OverlayX + GSt.ScaleX * Samples(i).SBTn + 5
                        g.DrawString(Samples(i).SBTnDescription, MyFontRes, Brushes.Black, x, OverlayY)
                        OverlayY0 = OverlayY
                        LastSBTnForDescriptor = Samples(i).SBTn
                    End If
                End If
            Next
            MyFontRes.Dispose()
            Exit Sub
ErrHand:
            ' Releases the label font if it had been created before the error.
            If MyFontRes IsNot Nothing Then MyFontRes.Dispose()
        End Sub
        ''' <summary>
        ''' Same qt panel as Draw_qtgraph, but placed at the caller's xPixel with the caller's
        ''' MyWidth, and with units read from Project3D.GeneralInfo.
        ''' </summary>
        Sub Draw_qtgraphBase(ByRef g As Graphics, ByRef SCLy As Double,
        ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font,
        ByRef MyWidth As Integer, ByRef MyGS As GraphSetting, ByRef AddYtittle As Integer, ByRef xPixel As Integer)
            On Error GoTo ErrHand
            Dim GSt As GraphSetting
            Dim MaxX As Double = Maxqt
            GSt.Xmin = 0.0
            GSt.MajorGridX = 100
            GSt.MinorGridX = 50
            If Project3D.GeneralInfo.UnitSystem > 1 Then
                GSt.MajorGridX = 20000
                GSt.MinorGridX = 10000
            End If
            GSt.Xmax = Math.Round(MaxX / GSt.MajorGridX, 0) * GSt.MajorGridX + GSt.MajorGridX
            GSt.XaxisPen = New Pen(Color.Black)
            GSt.XaxisPen.Width = 1
            GSt.UseAutoScale = False
            GSt.MajorGridPenX = New Pen(Color.DarkGray)
            GSt.MajorGridPenX.Width = 1
            GSt.MajorGridPenY = New Pen(Color.LightGray)
            GSt.MajorGridPenY.Width = 1
            GSt.MinorGridPenX = New Pen(Color.LightGray)
            GSt.MinorGridPenX.Width = 1
            GSt.MinorGridPenY = New Pen(Color.DarkGray)
            GSt.MinorGridPenY.Width = 1
            GSt.LegendLocate = 3
            GSt.ShowLegend = True
            GSt.TickSizeX = 8
            GSt.TickSizeY = ExplorationTypeCPT_SeismicCone15cm
            GSt.UseMajorGridX = True
            GSt.UseMajorGridY = True
            GSt.UseMajorTickX = True
            GSt.UseMajorTickY = True
            GSt.UseMinorGridX = False
            GSt.UseMinorGridY = False
            GSt.UseMinorTickX = True
            GSt.UseMinorTickY = False
            GSt.ReverseY = True
            GSt.Xtitle = "CPT qt" + " (" + Project3D.GeneralInfo.UnitS + ")"
            GSt.ScaleY = SCLy
            GSt.UseAutoScale = False
            GSt.ReverseX = False
            GSt.Ymax = MyGS.Ymax
            GSt.Ymin = MyGS.Ymin
            GSt.CustomLocateZeroX = True
            Dim x As Integer = xPixel
            ' The top row is measured from GSt.Ymax (the caller's MyGS.Ymax), not from a project
            ' Top.
            Dim y As Integer = Yo + (GSt.Ymax - Ymax) * SCLy
            GSt.CustomLocation.X = x
            GSt.CustomLocation.Y = y
            ' MyWidth is used as given, with no floor or recomputation, so the caller controls the
            ' panel width directly.
            GSt.ScaleX = MyWidth / (GSt.Xmax - GSt.Xmin)
            GSt.CustomLocation = New Point(x, y)
            DrawXAxis(g, x, y - 40 - AddYtittle, GSt, MyFontTitle, MyFont)
            Dim n As Integer = Samples.GetUpperBound(0)
            Dim SVn(n) As Double
            Dim DLn(n) As Double
            Dim FirstPoint As Integer
            For FirstPoint = 0 To Samples.GetUpperBound(0)
                If Samples(FirstPoint).SBTn > 0 Then
                    Exit For
                End If
            Next
            ' Fills the arrays as in Draw_qtgraph: every sample gets a depth, and values before
            ' FirstPoint stay 0.
            For i = 0 To n
                DLn(i) = Ymax - Samples(i).EndDepth
                If i >= FirstPoint Then SVn(i) = Samples(i).MyData.qt
            Next
            Draw_NewSingleArrayGraph(g, SVn, DLn, 1.0, GSt,
                    DrawResultsSettings(45), GSt.ScaleX, x, Xo, Yo, True, "", 0, DrawResultsSettings(45).MyFillBrush, False, GSt, 2, MyFont)
            x = GSt.CustomLocation.X
            Exit Sub
ErrHand:
        End Sub
        ''' <summary>
        ''' Same fs panel as Draw_fsgraph, placed at xPixel with the caller's MyWidth, and with
        ''' units and grid steps taken from Project3D.GeneralInfo.
        ''' </summary>
        Sub Draw_fsgraphBase(ByRef g As Graphics, ByRef SCLy As Double,
         ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font,
         ByRef MyWidth As Integer, ByRef MyGS As GraphSetting, ByRef AddYtittle As Integer, ByRef xPixel As Integer)
            On Error GoTo ErrHand
            Dim GSt As GraphSetting
            Dim MaxX As Double = Maxfs
            GSt.Xmin = 0.0
            GSt.MajorGridX = 10
            GSt.MinorGridX = 5
            If Project3D.GeneralInfo.UnitSystem > 1 Then
                GSt.MajorGridX = 100
                GSt.MinorGridX = 20
            End If
            GSt.Xmax = Math.Round(MaxX / GSt.MajorGridX, 0) * GSt.MajorGridX + GSt.MajorGridX
            GSt.XaxisPen = New Pen(Color.Black)
            GSt.XaxisPen.Width = 1
            GSt.UseAutoScale = False
            GSt.MajorGridPenX = New Pen(Color.DarkGray)
            GSt.MajorGridPenX.Width = 1
            GSt.MajorGridPenY = New Pen(Color.LightGray)
            GSt.MajorGridPenY.Width = 1
            GSt.MinorGridPenX = New Pen(Color.LightGray)
            GSt.MinorGridPenX.Width = 1
            GSt.MinorGridPenY = New Pen(Color.DarkGray)
            GSt.MinorGridPenY.Width = 1
            GSt.LegendLocate = 3
            GSt.ShowLegend = True
            GSt.TickSizeX = 8
            GSt.TickSizeY = ExplorationTypeCPT_SeismicCone15cm
            GSt.UseMajorGridX = True
            GSt.UseMajorGridY = True
            GSt.UseMajorTickX = True
            GSt.UseMajorTickY = True
            GSt.UseMinorGridX = False
            GSt.UseMinorGridY = False
            GSt.UseMinorTickX = True
            GSt.UseMinorTickY = False
            GSt.ReverseY = True
            GSt.Xtitle = "CPT fs" + " (" + Project3D.GeneralInfo.UnitS + ")"
            GSt.ScaleY = SCLy
            GSt.UseAutoScale = False
            GSt.ReverseX = False
            GSt.Ymax = MyGS.Ymax
            GSt.Ymin = MyGS.Ymin
            GSt.CustomLocateZeroX = True
            Dim x As Integer = xPixel
            Dim y As Integer = Yo + (GSt.Ymax - Ymax) * SCLy
            GSt.CustomLocation.X = x
            GSt.CustomLocation.Y = y
            GSt.ScaleX = MyWidth / (GSt.Xmax - GSt.Xmin)
            GSt.CustomLocation = New Point(x, y)
            DrawXAxis(g, x, y - 40 - AddYtittle, GSt, MyFontTitle, MyFont)
            Dim n As Integer = Samples.GetUpperBound(0)
            Dim SVn(n) As Double
            Dim DLn(n) As Double
            Dim FirstPoint As Integer
            For FirstPoint = 0 To Samples.GetUpperBound(0)
                If Samples(FirstPoint).SBTn > 0 Then
                    Exit For
                End If
            Next
            ' Starts at FirstPoint, so entries before it stay at depth 0 and value 0, as in
            ' Draw_fsgraph.
            For i = FirstPoint To n
                DLn(i) = Ymax - Samples(i).EndDepth
                SVn(i) = Samples(i).MyData.fs
            Next
            ' Xmin is 0 here, so x stays at xPixel, which is already the pixel of fs=0.
            x = x + GSt.ScaleX * (0.0 - GSt.Xmin)
            Draw_NewSingleArrayGraph(g, SVn, DLn, 1.0, GSt,
                    DrawResultsSettings(46), GSt.ScaleX, x, Xo, Yo, True, "", 0, DrawResultsSettings(46).MyFillBrush, False, GSt, 2, MyFont)
            x = GSt.CustomLocation.X
            Exit Sub
ErrHand:
        End Sub

    End Class
End Module
