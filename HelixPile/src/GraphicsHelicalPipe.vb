''' <summary>
''' Draws the cross-section of a helical pipe pile centred at the origin: an optional grout disc, an
''' optional reinforced cage with a ring of bars, the steel pipe and an optional external pipe, each
''' with a dimension line, then a centroid mark. inputDrawdata sets the pipe geometry and the
''' reference size used for scaling, while inputDrawdata_RC sets the cage. Any part whose diameter
''' is not positive is skipped. The painting order lets the pipes overlay the concrete.
''' </summary>
Public Class GraphicsHelicalPipe
    Inherits Graphics2D

    Dim diameter As Single
    Dim hc As Single
    Dim Dgrout As Single
    Dim Dex As Single
    Dim ThEx As Single
    'data for helicoidal Rc
    Dim D_RC As Single
    Dim N_RC_bar As Integer
    Dim D_RC_bar As Single
    Dim hc_RC As Single

    Dim pen As New Pen(Brushes.Black, 1)
    Dim pen2 As New Pen(Brushes.DimGray, 1)

    ''' <summary>
    ''' The reference size for the scale and for the dimension-row spacing, independent of which
    ''' parts are actually drawn.
    ''' </summary>
    Dim dforscale As Single

    Sub inputDrawdata(DforScale, diameter, hc, Optional Dgrout = 0, Optional Dex = 0, Optional ThEx = 0)
        Me.diameter = diameter
        Me.hc = hc
        Me.Dgrout = Dgrout
        Me.Dex = Dex
        Me.ThEx = ThEx
        Me.dforscale = DforScale
    End Sub
    ''' <summary>
    ''' The parameters are declared ByRef but are only read.
    ''' </summary>
    Sub inputDrawdata_RC(ByRef D_Rc As Single, ByRef hc_rc As Single, ByRef N_RC_bar As Integer, ByRef d_RC_bar As Single)
        Me.D_RC = D_Rc
        Me.hc_RC = hc_rc
        Me.N_RC_bar = N_RC_bar
        Me.D_RC_bar = d_RC_bar
    End Sub
    Overrides Sub draw()

        Dim Scale As Single
        ' The section fills 70% of the smaller drawing side: scale = 0.7·min(width,
        ' height)/dforscale.
        Scale = 0.7 * Math.Min(width, height) / dforscale

        Dim li As Single
        li = (height / 2) / Scale - dforscale / 2

        'draw reinforced Concrete
        If Dgrout > 0 Then
            drawFillCircle(pen, Brushes.LightGray, Dgrout, Scale, 0, 0)
            drawHorizontalDimensions(pen, -Dgrout / 2, Dgrout / 2, dforscale / 2 + (li) * 0.75, dforscale / 2 + (li) * 0.75, Math.Round(Dgrout, 2) & DesignSections(0).MyInfo.UnitL, Scale, Scale)
        End If
        'draw helicoidal reinforcement
        If D_RC > 0 Then
            drawFillCircle(pen, Brushes.LightGray, D_RC, Scale, 0, 0)
            ' The cage dimension moves to the mirror row below the section when the grout
            ' dimension already occupies the upper 75% row.
            Dim yRC As Single = If(Dgrout > 0, -(dforscale / 2 + (li) * 0.75), dforscale / 2 + (li) * 0.75)
            drawHorizontalDimensions(pen, -D_RC / 2, D_RC / 2, yRC, yRC, Math.Round(D_RC, 2) & DesignSections(0).MyInfo.UnitL, Scale, Scale)
            Dim x, y As Double
            'draw longitudinal bars
            For i = 0 To N_RC_bar - 1
                ' Bar centres lie at radius D_RC/2 − hc_RC, spaced 2π/N_RC_bar apart from the
                ' positive y axis. Six bars give steps of 60°.
                x = (D_RC / 2 - hc_RC) * Math.Sin(i * 2 * Math.PI / N_RC_bar)
                y = (D_RC / 2 - hc_RC) * Math.Cos(i * 2 * Math.PI / N_RC_bar)
                drawFillCircle(pen, Brushes.SlateGray, D_RC_bar, Scale, x, y)
            Next
        End If


        'draw pipe
        If Me.diameter > 0 Then
            drawfillPipe(pen, Brushes.Gray, diameter, hc, Scale, 0, 0)
            ' The pipe and external-pipe dimensions use the 25% and 55% rows, so they do not
            ' overlap the 75% row.
            drawHorizontalDimensions(pen, -diameter / 2, diameter / 2, dforscale / 2 + (li) * 0.25, dforscale / 2 + (li) * 0.25, Math.Round(Me.diameter, 2) & DesignSections(0).MyInfo.UnitL, Scale, Scale)
        End If

        'draw external pipe
        If Me.Dex > 0 Then
            drawfillPipe(pen, Brushes.Gray, Me.Dex, Me.ThEx, Scale, 0, 0)
            drawHorizontalDimensions(pen, -Dex / 2, Dex / 2, dforscale / 2 + (li) * 0.55, dforscale / 2 + (li) * 0.55, Math.Round(Me.Dex, 2) & DesignSections(0).MyInfo.UnitL, Scale, Scale)
        End If

        'draw baricentric axis
        drawCg(0, 0)
    End Sub


End Class
