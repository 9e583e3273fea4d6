''' <summary>
''' Draws a belled caisson outline with W, Wo, H and Ho, after inputDrawdata has stored those values
''' and any fixed scales. draw fits the shape to the canvas. It then either adds width and height
''' dimension lines and draws the shape at the origin, or, when PileSide is set, draws it without
''' dimensions, shifted by yo. Nothing is drawn unless W &gt;= Wo and H &gt;= Ho.
''' </summary>
Public Class GraphicsBelledCaisson
    Inherits Graphics2D

    Public H, Ho, W, Wo As Single

    ''' <summary>
    ''' A zero scale means the fitted scale from draw is used for that axis.
    ''' </summary>
    Dim scalex, scaley As Single
    Dim yo As Single
    Dim pileside As Boolean
    Dim maxDiameter As Single
    Dim pen As New Pen(Brushes.Black, 1)
    Dim pen2 As New Pen(Brushes.DimGray, 1)

    'drawing input data
    Public Sub inputDrawdata(ByVal Ho, ByVal H, ByVal W, ByVal Wo, Optional ByVal scalex = 0, Optional ByVal scaley = 0, Optional ByVal PileSide = False, Optional ByVal yo = 0)

        Me.H = H
        Me.Ho = Ho
        Me.Wo = Wo
        Me.W = W
        Me.scalex = scalex
        Me.scaley = scaley
        Me.yo = yo
        Me.pileside = PileSide

    End Sub

    Public Overrides Sub draw()

        ' For example, W=2 with Wo=3 skips all drawing and leaves the canvas blank.
        If W >= Wo And H >= Ho Then
            Dim scale As Single
            ' The vertical term is height*1.1/H. For example, width 400, height 300, W=2 and H=3
            ' give 0.7*min(200, 110) = 77.
            scale = 0.7 * Math.Min(width / W, height / H * 1.1)

            Dim scalex As Single = If(Me.scalex = 0, scale, Me.scalex)
            Dim scaley As Single = If(Me.scaley = 0, scale, Me.scaley)

            If pileside = False Then

                Dim vspacing As Double
                ' vspacing is the free half-height beyond the 1.1H band, in drawing units. The W
                ' and Wo dimension lines sit halfway into it.
                vspacing = (height / 2) / scaley - H * 1.1 / 2

                drawHorizontalDimensions(pen, -W / 2, W / 2, -(H * 1.1 / 2 + vspacing * 0.5), -(H * 1.1 / 2 + vspacing * 0.5), Math.Round(W, 2) & GeneralInfo.UnitL, scalex, scaley)
                drawHorizontalDimensions(pen, -Wo / 2, Wo / 2, H * 1.1 / 2 + vspacing * 0.5, H * 1.1 / 2 + vspacing * 0.5, Math.Round(Wo, 2) & GeneralInfo.UnitL, scalex, scaley)

                Dim hspacing As Single

                ' The H and Ho dimensions sit at 75% and 25% of the horizontal margin.
                hspacing = (width / 2) / scalex - W / 2
                drawVerticalDimensions(pen, W / 2 + hspacing * 0.75, W / 2 + hspacing * 0.75, -H * 1.1 / 2, H - H * 1.1 / 2, Math.Round(H, 2) & GeneralInfo.UnitL, scalex, scaley)
                drawVerticalDimensions(pen, W / 2 + hspacing * 0.25, W / 2 + hspacing * 0.25, -H * 1.1 / 2, Ho - H * 1.1 / 2, Math.Round(Ho, 2) & GeneralInfo.UnitL, scalex, scaley)


                drawBelledCaisson(pen, Brushes.LightGray, True, H, W, Ho, Wo, scalex, scaley, 0, 0)

            Else

                drawBelledCaisson(pen, Brushes.LightGray, False, H, W, Ho, Wo, scalex, scaley, 0, yo)

            End If


        End If

    End Sub

End Class
