' A two-vertex line segment with helpers for geometry, DXF output and drawing. Intersections build
' an sLineEquation for each line, take the crossing of the infinite lines, and
' calcIntersectionWithLineContained then filters that point by bounding rectangles and endpoint
' rules. Methods that change the vertices set boundBox to Nothing so getBoundBox recomputes it.
' Methods that build new lines or polylines carry over this line's layer and color.
Namespace CalnotoCad
    Public Class slineType
        Inherits sEntityGeneric
        ''' <summary>
        ''' Values for includesVertices in calcIntersectionWithLineContained, telling which of this
        ''' line's endpoints count as a hit.
        ''' </summary>
        Friend Const INCLUDE_BOTH = 0
        Friend Const INCLUDE_START_ONLY = 1
        Friend Const INCLUDE_END_ONLY = 2
        Friend Const INCLUDE_NONE = 3

        ''' <summary>
        ''' Two elements, index 0 for the start and index 1 for the end.
        ''' </summary>
        Friend vertex(1) As sVertexType

        Public Sub New()
            MyBase.New("0", "ByLayer")
            vertex(0) = New sVertexType
            vertex(1) = New sVertexType
        End Sub

        Public Sub New(ByVal ver1 As sVertexType, ByVal ver2 As sVertexType, Optional ByVal _layer As String = "0",
                           Optional _col As String = "ByLayer")
            MyBase.New("0", "ByLayer")
            ' Cloning keeps the line from sharing the caller's vertex objects.
            vertex(0) = ver1.clone
            vertex(1) = ver2.clone

            Me.layer = _layer
            Me.color = _col

        End Sub

        Public Sub New(x1 As Double, y1 As Double, x2 As Double, y2 As Double, Optional ByVal _layer As String = "0",
                        Optional _col As String = "ByLayer")
            MyBase.New("0", "ByLayer")
            vertex(0) = New sVertexType(x1, y1, 0)
            vertex(1) = New sVertexType(x2, y2, 0)

            Me.layer = _layer
            Me.color = _col

        End Sub

        Public Function length() As Double
            Return vertex(0).distanceToVertex(vertex(1))
        End Function


        ''' <summary>
        ''' The box uses the minimum corner and absolute sizes and is cached until the line changes. For
        ''' (3,5)-(1,2) it gives X=1, Y=2, W=2, H=3.
        ''' </summary>
        Public Overrides Function getBoundBox() As System.Drawing.RectangleF

            Dim r1 As Drawing.RectangleF
            If boundBox = Nothing Then
                r1.X = Math.Min(vertex(0).x, vertex(1).x)
                r1.Y = Math.Min(vertex(0).y, vertex(1).y)
                r1.Width = Math.Abs(vertex(0).x - vertex(1).x)
                r1.Height = Math.Abs(vertex(0).y - vertex(1).y)
                boundBox = r1
            End If
            Return boundBox

        End Function

        ''' <summary>
        ''' True when the point lies in the rectangle spanned by the endpoints, edges included. Only
        ''' the rectangle is tested, not whether the point is on the line. For (0,0)-(4,2), (4,0) is
        ''' inside.
        ''' </summary>
        Friend Function isPointInImpliedRectangle(ByRef ver As sVertexType) As Boolean
            Dim minX As Double = Math.Min(vertex(0).x, vertex(1).x)
            Dim maxX As Double = Math.Max(vertex(0).x, vertex(1).x)
            Dim minY As Double = Math.Min(vertex(0).y, vertex(1).y)
            Dim maxY As Double = Math.Max(vertex(0).y, vertex(1).y)

            If minX <= ver.x And ver.x <= maxX Then
                If minY <= ver.y And ver.y <= maxY Then
                    Return True
                End If
            End If

            Return False
        End Function

        Friend Function getEquation() As sLineEquation
            Return New sLineEquation(vertex(0), vertex(1))
        End Function

        Friend Function getMidPoint() As sVertexType
            ' The result has z 0 whatever the endpoints' z.
            Return New sVertexType((vertex(0).x + vertex(1).x) / 2, (vertex(0).y + vertex(1).y) / 2, 0)
        End Function
        ''' <summary>
        ''' Fraction 0 gives the start, 1 the end, and values outside 0 to 1 extrapolate. For
        ''' (0,0)-(10,4), 0.25 gives (2.5,1,0).
        ''' </summary>
        Friend Function getPointAtDistanceFraction(fraction As Double) As sVertexType
            Return New sVertexType(vertex(0).x + (vertex(1).x - vertex(0).x) * fraction, vertex(0).y + (vertex(1).y - vertex(0).y) * fraction, 0)
        End Function

        ''' <summary>
        ''' Inverse of getPointAtDistanceFraction along one axis. For (0,0)-(10,0) and v (4,3) it
        ''' returns 0.4, because without checkIfOnLine the offset from the line is ignored.
        ''' </summary>
        Friend Function getDistanceFractionFromPoint(ByRef v As sVertexType, ByVal checkIfOnLine As Boolean) As Double
            Dim df As Double

            If checkIfOnLine Then
                ' The tolerance of 0.001 is applied to the cross product in pointOnWhichSide, not
                ' to a distance.
                If pointOnWhichSide(v, 0.001) <> sPointLocationCodes.ON_the_line Then Return Double.NaN
            End If

            Dim dx, dy, Dvx, Dvy As Double
            dx = vertex(1).x - vertex(0).x
            dy = vertex(1).y - vertex(0).y
            Dvx = v.x - vertex(0).x
            Dvy = v.y - vertex(0).y


            ' x is used when the line has an x extent, otherwise y when it has a y extent. A
            ' zero-length line yields 0.
            If dx <> 0 Then
                df = Dvx / dx
            ElseIf dy <> 0 Then 'ortho me a xeri: v. arkou=0, v.telous=1
                df = Dvy / dy
            Else
                df = 0 'den mporw na kanw kati parapano gia apeiro.
            End If

            Return df
        End Function

        ''' <summary>
        ''' Sign of the cross product of (end minus start) and (point minus start): positive means
        ''' left of the direction from vertex(0) to vertex(1). For (0,0)-(1,0) and point (0,1) the
        ''' value is 1, so the point is on the left.
        ''' </summary>
        Friend Function pointOnWhichSide(ByRef pnt As sVertexType, Optional ByVal tolerance As Double = 0) As Integer
            Dim positionIndicator As Double
            Dim Ax As Double = pnt.x
            Dim Ay As Double = pnt.y

            Dim Bx As Double = vertex(0).x
            Dim By As Double = vertex(0).y

            Dim Cx As Double = vertex(1).x
            Dim Cy As Double = vertex(1).y

            positionIndicator = (Ay - By) * (Cx - Bx) - (Cy - By) * (Ax - Bx)
            If positionIndicator > tolerance Then Return sPointLocationCodes.ON_the_LEFT_side
            If positionIndicator > -tolerance And positionIndicator < tolerance Then Return sPointLocationCodes.ON_the_line
            Return sPointLocationCodes.ON_the_RIGHT_side 'which is equal to positionIndicator < -ε
        End Function

        ''' <summary>
        ''' Group 8 is the layer, 10/20/30 the start and 11/21/31 the end. Numbers are formatted in
        ''' the invariant culture.
        ''' </summary>
        Public Function toDXF() As String
            Dim str1 As String
            Dim dl As String
            dl = Environment.NewLine
            str1 = ""
            str1 &= "  0" & dl & "LINE" & dl
            ' Only the layer is written besides the coordinates; color is not emitted.
            str1 &= "  8" & dl & Me.layer & dl
            str1 &= "  10" & dl & vertex(0).x.ToString(System.Globalization.CultureInfo.InvariantCulture) & dl
            str1 &= "  20" & dl & vertex(0).y.ToString(System.Globalization.CultureInfo.InvariantCulture) & dl
            str1 &= "  30" & dl & vertex(0).z.ToString(System.Globalization.CultureInfo.InvariantCulture) & dl
            str1 &= "  11" & dl & vertex(1).x.ToString(System.Globalization.CultureInfo.InvariantCulture) & dl
            str1 &= "  21" & dl & vertex(1).y.ToString(System.Globalization.CultureInfo.InvariantCulture) & dl
            str1 &= "  31" & dl & vertex(1).z.ToString(System.Globalization.CultureInfo.InvariantCulture) & dl
            Return str1
        End Function

        ''' <summary>
        ''' Copies coordinates into the existing vertex objects, so the line does not hold
        ''' references to the points' positions.
        ''' </summary>
        Public Sub setFromPoints(ByVal pp1 As sTopoPointType, pp2 As sTopoPointType)
            boundBox = Nothing

            vertex(0).x = pp1.position.x
            vertex(0).y = pp1.position.y
            vertex(0).z = pp1.position.z

            vertex(1).x = pp2.position.x
            vertex(1).y = pp2.position.y
            vertex(1).z = pp2.position.z

        End Sub

        Public Sub setFromPoints(ByVal pp1 As sVertexType, pp2 As sVertexType)
            boundBox = Nothing

            vertex(0).x = pp1.x
            vertex(0).y = pp1.y
            vertex(0).z = pp1.z

            vertex(1).x = pp2.x
            vertex(1).y = pp2.y
            vertex(1).z = pp2.z

        End Sub

        ''' <summary>
        ''' Returns whatever sLineEquation.intersectXY gives for the two infinite lines; the callers
        ''' here treat Nothing as no crossing.
        ''' </summary>
        Friend Function calcIntersectionWithLine(ByRef xline As slineType) As sVertexType
            Dim thisEq As sLineEquation = getEquation()
            Dim xEq As sLineEquation = xline.getEquation
            Return thisEq.intersectXY(xEq)
        End Function

        Friend Function calcIntersectionWithLineContained(ByRef xLine As slineType, ByVal containedInXlineToo As Boolean, ByVal includesVertices As Integer) As sVertexType

            Dim ver As sVertexType = calcIntersectionWithLine(xLine)

            If ver Is Nothing Then Return Nothing

            Dim minX As Double = Math.Min(Me.vertex(0).x, Me.vertex(1).x)
            Dim minY As Double = Math.Min(Me.vertex(0).y, Me.vertex(1).y)

            Dim maxX As Double = Math.Max(Me.vertex(0).x, Me.vertex(1).x)
            Dim maxY As Double = Math.Max(Me.vertex(0).y, Me.vertex(1).y)
            Dim contained1 As Boolean

            ' The point comes from this line's own equation, so lying in the segment's rectangle,
            ' edges included, is the segment test.
            Dim xContained As Boolean = (minX <= ver.x And ver.x <= maxX)
            Dim yContained As Boolean = (minY <= ver.y And ver.y <= maxY)
            contained1 = xContained And yContained

            Dim contained2 As Boolean
            If containedInXlineToo Then
                Dim xmin2 As Double = Math.Min(xLine.vertex(0).x, xLine.vertex(1).x)
                Dim ymin2 As Double = Math.Min(xLine.vertex(0).y, xLine.vertex(1).y)

                Dim xmax2 As Double = Math.Max(xLine.vertex(0).x, xLine.vertex(1).x)
                Dim ymax2 As Double = Math.Max(xLine.vertex(0).y, xLine.vertex(1).y)

                Dim xContained2 As Boolean = (xmin2 <= ver.x And ver.x <= xmax2)
                Dim yContained2 As Boolean = (ymin2 <= ver.y And ver.y <= ymax2)
                contained2 = xContained2 And yContained2
            Else
                ' Without the check on xLine, only this segment limits the result.
                contained2 = True
            End If

            ' Coincidence uses a 0.000001 tolerance on this line's endpoints only.
            ' INCLUDE_START_ONLY rejects a hit at vertex(1), INCLUDE_END_ONLY a hit at vertex(0),
            ' and INCLUDE_NONE both.
            If includesVertices <> INCLUDE_BOTH Then
                Dim coincidence1 As Boolean = False
                Dim coincidence2 As Boolean = False

                If ver.checkCoincidence(vertex(0), False, 0.000001) Then coincidence1 = True
                If ver.checkCoincidence(vertex(1), False, 0.000001) Then coincidence2 = True
                If (includesVertices = INCLUDE_NONE Or includesVertices = INCLUDE_END_ONLY) And coincidence1 Then Return Nothing
                If (includesVertices = INCLUDE_NONE Or includesVertices = INCLUDE_START_ONLY) And coincidence2 Then Return Nothing
            End If

            If contained1 And contained2 Then
                Return ver
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Makes a line on this line's infinite extent between its crossings with line1 and line2.
        ''' If either crossing is Nothing, the result is this same instance, not a copy.
        ''' </summary>
        Friend Function calcExtendtoMeetLines(ByRef line1 As slineType, line2 As slineType) As slineType
            Dim ver1 As sVertexType = calcIntersectionWithLine(line1)
            Dim ver2 As sVertexType = calcIntersectionWithLine(line2)
            If ver1 IsNot Nothing And ver2 IsNot Nothing Then
                Return New slineType(ver1, ver2, Me.layer, Me.color)
            Else
                Return Me
            End If

        End Function

        Friend Function calcOffset(distance As Double) As slineType
            ' Both endpoints move by the same bearing and distance, so the result is parallel to
            ' this line and of equal length.
            Dim thetaD As Double = vertex(0).ThemB(vertex(1)).getAngleDeg
            Dim au As sVertexType = vertex(0).themA_deg(90 - thetaD, distance)
            Dim bu As sVertexType = vertex(1).themA_deg(90 - thetaD, distance)
            Return New slineType(au, bu, Me.layer, Me.color)
        End Function

        ''' <summary>
        ''' Replaces whichever endpoint is nearer the crossing with limitLine, so this both extends
        ''' and trims. For (0,0)-(5,0) against a limit at x=8, vertex(1) becomes (8,0); against x=1,
        ''' vertex(0) becomes (1,0). On a tie vertex(1) moves. Returns False when there is no
        ''' crossing.
        ''' </summary>
        Friend Function modifyExtendToLine(ByRef limitLine As slineType) As Boolean
            Dim ver As sVertexType = Me.calcIntersectionWithLine(limitLine)
            If ver IsNot Nothing Then
                Dim dist0 As Double = Me.vertex(0).distanceToVertex(ver)
                Dim dist1 As Double = Me.vertex(1).distanceToVertex(ver)
                If dist0 < dist1 Then
                    Me.vertex(0) = ver
                Else
                    Me.vertex(1) = ver
                End If
                boundBox = Nothing
                Return True
            Else
                Return False
            End If
        End Function

        Friend Function getArrowHead(ByVal size As Double, ByVal angle As Double, ByVal arrowOnEnd As Boolean) As sPolylineType
            Dim head As sPolylineType
            Dim Av As sVertexType
            Dim Bv As sVertexType

            If arrowOnEnd Then
                Av = vertex(1)
                Bv = vertex(0)
            Else
                Av = vertex(0)
                Bv = vertex(1)
            End If

            ' Bearing from the tip Bv toward Av. The tip is vertex(0) when arrowOnEnd is True and
            ' vertex(1) otherwise.
            Dim thetaD As Double = Bv.ThemBproper(Av).getAngleDeg()
            head = New sPolylineType
            head.replicateCommonFrom(Me)
            Dim v As sVertexType
            ' The head is an open three-vertex polyline: wing, tip, wing. Each wing is size long
            ' and turned by angle to either side of the bearing.
            v = Bv.themA_deg(thetaD + angle, size)
            head.addVertex(v)
            v = Bv.clone
            head.addVertex(v)
            v = Bv.themA_deg(thetaD - angle, size)
            head.addVertex(v)
            Return head

        End Function


        Friend Function extrude(ByVal distance As Double, ByVal bothSides As Boolean, Optional ByVal arcsOnEnds As Boolean = False) As sPolylineType

            Dim thetaD As Double = vertex(0).ThemB(vertex(1)).getAngleDeg
            Dim v0, v1, v2, v3 As sPolylineVertexType

            ' With bothSides the base edge moves back by half of distance, so the band of width
            ' distance is centered on the line. Otherwise the base edge is the line itself.
            If bothSides Then
                Dim tmp As sVertexType
                tmp = vertex(0).themA_deg(90 - thetaD, 0 - distance / 2)
                v0 = New sPolylineVertexType(tmp, 0)
                tmp = vertex(1).themA_deg(90 - thetaD, 0 - distance / 2)
                v1 = New sPolylineVertexType(tmp, 0)
            Else
                v0 = New sPolylineVertexType(vertex(0), 0)
                v1 = New sPolylineVertexType(vertex(1), 0)
            End If
            Dim tmp2 As sVertexType
            tmp2 = v0.themA_deg(90 - thetaD, distance)
            v2 = New sPolylineVertexType(tmp2, 0)
            tmp2 = v1.themA_deg(90 - thetaD, distance)
            v3 = New sPolylineVertexType(tmp2, 0)
            ' In the DXF convention a bulge of ±1 turns the segment leaving a vertex into a half
            ' circle. v1 leads to v3, and v2 closes back to v0, so both short ends are rounded;
            ' the sign follows the sign of distance.
            If arcsOnEnds Then
                If distance > 0 Then
                    v1.bulge = -1
                    v2.bulge = -1
                Else
                    v1.bulge = 1
                    v2.bulge = 1
                End If
            End If

            Dim pline As New sPolylineType(Me.layer, Me.color)
            ' The order v0, v1, v3, v2 walks around the rectangle, so the closed outline does not
            ' cross itself.
            pline.addVertex(v0)
            pline.addVertex(v1)
            pline.addVertex(v3)
            pline.addVertex(v2)
            pline.closed = True
            Return pline

        End Function

        Friend Function clone() As slineType
            ' The constructor clones again, so the copy shares no vertex with this line.
            ' replicateCommonFrom then brings over the common attributes.
            Dim l2 As New slineType(vertex(0).clone, vertex(1).clone)
            l2.replicateCommonFrom(Me)
            Return l2
        End Function

        Friend Overrides Sub move(dx As Double, dy As Double, dz As Double)
            boundBox = Nothing
            ' Each vertex moves in place, and clearing boundBox makes the next getBoundBox
            ' recompute it.
            For Each v In vertex
                v.move(dx, dy, dz)
            Next
        End Sub

        Friend Overrides Sub rotateDeg(angleDeg As Double)
            boundBox = Nothing
            For Each v In vertex
                v.rotateDeg(angleDeg)
            Next
        End Sub

        Friend Overrides Function draw(ByRef surf As System.Drawing.Graphics, ByRef caller As classEntitiesCollection, ByRef scale As Double) As Boolean
            Dim p1 As Pen
            Try
                ' Any exception from the pen or DrawLine is caught here and nothing is drawn.
                p1 = caller.getPenFromAttributes(Me, scale)
                surf.DrawLine(p1, vertex(0).convert2screenPointF, vertex(1).convert2screenPointF)

            Catch ex As Exception

            End Try
        End Function
    End Class
End Namespace
