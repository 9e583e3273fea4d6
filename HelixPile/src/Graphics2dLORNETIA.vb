' Draws engineering cross-sections, dimension lines and axes into an off-screen GDI+ buffer, then
' copies that buffer to a control. define must run first: it allocates or adopts the buffer,
' records the target size and sets the midpoints. Most primitives use those midpoints as the world
' origin, with world x growing right and world y growing up, so screen Y = Midheight − scale·y.
' Primitives write only into myBuffer. rendering clears the buffer, runs the overridable draw and
' copies the result to a target Graphics, while RenderInPicture copies whatever is already there.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Drawing.Imaging

''' <summary>
''' Subclasses override draw to compose a picture from the primitives below. The untyped and Object
''' parameters are converted at run time, and scaled coordinates are rounded into integer Points.
''' </summary>
Public Class graphics2dLORNETIA
    ''' <summary>
    ''' Application-wide buffer context, set once in the constructor and used by define whenever it
    ''' allocates a new buffer.
    ''' </summary>
    Friend currentContext As BufferedGraphicsContext
    ''' <summary>
    ''' Off-screen surface that every primitive paints on; it is Nothing until define runs, so
    ''' drawing before define fails.
    ''' </summary>
    Friend myBuffer As BufferedGraphics
    Friend backgroundcolor As System.Drawing.Color
    Friend width As Single
    Friend height As Single
    ''' <summary>
    ''' Half the target width and height in pixels; together they are the screen position of world
    ''' point (0, 0).
    ''' </summary>
    Friend Midwidth As Single
    Friend Midheight As Single
    ''' <summary>
    ''' True when myBuffer was handed in by the caller, in which case define never disposes it.
    ''' </summary>
    Friend PredefinedBuff As Boolean
    Sub New()
        currentContext = BufferedGraphicsManager.Current
    End Sub
    ''' <summary>
    '''  definizione dell'ambiente grafico
    ''' </summary>
    ''' <param name="illustrationObject">oggetto sul quale disegnare</param>
    Overloads Sub define(ByRef illustrationObject As Object, ByRef backgroundcolor As Object, Optional ByVal usePredefinedBuff As Object = False, Optional ByRef PredefinedBuffer As Object = 0)
        ' The old flag is tested before it is overwritten, so only a buffer this class allocated
        ' itself is disposed; a caller-supplied buffer stays with the caller.
        If myBuffer IsNot Nothing AndAlso Not PredefinedBuff Then myBuffer.Dispose()
        PredefinedBuff = CBool(usePredefinedBuff)
        If PredefinedBuff Then
            ' The adopted buffer is used as is, but illustrationObject is still read below for the
            ' size and midpoints.
            myBuffer = CType(PredefinedBuffer, BufferedGraphics)
        Else
            ' illustrationObject is late-bound and must expose CreateGraphics, DisplayRectangle,
            ' width and height, as a Control does; the temporary Graphics only targets the
            ' allocation and is disposed right after.
            Using targetGraphics As Drawing.Graphics = illustrationObject.CreateGraphics
                myBuffer = currentContext.Allocate(targetGraphics, illustrationObject.DisplayRectangle)
            End Using
        End If
        ' Example: a 400×300 control gives Midwidth 200 and Midheight 150, so world point (1, 1)
        ' at scale 10 lands on pixel (210, 140).
        width = illustrationObject.width
        height = illustrationObject.height
        Midwidth = width / 2
        Midheight = height / 2
        Me.backgroundcolor = CType(backgroundcolor, Drawing.Color)
        ' Set on the buffer's Graphics, so antialiasing applies to every later primitive, adopted
        ' buffers included.
        myBuffer.Graphics.SmoothingMode = SmoothingMode.AntiAlias
    End Sub
    ''' <summary>
    ''' Full redraw: clearing first keeps the previous frame out, and without an override of draw
    ''' the result is a blank background.
    ''' </summary>
    Sub rendering(ByVal graphics As Object)
        myBuffer.Graphics.Clear(backgroundcolor)
        draw()
        myBuffer.Render(graphics)
    End Sub
    ''' <summary>
    ''' Copies the buffer as it stands, for callers that painted it with the primitives directly
    ''' instead of through draw.
    ''' </summary>
    Sub RenderInPicture(ByVal graphics As Object)
        myBuffer.Render(graphics)
    End Sub
    Sub clearBackGround()
        myBuffer.Graphics.Clear(backgroundcolor)
    End Sub
    ''' <summary>
    ''' questa funzione deve essere definita per ogni configurazione di disegno
    ''' </summary>
    Public Overridable Sub draw()

    End Sub
    ''' <summary>
    ''' Only indexes 0 to 3 are read, so x and y need at least four entries. Screen X = Midwidth +
    ''' scale·(xcenter + x) and screen Y = Midheight − scale·(ycenter + y); for example Midwidth
    ''' 200, scale 10, xcenter 1, x 2 gives X 230.
    ''' </summary>
    Sub drawFillTetrahedral(ByVal pen As Object, ByVal brush As Object, ByVal x() As Object, ByVal y() As Object, ByVal scale As Object, ByVal xcenter As Object, ByVal ycenter As Object)
        ' Upper bound 3 gives exactly four vertices.
        Dim pointsOUt(2 + 1) As Point
        Dim ii As Integer
        For ii = 0 To 3
            pointsOUt(ii).X = (Midwidth + scale * (xcenter + x(ii)))
            pointsOUt(ii).Y = (Midheight - scale * (ycenter + y(ii)))
        Next
        ' Fill comes before the outline so the border is painted on top and stays visible.
        myBuffer.Graphics.FillPolygon(brush, pointsOUt)
        myBuffer.Graphics.DrawPolygon(pen, pointsOUt)
    End Sub
    ''' <summary>
    ''' The vertical line sits dist world units left of the leftmost point when dist ≤ 0, or right
    ''' of the rightmost point otherwise. Tick half-length a is 4% of the distance between the
    ''' points. Example: x1 0, x2 2, Midwidth 100, scale 10, dist −1 gives xq = min(100, 120) − 10 =
    ''' 90.
    ''' </summary>
    Sub drawVertDim(ByVal x1, ByVal y1, ByVal x2, ByVal y2, ByVal value, ByVal dist, ByVal scale)
        Dim pen As Pen = Pens.Black
        Dim a As Double = 0.04 * Math.Sqrt((x1 - x2) ^ 2 + (y1 - y2) ^ 2)
        Dim xq As Integer
        If dist <= 0 Then xq = Math.Min(Midwidth + scale * x1, Midwidth + scale * x2) + scale * dist Else xq = Math.Max(Midwidth + scale * x1, Midwidth + scale * x2) + scale * dist
        Dim x11 As Integer = xq
        Dim y11 As Integer = Midheight - scale * y1
        Dim x21 As Integer = xq
        Dim y21 As Integer = Midheight - scale * y2
        'linea verticale
        myBuffer.Graphics.DrawLine(pen, xq, y11, x11, y21)
        'lineette inclinate
        myBuffer.Graphics.DrawLine(pen, Convert.ToInt32(xq - a * scale), y11, Convert.ToInt32(xq + a * scale), y11)
        myBuffer.Graphics.DrawLine(pen, Convert.ToInt32(x11 - a * scale), y21, Convert.ToInt32(x11 + a * scale), y21)
        ' The label's top-left corner is 5 px left of the line at the vertical midpoint.
        myBuffer.Graphics.DrawString(CStr(value), New Font("Arial", 10), Brushes.Black, xq - 5, (y11 + y21) / 2)
    End Sub
    ''' <summary>
    ''' Here xq holds a screen y. For dist ≤ 0 the base is the upper point (smaller screen y),
    ''' otherwise the lower one, and the line is shifted by −scale·dist pixels. Example: world y 0
    ''' and 3, Midheight 100, scale 10 give screen 100 and 70; dist 2 then gives xq = 100 − 20 = 80.
    ''' </summary>
    Sub drawHorDim(ByVal x1, ByVal y1, ByVal x2, ByVal y2, ByVal value, ByVal dist, ByVal scale)

        Dim pen As Pen = Pens.Black
        ' Dividing by scale here and multiplying back below makes each tick reach a fixed 8 px
        ' either side of the line at any scale.
        Dim aa As Double = 8 / scale
        Dim xq As Integer
        If dist <= 0 Then xq = Math.Min(Midheight - scale * y1, Midheight - scale * y2) - scale * dist Else xq = Math.Max(Midheight - scale * y1, Midheight - scale * y2) - scale * dist
        Dim x11 As Integer = Midwidth + scale * x1
        Dim x21 As Integer = Midwidth + scale * x2
        'linea orizzontale
        myBuffer.Graphics.DrawLine(pen, x11, xq, x21, xq)
        'lineette inclinate
        myBuffer.Graphics.DrawLine(pen, x11, Convert.ToInt32(xq - aa * scale), x11, Convert.ToInt32(xq + aa * scale))
        myBuffer.Graphics.DrawLine(pen, x21, Convert.ToInt32(xq - aa * scale), x21, Convert.ToInt32(xq + aa * scale))
        'stampo il valore
        Using labelFont As New Font("Arial", 10)
            Dim textsize As SizeF = myBuffer.Graphics.MeasureString(CStr(value), labelFont)
            ' The text is centred on the line's midpoint, and the rectangle is filled with the
            ' background colour first so the dimension line does not show through the label.
            Dim rect As New RectangleF(CSng((x11 + x21) / 2 - textsize.Width / 2), CSng(xq - textsize.Height / 2), textsize.Width, textsize.Height)
            Using backBrush As New SolidBrush(backgroundcolor)
                myBuffer.Graphics.FillRectangle(backBrush, rect)
            End Using
            myBuffer.Graphics.DrawString(CStr(value), labelFont, Brushes.Black, CSng((x11 + x21) / 2 - textsize.Width / 2), CSng(xq - textsize.Height / 2))
        End Using
    End Sub
    ''' <summary>
    ''' pointsIn may be any array whose elements have X and Y members; the output has the same
    ''' length and uses the same world-to-screen transform as drawFillTetrahedral.
    ''' </summary>
    Sub drawFillPolygon(ByVal pen, ByVal brush, ByVal pointsIn, ByVal scale, ByVal xcenter, ByVal ycenter)
        Dim pointsOUt(pointsIn.getupperbound(0)) As Point
        Dim ii As Integer
        For ii = 0 To pointsOut.GetUpperBound(0)
            pointsOUt(ii).X = (Midwidth + scale * (xcenter + pointsIn(ii).X))
            pointsOUt(ii).Y = (Midheight - scale * (ycenter + pointsIn(ii).y))
        Next
        myBuffer.Graphics.FillPolygon(brush, pointsOUt)
        myBuffer.Graphics.DrawPolygon(pen, pointsOUt)
    End Sub
    ''' <summary>
    ''' D is the distance between opposite flat sides and S the length of the horizontal and
    ''' vertical sides, both in world units and centred on (xcenter, ycenter). Vertices go around
    ''' starting from the bottom edge, and the octagon is regular only when S equals D·tan(22.5°).
    ''' </summary>
    Sub drawFillOctagon(ByVal pen, ByVal brush, ByVal D, ByVal S, ByVal scale, ByVal xcenter, ByVal ycenter)
        Dim N As Single = 8
        Dim Db As Single = scale * D
        Dim Sb As Single = scale * S
        Dim pointsOUt(N - 1) As Point
        pointsOut(0).X = Midwidth + scale * xcenter - Sb / 2
        pointsOut(0).Y = Midheight - scale * ycenter + Db / 2
        pointsOut(1).X = Midwidth + scale * xcenter + Sb / 2
        pointsOut(1).Y = Midheight - scale * ycenter + Db / 2
        pointsOut(2).X = Midwidth + scale * xcenter + Db / 2
        pointsOut(2).Y = Midheight - scale * ycenter + Sb / 2
        pointsOut(3).X = Midwidth + scale * xcenter + Db / 2
        pointsOut(3).Y = Midheight - scale * ycenter - Sb / 2
        pointsOut(4).X = Midwidth + scale * xcenter + Sb / 2
        pointsOut(4).Y = Midheight - scale * ycenter - Db / 2
        pointsOut(5).X = Midwidth + scale * xcenter - Sb / 2
        pointsOut(5).Y = Midheight - scale * ycenter - Db / 2
        pointsOut(6).X = Midwidth + scale * xcenter - Db / 2
        pointsOut(6).Y = Midheight - scale * ycenter - Sb / 2
        pointsOut(7).X = Midwidth + scale * xcenter - Db / 2
        pointsOut(7).Y = Midheight - scale * ycenter + Sb / 2
        myBuffer.Graphics.FillPolygon(brush, pointsOUt)
        myBuffer.Graphics.DrawPolygon(pen, pointsOUt)
    End Sub
    ''' <summary>
    ''' The outer octagon matches drawFillOctagon. The inner one moves each flat side inward by th
    ''' while keeping side length S, and the band between the two is filled.
    ''' </summary>
    Sub drawfillPipeOcta(ByVal pen, ByVal brush, ByVal D, ByVal S, ByVal th, ByVal scale, ByVal xcenter, ByVal ycenter)
        Dim N As Single = 8
        Dim Db As Single = scale * D
        Dim Sb As Single = scale * S
        Dim thb As Single = scale * th
        Dim pointsOUt(N - 1) As Point
        pointsOut(0).X = Midwidth + scale * xcenter - Sb / 2
        pointsOut(0).Y = Midheight - scale * ycenter + Db / 2
        pointsOut(1).X = Midwidth + scale * xcenter + Sb / 2
        pointsOut(1).Y = Midheight - scale * ycenter + Db / 2
        pointsOut(2).X = Midwidth + scale * xcenter + Db / 2
        pointsOut(2).Y = Midheight - scale * ycenter + Sb / 2
        pointsOut(3).X = Midwidth + scale * xcenter + Db / 2
        pointsOut(3).Y = Midheight - scale * ycenter - Sb / 2
        pointsOut(4).X = Midwidth + scale * xcenter + Sb / 2
        pointsOut(4).Y = Midheight - scale * ycenter - Db / 2
        pointsOut(5).X = Midwidth + scale * xcenter - Sb / 2
        pointsOut(5).Y = Midheight - scale * ycenter - Db / 2
        pointsOut(6).X = Midwidth + scale * xcenter - Db / 2
        pointsOut(6).Y = Midheight - scale * ycenter - Sb / 2
        pointsOut(7).X = Midwidth + scale * xcenter - Db / 2
        pointsOut(7).Y = Midheight - scale * ycenter + Sb / 2
        ' AddLines leaves the figure open; the Region built from the path treats it as a closed
        ' area for filling.
        Dim grPathExt As New Drawing2D.GraphicsPath(FillMode.Winding)
        grPathExt.AddLines(pointsOUt)
        Dim pointsIn(N - 1) As Point
        pointsIn(0).X = Midwidth + scale * xcenter - Sb / 2
        pointsIn(0).Y = Midheight - scale * ycenter + (Db / 2 - thb)
        pointsIn(1).X = Midwidth + scale * xcenter + Sb / 2
        pointsIn(1).Y = Midheight - scale * ycenter + (Db / 2 - thb)
        pointsIn(2).X = Midwidth + scale * xcenter + (Db / 2 - thb)
        pointsIn(2).Y = Midheight - scale * ycenter + Sb / 2
        pointsIn(3).X = Midwidth + scale * xcenter + (Db / 2 - thb)
        pointsIn(3).Y = Midheight - scale * ycenter - Sb / 2
        pointsIn(4).X = Midwidth + scale * xcenter + Sb / 2
        pointsIn(4).Y = Midheight - scale * ycenter - (Db / 2 - thb)
        pointsIn(5).X = Midwidth + scale * xcenter - Sb / 2
        pointsIn(5).Y = Midheight - scale * ycenter - (Db / 2 - thb)
        pointsIn(6).X = Midwidth + scale * xcenter - (Db / 2 - thb)
        pointsIn(6).Y = Midheight - scale * ycenter - Sb / 2
        pointsIn(7).X = Midwidth + scale * xcenter - (Db / 2 - thb)
        pointsIn(7).Y = Midheight - scale * ycenter + Sb / 2
        Dim grPathInt As New Drawing2D.GraphicsPath(FillMode.Winding)
        grPathInt.AddLines(pointsIn)
        Dim reg As New Region(grPathExt)
        ' Excluding the inner path leaves only the wall to fill, and both outlines are then
        ' stroked so the inner edge is visible.
        reg.Exclude(grPathInt)
        myBuffer.Graphics.FillRegion(brush, reg)
        myBuffer.Graphics.DrawPolygon(pen, pointsOUt)
        myBuffer.Graphics.DrawPolygon(pen, pointsIn)
    End Sub
    ''' <summary>
    ''' The circle is a 30-sided polygon rather than a true ellipse. On Error Resume Next makes any
    ''' run-time error skip its statement and carry on.
    ''' </summary>
    Sub drawFillCircle(ByVal pen As Object, ByVal brush As Object, ByVal diameter As Object, ByVal scale As Object, ByVal xcenter As Object, ByVal ycenter As Object, Optional ByVal minimumScale As Object = False)
        On Error Resume Next
        ' With minimumScale set, the on-screen diameter is raised to at least 6 px. Example: scale
        ' 2, diameter 1 gives max(2, 6) / 2 = 3 world units, drawn 6 px wide.
        If CBool(minimumScale) Then diameter = Math.Max(scale * diameter, 6) / scale
        Dim x1 As Single = Midwidth - scale * (-xcenter + diameter / 2)
        Dim y1 As Single = Midheight - scale * (ycenter + diameter / 2)
        Dim x2 As Single = Midwidth + scale * (xcenter + diameter / 2)
        Dim y2 As Single = Midheight + scale * (-ycenter + diameter / 2)
        'possibilità di personalizzazione del cerchio:
        Dim N As Single = 30
        Dim RR As Single = scale * diameter / 2
        Dim pointsOUt(N - 1) As Point
        With pointsOUt
            Dim ii As Single
            For ii = 0 To N - 1
                ' Vertex ii sits at angle 2π·(ii+1)/N, with sin giving X and cos giving Y. The
                ' first vertex is therefore just past the bottom of the circle on screen, and the
                ' last lands exactly on it.
                pointsOUt(ii).X = Midwidth + scale * xcenter + RR * Math.Sin(((ii + 1) / N) * 2 * Math.PI)
                pointsOUt(ii).Y = Midheight - scale * ycenter + RR * Math.Cos(((ii + 1) / N) * 2 * Math.PI)
            Next
        End With
        myBuffer.Graphics.FillPolygon(brush, pointsOUt)
        myBuffer.Graphics.DrawPolygon(pen, pointsOUt)
Err_:
    End Sub
    ''' <summary>
    ''' Angles are in radians, and because Y is added, increasing angles run clockwise on screen.
    ''' The 70 vertices go from just past angleStart to angleEnd without the centre, so the polygon
    ''' closes along the chord and fills a circular segment, not a pie slice.
    ''' </summary>
    Sub drawFillArc(ByVal pen, ByVal brush, ByVal diameter, ByVal angleStart, ByVal angleEnd, ByVal scale, ByVal xcenter, ByVal ycenter)
        On Error Resume Next
        Dim x1 As Single = Midwidth - scale * (-xcenter + diameter / 2)
        Dim y1 As Single = Midheight - scale * (ycenter + diameter / 2)
        Dim x2 As Single = Midwidth + scale * (xcenter + diameter / 2)
        Dim y2 As Single = Midheight + scale * (-ycenter + diameter / 2)
        'possibilità di personalizzazione del cerchio:
        Dim N As Single = 70
        Dim RR As Single = scale * diameter / 2
        Dim pointsOUt(N - 1) As Point
        With pointsOUt
            Dim ii As Single
            For ii = 0 To N - 1
                pointsOUt(ii).X = Midwidth + scale * xcenter + RR * Math.Cos(((ii + 1) / N) * (angleEnd - angleStart) + angleStart)
                pointsOUt(ii).Y = Midheight - scale * ycenter + RR * Math.Sin(((ii + 1) / N) * (angleEnd - angleStart) + angleStart)
            Next
        End With
        myBuffer.Graphics.FillPolygon(brush, pointsOUt)
        myBuffer.Graphics.DrawPolygon(pen, pointsOUt)
Err_:
    End Sub
    ''' <summary>
    ''' Uses the bounding box of a true ellipse, where x2 − x1 and y2 − y1 both come out as
    ''' scale·diameter.
    ''' </summary>
    Sub drawCircle(ByVal pen, ByVal diameter, ByVal scale, ByVal xcenter, ByVal ycenter)

        Dim x1 As Single = Midwidth - scale * (-xcenter + diameter / 2)
        Dim y1 As Single = Midheight - scale * (ycenter + diameter / 2)
        Dim x2 As Single = Midwidth + scale * (xcenter + diameter / 2)
        Dim y2 As Single = Midheight + scale * (-ycenter + diameter / 2)
        myBuffer.Graphics.DrawEllipse(pen, x1, y1, x2 - x1, y2 - y1)

    End Sub
    ''' <summary>
    ''' Draws a b by h rectangle centred on (xcenter, ycenter) and rotated by theta radians;
    ''' negating theta makes positive angles turn clockwise on screen. The rotation is done in world
    ''' units before scaleX and scaleY, so unequal scales distort the rotated shape.
    ''' </summary>
    Sub drawFillQuad(ByVal pen, ByVal brush, ByVal b, ByVal h, ByVal theta, ByVal scaleX, ByVal scaleY, ByVal xcenter, ByVal ycenter)
        theta = -theta
        Dim N As Single = 4
        Dim pointsout(N - 1) As Point
        pointsout(0).X = Midwidth + scaleX * (xcenter - b / 2 * Math.Cos(theta) - h / 2 * (-Math.Sin(theta)))
        pointsout(0).Y = Midheight - scaleY * (ycenter - b / 2 * Math.Sin(theta) - h / 2 * Math.Cos(theta))
        pointsout(1).X = Midwidth + scaleX * (xcenter - b / 2 * Math.Cos(theta) + h / 2 * (-Math.Sin(theta)))
        pointsout(1).Y = Midheight - scaleY * (ycenter - b / 2 * Math.Sin(theta) + h / 2 * Math.Cos(theta))
        pointsout(2).X = Midwidth + scaleX * (xcenter + b / 2 * Math.Cos(theta) + h / 2 * (-Math.Sin(theta)))
        pointsout(2).Y = Midheight - scaleY * (ycenter + b / 2 * Math.Sin(theta) + h / 2 * Math.Cos(theta))
        pointsout(3).X = Midwidth + scaleX * (xcenter + b / 2 * Math.Cos(theta) - h / 2 * (-Math.Sin(theta)))
        pointsout(3).Y = Midheight - scaleY * (ycenter + b / 2 * Math.Sin(theta) - h / 2 * Math.Cos(theta))
        myBuffer.Graphics.FillPolygon(brush, pointsout)
        myBuffer.Graphics.DrawPolygon(pen, pointsout)
    End Sub
    ''' <summary>
    ''' Draws a ring with outer radius diameter/2 and inner radius diameter/2 − th, each traced with
    ''' 70 vertices starting the same way as drawFillCircle.
    ''' </summary>
    Sub drawfillPipe(ByVal pen, ByVal brush, ByVal diameter, ByVal th, ByVal scale, ByVal xcenter, ByVal ycenter)
        'possibilità di personalizzazione del cerchio:
        Dim N As Single = 70
        Dim RR As Single = scale * diameter / 2
        Dim pointsOUt(N - 1) As Point
        Dim ii As Single
        For ii = 0 To N - 1
            pointsOUt(ii).X = Midwidth + scale * xcenter + RR * Math.Sin(((ii + 1) / N) * 2 * Math.PI)
            pointsOUt(ii).Y = Midheight - scale * ycenter + RR * Math.Cos(((ii + 1) / N) * 2 * Math.PI)
        Next
        Dim grPathExt As New Drawing2D.GraphicsPath(FillMode.Winding)
        grPathExt.AddLines(pointsOUt)
        ' RR is reused for the inner radius once the outer points are done; for example diameter
        ' 10 and th 1 give an inner radius of 4.
        RR = scale * (diameter / 2 - th)
        Dim pointsIn(N - 1) As Point
        For ii = 0 To N - 1
            pointsIn(ii).X = Midwidth + scale * xcenter + RR * Math.Sin(((ii + 1) / N) * 2 * Math.PI)
            pointsIn(ii).Y = Midheight - scale * ycenter + RR * Math.Cos(((ii + 1) / N) * 2 * Math.PI)
        Next
        Dim grPathInt As New Drawing2D.GraphicsPath(FillMode.Winding)
        grPathInt.AddLines(pointsIn)
        Dim reg As New Region(grPathExt)
        reg.Exclude(grPathInt)
        myBuffer.Graphics.FillRegion(brush, reg)
        myBuffer.Graphics.DrawPolygon(pen, pointsOUt)
        myBuffer.Graphics.DrawPolygon(pen, pointsIn)
    End Sub
    ''' <summary>
    ''' Axis-aligned rectangle b wide and h high, centred on (xcenter, ycenter) with separate x and
    ''' y scales; (x1, y1) is its top-left pixel.
    ''' </summary>
    Sub drawFillRectangular(ByVal pen, ByVal brush, ByVal b, ByVal h, ByVal scaleX, ByVal scaleY, ByVal xcenter, ByVal ycenter)

        Dim x1 As Single = Midwidth - scaleX * (-xcenter + b / 2)
        Dim y1 As Single = Midheight - scaleY * (ycenter + h / 2)
        Dim x2 As Single = Midwidth + scaleX * (xcenter + b / 2)
        Dim y2 As Single = Midheight + scaleY * (-ycenter + h / 2)

        myBuffer.Graphics.FillRectangle(brush, x1, y1, x2 - x1, y2 - y1)
        myBuffer.Graphics.DrawRectangle(pen, x1, y1, x2 - x1, y2 - y1)

    End Sub
    ''' <summary>
    ''' Trapezoid of height h, b2 wide at its local bottom and b1 wide at its local top. It is
    ''' rotated by theta radians counter-clockwise on screen, since theta is not negated here as it
    ''' is in drawFillQuad.
    ''' </summary>
    Sub drawFillCone(ByVal pen, ByVal brush, ByVal b1, ByVal b2, ByVal theta, ByVal h, ByVal scaleX, ByVal scaleY, ByVal xcenter, ByVal ycenter)
        Dim N As Single = 4
        Dim pointsout(N - 1) As Point
        pointsout(0).X = Midwidth + scaleX * (xcenter - b2 / 2 * Math.Cos(theta) - h / 2 * (-Math.Sin(theta)))
        pointsout(0).Y = Midheight - scaleY * (ycenter - b2 / 2 * Math.Sin(theta) - h / 2 * Math.Cos(theta))
        pointsout(1).X = Midwidth + scaleX * (xcenter - b1 / 2 * Math.Cos(theta) + h / 2 * (-Math.Sin(theta)))
        pointsout(1).Y = Midheight - scaleY * (ycenter - b1 / 2 * Math.Sin(theta) + h / 2 * Math.Cos(theta))
        pointsout(2).X = Midwidth + scaleX * (xcenter + b1 / 2 * Math.Cos(theta) + h / 2 * (-Math.Sin(theta)))
        pointsout(2).Y = Midheight - scaleY * (ycenter + b1 / 2 * Math.Sin(theta) + h / 2 * Math.Cos(theta))
        pointsout(3).X = Midwidth + scaleX * (xcenter + b2 / 2 * Math.Cos(theta) - h / 2 * (-Math.Sin(theta)))
        pointsout(3).Y = Midheight - scaleY * (ycenter + b2 / 2 * Math.Sin(theta) - h / 2 * Math.Cos(theta))
        myBuffer.Graphics.FillPolygon(brush, pointsout)
        myBuffer.Graphics.DrawPolygon(pen, pointsout)
    End Sub
    ''' <summary>
    ''' Outline-only form of drawFillRectangular, with the same corner arithmetic.
    ''' </summary>
    Sub drawRectangular(ByVal pen, ByVal brush, ByVal b, ByVal h, ByVal scaleX, ByVal scaleY, ByVal xcenter, ByVal ycenter)

        Dim x1 As Single = Midwidth - scaleX * (-xcenter + b / 2)
        Dim y1 As Single = Midheight - scaleY * (ycenter + h / 2)
        Dim x2 As Single = Midwidth + scaleX * (xcenter + b / 2)
        Dim y2 As Single = Midheight + scaleY * (-ycenter + h / 2)
        myBuffer.Graphics.DrawRectangle(pen, x1, y1, x2 - x1, y2 - y1)

    End Sub
    ''' <summary>
    ''' Unlike the other primitives, the points are only scaled. There is no midpoint offset and no
    ''' Y flip, so (0, 0) is the buffer's top-left corner and y grows downward.
    ''' </summary>
    Sub drawTriangle(ByVal pen, ByVal brush, ByVal x1, ByVal y1, ByVal x2, ByVal y2, ByVal x3, ByVal y3, ByVal scaleX, ByVal scaleY)
        Dim pointsout(0 To 2) As Point
        pointsout(0).X = scaleX * x1
        pointsout(0).Y = scaleY * y1
        pointsout(1).X = scaleX * x2
        pointsout(1).Y = scaleY * y2
        pointsout(2).X = scaleX * x3
        pointsout(2).Y = scaleY * y3
        myBuffer.Graphics.FillPolygon(brush, pointsout)
        myBuffer.Graphics.DrawPolygon(pen, pointsout)
    End Sub
    ''' <summary>
    ''' Fill with no border, using the same geometry as drawFillRectangular.
    ''' </summary>
    Sub drawFillRectangularNB(ByVal pen, ByVal brush, ByVal b, ByVal h, ByVal scaleX, ByVal scaleY, ByVal xcenter, ByVal ycenter)
        Dim x1 As Single = Midwidth - scaleX * (-xcenter + b / 2)
        Dim y1 As Single = Midheight - scaleY * (ycenter + h / 2)
        Dim x2 As Single = Midwidth + scaleX * (xcenter + b / 2)
        Dim y2 As Single = Midheight + scaleY * (-ycenter + h / 2)
        myBuffer.Graphics.FillRectangle(brush, x1, y1, x2 - x1, y2 - y1)
    End Sub
    ''' <summary>
    ''' Arguments come as x1, x2, y1, y2 rather than as point pairs. Each scaled coordinate is
    ''' rounded to an integer before the midpoint offset is applied.
    ''' </summary>
    Sub drawline(ByVal pen, ByVal x1, ByVal x2, ByVal y1, ByVal y2, ByVal scalex, ByVal scaley)
        myBuffer.Graphics.DrawLine(pen, Midwidth + Convert.ToInt32(scalex * x1), Midheight - Convert.ToInt32(scaley * y1), Midwidth + Convert.ToInt32(scalex * x2), Midheight - Convert.ToInt32(scaley * y2))
    End Sub
    ''' <summary>
    ''' The world point becomes the top-left corner of the 7-point text.
    ''' </summary>
    Sub drawtext(ByVal word, ByVal x, ByVal y, ByVal scaleX, ByVal scaleY)
        Using labelFont As New Font("Arial", 7, FontStyle.Regular)
            myBuffer.Graphics.DrawString(CStr(word), labelFont, Brushes.Black, New PointF(Midwidth + Convert.ToInt32(scaleX * x), Midheight - Convert.ToInt32(scaleY * y)))
        End Using
    End Sub
    ''' <summary>
    ''' Gaps are fixed in pixels and turned into world units by dividing by the scale. Spans wider
    ''' than 50 px get a split line with a gap from 14 px left to 19 px right of the midpoint for
    ''' the label; narrower spans get a whole line and a label lifted 7 px further.
    ''' </summary>
    Sub drawHorizontalDimensions(ByVal pen, ByVal x1, ByVal x2, ByVal y1, ByVal y2, ByVal text, ByVal scalex, ByVal scaley)
        Dim offsetText As Single
        ' Example: scalex 10, x1 0, x2 8 gives 8 > 5, so the split branch runs.
        If x2 - x1 > 50 / scalex Then
            drawline(pen, x1, (x1 + x2) / 2 - 14 / scalex, y1, y2, scalex, scaley)
            drawline(pen, (x1 + x2) / 2 + 19 / scalex, x2, y1, y2, scalex, scaley)
            offsetText = 0
        Else
            drawline(pen, x1, x2, y1, y2, scalex, scaley)
            offsetText = 7
        End If
        ' End ticks are 10 px tall, centred on each endpoint.
        drawline(pen, x1, x1, y1 - 5 / scaley, y1 + 5 / scaley, scalex, scaley)
        drawline(pen, x2, x2, y2 - 5 / scaley, y2 + 5 / scaley, scalex, scaley)
        ' The label starts 10 px left of the midpoint and 5 px above the line, since world y grows
        ' upward.
        drawtext(text, (x2 + x1) / 2 - 10 / scalex, (y1 + y2) / 2 + 5 / scaley + offsetText / scaley, scalex, scaley)
    End Sub
    ''' <summary>
    ''' Unlike the horizontal version, the line is always split around the vertical midpoint. Ticks
    ''' are 10 px wide, and the label sits 5 px left of and 10 px above the midpoint.
    ''' </summary>
    Sub drawVerticalDimensions(ByVal pen, ByVal x1, ByVal x2, ByVal y1, ByVal y2, ByVal text, ByVal scalex, ByVal scaley)
        drawline(pen, x1, x2, y1, (y1 + y2) / 2 - 14 / scaley, scalex, scaley)
        drawline(pen, x1, x2, (y1 + y2) / 2 + 19 / scaley, y2, scalex, scaley)
        drawline(pen, x1 - 5 / scalex, x1 + 5 / scalex, y1, y1, scalex, scaley)
        drawline(pen, x2 - 5 / scalex, x2 + 5 / scalex, y2, y2, scalex, scaley)
        drawtext(text, (x2 + x1) / 2 - 5 / scalex, (y1 + y2) / 2 + 10 / scaley, scalex, scaley)
    End Sub

    ''' <summary>
    ''' W is kept from the bottom up to height Ho, then tapers to Wo at height H, centred
    ''' horizontally on xcenter. With a neck the shape is 1.1·H tall and centred vertically on
    ''' ycenter, ending in a straight Wo-wide neck; without one, ycenter is the top edge. Example: H
    ''' 10 with a neck spans ycenter − 5.5 to ycenter + 5.5, neck from ycenter + 4.5.
    ''' </summary>
    Friend Sub drawBelledCaisson(ByVal pen, ByVal brush, ByVal WithNeck, ByVal H, ByVal W, ByVal Ho, ByVal Wo, ByVal scaleX, ByVal ScaleY, ByVal xcenter, ByVal ycenter)

        If WithNeck Then
            Dim pointsin(7) As Point
            pointsin(0).X = Midwidth + scaleX * (xcenter - W / 2)
            pointsin(0).Y = Midheight - ScaleY * (ycenter - (1.1 * H) / 2)
            pointsin(1).X = Midwidth + scaleX * (xcenter + W / 2)
            pointsin(1).Y = Midheight - ScaleY * (ycenter - (1.1 * H) / 2)
            pointsin(2).X = Midwidth + scaleX * (xcenter + W / 2)
            pointsin(2).Y = Midheight - ScaleY * (ycenter - (1.1 * H) / 2 + Ho)
            pointsin(3).X = Midwidth + scaleX * (xcenter + Wo / 2)
            pointsin(3).Y = Midheight - ScaleY * (ycenter - (1.1 * H) / 2 + H)
            pointsin(4).X = Midwidth + scaleX * (xcenter + Wo / 2)
            pointsin(4).Y = Midheight - ScaleY * (ycenter - (1.1 * H) / 2 + 1.1 * H)
            pointsin(5).X = Midwidth + scaleX * (xcenter - Wo / 2)
            pointsin(5).Y = Midheight - ScaleY * (ycenter - (1.1 * H) / 2 + 1.1 * H)
            pointsin(6).X = Midwidth + scaleX * (xcenter - Wo / 2)
            pointsin(6).Y = Midheight - ScaleY * (ycenter - (1.1 * H) / 2 + H)
            pointsin(7).X = Midwidth + scaleX * (xcenter - W / 2)
            pointsin(7).Y = Midheight - ScaleY * (ycenter - (1.1 * H) / 2 + Ho)
            myBuffer.Graphics.FillPolygon(brush, pointsin)
            myBuffer.Graphics.DrawPolygon(pen, pointsin)
        Else
            ' Six vertices, running from ycenter − H at the bottom up to a flat top at ycenter.
            Dim pointsin(5) As Point
            pointsin(0).X = Midwidth + scaleX * (xcenter - W / 2)
            pointsin(0).Y = Midheight - ScaleY * (ycenter - H)
            pointsin(1).X = Midwidth + scaleX * (xcenter + W / 2)
            pointsin(1).Y = Midheight - ScaleY * (ycenter - H)
            pointsin(2).X = Midwidth + scaleX * (xcenter + W / 2)
            pointsin(2).Y = Midheight - ScaleY * (ycenter - H + Ho)
            pointsin(3).X = Midwidth + scaleX * (xcenter + Wo / 2)
            pointsin(3).Y = Midheight - ScaleY * (ycenter - H + H)
            pointsin(4).X = Midwidth + scaleX * (xcenter - Wo / 2)
            pointsin(4).Y = Midheight - ScaleY * (ycenter - H + H)
            pointsin(5).X = Midwidth + scaleX * (xcenter - W / 2)
            pointsin(5).Y = Midheight - ScaleY * (ycenter - H + Ho)
            myBuffer.Graphics.FillPolygon(brush, pointsin)
            myBuffer.Graphics.DrawPolygon(pen, pointsin)
        End If

    End Sub
    ''' <summary>
    ''' Rectangular tube with outer size B by H centred on (xc, yc). Walls are tb thick left and
    ''' right and th thick top and bottom; for example H 10, B 6, th 1, tb 0.5 leave a 5 by 8
    ''' opening.
    ''' </summary>
    Friend Sub drawHollowRectangular(ByVal pen, ByVal brush, ByVal H, ByVal B, ByVal th, ByVal tb, ByVal scalex, ByVal scaley, ByVal xc, ByVal yc, ByVal theta)

        Dim N As Single = 4
        Dim pointsExt(N - 1) As Point
        pointsExt(0).X = Midwidth + scalex * (xc - B / 2)
        pointsExt(0).Y = Midheight - scaley * (yc - H / 2)
        pointsExt(1).X = Midwidth + scalex * (xc + B / 2)
        pointsExt(1).Y = Midheight - scaley * (yc - H / 2)
        pointsExt(2).X = Midwidth + scalex * (xc + B / 2)
        pointsExt(2).Y = Midheight - scaley * (yc + H / 2)
        pointsExt(3).X = Midwidth + scalex * (xc - B / 2)
        pointsExt(3).Y = Midheight - scaley * (yc + H / 2)
        Dim pointsInt(N - 1) As Point
        pointsInt(0).X = Midwidth + scalex * (xc - (B - 2 * tb) / 2)
        pointsInt(0).Y = Midheight - scaley * (yc - (H - 2 * th) / 2)
        pointsInt(1).X = Midwidth + scalex * (xc + (B - 2 * tb) / 2)
        pointsInt(1).Y = Midheight - scaley * (yc - (H - 2 * th) / 2)
        pointsInt(2).X = Midwidth + scalex * (xc + (B - 2 * tb) / 2)
        pointsInt(2).Y = Midheight - scaley * (yc + (H - 2 * th) / 2)
        pointsInt(3).X = Midwidth + scalex * (xc - (B - 2 * tb) / 2)
        pointsInt(3).Y = Midheight - scaley * (yc + (H - 2 * th) / 2)
        ' theta is in radians; at 0 the rotation and its extra rounding are skipped.
        If theta <> 0 Then


            Dim x, y As Single
            Dim ii As Single
            For ii = 1 To N
                ' Each vertex becomes a pixel offset from the shape's centre with y pointing up,
                ' so the rotation turns about the centre, counter-clockwise on screen.
                x = pointsExt(ii - 1).X - Midwidth - scalex * xc
                y = -(pointsExt(ii - 1).Y - Midheight) - scaley * yc
                ' Rotated offsets are stored relative to the buffer midpoint only, and the next
                ' loop adds the centre back. Points hold integers, so every step rounds.
                pointsExt(ii - 1).X = Midwidth + (x * Math.Cos(theta) - y * Math.Sin(theta))
                pointsExt(ii - 1).Y = Midheight - (y * Math.Cos(theta) + x * Math.Sin(theta))

                x = pointsInt(ii - 1).X - Midwidth - scalex * xc
                y = -(pointsInt(ii - 1).Y - Midheight) - scaley * yc
                pointsInt(ii - 1).X = Midwidth + (x * Math.Cos(theta) - y * Math.Sin(theta))
                pointsInt(ii - 1).Y = Midheight - (y * Math.Cos(theta) + x * Math.Sin(theta))
            Next

            Dim iii As Single
            For iii = 1 To N
                ' Translating by +scalex·xc and −scaley·yc puts the rotated shape back on its
                ' centre.
                pointsExt(iii - 1).X = (scalex * xc) + pointsExt(iii - 1).X
                pointsExt(iii - 1).Y = (-scaley * yc) + pointsExt(iii - 1).Y

                pointsInt(iii - 1).X = (scalex * xc) + pointsInt(iii - 1).X
                pointsInt(iii - 1).Y = (-scaley * yc) + pointsInt(iii - 1).Y
            Next
        End If

        Dim grPathExt As New Drawing2D.GraphicsPath(FillMode.Winding)
        grPathExt.AddLines(pointsExt)
        Dim grPathIn As New Drawing2D.GraphicsPath(FillMode.Winding)
        grPathIn.AddLines(pointsInt)
        Dim reg As New Region(grPathExt)
        ' As in drawfillPipe, only the wall is filled, and then both outlines are stroked.
        reg.Exclude(grPathIn)

        myBuffer.Graphics.FillRegion(brush, reg)
        myBuffer.Graphics.DrawPolygon(pen, pointsExt)
        myBuffer.Graphics.DrawPolygon(pen, pointsInt)


    End Sub

    ''' <summary>
    ''' Clears the given Graphics to the PictureBox's own back colour; myBuffer is not touched.
    ''' </summary>
    Sub DrawEmpty(ByRef illustration As PictureBox, ByRef graphics As Drawing.Graphics)
        graphics.Clear(illustration.BackColor)
    End Sub
    ''' <summary>
    ''' Works in pixels, not world units: xcenter and ycenter offset the origin from the buffer
    ''' midpoint with y up, and length is the arrow length. The x axis points right and the y axis
    ''' up, each with an 8 px long, 8 px wide filled arrowhead and its label just past the tip.
    ''' </summary>
    Sub drawCartesian(ByVal pen As Pen, ByVal brush As Brush, ByVal xstr As String, ByVal ystr As String, ByVal xcenter As Double, ByVal ycenter As Double, ByVal length As Double)
        Dim ca As Single = Midwidth + xcenter
        Dim cb As Single = Midheight - ycenter
        myBuffer.Graphics.DrawLine(pen, Convert.ToInt32(ca), Convert.ToInt32(cb), Convert.ToInt32(ca + length), Convert.ToInt32(cb))
        myBuffer.Graphics.DrawLine(pen, Convert.ToInt32(ca), Convert.ToInt32(cb), Convert.ToInt32(ca), Convert.ToInt32(cb - length))

        myBuffer.Graphics.DrawString(xstr, New Font("Arial", 7, FontStyle.Regular), Brushes.Black, New PointF(Convert.ToInt32(ca + length + 2), Convert.ToInt32(cb - 4)))
        myBuffer.Graphics.DrawString(ystr, New Font("Arial", 7, FontStyle.Regular), Brushes.Black, New PointF(Convert.ToInt32(ca + 2), Convert.ToInt32(cb - length - 4)))


        ' One three-point array serves both arrowheads; the y-arrow values overwrite the x-arrow
        ' only after it has been drawn.
        Dim pointsOUt(3 - 1) As Point
        'freccia x
        pointsOut(0).X = ca + length - 8
        pointsOut(0).Y = cb + 4
        pointsOut(1).X = ca + length - 8
        pointsOut(1).Y = cb - 4
        pointsOut(2).X = ca + length
        pointsOut(2).Y = cb
        myBuffer.Graphics.FillPolygon(brush, pointsOUt)
        myBuffer.Graphics.DrawPolygon(pen, pointsOUt)
        'freccia y
        pointsOut(0).X = ca + 4
        pointsOut(0).Y = cb - length + 8
        pointsOut(1).X = ca - 4
        pointsOut(1).Y = cb - length + 8
        pointsOut(2).X = ca
        pointsOut(2).Y = cb - length
        myBuffer.Graphics.FillPolygon(brush, pointsOUt)
        myBuffer.Graphics.DrawPolygon(pen, pointsOUt)

    End Sub


End Class
