''' <summary>
''' Draws the cross-section of a hollow square pile on the panel inherited from Graphics2D. The
''' layers are an optional grout disc, an optional reinforced-concrete disc with its ring of bars,
''' the four wall plates and an optional outer pipe, all centred on the origin, and each layer gets
''' a horizontal dimension row. draw reads only the fields, so callers must call inputDrawdata, plus
''' inputDrawdata_RC for the concrete case, before rendering. A zero grout, concrete or outer-pipe
''' diameter leaves that layer out.
''' </summary>
Public Class GraphicsHelicalHollowSquare
    Inherits Graphics2D
    ''' <summary>
    ''' Outer width of the square section; the wall plates, their edge lines and the bottom
    ''' dimension row all derive from it.
    ''' </summary>
    Dim SSwidth As Single
    Dim hc As Single
    Dim Dgrout As Single
    Dim Dex As Single
    Dim ThEx As Single
    Dim D_RC As Single
    Dim N_RC_bar As Integer
    Dim D_RC_bar As Single
    ''' <summary>
    ''' Cover to the bar centres; the bars sit on a circle of radius D_RC/2 - hc_RC.
    ''' </summary>
    Dim hc_RC As Single
    Dim pen As New System.Drawing.Pen(System.Drawing.Brushes.Black, 1)
    Dim pen2 As New System.Drawing.Pen(System.Drawing.Brushes.DimGray, 1)
    ''' <summary>
    ''' Largest outer size among all layers; draw sizes the scale so this size spans 70% of the
    ''' smaller panel side.
    ''' </summary>
    Dim dforscale As Single
    Dim backSteelBrush As New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(126, 126, 126))
    Dim frontSteelBrush As New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(102, 102, 102))
    Dim th As Single
    Sub inputDrawdata(ByVal DforScale, ByVal SSwidth, ByVal th, Optional ByVal Dgrout = 0, Optional ByVal Dex = 0, Optional ByVal ThEx = 0)
        Me.SSwidth = SSwidth
        Me.hc = hc
        Me.Dgrout = Dgrout
        Me.Dex = Dex
        Me.ThEx = ThEx
        Me.dforscale = DforScale
        Me.th = th
    End Sub
    Sub inputDrawdata_RC(ByRef D_Rc As Single, ByRef hc_rc As Single, ByRef N_RC_bar As Integer, ByRef d_RC_bar As Single)
        Me.D_RC = D_Rc
        Me.hc_RC = hc_rc
        Me.N_RC_bar = N_RC_bar
        Me.D_RC_bar = d_RC_bar
    End Sub

    Overrides Sub draw()
        Dim scaleUsed As Single
        Dim shiftscreen As Single
        ' Example: a 400 by 300 panel with dforscale 100 gives 0.7 * 300 / 100 = 2.1 pixels per
        ' unit.
        scaleUsed = 0.7 * Math.Min(width, height) / dforscale
        ' Free margin in model units between the largest shape and the panel edge; in the example
        ' this is 150 / 2.1 - 50 ≈ 21.4. Dimension rows are placed at fractions of it so they
        ' never overlap the figure.
        shiftscreen = height / 2 / (scaleUsed) - dforscale / 2

        ' Grout is painted first, so the concrete disc, the wall and the pipe drawn later lie on
        ' top of it. Its label uses the outermost row, at 3/4 of the margin.
        If Dgrout > 0 Then
            drawFillCircle(pen, Brushes.LightGray, Dgrout, scaleUsed, 0, 0)
            drawHorizontalDimensions(pen, -Dgrout / 2, Dgrout / 2, dforscale / 2 + shiftscreen * 3 / 4, dforscale / 2 + shiftscreen * 3 / 4, Math.Round(Dgrout, 2) & MOD_3D_Project.DesignSections(0).MyInfo.UnitL, scaleUsed, scaleUsed)
        End If

        If D_RC > 0 Then
            drawFillCircle(pen, Brushes.LightGray, D_RC, scaleUsed, 0, 0)
            ' With grout also present, this row goes on the opposite side so the two labels stay apart.
            Dim yRC As Single = If(Dgrout > 0, -(dforscale / 2 + shiftscreen * 3 / 4), dforscale / 2 + shiftscreen * 3 / 4)
            ' The row uses the same 3/4 offset as grout, flipped in sign only when grout exists.
            drawHorizontalDimensions(pen, -D_RC / 2, D_RC / 2, yRC, yRC, Math.Round(D_RC, 2) & MOD_3D_Project.DesignSections(0).MyInfo.UnitL, scaleUsed, scaleUsed)
            Dim i As Integer
            Dim x, y As Double
            ' Bars are evenly spaced, and the angle is measured from the y axis starting at i = 0.
            ' For N_RC_bar = 4 and radius r, the centres are (0,r), (r,0), (0,-r) and (-r,0). When
            ' the count is zero, the loop does not run.
            For i = 0 To N_RC_bar - 1
                x = (D_RC / 2 - hc_RC) * Math.Sin(i * 2 * Math.PI / N_RC_bar)
                y = (D_RC / 2 - hc_RC) * Math.Cos(i * 2 * Math.PI / N_RC_bar)
                drawFillCircle(pen, Brushes.SlateGray, D_RC_bar, scaleUsed, x, y)
            Next
        End If

        '*** The wall *****
        drawFillRectangular(pen, Brushes.Gray, SSwidth, th, scaleUsed, scaleUsed, 0, -(SSwidth / 2 - th / 2))
        ' The top and bottom plates span the full width and are centred th/2 inside the outer
        ' edge. SSwidth 10 and th 1 put them at y = ±4.5.
        drawFillRectangular(pen, Brushes.Gray, SSwidth, th, scaleUsed, scaleUsed, 0, (SSwidth / 2 - th / 2))

        ' The side plates are only SSwidth - 2*th tall (8 in the example), so they fill just the
        ' gap between the top and bottom plates.
        drawFillRectangularNB(pen, Brushes.Gray, th, SSwidth - 2 * th, scaleUsed, scaleUsed, -(SSwidth / 2 - th / 2), 0)
        drawFillRectangularNB(pen, Brushes.Gray, th, SSwidth - 2 * th, scaleUsed, scaleUsed, (SSwidth / 2 - th / 2), 0)
        ' Each of these four calls passes one x twice and then the inner y span, drawing the outer
        ' and inner vertical edges of the side plates at ±SSwidth/2 and ±(SSwidth/2 - th).
        drawline(pen, -SSwidth / 2, -SSwidth / 2, -(SSwidth / 2 - th), (SSwidth / 2 - th), scaleUsed, scaleUsed)
        drawline(pen, -(SSwidth / 2 - th), -(SSwidth / 2 - th), -(SSwidth / 2 - th), (SSwidth / 2 - th), scaleUsed, scaleUsed)
        drawline(pen, SSwidth / 2, SSwidth / 2, -(SSwidth / 2 - th), (SSwidth / 2 - th), scaleUsed, scaleUsed)
        drawline(pen, (SSwidth / 2 - th), (SSwidth / 2 - th), -(SSwidth / 2 - th), (SSwidth / 2 - th), scaleUsed, scaleUsed)
        '*** Dimensions ***
        drawHorizontalDimensions(pen, -SSwidth / 2, SSwidth / 2, dforscale / 2 + shiftscreen * 1 / 4, dforscale / 2 + shiftscreen * 1 / 4, Math.Round(SSwidth, 2) & MOD_3D_Project.DesignSections(0).MyInfo.UnitL, scaleUsed, scaleUsed)
        ' The outer pipe is painted after the wall. Its row sits at 0.55 of the margin, between
        ' the wall row (1/4) and the grout row (3/4).
        If Dex > 0 Then
            drawfillPipe(pen, Brushes.Gray, Dex, ThEx, scaleUsed, 0, 0)
            drawHorizontalDimensions(pen, -Dex / 2, Dex / 2, dforscale / 2 + shiftscreen * 0.55, dforscale / 2 + shiftscreen * 0.55, Math.Round(Dex, 2) & MOD_3D_Project.DesignSections(0).MyInfo.UnitL, scaleUsed, scaleUsed)
        End If
        ' Marks the origin, where the wall, discs and pipe are all centred.
        drawCg(0, 0)
    End Sub
End Class
