' Draws a side view of a steel tubular pile segment. inputDrawdata stores the dimensions, scale
' factors and flags, and draw reads only those fields, so inputDrawdata must run first. draw fills
' rectangles for the pile, then the grouting and the external casing when enabled. When the axis
' point falls inside the segment, it adds a dashed A–A' section marker.
Imports System.Drawing.Drawing2D
Partial Public Class GraphicsSteelTubularSide
    Inherits Graphics2D

    Public SteelIdI As Integer
    Public B As Single
    Public H As Single
    Public tb As Single
    Public th As Single

    Public HasGrouting As Boolean
    Public D As Single
    Public hc As Single

    Public hasReinforcement As Boolean
    Public Nlong, Dlong, Nbundle As Single

    Public externalcasing As Boolean = False
    Public tfex, Dex As Single

    Public scalex As Single
    Public scaley As Single

    Public L As Single
    Public DL As Single
    Public li As Single
    Public pointofaxis As Single

    Private MaxDiameter As Single

    Private pen As Pen = New Pen(Brushes.Black, 1)
    Private dashPen As Pen = New Pen(Color.Black, 1)

    Public Sub inputDrawdata(Pilelength, DL, Li, pointofaxis, H, th, B, tb, hasgrouting, D, externalcasing, tfex, dex, scaleX, ScaleY)
        Me.scalex = scaleX
        Me.scaley = ScaleY

        Me.L = Pilelength
        Me.DL = DL
        Me.li = Li
        Me.pointofaxis = pointofaxis

        ' Dashes are 5 on and 5 off, scaled by the pen width of 1.
        Dim dashValues As Single() = {5, 5}
        dashPen.DashPattern = dashValues

        Me.H = H
        Me.B = B
        Me.th = th
        Me.tb = tb

        Me.HasGrouting = hasgrouting

        If hasgrouting Then
            Me.D = D
            hc = hc
        End If

        Me.externalcasing = externalcasing
        If externalcasing Then
            Me.tfex = tfex
            Me.Dex = dex
        End If

        ' The widest of grout, tube and casing sets the marker's span; D and Dex keep values from
        ' an earlier call when their flags are now false.
        MaxDiameter = Math.Max(Me.D, Math.Max(Me.H, Me.Dex))
    End Sub


    Public Overrides Sub draw()
        'draw pile
        drawFillRectangular(pen, Brushes.Gray, H, DL, scalex, scaley, 0, L / 2 - li - DL / 2)

        'draw grouting
        If D > 0 And HasGrouting Then
            ' The centre y, L/2 - li - DL/2, matches the pile rectangle; for example, L=10, li=2
            ' and DL=4 give 1.
            drawFillRectangular(pen, Brushes.LightGray, D, DL, scalex, scaley, 0, L / 2 - li - DL / 2)
        End If

        'draw external casing or larssen
        If tfex > 0 And externalcasing Then
            drawFillRectangular(pen, Brushes.Gray, Dex, DL, scalex, scaley, 0, L / 2 - li - DL / 2)
        End If

        'draw point of axis
        If L - pointofaxis * L >= li And L - pointofaxis * L <= li + DL Then
            ' Half the spare canvas width in model units; for example, Midwidth 200, MaxDiameter 1
            ' and scalex 100 give (400-100)/2/100 = 1.5.
            Dim offsetPixelsX As Single = (Midwidth * 2 - MaxDiameter * scalex) / 2 / scalex
            Dim offsetPixelsY As Single = (Midheight * 2 - L * scaley) / 2 / scaley

            drawline(dashPen, -(MaxDiameter / 2 + offsetPixelsX / 2), MaxDiameter / 2 + offsetPixelsX / 2, -L / 2 + pointofaxis * L, -L / 2 + pointofaxis * L, scalex, scaley)

            ' Vertical end ticks at both ends of the dashed line.
            drawline(dashPen, -(MaxDiameter / 2 + offsetPixelsX / 2), -(MaxDiameter / 2 + offsetPixelsX / 2), -L / 2 + pointofaxis * L, -L / 2 + pointofaxis * L + offsetPixelsY / 2, scalex, scaley)
            drawline(dashPen, MaxDiameter / 2 + offsetPixelsX / 2, MaxDiameter / 2 + offsetPixelsX / 2, -L / 2 + pointofaxis * L, -L / 2 + pointofaxis * L + offsetPixelsY / 2, scalex, scaley)

            ' The 4 and 12 pixel label nudges are divided by the scale to become model units.
            drawtext("A", -(MaxDiameter / 2 + offsetPixelsX / 2) - 4 / scalex, -L / 2 + pointofaxis * L + offsetPixelsY / 2 + 12 / scaley, scalex, scaley)
            drawtext("A'", MaxDiameter / 2 + offsetPixelsX / 2 - 4 / scalex, -L / 2 + pointofaxis * L + offsetPixelsY / 2 + 12 / scaley, scalex, scaley)
        End If
    End Sub

End Class
