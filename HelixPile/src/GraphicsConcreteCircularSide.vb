''' <summary>
''' Draws a side elevation of one pile segment using scales passed in by the caller rather than
''' computed here. In model coordinates the pile top is at y = L/2. The segment is a rectangle as
''' wide as the diameter, spanning from li to li+DL below the top. When the section point falls
''' inside that segment, draw adds a dashed A–A' cut line, a dimension from the top down to the cut,
''' and a dimension of the total length. inputDrawdata must run first, since it also sets up the
''' dash pattern.
''' </summary>
Public Class GraphicsConcreteCircularSide
    Inherits Graphics2D

    Dim diameter As Single
    Dim L As Single
    Dim DL As Single
    Dim pointOfAxis As Single
    Dim pen As New Pen(Brushes.Black, 1)
    Dim dashPen As New Drawing.Pen(Color.Black, 1)
    Dim li As Single
    Dim scaleY As Single
    Dim scaleX As Single

    Sub inputDrawdata(diameter, PileLength, DL, pointofaxis, Li, scaleX, ScaleY)
        Me.L = PileLength
        Me.DL = DL
        Me.pointOfAxis = pointofaxis
        Me.diameter = diameter
        Dim dash As Single() = {5, 5}
        ' Dashes of 5 on and 5 off, scaled by the pen width of 1.
        dashPen.DashPattern = dash
        Me.li = Li
        Me.scaleY = ScaleY
        Me.scaleX = scaleX
    End Sub
    Overrides Sub draw()
        ' Centring the rectangle at L/2 − li − DL/2 makes it span from L/2 − li down to L/2 − li −
        ' DL.
        drawFillRectangular(pen, Brushes.LightGray, diameter, DL, scaleX, scaleY, 0, L / 2 - li - DL / 2)

        'draw distance from top
        If (L - pointOfAxis * L) >= li And (L - pointOfAxis * L) <= (li + DL) Then
            ' The free space on each side, in model units: the drawing size (twice the mid value)
            ' minus the scaled pile size, halved and divided back by the scale.
            Dim deltax As Single = (Midwidth * 2 - diameter * scaleX) / 2 / scaleX
            Dim deltay As Single = (Midheight * 2 - Me.L * scaleY) / 2 / scaleY
            'draw "farfalla"
            drawline(dashPen, -(diameter / 2 + deltax / 2), diameter / 2 + deltax / 2, L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L, scaleX, ScaleY)
            drawline(dashPen, -(diameter / 2 + deltax / 2), -(diameter / 2 + deltax / 2), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L + deltay / 2, scaleX, ScaleY)
            drawline(dashPen, (diameter / 2 + deltax / 2), (diameter / 2 + deltax / 2), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L + deltay / 2, scaleX, ScaleY)

            'draw text "A" for "farfalla"
            drawtext("A", -(diameter / 2 + deltax / 2) - 4 / scaleX, L / 2 - (1 - pointOfAxis) * L + deltay / 2 + 12 / ScaleY, scaleX, ScaleY)
            drawtext("A'", (diameter / 2 + deltax / 2) - 4 / scaleX, L / 2 - (1 - pointOfAxis) * L + deltay / 2 + 12 / ScaleY, scaleX, ScaleY)

            'draw dimensions of  distance from top
            drawline(pen, -(diameter / 2 + 2 * deltax / 3), -(diameter / 2 + 2 * deltax / 3), L / 2, L / 2 - (1 - pointOfAxis) * L / 2 + 8 / ScaleY, scaleX, ScaleY)
            drawline(pen, -(diameter / 2 + 2 * deltax / 3), -(diameter / 2 + 2 * deltax / 3), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L / 2 - 8 / ScaleY, scaleX, ScaleY)
            drawline(pen, -(diameter / 2 + 2 * deltax / 3) - 6 / scaleX, -(diameter / 2 + 2 * deltax / 3) + 6 / scaleX, L / 2, L / 2, scaleX, ScaleY)
            drawline(pen, -(diameter / 2 + 2 * deltax / 3) - 6 / scaleX, -(diameter / 2 + 2 * deltax / 3) + 6 / scaleX, L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L, scaleX, ScaleY)
            drawtext(Math.Round((1 - pointOfAxis) * L, 2) & DesignSections(0).MyInfo.UnitL, -(diameter / 2 + 2 * deltax / 3) - 6 / scaleX, L / 2 - (1 - pointOfAxis) * L / 2 + 6 / ScaleY, scaleX, ScaleY)

            'draw dimensions of total length
            drawline(pen, (diameter / 2 + 2 * deltax / 3), (diameter / 2 + 2 * deltax / 3), -L / 2, -0.2 * L / 2, scaleX, ScaleY)
            drawline(pen, (diameter / 2 + 2 * deltax / 3), (diameter / 2 + 2 * deltax / 3), L / 2, 0.2 * L / 2, scaleX, ScaleY)
            drawline(pen, (diameter / 2 + 2 * deltax / 3) - 6 / scaleX, (diameter / 2 + 2 * deltax / 3) + 6 / scaleX, -L / 2, -L / 2, scaleX, ScaleY)
            drawline(pen, (diameter / 2 + 2 * deltax / 3) - 6 / scaleX, (diameter / 2 + 2 * deltax / 3) + 6 / scaleX, L / 2, L / 2, scaleX, ScaleY)
            drawtext(Math.Round(L, 2) & DesignSections(0).MyInfo.UnitL, (diameter / 2 + 2 * deltax / 3) - 6 / scaleX, 12 / ScaleY, scaleX, ScaleY)
        End If
    End Sub


End Class
