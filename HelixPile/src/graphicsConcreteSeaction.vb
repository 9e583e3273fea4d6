' Draws an octagonal concrete pile as a scaled cross-section and as a side elevation, using the
' drawing helpers inherited from Graphics2D. For the cross-section, inputDrawdata stores the
' geometry, the reinforcement choices and the prestress parameters. draw then paints, in order,
' the octagon, the reinforcement ring, the longitudinal bars, the prestress bars, any steel beams,
' the dimension lines and the centroid mark. The elevation class draws one pile segment and, only
' when the cut height falls inside that segment, the A-A' cut marker and its length dimensions. In
' both classes inputDrawdata must run before draw, because draw reads only the stored fields.
Imports System
Imports System.Math
Imports System.Drawing
Imports System.Collections.Generic


Public Class GraphicsConcreteOCta
Inherits Graphics2D
Dim D As Single
Dim hc As Single
Dim S As Single
Dim numberofbundles As Integer
Dim Dlong As Single
Dim Nlong As Integer
Dim Nlayers As Single
Dim pen As New Pen(Brushes.Black, 1)
Dim pen2 As New Pen(Brushes.DimGray, 1)
Private positionedBeams As List(Of PositionedSteelBeam)
Private userreinforcement As List(Of ReinforcementLayer)
Private hasSTeelBeams As Boolean
Private hasUserRebars As Boolean
Private PRS As PrestressParameters
''' <summary>
''' The beam list and the layer list are stored only when their flags are true, and draw reads each
''' list only under that same flag.
''' </summary>
Public Sub inputDrawdata(ByVal diameter, ByVal S, ByVal hc, ByVal numberofbundles, ByVal nlong, ByVal dlong, ByVal Nlayers, ByRef PositionedSteelBeams, ByRef hasSteelBeams, ByRef hasUserReinforcement, ByRef ReinforcementLayers, ByRef PRS)
D = diameter
Me.S = S
Me.hc = hc
Me.numberofbundles = numberofbundles
Me.Nlong = nlong
Me.Dlong = dlong
Me.Nlayers = Nlayers
Me.hasSTeelBeams = hasSteelBeams
Me.hasUserRebars = hasUserReinforcement
If hasSteelBeams Then positionedBeams = PositionedSteelBeams
If hasUserReinforcement Then userreinforcement = ReinforcementLayers
Me.PRS = PRS
End Sub
Public Overrides Sub draw()
Dim scale As Single
Dim addheigth As Single
' Sizes the octagon to 70% of the smaller canvas side, for example width 400, height 300 and D =
' 1.5 give scale = 0.7 * 300 / 1.5 = 140 pixels per unit.
scale = 0.7 * Math.Min(width, height) / D
If D > 0 Then
drawFillOctagon(pen, Brushes.LightGray, D, S, scale, 0, 0)
If hc <> 0 Then
' Circle diameter D - 2hc + Dlong reaches the outer edge of the bar ring, for example D = 1, hc =
' 0.1 and Dlong = 0.02 give 0.82.
drawCircle(pen2, D - 2 * hc + Dlong, scale, 0, 0)
End If
' PrestressType 0 draws ordinary bars only, 1 draws prestress bars only, and 2 draws both, because
' this block and the prestress block each test their own pair of values.
If PRS.PrestressType = 2 Or PRS.PrestressType = 0 Then
If hasUserRebars Then
For i As Integer = 1 To userreinforcement.Count
    For j = 1 To userreinforcement(i - 1).nBars
        ' Bar j sits at fraction (j-1)/nBars along the layer, so the last bar stops one step short
        ' of X2, for example nBars = 4, X1 = 0 and X2 = 8 give x = 0, 2, 4, 6.
        Dim x As Single = userreinforcement(i - 1).X1 + (j - 1) / userreinforcement(i - 1).nBars * (userreinforcement(i - 1).X2 - userreinforcement(i - 1).X1)
        Dim y As Single = userreinforcement(i - 1).Y1 + (j - 1) / userreinforcement(i - 1).nBars * (userreinforcement(i - 1).Y2 - userreinforcement(i - 1).Y1)
        drawFillCircle(pen, Brushes.Black, userreinforcement(i - 1).R.D, scale, x, y)
    Next
Next
Else

    ' Without user layers, Nlong bars are spaced evenly on a circle of diameter D - 2hc, starting
    ' at angle zero, which is the point (0, radius), for example Nlong = 4 gives 0, 90, 180 and
    ' 270 degrees.
    For i As Integer = 1 To Nlong
        Dim alfa As Single = 2 * PI * (i - 1) / Nlong
        Dim xi As Single = (D - 2 * hc) / 2 * Sin(alfa)
        Dim yi As Single = (D - 2 * hc) / 2 * Cos(alfa)
        drawFillCircle(pen, Brushes.Black, Dlong, scale, xi, yi)
    Next
End If
End If
End If
'Draw Prestress Bars
If PRS.PrestressType = 2 Or PRS.PrestressType = 1 Then
    ' Bar diameter comes from the project's prestressed reinforcement list at the chosen index,
    ' and every layout below uses it.
    Dim DP As Double = Project3D.PrestressedReinforcements(PRS.PrestressBarIndex).R.D
    Select Case PRS.PrestressBarLayout
        Case 0
           ' Circular layout: bar centres lie on a circle of diameter PrestressBar_D - DP/2, and
           ' because sin and cos are passed swapped, the first bar lands at (0, radius).
           drawCircle(pen2, PRS.PrestressBar_D, scale, 0, 0)
            For i As Integer = 1 To PRS.PrestressSet_NbarsX
                Dim aplha As Single = 2 * PI * (i - 1) / PRS.PrestressSet_NbarsX
                Dim y As Single = (PRS.PrestressBar_D - DP / 2) / 2 * Sin(aplha)
                Dim x As Single = (PRS.PrestressBar_D - DP / 2) / 2 * Cos(aplha)
                drawFillCircle(pen, Brushes.Magenta, DP, scale, y, x)
            Next
        Case 1
            drawRectangular(pen, Brushes.LightGray, PRS.PrestressBar_D, PRS.PrestressBar_D, scale, scale, 0, 0)
            For i As Integer = 0 To PRS.PrestressSet_NbarsX - 1
                ' Bars run from -a/2 to +a/2 in NbarsX steps with a = PrestressBar_D - DP/2, so
                ' both corners are included, for example NbarsX = 3 and a = 0.4 give -0.2, 0 and
                ' 0.2.
                Dim x As Single = -(PRS.PrestressBar_D - DP / 2) / 2 + (PRS.PrestressBar_D - DP / 2) * i / (PRS.PrestressSet_NbarsX - 1)
                Dim y As Single = -(PRS.PrestressBar_D - DP / 2) / 2
                drawFillCircle(pen, Brushes.Magenta, DP, scale, x, y)
                y = +(PRS.PrestressBar_D - DP / 2) / 2
                drawFillCircle(pen, Brushes.Magenta, DP, scale, x, y)
            Next
            For i As Integer = 0 To PRS.PrestressSet_NbarsX - 1
                Dim y As Single = -(PRS.PrestressBar_D - DP / 2) / 2 + (PRS.PrestressBar_D - DP / 2) * i / (PRS.PrestressSet_NbarsX - 1)
                Dim x As Single = -(PRS.PrestressBar_D - DP / 2) / 2
                drawFillCircle(pen, Brushes.Magenta, DP, scale, x, y)
                x = +(PRS.PrestressBar_D - DP / 2) / 2
                drawFillCircle(pen, Brushes.Magenta, DP, scale, x, y)
            Next
        Case 2
            ' Rectangular layout with depth PrestressBar_D and width PrestressBar_B; the top and
            ' bottom rows include the corners, as in the square case.
            drawRectangular(pen, Brushes.LightGray, PRS.PrestressBar_D, PRS.PrestressBar_B, scale, scale, 0, 0)
            For i As Integer = 0 To PRS.PrestressSet_NbarsX - 1
                Dim x As Single = -(PRS.PrestressBar_D - DP / 2) / 2 + (PRS.PrestressBar_D - DP / 2) * i / (PRS.PrestressSet_NbarsX - 1)
                Dim y As Single = -(PRS.PrestressBar_B - DP / 2) / 2
                drawFillCircle(pen, Brushes.Magenta, DP, scale, x, y)
                y = +(PRS.PrestressBar_B - DP / 2) / 2
                drawFillCircle(pen, Brushes.Magenta, DP, scale, x, y)
            Next
            For i As Integer = 1 To PRS.PrestressSet_NbarsY
                ' Dividing by NbarsY + 1 places only interior side bars and skips the corners
                ' already drawn, for example NbarsY = 2 and b = 0.3 give -0.05 and 0.05.
                Dim y As Single = -(PRS.PrestressBar_B - DP / 2) / 2 + (PRS.PrestressBar_B - DP / 2) * i / (PRS.PrestressSet_NbarsY + 1)
                Dim x As Single = -(PRS.PrestressBar_D - DP / 2) / 2
                drawFillCircle(pen, Brushes.Magenta, DP, scale, x, y)
                x = +(PRS.PrestressBar_D - DP / 2) / 2
                drawFillCircle(pen, Brushes.Magenta, DP, scale, x, y)
            Next
        Case 3
            ' User-defined strand layers use the same (j-1)/nBars interpolation as the ordinary
            ' bar layers above.
            For i As Integer = 1 To PRS.PrestressStrands.Count
                For j As Integer = 1 To PRS.PrestressStrands(i - 1).nBars
                    Dim x As Single = PRS.PrestressStrands(i - 1).X1 + (j - 1) / PRS.PrestressStrands(i - 1).nBars * (PRS.PrestressStrands(i - 1).X2 - PRS.PrestressStrands(i - 1).X1)
                    Dim y As Single = PRS.PrestressStrands(i - 1).Y1 + (j - 1) / PRS.PrestressStrands(i - 1).nBars * (PRS.PrestressStrands(i - 1).Y2 - PRS.PrestressStrands(i - 1).Y1)
                    drawFillCircle(pen, Brushes.Magenta, PRS.PrestressStrands(i - 1).R.D, scale, x, y)
                Next
            Next
    End Select
End If
'draw reinforCemenet
If hasSTeelBeams Then
    For i As Integer = 1 To positionedBeams.Count
        drawSteelBeam(positionedBeams(i - 1), Brushes.Gray, pen, scale, scale)
    Next
End If

' Free space, in model units, between the top of the section and the canvas edge; the dimension
' lines sit at 75% and 25% of it.
addheigth = height / 2 / scale - D / 2
' The overall width D is dimensioned on the upper line, and the two covers and the core width D -
' 2hc share the lower line.
drawHorizontalDimensions(pen, -D / 2, D / 2, D / 2 + addheigth * 0.75, D / 2 + addheigth * 0.75, Math.Round(D, 2) & DesignSections(0).MyInfo.UnitD, scale, scale)
Dim temp As Single
temp = D
drawHorizontalDimensions(pen, temp / 2 - hc, temp / 2, temp / 2 + addheigth * 0.25, temp / 2 + addheigth * 0.25, Math.Round(hc, 2) & DesignSections(0).MyInfo.UnitD, scale, scale)
drawHorizontalDimensions(pen, -temp / 2 + hc, -temp / 2, temp / 2 + addheigth * 0.25, temp / 2 + addheigth * 0.25, Math.Round(hc, 2) & DesignSections(0).MyInfo.UnitD, scale, scale)
drawHorizontalDimensions(pen, -temp / 2 + hc, temp / 2 - hc, temp / 2 + addheigth * 0.25, temp / 2 + addheigth * 0.25, Math.Round(temp - 2 * hc, 2) & DesignSections(0).MyInfo.UnitD, scale, scale)

' The centroid mark at the origin is drawn only when the bars come from the built-in symmetric
' ring.
If hasUserRebars = False Then drawCg(0, 0)
End Sub
End Class
''' <summary>
''' Side view of one concrete pile segment with the section cut A-A'.
''' </summary>
Public Class GraphicsConcreteOctaSide
Inherits Graphics2D
Dim diameter As Single
Dim S As Single
Dim L As Single
Dim DL As Single
Dim pointOfAxis As Single
Dim pen As New Pen(Brushes.Black, 1)
Dim dashPen As New Pen(System.Drawing.Color.Black, 1)
Dim li As Single
Dim scaleY As Single
Dim scaleX As Single
Dim tfex As Single
Dim hasexternalcasing As Boolean

Public Sub inputDrawdata(ByVal diameter, ByVal S, ByVal PileLength, ByVal DL, ByVal pointofaxis, ByVal Li, ByVal scaleX, ByVal ScaleY)
L = PileLength
Me.DL = DL
Me.pointOfAxis = pointofaxis
Me.diameter = diameter
Me.S = S
Dim pattern As Single() = {5.0F, 5.0F}
dashPen.DashPattern = pattern
Me.li = Li
Me.scaleY = ScaleY
Me.scaleX = scaleX
Me.hasexternalcasing = hasexternalcasing
Me.tfex = tfex
End Sub

Public Overrides Sub draw()
' The segment starts li below the pile top at L/2 and extends DL downward, for example L = 10, li
' = 2 and DL = 3 give centre 1.5, spanning y = 3 to 0.
drawFillRectangular(pen, Brushes.LightGray, diameter, DL, scaleX, scaleY, 0, L / 2 - li - DL / 2)
' L - pointOfAxis*L is the distance of the cut from the pile top, and the marker is drawn only
' when that distance lies within [li, li + DL], for example pointOfAxis = 0.7 and L = 10 give 3,
' which lies inside [2, 5].
If L - pointOfAxis * L >= li And L - pointOfAxis * L <= li + DL Then
    ' Horizontal margin per side in model units: the canvas width 2*Midwidth, less the drawn
    ' diameter in pixels, halved and divided by the scale.
    Dim addw As Single = (Midwidth * 2 - diameter * scaleX) / 2 / scaleX
    Dim addh As Single = (Midheight * 2 - L * scaleY) / 2 / scaleY
    ' Dashed cut line at y = L/2 - (1 - pointOfAxis)*L, extended half the margin past each side,
    ' with ticks of length addh/2 and the labels A and A'.
    drawline(dashPen, -(diameter / 2 + addw / 2), (diameter / 2 + addw / 2), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L, scaleX, scaleY)
    drawline(dashPen, -(diameter / 2 + addw / 2), -(diameter / 2 + addw / 2), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L + addh / 2, scaleX, scaleY)
    drawline(dashPen, +(diameter / 2 + addw / 2), +(diameter / 2 + addw / 2), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L + addh / 2, scaleX, scaleY)
    drawtext("A", -(diameter / 2 + addw / 2) - 4 / scaleX, L / 2 - (1 - pointOfAxis) * L + addh / 2 + 12 / scaleY, scaleX, scaleY)
    drawtext("A'", (diameter / 2 + addw / 2) - 4 / scaleX, L / 2 - (1 - pointOfAxis) * L + addh / 2 + 12 / scaleY, scaleX, scaleY)
    'draw length
    drawline(pen, -(diameter / 2 + 2 * addw / 3), -(diameter / 2 + 2 * addw / 3), L / 2, L / 2 - (1 - pointOfAxis) * L / 2 + 8 / scaleY, scaleX, scaleY)
    ' The top-to-cut dimension is split into two lines that leave an 8-pixel gap on each side of
    ' its midpoint for the text drawn below; 12-pixel ticks close each end.
    drawline(pen, -(diameter / 2 + 2 * addw / 3), -(diameter / 2 + 2 * addw / 3), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L / 2 - 8 / scaleY, scaleX, scaleY)
    drawline(pen, -(diameter / 2 + 2 * addw / 3) - 6 / scaleX, (-(diameter / 2 + 2 * addw / 3) + 6 / scaleX), L / 2, L / 2, scaleX, scaleY)
    drawline(pen, -(diameter / 2 + 2 * addw / 3) - 6 / scaleX, (-(diameter / 2 + 2 * addw / 3) + 6 / scaleX), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L, scaleX, scaleY)
    drawtext(Math.Round((1 - pointOfAxis) * L, 2) & DesignSections(0).MyInfo.UnitL, -(diameter / 2 + 2 * addw / 3) - 6 / scaleX, L / 2 - (1 - pointOfAxis) * L / 2 + 6 / scaleY, scaleX, scaleY)


    ' The full-length dimension on the right runs from each pile end to 20% of the half-length,
    ' leaving the centre free for the label.
    drawline(pen, diameter / 2 + 2 * addw / 3, diameter / 2 + 2 * addw / 3, -L / 2, -0.2 * L / 2, scaleX, scaleY)
    drawline(pen, diameter / 2 + 2 * addw / 3, diameter / 2 + 2 * addw / 3, L / 2, 0.2 * L / 2, scaleX, scaleY)
    drawline(pen, diameter / 2 + 2 * addw / 3 - 6 / scaleX, diameter / 2 + 2 * addw / 3 + 6 / scaleX, -L / 2, -L / 2, scaleX, scaleY)
    drawline(pen, diameter / 2 + 2 * addw / 3 - 6 / scaleX, diameter / 2 + 2 * addw / 3 + 6 / scaleX, L / 2, L / 2, scaleX, scaleY)
    drawtext(Math.Round(L, 2) & DesignSections(0).MyInfo.UnitL, diameter / 2 + 2 * addw / 3 - 6 / scaleX, +12 / scaleY, scaleX, scaleY)
End If
' The casing rectangle is wider than the concrete by tfex on each side and covers the same
' segment.
If tfex > 0 And hasexternalcasing = True Then drawFillRectangular(pen, Brushes.Gray, diameter + 2 * tfex, DL, scaleX, scaleY, 0, L / 2 - li - DL / 2)

End Sub

End Class
