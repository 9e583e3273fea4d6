' A 2D/3D point with in-place transforms and planar queries. move and the rotate methods change
' the point itself, while themA_* build a new point from an azimuth and a distance. ThemB and
' ThemBproper return the bearing and distance to another point as an sPolar, and projectOnLine
' drops a perpendicular onto a line. The screen conversions negate y, because the Graphics surface
' grows downward.
Option Explicit On
Namespace CalnotoCad
Public Class sVertexType
    Public Property x As Double = 0
    Public Property y As Double = 0
    Public Property z As Double = 0

    Sub New()

    End Sub

    Sub New(ByVal pX As Double, ByVal pY As Double, Optional ByVal pZ As Double = 0)
        Me.x = pX
        Me.y = pY
        Me.z = pZ
    End Sub

    Friend Function clone() As sVertexType
        Return Me.MemberwiseClone()
    End Function

    Friend Sub move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        x += dx
        y += dy
        z += dz
    End Sub

    Friend Sub move(ByRef deltaVertex As sVertexType)
        move(deltaVertex.x, deltaVertex.y, deltaVertex.z)
    End Sub

    ''' <summary>
    ''' Rotates about the origin by the negated angle, so a positive angle turns clockwise; for
    ''' example, 90° takes (1,0) to (0,-1). z is left unchanged.
    ''' </summary>
    Friend Sub rotateRad(ByVal angleRad As Double)
        Dim cosAng As Double = Math.Cos(-angleRad)
        Dim sinAng As Double = Math.Sin(-angleRad)
        Dim tx As Double = x * cosAng - y * sinAng
        Dim ty As Double = x * sinAng + y * cosAng
        x = tx
        y = ty
    End Sub

    Friend Sub rotateDeg(ByVal angleDeg As Double)
        Try
            rotateRad(angleDeg * Math.PI / 180)
        Catch ex As Exception

        End Try
    End Sub

    Friend Function themA_deg(ByVal az As Double, ByVal dist As Double) As sVertexType
        Return themA_rad(az * Math.PI / 180, dist)
    End Function

    ''' <summary>
    ''' A full turn is 400 grads, so dividing by 200 converts grads to radians.
    ''' </summary>
    Friend Function themA_grad(ByVal az As Double, ByVal dist As Double) As sVertexType
        Return themA_rad(az * Math.PI / 200, dist)
    End Function

    ''' <summary>
    ''' az is an azimuth measured clockwise from +y, hence sin for x and cos for y. For example,
    ''' az=pi/2 and dist 2 from (0,0) give (2,0). z of the new point stays 0.
    ''' </summary>
    Friend Function themA_rad(ByVal az As Double, ByVal dist As Double) As sVertexType
        Dim newVertex As New sVertexType With {
            .x = x + dist * Math.Sin(az),
            .y = y + dist * Math.Cos(az)
        }
        Return newVertex
    End Function

    Friend Function convert2screenPointF() As PointF
        Return New PointF(x, -y)
    End Function

    Friend Function convert2offsetScreenPointF(ByVal dx As Double, ByVal dy As Double) As PointF
        Return New PointF(x + dx, -y - dy)
    End Function

    Friend Function distanceToVertex(ByRef p2 As sVertexType) As Double
        Return Math.Sqrt((p2.x - x) ^ 2 + (p2.y - y) ^ 2)
    End Function

    ''' <summary>
    ''' Returns the bearing in grads, clockwise from +y. tanFi is the acute angle off the y axis,
    ''' and the signs of dx and dy place it in its quadrant. For example, from (0,0) to (1,-1) tanFi
    ''' is 50 and the result is 150. Coincident points give 0.
    ''' </summary>
    Function ThemBproper(ByRef SB As sVertexType) As sPolar
        Dim res As New sPolar
        Dim dx = SB.x - x
        Dim dy = SB.y - y
        res.distance = Math.Sqrt(dx ^ 2 + dy ^ 2)

        Dim tanFi As Double
        If dy <> 0 Then tanFi = Math.Abs(Math.Atan(dx / dy) * 200 / Math.PI)

        Dim angleGrad As Double
        'promoting first or 4th quadrant
        If dx > 0 Then
            If dy > 0 Then
                'I quad
                angleGrad = tanFi
            ElseIf dy < 0 Then
                'II quad
                angleGrad = 200 - tanFi
            Else
                angleGrad = 100
            End If

        ElseIf dx < 0 Then
            'or third or fourth quadrant
            If dy > 0 Then
                'IV quad
                angleGrad = 400 - tanFi
            ElseIf dy < 0 Then
                'III quad
                angleGrad = 200 + tanFi
            Else
                angleGrad = 300
            End If
        Else
            If dy = 0 Then
                angleGrad = 0
            End If
            If dy > 0 Then
                angleGrad = 0
            End If
            If dy < 0 Then
                angleGrad = 200
            End If

        End If

        res.setAngleGrad(angleGrad)
        Return res
    End Function

    ''' <summary>
    ''' Returns the bearing in radians, counterclockwise from +y, not folded into one range: (1,1)
    ''' gives -pi/4, (-1,1) gives 9pi/4 and (1,-1) gives 5pi/4. When dy is within 1e-7 of zero, the
    ''' result is -pi/2 for a point to the east and -3pi/2 for one to the west.
    ''' </summary>
    Friend Function ThemB(ByRef SB As sVertexType) As sPolar
        Dim res As New sPolar
        Dim dx = SB.x - x
        Dim dy = SB.y - y
        res.distance = Math.Sqrt(dx ^ 2 + dy ^ 2)
        Dim tanFi As Double
        If Math.Abs(dy) < 0.0000001 Then
            'promoting first or 4th quadrant
            If dx = 0 Then
                res.setAngleRad(0)
            End If
            If dx > 0 Then
                res.setAngleRad(-Math.PI / 2)
            End If
            If dx < 0 Then
                res.setAngleRad(-3 * Math.PI / 2)
            End If
        ElseIf dy > 0 Then
            tanFi = Math.Atan(dx / dy)
            If dx >= 0 Then
                'I quadrant
                res.setAngleRad(-tanFi)
            Else
                'II quadrant
                res.setAngleRad(Math.PI * 2 - tanFi)
            End If
        Else
            'adding 180° to respect IV and part of I quadrant
            tanFi = Math.Atan(dx / dy)
            If Math.Abs(dx) < 0.0000001 Then
                res.setAngleRad(Math.PI) 'rad per angloDeg pari a 180°
            Else
                res.setAngleRad(Math.PI - tanFi)
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Uses slope k, intercept a and the vertical flag V from getEquation; for a vertical line, a
    ''' holds its x.
    ''' </summary>
    Friend Function projectOnLine(ByRef line As slineType) As sVertexType
        Dim res As New sVertexType
        Dim eq = line.getEquation()
        Dim m = eq.k
        Dim xP As Double
        Dim q = eq.a
        If eq.V Then
            'vertical line
            res.y = y
            res.x = eq.a
        ElseIf m <> 0 Then
            'generic line
            xP = y + (1 / m) * x
            ' The perpendicular through the point is y = -x/m + xP, and equating it with y = m x +
            ' q gives x. For example, the line y=x and the point (2,0) give xP=2 and the foot
            ' (1,1).
            res.x = (xP - q) / (m + (1 / m))
            res.y = eq.k * res.x + q
        Else
            'horizontal line
            res.x = x
            res.y = q
        End If
        res.z = z
        Return res
    End Function

    ''' <summary>
    ''' Each axis difference is tested separately against precision with a strict less-than, so the
    ''' tolerance region is a square, or a cube when check3Dcoincidence is set.
    ''' </summary>
    Friend Function checkCoincidence(ByRef otherPoint As sVertexType, ByVal check3Dcoincidence As Boolean, Optional ByVal precision As Double = 0.000001) As Boolean
        checkCoincidence = False
        Dim dx As Double = Math.Abs(x - otherPoint.x)
        Dim dy As Double = Math.Abs(y - otherPoint.y)
        Dim dz As Double = Math.Abs(z - otherPoint.z)
        If dx < precision And dy < precision Then checkCoincidence = True
        If check3Dcoincidence Then checkCoincidence = checkCoincidence And (dz < precision)
    End Function

End Class
End Namespace
