''' <summary>
''' Draws two views of a pile on a Graphics2D canvas. GraphicsHelicalHollowSquareSide draws a
''' lengthwise view with two side walls, optional inner tube, bar and grout zones, inclined helical
''' plates, a section line and two dimension lines. GraphicsHelicalSolidSquare draws a cross-section
''' with a square core over optional grout and reinforced-concrete circles. Each class is filled
''' through its inputDrawdata method (plus inputDrawdata_RC for the bars) before draw is called,
''' since draw reads only the stored fields. Shapes are laid out in model units centred on the
''' origin and converted with the scale factors, and later shapes paint over earlier ones.
''' </summary>
Public Class GraphicsHelicalHollowSquareSide
    Inherits Graphics2D
    Dim diameter As Single ' قطر خارجی پوسته
    Dim hc As Single ' ضخامت پوسته
    Dim Dgrout As Single ' قطر گروت
    Dim Lgrout As Single ' طول گروت
    Dim Dex As Single ' قطر خارجی لوله تقویت
    Dim Drein As Single
    Dim Thex As Single ' ضخامت لوله تقویت
    Dim Lex As Single ' طول لوله تقویت
    Dim Lfree As Single ' طول آزاد
    Dim Lfix As Single ' طول فیکس
    Dim L As Single ' طول شمع
    Dim pointOfAxis As Single
    Dim pen As New System.Drawing.Pen(Brushes.Black, 1)
    Dim Thinpen As New System.Drawing.Pen(Brushes.Black, 0.3)
    Dim SThinpen As New System.Drawing.Pen(Brushes.Black, 0.1)
    Dim dashPen As New System.Drawing.Pen(Color.Black, 1)
    Dim backSteelBrush As New SolidBrush(Color.FromArgb(126, 126, 126))
    Dim frontSteelBrush As New SolidBrush(Color.FromArgb(102, 102, 102))
    Dim scaleX As Single
    Dim scaleY As Single
    Dim HelicalNum As Integer
    Dim helicalThickness() As Single
    Dim helicalSpacing() As Single
    Dim helicalDiameter() As Single
    Dim helicalTheta() As Single

    Public Sub inputDrawdata(diameter, Lfree, Lfix, pointofaxis, hc, Dgrout, Lgrout, Dex, Thex, Lex, ByRef Drein, ScaleX, ScaleY, InitialOffset, ByRef MyPlates, Nhelix)
        Me.Lfree = Lfree
        Me.Lfix = Lfix
        L = Lfix + Lfree
        Me.hc = hc
        Me.Dgrout = Dgrout
        Me.Lgrout = Lgrout
        Me.Dex = Dex
        Me.Thex = Thex
        Me.Lex = Lex
        Me.Drein = Drein
        pointOfAxis = pointofaxis
        Me.diameter = diameter

        Dim dashArray() As Single = {5, 5}
        dashPen.DashPattern = dashArray

        Me.scaleX = ScaleX
        Me.scaleY = ScaleY

        Dim PP As Single = 0
        Dim dx As Double = GeneralInfo.ConvDX

        ' Arrays get indices 0 to Nhelix; slot 0 stays unused because both this loop and draw run
        ' from 1.
        ReDim helicalThickness(Nhelix)
        ReDim helicalSpacing(Nhelix)
        ReDim helicalDiameter(Nhelix)
        ReDim helicalTheta(Nhelix)

        ' Spacing is cumulative from InitialOffset: with an offset of 0.5 and S of 1.2 on each
        ' plate, helices sit at 0.5, 1.7 and 2.9 from the -L/2 end.
        For q = 1 To Nhelix
            helicalThickness(q) = dx * MyPlates(PP).Th
            If q = 1 Then
                helicalSpacing(1) = InitialOffset
            Else
                helicalSpacing(q) = helicalSpacing(q - 1) + MyPlates(PP).S
            End If
            ' The drawn plate spans the hypotenuse of its diameter Dh and half its pitch, tilted
            ' by theta in radians; Dh 0.3 and pitch 0.08 give about 0.303 (times dx) and 0.133
            ' rad.
            helicalDiameter(q) = dx * Math.Sqrt(MyPlates(PP).Dh ^ 2 + (MyPlates(PP).Pitch / 2) ^ 2)
            helicalTheta(q) = Math.Atan((MyPlates(PP).Pitch / 2) / MyPlates(PP).Dh)
            ' When MyPlates has an upper bound of 1 or less, PP stays 0 and every helix reuses the
            ' first plate's data; otherwise helix q reads plate q-1.
            If UBound(MyPlates) > 1 Then
                PP += 1
            End If

        Next

        HelicalNum = Nhelix

    End Sub

    Public Overrides Sub draw()
        ' The inner fill is drawn first so the walls, tube sides and plates drawn later paint over
        ' it.
        drawFillRectangular(Thinpen, backSteelBrush, diameter - ((2 * hc)), L, scaleX, scaleY, 0, 0)
        If Not Dex = 0 Then
            ' The tube and the bar fill are centred at L/2 - Lex/2, so each runs Lex in from the
            ' +L/2 end and ends flush with it.
            drawFillRectangular(Thinpen, backSteelBrush, Dex - (2 * Thex), Lex, scaleX, scaleY, 0, L / 2 - Lex / 2)
        End If

        If Not Drein = 0 Then
            drawFillRectangular(Thinpen, Brushes.LightGray, Drein, Lex, scaleX, scaleY, 0, L / 2 - Lex / 2)
        End If

        If Not Dgrout = 0 Then
            ' The grout band runs from -L/2 + Lgrout to -L/2 + Lfix, so it has zero height when
            ' Lgrout equals Lfix.
            drawFillRectangular(pen, Brushes.LightGray, Dgrout, Lfix - Lgrout, scaleX, scaleY, 0, -L / 2 + Lgrout + (Lfix - Lgrout) / 2)
        End If

        ' Each wall is hc wide and centred hc/2 inside the outer face, so its outer edge lies at
        ' plus or minus diameter/2.
        drawFillRectangular(Thinpen, frontSteelBrush, hc, L, scaleX, scaleY, -(diameter / 2 - hc / 2), 0)
        drawFillRectangular(Thinpen, frontSteelBrush, hc, L, scaleX, scaleY, (diameter / 2 - hc / 2), 0)

        If Not Dex = 0 Then
            drawFillRectangular(Thinpen, backSteelBrush, Thex, Lex, scaleX, scaleY, -Dex / 2 + Thex / 2, L / 2 - Lex / 2)
            drawFillRectangular(Thinpen, backSteelBrush, Thex, Lex, scaleX, scaleY, Dex / 2 - Thex / 2, L / 2 - Lex / 2)
        End If

        For q = 1 To HelicalNum
            ' Plate thickness is drawn at five times its scaled value so thin plates stay visible.
            drawFillQuad(SThinpen, backSteelBrush, helicalDiameter(q), 5 * helicalThickness(q), helicalTheta(q), scaleX, scaleY, 0, -L / 2 + helicalSpacing(q))
        Next

        ' The free pixel width beside the shaft, turned into model units per side: half-width 200
        ' px, diameter 0.5 and scale 200 give (400 - 100)/2/200 = 0.75. dx is the same margin
        ' along the length.
        Dim dy As Single = (Midwidth * 2 - diameter * scaleX) / 2 / scaleX
        Dim dx As Single = (Midheight * 2 - L * scaleY) / 2 / scaleY

        ' The section line sits at -L/2 + pointOfAxis*L; with L = 10 and pointOfAxis 0.3 that is
        ' -2. Short lines of length dx/2 at its ends carry the labels A and A'.
        drawline(dashPen, -(diameter / 2 + dy / 2), (diameter / 2 + dy / 2), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L, scaleX, scaleY)
        drawline(dashPen, -(diameter / 2 + dy / 2), -(diameter / 2 + dy / 2), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L + dx / 2, scaleX, scaleY)
        drawline(dashPen, (diameter / 2 + dy / 2), (diameter / 2 + dy / 2), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L + dx / 2, scaleX, scaleY)
        ' Offsets divided by a scale, such as 4/scaleX, are fixed pixel distances expressed in
        ' model units.
        drawtext("A", -(diameter / 2 + dy / 2) - 4 / scaleX, L / 2 - (1 - pointOfAxis) * L + dx / 2 + 12 / scaleY, scaleX, scaleY)
        drawtext("A'", (diameter / 2 + dy / 2) - 4 / scaleX, L / 2 - (1 - pointOfAxis) * L + dx / 2 + 12 / scaleY, scaleX, scaleY)

        ' The left dimension covers the +L/2 end down to the section line, split by an 8-pixel gap
        ' on each side of its midpoint where the length label goes.
        drawline(pen, -(diameter / 2 + 2 * dy / 3), -(diameter / 2 + 2 * dy / 3), L / 2, L / 2 - (1 - pointOfAxis) * L / 2 + 8 / scaleY, scaleX, scaleY)
        drawline(pen, -(diameter / 2 + 2 * dy / 3), -(diameter / 2 + 2 * dy / 3), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L / 2 - 8 / scaleY, scaleX, scaleY)
        drawline(pen, -(diameter / 2 + 2 * dy / 3) - 6 / scaleX, -(diameter / 2 + 2 * dy / 3) + 6 / scaleX, L / 2, L / 2, scaleX, scaleY)
        drawline(pen, -(diameter / 2 + 2 * dy / 3) - 6 / scaleX, -(diameter / 2 + 2 * dy / 3) + 6 / scaleX, L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L, scaleX, scaleY)
        drawtext(Math.Round((1 - pointOfAxis) * L, 2) & DesignSections(0).MyInfo.UnitL, -(diameter / 2 + 2 * dy / 3) - 6 / scaleX, L / 2 - (1 - pointOfAxis) * L / 2 + 6 / scaleY, scaleX, scaleY)

        ' The right dimension spans the full length, with its lines stopping at 0.1L on each side
        ' of the centre, leaving the middle fifth for the label at 12/scaleY.
        drawline(pen, (diameter / 2 + 2 * dy / 3), (diameter / 2 + 2 * dy / 3), -L / 2, -0.2 * L / 2, scaleX, scaleY)
        drawline(pen, (diameter / 2 + 2 * dy / 3), (diameter / 2 + 2 * dy / 3), L / 2, 0.2 * L / 2, scaleX, scaleY)
        drawline(pen, (diameter / 2 + 2 * dy / 3) - 6 / scaleX, (diameter / 2 + 2 * dy / 3) + 6 / scaleX, -L / 2, -L / 2, scaleX, scaleY)
        drawline(pen, (diameter / 2 + 2 * dy / 3) - 6 / scaleX, (diameter / 2 + 2 * dy / 3) + 6 / scaleX, L / 2, L / 2, scaleX, scaleY)
        drawtext(Math.Round(L, 2) & DesignSections(0).MyInfo.UnitL, (diameter / 2 + 2 * dy / 3) - 6 / scaleX, 12 / scaleY, scaleX, scaleY)

    End Sub

End Class

Public Class GraphicsHelicalSolidSquare
    Inherits Graphics2D
    Dim SSwidth As Single
    Dim hc As Single
    Dim Dgrout As Single
    Dim Dex As Single
    Dim ThEx As Single
    Dim D_RC As Single
    Dim N_RC_bar As Integer
    Dim D_RC_bar As Single
    Dim hc_RC As Single
    Dim pen As New System.Drawing.Pen(Brushes.Black, 1)
    Dim pen2 As New System.Drawing.Pen(Brushes.DimGray, 1)
    Dim dforscale As Single
    Dim backSteelBrush As New SolidBrush(Color.FromArgb(126, 126, 126))
    Dim frontSteelBrush As New SolidBrush(Color.FromArgb(102, 102, 102))

    ''' <summary>
    ''' Grout diameter, tube diameter and tube thickness default to 0, which makes draw skip those
    ''' parts.
    ''' </summary>
    Public Sub inputDrawdata(DforScale, SSwidth, Optional Dgrout = 0, Optional Dex = 0, Optional ThEx = 0)
        Me.SSwidth = SSwidth
        Me.hc = hc
        Me.Dgrout = Dgrout
        Me.Dex = Dex
        Me.ThEx = ThEx
        Me.dforscale = DforScale
    End Sub

    ''' <summary>
    ''' D_RC stays 0 until this is called, which keeps draw from drawing the reinforced-concrete
    ''' circle and its bars.
    ''' </summary>
    Public Sub inputDrawdata_RC(ByRef D_Rc As Single, ByRef hc_rc As Single, ByRef N_RC_bar As Integer, ByRef d_RC_bar As Single)
        Me.D_RC = D_Rc
        Me.hc_RC = hc_rc
        Me.N_RC_bar = N_RC_bar
        Me.D_RC_bar = d_RC_bar
    End Sub

    Public Overrides Sub draw()
        ' A length of dforscale fills 70% of the smaller canvas side: a 300 px height with
        ' dforscale 0.6 gives 350 px per unit.
        Dim ScaleX As Single = 0.7 * Math.Min(width, height) / dforscale
        ' ScaleY holds the model-unit gap between the figure's edge and half the canvas height,
        ' 150/350 - 0.3 ≈ 0.129 in that example; dimension rows sit at 0.25, 0.55 and 0.75 of it.
        Dim ScaleY As Single = (height / 2) / ScaleX - dforscale / 2
        Dim q As Integer
        Dim x As Double
        Dim y As Double

        If Dgrout > 0 Then
            drawFillCircle(pen, Brushes.LightGray, Dgrout, ScaleX, 0, 0)
            drawHorizontalDimensions(pen, -Dgrout / 2, Dgrout / 2, dforscale / 2 + ScaleY * 0.75, dforscale / 2 + ScaleY * 0.75, Math.Round(Dgrout, 2) & DesignSections(0).MyInfo.UnitL, ScaleX, ScaleX)

        End If
        If D_RC > 0 Then
            drawFillCircle(pen, Brushes.LightGray, D_RC, ScaleX, 0, 0)
            ' With grout present, its dimension already takes the 0.75 row, so the RC dimension
            ' moves to the mirrored row on the opposite side.
            Dim yRC As Single = If(Dgrout > 0, -(dforscale / 2 + ScaleY * 0.75), dforscale / 2 + ScaleY * 0.75)
            drawHorizontalDimensions(pen, -D_RC / 2, D_RC / 2, yRC, yRC, Math.Round(D_RC, 2) & DesignSections(0).MyInfo.UnitL, ScaleX, ScaleX)

            ' draw bars
            For q = 0 To N_RC_bar - 1
                ' Bars sit on radius D_RC/2 - hc_RC at equal angles from the +y axis; four bars
                ' land at (0,r), (r,0), (0,-r) and (-r,0), and none are drawn when N_RC_bar is 0.
                x = (D_RC / 2 - hc_RC) * (Math.Sin(q * 2 * Math.PI / N_RC_bar))
                y = (D_RC / 2 - hc_RC) * (Math.Cos(q * 2 * Math.PI / N_RC_bar))
                drawFillCircle(pen, Brushes.SlateGray, D_RC_bar, ScaleX, x, y)
            Next

        End If

        ' The square is drawn after the circles so it covers their centres, and the tube comes
        ' after the square so it shows on top.
        drawFillRectangular(pen, frontSteelBrush, SSwidth, SSwidth, ScaleX, ScaleX, 0, 0)
        drawHorizontalDimensions(pen, -SSwidth / 2, SSwidth / 2, dforscale / 2 + ScaleY * 0.25, dforscale / 2 + ScaleY * 0.25, Math.Round(SSwidth, 2) & DesignSections(0).MyInfo.UnitL, ScaleX, ScaleX)
        If Dex > 0 Then
            drawfillPipe(pen, Brushes.Gray, Dex, ThEx, ScaleX, 0, 0)
            drawHorizontalDimensions(pen, -Dex / 2, Dex / 2, dforscale / 2 + ScaleY * 0.55, dforscale / 2 + ScaleY * 0.55, Math.Round(Dex, 2) & DesignSections(0).MyInfo.UnitL, ScaleX, ScaleX)
        End If

        drawCg(0, 0) ' ترسیم محور مختصات
    End Sub
End Class
