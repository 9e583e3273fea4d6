' Defines CAD entities drawn with GDI+. A hatch fills a closed polyline path with a solid or
' texture brush, a block reference draws a named entity collection under its own translation,
' rotation and scale, and a viewport draws a frame with an optional fill and label. A small class
' holds paper size and orientation. Drawing coordinates have y pointing up, so the block and
' viewport code negates y, and block angles, before touching the surface. Each method that changes
' surf.Transform saves it first and restores it afterwards. Brushes, pens and fonts come from the
' calling classEntitiesCollection.
Imports System.Drawing.Drawing2D
Imports HelixPile.CalnotoCad
Namespace CalnotoCad
''' <summary>
''' A hatch is a polyline that both constructors mark closed and whose path is filled; drawBoundary
''' decides whether the outline is drawn as well.
''' </summary>
Public Class sHatchType
    Inherits sPolylineType
    Friend drawBoundary As Boolean = False
    Friend fillColor As String = "ByLayer"
    Friend fillAlpha As Integer = 255
    Friend isSolid As Boolean = True
    Friend pattern As String = "ANSI31"
    Friend textureScale As Double = 1.0
    Friend fixedScale As Boolean = True

    Sub New(Optional _layer As String = "0", Optional _color As String = "ByLayer")
        layer = _layer : color = _color
        closed = True
    End Sub
    ''' <summary>
    ''' Builds a hatch from an existing polyline by taking its color and layer and adding each
    ''' vertex through clone, then forces closed so the path bounds an area.
    ''' </summary>
    Sub New(ByRef poly As sPolylineType)
        color = poly.color
        layer = poly.layer
        For Each vertex As sPolylineVertexType In poly.vertex
            Me.addVertex(vertex.clone)
        Next
        closed = True
    End Sub
    Friend Overrides Function draw(ByRef surf As Graphics, ByRef caller As classEntitiesCollection, ByRef baseScale As Double) As Boolean
        Try
            If Me.vertex.Count > 0 Then
                ' The cached path is rebuilt only when marked dirty, so both fill branches below
                ' use a current polylinePath.
                If cacheDirty Then Me.render()
                ' isSolid picks either a solid brush in fillColor at fillAlpha, or a texture brush
                ' requested with the hatch itself and baseScale; both fill the same cached path.
                If isSolid Then
                    Dim nBrush As SolidBrush = caller.getBrushFromColor(fillColor, layer, fillAlpha)
                    surf.FillPath(nBrush, Me.polylinePath)
                Else
                    'fill texture
                    Dim nTextureBrush As TextureBrush = caller.getTextureBrushFromAttributes(Me, baseScale)
                    surf.FillPath(nTextureBrush, Me.polylinePath)
                End If
                ' The outline is drawn after the fill, so it lies on top of it.
                If Me.drawBoundary Then
                    MyBase.draw(surf, caller, baseScale)
                End If
            End If
        Catch e As Exception
            ' On any drawing error the path is rebuilt and nothing more is drawn on this call; the
            ' next draw uses the rebuilt path.
            Me.render()
        End Try
    End Function
    ''' <summary>
    ''' Draws only the outline through the base polyline and skips the fill.
    ''' </summary>
    Friend Function drawAsPolyline(ByRef surf As Graphics, ByVal caller As classEntitiesCollection, ByVal baseScale As Double) As Boolean
        MyBase.draw(surf, caller, baseScale)
    End Function
End Class
''' <summary>
''' Places a named block: its entities are drawn and measured after scaling by scale, rotating by
''' rotation degrees and moving to position.
''' </summary>
Public Class sBlockReference
    Inherits sEntityGeneric
    Friend blockName As String
    Friend position As New sVertexType(0, 0, 0)
    Friend scale As New sVertexType(1, 1, 1)
    Friend rotation As Double = 0
    Sub New()
        MyBase.New("0", "ByLayer")
    End Sub
    Overloads Sub draw(surf As Graphics, state As classDisplayState, block As classEntitiesCollection)
        ' GDI+ prepends each of these transforms, so block coordinates are scaled first, then
        ' rotated, then shifted. y and the angle are negated because the surface's y axis points
        ' down, and the saved matrix is put back at the end.
        Dim oldTx As Matrix = surf.Transform
        surf.TranslateTransform(position.x, -position.y)
        surf.RotateTransform(-rotation)
        surf.ScaleTransform(scale.x, scale.y)
        ' The block's collection is given this reference's layer just before drawing, so each
        ' reference that draws it sets its own layer first.
        block.blockLayer = Me.layer
        block.drawGDI(surf, state)
        surf.Transform = oldTx
    End Sub
    Friend Overloads Function getBoundBox(ByRef blockDict As Dictionary(Of String, classEntitiesCollection)) As RectangleF
        ' An unknown block name gives an empty box at the insertion point.
        If blockDict.ContainsKey(blockName) Then
            Dim bb As RectangleF = blockDict(blockName).getBoundBox
            ' The box corners are scaled, rotated and shifted like the block itself: box (0,0,10,5)
            ' at (3,4) with scale (2,2) and no rotation gives (3,4,20,10).
            Dim rad As Double = rotation * Math.PI / 180
            Dim c As Double = Math.Cos(rad), s As Double = Math.Sin(rad)
            Dim minX As Double = Double.MaxValue, minY As Double = Double.MaxValue
            Dim maxX As Double = Double.MinValue, maxY As Double = Double.MinValue
            ' All four corners are transformed because, after rotation, any of them can be the
            ' extreme. At 90 degrees, box (0,0,10,5) placed at the origin covers x from -5 to 0
            ' and y from 0 to 10.
            For Each p As PointF In {New PointF(bb.Left, bb.Top), New PointF(bb.Right, bb.Top), New PointF(bb.Left, bb.Bottom), New PointF(bb.Right, bb.Bottom)}
                Dim px As Double = p.X * scale.x, py As Double = p.Y * scale.y
                Dim wx As Double = position.x + px * c - py * s
                Dim wy As Double = position.y + px * s + py * c
                minX = Math.Min(minX, wx) : maxX = Math.Max(maxX, wx)
                minY = Math.Min(minY, wy) : maxY = Math.Max(maxY, wy)
            Next
            Dim newRCT As New RectangleF(CSng(minX), CSng(minY), CSng(maxX - minX), CSng(maxY - minY))
            Return newRCT
        Else
            Return New RectangleF(position.x, position.y, 0, 0)
        End If
    End Function
    Friend Overrides Sub move(dx As Double, dy As Double, dz As Double)
        position.x += dx
        position.y += dy
        position.z += dz
    End Sub
    ''' <summary>
    ''' The insertion point is moved by the vertex's own rotateDeg, while the block's angle is
    ''' reduced by the same amount.
    ''' </summary>
    Friend Overrides Sub rotateDeg(angleDeg As Double)
        position.rotateDeg(angleDeg)
        rotation -= angleDeg
    End Sub
    ''' <summary>
    ''' clear a portion of the screen drawing a filled rect around the block
    ''' </summary>
    ''' <param name="surf">the Graphics object to be used to draw</param>
    ''' <param name="brush">the Brush object to be used to draw the filled rect</param>
    ''' <param name="x">X left of rect</param>
    ''' <param name="y">Y top of rect</param>
    ''' <param name="width">width of rect</param>
    ''' <param name="height">height of rect</param>
    Overloads Sub clearBack(surf As Graphics, brush As SolidBrush, x As Double, y As Double, width As Double, height As Double)
        ' Uses the same transform chain as draw, so x, y, width and height are block coordinates.
        ' -y - height gives the rectangle's top on the y-down surface: y = 2 and height = 3 fill
        ' surface y from -5 to -2. Rectangle takes integers, so the values are rounded.
        Dim oldTx As Matrix = surf.Transform
        surf.TranslateTransform(position.x, -position.y)
        surf.RotateTransform(-rotation)
        surf.ScaleTransform(scale.x, scale.y)
        surf.FillRectangle(brush, New Rectangle(x, -y - height, width, height))
        surf.Transform = oldTx
    End Sub

End Class
''' <summary>
''' A rectangular view frame drawn from origin with the given width and height.
''' </summary>
Public Class sViewport
    Inherits sEntityGeneric
    Public Property name As String
    Public Property origin As New sVertexType
    Public Property position As New sVertexType
    Public Property width As Double
    Public Property height As Double
    Public Property scale As Double = 1.0
    Public Property rotation As Double
    Public Property displayFilled As Boolean = False
    Public Property exportableAsLayout As Boolean = False
    Public Property displayName As Boolean = False
    Sub New(vPortName As String)
        MyBase.New("0", "ByLayer")
        name = vPortName
    End Sub
    Sub New(vPortName As String, Xpos As Double, Ypos As Double, vPortWidth As Double, vPortHeight As Double)
        MyBase.New("0", "ByLayer")
        name = vPortName
        position.x = Xpos : position.y = Ypos
        width = vPortWidth : height = vPortHeight
    End Sub
    Public Overloads Function getRatio() As Double
        Return height / width
    End Function
    Public Overloads Function getScale(pixelWidth As Integer, Optional pixelHeight As Integer = 0) As Double
        ' A missing pixel height is derived from the viewport's height/width ratio.
        If pixelHeight = 0 Then pixelHeight = pixelWidth * getRatio()
        Dim fw As Double = pixelWidth / width, fh As Double = pixelHeight / height
        Dim fo As Double
        ' The smaller factor is returned so the whole viewport fits: width 100 and height 50 in
        ' 800 by 300 pixels give 8 and 6, and 6 is returned.
        If fw < fh Then
            fo = fw
        Else
            fo = fh
        End If
        Return fo
    End Function
    Public Overloads Function getDrawRectF() As RectangleF
        ' y is negated and the height subtracted to reach the top edge on the y-down surface.
        Return New RectangleF(origin.x, -origin.y - height, width, height)
    End Function
    Public Overloads Sub setViewportByPoints(p1 As sVertexType, p2 As sVertexType)
        ' Any two opposite corners give the same frame: the lower-left corner becomes the origin
        ' and both sizes are made positive.
        origin.x = Math.Min(p1.x, p2.x)
        origin.y = Math.Min(p1.y, p2.y)
        width = Math.Abs(p2.x - p1.x)
        height = Math.Abs(p2.y - p1.y)
    End Sub
    Public Overloads Sub setViewportByPointAndSize(ByRef p1 As sVertexType, Width As Double, Height As Double)
        origin.x = p1.x : origin.y = p1.y
        Me.width = Width : Me.height = Height
    End Sub
    Friend Overrides Function draw(ByRef surf As Graphics, ByRef caller As classEntitiesCollection, ByRef scale As Double) As Boolean
        If displayFilled Then
            ' Filled frames use the entity color at alpha 30 of 255, a nearly transparent fill.
            Dim bt As SolidBrush = caller.getBrushFromColor(color, layer, 30)
            surf.FillRectangles(bt, {Me.getDrawRectF})
        End If
        Dim pn As Pen = caller.getPenFromAttributes(Me, scale)
        surf.DrawRectangles(pn, {Me.getDrawRectF})
        If displayName Then
            Dim oldTx As Matrix = surf.Transform
            ' The font size and the 18-unit label offset are both divided by scale, so they shrink
            ' as scale grows. The offset places the label above the frame's bottom edge.
            Dim fn As Font = caller.getFont(CSng(12 / scale))
            surf.TranslateTransform(0, -1)
            Dim bx As SolidBrush = caller.getBrushFromColor(color, layer, 255)
            ' A failing DrawString is ignored, so the transform below is restored either way.
            Try
                surf.DrawString(Me.name, fn, bx, Me.origin.x, -Me.origin.y - (18 / scale))
            Catch e As Exception

            End Try

            surf.Transform = oldTx
        End If
    End Function
    Friend Overrides Sub move(dx As Double, dy As Double, dz As Double)
        ' Position and origin are both shifted; the frame is drawn from origin.
        position.x += dx : position.y += dy : position.z += dz
        origin.x += dx : origin.y += dy : origin.z += dz
    End Sub
End Class

''' <summary>
''' Holds paper width, height and orientation, with no behavior attached.
''' </summary>
Public Class sPaperspace
    Friend width As Double
    Friend height As Double
    Friend landscape As Boolean = True
End Class
End Namespace
