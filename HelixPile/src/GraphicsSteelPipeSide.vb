' Draws a lengthwise view of a circular pipe segment: filled rectangles of height DL for the pipe
' (width Dpipe), the optional grout (width D) and the optional casing (width Dex), with a dashed
' section cut marked A and A'. inputDrawdata stores the lengths, scale factors and widths and
' computes MaxDiameter, and draw reads all of these, so the call order is inputDrawdata, then
' draw. The cut is shown only if the point at fraction pointofaxis of L lies within the segment
' that starts at li and is DL long.
Partial Public Class GraphicsSteelPipeSide : Inherits Graphics2D

    Public SteelIdI As Int32

    Public Dpipe As Single
    Public tf As Single

    'structural facing
    Public HasGrouting As Boolean
    Public D As Single 'diameter
    Public hc As Single 'concrete cover
    Public hasReinforcement As Boolean
    Public Nlong As Single 'number of longitudinal reinforcement
    Public Dlong As Single 'diameter of longitudinal reinforcement
    Public Nbundle As Single
    'external casing
    Public externalcasing As Boolean = False
    Public tfex As Single
    Public Dex As Single

    Public scalex As Single
    Public scaley As Single
    Public L As Single 'pile length
    Public DL As Single 'Pile length of the External casing
    Public li As Single 'starting of reinforcement

    ''' <summary>
    ''' The cut's drawn y value is -L/2 + pointofaxis*L; 0.5 puts it at the middle of the pile, y =
    ''' 0.
    ''' </summary>
    Public pointofaxis As Single 'proportion of the point at which is calculated passive reaction companing with the length of p

    Dim MaxDiameter As Single

    Private pen As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Brushes.Black, 1.0F)

    Private dashPen As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Color.Black, 1.0F)

    ''' <summary>
    ''' Untyped arguments are converted with CSng and CBool. Grout and casing fields change only
    ''' when their flags are true, so they may carry over from a previous call.
    ''' </summary>
    Public Sub inputDrawdata(Pilelength, DL, Li, pointofaxis, Dpipe, tf, hasgrouting, D, externalcasing, tfex, dex, scaleX, ScaleY)

        Me.scalex = CSng(scaleX)
        Me.scaley = CSng(ScaleY)
        Me.L = CSng(Pilelength)
        Me.DL = CSng(DL)
        Me.li = CSng(Li)
        Me.pointofaxis = CSng(pointofaxis)
        Dim dashvalues As Single() = {5, 5}
        ' An equal 5-on, 5-off pattern applied to the pen used for every section-cut line.
        dashPen.DashPattern = dashvalues

        Me.tf = CSng(tf)
        Me.Dpipe = CSng(Dpipe)

        Me.HasGrouting = CBool(hasgrouting)
        If CBool(hasgrouting) Then
            Me.D = CSng(D)
            Me.hc = hc
        End If

        Me.externalcasing = CBool(externalcasing)
        If CBool(externalcasing) Then
            Me.tfex = CSng(tfex)
            Me.Dex = CSng(dex)
        End If

        ' The largest of the grout, pipe and casing widths, used to size the cut line.
        MaxDiameter = Math.Max(Me.D, Math.Max(Me.Dpipe, Me.Dex))

    End Sub

    ''' <summary>
    ''' All three rectangles share the vertical offset L/2 - li - DL/2. For L = 12, li = 3 and DL =
    ''' 6 this is 0. Grout and casing are painted after the pipe body.
    ''' </summary>
    Public Overrides Sub draw()

        '----------PILE REPRESENTATION----------

        drawFillRectangular(pen, System.Drawing.Brushes.Gray, Dpipe, DL, scalex, scaley, 0, L / 2 - li - DL / 2)

        'grouting material
        If D > 0 And HasGrouting = True Then
            drawFillRectangular(pen, System.Drawing.Brushes.LightGray, D, DL, scalex, scaley, 0, L / 2 - li - DL / 2)
        End If

        'external casing
        If tfex > 0 And externalcasing = True Then
            drawFillRectangular(pen, System.Drawing.Brushes.Gray, Dex, DL, scalex, scaley, 0, L / 2 - li - DL / 2)
        End If

        ' The test passes when L - pointofaxis*L is between li and li + DL inclusive. For L = 12,
        ' li = 3 and DL = 6, a pointofaxis of 0.4 gives 7.2, which is inside 3..9; 0.9 gives 1.2,
        ' which is outside, so nothing is drawn.
        If L - pointofaxis * L >= li And L - pointofaxis * L <= li + DL Then

            ' Half of the leftover horizontal space in model units. With Midwidth 150, MaxDiameter
            ' 0.5 and scalex 200 it is (300 - 100)/2/200 = 0.5, so the line reaches ±0.5.
            Dim epo As Single = (Midwidth * 2 - MaxDiameter * scalex) / 2 / scalex

            ' The same leftover-space figure along the pile length, using L and scaley; epof/2 is
            ' the tick length.
            Dim epof As Single = (Midheight * 2 - L * scaley) / 2 / scaley

            ' Equal y values make this the horizontal cut line. The next two calls add the
            ' vertical end ticks at its left and right ends.
            drawline(dashPen, -(MaxDiameter / 2 + epo / 2), MaxDiameter / 2 + epo / 2, -L / 2 + pointofaxis * L, -L / 2 + pointofaxis * L, Me.scalex, Me.scaley)
            drawline(dashPen, -(MaxDiameter / 2 + epo / 2), -(MaxDiameter / 2 + epo / 2), -L / 2 + pointofaxis * L, -L / 2 + pointofaxis * L + epof / 2, Me.scalex, Me.scaley)
            drawline(dashPen, MaxDiameter / 2 + epo / 2, MaxDiameter / 2 + epo / 2, -L / 2 + pointofaxis * L, -L / 2 + pointofaxis * L + epof / 2, Me.scalex, Me.scaley)

            ' 4/scalex and 12/scaley convert small pixel offsets into model units, keeping the
            ' label spacing constant on screen.
            drawtext("A", -(MaxDiameter / 2 + epo / 2) - 4 / Me.scalex, -L / 2 + pointofaxis * L + epof / 2 + 12 / Me.scaley, Me.scalex, Me.scaley)
            drawtext("A'", MaxDiameter / 2 + epo / 2 - 4 / Me.scalex, -L / 2 + pointofaxis * L + epof / 2 + 12 / Me.scaley, Me.scalex, Me.scaley)

        End If
    End Sub

End Class
