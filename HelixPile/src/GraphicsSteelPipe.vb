' Draws the cross-section of a circular pipe centred at the origin, with an optional grout disc, a
' ring of longitudinal bars inside it and an optional outer casing ring. inputDrawdata converts
' and stores the dimensions and computes maxDiameter. draw then derives one uniform scale from the
' control size and that diameter, so inputDrawdata has to run first. Shapes are painted in this
' order: grout, bars, casing and finally the pipe wall.
Partial Public Class GraphicsSteelPipe : Inherits Graphics2D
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
    Dim maxDiameter As Single

    Private pen As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Brushes.Black, 1.0F)
    Private pen2 As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Brushes.DimGray, 1.0F)

    ''' <summary>
    ''' Fields guarded by a flag (D and hc, Nlong and Dlong, tfex and Dex) are overwritten only when
    ''' that flag is true. Otherwise they keep earlier values, or 0.
    ''' </summary>
    Public Sub inputDrawdata(Dpipe, tf, hasgrouting, D, hc, hasreinforcement, nlong, along, nbundle, externalcasing, tfex, dex)

        Me.Dpipe = CSng(Dpipe)
        Me.tf = CSng(tf)

        Me.HasGrouting = CBool(hasgrouting)
        If CBool(hasgrouting) Then
            Me.D = CSng(D)
            Me.hc = CSng(hc)
        End If

        Me.hasReinforcement = CBool(hasreinforcement)
        If CBool(hasreinforcement) Then
            Me.Nlong = CSng(nlong)
            ' Converts the area of one bar into its diameter; an area of 314.16 gives
            ' sqrt(4*314.16/π) = 20.
            Me.Dlong = Math.Sqrt(4 * along / Math.PI)
        End If
        Me.Nbundle = CSng(nbundle)

        Me.externalcasing = CBool(externalcasing)
        If CBool(externalcasing) Then
            Me.tfex = CSng(tfex)
            Me.Dex = CSng(dex)
        End If

        ' The If expression keeps Dex out of the maximum unless the casing flag is set, so a Dex
        ' left from an earlier call does not shrink the drawing.
        maxDiameter = Math.Max(Me.D, Math.Max(If(Me.externalcasing, Me.Dex, 0.0F), Me.Dpipe))


    End Sub

    ''' <summary>
    ''' The scale is 0.7*min(width, height)/maxDiameter; with width 400, height 300 and maxDiameter
    ''' 600 it is 0.35, so the widest circle spans 210 pixels, 70% of the shorter side.
    ''' </summary>
    Public Overrides Sub draw()

        '----------PILE REPRESENTATION----------

        Dim scale As Single = 0.7 * Math.Min(Me.width, Me.height) / maxDiameter

        'grouting material
        If Me.Dpipe > 0 And Me.tf > 0 Then
            ' This whole block is skipped when the pipe diameter or wall thickness is not
            ' positive, including the centre mark.
            If Me.HasGrouting = True And Me.D > 0 Then
                drawFillCircle(pen, System.Drawing.Brushes.LightGray, Me.D, scale, 0, 0)
            End If

            'reinforcement
            If Me.hc <> 0 And Me.hasReinforcement = True Then
                ' Outer guide circle for the bars. With D = 600, hc = 50 and Dlong = 20, bar
                ' centres lie at radius 275, their outer edges at 285, and this circle has
                ' diameter 570.
                drawCircle(pen2, Me.D - Me.hc + Me.Dlong, scale, 0, 0)
                Dim ypos As Single
                Dim xpos As Single
                Dim theta As Single
                ' The counter is a Single. Nlong = 0 runs no iterations, so theta never divides by
                ' zero, and Nlong = 4 places bars at 0°, 90°, 180° and 270°.
                For i As Single = 1 To Me.Nlong

                    theta = 2 * Math.PI * (i - 1) / Me.Nlong
                    ' Bar centres lie on radius (D - hc)/2; for D = 600 and hc = 50 that is 275.
                    ypos = (Me.D - Me.hc) / 2 * Math.Sin(theta) 'y coordinate for each i index = 1, 2 , 3
                    xpos = (Me.D - Me.hc) / 2 * Math.Cos(theta)

                    drawFillCircle(pen, System.Drawing.Brushes.Black, Me.Dlong, scale, ypos, xpos) 'drawfillcircle ( pen object, color, diameter and coordinates)

                Next

            End If

            'external casing
            If Me.externalcasing = True And Me.Dex > 0 Then
                drawfillPipe(pen, System.Drawing.Brushes.Gray, Me.Dex, Me.tfex, scale, 0, 0)
            End If


            'pipe
            drawfillPipe(pen, System.Drawing.Brushes.Gray, Me.Dpipe, Me.tf, scale, 0, 0)

            ' Called with the origin, the point around which every shape above is placed.
            Me.drawCg(0, 0)


        End If
    End Sub

End Class
