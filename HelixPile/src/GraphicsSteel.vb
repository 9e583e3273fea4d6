''' <summary>
''' Draws a single steel section, optionally inside a grout circle, followed by its dimensions and a
''' centre mark. inputDrawdata places the given section in the BM of a PositionedSteelBeam at
''' default position. draw sizes the view from the largest section dimension and shrinks it further
''' when a larger grout circle must fit.
''' </summary>
Public Class GraphicsSteel
    Inherits Graphics2D

    Dim diameter As Single

    Dim positionedsteelsection As New PositionedSteelBeam
    Dim pen As New Pen(Brushes.Black, 1.0)
    Dim pen2 As New Pen(Brushes.DimGray, 1.0)


    Dim hasgrouting As Boolean
    'drawing input data
    Public Sub inputDrawdata(ByVal diameter, ByRef steelsection, ByVal hasgrouting)
        Me.diameter = diameter
        Me.positionedsteelsection.BM = steelsection
        Me.hasgrouting = hasgrouting

    End Sub

    Public Overrides Sub draw()

        Dim D As Single  ' maximum dimension of the section

        ' Angle and double-channel shapes can be wider than they are deep, so D takes the larger
        ' of bf and depth; other types use depth alone.
        If positionedsteelsection.BM.Type = HelixPile.SteelBeamType.DoubleAngle Or positionedsteelsection.BM.Type = HelixPile.SteelBeamType.DoubleC Then

            ' double angle

            D = Math.Max((positionedsteelsection.BM.bf), positionedsteelsection.BM.D)

        ElseIf positionedsteelsection.BM.Type = HelixPile.SteelBeamType.SingleAngle Then

            ' single angle
            D = Math.Max((positionedsteelsection.BM.bf), positionedsteelsection.BM.D)

        Else

            D = positionedsteelsection.BM.D

        End If

        Dim scale As Single
        scale = 0.7 * Math.Min(width, height) / D


        If diameter > 0 And hasgrouting Then

            ' For example, on a 400x300 canvas with D 0.3 and diameter 0.5, the scale becomes
            ' min(700, 420) = 420, so the grout circle fits.
            scale = Math.Min(scale, 0.7 * Math.Min(width, height) / diameter)
            drawFillCircle(pen, Brushes.LightGray, diameter, scale, 0, 0)

        End If

        drawSteelBeam(positionedsteelsection, Brushes.Gray, pen, scale, scale)

        drawSteelBeamDimensions(positionedsteelsection, diameter, Brushes.Gray, pen, scale, scale)

        drawCg(0, 0)

    End Sub

End Class
