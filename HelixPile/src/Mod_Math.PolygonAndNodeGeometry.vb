' Plane geometry helpers for polygons, nodes and circles: shoelace areas and centroids,
' winding-angle point-in-polygon tests, plan and 3D distances, node matching in plan, tangent
' lines to circles, and angle conversions. Path_Area_WithinBoundaries copies a path into arrays,
' closes it, calls Path_Insert_Xintersect once per box edge, clamps every vertex into the box and
' hands the result to Region_Area. Every PointInPolygon overload relies on GetAngle, which pairs
' DotProduct with CrossProductLength and passes them to the local ATan2. No module state is
' shared, but ByRef arrays passed to the insertion helpers are resized in place and callers see
' the new arrays.
Option Strict Off
Option Explicit On
Imports System.IO
Imports HelixPile.bridgeCoordinates
Imports HelixPile.DeepExLink
Imports HelixPile.MOD_RC_Slab
Imports MathNet.Numerics.LinearAlgebra.Double
Imports MOD_TENDON_LOSSES
Partial Module Mod_Math
    ''' <summary>
    ''' The area is always taken as an absolute value, so path orientation does not matter. Any
    ''' exception returns 0, including an empty PT, where xl(0) fails on the zero-length array.
    ''' </summary>
    Function Path_Area_WithinBoundaries(ByRef PT As List(Of Node3D), Xmax As Double, Xmin As Double, Ymax As Double, Ymin As Double) As Double
        '-------------------------------------------------------------------------
        '   Returns the area of a closed polygonal shape which is restricted
        'to be within the four give global boundaries
        '-------------------------------------------------------------------------
        Try

            Dim TopLim%, jd%
            Dim xl() As Double
            Dim yl() As Double
            TopLim = PT.Count - 1
            ReDim xl(TopLim)
            ReDim yl(TopLim)
            For jd = 0 To TopLim
                xl(jd) = PT(jd).X
                yl(jd) = PT(jd).Y
            Next jd
            TopLim = xl.GetUpperBound(0)
            ' A closing point is appended only when the first and last points differ exactly. A
            ' path that already repeats its start is left as is, and either form gives the same
            ' area, because the repeated vertex adds a zero cross term in Region_Area.
            If Not (xl(0) = xl(TopLim) And yl(0) = yl(TopLim)) Then
                'add closing point for path
                ReDim Preserve xl(TopLim + 1)
                ReDim Preserve yl(TopLim + 1)
                TopLim += 1
                xl(TopLim) = PT(0).X
                yl(TopLim) = PT(0).Y
            End If
            'add intersection points with X axes
            Try : Path_Insert_Xintersect(xl, yl, Xmin) : Catch ex As Exception : End Try
            Try : Path_Insert_Xintersect(xl, yl, Xmax) : Catch ex As Exception : End Try
            '
            Try : Path_Insert_Xintersect(yl, xl, Ymin) : Catch ex As Exception : End Try
            Try : Path_Insert_Xintersect(yl, xl, Ymax) : Catch ex As Exception : End Try
            '
            ' Set points outside the bounds to the bounds.
            TopLim = xl.GetUpperBound(0)
            For jd = 0 To TopLim : xl(jd) = Math.Max(xl(jd), Xmin) : Next jd
            For jd = 0 To TopLim : xl(jd) = Math.Min(xl(jd), Xmax) : Next jd
            For jd = 0 To TopLim : yl(jd) = Math.Max(yl(jd), Ymin) : Next jd
            For jd = 0 To TopLim : yl(jd) = Math.Min(yl(jd), Ymax) : Next jd
            Return Region_Area(xl, yl, True)
        Catch ex As Exception
            Return 0.0
        End Try
    End Function





    ''' <summary>
    ''' Expects VAL sorted ascending and returns the index where VALinsert went. A value below the
    ''' first entry goes to index 0 and a value above the last is appended. Otherwise it goes at the
    ''' first index whose neighbours strictly bracket it. Example: VAL={1,3,5} and VALinsert=4 give
    ''' index 2. A value equal to an existing entry matches no branch, so the function returns -1
    ''' and VAL is unchanged. An empty array fails on VAL(0) and also returns -1.
    ''' </summary>
    Function Array_InsertSequenceValue(ByRef VAL() As Double, VALinsert As Double) As Integer
        'assume a sorted list
        Array_InsertSequenceValue = -1
        Dim jd%
        Try
            Dim TopLim As Integer = VAL.GetUpperBound(0)
            Dim MinEntry = VAL(0)
            Dim MaxEntry = VAL(TopLim)
            If VALinsert < MinEntry Then
                Array_InsertSequenceValue = 0
                Array_InsertPoint(VAL, VALinsert, 0)
                Exit Function
            ElseIf VALinsert > MaxEntry Then
                Array_InsertSequenceValue = TopLim + 1
                ' ReDim Preserve grows VAL by one slot. Because VAL is ByRef, the caller's
                ' variable now refers to the longer array.
                ReDim Preserve VAL(Array_InsertSequenceValue)
                VAL(Array_InsertSequenceValue) = VALinsert
                Exit Function
            Else
                For jd = 1 To TopLim
                    If VAL(jd) > VALinsert And VAL(jd - 1) < VALinsert Then
                        Array_InsertSequenceValue = jd
                        Array_InsertPoint(VAL, VALinsert, Array_InsertSequenceValue)
                        Exit Function
                    End If
                Next jd
            End If
        Catch ex As Exception
        End Try
    End Function
    '*--------------------------------------------------------------------------------
    '*        THE FUNCTION  [Pointinpolygon]   RETURNS A ['TRUE } VALUE FLAG                                   
    '*        IF AN X-Y POINT IS INSIDE A  CLOSED POLYGON. OR ['FALSE} IF IT IS NOT.                           
    '*--------------------------------------------------------------------
    Function PointInPolygon(ByVal points() As MODgraphs.Dpoint, ByVal X As Single, ByVal Y As Single) As Boolean
        ' Adds up the signed angle that each edge subtends at (X,Y), starting with the closing
        ' edge from the last vertex to the first. Around an inside point the sum is about ±2π, and
        ' for an outside point it cancels to about 0, hence the 1e-6 threshold. If the list
        ' already repeats its first vertex, the closing term is zero, so open and closed lists
        ' give the same answer. An empty list fails on index -1.
        Dim i, totVertices As Integer
        Dim theta As Single
        totVertices = points.Length - 1
        theta = GetAngle(points(totVertices).X, points(totVertices).Y, X, Y, points(0).X, points(0).Y)

        For i = 0 To totVertices - 1
            theta = theta + GetAngle(points(i).X, points(i).Y, X, Y, points(i + 1).X, points(i + 1).Y)
        Next
        ' The sum is held as Single, and the test ignores the sign, so clockwise and
        ' counterclockwise polygons both work.
        PointInPolygon = Math.Abs(theta) > 0.000001
    End Function

    ''' <summary>
    ''' Uses the same winding-angle test as the array overload. The Double coordinates are narrowed
    ''' to Single when they reach GetAngle.
    ''' </summary>
    Function PointInPolygon(ByRef points As List(Of MODgraphs.Dpoint), ByVal X As Double, ByVal Y As Double) As Boolean
        Dim i, totVertices As Integer
        Dim theta As Single
        totVertices = points.Count - 1
        theta = GetAngle(points(totVertices).X, points(totVertices).Y, X, Y, points(0).X, points(0).Y)

        For i = 0 To totVertices - 1
            theta = theta + GetAngle(points(i).X, points(i).Y, X, Y, points(i + 1).X, points(i + 1).Y)
        Next
        PointInPolygon = Math.Abs(theta) > 0.000001
    End Function

    ''' <summary>
    ''' Uses the same winding-angle test, reading the lowercase x/y members of sNodeCl.
    ''' </summary>
    Function PointInPolygon(ByRef points As List(Of sNodeCl), ByVal X As Double, ByVal Y As Double) As Boolean
        Dim i, totVertices As Integer
        Dim theta As Single
        totVertices = points.Count - 1
        theta = GetAngle(points(totVertices).x, points(totVertices).y, X, Y, points(0).x, points(0).y)

        For i = 0 To totVertices - 1
            theta = theta + GetAngle(points(i).x, points(i).y, X, Y, points(i + 1).x, points(i + 1).y)
        Next
        PointInPolygon = Math.Abs(theta) > 0.000001
    End Function
    ''' <summary>
    ''' Uses the same winding-angle test over NODE coordinates.
    ''' </summary>
    Function PointInPolygon(ByRef points As List(Of NODE), ByVal X As Double, ByVal Y As Double) As Boolean
        Dim i, totVertices As Integer
        Dim theta As Single
        totVertices = points.Count - 1
        theta = GetAngle(points(totVertices).X, points(totVertices).Y, X, Y, points(0).X, points(0).Y)

        For i = 0 To totVertices - 1
            theta = theta + GetAngle(points(i).X, points(i).Y, X, Y, points(i + 1).X, points(i + 1).Y)
        Next
        PointInPolygon = Math.Abs(theta) > 0.000001
    End Function
    '
    Function PointInPolygon(ByRef points As List(Of Node3D), ByVal X As Double, ByVal Y As Double) As Boolean
        ' Uses the same winding-angle test over Node3D coordinates; Z is ignored.
        Dim i, totVertices As Integer
        Dim theta As Single
        totVertices = points.Count - 1
        theta = GetAngle(points(totVertices).X, points(totVertices).Y, X, Y, points(0).X, points(0).Y)

        For i = 0 To totVertices - 1
            theta = theta + GetAngle(points(i).X, points(i).Y, X, Y, points(i + 1).X, points(i + 1).Y)
        Next
        PointInPolygon = Math.Abs(theta) > 0.000001
    End Function
    '
    Function PointInPolygon(ByRef xp() As Double, ByRef yp() As Double, ByVal X As Double, ByVal Y As Double) As Boolean
        ' Parallel-array form of the winding test. The vertex count comes from xp, so yp needs at
        ' least as many entries.
        Dim i, totVertices As Integer
        Dim theta As Single
        totVertices = xp.Count - 1
        theta = GetAngle(xp(totVertices), yp(totVertices), X, Y, xp(0), yp(0))

        For i = 0 To totVertices - 1
            theta = theta + GetAngle(xp(i), yp(i), X, Y, xp(i + 1), yp(i + 1))
        Next
        PointInPolygon = Math.Abs(theta) > 0.000001
    End Function

    Function PointInPolygon(ByRef PTX As List(Of Double), ByRef PTY As List(Of Double), ByVal X As Double, ByVal Y As Double) As Boolean
        ' Parallel-list form of the winding test. The count comes from PTX, and PTY must be at
        ' least as long.
        Dim i, totVertices As Integer
        Dim theta As Single
        totVertices = PTX.Count - 1
        theta = GetAngle(PTX(totVertices), PTY(totVertices), X, Y, PTX(0), PTY(0))

        For i = 0 To totVertices - 1
            theta = theta + GetAngle(PTX(i), PTY(i), X, Y, PTX(i + 1), PTY(i + 1))
        Next
        PointInPolygon = Math.Abs(theta) > 0.000001
    End Function
    '
    Public Sub PolygonCentroid(pts As List(Of MODgraphs.Dpoint), ByRef cx As Double, ByRef cy As Double)
        ' Results come back through cx and cy, which are reset to 0 first, so a Nothing or empty
        ' list yields (0,0). One point yields that point, and two points yield their midpoint.
        cx = 0.0
        cy = 0.0
        Dim n = If(pts Is Nothing, 0, pts.Count)
        If n = 0 Then Exit Sub
        If n = 1 Then
            cx = pts(0).X : cy = pts(0).Y
            Exit Sub
        End If
        If n = 2 Then
            cx = 0.5 * (pts(0).X + pts(1).X)
            cy = 0.5 * (pts(0).Y + pts(1).Y)
            Exit Sub
        End If
        Dim A As Double = 0, SumX As Double = 0, SumY As Double = 0
        ' The j=(i+1) Mod n index wraps to include the closing edge. A accumulates twice the
        ' signed area, so dividing by 3A gives the area-weighted centroid. Example: for the unit
        ' square (0,0),(1,0),(1,1),(0,1), A=2 and SumX=SumY=3, so the centroid is (0.5,0.5).
        ' Orientation cancels out because both SumX and A flip sign together.
        For i = 0 To n - 1
            Dim j = (i + 1) Mod n
            Dim x0 = pts(i).X, y0 = pts(i).Y
            Dim x1 = pts(j).X, y1 = pts(j).Y
            Dim cross = x0 * y1 - x1 * y0
            A += cross
            SumX += (x0 + x1) * cross
            SumY += (y0 + y1) * cross
        Next
        '
        If Math.Abs(A) < 1.0E-12 Then
            ' Degenerate (nearly collinear) – fall back to arithmetic mean
            Dim mx As Double = 0, my As Double = 0
            ' In the fallback mean, a list that repeats its first point as the last counts that
            ' point twice.
            For Each p In pts
                mx += p.X : my += p.Y
            Next
            cx = mx / n : cy = my / n
        Else
            cx = SumX / (3.0 * A)
            cy = SumY / (3.0 * A)
        End If
    End Sub

    ''' <summary>
    ''' Returns the signed trapezoid area between the segment and the X axis, which is negative when
    ''' x2&lt;x1. Example: (0,2) to (4,4) gives 0.5*6*4 = 12. Summing it around a closed path gives
    ''' a signed polygon area.
    ''' </summary>
    Function AreaUnderLineSegment(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double) As Double
        AreaUnderLineSegment = 0.5 * (y2 + y1) * (x2 - x1)
    End Function
    ''' <summary>
    ''' When turnPositive is True, the trapezoid area is made non-negative whatever the direction of
    ''' travel.
    ''' </summary>
    Function AreaUnderLineSegment(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, turnPositive As Boolean) As Double
        If turnPositive = True Then
            AreaUnderLineSegment = Math.Abs(0.5 * (y2 + y1) * (x2 - x1))
        Else
            AreaUnderLineSegment = AreaUnderLineSegment(x1, y1, x2, y2)
        End If

    End Function
    '
    ' Returns the angle of the vector (adj, opp) in the range -PI to PI.
    Function ATan2(opp As Single, adj As Single) As Single
        Dim theta As Single
        ' Argument order is (opp, adj), like y then x. When adj is close to zero the base angle is
        ' π/2 regardless of opp, so (0,0) returns π/2. Otherwise the base angle is
        ' |atan(opp/adj)|, then mirrored for negative adj and negated for negative opp. Example:
        ' opp=-1, adj=-1 gives π/4, then 3π/4, then -3π/4.
        If (Math.Abs(adj) < 0.0001) Then
            ' return nearly PI/2
            theta = 1.5707964F
        Else
            theta = Math.Abs(Math.Atan(opp / adj))
        End If
        ' second and third quadrant
        If (adj < 0) Then theta = Math.PI - theta
        ' below the X axis
        If (opp < 0) Then theta = -theta
        ATan2 = theta
    End Function
    '
    Function GetAngle(ByVal Ax As Single, ByVal Ay As Single, ByVal Bx As Single, ByVal By As Single, ByVal Cx As Single, ByVal Cy As Single) As Single
        'Calculate the angle between the two vectors, plus the direction of
        'the angle.
        Dim dot As Single
        ' Gives the signed angle at B from vector BA to vector BC, in -π..π, positive when turning
        ' counterclockwise. Example: A=(1,0), B=(0,0), C=(0,1) give dot 0 and cross 1, so the
        ' result is π/2.
        dot = DotProduct(Ax, Ay, Bx, By, Cx, Cy)
        GetAngle = ATan2(CrossProductLength(Ax, Ay, Bx, By, Cx, Cy), dot)
    End Function
    '
    Private Function DotProduct(ByVal Ax As Single, ByVal Ay As Single, ByVal Bx As Single, ByVal By As Single, ByVal Cx As Single, ByVal Cy As Single) As Single
        'Get the vectors' coordinates.
        Dim BAx As Single
        ' BA and BC are both measured from B, the vertex of the angle.
        BAx = Ax - Bx
        Dim BAy As Single
        BAy = Ay - By
        Dim BCx As Single
        BCx = Cx - Bx
        Dim BCy As Single
        BCy = Cy - By
        '
        ' Calculate the dot product.
        DotProduct = BAx * BCx + BAy * BCy
    End Function
    '
    Function CrossProductLength(ByVal Ax As Single, ByVal Ay As Single, ByVal Bx As Single, ByVal By As Single, ByVal Cx As Single, ByVal Cy As Single) As Single
        ' This method is not needed for 2D angle calculations, but is required
        ' to perform the direction decisions
        '
        ' Get the vectors' coordinates.
        Dim BAx As Single
        ' This is the Z component of BA×BC. Its sign sets the turn direction that ATan2 uses to
        ' sign the angle.
        BAx = Ax - Bx
        Dim BAy As Single
        BAy = Ay - By
        Dim BCx As Single
        BCx = Cx - Bx
        Dim BCy As Single
        BCy = Cy - By
        '
        ' Calculate the Cross product.
        CrossProductLength = BAx * BCy - BAy * BCx
    End Function

    ''' <summary>
    ''' Builds unit vectors at the origin for the two directions (in radians) and returns the signed
    ''' turn from Angle1 to Angle2, wrapped to -π..π. Example: Angle1=0 and Angle2=3π/2 give dot 0
    ''' and cross -1, so the result is -π/2.
    ''' </summary>
    Function GetAngleFromVectors(ByRef Angle1 As Double, ByRef Angle2 As Double) As Single
        'Calculate the angle between the two vectors, plus the direction of
        'the angle.
        Dim dot As Single = DotProduct(Math.Cos(Angle1), Math.Sin(Angle1), 0, 0, Math.Cos(Angle2), Math.Sin(Angle2))
        GetAngleFromVectors = ATan2(CrossProductLength(Math.Cos(Angle1), Math.Sin(Angle1), 0, 0, Math.Cos(Angle2), Math.Sin(Angle2)), dot)
    End Function
    '
    Function RAD(ByRef val As Double) As Double
        ' convert degrees to radians
        RAD = val * Math.PI / 180
    End Function
    '
    Function ArcCos(ByRef x As Double) As Double
        ' Uses the identity arccos(x) = atan(-x/√(1-x²)) + π/2, where 2·atan(1) is π/2. At x=±1
        ' the division gives an infinity whose atan still yields 0 or π, and for |x|>1 the square
        ' root makes the result NaN.
        ArcCos = Math.Atan(-x / Math.Sqrt(-x * x + 1)) + 2 * Math.Atan(1)
    End Function
    '
    Function DEG(ByRef VAL As Double) As Double
        ' convert radians to degrees
        DEG = VAL * 180 / Math.PI
    End Function
    '
    Function TangentOfTwoCircles(ByRef Xc1 As Double, ByRef R1 As Double, ByRef Xc2 As Double, ByRef R2 As Double,
                                 ByRef m As Double, ByRef c As Double) As Boolean
        '-----------------------------------------------------------
        ' returns the slope and intercept of the tangent of two circles.
        '-----------------------------------------------------------
        If ((Xc1 - R1 <= Xc2 - R2) And (Xc1 + R1 >= Xc2 + R2)) Then Return False
        ' Both circles have centres on the X axis. When one circle's X span contains the other's,
        ' including equal centres, False is returned before any division by Xc2-Xc1.
        If ((Xc2 - R2 <= Xc1 - R1) And (Xc2 + R2 >= Xc1 + R1)) Then Return False
        Try
            Dim alpha As Double
            Dim PI As Double = Math.PI
            ' The touch point on the first circle lies at angle alpha from its centre, at
            ' (Xc1+R1·cos alpha, R1·sin alpha). The slope -cot(alpha) is perpendicular to that
            ' radius, and C1 is the intercept through the touch point. Example: equal radii give
            ' X=0 and alpha=π/2, so the line is y=R1 with slope near 0.
            Dim X As Double = (R2 - R1) / (Xc2 - Xc1)
            alpha = PI - ArcCos(X)
            Dim M1 As Double = -Math.Cos(alpha) / Math.Sin(alpha)
            Dim C1 As Double = R1 * Math.Sin(alpha) + Math.Cos(alpha) * (Xc1 + R1 * Math.Cos(alpha)) / Math.Sin(alpha)
            m = M1
            c = C1
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    '
    Function TangentOfPointToCircle(ByRef X1 As Double, ByRef Y1 As Double, ByRef XC As Double, ByRef YC As Double,
                                    ByRef R As Double, ByRef m As Double) As Boolean
        '-----------------------------------------------------------
        ' returns the slope of the tangent from a point to a circle.
        '-----------------------------------------------------------
        TangentOfPointToCircle = False
        Dim alpha As Double
        Dim C1 As Object
        Dim C2 As Object
        ' Inside the circle's X span, C1 and C2 are the upper and lower circle heights at X1. A
        ' point strictly between them lies inside the circle, which has no tangent, so the
        ' function exits returning False.
        If X1 > XC - R And X1 < XC + R Then
            C1 = System.Math.Sqrt(R ^ 2 - (X1 - XC) ^ 2) + YC
            C2 = -System.Math.Sqrt(R ^ 2 - (X1 - XC) ^ 2) + YC
            If Y1 = C1 Then
                alpha = FindAnglefromX(X1, Y1, XC, 0) : alpha -= (Math.PI / 2) : m = Math.Tan(alpha) : TangentOfPointToCircle = True
            End If
            If Y1 = C2 Then
                alpha = FindAnglefromX(X1, Y1, XC, 0) : alpha -= (Math.PI / 2) : m = Math.Tan(alpha) : TangentOfPointToCircle = True
            End If
            If Y1 < C1 And Y1 > C2 Then Exit Function
        End If
        Dim delta As Double
        Dim x As Double = XC - X1
        ' c is the distance from the point to the centre, gamma is the half-angle of the tangent
        ' cone, and delta comes from the horizontal offset. Only one of the two tangents is
        ' produced. Example: point (0,0) and centre (10,0) with R=5 give gamma=π/6, delta=π/2 and
        ' alpha=π/6, so m≈0.577.
        Dim c As Double = System.Math.Sqrt(x ^ 2 + (Y1 - YC) ^ 2)
        Dim gamma As Double = System.Math.Asin(R / c)
        delta = Math.Asin(x / c)

        alpha = gamma + delta - (Math.PI / 2)
        m = Math.Tan(alpha)
        TangentOfPointToCircle = True
    End Function
    ' *------------------------------------------------------------------------
    ' *     RETURNS A NODE THAT IS AT AN ANGULAR DISTANCE AND LENGTH
    ' *     FROM THE START NODE.
    ' *------------------------------------------------------------------------
    ' *
    Function Return_NodeFromPolarRotation(ByRef N1 As NODE, ByRef L As Double, ByRef AlphaXY As Double, ByRef AlphaZ As Double, IsRad As Boolean) As MOD_NodeClass.NODE
        ' *
        '   *
        '   *  CALCULATE GLOBAL X AND Y DIRECTIONAL VALUES OF LENGTH.
        '   *
        Return_NodeFromPolarRotation = N1
        ' AlphaXY is the plan bearing from the X axis and AlphaZ the elevation. Both are converted
        ' from degrees unless IsRad is set.
        Dim XYaL As Double = AlphaXY
        Dim ZaL As Double = AlphaZ
        If Not IsRad Then
            XYaL *= Math.PI / 180
            ZaL *= Math.PI / 180
        End If
        ' Abs keeps the plan length non-negative, so the plan direction always follows AlphaXY,
        ' even for elevations beyond 90°. Example: L=10, AlphaXY=90° and AlphaZ=0 move Y by 10 and
        ' X by about 0.
        Dim LXZ As Double = Math.Abs(L * Math.Cos(ZaL))
        Return_NodeFromPolarRotation.X = N1.X + LXZ * Math.Cos(XYaL)
        Return_NodeFromPolarRotation.Y = N1.Y + LXZ * Math.Sin(XYaL)
        Return_NodeFromPolarRotation.Z = N1.Z + L * Math.Sin(ZaL)

    End Function
    '
    '
    Public Function NodesMatchPlan(ByRef N1 As NODE, ByRef N2 As NODE, Optional DoRound As Boolean = False) As Boolean
        ' Compares only X and Y, so nodes at different Z still match. With DoRound, each value is
        ' rounded to 3 decimals before the exact comparison. As a result 1.0004 and 1.0006 do not
        ' match, since they round to 1.000 and 1.001, though they are only 0.0002 apart.
        If DoRound = False Then
            If N1.X = N2.X And N1.Y = N2.Y Then NodesMatchPlan = True Else NodesMatchPlan = False
        Else
            If Math.Round(N1.X, 3) = Math.Round(N2.X, 3) And
               Math.Round(N1.Y, 3) = Math.Round(N2.Y, 3) Then
                NodesMatchPlan = True
            Else
                NodesMatchPlan = False
            End If

        End If
    End Function
    ''' <summary>
    ''' Uses the same plan comparison for Node3D.
    ''' </summary>
    Public Function NodesMatchPlan(ByRef N1 As Node3D, ByRef N2 As Node3D, Optional DoRound As Boolean = False) As Boolean
        If DoRound = False Then
            If N1.X = N2.X And N1.Y = N2.Y Then NodesMatchPlan = True Else NodesMatchPlan = False
        Else
            If Math.Round(N1.X, 3) = Math.Round(N2.X, 3) And
               Math.Round(N1.Y, 3) = Math.Round(N2.Y, 3) Then
                NodesMatchPlan = True
            Else
                NodesMatchPlan = False
            End If

        End If
    End Function
    ''' <summary>
    ''' Uses the same plan comparison between a MitaRen.Vertex (lowercase members) and a NODE.
    ''' </summary>
    Public Function NodesMatchPlan(ByRef N1 As MitaRen.Vertex, ByRef N2 As NODE, Optional DoRound As Boolean = False) As Boolean
        If DoRound = False Then
            If N1.x = N2.X And N1.y = N2.Y Then NodesMatchPlan = True Else NodesMatchPlan = False
        Else
            If Math.Round(N1.x, 3) = Math.Round(N2.X, 3) And
               Math.Round(N1.y, 3) = Math.Round(N2.Y, 3) Then
                NodesMatchPlan = True
            Else
                NodesMatchPlan = False
            End If

        End If
    End Function
    Public Function NodesMatchPlan(ByRef N1 As MitaRen.Vertex, ByRef N2 As MitaRen.Vertex, Optional DoRound As Boolean = False) As Boolean
        If DoRound = False Then
            If N1.x = N2.x And N1.y = N2.y Then NodesMatchPlan = True Else NodesMatchPlan = False
        Else
            If Math.Round(N1.x, 3) = Math.Round(N2.x, 3) And
               Math.Round(N1.y, 3) = Math.Round(N2.y, 3) Then
                NodesMatchPlan = True
            Else
                NodesMatchPlan = False
            End If

        End If
    End Function
    Public Function NodesMatchPlan(ByRef N1 As MODgraphs.Dpoint, ByRef N2 As MODgraphs.Dpoint, Optional DoRound As Boolean = False) As Boolean
        If DoRound = False Then
            If N1.X = N2.X And N1.Y = N2.Y Then NodesMatchPlan = True Else NodesMatchPlan = False
        Else
            If Math.Round(N1.X, 3) = Math.Round(N2.X, 3) And
               Math.Round(N1.Y, 3) = Math.Round(N2.Y, 3) Then
                NodesMatchPlan = True
            Else
                NodesMatchPlan = False
            End If

        End If
    End Function
    ''' <summary>
    ''' Uses the same plan comparison for sNodeCl, returning directly instead of assigning the
    ''' function name.
    ''' </summary>
    Public Function NodesMatchPlan(ByRef N1 As sNodeCl, ByRef N2 As sNodeCl, Optional DoRound As Boolean = False) As Boolean
        If DoRound = False Then
            If N1.x = N2.x And N1.y = N2.y Then
                Return True
            Else
                Return False
            End If
        Else
            If Math.Round(N1.x, 3) = Math.Round(N2.x, 3) And Math.Round(N1.y, 3) = Math.Round(N2.y, 3) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    '
    Public Function Node_Distance(ByRef N1 As NODE, ByRef N2 As NODE) As Double
        ' Gives the straight 3D Euclidean distance.
        Return Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2 + (N2.Z - N1.Z) ^ 2)
    End Function
    '
    Public Function Node_Distance(ByRef N1 As MitaRen.Vertex, ByRef N2 As MitaRen.Vertex) As Double
        Return Math.Sqrt((N2.x - N1.x) ^ 2 + (N2.y - N1.y) ^ 2 + (N2.z - N1.z) ^ 2)
    End Function
    Public Function Node_Distance(ByRef N1 As Node3D, ByRef N2 As Node3D) As Double
        Return Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2 + (N2.Z - N1.Z) ^ 2)
    End Function
    '
    Public Function Node_Distance(ByRef N1 As NODE_VAR, ByRef N2 As NODE, ByRef MyN As Integer) As Double
        Try
            Dim TopLim%
            ' Z is an array here, and MyN picks the entry, clamped to 0..upper bound. Example:
            ' with upper bound 3, MyN=7 uses Z(3) and MyN=-2 uses Z(0). On an exception the empty
            ' Catch falls through and the function returns 0.
            TopLim = Math.Min(N1.Z.GetUpperBound(0), MyN) : TopLim = Math.Max(TopLim, 0)
            Return Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2 + (N2.Z - N1.Z(TopLim)) ^ 2)
        Catch ex As Exception
        End Try
    End Function
    Public Function Node_Distance(ByRef N1 As NODE_VAR, ByRef N2 As NODE_VAR, ByRef MyN As Integer) As Double
        Try
            Dim TopLim%, TopLim2%
            ' Each node's Z index is clamped separately against its own array bound.
            TopLim = Math.Min(N2.Z.GetUpperBound(0), MyN) : TopLim = Math.Max(TopLim, 0)
            TopLim2 = Math.Min(N1.Z.GetUpperBound(0), MyN) : TopLim2 = Math.Max(TopLim2, 0)
            Return Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2 + (N2.Z(TopLim) - N1.Z(TopLim2)) ^ 2)
        Catch ex As Exception
        End Try
    End Function
    '
    Public Function Node_Distance(ByRef N1 As NODE, ByRef N2 As NODE_VAR, ByRef MyN As Integer) As Double
        Try
            Dim TopLim%
            TopLim = Math.Min(N2.Z.GetUpperBound(0), MyN) : TopLim = Math.Max(TopLim, 0)
            Return Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2 + (N2.Z(TopLim) - N1.Z) ^ 2)
        Catch ex As Exception
        End Try
    End Function
    Public Function Node_Distance(ByRef N1 As sNodeCl, ByRef N2 As sNodeCl) As Double
        Return Math.Sqrt((N2.x - N1.x) ^ 2 + (N2.y - N1.y) ^ 2 + (N2.z - N1.z) ^ 2)
    End Function
    '
    Public Function Node_DistancePlan(ByRef N1 As Node3D, ByRef N2 As Node3D) As Double
        ' Gives the plan distance, ignoring Z.
        Return Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2)
    End Function
    Public Function Node_DistancePlan(ByRef N1 As NODE, ByRef N2 As NODE) As Double
        Return Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2)
    End Function
    Public Function Node_DistancePlan(ByRef N1 As sNodeCl, ByRef N2 As sNodeCl) As Double
        Return Math.Sqrt((N2.x - N1.x) ^ 2 + (N2.y - N1.y) ^ 2)
    End Function
    Public Function Node_DistancePlan(ByRef N1 As MODgraphs.Dpoint, ByRef N2 As MODgraphs.Dpoint) As Double
        Return Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2)
    End Function
    ''' <summary>
    ''' Interpolates linearly along the 3D line using k, the fraction of the Z rise. Example: Z from
    ''' 0 to 10 with targetZ=2.5 gives k=0.25. A targetZ outside the two elevations gives k outside
    ''' 0..1, which places the point on the extended line. An equal Z is rejected first because k
    ''' would divide by zero.
    ''' </summary>
    Public Function FindNodeAtElevationForLine(node1 As MOD_NodeClass.NODE, node2 As MOD_NodeClass.NODE, targetZ As Double) As MOD_NodeClass.NODE
        ' Check that the line is not horizontal
        If node1.Z = node2.Z Then
            Throw New ArgumentException("The line is horizontal, elevation must be different.")
        End If

        ' Calculate the interpolation factor k
        Dim k As Double = (targetZ - node1.Z) / (node2.Z - node1.Z)

        ' Calculate the X and Y coordinates of the node
        Dim nodeX As Double = node1.X + k * (node2.X - node1.X)
        Dim nodeY As Double = node1.Y + k * (node2.Y - node1.Y)

        ' Create a new NODE object with the calculated coordinates
        Dim intersectionNode As New MOD_NodeClass.NODE(False)
        intersectionNode.X = nodeX
        intersectionNode.Y = nodeY
        intersectionNode.Z = targetZ

        Return intersectionNode
    End Function

    Public Function FindMidPoint(ByRef N1 As NODE, ByRef N2 As NODE) As NODE
        Return New NODE(False) With {.X = 0.5 * (N1.X + N2.X), .Y = 0.5 * (N1.Y + N2.Y), .Z = 0.5 * (N1.Z + N2.Z)}
    End Function
    Public Function FindMidPoint(ByRef N1 As Node3D, ByRef N2 As Node3D) As Node3D
        Return New Node3D With {.X = 0.5 * (N1.X + N2.X), .Y = 0.5 * (N1.Y + N2.Y), .Z = 0.5 * (N1.Z + N2.Z)}
    End Function
    '
    ' Calculate the unit vector from N1 to N2
    Function FindUnitVector(ByRef N1 As Node3D, ByRef N2 As Node3D) As Node3D
        Dim unitVector As New Node3D
        ' The components are divided by the 3D length, so coincident nodes give d=0 and NaN
        ' components.
        Dim d As Double = Node_Distance(N1, N2)
        unitVector.X = (N2.X - N1.X) / d
        unitVector.Y = (N2.Y - N1.Y) / d
        unitVector.Z = (N2.Z - N1.Z) / d
        Return unitVector
    End Function
    '
    '*------------------------------------------------------------------------
    '*     RETURNS THE CENTROID COORDINATES x AND y IF A
    '*     TRAPEZOID.
    '*     NOTE: my VERSION DOES NOT REQUIRE THAT THE QUANTITIES BE
    '*           STORE IN ARRAYS.  THIS REDUCES MEMORY
    '*------------------------------------------------------------------------
    '*
    Function Find_Centroid_TrapezoidVals(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double,
                                         ByRef VAL1 As Double, ByRef y2 As Double, ByRef VAL2 As Double,
                                         ByRef xc As Double, ByRef yc As Double) As Boolean
        '*
        Try
            ' Treats the load as varying linearly from VAL1 at the first point to VAL2 at the
            ' second, and splits it into a rectangle a centred at mid-span and a triangle b whose
            ' centroid sits 2/3 of the way along. Each axis is handled independently. Note the
            ' parameter order: x1, y1, x2, VAL1, y2, VAL2.
            Dim a As Double, b As Double, c As Double, d As Double, e As Double
            '*    CALCULATE CENTROID COORDINATES x AND y
            If x1 <> x2 Then
                ' Example: x1=0, x2=3, VAL1=0 and VAL2=6 give a=0, b=9 and c=9, so xc=2. A zero
                ' net load (c=0) falls back to the midpoint.
                d = x2 - x1 : a = VAL1 * d : b = (VAL2 - VAL1) * d / 2 : c = (a + b) : If c <> 0 Then xc = (a * (x1 + d / 2) + b * (x1 + (d * 2 / 3))) / c Else xc = (x1 + x2) / 2
            Else
                xc = x1
            End If
            If y1 <> y2 Then
                ' Uses the same rectangle-plus-triangle weighting along the Y span from y1 to y2
                ' with the same VAL1 and VAL2.
                e = y2 - y1 : a = VAL1 * e : b = (VAL2 - VAL1) * e / 2 : c = (a + b) : If c <> 0 Then yc = (a * (y1 + e / 2) + b * (y1 + (e * 2 / 3))) / c Else yc = (y1 + y2) / 2
            Else
                yc = y1
            End If
            ' False is returned only if an exception is raised. Coincident coordinates simply
            ' return that coordinate.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ' ****************************************************************************
    ' *****************************************
    '   THE FOLLOWING FUNCTIONS CALCULATE THE AREA OF A PLANAR POLYGON FROM ITS 2D COORDINATES
    ' *****************************************
    Function Region_Area(ByRef X() As Double, ByRef Y() As Double, ByRef UseABS As Boolean) As Double
        ' Shoelace sum over the vertices, with the wrap from last to first added after the loop.
        ' The signed result is positive for counterclockwise order. Example: (0,0),(4,0),(0,3)
        ' give tot1=12 and tot2=0, so the area is 6. Y needs at least as many entries as X. An
        ' empty array fails on X(-1), and a single point gives 0.
        Dim TopLim As Integer = X.GetUpperBound(0)
        Dim tot1 As Double, tot2 As Double
        For j = 0 To TopLim - 1
            tot1 += X(j) * Y(j + 1) : tot2 += X(j + 1) * Y(j)
        Next j
        tot1 += X(TopLim) * Y(0) : tot2 += X(0) * Y(TopLim)
        If UseABS = True Then Return Math.Abs(tot1 - tot2) / 2 Else Return (tot1 - tot2) / 2
    End Function
    ''' <summary>
    ''' Uses the same shoelace sum over a list of Dpoint.
    ''' </summary>
    Function Region_Area(ByRef pt As List(Of MODgraphs.Dpoint), ByRef UseABS As Boolean) As Double
        Dim TopLim As Integer = pt.Count - 1
        Dim tot1 As Double, tot2 As Double
        For j = 0 To TopLim - 1
            tot1 += pt(j).X * pt(j + 1).Y : tot2 += pt(j + 1).X * pt(j).Y
        Next j
        tot1 += pt(TopLim).X * pt(0).Y : tot2 += pt(0).X * pt(TopLim).Y
        If UseABS = True Then Return Math.Abs(tot1 - tot2) / 2 Else Return (tot1 - tot2) / 2
    End Function
    ''' <summary>
    ''' Uses the same shoelace sum over a Dpoint array.
    ''' </summary>
    Function Region_Area(ByRef pt() As MODgraphs.Dpoint, ByRef UseABS As Boolean) As Double
        Dim TopLim As Integer = pt.GetUpperBound(0)
        Dim tot1 As Double, tot2 As Double
        For j = 0 To TopLim - 1
            tot1 += pt(j).X * pt(j + 1).Y : tot2 += pt(j + 1).X * pt(j).Y
        Next j
        tot1 += pt(TopLim).X * pt(0).Y : tot2 += pt(0).X * pt(TopLim).Y
        If UseABS = True Then Return Math.Abs(tot1 - tot2) / 2 Else Return (tot1 - tot2) / 2
    End Function
    ''' <summary>
    ''' Uses the same shoelace sum over NODE X and Y, ignoring Z.
    ''' </summary>
    Function Region_Area(ByRef pt As List(Of NODE), ByRef UseABS As Boolean) As Double
        Dim TopLim As Integer = pt.Count - 1
        Dim tot1 As Double, tot2 As Double
        For j = 0 To TopLim - 1
            tot1 += pt(j).X * pt(j + 1).Y : tot2 += pt(j + 1).X * pt(j).Y
        Next j
        tot1 += pt(TopLim).X * pt(0).Y : tot2 += pt(0).X * pt(TopLim).Y
        If UseABS = True Then Return Math.Abs(tot1 - tot2) / 2 Else Return (tot1 - tot2) / 2
    End Function
    '
End Module
