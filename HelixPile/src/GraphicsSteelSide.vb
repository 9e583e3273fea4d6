''' <summary>
''' Draws a side view of a steel pile segment: a gray outer profile (a cone between two beam
''' diameters when tapered, otherwise a rectangle) with an optional light-gray inner profile of
''' diameter D. When the section level falls inside the segment, it adds a dashed A-A' section line
''' and dimension lines for the distance from the head and for the total length. Call inputDrawdata
''' before draw, because draw reads only the fields it sets. Coordinates are in model units with the
''' head at y = L/2 and the tip at y = -L/2, and the Graphics2D helpers scale them by scalex and
''' scaley.
''' </summary>
Public Class GraphicsSteelSide
    Inherits Graphics2D
    Public D, D2 As Single
    Public tamperedbeam As Boolean
    Public scalex, scaley As Single
    Public L, DL, li, pointofaxis As Single
    Private MaxDiameter As Single
    Dim pen As New Pen(Brushes.Black, 1)
    Dim convdx As Single
    Dim dashPen As New Pen(Color.Black, 1)
    Dim steelbeam As MOD_SteelBeams.SteelBeam = New MOD_SteelBeams.SteelBeam
    Dim steelbeam2 As MOD_SteelBeams.SteelBeam = New MOD_SteelBeams.SteelBeam
    Sub New()
        MyBase.New()

    End Sub
    ''' <summary>
    ''' Arguments are untyped and converted on assignment. D2 and steelbeam2 are stored only when
    ''' tamperedbeam is True; otherwise they keep their earlier values, which start as 0 and a new
    ''' SteelBeam. The 5-on, 5-off dash pattern is set here, so the section line is dashed only
    ''' after this call.
    ''' </summary>
    Public Sub inputDrawdata(Pilelength, DL, Li, D, ByRef Steelbeam, ByRef steelbeam2, pointofaxis, scaleX, ScaleY, convertDx, Optional tamperedbeam = False, Optional D2 = 0)
        Me.scalex = scaleX
        Me.scaley = ScaleY
        Me.L = Pilelength
        Me.DL = DL
        Me.li = Li
        Me.pointofaxis = pointofaxis
        Dim dashValues As Single() = {5, 5}
        Me.dashPen.DashPattern = dashValues
        Me.steelbeam = Steelbeam
        Me.D = D
        Me.convdx = convertDx
        Me.tamperedbeam = tamperedbeam
        If tamperedbeam = True Then
            Me.D2 = D2
            Me.steelbeam2 = steelbeam2
        End If

    End Sub
    Public Overrides Sub draw()
        If tamperedbeam Then
            MaxDiameter = convdx * Math.Max(Me.steelbeam.D, Me.steelbeam2.D)
            ' The cone runs over length DL, centred at L/2 - li - DL/2. With L=10, li=2 and DL=4
            ' the centre is at y=1 and the profile spans y=3 to y=-1, which is 2 to 6 below the
            ' head.
            Me.drawFillCone(Me.pen, Brushes.Gray, Me.convdx * Me.steelbeam2.D, Me.convdx * Me.steelbeam.D, 0, DL, Me.scalex, Me.scaley, 0, L / 2 - li - DL / 2)
        Else
            ' Max with 0 turns a negative diameter into a zero-width profile.
            MaxDiameter = convdx * Math.Max(Me.steelbeam.D, 0)
            Me.drawFillRectangular(Me.pen, Brushes.Gray, MaxDiameter, DL, Me.scalex, Me.scaley, 0, L / 2 - li - DL / 2)
        End If

        ' The inner profile uses D and D2 as they are, with no convdx factor.
        If D > 0 Then
            If tamperedbeam Then
                Me.drawFillCone(Me.pen, Brushes.LightGray, Me.D2, Me.D, 0, DL, Me.scalex, Me.scaley, 0, L / 2 - li - DL / 2)
            Else
                Me.drawFillRectangular(Me.pen, Brushes.LightGray, Me.D, DL, Me.scalex, Me.scaley, 0, L / 2 - li - DL / 2)
            End If
        End If
        ' The section depth from the head is L - pointofaxis*L, and A-A' is drawn only when that
        ' depth lies between li and li+DL. With pointofaxis 0.6 and L 10 the depth is 4, inside 2
        ' to 6, so the line sits at y=1.
        If (L - pointofaxis * L >= li And L - pointofaxis * L <= li + DL) Then
            ' Half the horizontal space left beside the beam, converted from pixels back to model
            ' units. dheightrem does the same vertically for length L.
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
            Me.drawline(Me.pen, -x, -x, L / 2, L / 2 - (1 - pointofaxis) * L / 2 + 8 / Me.scaley, Me.scalex, Me.scaley)
            Me.drawline(Me.pen, -x, -x, L / 2 - (1 - pointofaxis) * L, L / 2 - (1 - pointofaxis) * L / 2 - 8 / Me.scaley, Me.scalex, Me.scaley)

            Me.drawline(Me.pen, -x - 6 / Me.scalex, -x + 6 / Me.scalex, L / 2, L / 2, Me.scalex, Me.scaley)
            Me.drawline(Me.pen, -x - 6 / Me.scalex, -x + 6 / Me.scalex, L / 2 - (1 - pointofaxis) * L, L / 2 - (1 - pointofaxis) * L, Me.scalex, Me.scaley)
            Me.drawtext(Math.Round((1 - pointofaxis) * L, 2) & DesignSections(0).MyInfo.UnitL, -x - 6 / Me.scalex, L / 2 - (1 - pointofaxis) * L / 2 + 6 / Me.scaley, Me.scalex, Me.scaley)

            'distanza dal punta
            Me.drawline(Me.pen, x, x, -L / 2, -0.2 * L / 2, Me.scalex, Me.scaley)
            ' The right-hand dimension runs from each end to plus or minus 0.1L, leaving a gap at
            ' the centre for the total-length label.
            Me.drawline(Me.pen, x, x, L / 2, 0.2 * L / 2, Me.scalex, Me.scaley)
            Me.drawline(Me.pen, x - 6 / Me.scalex, +x + 6 / Me.scalex, -L / 2, -L / 2, Me.scalex, Me.scaley)
            Me.drawline(Me.pen, x - 6 / Me.scalex, +x + 6 / Me.scalex, L / 2, L / 2, Me.scalex, Me.scaley)
            Me.drawtext(Math.Round(L, 2) & DesignSections(0).MyInfo.UnitL, +x - 6 / Me.scalex, +12 / Me.scaley, Me.scalex, Me.scaley)
        End If

    End Sub
End Class
