''' <summary>
''' Draws 2D figures such as steel beam sections, pipes, octagons, caissons, rectangles, circles,
''' dimension lines and axes into an off-screen GDI+ buffer, then copies that buffer onto a target
''' surface. define must run before anything else: it binds myBuffer, either a buffer passed in or
''' one allocated from the current BufferedGraphicsContext for the control, and records the
''' control's size and half-size. Most drawing methods map model coordinates to pixels as X =
''' Midwidth + scale·x and Y = Midheight − scale·y, so the model origin sits at the control centre
''' and model y points up. rendering clears the buffer, calls the overridable draw hook (empty
''' here), then renders the buffer. RenderInPicture and clearBackGround perform those steps on their
''' own.
''' </summary>
Public Class lining2DGraphics
    ''' <summary>
    ''' Process-wide buffer context from BufferedGraphicsManager, used only when define allocates a
    ''' buffer itself.
    ''' </summary>
    Friend currentContext As BufferedGraphicsContext = BufferedGraphicsManager.Current
    ''' <summary>
    ''' Stays Nothing until define runs. Every drawing method writes through myBuffer.Graphics, so
    ''' calling any of them earlier fails on a null reference.
    ''' </summary>
    Friend myBuffer As BufferedGraphics
    Friend backgroundcolor As Color
    ''' <summary>
    ''' width and height are the control's size in pixels. Midwidth and Midheight are the pixel
    ''' position of the model origin, which sits at the centre of the control.
    ''' </summary>
    Friend width As Single, height As Single, Midwidth As Single, Midheight As Single
    ''' <summary>
    ''' True when myBuffer was supplied by the caller through define rather than allocated here.
    ''' </summary>
    Friend PredefinedBuff As Boolean
    ''' <summary>
    ''' Binds the buffer and captures the control's geometry. The arguments are late-bound Objects,
    ''' so illustrationObject must expose CreateGraphics, DisplayRectangle, width and height at run
    ''' time. With predefinedBuffFlag True, PredefinedBuffer must be a BufferedGraphics; the default
    ''' of 0 would not convert.
    ''' </summary>
    Public Sub define(ByRef illustrationObject As Object, ByRef backgroundcolor As Object, Optional ByVal predefinedBuffFlag As Object = False, Optional ByRef PredefinedBuffer As Object = 0)
        PredefinedBuff = predefinedBuffFlag
        If PredefinedBuff = True Then
            myBuffer = PredefinedBuffer
        Else
            ' The new buffer is sized to the control's DisplayRectangle, so anything drawn outside
            ' that area is clipped.
            myBuffer = currentContext.Allocate(illustrationObject.CreateGraphics(), illustrationObject.DisplayRectangle)
        End If
        width = illustrationObject.width
        height = illustrationObject.height
        ' A 400 × 300 control gives Midwidth 200 and Midheight 150, so model point (0,0) lands at
        ' pixel (200,150).
        Midwidth = width / 2
        Midheight = height / 2
        Me.backgroundcolor = backgroundcolor
        ' Antialiasing is set on whichever buffer was chosen, so a caller-supplied buffer's
        ' Graphics is changed as well. All later drawing on it is smoothed.
        Me.myBuffer.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
    End Sub

    ''' <summary>
    ''' Full repaint cycle. The clear comes first so the draw hook starts on a blank background, and
    ''' the render comes last so the target only ever receives a finished frame.
    ''' </summary>
    Public Sub rendering(ByVal graphics As Object)
        myBuffer.Graphics.Clear(backgroundcolor)
        draw()
        myBuffer.Render(graphics)
    End Sub

    ''' <summary>
    ''' Copies the current buffer contents as they are, without clearing or redrawing. Callers that
    ''' drew directly through the primitives use this to show their result.
    ''' </summary>
    Public Sub RenderInPicture(ByVal graphics As Object)
        myBuffer.Render(graphics)
    End Sub

    ''' <summary>
    ''' Wipes the buffer to the colour given to define, leaving it ready for a new set of primitive
    ''' calls.
    ''' </summary>
    Public Sub clearBackGround()
        myBuffer.Graphics.Clear(backgroundcolor)
    End Sub


    ''' <summary>
    ''' Hook called by rendering between clear and render. The base version draws nothing.
    ''' </summary>
    Public Overridable Sub draw()

    End Sub

    'pour l'instant
    Friend Sub drawSteelBeamDimensions(ByRef beam As PositionedSteelBeam, ByRef Dgrout As Single, ByVal brush As Brush, ByVal pen As Pen, scalex As Single, scaley As Single)
        If beam.BM.Type = EcBeamsShapes.Laminated Then
            If beam.BM.Rotation = 0 Then 'warning rotation

                ' enrobe is the taller of the section depth and the grout diameter, so the
                ' dimension lines clear whichever outline reaches higher.
                Dim enrobe As Double = Math.Max(beam.BM.D, Dgrout)
                Dim tw As Double = beam.BM.tw 'warning rotation
                ' deltaH is the model-unit gap between the top of enrobe and the top edge of the
                ' view; it uses scalex for the vertical conversion. Example: height 400 px, scalex
                ' 2, D 100, Dgrout 150 gives 400/2/2 − 75 = 25, so the three levels sit at y =
                ' 93.75, 87.5 and 81.25.
                Dim deltaH As Double = height / 2 / scalex - enrobe / 2
                ' Top level, three quarters up the free gap: overall flange width bf.
                drawHorizontalDimensions(pen, -beam.BM.bf / 2, beam.BM.bf / 2, enrobe / 2 + deltaH * 0.75, enrobe / 2 + deltaH * 0.75, Math.Round(beam.BM.bf, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)
                ' The grout diameter line is drawn only for a positive Dgrout. Otherwise the
                ' middle level stays empty.
                If Dgrout > 0 Then
                    drawHorizontalDimensions(pen, -Dgrout / 2, Dgrout / 2, enrobe / 2 + deltaH * 0.5, enrobe / 2 + deltaH * 0.5, Math.Round(Dgrout, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)
                End If
                ' Lowest level: the right flange overhang (bf − tw)/2 from the web face to the
                ' flange tip. Here x1 > x2, so x2 − x1 is negative and drawHorizontalDimensions
                ' takes its unsplit-line branch.
                drawHorizontalDimensions(pen, beam.BM.bf / 2, tw / 2, enrobe / 2 + deltaH * 0.25, enrobe / 2 + deltaH * 0.25, Math.Round((beam.BM.bf - tw) / 2, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)
                drawHorizontalDimensions(pen, -beam.BM.bf / 2, -tw / 2, enrobe / 2 + deltaH * 0.25, enrobe / 2 + deltaH * 0.25, Math.Round((beam.BM.bf - tw) / 2, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)


                ' Same idea horizontally: deltaD is the free space between the wider of grout and
                ' flange and the right edge of the view. The depth dimension sits halfway across
                ' it.
                Dim deltaD As Double = width / 2 / scalex - Math.Max(Dgrout, beam.BM.bf) / 2
                drawVerticalDimensions(pen, Math.Max(Dgrout, beam.BM.bf) / 2 + deltaD * 0.5, Math.Max(Dgrout, beam.BM.bf) / 2 + deltaD * 0.5, -beam.BM.D / 2, beam.BM.D / 2, Math.Round(beam.BM.D, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)
            End If
        ElseIf beam.BM.Type = EcBeamsShapes.Pipe Then
            ' A pipe is annotated whatever its Rotation. Outer diameter, grout, both wall
            ' thicknesses and the bore are shown.
            Dim diameter As Double = beam.BM.D
            Dim enrobe As Double = Math.Max(diameter, Dgrout)
            Dim th As Double = beam.BM.tP 'warning rotation
            Dim deltaH As Double = height / 2 / scalex - enrobe / 2
            drawHorizontalDimensions(pen, -diameter / 2, diameter / 2, enrobe / 2 + deltaH * 0.75, enrobe / 2 + deltaH * 0.75, Math.Round(diameter, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)
            If Dgrout > 0 Then
                drawHorizontalDimensions(pen, -Dgrout / 2, Dgrout / 2, enrobe / 2 + deltaH * 0.5, enrobe / 2 + deltaH * 0.5, Math.Round(Dgrout, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)
            End If
            ' Wall thickness on the right, from the bore edge to the outer edge, at the lowest
            ' level.
            drawHorizontalDimensions(pen, diameter / 2 - th, diameter / 2, enrobe / 2 + deltaH * 0.25, enrobe / 2 + deltaH * 0.25, Math.Round(th, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)
            ' Left wall thickness. Its endpoints run right to left, so the helper draws it
            ' unsplit.
            drawHorizontalDimensions(pen, -diameter / 2 + th, -diameter / 2, enrobe / 2 + deltaH * 0.25, enrobe / 2 + deltaH * 0.25, Math.Round(th, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)
            ' Bore width D − 2·th, sharing the lowest level with the two wall dimensions. Example:
            ' D 300, th 10 gives a label of 280.
            drawHorizontalDimensions(pen, -diameter / 2 + th, diameter / 2 - th, enrobe / 2 + deltaH * 0.25, enrobe / 2 + deltaH * 0.25, Math.Round(diameter - 2 * th, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)
        ElseIf beam.BM.Type = EcBeamsShapes.HollowRectangular Then
            If beam.BM.Rotation = 0 Then 'warning rotation

                ' Hollow rectangle: enrobe and deltaH follow the laminated case, and the single
                ' wall thickness tP is used for both side walls.
                Dim enrobe As Double = Math.Max(beam.BM.D, Dgrout)
                Dim tw As Double = beam.BM.tP 'warning rotation
                Dim deltaH As Double = height / 2 / scalex - enrobe / 2
                drawHorizontalDimensions(pen, -beam.BM.bf / 2, beam.BM.bf / 2, enrobe / 2 + deltaH * 0.75, enrobe / 2 + deltaH * 0.75, Math.Round(beam.BM.bf, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)
                If Dgrout > 0 Then
                    drawHorizontalDimensions(pen, -Dgrout / 2, Dgrout / 2, enrobe / 2 + deltaH * 0.5, enrobe / 2 + deltaH * 0.5, Math.Round(Dgrout, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)
                End If
                ' Right wall thickness tw at the lowest level, then the left wall, then the clear
                ' inner width bf − 2·tw.
                drawHorizontalDimensions(pen, beam.BM.bf / 2 - tw, beam.BM.bf / 2, enrobe / 2 + deltaH * 0.25, enrobe / 2 + deltaH * 0.25, Math.Round(tw, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)
                drawHorizontalDimensions(pen, -beam.BM.bf / 2 + tw, -beam.BM.bf / 2, enrobe / 2 + deltaH * 0.25, enrobe / 2 + deltaH * 0.25, Math.Round(tw, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)
                drawHorizontalDimensions(pen, -beam.BM.bf / 2 + tw, beam.BM.bf / 2 - tw, enrobe / 2 + deltaH * 0.25, enrobe / 2 + deltaH * 0.25, Math.Round(beam.BM.bf - 2 * tw, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)


                ' Depth D is placed halfway across the free space to the right of the wider of
                ' grout and section width.
                Dim deltaB As Double = width / 2 / scalex - Math.Max(Dgrout, beam.BM.bf) / 2
                drawVerticalDimensions(pen, Math.Max(Dgrout, beam.BM.bf) / 2 + deltaB * 0.5, Math.Max(Dgrout, beam.BM.bf) / 2 + deltaB * 0.5, -beam.BM.D / 2, beam.BM.D / 2, Math.Round(beam.BM.D, 2) & MOD_3D_Project.Project3D.GeneralInfo.UnitD, scalex, scaley)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chooses the outline routine from the section type; any other type draws nothing. xo and yo
    ''' shift the beam's own x, y in model units. Pipe passes scalex as its single scale, and
    ''' HollowRectangular receives Rotation converted from degrees to radians (90 → π/2).
    ''' </summary>
    Friend Sub drawSteelBeam(ByRef beam As PositionedSteelBeam, ByVal brush As Brush, ByVal pen As Pen, scalex As Single, scaley As Single, ByRef xo As Double, ByRef yo As Double)
        If beam.BM.Type = EcBeamsShapes.Laminated Then
            drawSteelBeamI(beam, brush, pen, scalex, scaley, xo, yo)
        ElseIf beam.BM.Type = EcBeamsShapes.Chanel Then
            drawSteelChannel(beam, brush, pen, scalex, scaley, xo, yo)
        ElseIf beam.BM.Type = EcBeamsShapes.Pipe Then
            drawfillPipe(pen, brush, beam.BM.D, beam.BM.tP, scalex, beam.x + xo, beam.y + yo)
        ElseIf beam.BM.Type = EcBeamsShapes.HollowRectangular Then
            drawHollowRectangular(pen, brush, beam.BM.D, beam.BM.bf, beam.BM.tP, beam.BM.tP, scalex, scaley, beam.x + xo, beam.y + yo, beam.BM.Rotation / 360 * 2 * Math.PI)
        End If
    End Sub

    Friend Sub drawSteelBeamI(ByRef beam As PositionedSteelBeam, ByVal brush As Brush, ByVal pen As Pen, scalex As Single, scaley As Single, ByRef xo As Double, ByRef yo As Double)
        Dim centerx As Single = beam.x + xo 'warning x y
        Dim centery As Single = beam.y + yo 'warning x y
        ' Rotation is stored in degrees; theta is the same angle in radians for Math.Cos and
        ' Math.Sin.
        Dim theta As Single = beam.BM.Rotation / 360 * 2 * Math.PI
        Dim nbpoints As Integer = 12
        ' Point holds Integer coordinates, so each assignment below rounds to whole pixels before
        ' the next step uses the value.
        Dim points(nbpoints - 1) As System.Drawing.Point

        ' The outline runs along the bottom flange from left to right, up to the flange's inner
        ' face, in to the web, up the web, out along the top flange and back round. Adjacent
        ' points share an X or a Y, so the polygon has only right angles.
        points(0).X = Midwidth + scalex * (-beam.BM.bf / 2)
        points(0).Y = Midheight - scaley * (-beam.BM.D / 2)

        points(1).X = Midwidth + scalex * (beam.BM.bf / 2)
        points(1).Y = Midheight - scaley * (-beam.BM.D / 2)

        points(2).X = Midwidth + scalex * (beam.BM.bf / 2)
        points(2).Y = Midheight - scaley * (-beam.BM.D / 2 + beam.BM.tf)

        points(3).X = Midwidth + scalex * (beam.BM.tw / 2)
        points(3).Y = Midheight - scaley * (-beam.BM.D / 2 + beam.BM.tf)

        points(4).X = Midwidth + scalex * (beam.BM.tw / 2)
        points(4).Y = Midheight - scaley * (beam.BM.D / 2 - beam.BM.tf)

        points(5).X = Midwidth + scalex * (beam.BM.bf / 2)
        points(5).Y = Midheight - scaley * (beam.BM.D / 2 - beam.BM.tf)

        points(6).X = Midwidth + scalex * (beam.BM.bf / 2)
        points(6).Y = Midheight - scaley * (beam.BM.D / 2)

        points(7).X = Midwidth + scalex * (-beam.BM.bf / 2)
        points(7).Y = Midheight - scaley * (beam.BM.D / 2)

        points(8).X = Midwidth + scalex * (-beam.BM.bf / 2)
        points(8).Y = Midheight - scaley * (beam.BM.D / 2 - beam.BM.tf)

        points(9).X = Midwidth + scalex * (-beam.BM.tw / 2)
        points(9).Y = Midheight - scaley * (beam.BM.D / 2 - beam.BM.tf)

        points(10).X = Midwidth + scalex * (-beam.BM.tw / 2)
        points(10).Y = Midheight - scaley * (-beam.BM.D / 2 + beam.BM.tf)

        points(11).X = Midwidth + scalex * (-beam.BM.bf / 2)
        points(11).Y = Midheight - scaley * (-beam.BM.D / 2 + beam.BM.tf)

        If beam.BM.Rotation = 90 Then
            For i As Integer = 1 To nbpoints
                Dim tempx As Single = points(i - 1).Y - Midheight + Midwidth
                Dim tempy As Single = points(i - 1).X - Midwidth + Midheight
                points(i - 1).X = tempx
                points(i - 1).Y = tempy
            Next
        ElseIf theta <> 0 Then
            ' General rotation: each pixel offset is turned back to a y-up vector, rotated
            ' counter-clockwise by theta, then mapped to screen Y again.
            For i As Integer = 1 To nbpoints
                Dim tempx As Single = points(i - 1).X - Midwidth
                Dim tempy As Single = -(points(i - 1).Y - Midheight)
                'ok pour rotation
                points(i - 1).X = Midwidth + (tempx * Math.Cos(theta) - tempy * Math.Sin(theta))
                points(i - 1).Y = Midheight - (tempy * Math.Cos(theta) + tempx * Math.Sin(theta))
            Next
        End If

        ' Final shift by the beam centre in pixels. Y is subtracted because model y points up.
        For i As Integer = 1 To nbpoints
            points(i - 1).X = scalex * centerx + points(i - 1).X
            points(i - 1).Y = -scaley * centery + points(i - 1).Y
        Next
        Me.myBuffer.Graphics.FillPolygon(brush, points)
        Me.myBuffer.Graphics.DrawPolygon(pen, points)


    End Sub

    Friend Sub drawSteelChannel(ByRef beam As PositionedSteelBeam, ByVal brush As Brush, ByVal pen As Pen, scalex As Single, scaley As Single, ByRef xo As Double, ByRef yo As Double)
        Dim centerx As Single = beam.x + xo 'warning x y
        Dim centery As Single = beam.y + yo 'warning x y
        Dim theta As Single = beam.BM.Rotation / 360 * 2 * Math.PI
        Dim nbpoints As Integer = 9
        Dim points(nbpoints - 1) As System.Drawing.Point
        Dim xIn As Double = beam.BM.bf / 2
        ' xInIn is the inner face of the web, one web thickness tw in from the left edge. yInIn is
        ' the inner face of the top flange, one flange thickness tf below the top.
        Dim xInIn As Double = -xIn + beam.BM.tw
        Dim yIn As Object = beam.BM.D / 2
        Dim yInIn As Object = beam.BM.D / 2 - beam.BM.tf


        ' Corners run bottom-left, top-left, top-right, down to the underside of the top flange,
        ' in to the web face, down the web, out to the top of the bottom flange, bottom-right, and
        ' back.
        points(0).X = Midwidth + scalex * -xIn
        points(0).Y = Midheight - scaley * -yIn

        points(1).X = Midwidth + scalex * -xIn
        points(1).Y = Midheight - scaley * yIn

        points(2).X = Midwidth + scalex * xIn
        points(2).Y = Midheight - scaley * yIn

        points(3).X = Midwidth + scalex * xIn
        points(3).Y = Midheight - scaley * yInIn

        points(4).X = Midwidth + scalex * xInIn
        points(4).Y = Midheight - scaley * yInIn

        points(5).X = Midwidth + scalex * xInIn
        points(5).Y = Midheight - scaley * -yInIn

        points(6).X = Midwidth + scalex * xIn
        points(6).Y = Midheight - scaley * -yInIn

        points(7).X = Midwidth + scalex * xIn
        points(7).Y = Midheight - scaley * -yIn

        ' The ninth point repeats the first, closing the outline explicitly.
        points(8).X = points(0).X
        points(8).Y = points(0).Y

        If theta <> 0 Then
            For i As Integer = 1 To nbpoints
                Dim tempx As Single = points(i - 1).X - Midwidth
                Dim tempy As Single = -(points(i - 1).Y - Midheight)
                'ok pour rotation
                points(i - 1).X = Midwidth + (tempx * Math.Cos(theta) - tempy * Math.Sin(theta))
                points(i - 1).Y = Midheight - (tempy * Math.Cos(theta) + tempx * Math.Sin(theta))
            Next
        End If

        For i As Integer = 1 To nbpoints
            points(i - 1).X = scalex * centerx + points(i - 1).X
            points(i - 1).Y = -scaley * centery + points(i - 1).Y
        Next
        Me.myBuffer.Graphics.FillPolygon(brush, points)
        Me.myBuffer.Graphics.DrawPolygon(pen, points)


    End Sub

    ''' <summary>
    ''' Fills and outlines a four-vertex polygon whose corners are x(i), y(i) offset by the centre.
    ''' Only indices 0 to 3 are read, so both arrays must have at least four elements.
    ''' </summary>
    Public Sub drawFillTetrahedral(ByVal pen, ByVal brush, ByVal x(), y(), ByVal scale, ByVal xcenter, ByVal ycenter)
        Dim i As Integer
        Dim points(3) As System.Drawing.Point
        For i = 0 To 3
            points(i).X = Midwidth + scale * (xcenter + x(i))
            points(i).Y = Midheight - scale * (ycenter + y(i))
        Next
        Me.myBuffer.Graphics.FillPolygon(brush, points)
        Me.myBuffer.Graphics.DrawPolygon(pen, points)
    End Sub

    ''' <summary>
    ''' Draws a vertical dimension between y1 and y2. It is offset sideways by dist model units from
    ''' the leftmost of x1 and x2 when dist ≤ 0, or from the rightmost otherwise. Example: Midwidth
    ''' 200, scale 2, x1 10, x2 20, dist 5 gives x = max(220, 240) + 10 = 250.
    ''' </summary>
    Public Sub drawVertDim(ByVal x1, y1, x2, y2, ByVal value, ByVal dist, ByVal scale) '///value et distance
        Dim penPoint As Pen = System.Drawing.Pens.Black
        ' flecheSize is divided by scale here and multiplied back when the ticks are drawn, so
        ' each tick always reaches 6 px either side of the line at any zoom.
        Dim flecheSize As Double = 6 / scale
        Dim x As Integer = If(dist <= 0, Math.Min(Midwidth + scale * x1, Midwidth + scale * x2) + scale * dist, Math.Max(Midwidth + scale * x1, Midwidth + scale * x2) + scale * dist)
        Dim y1width As Integer = Midheight - scale * y1
        Dim y2width As Integer = Midheight - scale * y2
        Me.myBuffer.Graphics.DrawLine(penPoint, x, y1width, x, y2width)
        Me.myBuffer.Graphics.DrawLine(penPoint, Convert.ToInt32(x - flecheSize * scale), y1width, Convert.ToInt32(x + flecheSize * scale), y1width)
        Me.myBuffer.Graphics.DrawLine(penPoint, Convert.ToInt32(x - flecheSize * scale), y2width, Convert.ToInt32(x + flecheSize * scale), y2width)
        ' The label is centred on the line over a rectangle filled with the background colour,
        ' which hides the line behind the text. Both the font and the brush are disposed by Using.
        Using f As New Font("Arial", 8), b As New SolidBrush(backgroundcolor)
            Dim SizeText As SizeF = Me.myBuffer.Graphics.MeasureString(value, f)
            Dim rect As New RectangleF(x - SizeText.Width / 2, (y1width + y2width) / 2 - SizeText.Height / 2, SizeText.Width, SizeText.Height)
            Me.myBuffer.Graphics.FillRectangle(b, rect)
            Me.myBuffer.Graphics.DrawString(value, f, Brushes.Black, x - SizeText.Width / 2, (y1width + y2width) / 2 - SizeText.Height / 2)
        End Using
    End Sub

    ''' <summary>
    ''' Horizontal counterpart of drawVertDim. A dist of exactly 0 draws nothing.
    ''' </summary>
    Public Sub drawHorDim(ByVal x1, y1, x2, y2, ByVal value, ByVal dist, ByVal scale) '///value et distance
        If dist = 0 Then Exit Sub
        Dim penPoint As Pen = System.Drawing.Pens.Black
        Dim flecheSize As Double = 6 / scale
        ' With dist ≤ 0 the line is placed |dist|·scale px below the upper of the two screen
        ' points; with dist > 0 it is placed dist·scale px above the lower one. Example: Midheight
        ' 150, scale 2, y1 10, y2 20, dist −5 gives min(130, 110) + 10 = 120.
        Dim y As Integer = If(dist <= 0, Math.Min(Midheight - scale * y1, Midheight - scale * y2) - scale * dist, Math.Max(Midheight - scale * y1, Midheight - scale * y2) - scale * dist)
        Dim x1width As Integer = Midwidth + scale * x1
        Dim x2width As Integer = Midwidth + scale * x2
        Me.myBuffer.Graphics.DrawLine(penPoint, x1width, y, x2width, y)
        Me.myBuffer.Graphics.DrawLine(penPoint, x1width, Convert.ToInt32(y - flecheSize * scale), x1width, Convert.ToInt32(y + flecheSize * scale))
        Me.myBuffer.Graphics.DrawLine(penPoint, x2width, Convert.ToInt32(y - flecheSize * scale), x2width, Convert.ToInt32(y + flecheSize * scale))
        Using f As New Font("Arial", 8), b As New SolidBrush(backgroundcolor)
            Dim SizeText As SizeF = Me.myBuffer.Graphics.MeasureString(value, f)
            Dim rect As New RectangleF((x1width + x2width) / 2 - SizeText.Width / 2, y - SizeText.Height / 2, SizeText.Width, SizeText.Height)
            Me.myBuffer.Graphics.FillRectangle(b, rect)
            Me.myBuffer.Graphics.DrawString(value, f, Brushes.Black, (x1width + x2width) / 2 - SizeText.Width / 2, y - SizeText.Height / 2)
        End Using


    End Sub

    ''' <summary>
    ''' pointsIn is late-bound: any array whose elements expose X and Y works. The output has the
    ''' same number of vertices, mapped through the centre offset and scale.
    ''' </summary>
    Public Sub drawFillPolygon(ByVal pen, ByVal brush, ByVal pointsIn, ByVal scale, ByVal xcenter, ByVal ycenter)
        Dim i As Integer
        Dim points(pointsIn.getupperbound(0)) As System.Drawing.Point
        For i = 0 To points.GetUpperBound(0)
            points(i).X = Midwidth + scale * (xcenter + pointsIn(i).X)
            points(i).Y = Midheight - scale * (ycenter + pointsIn(i).y)
        Next
        Me.myBuffer.Graphics.FillPolygon(brush, points)
        Me.myBuffer.Graphics.DrawPolygon(pen, points)
    End Sub


    ''' <summary>
    ''' Axis-aligned octagon centred on (xcenter, ycenter). D is the distance across the flats and S
    ''' is the length of each horizontal or vertical side; the four diagonal sides follow from these
    ''' two values.
    ''' </summary>
    Public Sub drawFillOctagon(ByVal pen, ByVal brush, ByVal D, ByVal S, ByVal scale, ByVal xcenter, ByVal ycenter)
        Dim a, b As Single
        Dim nbpoints As Single
        Dim points() As System.Drawing.Point
        nbpoints = 8
        ' a and b are already in pixels, so below they are added after the centre has been scaled.
        a = scale * D
        b = scale * S
        ReDim points(nbpoints - 1)

        ' Vertices run from the bottom side (screen Y + a/2) round through the right, top and left
        ' sides. Each pair of consecutive points shares one pixel coordinate on the straight
        ' sides.
        points(0).X = Midwidth + scale * xcenter - b / 2
        points(0).Y = Midheight - scale * ycenter + a / 2

        points(1).X = Midwidth + scale * xcenter + b / 2
        points(1).Y = Midheight - scale * ycenter + a / 2

        points(2).X = Midwidth + scale * xcenter + a / 2
        points(2).Y = Midheight - scale * ycenter + b / 2

        points(3).X = Midwidth + scale * xcenter + a / 2
        points(3).Y = Midheight - scale * ycenter - b / 2

        points(4).X = Midwidth + scale * xcenter + b / 2
        points(4).Y = Midheight - scale * ycenter - a / 2

        points(5).X = Midwidth + scale * xcenter - b / 2
        points(5).Y = Midheight - scale * ycenter - a / 2

        points(6).X = Midwidth + scale * xcenter - a / 2
        points(6).Y = Midheight - scale * ycenter - b / 2

        points(7).X = Midwidth + scale * xcenter - a / 2
        points(7).Y = Midheight - scale * ycenter + b / 2
        Me.myBuffer.Graphics.FillPolygon(brush, points)
        Me.myBuffer.Graphics.DrawPolygon(pen, points)
    End Sub

    ''' <summary>
    ''' Octagonal tube: the outer outline follows drawFillOctagon. The inner outline moves each flat
    ''' inward by th while keeping the same side length S, so the wall is th thick on the straight
    ''' sides.
    ''' </summary>
    Public Sub drawfillPipeOcta(ByVal pen, ByVal brush, ByVal D, ByVal S, ByVal th, ByVal scale, ByVal xcenter, ByVal ycenter)
        Dim a, c, b As Single
        Dim nbpoints As Single
        Dim points() As System.Drawing.Point
        nbpoints = 8
        a = scale * D
        b = scale * S
        c = scale * th
        ReDim points(nbpoints - 1)

        points(0).X = Midwidth + scale * xcenter - b / 2
        points(0).Y = Midheight - scale * ycenter + a / 2

        points(1).X = Midwidth + scale * xcenter + b / 2
        points(1).Y = Midheight - scale * ycenter + a / 2

        points(2).X = Midwidth + scale * xcenter + a / 2
        points(2).Y = Midheight - scale * ycenter + b / 2

        points(3).X = Midwidth + scale * xcenter + a / 2
        points(3).Y = Midheight - scale * ycenter - b / 2

        points(4).X = Midwidth + scale * xcenter + b / 2
        points(4).Y = Midheight - scale * ycenter - a / 2

        points(5).X = Midwidth + scale * xcenter - b / 2
        points(5).Y = Midheight - scale * ycenter - a / 2

        points(6).X = Midwidth + scale * xcenter - a / 2
        points(6).Y = Midheight - scale * ycenter - b / 2

        points(7).X = Midwidth + scale * xcenter - a / 2
        points(7).Y = Midheight - scale * ycenter + b / 2
        ' Winding fill mode on both paths. The ring is produced by subtracting the inner region
        ' from the outer one, not by fill-mode tricks.
        Dim path As New System.Drawing.Drawing2D.GraphicsPath(System.Drawing.Drawing2D.FillMode.Winding)
        path.AddLines(points)

        Dim points2(nbpoints - 1) As System.Drawing.Point

        points2(0).X = Midwidth + scale * xcenter - b / 2
        points2(0).Y = Midheight - scale * ycenter + (a / 2 - c)

        points2(1).X = Midwidth + scale * xcenter + b / 2
        points2(1).Y = Midheight - scale * ycenter + (a / 2 - c)

        points2(2).X = Midwidth + scale * xcenter + (a / 2 - c)
        points2(2).Y = Midheight - scale * ycenter + b / 2

        points2(3).X = Midwidth + scale * xcenter + (a / 2 - c)
        points2(3).Y = Midheight - scale * ycenter - b / 2

        points2(4).X = Midwidth + scale * xcenter + b / 2
        points2(4).Y = Midheight - scale * ycenter - (a / 2 - c)

        points2(5).X = Midwidth + scale * xcenter - b / 2
        points2(5).Y = Midheight - scale * ycenter - (a / 2 - c)

        points2(6).X = Midwidth + scale * xcenter - (a / 2 - c)
        points2(6).Y = Midheight - scale * ycenter - b / 2

        points2(7).X = Midwidth + scale * xcenter - (a / 2 - c)
        points2(7).Y = Midheight - scale * ycenter + b / 2
        Dim path2 As New System.Drawing.Drawing2D.GraphicsPath(System.Drawing.Drawing2D.FillMode.Winding)
        path2.AddLines(points2)
        ' Only the area between the two octagons is filled, leaving the inside transparent to
        ' whatever is already in the buffer. Both outlines are then stroked.
        Dim region As New Region(path)
        region.Exclude(path2)
        myBuffer.Graphics.FillRegion(brush, region)
        myBuffer.Graphics.DrawPolygon(pen, points)
        myBuffer.Graphics.DrawPolygon(pen, points2)

    End Sub

    ''' <summary>
    ''' Fills and outlines a circle. With minimumScale True, the on-screen diameter is raised to at
    ''' least 6 px: scale 2, diameter 1 gives 2 px, so diameter becomes 3 model units. On Error
    ''' Resume Next skips any failing line and carries on.
    ''' </summary>
    Public Sub drawFillCircle(ByVal pen, ByVal brush, ByVal diameter, ByVal scale, ByVal xcenter, ByVal ycenter, Optional ByVal minimumScale = False)
        On Error Resume Next
        If minimumScale = True Then diameter = Math.Max(scale * diameter, 6) / scale
        Dim xmin, ymin, xmax, ymax As Single
        ' The bounding box is written as Midwidth + scale·(xcenter − d/2) up to Midwidth +
        ' scale·(xcenter + d/2). Its width and height are therefore scale·d pixels.
        xmin = Midwidth - scale * (-xcenter + diameter / 2)
        ymin = Midheight - scale * (ycenter + diameter / 2)
        xmax = Midwidth + scale * (xcenter + diameter / 2)
        ymax = Midheight + scale * (-ycenter + diameter / 2)
        Me.myBuffer.Graphics.FillEllipse(brush, xmin, ymin, xmax - xmin, ymax - ymin)
        Me.myBuffer.Graphics.DrawEllipse(pen, xmin, ymin, xmax - xmin, ymax - ymin)
    End Sub

    ''' <summary>
    ''' Fills a circular segment approximated by 70 points. Angles are in radians, and positive
    ''' angles turn clockwise on screen because the Y term adds D·sin. The first point is one step
    ''' past angleStart and the last lands on angleEnd; the polygon closes with a straight chord,
    ''' not through the centre.
    ''' </summary>
    Public Sub drawFillArc(ByVal pen, ByVal brush, ByVal diameter, ByVal angleStart, ByVal angleEnd, ByVal scale, ByVal xcenter, ByVal ycenter)
        On Error Resume Next
        Dim xmin As Single = Midwidth - scale * (-xcenter + diameter / 2)
        Dim ymin As Single = Midheight - scale * (ycenter + diameter / 2)
        Dim xmax As Single = Midwidth + scale * (xcenter + diameter / 2)
        Dim ymax As Single = Midheight + scale * (-ycenter + diameter / 2)
        Dim nbpoints As Single = 70
        Dim D As Single = scale * diameter / 2

        Dim points(nbpoints - 1) As System.Drawing.Point
        For i As Integer = 0 To nbpoints - 1
            points(i).X = Midwidth + scale * xcenter + D * Math.Cos((i + 1) / nbpoints * (angleEnd - angleStart) + angleStart)
            points(i).Y = Midheight - scale * ycenter + D * Math.Sin((i + 1) / nbpoints * (angleEnd - angleStart) + angleStart)
        Next
        Me.myBuffer.Graphics.FillPolygon(brush, points)
        Me.myBuffer.Graphics.DrawPolygon(pen, points)
    End Sub

    ''' <summary>
    ''' Outline-only circle, using the same bounding-box mapping as drawFillCircle.
    ''' </summary>
    Public Sub drawCircle(ByVal pen, ByVal diameter, ByVal scale, ByVal xcenter, ByVal ycenter)
        Dim xmin As Single = Midwidth - scale * (-xcenter + diameter / 2)
        Dim ymin As Single = Midheight - scale * (ycenter + diameter / 2)
        Dim xmax As Single = Midwidth + scale * (xcenter + diameter / 2)
        Dim ymax As Single = Midheight + scale * (-ycenter + diameter / 2)
        Me.myBuffer.Graphics.DrawEllipse(pen, xmin, ymin, xmax - xmin, ymax - ymin)
    End Sub

    ''' <summary>
    ''' Filled rectangle b × h rotated about its centre. theta is negated first, so with the y-up
    ''' mapping a positive angle turns the rectangle clockwise on screen. The corners are the
    ''' rotated (−b/2, −h/2), (−b/2, +h/2), (+b/2, +h/2), (+b/2, −h/2).
    ''' </summary>
    Public Sub drawFillQuad(ByVal pen, ByVal brush, ByVal b, ByVal h, ByVal theta, ByVal scaleX, ByVal scaleY, ByVal xcenter, ByVal ycenter)
        'methode ok
        theta = -theta
        Dim nbpoints As Single = 4
        Dim points(nbpoints - 1) As System.Drawing.Point
        points(0).X = Midwidth + scaleX * (xcenter - b / 2 * Math.Cos(theta) - h / 2 * (-Math.Sin(theta)))
        points(0).Y = Midheight - scaleY * (ycenter - b / 2 * Math.Sin(theta) - h / 2 * Math.Cos(theta))

        points(1).X = Midwidth + scaleX * (xcenter - b / 2 * Math.Cos(theta) + h / 2 * (-Math.Sin(theta)))
        points(1).Y = Midheight - scaleY * (ycenter - b / 2 * Math.Sin(theta) + h / 2 * Math.Cos(theta))

        points(2).X = Midwidth + scaleX * (xcenter + b / 2 * Math.Cos(theta) + h / 2 * (-Math.Sin(theta)))
        points(2).Y = Midheight - scaleY * (ycenter + b / 2 * Math.Sin(theta) + h / 2 * Math.Cos(theta))

        points(3).X = Midwidth + scaleX * (xcenter + b / 2 * Math.Cos(theta) - h / 2 * (-Math.Sin(theta)))
        points(3).Y = Midheight - scaleY * (ycenter + b / 2 * Math.Sin(theta) - h / 2 * Math.Cos(theta))


        Me.myBuffer.Graphics.FillPolygon(brush, points)
        Me.myBuffer.Graphics.DrawPolygon(pen, points)
    End Sub

    ''' <summary>
    ''' Circular tube built from two 70-point polygons, with X from sin and Y from cos. The inner
    ''' radius is diameter/2 − th. The area between them is filled through region exclusion and both
    ''' outlines are stroked.
    ''' </summary>
    Public Sub drawfillPipe(ByVal pen, ByVal brush, ByVal diameter, ByVal th, ByVal scale, ByVal xcenter, ByVal ycenter)
        Dim i As Integer
        Dim nbpoints As Single
        Dim D As Single
        nbpoints = 70
        D = scale * diameter / 2
        Dim points(nbpoints - 1) As System.Drawing.Point
        For i = 0 To nbpoints - 1
            points(i).X = Midwidth + scale * xcenter + D * Math.Sin((i + 1) / nbpoints * 2 * Math.PI)
            points(i).Y = Midheight - scale * ycenter + D * Math.Cos((i + 1) / nbpoints * 2 * Math.PI)
        Next
        Dim outerPath As New System.Drawing.Drawing2D.GraphicsPath(System.Drawing.Drawing2D.FillMode.Winding)
        outerPath.AddLines(points)
        ' D is reused for the inner radius in pixels. Example: diameter 300, th 10, scale 1 gives
        ' 150 px outer and 140 px inner.
        D = scale * (diameter / 2 - th)
        Dim points2(nbpoints - 1) As System.Drawing.Point
        For i = 0 To nbpoints - 1
            points2(i).X = Midwidth + scale * xcenter + D * Math.Sin((i + 1) / nbpoints * 2 * Math.PI)
            points2(i).Y = Midheight - scale * ycenter + D * Math.Cos((i + 1) / nbpoints * 2 * Math.PI)
        Next
        Dim innerPath As New System.Drawing.Drawing2D.GraphicsPath(System.Drawing.Drawing2D.FillMode.Winding)
        innerPath.AddLines(points2)
        Dim region As New Region(outerPath)
        region.Exclude(innerPath)
        myBuffer.Graphics.FillRegion(brush, region)
        myBuffer.Graphics.DrawPolygon(pen, points)
        myBuffer.Graphics.DrawPolygon(pen, points2)
    End Sub


    ''' <summary>
    ''' Axis-aligned filled rectangle centred on (xcenter, ycenter). Passing plotWire False skips
    ''' the outline.
    ''' </summary>
    Public Sub drawFillRectangular(ByVal pen, ByVal brush, ByVal b, ByVal h, ByVal scaleX, ByVal scaleY, ByVal xcenter, ByVal ycenter, Optional ByVal plotWire = True)
        Dim xmin As Single = Midwidth - scaleX * (-xcenter + b / 2)
        Dim ymin As Single = Midheight - scaleY * (ycenter + h / 2)
        Dim xmax As Single = Midwidth + scaleX * (xcenter + b / 2)
        Dim ymax As Single = Midheight + scaleY * (-ycenter + h / 2)
        Me.myBuffer.Graphics.FillRectangle(brush, xmin, ymin, xmax - xmin, ymax - ymin)
        If plotWire Then Me.myBuffer.Graphics.DrawRectangle(pen, xmin, ymin, xmax - xmin, ymax - ymin)
    End Sub

    ''' <summary>
    ''' Filled trapezoid of height h with width b2 at its lower edge and b1 at its upper edge,
    ''' rotated by theta about its centre. Unlike drawFillQuad, theta is not negated, so a positive
    ''' angle turns it counter-clockwise on screen.
    ''' </summary>
    Public Sub drawFillCone(ByVal pen, ByVal brush, ByVal b1, ByVal b2, ByVal theta, ByVal h, ByVal scaleX, ByVal scaleY, ByVal xcenter, ByVal ycenter)
        Dim nbpoints As Single = 4
        Dim points(nbpoints - 1) As System.Drawing.Point
        points(0).X = Midwidth + scaleX * (xcenter - b2 / 2 * Math.Cos(theta) - h / 2 * (-Math.Sin(theta)))
        points(0).Y = Midheight - scaleY * (ycenter - b2 / 2 * Math.Sin(theta) - h / 2 * Math.Cos(theta))

        points(1).X = Midwidth + scaleX * (xcenter - b1 / 2 * Math.Cos(theta) + h / 2 * (-Math.Sin(theta)))
        points(1).Y = Midheight - scaleY * (ycenter - b1 / 2 * Math.Sin(theta) + h / 2 * Math.Cos(theta))

        points(2).X = Midwidth + scaleX * (xcenter + b1 / 2 * Math.Cos(theta) + h / 2 * (-Math.Sin(theta)))
        points(2).Y = Midheight - scaleY * (ycenter + b1 / 2 * Math.Sin(theta) + h / 2 * Math.Cos(theta))

        points(3).X = Midwidth + scaleX * (xcenter + b2 / 2 * Math.Cos(theta) - h / 2 * (-Math.Sin(theta)))
        points(3).Y = Midheight - scaleY * (ycenter + b2 / 2 * Math.Sin(theta) - h / 2 * Math.Cos(theta))


        Me.myBuffer.Graphics.FillPolygon(brush, points)
        Me.myBuffer.Graphics.DrawPolygon(pen, points)
    End Sub

    ''' <summary>
    ''' Outline-only version of drawFillRectangular; the brush is not used.
    ''' </summary>
    Public Sub drawRectangular(ByVal pen, ByVal brush, ByVal b, ByVal h, ByVal scaleX, ByVal scaleY, ByVal xcenter, ByVal ycenter)
        Dim xmin As Single = Midwidth - scaleX * (-xcenter + b / 2)
        Dim ymin As Single = Midheight - scaleY * (ycenter + h / 2)
        Dim xmax As Single = Midwidth + scaleX * (xcenter + b / 2)
        Dim ymax As Single = Midheight + scaleY * (-ycenter + h / 2)
        Me.myBuffer.Graphics.DrawRectangle(pen, xmin, ymin, xmax - xmin, ymax - ymin)
    End Sub

    ''' <summary>
    ''' Unlike the other primitives, no centre offset or Y flip is applied: the vertices are just
    ''' multiplied by the scales and used as buffer pixels, with y growing downward.
    ''' </summary>
    Public Sub drawTriangle(ByVal pen, ByVal brush, ByVal x1, ByVal y1, ByVal x2, ByVal y2, ByVal x3, ByVal y3, ByVal scaleX, ByVal scaleY)
        Dim nbpoints As Integer
        nbpoints = 3
        Dim points(nbpoints - 1) As System.Drawing.Point
        points(0).X = scaleX * x1
        points(0).Y = scaleY * y1
        points(1).X = scaleX * x2
        points(1).Y = scaleY * y2
        points(2).X = scaleX * x3
        points(2).Y = scaleY * y3

        Me.myBuffer.Graphics.FillPolygon(brush, points)
        Me.myBuffer.Graphics.DrawPolygon(pen, points)
    End Sub

    ''' <summary>
    ''' Filled rectangle with no border.
    ''' </summary>
    Public Sub drawFillRectangularNB(ByVal pen, ByVal brush, ByVal b, ByVal h, ByVal scaleX, ByVal scaleY, ByVal xcenter, ByVal ycenter)
        Dim xmin As Single = Midwidth - scaleX * (-xcenter + b / 2)
        Dim ymin As Single = Midheight - scaleY * (ycenter + h / 2)
        Dim xmax As Single = Midwidth + scaleX * (xcenter + b / 2)
        Dim ymax As Single = Midheight + scaleY * (-ycenter + h / 2)
        Me.myBuffer.Graphics.FillRectangle(brush, xmin, ymin, xmax - xmin, ymax - ymin)

    End Sub

    ''' <summary>
    ''' The argument order is x1, x2, y1, y2, not point by point. Each scaled offset is rounded to
    ''' an integer before it is added to the centre.
    ''' </summary>
    Public Sub drawline(ByVal pen, ByVal x1, ByVal x2, ByVal y1, ByVal y2, ByVal scalex, ByVal scaley)
        Me.myBuffer.Graphics.DrawLine(pen, Midwidth + Convert.ToInt32(scalex * x1), Midheight - Convert.ToInt32(scaley * y1), Midwidth + Convert.ToInt32(scalex * x2), Midheight - Convert.ToInt32(scaley * y2))
    End Sub

    ''' <summary>
    ''' The string's top-left corner is placed at the mapped point, in 7-point Arial.
    ''' </summary>
    Public Sub drawtext(ByVal word, ByVal x, ByVal y, ByVal scaleX, ByVal scaleY)
        Me.myBuffer.Graphics.DrawString(word, New Font("Arial", 7, FontStyle.Regular), Brushes.Black, New PointF(Midwidth + Convert.ToInt32(scaleX * x), Midheight - Convert.ToInt32(scaleY * y)))
    End Sub

    ''' <summary>
    ''' Dimension line from (x1, y1) to (x2, y2). When its span exceeds 50 px, the line is broken
    ''' from 14 px left of the midpoint to 19 px right of it, leaving room for the label. Example:
    ''' scalex 2, x1 −40, x2 40 gives 80 &gt; 25, so segments run from −40 to −7 and from 9.5 to 40.
    ''' </summary>
    Sub drawHorizontalDimensions(ByVal pen, ByVal x1, ByVal x2, ByVal y1, ByVal y2, ByVal text, ByVal scalex, ByVal scaley)
        Dim margin As Single
        If x2 - x1 > 50 / scalex Then
            drawline(pen, x1, (x1 + x2) / 2 - 14 / scalex, y1, y2, scalex, scaley) 'separation de 14 pixels
            drawline(pen, (x1 + x2) / 2 + 19 / scalex, x2, y1, y2, scalex, scaley)
            margin = 0
        Else
            drawline(pen, x1, x2, y1, y2, scalex, scaley)
            ' On short dimensions the line stays whole, and margin lifts the label a further 7 px
            ' so it sits clear of the line.
            margin = 7
        End If
        ' End ticks run 5 px above and below each end.
        drawline(pen, x1, x1, y1 - 5 / scaley, y1 + 5 / scaley, scalex, scaley)
        drawline(pen, x2, x2, y2 - 5 / scaley, y2 + 5 / scaley, scalex, scaley)
        ' The label starts 10 px left of the midpoint and 5 px (plus margin) above the line.
        drawtext(text, (x2 + x1) / 2 - 10 / scalex, (y1 + y2) / 2 + 5 / scaley + margin / scaley, scalex, scaley)

    End Sub
    ''' <summary>
    ''' Vertical dimension, always broken from 14 px below the midpoint to 19 px above it for the
    ''' label. The gap lands between the ends only when y1 &lt; y2 and the span is larger than 33
    ''' px; x1 and x2 are normally equal.
    ''' </summary>
    Sub drawVerticalDimensions(ByVal pen, ByVal x1, ByVal x2, ByVal y1, ByVal y2, ByVal text, ByVal scalex, ByVal scaley)
        drawline(pen, x1, x2, y1, (y1 + y2) / 2 - 14 / scaley, scalex, scaley) 'separation de 14 pixels
        drawline(pen, x1, x2, (y1 + y2) / 2 + 19 / scaley, y2, scalex, scaley)
        ' 10 px wide horizontal ticks at each end.
        drawline(pen, x1 - 5 / scalex, x1 + 5 / scalex, y1, y1, scalex, scaley)
        drawline(pen, x2 - 5 / scalex, x2 + 5 / scalex, y2, y2, scalex, scaley)
        drawtext(text, (x2 + x1) / 2 - 5 / scalex, (y1 + y2) / 2 + 10 / scaley, scalex, scaley)

    End Sub

    ''' <summary>
    ''' Outlines a bell-bottomed shaft: a straight base of width W and height Ho, tapering to width
    ''' Wo at height H. With a neck, the shape is 1.1·H tall, centred on ycenter, and continues
    ''' straight at width Wo for the extra 0.1·H. Without one, its top is at ycenter and it extends
    ''' H below.
    ''' </summary>
    Friend Sub drawBelledCaisson(ByVal pen As Object, ByVal brush As Object, ByVal WithNeck As Object, ByVal H As Object, ByVal W As Object, ByVal Ho As Object, ByVal Wo As Object, ByVal scaleX As Object, ByVal ScaleY As Object, ByVal xcenter As Object, ByVal ycenter As Object)

        If WithNeck Then
            Dim points2(7) As System.Drawing.Point
            points2(0).X = Midwidth + scaleX * (xcenter - W / 2)
            ' Neck case: the base sits at ycenter − 0.55·H. Example: H 10 puts the base at −5.5,
            ' the taper top at 4.5 and the neck top at 5.5, relative to ycenter.
            points2(0).Y = Midheight - ScaleY * (ycenter - 1.1 * H / 2)

            points2(1).X = Midwidth + scaleX * (xcenter + W / 2)
            points2(1).Y = Midheight - ScaleY * (ycenter - 1.1 * H / 2)

            points2(2).X = Midwidth + scaleX * (xcenter + W / 2)
            points2(2).Y = Midheight - ScaleY * (ycenter - 1.1 * H / 2 + Ho)

            points2(3).X = Midwidth + scaleX * (xcenter + Wo / 2)
            points2(3).Y = Midheight - ScaleY * (ycenter - 1.1 * H / 2 + H)

            points2(4).X = Midwidth + scaleX * (xcenter + Wo / 2)
            points2(4).Y = Midheight - ScaleY * (ycenter - 1.1 * H / 2 + 1.1 * H)

            points2(5).X = Midwidth + scaleX * (xcenter - Wo / 2)
            points2(5).Y = Midheight - ScaleY * (ycenter - 1.1 * H / 2 + 1.1 * H)

            points2(6).X = Midwidth + scaleX * (xcenter - Wo / 2)
            points2(6).Y = Midheight - ScaleY * (ycenter - 1.1 * H / 2 + H)

            points2(7).X = Midwidth + scaleX * (xcenter - W / 2)
            points2(7).Y = Midheight - ScaleY * (ycenter - 1.1 * H / 2 + Ho)

            Me.myBuffer.Graphics.FillPolygon(brush, points2)
            Me.myBuffer.Graphics.DrawPolygon(pen, points2)
        Else
            Dim points2(5) As System.Drawing.Point
            points2(0).X = Midwidth + scaleX * (xcenter - W / 2)
            ' No-neck case: the base sits at ycenter − H and the taper ends at ycenter.
            points2(0).Y = Midheight - ScaleY * (ycenter - H)

            points2(1).X = Midwidth + scaleX * (xcenter + W / 2)
            points2(1).Y = Midheight - ScaleY * (ycenter - H)

            points2(2).X = Midwidth + scaleX * (xcenter + W / 2)
            points2(2).Y = Midheight - ScaleY * (ycenter - H + Ho)

            points2(3).X = Midwidth + scaleX * (xcenter + Wo / 2)
            points2(3).Y = Midheight - ScaleY * (ycenter - H + H)

            points2(4).X = Midwidth + scaleX * (xcenter - Wo / 2)
            points2(4).Y = Midheight - ScaleY * (ycenter - H + H)

            points2(5).X = Midwidth + scaleX * (xcenter - W / 2)
            points2(5).Y = Midheight - ScaleY * (ycenter - H + Ho)

            Me.myBuffer.Graphics.FillPolygon(brush, points2)
            Me.myBuffer.Graphics.DrawPolygon(pen, points2)
        End If

    End Sub

    ''' <summary>
    ''' Rectangular tube: outer size B × H and inner size (B − 2·tb) × (H − 2·th). Both rectangles
    ''' are built at the screen centre, rotated by theta radians about it, and shifted by (xc, yc).
    ''' Only the wall between them is filled.
    ''' </summary>
    Friend Sub drawHollowRectangular(ByVal pen As Object, ByVal brush As Object, ByVal H As Object, ByVal B As Object, ByVal th As Object, ByVal tb As Object, ByVal scalex As Object, ByVal scaley As Object, ByVal xc As Object, ByVal yc As Object, ByVal theta As Object)
        Dim nbpoints As Single = 4
        Dim points(nbpoints - 1) As System.Drawing.Point
        points(0).X = Midwidth + scalex * (-B / 2)
        points(0).Y = Midheight - scaley * (-H / 2)

        points(1).X = Midwidth + scalex * (B / 2)
        points(1).Y = Midheight - scaley * (-H / 2)

        points(2).X = Midwidth + scalex * (B / 2)
        points(2).Y = Midheight - scaley * (H / 2)

        points(3).X = Midwidth + scalex * (-B / 2)
        points(3).Y = Midheight - scaley * (H / 2)

        Dim points2(nbpoints - 1) As System.Drawing.Point
        points2(0).X = Midwidth + scalex * (-(B - 2 * tb) / 2)
        points2(0).Y = Midheight - scaley * (-(H - 2 * th) / 2)

        points2(1).X = Midwidth + scalex * ((B - 2 * tb) / 2)
        points2(1).Y = Midheight - scaley * (-(H - 2 * th) / 2)

        points2(2).X = Midwidth + scalex * ((B - 2 * tb) / 2)
        points2(2).Y = Midheight - scaley * ((H - 2 * th) / 2)

        points2(3).X = Midwidth + scalex * (-(B - 2 * tb) / 2)
        points2(3).Y = Midheight - scaley * ((H - 2 * th) / 2)

        ' Each pair of outer and inner corners is rotated in the same pass, so the two outlines
        ' stay concentric.
        If theta <> 0 Then
            For i As Integer = 1 To nbpoints
                Dim tempx As Single = points(i - 1).X - Midwidth
                Dim tempy As Single = -(points(i - 1).Y - Midheight)
                points(i - 1).X = Midwidth + (tempx * Math.Cos(theta) - tempy * Math.Sin(theta))
                points(i - 1).Y = Midheight - (tempy * Math.Cos(theta) + tempx * Math.Sin(theta))

                tempx = points2(i - 1).X - Midwidth
                tempy = -(points2(i - 1).Y - Midheight)
                points2(i - 1).X = Midwidth + (tempx * Math.Cos(theta) - tempy * Math.Sin(theta))
                points2(i - 1).Y = Midheight - (tempy * Math.Cos(theta) + tempx * Math.Sin(theta))
            Next
        End If

        ' The translation comes after rotation, so the tube turns about its own centre.
        For i As Integer = 1 To nbpoints
            points(i - 1).X = scalex * xc + points(i - 1).X
            points(i - 1).Y = -scaley * yc + points(i - 1).Y
            points2(i - 1).X = scalex * xc + points2(i - 1).X
            points2(i - 1).Y = -scaley * yc + points2(i - 1).Y
        Next

        Dim outerPath As New System.Drawing.Drawing2D.GraphicsPath(System.Drawing.Drawing2D.FillMode.Winding)
        outerPath.AddLines(points)

        Dim innerPath As New System.Drawing.Drawing2D.GraphicsPath(System.Drawing.Drawing2D.FillMode.Winding)
        innerPath.AddLines(points2)

        Dim region As New Region(outerPath)
        region.Exclude(innerPath)
        myBuffer.Graphics.FillRegion(brush, region)
        myBuffer.Graphics.DrawPolygon(pen, points)
        myBuffer.Graphics.DrawPolygon(pen, points2)
    End Sub

    ''' <summary>
    ''' Clears the passed Graphics directly with the picture box's own back colour; the off-screen
    ''' buffer is left untouched.
    ''' </summary>
    Public Sub DrawEmpty(ByRef illustration As PictureBox, ByRef graphics As Graphics)
        graphics.Clear(illustration.BackColor)
    End Sub

    ''' <summary>
    ''' Draws an x axis to the right and a y axis upward, with arrowheads and labels. Unlike most
    ''' methods, xcenter, ycenter and length are in pixels relative to the view centre, with no
    ''' scale applied.
    ''' </summary>
    Public Sub drawCartesian(ByVal pen As Pen, ByVal brush As Brush, ByVal xstr As String, ByVal ystr As String, ByVal xcenter As Double, ByVal ycenter As Double, ByVal length As Double)
        Dim xS, yS As Single
        xS = Midwidth + xcenter
        yS = Midheight - ycenter
        myBuffer.Graphics.DrawLine(pen, Convert.ToInt32(xS), Convert.ToInt32(yS), Convert.ToInt32(xS + length), Convert.ToInt32(yS))
        myBuffer.Graphics.DrawLine(pen, Convert.ToInt32(xS), Convert.ToInt32(yS), Convert.ToInt32(xS), Convert.ToInt32(yS - length))
        ' Labels in 7-point Arial sit 2 px beyond the x arrow tip and 2 px right of the y axis,
        ' near its tip.
        myBuffer.Graphics.DrawString(xstr, New Font("Arial", 7, FontStyle.Regular), Brushes.Black, New PointF(Convert.ToInt32(xS + length + 2), Convert.ToInt32(yS - 4)))
        myBuffer.Graphics.DrawString(ystr, New Font("Arial", 7, FontStyle.Regular), Brushes.Black, New PointF(Convert.ToInt32(xS + 2), Convert.ToInt32(yS - length - 4)))


        Dim nbpoints As Single
        nbpoints = 3
        Dim points(nbpoints - 1) As System.Drawing.Point
        ' Arrowheads are triangles 8 px long and 8 px wide, pointing along each axis. The same
        ' three-point array is reused for the second head.
        points(0).X = xS + length - 8
        points(0).Y = yS + 4
        points(1).X = xS + length - 8
        points(1).Y = yS - 4
        points(2).X = xS + length
        points(2).Y = yS
        myBuffer.Graphics.FillPolygon(brush, points)
        myBuffer.Graphics.DrawPolygon(pen, points)

        points(0).X = xS + 4
        points(0).Y = yS - length + 8
        points(1).X = xS - 4
        points(1).Y = yS - length + 8
        points(2).X = xS
        points(2).Y = yS - length

        myBuffer.Graphics.FillPolygon(brush, points)
        myBuffer.Graphics.DrawPolygon(pen, points)

    End Sub

End Class
