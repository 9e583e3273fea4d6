Imports System.Xml
Imports HelixCAD
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.Logging
''' <summary>
''' One outline segment ending at x,y; its start is the xo,yo passed by the caller. Arcs also keep
''' xint,yint, read according to Arcsetter, plus a separate circle Rarc, Xcarc, Ycarc tested by
''' inarc.
''' </summary>
Public Class userSegment
    Public x, y As Double
    Public Arcsetter As String = "3points"
    Public type As Integer = 0
    Public returnlist As New List(Of Double)
    Public Const type_line As Integer = 0
    Public Const type_arc As Integer = 1

    Public xint As Double
    Public yint As Double
    Public getvalsxint As Double = 0.0
    Public getvalsyint As Double = 0.0
    Public SegmentSetter As String = ""
    Public Radius As Double
    Public arcAboveLine As Boolean
    Public centerAboveLine As Boolean
    Public Rarc As Double
    Public Xcarc As Double
    Public Ycarc As Double
    Public Sub New(x As Double, y As Double)
        SegmentSetter = "Line"
        Me.x = x : Me.y = y

        type = type_line


    End Sub
    'rarc is a ratio which is multiplied by the radius of the support, so whether this it the limit or not we stillhave to calculate the length of the arc and then reduce this length by the radius.
    Public Sub New(x As Double, y As Double, Rarc As Double, Xcarc As Double, Ycarc As Double)


        SegmentSetter = "Arc3points"
        Me.x = x : Me.y = y
        type = type_arc
        Me.Rarc = Rarc
        Me.Xcarc = Xcarc
        Me.Ycarc = Ycarc
    End Sub

    ''' <summary>
    ''' Every length field is scaled. Example: x = 12 with convL = 0.0254 becomes 0.3048. convL is
    ''' only read.
    ''' </summary>
    Public Sub updateUnits(ByRef convL As Double)
        x *= convL : y *= convL
        Rarc *= convL
        Xcarc *= convL
        Ycarc *= convL
        xint *= convL
        yint *= convL
        Radius *= convL
        getvalsxint *= convL
        getvalsyint *= convL
    End Sub
    ''' <summary>
    ''' With Arcsetter "3points", ArcPoints reads xint,yint as a point on the arc. With "Center", it
    ''' uses them to place the center on the chord's perpendicular bisector. Any other value makes
    ''' ArcPoints add nothing.
    ''' </summary>
    Public Sub New(x As Double, y As Double, xint As Double, yint As Double, Arcsetter As String)
        'be careful because these sortof user segments have two coordinate sets.  Point x,y, and intermediate point xint,yint

        SegmentSetter = "Arc3points"
        Me.x = x
        Me.y = y
        Me.xint = xint
        Me.yint = yint
        Me.Arcsetter = Arcsetter
        type = type_arc
        ' getvalsxint keeps the constructor's point for GetVals. updateUnits scales it, but
        ' ReadFromXML does not restore it.
        getvalsxint = xint
        getvalsyint = yint
    End Sub
    ''' <summary>
    ''' Appends to returnlist without clearing it, so each call lengthens the list returned before.
    ''' SegmentSetter becomes "ArcCenter", giving code 2, only after ArcPoints ran with Arcsetter
    ''' "Center".
    ''' </summary>
    Public Function GetVals()
        If SegmentSetter = "Line" Then
            returnlist.Add(0)
            Return returnlist
        ElseIf SegmentSetter = "Arc3points" Then
            returnlist.Add(1)
            returnlist.Add(getvalsxint) : returnlist.Add(getvalsyint)
            Return returnlist
        Else
            returnlist.Add(2)
            returnlist.Add(getvalsxint) : returnlist.Add(getvalsyint)
            Return returnlist
        End If
    End Function
    Public Function copyme()
        Dim newuserSegment As userSegment
        ' The arc constructor also resets getvalsxint and getvalsyint from xint and yint.
        If type = 0 Then
            newuserSegment = New userSegment(x, y)
        ElseIf type = 1 Then
            newuserSegment = New userSegment(x, y, xint, yint, Arcsetter)
        End If
        newuserSegment.Rarc = Rarc
        newuserSegment.Xcarc = Xcarc
        newuserSegment.Ycarc = Ycarc
        Return newuserSegment
    End Function
    Public Sub WriteToXML(ByRef v As XmlWriter, ByRef ID As String)
        v.WriteStartElement("userSegment")
        v.WriteAttributeString("ID", ID)

        ' Doubles go out through Visual Basic's implicit string conversion and come back through
        ' CDbl, both following the current culture. A file therefore reads back correctly under
        ' the same decimal separator.
        v.WriteElementString("x", x)
        v.WriteElementString("y", y)
        v.WriteElementString("xint", xint)
        v.WriteElementString("yint", yint)
        v.WriteElementString("type", type)
        v.WriteElementString("Arcsetter", Arcsetter)

        v.WriteElementString("Rarc", Rarc)
        v.WriteElementString("Xcarc", Xcarc)
        v.WriteElementString("Ycarc", Ycarc)

        v.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Unknown elements are ignored and missing ones leave the field as it was. SegmentSetter and
    ''' Radius are not read.
    ''' </summary>
    Public Sub ReadFromXML(ByRef xl As XmlNodeList)
        For Each xnode As XmlNode In xl
            Select Case xnode.LocalName
                Case "x"
                    x = CDbl(xnode.InnerText)
                Case "y"
                    y = CDbl(xnode.InnerText)
                Case "xint"
                    xint = CDbl(xnode.InnerText)
                Case "yint"
                    yint = CDbl(xnode.InnerText)
                Case "type"
                    type = CInt(xnode.InnerText)
                Case "Arcsetter"
                    Arcsetter = xnode.InnerText
                Case "Rarc"
                    Rarc = CDbl(xnode.InnerText)
                Case "Xcarc"
                    Xcarc = CDbl(xnode.InnerText)
                Case "Ycarc"
                    Ycarc = CDbl(xnode.InnerText)

            End Select
        Next
    End Sub
    Public Sub addxy(ByRef xl As List(Of Double), ByRef yl As List(Of Double), Optional ByRef xo As Double = 0.0, Optional ByRef yo As Double = 0.0)
        If type = type_line Then
            xl.Add(x)
            yl.Add(y)

        ElseIf type = type_arc Then


            ArcPoints(xo, yo, xl, yl)

        End If
    End Sub
    Public Sub ArcPoints(ByRef xo As Double, ByRef yo As Double, ByRef xl As List(Of Double), ByRef yl As List(Of Double))

        'for arc points, we have a start point x,y an end point x,o and then a center point.
        If Arcsetter = "3points" Then
            SegmentSetter = "Arc3points"
            'between 3 noncolinear points, there is only one circle. It can be found as such
            Dim ra As Double = 2 * (xo - x)
            Dim rb As Double = 2 * (yo - y)
            Dim rc As Double = 2 * (xo - xint)
            Dim rd As Double = 2 * (yo - yint)
            Dim re As Double = (xo ^ 2 - x ^ 2 + yo ^ 2 - y ^ 2)
            Dim rf As Double = (xo ^ 2 - xint ^ 2 + yo ^ 2 - yint ^ 2)
            Dim xc, yc, rc1 As Double

            yc = (re - ra * rf / rc) / (rb - ra * rd / rc)
            xc = (rf - rd * yc) / rc
            rc1 = Math.Sqrt((xo - xc) ^ 2 + (yo - yc) ^ 2)


            'sweet, now we put it on a polyline
            yc = (re - ra * rf / rc) / (rb - ra * rd / rc)
            xc = (rf - rd * yc) / rc


            If Double.IsNaN(rc1) Or Double.IsInfinity(rc1) Then
                'just add in a line, because this is an absurd arc anyway
                xl.Add((xo + x) / 2)
                yl.Add((yo + y) / 2)


                Exit Sub
            End If

            ' Angles are brought into [0, 2π) so they compare directly with the intermediate
            ' angle.
            Dim ang1 As Double = Math.Atan2(yo - yc, xo - xc)
            If ang1 < 0 Then ang1 += Math.PI * 2
            Dim ang2 As Double = Math.Atan2(y - yc, x - xc)
            If ang2 < 0 Then ang2 += Math.PI * 2
            Dim angInter As Double = Math.Atan2(yint - yc, xint - xc)
            If angInter < 0 Then angInter += Math.PI * 2
            Dim totangIters As Integer
            'now we have to figure out if the mid point is inbetween the start and end point.
            'personally I can demonstrate this with a system of inequalities but maybe ill do it graphically...we end up with the same discontinuity box as a cartesian to polar system though so lets just do that.
            If angInter > Math.Max(ang2, ang1) Or angInter < Math.Min(ang2, ang1) Then
                'if were in this,then simply create from ang1 to ang2 through either decreasing or increasing direction.
                '--------------first we calculate how many intervals should be between each.  4 samples per 15 degree intervals is ideal.  This can be revised in the future
                totangIters = Math.Max(7, Math.Ceiling(((Math.PI * 2) - Math.Abs(ang2 - ang1)) / 2 / 3.14 * 360 / 15))

                Dim a1 As Double
                ' Sweep in degrees over 15, with a floor of 7. A 180 degree sweep gives 13, so 12
                ' interior points plus the end point. The start xo,yo is not added.
                For k1 As Integer = 1 To totangIters - 1
                    'if no then did we climb in a positive or negative angle
                    Dim g As Double = 1
                    If ang2 > ang1 Then
                        g = -1
                    End If
                    ' When angInter lies outside the end angles, the arc goes the other way round,
                    ' across 0. It sweeps 2π - |ang2 - ang1|, downward from ang1 when ang2 > ang1.
                    ' Example: ang1 = 1 and ang2 = 5 give a sweep of about 2.28, ending near
                    ' -1.28, the same direction as 5.
                    a1 = ang1 + g * k1 / totangIters * ((Math.PI * 2) - Math.Abs(ang2 - ang1))
                    xl.Add(xc + Math.Cos(a1) * rc1)
                    yl.Add(yc + Math.Sin(a1) * rc1)
                Next
                xl.Add(x)
                yl.Add(y)



            Else
                '--------------first we calculate how many intervals should be between each.  4 samples per 15 degree intervals is ideal.  This can be revised in the future
                totangIters = Math.Max(7, Math.Ceiling(Math.Abs(ang2 - ang1) / 2 / 3.14 * 360 / 15))

                Dim thisang As Double
                For k As Integer = 1 To totangIters - 1
                    thisang = ang1 + (k / totangIters) * (ang2 - ang1)
                    xl.Add(xc + Math.Cos(thisang) * rc1)
                    yl.Add(yc + Math.Sin(thisang) * rc1)


                Next
                xl.Add(x)
                yl.Add(y)


            End If


        ElseIf Arcsetter = "Center" Then
            SegmentSetter = "ArcCenter"
            Dim xc, yc, rc1 As Double
            Dim xi1, yi1, rcanx, mperp, lperp As Double
            If y <> yo Then
                ' mperp is the slope of the chord's perpendicular bisector. When y = yo it stays
                ' 0, and any center computed from it is replaced in the y = yo branch.
                mperp = -(x - xo) / (y - yo)
            End If

            'bam.  Simultaneous equations
            'the only problem is we have to figure out which portion of the circle to draw.
            lperp = ((y + yo) / 2) - mperp * ((xo + x) / 2)
            Dim r1, r2, r3 As Double
            r1 = (xint - x) ^ 2 + (yint - y) ^ 2
            r2 = (xint - xo) ^ 2 + (yint - yo) ^ 2
            r3 = (x - xo) ^ 2 + (y - yo) ^ 2
            ' r1, r2 and r3 are squared side lengths of the triangle xint, (x,y), (xo,yo). By the
            ' law of cosines this holds when neither angle at (x,y) nor at (xo,yo) is obtuse, i.e.
            ' xint projects onto the chord. Otherwise only the chord midpoint is added.
            If r1 <= r3 + r2 And r2 <= r3 + r1 Then
                'this part causes a lot of trouble +++++++++++++++++++++++++++++++++++++
                If Math.Abs(xint - ((x + xo) / 2)) > Math.Abs(yint - ((y + yo) / 2)) Then
                    xc = xint
                    yc = xint * mperp + lperp
                Else
                    xc = (yint - lperp) / mperp
                    yc = yint
                End If

                rc1 = Math.Sqrt((xo - xc) ^ 2 + (yo - yc) ^ 2)
                ' xi1,yi1 is where the bisector meets the circle on the chord's side of the
                ' center. The sweep below must pass through it, so the drawn arc is the one cut
                ' off by the chord away from the center.
                If y = yo Then
                    xi1 = (x + xo) / 2
                    yc = yint
                    xc = (x + xo) / 2
                    rc1 = Math.Sqrt((xo - xc) ^ 2 + (yo - yc) ^ 2)

                    If yc >= y Then
                        yi1 = yc - rc1
                    Else
                        yi1 = yc + rc1
                    End If

                ElseIf x = xo Then
                    yi1 = (y + yo) / 2
                    xc = xint
                    yc = (y + yo) / 2
                    rc1 = Math.Sqrt((xo - xc) ^ 2 + (yo - yc) ^ 2)
                    If xint >= x Then
                        xi1 = xc - rc1
                    Else
                        xi1 = xc + rc1
                    End If
                ElseIf xc < ((x + xo) / 2) Then
                    ' The bisector meets the circle in two points. The + root is the larger x,
                    ' taken when the center is left of the chord midpoint so the point lands on
                    ' the chord's side.
                    rcanx = (2 * mperp * lperp - 2 * mperp * yc - 2 * xc) ^ 2 - 4 * (mperp ^ 2 + 1) * (lperp ^ 2 + -2 * lperp * yc + yc ^ 2 + xc ^ 2 - rc1 ^ 2)
                    xi1 = (-(2 * mperp * lperp - 2 * mperp * yc - 2 * xc) + Math.Sqrt(rcanx)) / (2 * (mperp ^ 2 + 1))
                    yi1 = mperp * xi1 + lperp
                ElseIf xc >= ((x + xo) / 2) Then
                    rcanx = (2 * mperp * lperp - 2 * mperp * yc - 2 * xc) ^ 2 - 4 * (mperp ^ 2 + 1) * (lperp ^ 2 + -2 * lperp * yc + yc ^ 2 + xc ^ 2 - rc1 ^ 2)
                    xi1 = (-(2 * mperp * lperp - 2 * mperp * yc - 2 * xc) - Math.Sqrt(rcanx)) / (2 * (mperp ^ 2 + 1))
                    yi1 = mperp * xi1 + lperp

                End If

                If Double.IsNaN(rc1) Or Double.IsInfinity(rc1) Then
                    'just add in a line, because this is an absurd arc anyway
                    xl.Add((xo + x) / 2)
                    yl.Add((yo + y) / 2)

                    Exit Sub
                End If

                Dim ang1 As Double = Math.Atan2(yo - yc, xo - xc)
                If ang1 < 0 Then ang1 += Math.PI * 2
                Dim ang2 As Double = Math.Atan2(y - yc, x - xc)
                If ang2 < 0 Then ang2 += Math.PI * 2
                Dim angInter As Double = Math.Atan2(yi1 - yc, xi1 - xc)
                If angInter < 0 Then angInter += Math.PI * 2
                Dim totangIters As Integer
                'now we have to figure out if the mid point is inbetween the start and end point.
                'personally I can demonstrate this with a system of inequalities but maybe ill do it graphically...we end up with the same discontinuity box as a cartesian to polar system though so lets just do that.
                If angInter > Math.Max(ang2, ang1) Or angInter < Math.Min(ang2, ang1) Then
                    'if were in this,then simply create from ang1 to ang2 through either decreasing or increasing direction.
                    '--------------first we calculate how many intervals should be between each.  4 samples per 15 degree intervals is ideal.  This can be revised in the future
                    totangIters = Math.Max(7, Math.Ceiling(((Math.PI * 2) - Math.Abs(ang2 - ang1)) / 2 / 3.14 * 360 / 15))

                    Dim a1 As Double
                    For k1 As Integer = 1 To totangIters - 1
                        'if no then did we climb in a positive or negative angle
                        Dim g As Double = 1
                        If ang2 > ang1 Then
                            g = -1
                        End If
                        a1 = ang1 + g * k1 / totangIters * ((Math.PI * 2) - Math.Abs(ang2 - ang1))
                        xl.Add(xc + Math.Cos(a1) * rc1)
                        yl.Add(yc + Math.Sin(a1) * rc1)
                    Next
                    xl.Add(x)
                    yl.Add(y)



                Else
                    '--------------first we calculate how many intervals should be between each.  4 samples per 15 degree intervals is ideal.  This can be revised in the future
                    totangIters = Math.Max(7, Math.Ceiling(Math.Abs(ang2 - ang1) / 2 / 3.14 * 360 / 15))

                    Dim thisang As Double
                    For k As Integer = 1 To totangIters - 1
                        thisang = ang1 + (k / totangIters) * (ang2 - ang1)
                        xl.Add(xc + Math.Cos(thisang) * rc1)
                        yl.Add(yc + Math.Sin(thisang) * rc1)


                    Next
                    xl.Add(x)
                    yl.Add(y)


                End If
            Else
                'when we have a concave arc...
                'we have to draw a line from the old point to the new point,
                xl.Add((xo + x) / 2)
                yl.Add((yo + y) / 2)

            End If

        End If
    End Sub
    Public Function inarc(ByVal x As Double, ByVal y As Double)
        ' Rarc = 0 means no stored circle. Any point within 1e-6 length units of the full circle
        ' passes, so the tolerance's meaning changes with updateUnits.
        If Rarc = 0 Then
            Return False
        End If
        If Math.Abs(Math.Sqrt((x - Xcarc) ^ 2 + (y - Ycarc) ^ 2) - Rarc) < 0.000001 AndAlso Math.Abs(Math.Sqrt((x - Xcarc) ^ 2 + (y - Ycarc) ^ 2) - Rarc) < 0.000001 Then
            Return True
        End If
        Return False
    End Function
    Public Function isInsideSegment(ByVal xo As Double, ByVal yo As Double, ByVal xp As Double, ByVal yp As Double, ByVal width As Double)

        'user segment is a segment of a poly line.  WE first check to see if xpyp is inside wideNodes
        If type = 0 Then
            Dim xl, yl, xr, yr, xfl, yfl, xfr, yfr, mperp, lperp, rcan As Double
            Dim xpl As New List(Of Double), ypl As New List(Of Double)
            'to calculate this we figure out the perpendicular slope...
            If yo = y Then
                xl = xo : xr = xo
                xfl = x : xfr = x
                yl = yo - width : yr = yo + width
                yfl = y + width : yfr = y - width
            ElseIf xo = x Then
                xl = x - width : xr = x + width
                xfl = xo + width : xfr = xo - width
                yl = y : yr = y
                yfl = yo : yfr = yo
            Else
                ' Corners lie on the perpendiculars through each end at distance width, and the
                ' quadratic reduces to x = xo ± width/√(mperp² + 1). Example: mperp = 1 and width
                ' = √2 give xo ± 1. The order xl, xr, xfl, xfr walks around the rectangle.
                mperp = -(x - xo) / (y - yo)
                'y=mperp*x+lperp
                lperp = yo - mperp * xo

                rcan = (2 * mperp * lperp - 2 * mperp * yo - 2 * xo) ^ 2 - 4 * (mperp ^ 2 + 1) * (lperp ^ 2 - 2 * lperp * yo + yo ^ 2 + xo ^ 2 - width ^ 2)
                xl = (-(2 * mperp * lperp - 2 * mperp * yo - 2 * xo) + Math.Sqrt(rcan)) / (2 * (mperp ^ 2 + 1))
                yl = mperp * xl + lperp
                xfr = (-(2 * mperp * lperp - 2 * mperp * yo - 2 * xo) - Math.Sqrt(rcan)) / (2 * (mperp ^ 2 + 1))
                yfr = mperp * xfr + lperp

                lperp = y - mperp * x

                rcan = (2 * mperp * lperp - 2 * mperp * y - 2 * x) ^ 2 - 4 * (mperp ^ 2 + 1) * (lperp ^ 2 - 2 * lperp * y + y ^ 2 + x ^ 2 - width ^ 2)
                xr = (-(2 * mperp * lperp - 2 * mperp * y - 2 * x) + Math.Sqrt(rcan)) / (2 * (mperp ^ 2 + 1))
                yr = mperp * xr + lperp
                xfl = (-(2 * mperp * lperp - 2 * mperp * y - 2 * x) - Math.Sqrt(rcan)) / (2 * (mperp ^ 2 + 1))
                yfl = mperp * xfl + lperp
            End If
            xpl.Add(xl)
            ypl.Add(yl)
            xpl.Add(xr)
            ypl.Add(yr)
            xpl.Add(xfl)
            ypl.Add(yfl)
            xpl.Add(xfr)
            ypl.Add(yfr)
            xpl.Add(xl)
            ypl.Add(yl)

            Return RayCasting(xp, yp, xpl, ypl)
        ElseIf type = 1 Then


        End If
    End Function
    Public Function RayCasting(ByVal xp As Double, ByVal yp As Double, ByVal xpol As List(Of Double), ByVal ypol As List(Of Double))
        'on a cartesian plane, pick a point outside of the circle of N amonst the presumedly convex poly.
        'Then check each segment of the poly to see if it intersects the ray drawn from N. to p
        'So if N is the maximum then we add 17 percent to N and 6.3 to N

        Dim xmax, ymax, xn, yn As Double
        xmax = -100000000 : ymax = -100000000
        For i As Integer = 0 To xpol.Count - 1
            xmax = Math.Max(xmax, xpol(i))
            ymax = Math.Max(ymax, ypol(i))
        Next
        Dim segmentsIntersect As Integer = 0
        ' The ray starts past the largest coordinates by 17% and 6.3% of their size. xmax = 10
        ' gives 11.7, xmax = -10 gives -8.3, and zero becomes 1.
        xn = xmax + Math.Abs(0.17 * xmax) : If xn = 0 Then xn = 1
        yn = ymax + Math.Abs(0.063 * ymax) : If yn = 0 Then yn = 1.0
        ' Only consecutive pairs are tested, so the last point must repeat the first.
        For i As Integer = 0 To xpol.Count - 2
            Dim res = SegmentsIntersecting(New MeshSegment(New MeshNode(0, xpol(i), ypol(i), 0), New MeshNode(0, xpol(i + 1), ypol(i + 1), 0)),
                                           New MeshSegment(New MeshNode(0, xn, yn, 0), New MeshNode(0, xp, yp, 0)))
            ' Touching an edge at an end, or lying on its line, counts as inside. Otherwise an odd
            ' number of crossings means inside.
            If res(0) = 1 Or res(0) = 2 Then
                Return True
            ElseIf res(0) = 3 Then
                segmentsIntersect += 1
            End If
        Next
        If segmentsIntersect Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If

    End Function
    Public Function SegmentsIntersecting(ByVal seg1 As MeshSegment, ByVal seg2 As MeshSegment)
        Const tol As Double = 0.0000001
        Dim p0 = seg1.n1, p1 = seg1.n2
        Dim q0 = seg2.n1, q1 = seg2.n2


        Dim u As New MeshNode(0, p1.x - p0.x, p1.y - p0.y, 0)
        Dim v As New MeshNode(0, q1.x - q0.x, q1.y - q0.y, 0)
        Dim w As New MeshNode(0, q0.x - p0.x, q0.y - p0.y, 0)


        ' From p0 + t*u = q0 + s*v, t = tI/D is the position along seg1 and s = sI/D is the
        ' position along seg2. D near 0 means parallel.
        Dim D As Double = cross2D(u, v)
        Dim sI As Double = cross2D(w, u)
        Dim tI As Double = cross2D(w, v)

        ' The same segment, in either direction, reports no intersection.
        If p0.x = q1.x And p0.y = q1.y And p1.x = q0.x And p1.y = q0.y Then Return {0}
        If p0.x = q0.x And p0.y = q0.y And p1.x = q1.x And p1.y = q1.y Then Return {0}
        ' Parallel and on one line within tol; overlap is not tested.
        If Math.Abs(D) <= tol And Math.Abs(sI) <= tol Then Return {1}
        If Math.Abs(D) <= tol And Not sI = 0 Then Return {0}

        ' Rounding to 8 places snaps hits at an end to exactly 0 or 1.
        Dim I0 As Double = Math.Round(tI / D, 8)
        Dim I1 As Double = Math.Round(sI / D, 8)

        ' Code 2 marks a hit at an end. The second value says whether seg1's parameter (2) or
        ' seg2's (1) is at its end, and the third whether it is 1 (2) or 0 (1). Code 3 is a
        ' crossing inside both, followed by its x and y.
        If (I0 = 1 Or I0 = 0) And (I1 = 1 Or I1 = 0) Then Return {2}
        If I0 = 1 And I1 > 0 And I1 < 1 Then Return {2, 2, 2}
        If I0 = 0 And I1 > 0 And I1 < 1 Then Return {2, 2, 1}
        If I1 = 1 And I0 > 0 And I0 < 1 Then Return {2, 1, 2}
        If I1 = 0 And I0 > 0 And I0 < 1 Then Return {2, 1, 1}
        If Not D = 0 And I0 >= 0 And I0 <= 1 And I1 >= 0 And I1 <= 1 Then Return {3, Math.Round(p0.x + I0 * u.x, 8), Math.Round(p0.y + I0 * u.y, 8)}
        Return {0}
    End Function
    Public Function cross2D(ByVal u, ByVal v)
        Return u.x * v.y - u.y * v.x
    End Function
End Class
