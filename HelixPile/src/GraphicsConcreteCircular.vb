''' <summary>
''' Draws the cross-section of a circular concrete pile, scaled so its diameter fills 70% of the
''' smaller side of the drawing area. inputDrawdata must run first, because draw reads every field
''' it sets, including the prestress parameters in PRS, which have no default. draw paints its
''' layers in a fixed order so later shapes sit on top: the concrete disc, then any steel beams,
''' then the longitudinal bars, then the tendons. Bars are drawn when PrestressType is 0 or 2, and
''' tendons when it is 1 or 2, so type 2 draws both. Bars come either from user layers placed along
''' line segments or from an even ring. Tendons follow one of four layouts: circle, square,
''' rectangle or user segments. Dimension lines and, for the default layout, a centroid mark are
''' added last.
''' </summary>
Public Class GraphicsConcreteCircular
    Inherits Graphics2D

    Dim diameter As Single
    Dim hc As Single

    Dim numberofbundles As Integer

    Dim Dlong As Single
    Dim Nlong As Integer
    Dim Nlayers As Single

    Dim pen As New Pen(Brushes.Black, 1)
    Dim pen2 As New Pen(Brushes.DimGray, 1)
    Dim positionedBeams As List(Of PositionedSteelBeam)

    Dim userreinforcement As List(Of ReinforcementLayer)
    Dim PRS As PrestressParameters

    Dim hasSTeelBeams As Boolean
    Dim hasUserRebars As Boolean


    Sub inputDrawdata(diameter, hc, numberofbundles, nlong, dlong, Nlayers, ByRef PositionedSteelBeams, ByRef hasSteelBeams, ByRef hasUserReinforcement, ByRef ReinforcementLayers, ByRef PRS)
        Me.diameter = diameter
        Me.hc = hc
        Me.numberofbundles = numberofbundles
        Me.Nlong = nlong
        Me.Dlong = dlong
        Me.Nlayers = Nlayers
        Me.PRS = PRS
        Me.hasSTeelBeams = hasSteelBeams
        hasUserRebars = hasUserReinforcement
        If hasSteelBeams Then positionedBeams = PositionedSteelBeams
        If hasUserReinforcement Then userreinforcement = ReinforcementLayers

    End Sub
    Overrides Sub draw()
        Dim Scale As Single

        ' Pixels per model unit, so the section's diameter spans 70% of the smaller drawing side.
        ' For example, width 400, height 300 and diameter 0.6 give 0.7·300/0.6 = 350. A zero
        ' diameter makes this a floating division by zero, which is why the disc below is guarded.
        Scale = 0.7 * Math.Min(width, height) / diameter
        'draw reinforced Concrete
        If diameter > 0 Then
            drawFillCircle(pen, Brushes.LightGray, diameter, Scale, 0, 0)
        End If

        'draw steel beams
        If hasSTeelBeams Then
            Dim n As Integer
            n = positionedBeams.Count
            ' The loop counts from 1, so each index is shifted down by one to address the
            ' zero-based list.
            For i = 1 To n
                drawSteelBeam(positionedBeams(i - 1), Brushes.Gray, pen, Scale, Scale)
            Next

        End If

        If PRS.PrestressType = 2 Or PRS.PrestressType = 0 Then
            'draw longitudinal bars
            If hasUserRebars Then
                'user defines a rebar layout
                Dim x, y As Single
                For i = 1 To userreinforcement.Count
                    For t = 1 To userreinforcement(i - 1).nBars
                        ' Each layer spreads nBars evenly from (X1,Y1) towards (X2,Y2) at
                        ' fractions (t−1)/nBars, so the last bar stops one step short of the end
                        ' point. For example, nBars 4 with X1 0 and X2 4 gives x = 0, 1, 2, 3.
                        x = userreinforcement(i - 1).X1 + (t - 1) / userreinforcement(i - 1).nBars * (userreinforcement(i - 1).X2 - userreinforcement(i - 1).X1)
                        y = userreinforcement(i - 1).Y1 + (t - 1) / userreinforcement(i - 1).nBars * (userreinforcement(i - 1).Y2 - userreinforcement(i - 1).Y1)
                        drawFillCircle(pen, Brushes.Black, userreinforcement(i - 1).R.D, Scale, x, y)
                    Next
                Next
            Else
                'longitudinal bars are drawn each one Nlayer. Bars are distributed on the reinforcement circumference of diameter : D-2*hc+Dlong
                If diameter > 0 Then
                    ' This reference circle has diameter D−2hc+Dlong, so it touches the outer edge
                    ' of bars whose centres lie at radius (D−2hc)/2. It is skipped when hc is 0.
                    If Not hc = 0 Then drawCircle(pen2, diameter - 2 * hc + Dlong, Scale, 0, 0)
                    Dim x, y, theta As Single
                    For Ilongitudinal = 1 To Nlong
                        ' Bars are spaced at equal angles, starting on the positive y axis,
                        ' because x uses sin and y uses cos. Eight bars give steps of 45°.
                        theta = Math.PI * 2 * (Ilongitudinal - 1) / Nlong
                        x = (diameter - 2 * hc) / 2 * Math.Sin(theta)
                        y = (diameter - 2 * hc) / 2 * Math.Cos(theta)
                        drawFillCircle(pen, Brushes.Black, Dlong, Scale, x, y)
                    Next
                End If
            End If
        End If
        'draw tendons
        If PRS.PrestressType = 2 Or PRS.PrestressType = 1 Then
            'prestressed reinforcement has diameter Dap
            Dim Dtensioned As Double = Project3D.PrestressedReinforcements(PRS.PrestressBarIndex).R.D
            Select Case PRS.PrestressBarLayout
                Case 0 'circular layout
                    drawCircle(pen2, PRS.PrestressBar_D, Scale, 0, 0)
                    'draws bars on the perimeter
                    For is_ = 1 To PRS.PrestressSet_NbarsX
                        Dim theta As Single = 2 * Math.PI * (is_ - 1) / PRS.PrestressSet_NbarsX
                        Dim x, y As Single
                        ' Strand centres sit on radius (PrestressBar_D − Dtensioned/2)/2, slightly
                        ' inside the drawn circle. For example, 0.4 and 0.02 give (0.4 − 0.01)/2 =
                        ' 0.195.
                        x = (PRS.PrestressBar_D - Dtensioned / 2) / 2 * Math.Sin(theta)
                        y = (PRS.PrestressBar_D - Dtensioned / 2) / 2 * Math.Cos(theta)
                        drawFillCircle(pen, Brushes.Magenta, Dtensioned, Scale, x, y)
                    Next
                Case 1 'layout by square
                    drawRectangular(pen, Brushes.LightGray, PRS.PrestressBar_D, PRS.PrestressBar_D, Scale, Scale, 0, 0)
                    'draws bars on the perimeter
                    For is_ = 0 To PRS.PrestressSet_NbarsX - 1
                        Dim x, y As Single
                        ' The top and bottom rows span the side a = PrestressBar_D − Dtensioned/2
                        ' at steps of a/(NbarsX−1), so NbarsX must be at least 2 to get finite
                        ' positions. With NbarsX 3 and a = 0.39, x is −0.195, 0 and 0.195. The
                        ' second loop repeats the corner positions.
                        x = -(PRS.PrestressBar_D - Dtensioned / 2) / 2 + (PRS.PrestressBar_D - Dtensioned / 2) * is_ / (PRS.PrestressSet_NbarsX - 1)
                        y = -(PRS.PrestressBar_D - Dtensioned / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, Dtensioned, Scale, x, y)
                        y = (PRS.PrestressBar_D - Dtensioned / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, Dtensioned, Scale, x, y)
                    Next
                    For is_ = 0 To PRS.PrestressSet_NbarsX - 1
                        Dim x, y As Single
                        y = -(PRS.PrestressBar_D - Dtensioned / 2) / 2 + (PRS.PrestressBar_D - Dtensioned / 2) * is_ / (PRS.PrestressSet_NbarsX - 1)
                        x = -(PRS.PrestressBar_D - Dtensioned / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, Dtensioned, Scale, x, y)
                        x = (PRS.PrestressBar_D - Dtensioned / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, Dtensioned, Scale, x, y)
                    Next
                Case 2 'rectangle
                    drawRectangular(pen, Brushes.LightGray, PRS.PrestressBar_D, PRS.PrestressBar_B, Scale, Scale, 0, 0)
                    'draws bars on the perimeter
                    For is_ = 0 To PRS.PrestressSet_NbarsX - 1
                        Dim x, y As Single
                        x = -(PRS.PrestressBar_D - Dtensioned / 2) / 2 + (PRS.PrestressBar_D - Dtensioned / 2) * is_ / (PRS.PrestressSet_NbarsX - 1)
                        y = -(PRS.PrestressBar_B - Dtensioned / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, Dtensioned, Scale, x, y)
                        y = (PRS.PrestressBar_B - Dtensioned / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, Dtensioned, Scale, x, y)
                    Next
                    ' The side columns place only NbarsY interior strands, spaced b/(NbarsY+1),
                    ' because the corners are already drawn by the top and bottom rows. With
                    ' NbarsY 2 and b = 0.3, y is −0.05 and 0.05.
                    For is_ = 1 To PRS.PrestressSet_NbarsY
                        Dim x, y As Single
                        y = -(PRS.PrestressBar_B - Dtensioned / 2) / 2 + (PRS.PrestressBar_B - Dtensioned / 2) * is_ / (PRS.PrestressSet_NbarsY + 1)
                        x = -(PRS.PrestressBar_D - Dtensioned / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, Dtensioned, Scale, x, y)
                        x = (PRS.PrestressBar_D - Dtensioned / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, Dtensioned, Scale, x, y)
                    Next
                Case 3 'draw tendons from points
                    'user defines a rebar layout
                    Dim x, y As Single
                    ' User strand segments use the same (t−1)/nBars spacing as the user rebar
                    ' layers above.
                    For i = 1 To PRS.PrestressStrands.Count
                        For t = 1 To PRS.PrestressStrands(i - 1).nBars
                            x = PRS.PrestressStrands(i - 1).X1 + (t - 1) / PRS.PrestressStrands(i - 1).nBars * (PRS.PrestressStrands(i - 1).X2 - PRS.PrestressStrands(i - 1).X1)
                            y = PRS.PrestressStrands(i - 1).Y1 + (t - 1) / PRS.PrestressStrands(i - 1).nBars * (PRS.PrestressStrands(i - 1).Y2 - PRS.PrestressStrands(i - 1).Y1)
                            drawFillCircle(pen, Brushes.Magenta, PRS.PrestressStrands(i - 1).R.D, Scale, x, y)
                        Next
                    Next
            End Select
        End If

        Dim li As Single
        ' The free vertical space above the section, in model units: half the drawing height
        ' divided by the scale, minus the radius. The dimension rows sit at 75% and 25% of this
        ' gap.
        li = (height / 2) / Scale - diameter / 2

        ' The outer row gives the full diameter. The inner row, on the next three lines, gives the
        ' two edge distances hc and the core width D−2hc, all labelled with the unit of the first
        ' design section.
        drawHorizontalDimensions(pen, -diameter / 2, diameter / 2, diameter / 2 + (li) * 0.75, diameter / 2 + (li) * 0.75, Math.Round(diameter, 2) & DesignSections(0).MyInfo.UnitD, Scale, Scale)
        drawHorizontalDimensions(pen, diameter / 2 - hc, diameter / 2, diameter / 2 + (li) * 0.25, diameter / 2 + (li) * 0.25, Math.Round(hc, 2) & DesignSections(0).MyInfo.UnitD, Scale, Scale)
        drawHorizontalDimensions(pen, -diameter / 2 + hc, -diameter / 2, diameter / 2 + (li) * 0.25, diameter / 2 + (li) * 0.25, Math.Round(hc, 2) & DesignSections(0).MyInfo.UnitD, Scale, Scale)
        drawHorizontalDimensions(pen, -diameter / 2 + hc, diameter / 2 - hc, diameter / 2 + (li) * 0.25, diameter / 2 + (li) * 0.25, Math.Round(diameter - 2 * hc, 2) & DesignSections(0).MyInfo.UnitD, Scale, Scale)

        ' The centroid mark at the origin is drawn only for the symmetric default ring, not for
        ' user-placed bars.
        If Not hasUserRebars Then drawCg(0, 0)

    End Sub


End Class
