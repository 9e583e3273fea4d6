' Draws the cross-section of a hollow circular concrete pile: a concrete ring, mild reinforcement,
' prestressing bars in one of four layouts, embedded steel beams, and diameter and wall
' dimensions. inputDrawdata only copies its arguments into fields, so it must run before draw.
' PRS.PrestressType decides what is drawn: mild reinforcement when it is 0 or 2, and prestressing
' when it is 1 or 2. The concrete is painted first so that bars and beams drawn later appear on
' top of it.
Imports GeometryLibNet
Public Class GraphicsConcreteCircularHollow
    Inherits Graphics2D

    Dim diameter As Single
    Dim Di As Single

    Dim hc As Single

    Dim numberofbundles As Integer

    Dim Dlong As Single
    Dim Nlong As Integer
    Dim Nlayers As Single

    Dim pen As New Pen(Brushes.Black, 1.0)
    Dim pen2 As New Pen(Brushes.DimGray, 1.0)
    ''' <summary>
    ''' Assigned only when hasSteelBeams is true; otherwise it stays Nothing, and draw reads it only
    ''' under that same flag.
    ''' </summary>
    Dim positionedBeams As List(Of PositionedSteelBeam)
    ''' <summary>
    ''' Assigned only when hasUserReinforcement is true, matching the hasUserRebars check in draw.
    ''' </summary>
    Dim userreinforcement As List(Of ReinforcementLayer)
    Dim hasSTeelBeams As Boolean
    Dim hasUserRebars As Boolean
    Dim PRS As PrestressParameters

    'drawing input data
    Public Sub inputDrawdata(ByVal diameter,
                             ByVal di,
                             ByVal hc,
                             ByVal numberofbundles,
                             ByVal nlong,
                             ByVal dlong,
                             ByVal Nlayers,
                             ByRef PositionedSteelBeams,
                             ByRef hasSteelBeams,
                             ByRef hasUserReinforcement,
                             ByRef ReinforcementLayers,
                             ByRef PRS)


        Me.diameter = diameter
        Me.hc = hc
        Me.numberofbundles = numberofbundles
        Me.Nlong = nlong
        Me.Dlong = dlong
        Me.Nlayers = Nlayers
        Me.Di = di
        Me.hasSTeelBeams = hasSteelBeams
        Me.hasUserRebars = hasUserReinforcement

        If hasSteelBeams Then Me.positionedBeams = PositionedSteelBeams

        If hasUserReinforcement Then Me.userreinforcement = ReinforcementLayers

        Me.PRS = PRS

    End Sub
    Public Overrides Sub draw()

        Dim scale As Single
        ' Fits the outer diameter into 70% of the shorter canvas side. For example, a 500x400
        ' canvas with diameter 1.0 gives 280 pixels per unit. Every later element uses this scale.
        scale = 0.7 * Math.Min(width, height) / diameter

        ' With a non-positive diameter, the concrete and mild steel are skipped, but the
        ' prestressing, beams and dimensions still draw. The ring wall is (diameter - Di)/2; for
        ' example, 1.0 and 0.6 give 0.2.
        If diameter > 0 Then
            ' concrete
            drawfillPipe(pen, Brushes.LightGray, diameter, (diameter - Di) / 2, scale, 0, 0)

            If PRS.PrestressType = 2 Or PRS.PrestressType = 0 Then
                If hasUserRebars Then

                    ' Each layer places nBars bars from (X1,Y1) toward (X2,Y2) at fractions
                    ' (bar-1)/nBars. With nBars=4 these are 0, 0.25, 0.5 and 0.75, so no bar lands
                    ' exactly on (X2,Y2).
                    For ss As Integer = 1 To userreinforcement.Count

                        For bar As Integer = 1 To userreinforcement(ss - 1).nBars

                            Dim dx As Single = userreinforcement(ss - 1).X1 + (bar - 1) / userreinforcement(ss - 1).nBars * (userreinforcement(ss - 1).X2 - userreinforcement(ss - 1).X1)
                            Dim dy As Single = userreinforcement(ss - 1).Y1 + (bar - 1) / userreinforcement(ss - 1).nBars * (userreinforcement(ss - 1).Y2 - userreinforcement(ss - 1).Y1)

                            drawFillCircle(pen, Brushes.Black, userreinforcement(ss - 1).R.D, scale, dx, dy)

                        Next

                    Next


                Else

                    ' Bar centres lie on diameter - 2*hc. Adding Dlong makes the guide circle pass
                    ' along the bars' outer edges.
                    If hc <> 0 Then drawCircle(pen2, diameter - 2 * hc + Dlong, scale, 0, 0)

                    For bar As Integer = 1 To Nlong

                        Dim ang As Single
                        ' Bars are spaced evenly around the circle; for example, Nlong=6 gives 60
                        ' degree steps starting at angle 0.
                        ang = 2 * Math.PI * (bar - 1) / Nlong
                        Dim dy, dx As Single

                        ' Radius of the bar centres. For example, diameter 1.0 with hc 0.1 gives
                        ' 0.4.
                        dy = (diameter - 2 * hc) / 2 * Math.Sin(ang)
                        dx = (diameter - 2 * hc) / 2 * Math.Cos(ang)

                        drawFillCircle(pen, Brushes.Black, Dlong, scale, dy, dx)

                    Next

                End If

            End If

        End If

        If PRS.PrestressType = 2 Or PRS.PrestressType = 1 Then

            'draw prestress reinforcements as circles
            Dim diameter_r As Double

            ' The bar size comes from the shared Project3D table at PrestressBarIndex. Cases 0 to
            ' 2 use it, while case 3 uses each strand's own R.D.
            diameter_r = Project3D.PrestressedReinforcements(PRS.PrestressBarIndex).R.D


            Select Case PRS.PrestressBarLayout

                Case 0 'Circular


                    ' Bar centres sit at radius (PrestressBar_D - diameter_r/2)/2. For example,
                    ' PrestressBar_D 0.8 and diameter_r 0.04 give 0.39.
                    drawCircle(pen2, PRS.PrestressBar_D, scale, 0, 0)

                    For bar As Integer = 1 To PRS.PrestressSet_NbarsX

                        Dim ang As Single
                        ang = 2 * Math.PI * (bar - 1) / PRS.PrestressSet_NbarsX
                        Dim dy, dx As Single

                        dy = (PRS.PrestressBar_D - diameter_r / 2) / 2 * Math.Sin(ang)
                        dx = (PRS.PrestressBar_D - diameter_r / 2) / 2 * Math.Cos(ang)

                        drawFillCircle(pen, Brushes.Magenta, diameter_r, scale, dy, dx)

                    Next

                Case 1 'rectangular



                    drawRectangular(pen, Brushes.LightGray, PRS.PrestressBar_D, PRS.PrestressBar_D, scale, scale, 0, 0)
                    ' The first loop places NbarsX bars along the two edges at -dy and +dy, and
                    ' the second places them along the two side edges, so corner bars are drawn
                    ' twice. Dividing by NbarsX - 1 puts the first and last bars on the corners,
                    ' which needs NbarsX of at least 2. For example, NbarsX=3 gives offsets -s/2,
                    ' 0 and s/2 of the inset side s.
                    For bar As Integer = 0 To PRS.PrestressSet_NbarsX - 1

                        Dim dx, dy As Single

                        dx = -(PRS.PrestressBar_D - diameter_r / 2) / 2 + (PRS.PrestressBar_D - diameter_r / 2) * (bar) / (PRS.PrestressSet_NbarsX - 1)
                        dy = -(PRS.PrestressBar_D - diameter_r / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, diameter_r, scale, dx, dy)
                        dy = (PRS.PrestressBar_D - diameter_r / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, diameter_r, scale, dx, dy)

                    Next
                    For bar As Integer = 0 To PRS.PrestressSet_NbarsX - 1

                        Dim dx, dy As Single


                        dy = -(PRS.PrestressBar_D - diameter_r / 2) / 2 + (PRS.PrestressBar_D - diameter_r / 2) * (bar) / (PRS.PrestressSet_NbarsX - 1)
                        dx = -(PRS.PrestressBar_D - diameter_r / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, diameter_r, scale, dx, dy)
                        dx = (PRS.PrestressBar_D - diameter_r / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, diameter_r, scale, dx, dy)

                    Next

                Case 2 'rectangular with extra bars on the face

                    ' The rectangle is PrestressBar_D by PrestressBar_B, so the X faces and Y
                    ' faces use different insets.
                    drawRectangular(pen, Brushes.LightGray, PRS.PrestressBar_D, PRS.PrestressBar_B, scale, scale, 0, 0)
                    For bar As Integer = 0 To PRS.PrestressSet_NbarsX - 1

                        Dim dx, dy As Single

                        dx = -(PRS.PrestressBar_D - diameter_r / 2) / 2 + (PRS.PrestressBar_D - diameter_r / 2) * (bar) / (PRS.PrestressSet_NbarsX - 1)
                        dy = -(PRS.PrestressBar_B - diameter_r / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, diameter_r, scale, dx, dy)
                        dy = (PRS.PrestressBar_B - diameter_r / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, diameter_r, scale, dx, dy)

                    Next
                    ' Uses bar/(NbarsY+1) for bar 1..NbarsY, so only interior points are produced
                    ' and the corners from the loop above are not repeated. For example, NbarsY=2
                    ' gives 1/3 and 2/3.
                    For bar As Integer = 1 To PRS.PrestressSet_NbarsY

                        Dim dx, dy As Single


                        dy = -(PRS.PrestressBar_B - diameter_r / 2) / 2 + (PRS.PrestressBar_B - diameter_r / 2) * (bar) / (PRS.PrestressSet_NbarsY + 1)
                        dx = -(PRS.PrestressBar_D - diameter_r / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, diameter_r, scale, dx, dy)
                        dx = (PRS.PrestressBar_D - diameter_r / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, diameter_r, scale, dx, dy)

                    Next


                Case 3 ' defined individually

                    ' Individually defined strands use the same segment interpolation as the user
                    ' reinforcement layers.
                    For ss As Integer = 1 To PRS.PrestressStrands.Count

                        For bar As Integer = 1 To PRS.PrestressStrands(ss - 1).nBars

                            Dim dx As Single = PRS.PrestressStrands(ss - 1).X1 + (bar - 1) / PRS.PrestressStrands(ss - 1).nBars * (PRS.PrestressStrands(ss - 1).X2 - PRS.PrestressStrands(ss - 1).X1)
                            Dim dy As Single = PRS.PrestressStrands(ss - 1).Y1 + (bar - 1) / PRS.PrestressStrands(ss - 1).nBars * (PRS.PrestressStrands(ss - 1).Y2 - PRS.PrestressStrands(ss - 1).Y1)

                            drawFillCircle(pen, Brushes.Magenta, PRS.PrestressStrands(ss - 1).R.D, scale, dx, dy)

                        Next

                    Next

            End Select

        End If

        If hasSTeelBeams Then

            For ss As Integer = 1 To positionedBeams.Count


                drawSteelBeam(positionedBeams(ss - 1), Brushes.Gray, pen, scale, scale)


            Next

        End If

        'draw dimensions

        Dim vspacing As Single
        ' Free half-height above the section in drawing units. The overall diameter dimension sits
        ' at 75% of it, and the wall and inner span dimensions at 25%.
        vspacing = (height / 2) / scale - diameter / 2


        drawHorizontalDimensions(pen, -diameter / 2, diameter / 2, diameter / 2 + vspacing * 0.75, diameter / 2 + vspacing * 0.75, Math.Round(diameter, 2) & DesignSections(0).MyInfo.UnitD, scale, scale)

        ' This line and the next dimension each wall thickness hc, while the following one spans
        ' the inner width diameter - 2*hc, all on the same row.
        drawHorizontalDimensions(pen, diameter / 2 - hc, diameter / 2, diameter / 2 + vspacing * 0.25, diameter / 2 + vspacing * 0.25, Math.Round(hc, 2) & DesignSections(0).MyInfo.UnitD, scale, scale)

        drawHorizontalDimensions(pen, -diameter / 2 + hc, -diameter / 2, diameter / 2 + vspacing * 0.25, diameter / 2 + vspacing * 0.25, Math.Round(hc, 2) & DesignSections(0).MyInfo.UnitD, scale, scale)

        drawHorizontalDimensions(pen, -diameter / 2 + hc, diameter / 2 - hc, diameter / 2 + vspacing * 0.25, diameter / 2 + vspacing * 0.25, Math.Round(diameter - 2 * hc, 2) & DesignSections(0).MyInfo.UnitD, scale, scale)


        ' The centre mark is drawn only for the built-in bar ring, not for user-defined layers.
        If Not hasUserRebars Then
            drawCg(0, 0)
        End If


    End Sub

End Class
