' Holds a circular arc as a center, radius, and start and end angles in degrees. The angles come
' from the constructor or from two points around a center in definebyCenterAndPoints. getBoundBox
' returns the square around the full circle, with Y on its top edge. draw negates that Y and turns
' the stored angles into the start and sweep that Graphics.DrawArc takes. move and rotateDeg
' change the center and angles and set cacheDirty so the box is built again.
Namespace CalnotoCad
    Public Class sArcType
        Inherits sEntityGeneric

        Friend center As sVertexType
        Friend radius As Double
        Friend startAngle As Double
        Friend endAngle As Double
        'ορολογία: 
        'True if clockwise, False if anticlockwise
        Friend clockwise As Boolean = True
        ''' <summary>
        ''' move and rotateDeg set this, so getBoundBox builds the box again instead of reusing the
        ''' stored one.
        ''' </summary>
        Friend cacheDirty As Boolean = True

        Public Sub New()
            MyBase.New("0", "ByLayer")
            center = New sVertexType
        End Sub

        Public Sub New(ByVal centerPt As sVertexType, ByVal radiusArc As Double, ByVal startAng As Double, ByVal endAng As Double)
            MyBase.New("0", "ByLayer")
            ' A new vertex receives only x and y, so the arc does not share centerPt and its z
            ' keeps the vertex default.
            center = New sVertexType
            center.x = centerPt.x
            center.y = centerPt.y
            radius = radiusArc
            startAngle = startAng
            endAngle = endAng
        End Sub

        Friend Overloads Sub definebyCenterAndPoints(ByVal centerPt As sVertexType, ByVal arcRadius As Double, ByVal p1 As sVertexType, ByVal p2 As sVertexType, ByVal keeporder As Boolean)

            Dim rootA, rootB, theta As Double
            Dim Av, Bv As sPolar

            Av = centerPt.ThemBproper(p1)
            Bv = centerPt.ThemBproper(p2)
            rootA = Av.getAngleDeg
            rootB = Bv.getAngleDeg

            Dim deg90 As Integer = -90
            ' Reverses the angle's sense and turns it by 90 degrees; the 720 keeps the sum
            ' positive before Mod. A raw angle of 0 becomes 270, and 90 becomes 180.
            rootA = (720 - rootA + deg90) Mod 360
            rootB = (720 - rootB + deg90) Mod 360

            If Not keeporder Then
                If rootB < rootA Then
                    Dim tmp As Double
                    tmp = rootA
                    rootA = rootB
                    rootB = tmp
                End If
            End If

            theta = Math.Abs(rootA - rootB)
            ' Unlike the constructor, this stores the caller's vertex object itself, so later
            ' changes to centerPt also move this arc.
            center = centerPt
            radius = arcRadius
            ' When stepping forward by theta from rootB would pass 360, the end is placed
            ' backwards from rootA. For rootA 30 and rootB 200, theta is 170 and 370 exceeds 360,
            ' so the end is -140, which wraps to 220 below.
            If rootB + theta > 360 Then
                startAngle = rootA
                endAngle = rootA - theta
            Else
                startAngle = rootA
                endAngle = rootA + theta
            End If
            startAngle = (360 + startAngle) Mod 360
            endAngle = (360 + endAngle) Mod 360

        End Sub

        Public Overrides Function getBoundBox() As System.Drawing.RectangleF

            If boundBox = Nothing Or cacheDirty Then boundBox = New RectangleF(center.x - radius, center.y + radius, radius * 2, radius * 2)
            Return boundBox
        End Function


        Friend Overrides Function draw(ByRef surf As System.Drawing.Graphics, ByRef caller As classEntitiesCollection, ByRef scale As Double) As Boolean

            Dim p1 As Pen = caller.getPenFromAttributes(Me, scale)
            ' GDI+ takes a start angle and a sweep. The sweep is end minus start, raised once by
            ' 360 if negative. Start 30 and end 220 give a start of 150 and a sweep of 190.
            Dim drawStartAng As Single = 180 - startAngle
            Dim drawEndAng As Single = endAngle - startAngle
            If drawStartAng < 0 Then drawStartAng += 360
            If drawEndAng < 0 Then drawEndAng += 360
            Dim rrr As RectangleF = getBoundBox()
            Try
                ' The box Y is the top edge in y-up drawing units, so negating it gives the screen
                ' top. Returns False if DrawArc throws.
                surf.DrawArc(p1, rrr.X, -rrr.Y, rrr.Width, rrr.Height, drawStartAng, drawEndAng)
                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function

        Friend Overrides Sub move(dx As Double, dy As Double, dz As Double)
            center.move(dx, dy, dz)
            cacheDirty = True

        End Sub

        ''' <summary>
        ''' Positive angle is counterclockwise by convention
        ''' </summary>
        Friend Overrides Sub rotateDeg(angleDeg As Double)
            center.rotateDeg(angleDeg)
            startAngle -= angleDeg
            endAngle -= angleDeg
            cacheDirty = True
        End Sub

    End Class
End Namespace
