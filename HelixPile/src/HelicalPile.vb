''' <summary>
''' Draws a side view of a helical pile. It shows the shaft, the plates, an optional grout block, an
''' optional top piece and inner bar, a dashed section cut labelled A–A', and two length dimensions.
''' GraphicsHelicalSolidSquareSide draws a solid shaft. GraphicsHelicalPipeSide draws a hollow one
''' with wall hc. In both, inputDrawdata must run first: it copies sizes and scales into fields and
''' turns each plate into a drawn diameter, tilt, thickness and position. draw then reads only those
''' fields, passing model-unit sizes and positions with scaleX and scaleY to the inherited drawing
''' helpers.
''' </summary>
Public Class GraphicsHelicalSolidSquareSide
    Inherits Graphics2D

    Dim hc As Single 'ENSPESIYALI KALINLIK hc ( YE AIT DEGER)
    Dim Dgrout, Lgrout As Single
    Dim Dex, Thex, Lex, Drein As Single
    Dim Lfree, Lfix As Single


    ''' <summary>
    ''' Total pile length, Lfix + Lfree; draw places everything between -L/2 and L/2, with 0 at
    ''' mid-length.
    ''' </summary>
    Dim L As Single

    '' FOR SECTION PROPERTIES
    Dim pointOfAxis As Single

    'pens & colors & fonts
    Dim pen As New Pen(Brushes.Black, 1), Thinpen As New Pen(Brushes.Black, 0.1), dashPen As New Pen(Color.Black, 1)


    Dim backSteelBrush As New SolidBrush(Color.FromArgb(126, 126, 126))
    Dim frontSteelBrush As New SolidBrush(Color.FromArgb(102, 102, 102))

    Dim SThinPen As New Pen(Brushes.Black, 0.1)

    ''' <summary>
    ''' Width of the solid shaft, filled as one rectangle over the full length L.
    ''' </summary>
    Dim SSwidth As Single

    Dim scaleX, scaleY As Single

    ''' <summary>
    ''' Filled by inputDrawdata; the arrays get Nhelix + 1 slots and slot 0 stays unused because
    ''' both loops run from 1.
    ''' </summary>
    Dim HelicalNum As Integer 'SETTIR
    Dim helicalThickness() As Single 'SETTIR
    Dim helicalSpacing() As Single 'SETTIR
    Dim helicalDiameter() As Single 'SETTIR
    Dim helicalTheta() As Single 'SETTIR

    Public Sub inputDrawdata(SSWidth, Lfree, Lfix, pointofaxis, Dgrout, Lgrout, Dex, Thex, Lex, Drein, scaleX, scaleY, InitialOffset, ByRef MyPlates, Nhelix)

        Me.Lfree = Lfree
        Me.Lfix = Lfix


        L = Lfix + Lfree
        hc = hc

        Me.Dgrout = Dgrout
        Me.Lgrout = Lgrout

        Me.Dex = Dex
        Me.Drein = Drein
        Me.Thex = Thex
        Me.Lex = Lex
        Me.pointOfAxis = pointofaxis

        Me.SSwidth = SSWidth

        ' The dash pattern is applied here, so the section line is dashed only after inputDrawdata
        ' has run.
        Dim dashValues() As Single = {5, 5}
        dashPen.DashPattern = dashValues

        Me.scaleX = scaleX
        Me.scaleY = scaleY

        '***** For skirt

        Dim k As Single = 0
        ' Multiplies plate thickness and resolved diameter only; InitialOffset, S and the angle, a
        ' unit-free ratio, are used unconverted.
        Dim convDx As Double = GeneralInfo.convDX

        'skirt tuslamalar
        ReDim helicalThickness(Nhelix)
        ReDim helicalSpacing(Nhelix)
        ReDim helicalDiameter(Nhelix)
        ReDim helicalTheta(Nhelix)
        ' When MyPlates has an upper bound above 1, helix i reads MyPlates(i - 1); otherwise every
        ' helix reuses MyPlates(0). Nhelix 0 skips the loop and leaves HelicalNum 0, so draw shows
        ' no plates.
        For i = 1 To Nhelix
            helicalThickness(i) = convDx * MyPlates(k).Th
            ' Offsets accumulate from the bottom end: InitialOffset 0.5 and S of 1.5 give helices
            ' at 0.5, 2.0 and 3.5 above -L/2. The S of the plate read for helix 1 is never added.
            If i = 1 Then helicalSpacing(1) = InitialOffset Else helicalSpacing(i) = helicalSpacing(i - 1) + MyPlates(k).S
            ' The edge-on plate is the hypotenuse of Dh and half the pitch: Dh 0.3 and Pitch 0.08
            ' give sqrt(0.09 + 0.0016) ≈ 0.3027 before convDx.
            helicalDiameter(i) = convDx * Math.Sqrt((MyPlates(k).Dh ^ 2 + (MyPlates(k).Pitch / 2) ^ 2))
            ' Tilt of that hypotenuse in radians; the same example gives atan(0.04 / 0.3) ≈ 0.133.
            helicalTheta(i) = Math.Atan((MyPlates(k).Pitch / 2) / MyPlates(k).Dh)
            If UBound(MyPlates) > 1 Then
                k = k + 1
            End If
        Next


        HelicalNum = Nhelix
    End Sub

    Public Overrides Sub draw()


        ' The widest of shaft, grout and top piece sets how far the section and dimension lines
        ' stand from the axis.
        Dim maxValue As Single = Math.Max(Math.Max(SSwidth, Dgrout), Dex)

        ' Fills run back to front: this interior, the bar and the grout come before the shaft and
        ' helices, which paint over them. A zero Dex, Drein or Dgrout skips its part. Lex-high
        ' parts are centred at L/2 - Lex/2, filling the top Lex. Grout spans Lgrout to Lfix above
        ' -L/2: L 10, Lfix 6 and Lgrout 1 give height 5 centred at -1.5.
        If Dex <> 0 Then drawFillRectangular(Thinpen, backSteelBrush, Dex - 2 * Thex, Lex, scaleX, scaleY, 0, L / 2 - Lex / 2)

        'kare kiris kettigi
        If Drein <> 0 Then drawFillRectangular(Thinpen, Brushes.LightGray, Drein, Lex, scaleX, scaleY, 0, L / 2 - Lex / 2)

        'zemin enjeksiyonu gosterimi


        If Dgrout <> 0 Then drawFillRectangular(pen, Brushes.LightGray, Dgrout, Lfix - Lgrout, scaleX, scaleY, 0, -L / 2 + Lgrout + (Lfix - Lgrout) / 2)


        ' asagida boru ciziliyor
        'sectin bir griout ile ayni renk gostr


        drawFillRectangular(Thinpen, frontSteelBrush, SSwidth, L, scaleX, scaleY, 0, 0)

        ' Drawn after the shaft so they overlay it, each centred on the axis at its offset above
        ' -L/2 and five times its converted thickness.
        For i = 1 To HelicalNum
            drawFillQuad(SThinPen, backSteelBrush, helicalDiameter(i), 5 * helicalThickness(i), helicalTheta(i), scaleX, scaleY, 0, -L / 2 + helicalSpacing(i))
        Next

        'yatay boru


        If Dex <> 0 Then
            ' Side walls of the top piece go over the shaft, each centred Thex/2 inside ±Dex/2.
            drawFillRectangular(Thinpen, backSteelBrush, Thex, Lex, scaleX, scaleY, -Dex / 2 + Thex / 2, L / 2 - Lex / 2)
            drawFillRectangular(Thinpen, backSteelBrush, Thex, Lex, scaleX, scaleY, +Dex / 2 - Thex / 2, L / 2 - Lex / 2)
        End If

        'section for draw


        Dim xhoriz_1 As Single = Midwidth
        ' Doubling the inherited midpoints and removing the scaled drawing size leaves spare room,
        ' halved per side and divided back into model units.
        Dim yhorz_1 As Single = Midheight

        ' Midwidth 200, maxValue 0.5 and scaleX 400 give (400 - 200) / 2 / 400 = 0.25, so the cut
        ' line reaches 0.25 + 0.125 = 0.375 each side.
        Dim Xllimit As Single = (xhoriz_1 * 2 - maxValue * scaleX) / 2 / scaleX
        Dim Yllimit As Single = (yhorz_1 * 2 - L * scaleY) / 2 / scaleY

        ' The cut sits at L/2 - (1 - pointOfAxis) * L: pointOfAxis 1 puts it at the top, 0 at the
        ' bottom, and 0.3 with L 10 at -2. The next two lines drop vertical legs of Yllimit/2 from
        ' its ends.
        drawline(dashPen, -(maxValue / 2 + Xllimit / 2), maxValue / 2 + Xllimit / 2, L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L, scaleX, scaleY)
        drawline(dashPen, -(maxValue / 2 + Xllimit / 2), -(maxValue / 2 + Xllimit / 2), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L + Yllimit / 2, scaleX, scaleY)
        drawline(dashPen, (maxValue / 2 + Xllimit / 2), (maxValue / 2 + Xllimit / 2), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L + Yllimit / 2, scaleX, scaleY)

        ' Offsets divided by the scale stay fixed on screen: 4 left of each leg, 12 past its end.
        drawtext("A", -(maxValue / 2 + Xllimit / 2) - 4 / scaleX, L / 2 - (1 - pointOfAxis) * L + Yllimit / 2 + 12 / scaleY, scaleX, scaleY)
        drawtext("A'", (maxValue / 2 + Xllimit / 2) - 4 / scaleX, L / 2 - (1 - pointOfAxis) * L + Yllimit / 2 + 12 / scaleY, scaleX, scaleY)

        'bottom pile length
        drawline(pen, -(maxValue / 2 + 2 * Xllimit / 3), -(maxValue / 2 + 2 * Xllimit / 3), L / 2, L / 2 - (1 - pointOfAxis) * L / 2 + 8 / scaleY, scaleX, scaleY)
        ' This dimension runs from L/2 to the cut, broken at its midpoint by 8/scaleY each way for
        ' the label; L 10 and pointOfAxis 0.3 give 5 to -2, a break around 1.5 and the reading 7.
        drawline(pen, -(maxValue / 2 + 2 * Xllimit / 3), -(maxValue / 2 + 2 * Xllimit / 3), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L / 2 - 8 / scaleY, scaleX, scaleY)

        ' Ticks 6/scaleX either side mark both ends.
        drawline(pen, -(maxValue / 2 + 2 * Xllimit / 3) - 6 / scaleX, -(maxValue / 2 + 2 * Xllimit / 3) + 6 / scaleX, L / 2, L / 2, scaleX, scaleY)
        drawline(pen, -(maxValue / 2 + 2 * Xllimit / 3) - 6 / scaleX, -(maxValue / 2 + 2 * Xllimit / 3) + 6 / scaleX, L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L, scaleX, scaleY)

        ' The rounded value is turned into text and then given the length unit of the first design
        ' section.
        Dim sl As String = Math.Round((1 - pointOfAxis) * L, 2)
        drawtext(sl & DesignSections(0).MyInfo.UnitL, -(maxValue / 2 + 2 * Xllimit / 3) - 6 / scaleX, L / 2 - (1 - pointOfAxis) * L / 2 + 6 / scaleY, scaleX, scaleY)

        'top pile length
        drawline(pen, (maxValue / 2 + 2 * Xllimit / 3), (maxValue / 2 + 2 * Xllimit / 3), -L / 2, -0.2 * L / 2, scaleX, scaleY)
        ' The total-length line leaves a gap from -0.1L to 0.1L where the label is written at
        ' 12/scaleY.
        drawline(pen, (maxValue / 2 + 2 * Xllimit / 3), (maxValue / 2 + 2 * Xllimit / 3), L / 2, 0.2 * L / 2, scaleX, scaleY)
        drawline(pen, (maxValue / 2 + 2 * Xllimit / 3) - 6 / scaleX, (maxValue / 2 + 2 * Xllimit / 3) + 6 / scaleX, -L / 2, -L / 2, scaleX, scaleY)
        drawline(pen, (maxValue / 2 + 2 * Xllimit / 3) - 6 / scaleX, (maxValue / 2 + 2 * Xllimit / 3) + 6 / scaleX, L / 2, L / 2, scaleX, scaleY)

        Dim sll As String = Math.Round(L, 2)
        drawtext(sll & DesignSections(0).MyInfo.UnitL, (maxValue / 2 + 2 * Xllimit / 3) - 6 / scaleX, 12 / scaleY, scaleX, scaleY)


    End Sub

End Class

''' <summary>
''' Same layout as the solid class, but the shaft is a tube of outer width diameter and wall hc, and
''' annotation offsets are measured from diameter alone, not from Dgrout or Dex.
''' </summary>
Public Class GraphicsHelicalPipeSide
    Inherits Graphics2D

    Dim diameter As Single

    Dim hc As Single 'ENSPESIYALI KALINLIK hc ( YE AIT DEGER)
    Dim Dgrout, Lgrout As Single
    Dim Dex, Thex, Lex, Drein As Single
    Dim Lfree, Lfix As Single


    Dim L As Single

    '' FOR SECTION PROPERTIES
    Dim pointOfAxis As Single

    'pens & colors & fonts
    Dim pen As New Pen(Brushes.Black, 1), Thinpen As New Pen(Brushes.Black, 0.3), SThinPen As New Pen(Brushes.Black, 0.1), dashPen As New Pen(Color.Black, 1)

    Dim backSteelBrush As New SolidBrush(Color.FromArgb(126, 126, 126))
    Dim frontSteelBrush As New SolidBrush(Color.FromArgb(102, 102, 102))

    Dim scaleX, scaleY As Single


    Dim HelicalNum As Integer 'SETTIR
    Dim helicalThickness() As Single 'SETTIR
    Dim helicalSpacing() As Single 'SETTIR
    Dim helicalDiameter() As Single 'SETTIR
    Dim helicalTheta() As Single 'SETTIR

    Public Sub inputDrawdata(diameter, Lfree, Lfix, pointofaxis, hc, Dgrout, Lgrout, Dex, Thex, Lex, Drein, ScaleX, ScaleY, InitialOffset, ByRef MyPlates, Nhelix)

        Me.Lfree = Lfree
        Me.Lfix = Lfix


        L = Lfix + Lfree
        ' Wall thickness: the interior is diameter - 2 * hc wide and each wall hc wide.
        Me.hc = hc

        Me.Dgrout = Dgrout
        Me.Lgrout = Lgrout

        Me.Dex = Dex
        Me.Drein = Drein
        Me.Thex = Thex
        Me.Lex = Lex
        Me.pointOfAxis = pointofaxis

        Me.diameter = diameter

        Dim dashValues() As Single = {5, 5}
        dashPen.DashPattern = dashValues

        Me.scaleX = ScaleX
        Me.scaleY = ScaleY
        '***** For skirt
        Dim k As Single = 0
        Dim convDx As Double = GeneralInfo.convDX

        'skirt tuslamalar
        ReDim helicalThickness(Nhelix)
        ReDim helicalSpacing(Nhelix)
        ReDim helicalDiameter(Nhelix)
        ReDim helicalTheta(Nhelix)
        ' Same plate conversion and cumulative spacing as the solid class.
        For i = 1 To Nhelix
            helicalThickness(i) = convDx * MyPlates(k).Th
            If i = 1 Then helicalSpacing(1) = InitialOffset Else helicalSpacing(i) = helicalSpacing(i - 1) + MyPlates(k).S
            helicalDiameter(i) = convDx * Math.Sqrt((MyPlates(k).Dh ^ 2 + (MyPlates(k).Pitch / 2) ^ 2))
            helicalTheta(i) = Math.Atan((MyPlates(k).Pitch / 2) / MyPlates(k).Dh)
            If UBound(MyPlates) > 1 Then
                k = k + 1
            End If
        Next

        HelicalNum = Nhelix
    End Sub

    Public Overrides Sub draw()

        'yatay boru
        drawFillRectangular(Thinpen, backSteelBrush, diameter - 2 * hc, L, scaleX, scaleY, 0, 0)

        ' The interior is filled first, then top piece, bar and grout, then the walls, and the
        ' helices last so they overlay walls and side pieces.
        If Dex <> 0 Then drawFillRectangular(Thinpen, backSteelBrush, Dex - 2 * Thex, Lex, scaleX, scaleY, 0, L / 2 - Lex / 2)


        'kare kiris kettigi
        If Drein <> 0 Then drawFillRectangular(Thinpen, Brushes.LightGray, Drein, Lex, scaleX, scaleY, 0, L / 2 - Lex / 2)


        'zemin enjeksiyonu gosterimi
        If Dgrout <> 0 Then drawFillRectangular(pen, Brushes.LightGray, Dgrout, Lfix - Lgrout, scaleX, scaleY, 0, -L / 2 + Lgrout + (Lfix - Lgrout) / 2)


        ' asagida boru ciziliyor
        'sectin bir griout ile ayni renk gostr

        drawFillRectangular(Thinpen, frontSteelBrush, hc, L, scaleX, scaleY, -diameter / 2 + hc / 2, 0)
        ' Walls are centred hc/2 inside the outer edge: diameter 0.2 and hc 0.01 put them at
        ' ±0.095 around an interior 0.18 wide.
        drawFillRectangular(Thinpen, frontSteelBrush, hc, L, scaleX, scaleY, diameter / 2 - hc / 2, 0)


        'sectin bir griout ile ayni renk gostr

        If Dex <> 0 Then
            drawFillRectangular(Thinpen, backSteelBrush, Thex, Lex, scaleX, scaleY, -Dex / 2 + Thex / 2, L / 2 - Lex / 2)
            drawFillRectangular(Thinpen, backSteelBrush, Thex, Lex, scaleX, scaleY, +Dex / 2 - Thex / 2, L / 2 - Lex / 2)
        End If


        For i = 1 To HelicalNum
            drawFillQuad(SThinPen, backSteelBrush, helicalDiameter(i), 5 * helicalThickness(i), helicalTheta(i), scaleX, scaleY, 0, -L / 2 + helicalSpacing(i))
        Next

        'section for draw
        Dim xhoriz_1 As Single = Midwidth
        Dim yhorz_1 As Single = Midheight

        ' Spare room here is found from diameter in place of the widest part.
        Dim Xllimit As Single = (xhoriz_1 * 2 - diameter * scaleX) / 2 / scaleX
        Dim Yllimit As Single = (yhorz_1 * 2 - L * scaleY) / 2 / scaleY

        drawline(dashPen, -(diameter / 2 + Xllimit / 2), diameter / 2 + Xllimit / 2, L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L, scaleX, scaleY)
        drawline(dashPen, -(diameter / 2 + Xllimit / 2), -(diameter / 2 + Xllimit / 2), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L + Yllimit / 2, scaleX, scaleY)
        drawline(dashPen, (diameter / 2 + Xllimit / 2), (diameter / 2 + Xllimit / 2), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L + Yllimit / 2, scaleX, scaleY)

        drawtext("A", -(diameter / 2 + Xllimit / 2) - 4 / scaleX, L / 2 - (1 - pointOfAxis) * L + Yllimit / 2 + 12 / scaleY, scaleX, scaleY)
        drawtext("A'", (diameter / 2 + Xllimit / 2) - 4 / scaleX, L / 2 - (1 - pointOfAxis) * L + Yllimit / 2 + 12 / scaleY, scaleX, scaleY)

        'bottom pile length
        drawline(pen, -(diameter / 2 + 2 * Xllimit / 3), -(diameter / 2 + 2 * Xllimit / 3), L / 2, L / 2 - (1 - pointOfAxis) * L / 2 + 8 / scaleY, scaleX, scaleY)
        drawline(pen, -(diameter / 2 + 2 * Xllimit / 3), -(diameter / 2 + 2 * Xllimit / 3), L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L / 2 - 8 / scaleY, scaleX, scaleY)

        drawline(pen, -(diameter / 2 + 2 * Xllimit / 3) - 6 / scaleX, -(diameter / 2 + 2 * Xllimit / 3) + 6 / scaleX, L / 2, L / 2, scaleX, scaleY)
        drawline(pen, -(diameter / 2 + 2 * Xllimit / 3) - 6 / scaleX, -(diameter / 2 + 2 * Xllimit / 3) + 6 / scaleX, L / 2 - (1 - pointOfAxis) * L, L / 2 - (1 - pointOfAxis) * L, scaleX, scaleY)

        Dim sl As String = Math.Round((1 - pointOfAxis) * L, 2)
        drawtext(sl & DesignSections(0).MyInfo.UnitL, -(diameter / 2 + 2 * Xllimit / 3) - 6 / scaleX, L / 2 - (1 - pointOfAxis) * L / 2 + 6 / scaleY, scaleX, scaleY)

        'top pile length
        drawline(pen, (diameter / 2 + 2 * Xllimit / 3), (diameter / 2 + 2 * Xllimit / 3), -L / 2, -0.2 * L / 2, scaleX, scaleY)
        drawline(pen, (diameter / 2 + 2 * Xllimit / 3), (diameter / 2 + 2 * Xllimit / 3), L / 2, 0.2 * L / 2, scaleX, scaleY)
        drawline(pen, (diameter / 2 + 2 * Xllimit / 3) - 6 / scaleX, (diameter / 2 + 2 * Xllimit / 3) + 6 / scaleX, -L / 2, -L / 2, scaleX, scaleY)
        drawline(pen, (diameter / 2 + 2 * Xllimit / 3) - 6 / scaleX, (diameter / 2 + 2 * Xllimit / 3) + 6 / scaleX, L / 2, L / 2, scaleX, scaleY)

        Dim sll As String = Math.Round(L, 2)
        drawtext(sll & DesignSections(0).MyInfo.UnitL, (diameter / 2 + 2 * Xllimit / 3) - 6 / scaleX, 12 / scaleY, scaleX, scaleY)

    End Sub

End Class
