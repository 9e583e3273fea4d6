''' <summary>
''' Draws 2D sketches of steel sections, pipes, caissons and dimension lines into an off-screen
''' buffer and copies that buffer onto a control. define must run first: it takes or allocates the
''' BufferedGraphics, records the control size and makes the control centre the model origin. Every
''' shape method maps model coordinates to pixels as Midwidth + scale·x and Midheight − scale·y, so
''' model y grows upward, and paints into myBuffer.Graphics. rendering clears the buffer, calls the
''' overridable draw hook and copies the result to the target Graphics; nothing reaches the screen
''' until rendering or RenderInPicture runs. drawSteelBeam and drawSteelBeamDimensions branch on the
''' beam's type code and hand off to the polygon, ring and dimension helpers.
''' </summary>
Public Class Graphics2D
    ''' <summary>
    ''' Shared double-buffering context of the application; define allocates new buffers from it
    ''' when the caller supplies none.
    ''' </summary>
    Friend currentContext As BufferedGraphicsContext = BufferedGraphicsManager.Current
    ''' <summary>
    ''' The off-screen surface that every draw method paints into. It is Nothing until define runs,
    ''' so any drawing call made before then raises a null reference error.
    ''' </summary>
    Friend myBuffer As BufferedGraphics
    Friend backgroundcolor As Color
    ''' <summary>
    ''' Control size in pixels, taken when define runs; a later resize is not seen until define is
    ''' called again.
    ''' </summary>
    Friend width As Single
    Friend height As Single
    ''' <summary>
    ''' Pixel position of the model origin (0,0), the centre of the control. Example: a 400×300
    ''' control gives 200 and 150.
    ''' </summary>
    Friend Midwidth As Single
    Friend Midheight As Single
    ''' <summary>
    ''' True when the caller supplied the buffer. define then leaves that buffer undisposed on its
    ''' next call, because this object did not allocate it.
    ''' </summary>
    Friend PredefinedBuff As Boolean

    ''' <summary>
    ''' Call this before any drawing, and again whenever the control's size changes.
    ''' illustrationObject is late-bound and must offer CreateGraphics, DisplayRectangle, width and
    ''' height, as a WinForms control does. PredefinedBuffer is read only when usePredefinedBuff is
    ''' True.
    ''' </summary>
    Sub define(ByRef illustrationObject As Object, ByRef backgroundcolor As Object, Optional ByVal usePredefinedBuff As Object = False, Optional ByRef PredefinedBuffer As Object = 0)

        ' Releases the old buffer only if this object allocated it, so a borrowed buffer stays
        ' alive for its owner. Disposing before reassignment keeps repeated define calls from
        ' leaking buffers.
        If myBuffer IsNot Nothing AndAlso Not PredefinedBuff Then myBuffer.Dispose()
        PredefinedBuff = usePredefinedBuff
        If PredefinedBuff = True Then
            myBuffer = PredefinedBuffer
        Else
            ' This Graphics serves only as the template for Allocate, so it can be disposed at
            ' once; the buffer keeps its own surface sized to DisplayRectangle.
            Using targetGraphics As Graphics = illustrationObject.CreateGraphics
                myBuffer = currentContext.Allocate(targetGraphics, illustrationObject.DisplayRectangle)
            End Using
        End If

        width = illustrationObject.width
        height = illustrationObject.height
        ' Halving the size puts the model origin at the control centre.
        Midwidth = width / 2
        Midheight = height / 2
        Me.backgroundcolor = backgroundcolor
        ' Antialiasing is set on the buffer's Graphics, so it applies to every shape drawn
        ' afterwards, a borrowed buffer included.
        myBuffer.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
    End Sub
    ''' <summary>
    ''' The order matters: without the clear before draw, the previous frame would stay visible
    ''' under the new one.
    ''' </summary>
    Sub rendering(ByVal graphics As Object) '"graphics" refers to the graphics of the control(illustrationObject) on which to render the Buffer
        myBuffer.Graphics.Clear(backgroundcolor)
        draw()
        myBuffer.Render(graphics)
    End Sub
    ''' <summary>
    ''' Copies the buffer as it stands, with no clear and no call to draw, so it shows whatever the
    ''' shape methods have already painted.
    ''' </summary>
    Sub RenderInPicture(ByVal graphics As Object)
        myBuffer.Render(graphics)
    End Sub

    ''' <summary>
    ''' Lets a caller build a frame step by step: clear, call shape methods, then call
    ''' RenderInPicture.
    ''' </summary>
    Sub clearBackGround()
        myBuffer.Graphics.Clear(backgroundcolor)
    End Sub
    ''' <summary>
    ''' Empty hook that rendering calls between the clear and the copy; a subclass places its shape
    ''' calls here.
    ''' </summary>
    Overridable Sub draw()
    End Sub

    ''' <summary>
    ''' x and y need at least four entries each; only indices 0 to 3 are read, each offset by the
    ''' centre and scaled. Example: Midwidth 200, Midheight 150, scale 10, xcenter 1, ycenter 0,
    ''' x(0) 2, y(0) 0 gives corner (230, 150).
    ''' </summary>
    Sub drawFillTetrahedral(ByVal pen As Object, ByVal brush As Object, ByVal x() As Object, ByVal y() As Object, ByVal scale As Object, ByVal xcenter As Object, ByVal ycenter As Object)
        Dim buffpoint(3) As Point
        For i = 0 To 3
            ' Point holds integers, so each pixel coordinate is rounded on assignment. The Y term
            ' is subtracted so that model y grows upward on screen.
            buffpoint(i).X = Midwidth + scale * (xcenter + x(i))
            buffpoint(i).Y = Midheight - scale * (ycenter + y(i))
        Next
        myBuffer.Graphics.FillPolygon(brush, buffpoint)
        myBuffer.Graphics.DrawPolygon(pen, buffpoint)
    End Sub
    ''' <summary>
    ''' Octagon whose horizontal and vertical flats lie D apart and are each S long, joined by four
    ''' slanted edges. Example with scale 1, D 10, S 4 and the centre at the origin: vertices at
    ''' (±2, ±5) and (±5, ±2) around the pixel centre.
    ''' </summary>
    Sub drawFillOctagon(ByVal pen As Object, ByVal brush As Object, ByVal D As Object, ByVal S As Object, ByVal scale As Object, ByVal xcenter As Object, ByVal ycenter As Object)
        Dim nbpoint As Single = 8
        Dim d1 As Single = scale * D
        Dim s1 As Single = scale * S
        Dim buffpoint(nbpoint - 1) As Point

        ' The vertices run around the outline in order, which keeps the polygon from crossing
        ' itself; swapping any two would give a bow-tie.
        buffpoint(0).X = Midwidth + scale * xcenter - s1 / 2
        buffpoint(0).Y = Midheight - scale * ycenter + d1 / 2
        buffpoint(1).X = Midwidth + scale * xcenter + s1 / 2
        buffpoint(1).Y = Midheight - scale * ycenter + d1 / 2
        buffpoint(2).X = Midwidth + scale * xcenter + d1 / 2
        buffpoint(2).Y = Midheight - scale * ycenter + s1 / 2
        buffpoint(3).X = Midwidth + scale * xcenter + d1 / 2
        buffpoint(3).Y = Midheight - scale * ycenter - s1 / 2
        buffpoint(4).X = Midwidth + scale * xcenter + s1 / 2
        buffpoint(4).Y = Midheight - scale * ycenter - d1 / 2
        buffpoint(5).X = Midwidth + scale * xcenter - s1 / 2
        buffpoint(5).Y = Midheight - scale * ycenter - d1 / 2
        buffpoint(6).X = Midwidth + scale * xcenter - d1 / 2
        buffpoint(6).Y = Midheight - scale * ycenter - s1 / 2
        buffpoint(7).X = Midwidth + scale * xcenter - d1 / 2
        buffpoint(7).Y = Midheight - scale * ycenter + s1 / 2

        myBuffer.Graphics.FillPolygon(brush, buffpoint)
        myBuffer.Graphics.DrawPolygon(pen, buffpoint)
    End Sub
    ''' <summary>
    ''' Hollow octagon: the outer outline of drawFillOctagon with an inner octagon cut out. th is in
    ''' model units and is scaled like D and S.
    ''' </summary>
    Sub drawfillPipeOcta(ByVal pen As Object, ByVal brush As Object, ByVal D As Object, ByVal S As Object, ByVal th As Object, ByVal scale As Object, ByVal xcenter As Object, ByVal ycenter As Object)
        Dim nbpoint As Single = 8
        Dim d1 As Single = scale * D
        Dim s1 As Single = scale * S
        Dim th1 As Single = scale * th
        Dim buffpoint(nbpoint - 1) As Point

        buffpoint(0).X = Midwidth + scale * xcenter - s1 / 2
        buffpoint(0).Y = Midheight - scale * ycenter + d1 / 2
        buffpoint(1).X = Midwidth + scale * xcenter + s1 / 2
        buffpoint(1).Y = Midheight - scale * ycenter + d1 / 2
        buffpoint(2).X = Midwidth + scale * xcenter + d1 / 2
        buffpoint(2).Y = Midheight - scale * ycenter + s1 / 2
        buffpoint(3).X = Midwidth + scale * xcenter + d1 / 2
        buffpoint(3).Y = Midheight - scale * ycenter - s1 / 2
        buffpoint(4).X = Midwidth + scale * xcenter + s1 / 2
        buffpoint(4).Y = Midheight - scale * ycenter - d1 / 2
        buffpoint(5).X = Midwidth + scale * xcenter - s1 / 2
        buffpoint(5).Y = Midheight - scale * ycenter - d1 / 2
        buffpoint(6).X = Midwidth + scale * xcenter - d1 / 2
        buffpoint(6).Y = Midheight - scale * ycenter - s1 / 2
        buffpoint(7).X = Midwidth + scale * xcenter - d1 / 2
        buffpoint(7).Y = Midheight - scale * ycenter + s1 / 2

        Dim extbuffpath As New Drawing2D.GraphicsPath(Drawing2D.FillMode.Winding)
        extbuffpath.AddLines(buffpoint)

        Dim intbuffpoint(nbpoint - 1) As Point
        ' The inner outline moves each flat inward by th but keeps the half-side s1/2, so the
        ' flats stay S long while the slanted walls come out thinner. Example with scale 1, D 10,
        ' S 4, th 1: outer vertex (5, 2) becomes inner vertex (4, 2), and the slanted wall is
        ' about 0.71 thick.
        intbuffpoint(0).X = Midwidth + scale * xcenter - s1 / 2
        intbuffpoint(0).Y = Midheight - scale * ycenter + d1 / 2 - th1
        intbuffpoint(1).X = Midwidth + scale * xcenter + s1 / 2
        intbuffpoint(1).Y = Midheight - scale * ycenter + d1 / 2 - th1
        intbuffpoint(2).X = Midwidth + scale * xcenter + d1 / 2 - th1
        intbuffpoint(2).Y = Midheight - scale * ycenter + s1 / 2
        intbuffpoint(3).X = Midwidth + scale * xcenter + d1 / 2 - th1
        intbuffpoint(3).Y = Midheight - scale * ycenter - s1 / 2
        intbuffpoint(4).X = Midwidth + scale * xcenter + s1 / 2
        intbuffpoint(4).Y = Midheight - scale * ycenter - d1 / 2 + th1
        intbuffpoint(5).X = Midwidth + scale * xcenter - s1 / 2
        intbuffpoint(5).Y = Midheight - scale * ycenter - d1 / 2 + th1
        intbuffpoint(6).X = Midwidth + scale * xcenter - d1 / 2 + th1
        intbuffpoint(6).Y = Midheight - scale * ycenter - s1 / 2
        intbuffpoint(7).X = Midwidth + scale * xcenter - d1 / 2 + th1
        intbuffpoint(7).Y = Midheight - scale * ycenter + s1 / 2

        Dim intbuffpath As New Drawing2D.GraphicsPath(Drawing2D.FillMode.Winding)
        intbuffpath.AddLines(intbuffpoint)
        ' The ring is filled as the outer region minus the inner path, so the hole stays
        ' unpainted; filling both polygons would cover it.
        Dim xRegion As New Region(extbuffpath)
        xRegion.Exclude(intbuffpath)
        myBuffer.Graphics.FillRegion(brush, xRegion)
        ' Regions and paths hold GDI+ handles, so they are released as soon as the fill is done.
        xRegion.Dispose()
        extbuffpath.Dispose()
        intbuffpath.Dispose()

        ' The outlines go on after the fill so the fill does not paint over them.
        myBuffer.Graphics.DrawPolygon(pen, buffpoint)
        myBuffer.Graphics.DrawPolygon(pen, intbuffpoint)
    End Sub
    ''' <summary>
    ''' Fills a circle approximated by a 70-sided polygon. Example: diameter 4 at scale 10 gives a
    ''' pixel radius of 20.
    ''' </summary>
    Sub drawFillCircle(ByVal pen As Object, ByVal brush As Object, ByVal diameter As Object, ByVal scale As Object, ByVal xcenter As Object, ByVal ycenter As Object)
        ' Under On Error Resume Next, a failing statement, such as late-bound arithmetic on a
        ' non-numeric argument, is skipped and execution continues. Bad input then draws nothing
        ' or a partial shape instead of raising an error.
        On Error Resume Next
        Dim xini1 As Single = Midwidth - scale * (-xcenter + (diameter / 2))
        Dim yini1 As Single = Midheight - scale * (ycenter + (diameter / 2))
        Dim xfin1 As Single = Midwidth + scale * (xcenter + (diameter / 2))
        Dim yfin1 As Single = Midheight + scale * (-ycenter + (diameter / 2))
        Dim nbpoint As Single = 70
        Dim d As Single = (scale * diameter / 2)
        Dim buffpoint(nbpoint - 1) As Point
        ' The angle steps by 2π/70, from 2π/70 up to 2π. Sin drives X and Cos drives Y, so the
        ' last vertex, at 2π, lies straight below the centre on screen.
        For ii = 0 To nbpoint - 1
            buffpoint(ii).X = Midwidth + scale * xcenter + d * Math.Sin(((ii + 1) / nbpoint) * 2 * Math.PI)
            buffpoint(ii).Y = Midheight - scale * ycenter + d * Math.Cos(((ii + 1) / nbpoint) * 2 * Math.PI)
        Next
        myBuffer.Graphics.FillPolygon(brush, buffpoint)
        myBuffer.Graphics.DrawPolygon(pen, buffpoint)
    End Sub
    ''' <summary>
    ''' Draws only the outline, as a true ellipse in the bounding square rather than a polygon.
    ''' Example: diameter 4, scale 10, xcenter 1 gives a left edge at Midwidth-10 and a width of 40
    ''' pixels.
    ''' </summary>
    Sub drawCircle(ByVal pen As Object, ByVal diameter As Object, ByVal scale As Object, ByVal xcenter As Object, ByVal ycenter As Object)
        Dim xini1 As Single = Midwidth - scale * (-xcenter + (diameter / 2))
        Dim yini1 As Single = Midheight - scale * (ycenter + (diameter / 2))
        Dim xfin1 As Single = Midwidth + scale * (xcenter + (diameter / 2))
        Dim yfin1 As Single = Midheight + scale * (-ycenter + (diameter / 2))
        myBuffer.Graphics.DrawEllipse(pen, xini1, yini1, xfin1 - xini1, yfin1 - yini1)
    End Sub
    ''' <summary>
    ''' Rectangle b wide and h high, turned by theta radians about its centre. Because theta is
    ''' negated first, positive theta turns the shape clockwise on screen. scaleX and scaleY are
    ''' applied after the rotation, so unequal scales shear a rotated rectangle.
    ''' </summary>
    Sub drawFillQuad(ByVal pen As Object, ByVal brush As Object, ByVal b As Object, ByVal h As Object, ByVal theta As Object, ByVal scaleX As Object, ByVal scaleY As Object, ByVal xcenter As Object, ByVal ycenter As Object)
        theta = -theta
        Dim buffpoint(4 - 1) As Point

        ' Each corner is the centre plus the rotated half-extents (±b/2, ±h/2). With theta 0,
        ' corner 0 is (xcenter - b/2, ycenter - h/2) and the other corners follow around the
        ' outline in order.
        buffpoint(0).X = Midwidth + scaleX * (xcenter - ((b / 2) * Math.Cos(theta)) - ((h / 2) * -Math.Sin(theta)))
        buffpoint(0).Y = Midheight - scaleY * (ycenter - ((b / 2) * Math.Sin(theta)) - ((h / 2) * Math.Cos(theta)))

        buffpoint(1).X = Midwidth + scaleX * (xcenter - ((b / 2) * Math.Cos(theta)) + ((h / 2) * -Math.Sin(theta)))
        buffpoint(1).Y = Midheight - scaleY * (ycenter - ((b / 2) * Math.Sin(theta)) + ((h / 2) * Math.Cos(theta)))

        buffpoint(2).X = Midwidth + scaleX * (xcenter + ((b / 2) * Math.Cos(theta)) + ((h / 2) * -Math.Sin(theta)))
        buffpoint(2).Y = Midheight - scaleY * (ycenter + ((b / 2) * Math.Sin(theta)) + ((h / 2) * Math.Cos(theta)))

        buffpoint(3).X = Midwidth + scaleX * (xcenter + ((b / 2) * Math.Cos(theta)) - ((h / 2) * -Math.Sin(theta)))
        buffpoint(3).Y = Midheight - scaleY * (ycenter + ((b / 2) * Math.Sin(theta)) - ((h / 2) * Math.Cos(theta)))
        myBuffer.Graphics.FillPolygon(brush, buffpoint)
        myBuffer.Graphics.DrawPolygon(pen, buffpoint)
    End Sub
    ''' <summary>
    ''' Ring with outer diameter diameter and wall thickness th, both in model units, built from two
    ''' 70-point polygons as in drawFillCircle. Example: diameter 10, th 1, scale 5 gives outer and
    ''' inner radii of 25 and 20 pixels.
    ''' </summary>
    Sub drawfillPipe(ByVal pen As Object, ByVal brush As Object, ByVal diameter As Object, ByVal th As Object, ByVal scale As Object, ByVal xcenter As Object, ByVal ycenter As Object)
        Dim nbpoint As Single = 70

        Dim buffpoint(nbpoint - 1) As Point
        Dim buffpath As System.Drawing.Drawing2D.GraphicsPath
        Dim rad As Single = (scale * diameter / 2)
        For ii = 0 To nbpoint - 1
            buffpoint(ii).X = Midwidth + scale * xcenter + rad * Math.Sin(((ii + 1) / nbpoint) * 2 * Math.PI)
            buffpoint(ii).Y = Midheight - scale * ycenter + rad * Math.Cos(((ii + 1) / nbpoint) * 2 * Math.PI)
        Next
        buffpath = New Drawing2D.GraphicsPath(Drawing2D.FillMode.Winding)
        buffpath.AddLines(buffpoint)

        Dim bufferpoint(nbpoint - 1) As Point
        ' The inner radius is diameter/2 - th, scaled. With th equal to half the diameter, the
        ' inner polygon collapses onto the centre and the disc is drawn solid.
        rad = scale * (diameter / 2 - th)
        For ii = 0 To nbpoint - 1
            bufferpoint(ii).X = Midwidth + scale * xcenter + rad * Math.Sin(((ii + 1) / nbpoint) * 2 * Math.PI)
            bufferpoint(ii).Y = Midheight - scale * ycenter + rad * Math.Cos(((ii + 1) / nbpoint) * 2 * Math.PI)
        Next
        Dim bufferpath As New Drawing2D.GraphicsPath(Drawing2D.FillMode.Winding)
        bufferpath.AddLines(bufferpoint)

        ' Filling the outer region minus the inner path leaves the bore unpainted, so whatever
        ' lies underneath shows through.
        Dim xRegion As New Region(buffpath)
        xRegion.Exclude(bufferpath)
        myBuffer.Graphics.FillRegion(brush, xRegion)
        xRegion.Dispose()
        buffpath.Dispose()
        bufferpath.Dispose()

        myBuffer.Graphics.DrawPolygon(pen, buffpoint)
        myBuffer.Graphics.DrawPolygon(pen, bufferpoint)
    End Sub
    ''' <summary>
    ''' Axis-aligned rectangle centred on (xcenter, ycenter), scaleX·b pixels wide and scaleY·h
    ''' pixels high. Example: b 6, h 4, both scales 10, centre at the origin: top-left at
    ''' (Midwidth-30, Midheight-20), size 60×40.
    ''' </summary>
    Sub drawFillRectangular(ByVal pen As Object, ByVal brush As Object, ByVal b As Object, ByVal h As Object, ByVal scaleX As Object, ByVal scaleY As Object, ByVal xcenter As Object, ByVal ycenter As Object)
        Dim xini1 As Single = Midwidth - scaleX * (-xcenter + (b / 2))
        Dim yini1 As Single = Midheight - scaleY * (ycenter + (h / 2))
        Dim xfin1 As Single = Midwidth + scaleX * (xcenter + (b / 2))
        Dim yfin1 As Single = Midheight + scaleY * (-ycenter + (h / 2))
        myBuffer.Graphics.FillRectangle(brush, xini1, yini1, xfin1 - xini1, yfin1 - yini1)
        myBuffer.Graphics.DrawRectangle(pen, xini1, yini1, xfin1 - xini1, yfin1 - yini1)
    End Sub
    Sub drawFillCone(ByVal pen As Object, ByVal brush As Object, ByVal b1 As Object, ByVal b2 As Object, ByVal theta As Object, ByVal h As Object, ByVal scaleX As Object, ByVal scaleY As Object, ByVal xcenter As Object, ByVal ycenter As Object)
        Dim buffpoint(4 - 1) As Point
        buffpoint(0).X = Midwidth + scaleX * (xcenter - ((b2 / 2) * Math.Cos(theta)) - ((h / 2) * -Math.Sin(theta)))
        buffpoint(0).Y = Midheight - scaleY * (ycenter - ((b2 / 2) * Math.Sin(theta)) - ((h / 2) * Math.Cos(theta)))

        buffpoint(1).X = Midwidth + scaleX * (xcenter - ((b1 / 2) * Math.Cos(theta)) + ((h / 2) * -Math.Sin(theta)))
        buffpoint(1).Y = Midheight - scaleY * (ycenter - ((b1 / 2) * Math.Sin(theta)) + ((h / 2) * Math.Cos(theta)))

        buffpoint(2).X = Midwidth + scaleX * (xcenter + ((b1 / 2) * Math.Cos(theta)) + ((h / 2) * -Math.Sin(theta)))
        buffpoint(2).Y = Midheight - scaleY * (ycenter + ((b1 / 2) * Math.Sin(theta)) + ((h / 2) * Math.Cos(theta)))

        buffpoint(3).X = Midwidth + scaleX * (xcenter + ((b2 / 2) * Math.Cos(theta)) - ((h / 2) * -Math.Sin(theta)))
        buffpoint(3).Y = Midheight - scaleY * (ycenter + ((b2 / 2) * Math.Sin(theta)) - ((h / 2) * Math.Cos(theta)))
        myBuffer.Graphics.FillPolygon(brush, buffpoint)
        myBuffer.Graphics.DrawPolygon(pen, buffpoint)
    End Sub
    ''' <summary>
    ''' Same rectangle as drawFillRectangular, drawn with the pen only.
    ''' </summary>
    Sub drawRectangular(ByVal pen As Object, ByVal brush As Object, ByVal b As Object, ByVal h As Object, ByVal scaleX As Object, ByVal scaleY As Object, ByVal xcenter As Object, ByVal ycenter As Object)
        Dim xini1 As Single = Midwidth - scaleX * (-xcenter + (b / 2))
        Dim yini1 As Single = Midheight - scaleY * (ycenter + (h / 2))
        Dim xfin1 As Single = Midwidth + scaleX * (xcenter + (b / 2))
        Dim yfin1 As Single = Midheight + scaleY * (-ycenter + (h / 2))
        myBuffer.Graphics.DrawRectangle(pen, xini1, yini1, xfin1 - xini1, yfin1 - yini1)
    End Sub
    ''' <summary>
    ''' Same rectangle, filled with the brush and given no outline.
    ''' </summary>
    Sub drawFillRectangularNB(ByVal pen As Object, ByVal brush As Object, ByVal b As Object, ByVal h As Object, ByVal scaleX As Object, ByVal scaleY As Object, ByVal xcenter As Object, ByVal ycenter As Object)
        Dim xini1 As Single = Midwidth - scaleX * (-xcenter + (b / 2))
        Dim yini1 As Single = Midheight - scaleY * (ycenter + (h / 2))
        Dim xfin1 As Single = Midwidth + scaleX * (xcenter + (b / 2))
        Dim yfin1 As Single = Midheight + scaleY * (-ycenter + (h / 2))
        myBuffer.Graphics.FillRectangle(brush, xini1, yini1, xfin1 - xini1, yfin1 - yini1)
    End Sub
    ''' <summary>
    ''' The endpoints are in model units. Each scaled offset is rounded to a whole pixel by
    ''' Convert.ToInt32, which sends .5 to the even neighbour, before the origin is added. Both x
    ''' values come before both y values in the argument list.
    ''' </summary>
    Sub drawline(ByVal pen As Object, ByVal x1 As Object, ByVal x2 As Object, ByVal y1 As Object, ByVal y2 As Object, ByVal scalex As Object, ByVal scaley As Object)
        myBuffer.Graphics.DrawLine(pen, Midwidth + Convert.ToInt32(scalex * x1), Midheight - Convert.ToInt32(scaley * y1), Midwidth + Convert.ToInt32(scalex * x2), Midheight - Convert.ToInt32(scaley * y2))
    End Sub
    ''' <summary>
    ''' Draws a disc of 10-pixel radius, split into four quarters, at the control centre Midwidth,
    ''' Midheight.
    ''' </summary>
    Sub drawCg(ByVal x As Object, ByVal y As Object)
        Dim nbpoint As Single = 40
        Dim ray As Single = 10
        Dim buffpoint(nbpoint - 1) As Point
        ' Each pass builds one quarter: vertex 0 is the centre, and vertices 1 to 39 trace an arc
        ' that starts jj quarter-turns around. The four passes together cover the whole disc.
        For jj = 1 To 4
            buffpoint(0).X = Midwidth
            buffpoint(0).Y = Midheight
            For ii = 1 To nbpoint - 1
                buffpoint(ii).X = Midwidth + ray * Math.Sin((ii + 1) / nbpoint * Math.PI / 2 + jj * Math.PI / 2)
                buffpoint(ii).Y = Midheight + ray * Math.Cos((ii + 1) / nbpoint * Math.PI / 2 + jj * Math.PI / 2)
            Next
            ' The IsOdd test on jj picks black or white, so neighbouring quarters contrast; every
            ' quarter then gets a black outline.
            If IsOdd(jj) Then myBuffer.Graphics.FillPolygon(Brushes.Black, buffpoint) Else myBuffer.Graphics.FillPolygon(Brushes.White, buffpoint)
            myBuffer.Graphics.DrawPolygon(Pens.Black, buffpoint)
        Next
    End Sub
    ''' <summary>
    ''' Writes word in 7-point black Arial with its top-left corner at the model point, rounded to
    ''' whole pixels as in drawline. The font is created and disposed on every call.
    ''' </summary>
    Sub drawtext(ByVal word As Object, ByVal x As Object, ByVal y As Object, ByVal scaleX As Object, ByVal scaleY As Object)
        Using labelFont As New Font("Arial", 7, FontStyle.Regular)
            myBuffer.Graphics.DrawString(word, labelFont, Brushes.Black, New PointF(Midwidth + Convert.ToInt32(scaleX * x), Midheight - Convert.ToInt32(scaleY * y)))
        End Using
    End Sub

    ''' <summary>
    ''' Draws a horizontal dimension: a line from x1 to x2, a 10-pixel tick at each end and text
    ''' near the middle. Pixel offsets are divided by the scale, so they keep a fixed screen size at
    ''' any zoom.
    ''' </summary>
    Sub drawHorizontalDimensions(ByVal pen As Object, ByVal x1 As Object, ByVal x2 As Object, ByVal y1 As Object, ByVal y2 As Object, ByVal text As Object, ByVal scalex As Object, ByVal scaley As Object)
        Dim dy As Single
        ' When the span exceeds 50 pixels, the line is split and leaves a gap for the text from 14
        ' pixels left of the middle to 19 pixels right of it. Example: scalex 10, x1 -4, x2 4: the
        ' span 8 exceeds 5, so the segments run from -4 to -1.4 and from 1.9 to 4. With x2 < x1
        ' the span is negative, so the else branch is always taken.
        If (x2 - x1) > (50 / scalex) Then
            drawline(pen, x1, (x1 + x2) / 2 - 14 / scalex, y1, y2, scalex, scaley)
            drawline(pen, (x1 + x2) / 2 + 19 / scalex, x2, y1, y2, scalex, scaley)
            dy = 0
        Else
            ' A short span keeps the full line, and dy lifts the text 7 pixels higher so it sits
            ' clear of the unbroken line.
            drawline(pen, x1, x2, y1, y2, scalex, scaley)
            dy = 7
        End If
        ' The ticks are vertical and reach 5 pixels each side of y1 and y2.
        drawline(pen, x1, x1, y1 - 5 / scaley, y1 + 5 / scaley, scalex, scaley)
        drawline(pen, x2, x2, y2 - 5 / scaley, y2 + 5 / scaley, scalex, scaley)
        ' The text's top-left corner sits 10 pixels left of the middle and 5 pixels, plus dy,
        ' above the line.
        drawtext(text, (x2 + x1) / 2 - 10 / scalex, (y1 + y2) / 2 + 5 / scaley + dy / scaley, scalex, scaley)
    End Sub
    ''' <summary>
    ''' Vertical counterpart of drawHorizontalDimensions. The line always breaks around the middle,
    ''' from 14 pixels below to 19 above, since there is no short-span case, and the ticks are
    ''' horizontal. The text's top-left corner sits 5 pixels left of the middle and 10 pixels above
    ''' it.
    ''' </summary>
    Sub drawVerticalDimensions(ByVal pen As Object, ByVal x1 As Object, ByVal x2 As Object, ByVal y1 As Object, ByVal y2 As Object, ByVal text As Object, ByVal scalex As Object, ByVal scaley As Object)
        drawline(pen, x1, x2, y1, (y1 + y2) / 2 - 14 / scaley, scalex, scaley)
        drawline(pen, x1, x2, (y1 + y2) / 2 + 19 / scaley, y2, scalex, scaley)
        drawline(pen, x1 - 5 / scalex, x1 + 5 / scalex, y1, y1, scalex, scaley)
        drawline(pen, x2 - 5 / scalex, x2 + 5 / scalex, y2, y2, scalex, scaley)
        drawtext(text, (x2 + x1) / 2 - 5 / scalex, (y1 + y2) / 2 + 10 / scaley, scalex, scaley)
    End Sub
    ''' <summary>
    ''' Adds dimension rows above a section drawn about the model origin, chosen by beam.BM.type.
    ''' Other types, and types 0 and 2 when rotated, get no rows. Labels are rounded to two decimals
    ''' and followed by DesignSections(0).MyInfo.UnitD. A Dgrout of 0 or less skips the grout row.
    ''' </summary>
    Friend Sub drawSteelBeamDimensions(ByRef beam As PositionedSteelBeam, ByRef Dgrout As Single, ByVal brush As Brush, ByVal pen As Pen, ByVal scalex As Single, ByVal scaley As Single)
        If beam.BM.type = 0 Then
            If beam.BM.rotation = 0 Then
                ' The taller of beam and grout sets the top edge, so the rows clear both.
                Dim D As Double = Math.Max(beam.BM.D, Dgrout)
                Dim tw As Double = beam.BM.tw
                ' L3 is the gap in model units from that top edge to the top of the view; the rows
                ' sit at 75%, 50% and 25% of it. Example: height 300, scalex 10, D 8: L3 = 15 - 4
                ' = 11, so the rows fall at 12.25, 9.5 and 6.75. The vertical space is converted
                ' with scalex, so the rows match the view only when both scales are equal.
                Dim L3 As Double = (height / 2) / scalex - (D / 2)
                drawHorizontalDimensions(pen, -beam.BM.bf / 2, beam.BM.bf / 2, D / 2 + L3 * 0.75, D / 2 + L3 * 0.75, Math.Round(beam.BM.bf, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)
                If Dgrout > 0 Then drawHorizontalDimensions(pen, -Dgrout / 2, Dgrout / 2, D / 2 + L3 * 0.5, D / 2 + L3 * 0.5, Math.Round(Dgrout, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)
                ' These two rows give the flange outstand on each side, (bf - tw)/2. The right row
                ' is passed from bf/2 down to tw/2, so its span is negative and it always gets the
                ' unbroken line with raised text.
                drawHorizontalDimensions(pen, beam.BM.bf / 2, tw / 2, D / 2 + L3 * 0.25, D / 2 + L3 * 0.25, Math.Round((beam.BM.bf - tw) / 2, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)
                drawHorizontalDimensions(pen, -beam.BM.bf / 2, -tw / 2, D / 2 + L3 * 0.25, D / 2 + L3 * 0.25, Math.Round((beam.BM.bf - tw) / 2, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)


                ' L4 is the free width to the right of the wider of beam and grout. The depth
                ' dimension sits halfway into it and spans the beam's own D.
                Dim L4 As Double = (width / 2) / scalex - (Math.Max(Dgrout, beam.BM.bf) / 2)
                drawVerticalDimensions(pen, Math.Max(Dgrout, beam.BM.bf) / 2 + L4 * 0.5, Math.Max(Dgrout, beam.BM.bf) / 2 + L4 * 0.5, -beam.BM.D / 2, beam.BM.D / 2, Math.Round(beam.BM.D, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)
            End If
        ElseIf beam.BM.type = 1 Then
            ' Pipe: the outer diameter, grout, both wall thicknesses and the bore D - 2·th share
            ' the same row layout, and there is no vertical dimension.
            Dim D As Double = beam.BM.D
            Dim Dmax As Double = Math.Max(D, Dgrout)
            Dim th As Double = beam.BM.tP
            Dim L3 As Double = (height / 2) / scalex - (Dmax / 2)
            drawHorizontalDimensions(pen, -D / 2, D / 2, Dmax / 2 + L3 * 0.75, Dmax / 2 + L3 * 0.75, Math.Round(D, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)
            If Dgrout > 0 Then drawHorizontalDimensions(pen, -Dgrout / 2, Dgrout / 2, Dmax / 2 + L3 * 0.5, Dmax / 2 + L3 * 0.5, Math.Round(Dgrout, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)
            ' The wall and bore rows share the 25% level; the left wall row runs from right to
            ' left and so always draws unbroken.
            drawHorizontalDimensions(pen, D / 2 - th, D / 2, Dmax / 2 + L3 * 0.25, Dmax / 2 + L3 * 0.25, Math.Round(th, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)
            drawHorizontalDimensions(pen, -D / 2 + th, -D / 2, Dmax / 2 + L3 * 0.25, Dmax / 2 + L3 * 0.25, Math.Round(th, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)
            drawHorizontalDimensions(pen, -D / 2 + th, D / 2 - th, Dmax / 2 + L3 * 0.25, Dmax / 2 + L3 * 0.25, Math.Round(D - 2 * th, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)
        ElseIf beam.BM.type = 2 AndAlso beam.BM.rotation = 0 Then
            ' Rectangular hollow section: the same rows as the I-section, with wall thickness tP
            ' at each side and inner width bf - 2·tP.
            Dim D As Double = Math.Max(beam.BM.D, Dgrout)
            Dim tP As Double = beam.BM.tP
            Dim L3 As Double = (height / 2) / scalex - (D / 2)
            drawHorizontalDimensions(pen, -beam.BM.bf / 2, beam.BM.bf / 2, D / 2 + L3 * 0.75, D / 2 + L3 * 0.75, Math.Round(beam.BM.bf, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)
            If Dgrout > 0 Then drawHorizontalDimensions(pen, -Dgrout / 2, Dgrout / 2, D / 2 + L3 * 0.5, D / 2 + L3 * 0.5, Math.Round(Dgrout, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)
            drawHorizontalDimensions(pen, beam.BM.bf / 2 - tP, beam.BM.bf / 2, D / 2 + L3 * 0.25, D / 2 + L3 * 0.25, Math.Round(tP, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)
            drawHorizontalDimensions(pen, -beam.BM.bf / 2 + tP, -beam.BM.bf / 2, D / 2 + L3 * 0.25, D / 2 + L3 * 0.25, Math.Round(tP, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)
            drawHorizontalDimensions(pen, -beam.BM.bf / 2 + tP, beam.BM.bf / 2 - tP, D / 2 + L3 * 0.25, D / 2 + L3 * 0.25, Math.Round(beam.BM.bf - 2 * tP, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)


            Dim L4 As Double = (width / 2) / scalex - (Math.Max(Dgrout, beam.BM.bf) / 2)
            drawVerticalDimensions(pen, Math.Max(Dgrout, beam.BM.bf) / 2 + L4 * 0.5, Math.Max(Dgrout, beam.BM.bf) / 2 + L4 * 0.5, -beam.BM.D / 2, beam.BM.D / 2, Math.Round(beam.BM.D, 2) & DesignSections(0).MyInfo.UnitD, scalex, scaley)
        End If
    End Sub

    ''' <summary>
    ''' Branches on beam.BM.type: 0 I-section, 3 channel, 1 pipe, 2 rectangular hollow, 10 a pair of
    ''' I-sections. Any other code draws nothing.
    ''' </summary>
    Friend Sub drawSteelBeam(ByRef beam As PositionedSteelBeam, ByVal brush As Brush, ByVal pen As Pen, ByVal scalex As Single, ByVal scaley As Single)
        If beam.BM.type = 0 Then
            drawSteelBeamI(beam, brush, pen, scalex, scaley)
        ElseIf beam.BM.type = 3 Then
            drawSteelChannel(beam, brush, pen, scalex, scaley)
        ElseIf beam.BM.type = 1 Then 'CHS
            ' The pipe uses scalex for both axes, and its rotation is not applied.
            drawfillPipe(pen, brush, beam.BM.D, beam.BM.tP, scalex, beam.x, beam.y)
        ElseIf beam.BM.type = 2 Then 'REC
            ' Rotation is stored in degrees and converted to radians, so 90 becomes π/2. D becomes
            ' the height, bf the width, and tP serves as both wall thicknesses.
            drawHollowRectangular(pen, brush, beam.BM.D, beam.BM.bf, beam.BM.tP, beam.BM.tP, scalex, scaley, beam.x, beam.y, beam.BM.rotation / 360 * 2 * Math.PI)
        ElseIf beam.BM.type = 10 Then
            ' Two I-sections, each shifted half a flange width to its side, so their flange tips
            ' meet at beam.x. Example: x 0, bf 8 puts the centres at -4 and 4.
            Dim beamLeft As PositionedSteelBeam = beam
            Dim beamRight As PositionedSteelBeam = beam
            beamLeft.x = beam.x - beam.BM.bf / 2
            drawSteelBeamI(beamLeft, brush, pen, scalex, scaley)
            beamRight.x = beam.x + beam.BM.bf / 2
            drawSteelBeamI(beamRight, brush, pen, scalex, scaley)
        End If
    End Sub
    ''' <summary>
    ''' Draws a caisson outline: a shaft of width Wo above a bell of width W. With a neck, the shape
    ''' is 1.1·H tall and centred on ycenter: the base width W rises Ho, tapers to Wo at height H,
    ''' and the shaft continues another 0.1·H. Without a neck, the top edge sits at ycenter, where
    ''' the taper ends, and the base at ycenter - H.
    ''' </summary>
    Friend Sub drawBelledCaisson(ByVal pen As Object, ByVal brush As Object, ByVal WithNeck As Object, ByVal H As Object, ByVal W As Object, ByVal Ho As Object, ByVal Wo As Object, ByVal scaleX As Object, ByVal ScaleY As Object, ByVal xcenter As Object, ByVal ycenter As Object)
        If WithNeck Then
            Dim bellLeft(8 - 1) As Point
            ' Example with a neck, H 10, ycenter 0: the base is at y -5.5, the taper ends at 4.5
            ' and the top is at 5.5.
            bellLeft(0).X = Midwidth + scaleX * (xcenter - (W / 2))
            bellLeft(0).Y = Midheight - ScaleY * (ycenter - ((1.1 * H) / 2))

            bellLeft(1).X = Midwidth + scaleX * (xcenter + (W / 2))
            bellLeft(1).Y = Midheight - ScaleY * (ycenter - ((1.1 * H) / 2))

            bellLeft(2).X = Midwidth + scaleX * (xcenter + (W / 2))
            bellLeft(2).Y = Midheight - ScaleY * ((ycenter - ((1.1 * H) / 2)) + Ho)

            bellLeft(3).X = Midwidth + scaleX * (xcenter + (Wo / 2))
            bellLeft(3).Y = Midheight - ScaleY * ((ycenter - ((1.1 * H) / 2)) + H)

            bellLeft(4).X = Midwidth + scaleX * (xcenter + (Wo / 2))
            bellLeft(4).Y = Midheight - ScaleY * ((ycenter - ((1.1 * H) / 2)) + 1.1 * H)

            bellLeft(5).X = Midwidth + scaleX * (xcenter - (Wo / 2))
            bellLeft(5).Y = Midheight - ScaleY * ((ycenter - ((1.1 * H) / 2)) + 1.1 * H)

            bellLeft(6).X = Midwidth + scaleX * (xcenter - (Wo / 2))
            bellLeft(6).Y = Midheight - ScaleY * ((ycenter - ((1.1 * H) / 2)) + H)

            bellLeft(7).X = Midwidth + scaleX * (xcenter - (W / 2))
            bellLeft(7).Y = Midheight - ScaleY * ((ycenter - ((1.1 * H) / 2)) + Ho)
            myBuffer.Graphics.FillPolygon(brush, bellLeft)
            myBuffer.Graphics.DrawPolygon(pen, bellLeft)
        Else
            Dim bellLeft(6 - 1) As Point
            bellLeft(0).X = Midwidth + scaleX * (xcenter - (W / 2))
            bellLeft(0).Y = Midheight - ScaleY * (ycenter - H)

            bellLeft(1).X = Midwidth + scaleX * (xcenter + (W / 2))
            bellLeft(1).Y = Midheight - ScaleY * (ycenter - H)

            bellLeft(2).X = Midwidth + scaleX * (xcenter + (W / 2))
            bellLeft(2).Y = Midheight - ScaleY * ((ycenter - H) + Ho)

            bellLeft(3).X = Midwidth + scaleX * (xcenter + (Wo / 2))
            bellLeft(3).Y = Midheight - ScaleY * ((ycenter - H) + H)

            bellLeft(4).X = Midwidth + scaleX * (xcenter - (Wo / 2))
            bellLeft(4).Y = Midheight - ScaleY * ((ycenter - H) + H)

            bellLeft(5).X = Midwidth + scaleX * (xcenter - (W / 2))
            bellLeft(5).Y = Midheight - ScaleY * ((ycenter - H) + Ho)
            myBuffer.Graphics.FillPolygon(brush, bellLeft)
            myBuffer.Graphics.DrawPolygon(pen, bellLeft)
        End If
    End Sub
    Friend Sub drawSteelBeamI(ByRef beam As PositionedSteelBeam, ByVal brush As Brush, ByVal pen As Pen, ByVal scalex As Single, ByVal scaley As Single)
        Dim xcenter, ycenter, theta As Single
        xcenter = beam.x
        ycenter = beam.y
        theta = beam.BM.rotation / 360 * 2 * Math.PI
        Dim nbpoint As Integer = 12
        Dim buffpoint(nbpoint - 1) As Point
        ' The vertices go around the bottom flange, up the right of the web, around the top flange
        ' and down the left of the web. Example at scale 1 with bf 10, D 20, tf 1, tw 0.5: the
        ' bottom flange spans y -10 to -9 and the web spans x ±0.25.
        buffpoint(0).X = Midwidth + scalex * (-beam.BM.bf / 2)
        buffpoint(0).Y = Midheight - scaley * (-beam.BM.D / 2)

        buffpoint(1).X = Midwidth + scalex * (+beam.BM.bf / 2)
        buffpoint(1).Y = Midheight - scaley * (-beam.BM.D / 2)

        buffpoint(2).X = Midwidth + scalex * (+beam.BM.bf / 2)
        buffpoint(2).Y = Midheight - scaley * (-beam.BM.D / 2 + beam.BM.tf)

        buffpoint(3).X = Midwidth + scalex * (+beam.BM.tw / 2)
        buffpoint(3).Y = Midheight - scaley * (-beam.BM.D / 2 + beam.BM.tf)

        buffpoint(4).X = Midwidth + scalex * (+beam.BM.tw / 2)
        buffpoint(4).Y = Midheight - scaley * (+beam.BM.D / 2 - beam.BM.tf)

        buffpoint(5).X = Midwidth + scalex * (+beam.BM.bf / 2)
        buffpoint(5).Y = Midheight - scaley * (+beam.BM.D / 2 - beam.BM.tf)

        buffpoint(6).X = Midwidth + scalex * (+beam.BM.bf / 2)
        buffpoint(6).Y = Midheight - scaley * (+beam.BM.D / 2)

        buffpoint(7).X = Midwidth + scalex * (-beam.BM.bf / 2)
        buffpoint(7).Y = Midheight - scaley * (+beam.BM.D / 2)

        buffpoint(8).X = Midwidth + scalex * (-beam.BM.bf / 2)
        buffpoint(8).Y = Midheight - scaley * (+beam.BM.D / 2 - beam.BM.tf)

        buffpoint(9).X = Midwidth + scalex * (-beam.BM.tw / 2)
        buffpoint(9).Y = Midheight - scaley * (+beam.BM.D / 2 - beam.BM.tf)

        buffpoint(10).X = Midwidth + scalex * (-beam.BM.tw / 2)
        buffpoint(10).Y = Midheight - scaley * (-beam.BM.D / 2 + beam.BM.tf)

        buffpoint(11).X = Midwidth + scalex * (-beam.BM.bf / 2)
        buffpoint(11).Y = Midheight - scaley * (-beam.BM.D / 2 + beam.BM.tf)


        ' Rotation about the control centre: each vertex is taken relative to it with y flipped
        ' upward, turned anticlockwise by theta, and mapped back. Example: theta π/2 sends offset
        ' (5, 0) to (0, 5), straight up on screen. Each vertex is rounded again when stored in its
        ' integer Point.
        If theta <> 0 Then
            Dim x, y As Single
            For i = 1 To nbpoint
                x = buffpoint(i - 1).X - Midwidth
                y = -(buffpoint(i - 1).Y - Midheight)
                buffpoint(i - 1).X = Midwidth + (x * Math.Cos(theta) - y * Math.Sin(theta))
                buffpoint(i - 1).Y = Midheight - (y * Math.Cos(theta) + x * Math.Sin(theta))
            Next
        End If
        ' The shift adds the scaled centre; the y term is subtracted because screen y grows
        ' downward.
        For ii = 1 To nbpoint
            buffpoint(ii - 1).X = scalex * xcenter + buffpoint(ii - 1).X
            buffpoint(ii - 1).Y = -scaley * ycenter + buffpoint(ii - 1).Y
        Next
        myBuffer.Graphics.FillPolygon(brush, buffpoint)
        myBuffer.Graphics.DrawPolygon(pen, buffpoint)
    End Sub
    ''' <summary>
    ''' Channel outline, built, rotated and shifted in the same way as drawSteelBeamI. The back of
    ''' the web lies at -halfbf.
    ''' </summary>
    Friend Sub drawSteelChannel(ByRef beam As PositionedSteelBeam, ByVal brush As Brush, ByVal pen As Pen, ByVal scalex As Single, ByVal scaley As Single)
        Dim xcenter, ycenter, theta As Single
        xcenter = beam.x
        ycenter = beam.y
        theta = beam.BM.rotation / 360 * 2 * Math.PI
        Dim nbpoint As Integer = 9
        Dim buffpoint(nbpoint - 1) As Point
        Dim halfbf As Double = beam.BM.bf / 2
        ' halftw is the x of the web's inner face, tw in from the back of the channel at
        ' -halfbf. The flanges reach to +halfbf, so the channel opens toward +x. Example: bf 10,
        ' tw 1 gives halfbf 5 and halftw -4.
        Dim halftw As Double = -halfbf + beam.BM.tw
        Dim halfd As Object = beam.BM.D / 2
        Dim halfdminustf As Object = beam.BM.D / 2 - beam.BM.tf
        ' The vertices trace the back, the top flange out to +halfbf, in along its underside to
        ' the web face, down the web, out along the bottom flange and back. Vertex 8 repeats
        ' vertex 0 to close the outline.
        buffpoint(0).X = Midwidth + scalex * (-halfbf)
        buffpoint(0).Y = Midheight - scaley * (-halfd)

        buffpoint(1).X = Midwidth + scalex * (-halfbf)
        buffpoint(1).Y = Midheight - scaley * (+halfd)

        buffpoint(2).X = Midwidth + scalex * (+halfbf)
        buffpoint(2).Y = Midheight - scaley * (+halfd)

        buffpoint(3).X = Midwidth + scalex * (+halfbf)
        buffpoint(3).Y = Midheight - scaley * (+halfdminustf)

        buffpoint(4).X = Midwidth + scalex * (+halftw)
        buffpoint(4).Y = Midheight - scaley * (+halfdminustf)

        buffpoint(5).X = Midwidth + scalex * (+halftw)
        buffpoint(5).Y = Midheight - scaley * (-halfdminustf)

        buffpoint(6).X = Midwidth + scalex * (+halfbf)
        buffpoint(6).Y = Midheight - scaley * (-halfdminustf)

        buffpoint(7).X = Midwidth + scalex * (+halfbf)
        buffpoint(7).Y = Midheight - scaley * (-halfd)

        buffpoint(8).X = buffpoint(0).X
        buffpoint(8).Y = buffpoint(0).Y

        ' The same rotation about the control centre as in drawSteelBeamI, applied to all nine
        ' points, including the closing one.
        If theta <> 0 Then
            Dim x, y As Single
            For i = 1 To nbpoint
                x = buffpoint(i - 1).X - Midwidth
                y = -(buffpoint(i - 1).Y - Midheight)
                buffpoint(i - 1).X = Midwidth + (x * Math.Cos(theta) - y * Math.Sin(theta))
                buffpoint(i - 1).Y = Midheight - (y * Math.Cos(theta) + x * Math.Sin(theta))
            Next
        End If
        For ii = 1 To nbpoint
            buffpoint(ii - 1).X = scalex * xcenter + buffpoint(ii - 1).X
            buffpoint(ii - 1).Y = -scaley * ycenter + buffpoint(ii - 1).Y
        Next
        myBuffer.Graphics.FillPolygon(brush, buffpoint)
        myBuffer.Graphics.DrawPolygon(pen, buffpoint)
    End Sub

    ''' <summary>
    ''' Rectangular tube: an outer B by H outline and an inner cut inset by tb at the sides and th
    ''' at top and bottom, both turned by theta radians and shifted together. Example: B 10, H 20,
    ''' tb 1, th 2 gives a hole 8 wide and 16 high.
    ''' </summary>
    Friend Sub drawHollowRectangular(ByVal pen As Object, ByVal brush As Object, ByVal H As Object, ByVal B As Object, ByVal th As Object, ByVal tb As Object,
                                     ByVal scalex As Object, ByVal scaley As Object, ByVal xc As Object, ByVal yc As Object, ByVal theta As Object)
        Dim Npoints As Single = 4
        Dim buffpoint(Npoints - 1) As Point

        buffpoint(0).X = Midwidth + scalex * (-(B / 2))
        buffpoint(0).Y = Midheight - scaley * (-(H / 2))

        buffpoint(1).X = Midwidth + scalex * (B / 2)
        buffpoint(1).Y = Midheight - scaley * (-(H / 2))

        buffpoint(2).X = Midwidth + scalex * (B / 2)
        buffpoint(2).Y = Midheight - scaley * (H / 2)

        buffpoint(3).X = Midwidth + scalex * (-(B / 2))
        buffpoint(3).Y = Midheight - scaley * (H / 2)

        ' The path is created here but gets its lines only after both outlines have been rotated
        ' and shifted.
        Dim extbuffpath As New Drawing2D.GraphicsPath(Drawing2D.FillMode.Winding)

        ' remove the hollow section
        Dim Cutpoint(Npoints - 1) As Point

        Cutpoint(0).X = Midwidth + scalex * (-((B - 2 * tb) / 2))
        Cutpoint(0).Y = Midheight - scaley * (-((H - 2 * th) / 2))

        Cutpoint(1).X = Midwidth + scalex * ((B - 2 * tb) / 2)
        Cutpoint(1).Y = Midheight - scaley * (-((H - 2 * th) / 2))

        Cutpoint(2).X = Midwidth + scalex * ((B - 2 * tb) / 2)
        Cutpoint(2).Y = Midheight - scaley * ((H - 2 * th) / 2)

        Cutpoint(3).X = Midwidth + scalex * (-((B - 2 * tb) / 2))
        Cutpoint(3).Y = Midheight - scaley * ((H - 2 * th) / 2)

        ' Outer and inner corners are turned by the same angle in one loop, so the hole stays
        ' centred in the outline.
        If theta <> 0 Then
            Dim x, y As Single
            For i = 1 To Npoints
                x = buffpoint(i - 1).X - Midwidth
                y = -(buffpoint(i - 1).Y - Midheight)
                buffpoint(i - 1).X = Midwidth + (x * Math.Cos(theta) - y * Math.Sin(theta))
                buffpoint(i - 1).Y = Midheight - (y * Math.Cos(theta) + x * Math.Sin(theta))
                x = Cutpoint(i - 1).X - Midwidth
                y = -(Cutpoint(i - 1).Y - Midheight)
                Cutpoint(i - 1).X = Midwidth + (x * Math.Cos(theta) - y * Math.Sin(theta))
                Cutpoint(i - 1).Y = Midheight - (y * Math.Cos(theta) + x * Math.Sin(theta))
            Next
        End If
        For ii = 1 To Npoints
            buffpoint(ii - 1).X = scalex * xc + buffpoint(ii - 1).X
            buffpoint(ii - 1).Y = -scaley * yc + buffpoint(ii - 1).Y
            Cutpoint(ii - 1).X = scalex * xc + Cutpoint(ii - 1).X
            Cutpoint(ii - 1).Y = -scaley * yc + Cutpoint(ii - 1).Y
        Next
        extbuffpath.AddLines(buffpoint)

        Dim extCutpath As New Drawing2D.GraphicsPath(Drawing2D.FillMode.Winding)
        extCutpath.AddLines(Cutpoint)
        ' Excluding the cut path from the outer region leaves the hole unpainted.
        Dim xRegion As New Region(extbuffpath)
        xRegion.Exclude(extCutpath)
        myBuffer.Graphics.FillRegion(brush, xRegion)
        xRegion.Dispose()
        extbuffpath.Dispose()
        extCutpath.Dispose()

        myBuffer.Graphics.DrawPolygon(pen, buffpoint)
        myBuffer.Graphics.DrawPolygon(pen, Cutpoint)
    End Sub


    ''' <summary>
    ''' Clears the given Graphics directly to the PictureBox's BackColor. myBuffer is left
    ''' untouched, so the next RenderInPicture shows the old buffer again.
    ''' </summary>
    Sub DrawEmpty(ByRef illustration As PictureBox, ByRef graphics As Graphics)
        graphics.Clear(illustration.BackColor)
    End Sub

End Class
