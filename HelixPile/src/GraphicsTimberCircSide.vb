' Draws a side view of a timber pile segment, filled with a horizontal brown gradient. The outline
' is a cone between D2 and D when tapered, otherwise a rectangle of width D. When the section
' level lies within the segment, it adds the dashed A-A' section line and the head-distance and
' total-length dimensions. inputDrawdata stores the geometry and scales, and draw then uses only
' those fields. The head sits at y = L/2 and the segment is centred at L/2 - li - DL/2.
Imports System.Drawing.Drawing2D

Public Class GraphicsTimberCircSide
    Inherits Graphics2D
    Public D, D2 As Single
    Public tamperedbeam As Boolean
    Public scalex, scaley As Single
    Public L, DL, li, pointofaxis As Single
    Private MaxDiameter As Single
    Dim pen As New Pen(Brushes.Black, 1)

    Dim dashPen As New Pen(Color.Black, 1)

    Sub New()
        MyBase.New()

    End Sub
    ''' <summary>
    ''' Takes the same inputs as the steel side view, minus the beam objects and the conversion
    ''' factor. D2 is stored only for a tapered member, so a straight call leaves any earlier D2 in
    ''' place. The dash pattern is set here, before draw uses dashPen.
    ''' </summary>
    Public Sub inputDrawdata(Pilelength, DL, Li, D, pointofaxis, scaleX, ScaleY, Optional tamperedbeam = False, Optional D2 = 0)
        Me.scalex = scaleX
        Me.scaley = ScaleY
        Me.L = Pilelength
        Me.DL = DL
        Me.li = Li
        Me.pointofaxis = pointofaxis
        Dim dashValues As Single() = {5, 5}
        Me.dashPen.DashPattern = dashValues

        Me.D = D
        Me.tamperedbeam = tamperedbeam
        If tamperedbeam = True Then
            Me.D2 = D2
        End If

    End Sub
    Public Overrides Sub draw()

        Dim LineStart As New Point
        LineStart.Y = CInt(Midheight)
        Dim LineEnd As New Point
        LineEnd.Y = CInt(Midheight)
        ' The gradient runs horizontally through the canvas middle, from Midwidth minus to
        ' Midwidth plus scalex times the larger diameter, so the colour change covers the whole
        ' profile whatever its width.
        LineStart.X = CInt(Midwidth - scalex * Math.Max(Me.D, Me.D2))
        LineEnd.X = CInt(Midwidth + scalex * Math.Max(Me.D, Me.D2))
        Dim myLinearGradient As New LinearGradientBrush(LineStart, LineEnd, Color.SaddleBrown, Color.SandyBrown)

        If tamperedbeam Then
            ' D and D2 are used directly as model widths, with no conversion factor.
            MaxDiameter = Math.Max(Me.D, Me.D2)
            Me.drawFillCone(Me.pen, myLinearGradient, Me.D2, Me.D, 0, DL, Me.scalex, Me.scaley, 0, L / 2 - li - DL / 2)
        Else
            MaxDiameter = Math.Max(Me.D, 0)
            Me.drawFillRectangular(Me.pen, myLinearGradient, MaxDiameter, DL, Me.scalex, Me.scaley, 0, L / 2 - li - DL / 2)
        End If
        ' The brush is disposed right after the fill, since nothing later paints with it.
        myLinearGradient.Dispose()
        ' The marker and dimensions appear only when the section depth (1 - pointofaxis)*L lies
        ' between li and li+DL.
        If (L - pointofaxis * L >= li And L - pointofaxis * L <= li + DL) Then
            Dim dWidthrem As Single = (Me.Midwidth * 2 - Me.MaxDiameter * Me.scalex) / 2 / Me.scalex
            Dim dheightrem As Single = (Me.Midheight * 2 - Me.L * Me.scaley) / 2 / Me.scaley

            'draw axial
            Me.drawline(Me.dashPen, -(Me.MaxDiameter / 2 + dWidthrem / 2), Me.MaxDiameter / 2 + dWidthrem / 2, L / 2 - (1 - pointofaxis) * L, L / 2 - (1 - pointofaxis) * L, Me.scalex, Me.scaley)
            Me.drawline(Me.dashPen, -(Me.MaxDiameter / 2 + dWidthrem / 2), -(Me.MaxDiameter / 2 + dWidthrem / 2), L / 2 - (1 - pointofaxis) * L, L / 2 - (1 - pointofaxis) * L + dheightrem / 2, Me.scalex, Me.scaley)
            Me.drawline(Me.dashPen, Me.MaxDiameter / 2 + dWidthrem / 2, Me.MaxDiameter / 2 + dWidthrem / 2, L / 2 - (1 - pointofaxis) * L, L / 2 - (1 - pointofaxis) * L + dheightrem / 2, Me.scalex, Me.scaley)
            Me.drawtext("A", -(Me.MaxDiameter / 2 + dWidthrem / 2) - 4 / Me.scalex, L / 2 - (1 - pointofaxis) * L + dheightrem / 2 + 12 / Me.scaley, Me.scalex, Me.scaley)
            Me.drawtext("A'", Me.MaxDiameter / 2 + dWidthrem / 2 - 4 / Me.scalex, L / 2 - (1 - pointofaxis) * L + dheightrem / 2 + 12 / Me.scaley, Me.scalex, Me.scaley)

            'distanza dalla testa
            Dim x As Single = Me.MaxDiameter / 2 + 2 * dWidthrem / 3
            ' x sits two-thirds of the way into the side margin, beyond the ends of A-A', which
            ' reach halfway into it. The head-to-section line has an 8-pixel gap on each side of
            ' its midpoint for the label.
            Me.drawline(Me.pen, -x, -x, L / 2, L / 2 - (1 - pointofaxis) * L / 2 + 8 / Me.scaley, Me.scalex, Me.scaley)
            Me.drawline(Me.pen, -x, -x, L / 2 - (1 - pointofaxis) * L, L / 2 - (1 - pointofaxis) * L / 2 - 8 / Me.scaley, Me.scalex, Me.scaley)

            Me.drawline(Me.pen, -x - 6 / Me.scalex, -x + 6 / Me.scalex, L / 2, L / 2, Me.scalex, Me.scaley)
            Me.drawline(Me.pen, -x - 6 / Me.scalex, -x + 6 / Me.scalex, L / 2 - (1 - pointofaxis) * L, L / 2 - (1 - pointofaxis) * L, Me.scalex, Me.scaley)
            Me.drawtext(Math.Round((1 - pointofaxis) * L, 2) & DesignSections(0).MyInfo.UnitL, -x - 6 / Me.scalex, L / 2 - (1 - pointofaxis) * L / 2 + 6 / Me.scaley, Me.scalex, Me.scaley)


            'distanza dal punta
            Me.drawline(Me.pen, x, x, -L / 2, -0.2 * L / 2, Me.scalex, Me.scaley)
            ' Together with the segment above it, this leaves a gap from -0.1L to 0.1L on the
            ' right dimension for the length label at 12 pixels above the centre.
            Me.drawline(Me.pen, x, x, L / 2, 0.2 * L / 2, Me.scalex, Me.scaley)
            Me.drawline(Me.pen, x - 6 / Me.scalex, +x + 6 / Me.scalex, -L / 2, -L / 2, Me.scalex, Me.scaley)
            Me.drawline(Me.pen, x - 6 / Me.scalex, +x + 6 / Me.scalex, L / 2, L / 2, Me.scalex, Me.scaley)
            Me.drawtext(Math.Round(L, 2) & DesignSections(0).MyInfo.UnitL, +x - 6 / Me.scalex, +12 / Me.scaley, Me.scalex, Me.scaley)
        End If

    End Sub
End Class
