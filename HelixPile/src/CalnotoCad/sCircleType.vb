' A circle entity: it stores a center vertex and a radius, and derives its bound box from them. It
' draws itself as an outline, a filled disc or a filled ring, and can find where it crosses
' another circle. move and rotateDeg change only the center and set cacheDirty, so the next
' getBoundBox rebuilds the box that draw reads. calculateCircleOverlapArea builds two temporary
' circles on the x axis and turns their crossing points into the area the two circles share.
Option Explicit On
Namespace CalnotoCad
Public Class sCircleType
    Inherits sEntityGeneric

    Friend center As New sVertexType
    Friend radius As Double
    Friend isFilled As Boolean = False
    ''' <summary>
    ''' draw uses a positive value here as the radius of the hole cut out of the fill, in the same
    ''' units as radius.
    ''' </summary>
    Friend isFilledInsideRadius = 0 'if 0 entire disc filled, else part is filled
    Friend cacheDirty As Boolean = True

    Sub New()
        MyBase.New("0", "ByLayer")
    End Sub
    Sub New(ByVal centerPt As sVertexType, ByVal radiusCir As Double)
        MyBase.New("0", "ByLayer")
        center.x = centerPt.x
        center.y = centerPt.y
        radius = radiusCir
    End Sub

    Public Overrides Function getBoundBox() As RectangleF
        ' The box is rebuilt when unset or after move or rotateDeg mark it dirty. Its Y is the top
        ' edge (center.y + radius) in y-up coordinates, which draw negates for screen space.
        If boundBox = Nothing Or cacheDirty Then
            boundBox = New RectangleF(center.x - radius, center.y + radius, radius * 2, radius * 2)
        End If
        Return boundBox
    End Function

    Friend Function intersectWithCirce(ByRef interCircle As sCircleType) As List(Of sVertexType)

        'raggio c1 r
        'raggio c2 R
        Dim x1 As Double = center.x
        Dim y1 As Double = center.y
        Dim x2 As Double = interCircle.center.x
        Dim y2 As Double = interCircle.center.y
        Dim dx As Double = center.x - interCircle.center.x
        Dim dy As Double = center.y - interCircle.center.y
        ' d is the center distance. The checks below return Nothing when the circles are apart,
        ' when one lies inside the other without touching, or when they coincide, so callers must
        ' test for Nothing.
        Dim d As Double = Math.Sqrt(dx * dx + dy * dy)
        'circonferenze staccate
        If d > radius + interCircle.radius Then Return Nothing
        'circonferenze contenute e staccate
        If d < Math.Abs(radius - interCircle.radius) Then Return Nothing
        'perfettamente coincidenti
        If d = 0 AndAlso radius = interCircle.radius Then Return Nothing
        'incontro

        Dim ris As New List(Of sVertexType)

        ' a is the distance from this center along the center line to the chord midpoint (x3,y3),
        ' and h is half the chord. For example, radii 5 and 5 at (0,0) and (6,0) give d=6, a=3,
        ' h=4 and the points (3,-4) and (3,4).
        Dim a As Double = (Math.Pow(radius, 2) - Math.Pow(interCircle.radius, 2) + Math.Pow(d, 2)) / (2 * d)
        Dim h As Double = Math.Sqrt(Math.Pow(radius, 2) - a * a)
        Dim x3 As Double = x1 + a * (x2 - x1) / d
        Dim y3 As Double = y1 + a * (y2 - y1) / d
        Dim x4 As Double = x3 + h * (y2 - y1) / d
        Dim y4 As Double = y3 - h * (x2 - x1) / d
        Dim x5 As Double = x3 - h * (y2 - y1) / d
        Dim y5 As Double = y3 + h * (x2 - x1) / d

        Dim v1 As New sVertexType(x4, y4, 0)
        Dim v2 As New sVertexType(x5, y5, 0)
        ris.Add(v1)
        ' When d equals the radius sum exactly, the circles touch from outside, h is zero and only
        ' one point is returned.
        If d <> radius + interCircle.radius Then ris.Add(v2)

        Return ris

    End Function

    Friend Overrides Function draw(ByRef surf As System.Drawing.Graphics, ByRef caller As classEntitiesCollection, ByRef scale As Double) As Boolean
        Dim rect As RectangleF = getBoundBox()

        If isFilled Then
            Dim nb As SolidBrush = caller.getBrushFromColor(color, layer, 255)
            ' The path holds the outer and the inner ellipse. GraphicsPath fills by the alternate
            ' rule by default, so only the ring between them is painted.
            If isFilledInsideRadius > 0 Then
                Dim ir As Single = isFilledInsideRadius
                Dim path As New Drawing2D.GraphicsPath
                path.AddEllipse(rect.X, -rect.Y, rect.Width, rect.Height)
                path.AddEllipse(CSng(center.x - ir), CSng(-(center.y + ir)), ir * 2, ir * 2)
                surf.FillPath(nb, path)
                path.Dispose()
            Else
                surf.FillEllipse(nb, rect.X, -rect.Y, rect.Width, rect.Height)
            End If
        Else
            Dim nf = caller.getPenFromAttributes(Me, scale)
            surf.DrawEllipse(nf, rect.X, -rect.Y, rect.Width, rect.Height)
        End If
    End Function

    Friend Overrides Sub move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        center.move(dx, dy, dz)
        cacheDirty = True
    End Sub

    Friend Overrides Sub rotateDeg(ByVal angleDeg As Double)
        center.rotateDeg(angleDeg)
        cacheDirty = True
    End Sub

    Public Shared Function calculateCircleOverlapArea(ByVal D1 As Double, ByVal D2 As Double, ByVal distance As Double) As Double
        Dim c1 As New sCircleType(New sVertexType(0, 0, 0), D1 / 2)
        Dim c2 As New sCircleType(New sVertexType(distance, 0, 0), D2 / 2)
        Dim interS As List(Of sVertexType) = c1.intersectWithCirce(c2)
        If interS Is Nothing Then Return 0
        If interS.Count = 1 Then Return 0
        ' With c2 on the x axis the chord is vertical, so both points share x. L1 and L2 are the
        ' distances from each center to the chord, and c1T and c2T are the center-to-chord
        ' triangles. For example, D1=D2=10 at distance 6 gives chord 8, L1=L2=3 and triangles of
        ' 12.
        Dim d As Double = interS(0).distanceToVertex(interS(1))
        Dim L1 As Double = interS(0).x
        Dim L2 As Double = distance - interS(0).x
        Dim c1T = d * L1 / 2
        Dim c2T = d * L2 / 2
        Dim c1D1 = c1.center.ThemBproper(interS(0)).getAngleDeg()
        Dim c1D2 = c1.center.ThemBproper(interS(1)).getAngleDeg()
        ' Each sector is pi r² times the angle between the points over 360. Subtracting the
        ' triangle leaves a circular segment, and the two segments together form the overlap.
        Dim An1 = Math.Max(c1D1, c1D2) - Math.Min(c1D1, c1D2)
        Dim Scircle1 As Double = Math.PI * c1.radius ^ 2 * An1 / 360
        Dim triangle1 As Double = Scircle1 - c1T

        Dim c2D1 = c2.center.ThemBproper(interS(0)).getAngleDeg()
        Dim c2D2 = c2.center.ThemBproper(interS(1)).getAngleDeg()
        Dim An2 = Math.Max(c2D1, c2D2) - Math.Min(c2D1, c2D2)
        Dim Scircle2 As Double = Math.PI * c2.radius ^ 2 * An2 / 360
        Dim triangle2 As Double = Scircle2 - c2T

        Return triangle1 + triangle2
    End Function


End Class
End Namespace
