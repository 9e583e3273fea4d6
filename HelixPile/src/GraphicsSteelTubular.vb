' Draws the cross-section of a rectangular hollow section of outer size B by H, centred at the
' origin, built from two flange strips of thickness tb and two web strips of thickness th. An
' optional grout disc, a bar ring and a casing ring are drawn behind it. inputDrawdata stores the
' dimensions and computes maxDiameter. draw derives one scale from it, so the calls must come in
' that order. Nothing is drawn unless H, th, tb and B are all positive.
Partial Public Class GraphicsSteelTubular : Inherits Graphics2D
    Public SteelIdI As Int32

    Public H As Single
    Public th As Single
    Public tb As Single
    Public B As Single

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
    Dim maxDiameter As Single

    Private pen As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Brushes.Black, 1.0F)
    Private pen2 As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Brushes.DimGray, 1.0F)

    ''' <summary>
    ''' Grout, reinforcement and casing fields are overwritten only when their flags are true, so
    ''' otherwise earlier values remain.
    ''' </summary>
    Public Sub inputDrawdata(H, th, B, tb, hasgrouting, D, hc, hasreinforcement, nlong, along, nbundle, externalcasing, tfex, dex)
        Me.H = CSng(H)
        Me.th = CSng(th)
        Me.B = CSng(B)
        Me.tb = CSng(tb)

        Me.HasGrouting = CBool(hasgrouting)
        If CBool(hasgrouting) Then
            Me.D = CSng(D)
            Me.hc = CSng(hc)
        End If

        Me.hasReinforcement = CBool(hasreinforcement)
        If CBool(hasreinforcement) Then
            Me.Nlong = CSng(nlong)
            ' Converts bar area into diameter; an area of 201.06 gives 16.
            Me.Dlong = Math.Sqrt(4 * along / Math.PI)
        End If
        Me.Nbundle = CSng(nbundle)

        Me.externalcasing = CBool(externalcasing)
        If CBool(externalcasing) Then
            Me.tfex = CSng(tfex)
            Me.Dex = CSng(dex)
        End If

        ' The largest of the grout, height, casing and width values sets the uniform scale in
        ' draw.
        maxDiameter = Math.Max(Me.D, Math.Max(Me.H, Math.Max(Dex, Me.B)))
    End Sub

    ''' <summary>
    ''' The scale 0.7*min(width, height)/maxDiameter puts the largest dimension at 70% of the
    ''' shorter control side.
    ''' </summary>
    Public Overrides Sub draw()

        '----------PILE REPRESENTATION----------

        Dim scale As Single = 0.7 * Math.Min(Me.width, Me.height) / maxDiameter

        'grouting material
        If Me.H > 0 And Me.th > 0 And Me.tb > 0 And Me.B > 0 Then
            If Me.HasGrouting = True And Me.D > 0 Then
                drawFillCircle(pen, System.Drawing.Brushes.LightGray, Me.D, scale, 0, 0)

            End If

            'reinforcement
            If Me.hc <> 0 And Me.hasReinforcement = True Then
                ' A guide circle of diameter D - hc + Dlong touches the outer edges of the bars,
                ' whose centres lie on radius (D - hc)/2.
                drawCircle(pen2, Me.D - Me.hc + Me.Dlong, scale, 0, 0)
                Dim ypos As Single
                Dim xpos As Single
                Dim theta As Single
                ' With Nlong = 0 the loop does not run. With 3 bars, theta is 0°, 120° and 240°.
                For i As Single = 1 To Me.Nlong

                    theta = 2 * Math.PI * (i - 1) / Me.Nlong
                    ypos = (Me.D - Me.hc) / 2 * Math.Sin(theta) 'y coordinate for each i index = 1, 2 , 3
                    xpos = (Me.D - Me.hc) / 2 * Math.Cos(theta)

                    drawFillCircle(pen, System.Drawing.Brushes.Black, Me.Dlong, scale, ypos, xpos) 'drawfillcircle ( pen object, color, diameter and coordinates)

                Next

            End If

            'external casing
            If Me.externalcasing = True And Me.Dex > 0 Then
                drawfillPipe(pen, System.Drawing.Brushes.Gray, Me.Dex, Me.tfex, scale, 0, 0)
            End If

            'tubular section
            drawFillRectangular(pen, System.Drawing.Brushes.Gray, B, tb, scale, scale, 0, -(H / 2 - tb / 2))
            drawFillRectangular(pen, System.Drawing.Brushes.Gray, B, tb, scale, scale, 0, H / 2 - tb / 2)
            ' The webs fill only the clear height H - 2*tb between the flanges and are centred at
            ' x = ±(B/2 - th/2). With B = 100 and th = 8 that is ±46, and with the figures above
            ' the webs are 180 tall.
            drawFillRectangularNB(pen, System.Drawing.Brushes.Gray, th, H - 2 * tb, scale, scale, -(B / 2 - th / 2), 0)
            drawFillRectangularNB(pen, System.Drawing.Brushes.Gray, th, H - 2 * tb, scale, scale, B / 2 - th / 2, 0)

            ' These four lines redraw the web edges at x = ±B/2 and ±(B/2 - th), for example ±50
            ' and ±42, over the clear height -(H/2 - tb)..(H/2 - tb), after the web fills are
            ' painted.
            drawline(pen, -(B / 2), -(B / 2), -(H / 2 - tb), H / 2 - tb, scale, scale)
            drawline(pen, -(B / 2 - th), -(B / 2 - th), -(H / 2 - tb), H / 2 - tb, scale, scale)
            drawline(pen, B / 2, B / 2, -(H / 2 - tb), H / 2 - tb, scale, scale)
            drawline(pen, B / 2 - th, B / 2 - th, -(H / 2 - tb), H / 2 - tb, scale, scale)

            ' Called at the origin, the point around which all the strips are placed.
            Me.drawCg(0, 0)


        End If
    End Sub
End Class
