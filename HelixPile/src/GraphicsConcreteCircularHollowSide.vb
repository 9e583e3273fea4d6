''' <summary>
''' Draws a side elevation of a pile of length L, centred so that its ends lie at +L/2 and -L/2. It
''' shades a band of width diameter and length DL that starts li from the +L/2 end. When the section
''' position (1 - pointOfAxis)*L falls inside that band, it adds a dashed A-A' cut line, a dimension
''' to the cut and an overall length dimension. inputDrawdata must run first because it also sets
''' the dash pattern on dashPen.
''' </summary>
Public Class GraphicsConcreteCircularHollowSide
    Inherits Graphics2D

    Dim diameter, L, DL As Single

    ''' <summary>
    ''' pointOfAxis is a fraction of L. The cut lies (1 - pointOfAxis)*L from the +L/2 end.
    ''' </summary>
    Dim pointOfAxis As Single

    Dim pen As New Pen(Brushes.Black, 1.0)
    Dim dashPen As New Pen(Color.Black, 1.0)
    Dim li, scaleY, scaleX As Single

    'drawing input data
    Public Sub inputDrawdata(ByVal diameter, ByVal PileLength, ByVal DL, ByVal pointofaxis, ByVal Li, ByVal scaleX, ByVal ScaleY)


        L = PileLength
        Me.DL = DL
        Me.pointOfAxis = pointofaxis
        Me.diameter = diameter
        ' Gives 5 units on and 5 units off, measured in pen widths, which is 5 pixels for this
        ' 1-pixel pen.
        Dim unit_size As Single() = {5, 5}
        dashPen.DashPattern = unit_size
        Me.li = Li
        Me.scaleY = ScaleY
        Me.scaleX = scaleX

    End Sub

    ''' <summary>
    ''' The band is centred at L/2 - li - DL/2, so it spans L/2 - li down to L/2 - li - DL. For
    ''' example, L=10, li=2 and DL=3 give a span from 3 to 0.
    ''' </summary>
    Public Overrides Sub draw()

        'section

        drawFillRectangular(pen, Brushes.LightGray, diameter, DL, scaleX, scaleY, 0, L / 2 - li - DL / 2)

        ' With L=10 and pointOfAxis 0.7, the distance is 3, which lies inside li=2 to li+DL=5, so
        ' the cut is drawn at y = 5 - 3 = 2.
        If L - pointOfAxis * L >= li And L - pointOfAxis * L <= li + DL Then

            Dim extension_diameter As Single
            Dim extension_length As Single

            ' Both values are the canvas margin on each side converted to drawing units, taking
            ' twice Midwidth and Midheight as the canvas extents.
            extension_diameter = (Midwidth * 2 - diameter * scaleX) / 2 / scaleX
            extension_length = (Midheight * 2 - L * scaleY) / 2 / scaleY

            'AA

            drawline(dashPen, -(diameter / 2 + extension_diameter / 2), diameter / 2 + extension_diameter / 2, L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L, scaleX, scaleY)
            ' Pixel offsets such as 4, 6, 8 and 12 are divided by the axis scale so labels and
            ' ticks keep a fixed screen size at any zoom.
            drawline(dashPen, -(diameter / 2 + extension_diameter / 2), -(diameter / 2 + extension_diameter / 2), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L + extension_length / 2, scaleX, scaleY)
            drawline(dashPen, diameter / 2 + extension_diameter / 2, diameter / 2 + extension_diameter / 2, L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L + extension_length / 2, scaleX, scaleY)

            drawtext("A", -(diameter / 2 + extension_diameter / 2) - 4 / scaleX, L / 2 - (1 - pointOfAxis) * L + extension_length / 2 + 12 / scaleY, scaleX, scaleY)
            drawtext("A'", diameter / 2 + extension_diameter / 2 - 4 / scaleX, L / 2 - (1 - pointOfAxis) * L + extension_length / 2 + 12 / scaleY, scaleX, scaleY)

            'ex
            drawline(pen, -(diameter / 2 + 2 * extension_diameter / 3), -(diameter / 2 + 2 * extension_diameter / 3), L / 2, L / 2 - (1 - pointOfAxis) * L / 2 + 8 / scaleY, scaleX, scaleY)
            ' The two segments run from the end and from the cut toward their midpoint, each
            ' stopping 8 pixels short, which leaves a gap for the distance label. The ticks below
            ' are 12 pixels wide.
            drawline(pen, -(diameter / 2 + 2 * extension_diameter / 3), -(diameter / 2 + 2 * extension_diameter / 3), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L / 2 - 8 / scaleY, scaleX, scaleY)

            drawline(pen, -(diameter / 2 + 2 * extension_diameter / 3) - 6 / scaleX, -(diameter / 2 + 2 * extension_diameter / 3) + 6 / scaleX, L / 2, L / 2, scaleX, scaleY)

            drawline(pen, -(diameter / 2 + 2 * extension_diameter / 3) - 6 / scaleX, -(diameter / 2 + 2 * extension_diameter / 3) + 6 / scaleX, L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L, scaleX, scaleY)

            drawtext(Math.Round((1 - pointOfAxis) * L, 2) & DesignSections(0).MyInfo.UnitL, -(diameter / 2 + 2 * extension_diameter / 3) - 6 / scaleX, L / 2 - (1 - pointOfAxis) * L / 2 + 6 / scaleY, scaleX, scaleY)

            'Length

            drawline(pen, diameter / 2 + 2 * extension_diameter / 3, diameter / 2 + 2 * extension_diameter / 3, -L / 2, -0.2 * L / 2, scaleX, scaleY)
            ' With the line above, the length dimension stops at +/-0.1L, leaving the middle 20%
            ' clear for the label placed 12 pixels above centre.
            drawline(pen, diameter / 2 + 2 * extension_diameter / 3, diameter / 2 + 2 * extension_diameter / 3, L / 2, 0.2 * L / 2, scaleX, scaleY)


            drawline(pen, diameter / 2 + 2 * extension_diameter / 3 - 6 / scaleX, diameter / 2 + 2 * extension_diameter / 3 + 6 / scaleX, -L / 2, -L / 2, scaleX, scaleY)

            drawline(pen, diameter / 2 + 2 * extension_diameter / 3 - 6 / scaleX, diameter / 2 + 2 * extension_diameter / 3 + 6 / scaleX, L / 2, L / 2, scaleX, scaleY)

            drawtext(Math.Round(L, 2) & DesignSections(0).MyInfo.UnitL, diameter / 2 + 2 * extension_diameter / 3 - 6 / scaleX, 12 / scaleY, scaleX, scaleY)


        End If

    End Sub

End Class
