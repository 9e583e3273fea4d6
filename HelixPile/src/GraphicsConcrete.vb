' Renders pile sketches through three Graphics2D subclasses: GraphicsConcreteRec draws a
' rectangular concrete cross-section, GraphicsConcreteRecSide draws a side strip with a section
' cut and length dimensions, and GraphicsSteelCirc draws a circular steel pipe section. Each class
' works in two steps: inputDrawdata copies caller values into fields, then the draw override reads
' those fields, derives a scale from the panel size, and paints fills, bars and dimension lines
' with inherited helpers. inputDrawdata must run before draw, because draw uses nothing else.
' Shapes are painted back to front, so later fills cover earlier ones.
Imports DeepEx
Imports ZedGraph

Public Class GraphicsConcreteRec
    Inherits Graphics2D

    Public W As single
    Public H As single
    ''' <summary>
    ''' hcH and hcW act as per-face offsets: draw subtracts each twice from H and W to get the inner
    ''' outline and to place the rebar rows.
    ''' </summary>
    Public hcH As Single
    Public hcW As Single
    Public NlongTop As Single
    Public NlongBottom As Single
    Public NlongLeft As Single
    Public NlongRight As Single
    Public DlongTop As Single
    Public DlongBottom As Single
    Public DlongRight As Single
    Public DlongLeft As Single
    Public Atrans As Single
    Public Strans As Single
    Public Nstirrups As Integer
    Dim hasexternalcasing As Boolean
    Dim tfex As Single

    Dim pen As New Pen(Brushes.Black, 1)
    Dim pen2 As New Pen(Brushes.DimGray, 1)


    Dim positionedBeams As List(Of PositionedSteelBeam)

    Dim userreinforcement As List(Of ReinforcementLayer)
    Private hasBeams As Boolean
    Private hasUserRebars As Boolean
    Dim prestress As PrestressParameters

    ''' <summary>
    ''' Parameters carry no types, so they bind late. The beam list and rebar list are stored only
    ''' when their flags are true, and draw reads them only under the same flags.
    ''' </summary>
    Sub inputDrawdata(W, H, hcW, hcH, DlongTop, DlongBottom, DlongLeft, DlongRight, nlongTop, NlongBottom, NlongLeft, NlongRight, Nstirrups, ByRef PositionedSteelBeams, ByRef hasSteelBeams, ByRef hasUserReinforcement, ByRef ReinforcementLayers, ByRef PRS)
        Me.W = W
        Me.H = H
        Me.hcW = hcW
        Me.hcH = hcH
        prestress = PRS
        Me.DlongTop = DlongTop
        Me.DlongBottom = DlongBottom
        Me.DlongLeft = DlongLeft
        Me.DlongRight = DlongRight
        Me.NlongTop = nlongTop
        Me.NlongBottom = NlongBottom
        Me.NlongLeft = NlongLeft
        Me.NlongRight = NlongRight
        Me.Nstirrups = Nstirrups
        hasBeams = hasSteelBeams
        hasUserRebars = hasUserReinforcement
        If hasSteelBeams Then positionedBeams = PositionedSteelBeams
        If hasUserReinforcement Then userreinforcement = ReinforcementLayers
    End Sub

    Public Overrides Sub draw()

        ' The factor is 70% of the tighter fit, so the section leaves a margin on its limiting
        ' side. For example, width 400, height 300, W 2 and H 1 give min(200, 300) = 200, so
        ' scaleL is 140.
        Dim scaleL As Single = 0.7 * Math.Min(width / W, height / H)

        If W > 0 And H > 0 Then drawFillRectangular(pen, Brushes.LightGray, W, H, scaleL, scaleL, 0, 0)

        ' The inner outline and the rebars appear only for PrestressType 0 or 2 and only when the
        ' offsets are not negative.
        If (prestress.PrestressType = 2 Or prestress.PrestressType = 0) AndAlso ' i.e. section type is rec or t-sect
       W > 0 And H > 0 AndAlso hcH >= 0 And hcW >= 0 Then
            '' Draw  Internal supports
            If Nstirrups = 2 Then
                drawRectangular(pen, Brushes.LightGray, W - 2 * hcW, H - 2 * hcH, scaleL, scaleL, 0, 0)
            Else
                drawRectangular(pen, Brushes.LightGray, W - 2 * hcW, H - 2 * hcH, scaleL, scaleL, 0, 0)
                drawRectangular(pen, Brushes.LightGray, (W - 2 * hcW) / 3, H - 2 * hcH, scaleL, scaleL, 0, 0)
            End If

            'draw long reinf.  top
            If hasUserRebars Then
                ' A user layer places bars from (X1,Y1) toward (X2,Y2) with a step of span/nBars,
                ' so the last bar stops one step short of the end point. For example, X1=0, X2=1
                ' and nBars=4 give 0, 0.25, 0.5 and 0.75.
                For i As Integer = 1 To userreinforcement.Count
                    For j As Integer = 1 To userreinforcement(i - 1).nBars
                        Dim a As Single = userreinforcement(i - 1).X1 + (j - 1) / userreinforcement(i - 1).nBars * (userreinforcement(i - 1).X2 - userreinforcement(i - 1).X1)
                        Dim b As Single = userreinforcement(i - 1).Y1 + (j - 1) / userreinforcement(i - 1).nBars * (userreinforcement(i - 1).Y2 - userreinforcement(i - 1).Y1)


                        drawFillCircle(pen, Brushes.Black, userreinforcement(i - 1).R.D, scaleL, a, b)
                    Next ' j
                Next 'i
            Else
                Dim d As Single = DlongTop
                Dim NRebar As Single = NlongTop   'number of rebars for eg top flange
                ' With two or more bars, the centres run evenly from -(W/2-hcW-d/2) to
                ' +(W/2-hcW-d/2), so the outer bars touch the inner outline. For example, W=1,
                ' hcW=0.05, d=0.02 and 3 bars give x = -0.44, 0 and 0.44. A single bar sits at
                ' x=0.
                For i As Single = 1 To NRebar
                    If NlongTop > 1 Then
                        drawFillCircle(pen, Brushes.Black, d, scaleL, -(W / 2 - hcW - d / 2) + (i - 1) / (NlongTop - 1) * (W - 2 * hcW - d), (H / 2 - hcH - d / 2))
                    End If
                    If NlongTop = 1 Then
                        drawFillCircle(pen, Brushes.Black, d, scaleL, 0, (H / 2 - hcH - d / 2))
                    End If
                Next

                'draw long reinf. bottom
                d = DlongBottom
                NRebar = NlongBottom    '   number of rebars for eg top flange
                For i As Single = 1 To NRebar
                    If NlongBottom > 1 Then
                        drawFillCircle(pen, Brushes.Black, d, scaleL, -(W / 2 - hcW - d / 2) + (i - 1) / (NlongBottom - 1) * (W - 2 * hcW - d), -(H / 2 - hcH - d / 2))
                    End If
                    If NlongBottom = 1 Then
                        drawFillCircle(pen, Brushes.Black, d, scaleL, 0, -(H / 2 - hcH - d / 2))
                    End If
                Next

                'draw long reinf. left web
                d = DlongLeft
                NRebar = NlongLeft   '   number of rebars for eg top flange
                ' Side bars use i/(N+1), which leaves out the corner positions already taken by
                ' the top and bottom rows. For example, 2 bars sit at 1/3 and 2/3 of the inner
                ' height span.
                For i As Single = 1 To NRebar
                    If NlongLeft > 1 Then
                        drawFillCircle(pen, Brushes.Black, d, scaleL, -(W / 2 - hcW - d / 2), -(H / 2 - hcH - d / 2) + i / (NlongLeft + 1) * (H - 2 * hcH - d))
                    End If
                    If NlongLeft = 1 Then
                        drawFillCircle(pen, Brushes.Black, d, scaleL, -(W / 2 - hcW - d / 2), 0)
                    End If
                Next

                'draw long reinf. Right web
                d = DlongRight
                NRebar = NlongRight   '   number of rebars for eg top flange
                For i As Single = 1 To NRebar
                    If NlongRight > 1 Then
                        drawFillCircle(pen, Brushes.Black, d, scaleL, W / 2 - hcW - d / 2, -(H / 2 - hcH - d / 2) + i / (NlongRight + 1) * (H - 2 * hcH - d))
                    End If
                    If NlongRight = 1 Then
                        drawFillCircle(pen, Brushes.Black, d, scaleL, W / 2 - hcW - d / 2, 0)
                    End If
                Next
            End If
        End If

        'Reinforcement

        If hasBeams Then
            ' Steel beams are drawn whatever the prestress type, and they come after the rebars,
            ' so they paint over them.
            For i As Integer = 1 To positionedBeams.Count
                drawSteelBeam(positionedBeams(i - 1), Brushes.Gray, pen, scaleL, scaleL)
            Next
        End If

        ' Type 2 gets both the rebars above and the prestress bars. The bar diameter comes from
        ' the shared Project3D table, indexed by PrestressBarIndex.
        If prestress.PrestressType = 2 Or prestress.PrestressType = 1 Then   ''circular or recttangular or tsect
            Dim D_stand As Double = Project3D.PrestressedReinforcements(prestress.PrestressBarIndex).R.D
            Select Case prestress.PrestressBarLayout
                Case 0 ''circular
                    drawCircle(pen2, prestress.PrestressBar_D, scaleL, 0, 0)
                    For i = 1 To prestress.PrestressSet_NbarsX
                        ' Bars are spaced evenly by angle, starting at the top, because sine gives
                        ' x and cosine gives y. The radius is (PrestressBar_D - D_stand/2)/2. For
                        ' example, 0.5 and 0.02 give a radius of 0.245.
                        Dim Angle As Single = (2 * Math.PI) * (i - 1) / (prestress.PrestressSet_NbarsX)
                        Dim x As Single = (prestress.PrestressBar_D - D_stand / 2) / 2 * Math.Sin(Angle)
                        Dim y As Single = (prestress.PrestressBar_D - D_stand / 2) / 2 * Math.Cos(Angle)
                        drawFillCircle(pen, Brushes.Magenta, D_stand, scaleL, x, y)
                    Next
                Case 1 ''rectangular and 1 d
                    drawRectangular(pen, Brushes.LightGray, prestress.PrestressBar_D, prestress.PrestressBar_D, scaleL, scaleL, 0, 0)
                    ' The square layout puts NbarsX bars on each of the four sides. This loop
                    ' draws the bottom and top rows, and the next one draws the left and right
                    ' columns, so the corner bars come from both loops.
                    For i = 0 To prestress.PrestressSet_NbarsX - 1
                        Dim x As Single = -(prestress.PrestressBar_D - D_stand / 2) / 2 + (prestress.PrestressBar_D - D_stand / 2) * i / (prestress.PrestressSet_NbarsX - 1)
                        Dim y As Single = -(prestress.PrestressBar_D - D_stand / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, D_stand, scaleL, x, y)
                        y = (prestress.PrestressBar_D - D_stand / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, D_stand, scaleL, x, y)
                    Next
                    For i = 0 To prestress.PrestressSet_NbarsX - 1
                        Dim y As Single = -(prestress.PrestressBar_D - D_stand / 2) / 2 + (prestress.PrestressBar_D - D_stand / 2) * i / (prestress.PrestressSet_NbarsX - 1)
                        Dim x As Single = -(prestress.PrestressBar_D - D_stand / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, D_stand, scaleL, x, y)
                        x = (prestress.PrestressBar_D - D_stand / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, D_stand, scaleL, x, y)
                    Next
                Case 2 ''rectangular and 2 d
                    drawRectangular(pen, Brushes.LightGray, prestress.PrestressBar_D, prestress.PrestressBar_B, scaleL, scaleL, 0, 0)
                    ' The rectangle uses PrestressBar_D across and PrestressBar_B up. Top and
                    ' bottom rows include the corners, while the NbarsY side bars use i/(N+1) and
                    ' stay between them.
                    For i = 0 To prestress.PrestressSet_NbarsX - 1
                        Dim x As Single = -(prestress.PrestressBar_D - D_stand / 2) / 2 + (prestress.PrestressBar_D - D_stand / 2) * i / (prestress.PrestressSet_NbarsX - 1)
                        Dim y As Single = -(prestress.PrestressBar_B - D_stand / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, D_stand, scaleL, x, y)
                        y = (prestress.PrestressBar_B - D_stand / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, D_stand, scaleL, x, y)
                    Next
                    For i = 1 To prestress.PrestressSet_NbarsY
                        Dim y As Single = -(prestress.PrestressBar_B - D_stand / 2) / 2 + (prestress.PrestressBar_B - D_stand / 2) * i / (prestress.PrestressSet_NbarsY + 1)
                        Dim x As Single = -(prestress.PrestressBar_D - D_stand / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, D_stand, scaleL, x, y)
                        x = (prestress.PrestressBar_D - D_stand / 2) / 2
                        drawFillCircle(pen, Brushes.Magenta, D_stand, scaleL, x, y)
                    Next
                Case 3 ''TIRES
                    ' Strands follow the same stepping as the user rebar layers, so the last
                    ' strand stops one step short of (X2,Y2).
                    For j As Integer = 1 To prestress.PrestressStrands.Count
                        For i As Integer = 1 To prestress.PrestressStrands(j - 1).nBars
                            'define x
                            Dim x As Single = prestress.PrestressStrands(j - 1).X1 + (i - 1) / prestress.PrestressStrands(j - 1).nBars * (prestress.PrestressStrands(j - 1).X2 - prestress.PrestressStrands(j - 1).X1)
                            Dim y As Single = prestress.PrestressStrands(j - 1).Y1 + (i - 1) / prestress.PrestressStrands(j - 1).nBars * (prestress.PrestressStrands(j - 1).Y2 - prestress.PrestressStrands(j - 1).Y1)


                            drawFillCircle(pen, Brushes.Magenta, prestress.PrestressStrands(j - 1).R.D, scaleL, x, y)
                        Next
                    Next
            End Select
        End If

        Dim maxdim As Single = Math.Max(W, H)
        ' definedOffset is the free space above the section in model units. Dimension lines sit at
        ' 25% and 75% of it past maxdim/2. For example, height 300, scaleL 140 and H 1 give
        ' 150/140 - 0.5 ≈ 0.571.
        Dim definedOffset As Single = height / 2 / scaleL - H / 2
        drawHorizontalDimensions(pen, -W / 2, W / 2, maxdim / 2 + definedOffset * 0.75, maxdim / 2 + definedOffset * 0.75, Math.Round(W, 2) & DesignSections(0).MyInfo.UnitD, scaleL, scaleL)
        ' The inner row at 25% shows the two offsets and the inner width, W - 2*hcW, side by side.
        ' The overall width sits at the outer 75% row.
        drawHorizontalDimensions(pen, W / 2 - hcW, W / 2, maxdim / 2 + definedOffset * 0.25, maxdim / 2 + definedOffset * 0.25, Math.Round(hcW, 2) & DesignSections(0).MyInfo.UnitD, scaleL, scaleL)
        drawHorizontalDimensions(pen, -W / 2 + hcW, -W / 2, maxdim / 2 + definedOffset * 0.25, maxdim / 2 + definedOffset * 0.25, Math.Round(hcW, 2) & DesignSections(0).MyInfo.UnitD, scaleL, scaleL)
        drawHorizontalDimensions(pen, -W / 2 + hcW, W / 2 - hcW, maxdim / 2 + definedOffset * 0.25, maxdim / 2 + definedOffset * 0.25, Math.Round(W - 2 * hcW, 2) & DesignSections(0).MyInfo.UnitD, scaleL, scaleL)
        drawHorizontalDimensions(pen, -W / 2, W / 2, maxdim / 2 + definedOffset * 0.75, maxdim / 2 + definedOffset * 0.75, Math.Round(W, 2) & DesignSections(0).MyInfo.UnitD, scaleL, scaleL)


        ' The height dimension sits halfway into the free space to the right of the section.
        Dim definedOffset2 As Single = width / 2 / scaleL - W / 2
        drawVerticalDimensions(pen, W / 2 + definedOffset2 * 0.5, W / 2 + definedOffset2 * 0.5, -H / 2, H / 2, Math.Round(H, 2) & DesignSections(0).MyInfo.UnitD, scaleL, scaleL)
        ' The centroid mark appears only when no user-defined rebar layers are present.
        If Not hasUserRebars Then drawCg(0, 0)
    End Sub
End Class

Public Class GraphicsConcreteRecSide
    Inherits Graphics2D

    Private W As Single
    Private L As Single
    Private DL As Single
    Private axisPoint As Single
    Dim pen As New Pen(Brushes.Black, 1)

    Dim dashPen As New Pen(Color.Black, 1)
    Dim liLevel, scaleVert, scaleX As Single

    ''' <summary>
    ''' The dash pattern is set here rather than in draw, giving 5-on/5-off dashes scaled by pen
    ''' width. Unlike the other classes, both scales come from the caller.
    ''' </summary>
    Sub inputDrawdata(ByVal W, PileLength, ByVal DL, ByVal pointofaxis, Li, scaleX, ScaleY)

        Me.L = PileLength
        Me.DL = DL
        axisPoint = pointofaxis
        Me.W = W
        Dim dashValues As Single() = {5, 5}
        dashPen.DashPattern = dashValues
        liLevel = Li

        scaleVert = ScaleY
        Me.scaleX = scaleX
    End Sub
    Public Overrides Sub draw()

        ' The vertical axis puts the pile top at L/2. Centring the strip at L/2 - liLevel - DL/2
        ' puts its top edge at depth liLevel and its bottom at depth liLevel+DL.
        drawFillRectangular(pen, Brushes.LightGray, W, DL, scaleX, scaleVert, 0, L / 2 - liLevel - DL / 2)


        ' The cut depth from the top is (1-axisPoint)*L, and markers appear only when it falls
        ' inside the drawn strip. For example, L=10 and axisPoint=0.7 give depth 3, which lies
        ' within Li=2 to Li+DL=4.
        If L - axisPoint * L >= liLevel And L - axisPoint * L <= liLevel + DL Then
            ' testWidth and testheight are half the leftover panel margin, converted back to model
            ' units by dividing by the scale.
            Dim testWidth As Single = (Me.Midwidth * 2 - W * scaleX) / 2 / scaleX
            Dim testheight As Single = (Me.Midheight * 2 - L * scaleVert) / 2 / scaleVert
            Dim w1 As Single = W
            ' The cut line reaches testWidth/2 beyond each face. The next two lines raise ticks of
            ' testheight/2 at its ends.
            drawline(dashPen, -(w1 / 2 + testWidth / 2), (w1 / 2 + testWidth / 2), L / 2 - (1 - axisPoint) * L, L / 2 - (1 - axisPoint) * L, scaleX, scaleVert)
            drawline(dashPen, -(w1 / 2 + testWidth / 2), -(w1 / 2 + testWidth / 2), L / 2 - (1 - axisPoint) * L, L / 2 - (1 - axisPoint) * L + testheight / 2, scaleX, scaleVert)
            drawline(dashPen, (w1 / 2 + testWidth / 2), (w1 / 2 + testWidth / 2), L / 2 - (1 - axisPoint) * L, L / 2 - (1 - axisPoint) * L + testheight / 2, scaleX, scaleVert)
            ' Pixel offsets are divided by the scale so the labels keep a fixed screen distance
            ' from the ticks.
            drawtext("A", -(w1 / 2 + testWidth / 2) - 4 / scaleX, L / 2 - (1 - axisPoint) * L + testheight / 2 + 12 / scaleVert, scaleX, scaleVert)
            drawtext("A'", (w1 / 2 + testWidth / 2) - 4 / scaleX, L / 2 - (1 - axisPoint) * L + testheight / 2 + 12 / scaleVert, scaleX, scaleVert)

            ' The left dimension runs from the top to the cut in two segments, leaving an 8-pixel
            ' gap on each side of the midpoint for the length text.
            drawline(pen, -(w1 / 2 + 2 * testWidth / 3), -(w1 / 2 + 2 * testWidth / 3), L / 2, L / 2 - (1 - axisPoint) * L / 2 + 8 / scaleVert, scaleX, scaleVert)
            drawline(pen, -(w1 / 2 + 2 * testWidth / 3), -(w1 / 2 + 2 * testWidth / 3), L / 2 - (1 - axisPoint) * L, L / 2 - (1 - axisPoint) * L / 2 - 8 / scaleVert, scaleX, scaleVert)

            ' These are 6-pixel end ticks at the top and at the cut depth.
            drawline(pen, -(w1 / 2 + 2 * testWidth / 3) - 6 / scaleX, -(w1 / 2 + 2 * testWidth / 3) + 6 / scaleX, L / 2, L / 2, scaleX, scaleVert)
            drawline(pen, -(w1 / 2 + 2 * testWidth / 3) - 6 / scaleX, -(w1 / 2 + 2 * testWidth / 3) + 6 / scaleX, L / 2 - (1 - axisPoint) * L, L / 2 - (1 - axisPoint) * L, scaleX, scaleVert)

            drawtext(Math.Round((1 - axisPoint) * L, 2) & DesignSections(0).MyInfo.UnitL, -(w1 / 2 + 2 * testWidth / 3) - 6 / scaleX, L / 2 - (1 - axisPoint) * L / 2 + 6 / scaleVert, scaleX, scaleVert)

            ' The full-length dimension on the right stops at ±0.1L, leaving a central gap where
            ' the length text is drawn.
            drawline(pen, (w1 / 2 + 2 * testWidth / 3), (w1 / 2 + 2 * testWidth / 3), -L / 2, -0.2 * L / 2, scaleX, scaleVert)
            drawline(pen, (w1 / 2 + 2 * testWidth / 3), (w1 / 2 + 2 * testWidth / 3), L / 2, 0.2 * L / 2, scaleX, scaleVert)

            drawline(pen, (w1 / 2 + 2 * testWidth / 3) - 6 / scaleX, (w1 / 2 + 2 * testWidth / 3) + 6 / scaleX, -L / 2, -L / 2, scaleX, scaleVert)
            drawline(pen, (w1 / 2 + 2 * testWidth / 3) - 6 / scaleX, (w1 / 2 + 2 * testWidth / 3) + 6 / scaleX, L / 2, L / 2, scaleX, scaleVert)

            drawtext(Math.Round(L, 2) & DesignSections(0).MyInfo.UnitL, (w1 / 2 + 2 * testWidth / 3) - 6 / scaleX, 0 + 12 / scaleVert, scaleX, scaleVert)

        End If

    End Sub


End Class

Public Class GraphicsSteelCirc
    Inherits Graphics2D

    Public SteelIdI As Integer
    Public Dpipe As Single
    Public HasGrouting As Boolean
    Public D As Single
    Public hc As Single
    Public hasReinforcement As Boolean
    Public Nlong As Single
    Public Dlong As Single
    Public Nbundle As Single
    Public externalcasing As Boolean = False
    Public tfex As Single
    Public Dex As Single
    Dim maxDiameter As Single

    Dim pen As New Pen(Brushes.Black, 1)
    Dim pen2 As New Pen(Brushes.DimGray, 1)


    ''' <summary>
    ''' Grout diameter and offset are stored only with grouting, and casing values only with a
    ''' casing. Otherwise those fields keep earlier values or zero. The bar diameter comes from the
    ''' area as sqrt(4A/π), so A = 3.1416e-4 gives 0.02.
    ''' </summary>
    Sub inputDrawdata(ByVal Dpipe, ByVal hasgrouting, ByVal D, ByVal hc, ByVal hasreinforcement, ByVal nlong, ByVal along, ByVal nbundle, externalcasing, tfex, dex)
        Me.Dpipe = Dpipe
        Me.HasGrouting = hasgrouting
        If hasgrouting Then
            Me.D = D
            Me.hc = hc
        End If

        Me.hasReinforcement = hasreinforcement
        If hasreinforcement Then
            Me.Nlong = nlong
            Me.Dlong = Math.Sqrt(4 * along / Math.PI)
        End If

        Me.Nbundle = nbundle
        Me.externalcasing = externalcasing

        If externalcasing Then
            Me.tfex = tfex
            Me.Dex = dex
        End If

        ' The scale uses the largest of the grout, pipe and casing diameters, so the widest ring
        ' fits the panel.
        maxDiameter = Math.Max(Me.D, Math.Max(Me.Dpipe, Math.Max(Me.Dex, Me.Dpipe)))
    End Sub
    Public Overrides Sub draw()

        ' The largest diameter spans 70% of the smaller panel side.
        Dim scaleS As Single = 0.7 * Math.Min(width, height) / maxDiameter

        If Dpipe > 0 Then

            If HasGrouting And D > 0 Then drawFillCircle(pen, Brushes.LightGray, D, scaleS, 0, 0)

            If hc <> 0 And hasReinforcement Then

                ' Bar centres lie on radius (D-hc)/2, so this circle of diameter D-hc+Dlong passes
                ' through the outer edges of the bars.
                drawCircle(pen2, D - hc + Dlong, scaleS, 0, 0)
                Dim x, y, mani As Single
                ' Bars are spaced by angle from the top. For example, with 4 bars and radius r,
                ' the centres are (0,r), (r,0), (0,-r) and (-r,0).
                For i As Single = 1 To Nlong
                    mani = (2 * Math.PI) * (i - 1) / (Nlong)
                    x = (D - hc) / 2 * Math.Sin(mani)
                    y = (D - hc) / 2 * Math.Cos(mani)

                    drawFillCircle(pen, Brushes.Black, Dlong, scaleS, x, y)
                Next
            End If

            ' The casing comes before the pipe, so the pipe fill covers everything inside its own
            ' diameter.
            If externalcasing And Dex > 0 Then drawfillPipe(pen, Brushes.Gray, Dex, tfex, scaleS, 0, 0)

            drawFillCircle(pen, Brushes.Gray, Dpipe, scaleS, 0, 0)
            ' The centroid mark appears only when no ring of bars was requested.
            If Not hasReinforcement Then drawCg(0, 0)


        End If


    End Sub


End Class
