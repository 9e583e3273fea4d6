Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports OpenTK.Graphics.OpenGL4
Imports System.Data.ConstraintException
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Font
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Math
Imports System.Reflection.Emit
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Forms

Partial Module Mod_Math

#Region "MATH - RELATED  - CURVATURE,CIRCLE 3D Vertices"

    ''' <summary>
    ''' Finds where the segment (x1,y1)-(x2,y2) crosses the circle centred at (xc,yc) with
    ''' radius rc. A point counts only within the segment's extent, and for each one ang
    ''' receives its angle about the centre from FindAnglefromX. Returns True when at least one
    ''' point was found.
    ''' </summary>
    Public Function Circle_InterLine(ByRef x1 As Double,
                       ByVal y1 As Double,
                       ByRef x2 As Double,
                       ByRef y2 As Double,
                       ByRef xc As Double,
                       ByRef yc As Double,
                       ByRef rc As Double,
                       ByRef xint() As Double,
                       ByRef yint() As Double,
                       ByRef ang() As Double,
                       ByRef IncludeTopPointB As Boolean) As Boolean
        Dim m As Double
        Dim tansol() As Double
        Dim xsol() As Double
        Dim ysol() As Double
        Dim x_Val As Double
        Dim Y_Val As Double
        Dim IntersectionB As Boolean = False

        Dim a, b, c, d, nm As Double
        Dim i As Integer = -1
        Dim p As Double
        Dim q As Double
        '
        ' One or More Vertical Lines Convert to general line equations Ax + By = C, if A is 0 then divide by x

        ' Calculate the slope 
        If (x2 = x1) Then

            ' Vertical line. The strict test leaves out the two tangent positions x1 = xc - rc
            ' and x1 = xc + rc, which are handled below with the single point (x1, yc). Y_Val
            ' is the lower crossing and is always reported when it lies within the segment's Y
            ' span; the upper crossing needs IncludeTopPointB.
            a = xc - rc
            If x1 > a And x1 < xc + rc Then
                Y_Val = yc - Sqrt((rc ^ 2) - (x1 - xc) ^ 2)
                If Max(y1, y2) >= Y_Val And Min(y1, y2) <= Y_Val Then
                    i += 1
                    ReDim Preserve xsol(i)
                    ReDim Preserve ysol(i)
                    ReDim Preserve tansol(i)
                    xsol(i) = x1
                    ysol(i) = Y_Val
                    tansol(i) = FindAnglefromX(x1, Y_Val, xc, yc)
                    IntersectionB = True
                End If
                ' TOP
                If IncludeTopPointB = True Then
                    d = yc + Sqrt((rc ^ 2) - (x1 - xc) ^ 2)
                    If Max(y1, y2) >= d And Min(y1, y2) <= d Then
                        i += 1
                        ReDim Preserve xsol(i)
                        ReDim Preserve ysol(i)
                        ReDim Preserve tansol(i)
                        xsol(i) = x1
                        ysol(i) = d
                        tansol(i) = FindAnglefromX(x1, d, xc, yc)
                        IntersectionB = True
                    End If
                End If
            ElseIf a = x1 Then
                If y1 < y2 Then
                    If y1 <= yc And yc <= y2 Then
                        i += 1
                        ReDim Preserve xsol(i)
                        ReDim Preserve ysol(i)
                        ReDim Preserve tansol(i)
                        ysol(i) = yc
                        xsol(i) = x1
                        ' At the left tangent point the angle about the centre is pi, and at
                        ' the right one it is 0, so both are set directly.
                        tansol(i) = Math.PI
                        IntersectionB = True
                    End If
                ElseIf y2 <= yc And yc <= y1 Then
                    i += 1
                    ReDim Preserve xsol(i)
                    ReDim Preserve ysol(i)
                    ReDim Preserve tansol(i)
                    ysol(i) = yc
                    xsol(i) = x1
                    tansol(i) = Math.PI
                    IntersectionB = True
                End If
            End If
            a = xc + rc
            If a = x1 Then
                If y1 < y2 Then
                    If y1 <= yc And yc <= y2 Then
                        i += 1
                        ReDim Preserve xsol(i)
                        ReDim Preserve ysol(i)
                        ReDim Preserve tansol(i)
                        ysol(i) = yc
                        xsol(i) = a
                        tansol(i) = 0
                        IntersectionB = True
                    End If
                ElseIf y2 <= yc And yc <= y1 Then
                    i += 1
                    ReDim Preserve xsol(i)
                    ReDim Preserve ysol(i)
                    ReDim Preserve tansol(i)
                    ysol(i) = yc
                    xsol(i) = a
                    tansol(i) = 0
                    IntersectionB = True
                End If
            End If

        Else
            Try
                ' Both differences are rounded to 8 decimals before dividing, so float noise
                ' between nearly equal Y values gives an exact zero slope and takes the
                ' horizontal branch.
                m = Round(y2 - y1, 8)
                nm = Round(x2 - x1, 8)
                m /= nm
            Catch ex As Exception
            End Try

            ' Slope is Zero (Horizontal Lines)
            If (m = 0) Then
                If y1 <= yc + rc And y1 >= yc - rc Then

                    ' ***Add value (Top Point ) if Draw included the top Vertical
                    If IncludeTopPointB = False AndAlso y1 > yc Then GoTo 100

                    ' LEFT Side
                    x_Val = xc - Sqrt((rc ^ 2) - (y1 - yc) ^ 2)

                    If x_Val >= Min(x1, x2) And x_Val <= Max(x1, x2) Then
                        i += 1
                        ReDim Preserve xsol(i)
                        ReDim Preserve ysol(i)
                        ReDim Preserve tansol(i)
                        xsol(i) = x_Val
                        ysol(i) = y1
                        tansol(i) = FindAnglefromX(xsol(i), ysol(i), xc, yc)
                        IntersectionB = True
                    End If
                    ' RIGHT
                    x_Val = xc + Sqrt((rc ^ 2) - (y1 - yc) ^ 2)
                    If x_Val >= Min(x1, x2) And x_Val <= Max(x1, x2) Then
                        i += 1
                        ReDim Preserve xsol(i)
                        ReDim Preserve ysol(i)
                        ReDim Preserve tansol(i)
                        xsol(i) = x_Val
                        ysol(i) = y1
                        tansol(i) = FindAnglefromX(xsol(i), ysol(i), xc, yc)
                        IntersectionB = True
                    End If
                End If
            End If


            ' The general solve runs only when the horizontal case found nothing, so a
            ' horizontal line that already hit the circle is not counted again here.
            If IntersectionB = False Then
                ' -------------------------------------
                ' Solve Linear and Circle Equations

                a = 1 + m ^ 2
                d = y1 - m * x1 - yc
                c = d ^ 2 + xc ^ 2 - rc ^ 2
                b = 2 * m * d - 2 * xc
                Dim SolQuadB As Boolean = Solve_Quadratic(p, q, a, b, c)
                ' Round the roots so that large numbers are compared properly
                q = Round(q, 8)
                p = Round(p, 8)

                ' Keeps the two roots ordered by X so the left crossing is stored first.
                If q < p Then SwapValues(p, q)

                If SolQuadB Then
                    ' Insert QP and QM Values or the 2 X points of Intersection
                    ' QP point
                    If Min(x1, x2) <= p And p <= Max(x2, x1) Then
                        Y_Val = y1 + m * (p - x1)
                        ' Without IncludeTopPointB only the lower half of the circle is kept.
                        ' A root whose Y lies above yc is skipped and the other root is still
                        ' tried, so in the example above only (-3,-4) would be returned.
                        If IncludeTopPointB = False Then
                            ' Discard intersection above Center Y of circle 
                            If Y_Val > yc Then GoTo 200
                        End If

                        i += 1
                        ReDim Preserve xsol(i)
                        ReDim Preserve ysol(i)
                        ReDim Preserve tansol(i)
                        xsol(i) = p
                        ysol(i) = Y_Val
                        tansol(i) = FindAnglefromX(xsol(i), ysol(i), xc, yc)
                        IntersectionB = True
                    End If
200:
                    If Min(x1, x2) <= q And q <= Max(x2, x1) Then
                        Y_Val = y1 + m * (q - x1)
                        If IncludeTopPointB = False Then
                            ' Discard intersection above Center Y of circle 
                            If Y_Val > yc Then GoTo 300
                        End If

                        i += 1
                        ReDim Preserve xsol(i)
                        ReDim Preserve ysol(i)
                        ReDim Preserve tansol(i)
                        xsol(i) = q
                        ysol(i) = Y_Val
                        tansol(i) = FindAnglefromX(xsol(i), ysol(i), xc, yc)
                        IntersectionB = True
                    End If
300:
                End If

            End If
        End If

100:
        ' The output arrays are replaced only when a point was found. On False the caller's
        ' arrays keep whatever they held before.
        If IntersectionB = True Then
            ReDim xint(i)
            ReDim yint(i)
            ReDim ang(i)
            xint = xsol
            yint = ysol
            ang = tansol

        End If
        Return IntersectionB

    End Function

    ''' <summary>
    ''' Find radius and the center of the circle that passes through three points
    ''' </summary>
    ''' <param name="X1">Given the X or Northing value of point 1</param>
    ''' <param name="Y1">Given the Y or Easting value of point 1</param>
    ''' <param name="X2">Given the X or Northing value of point 2</param>
    ''' <param name="Y2">Given the Y or Easting value of point 2</param>
    ''' <param name="X3">Given the X or Northing value of point 3</param>
    ''' <param name="Y3">Given the Y or Easting value of point 3</param>
    ''' <param name="R">Get the radius</param>
    ''' <param name="Xc">Get the center of circle in X or Northing value</param>
    ''' <param name="Yc">Get the center of circle in Y or Easting value</param>
    ''' <remarks></remarks>
    Public Sub Circle_FindRadiusAndCenterFrom3Points(ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef X3 As Double, ByRef Y3 As Double, ByRef R As Double, ByRef Xc As Double, ByRef Yc As Double)
        ' Calculates circle radius From three points.
        Dim m1 As Double
        ' The centre is where the perpendicular bisectors of P1P2 and P2P3 meet. X1 must
        ' differ from X2 and X2 from X3, the two slopes must differ (the points must not lie
        ' on one line), and m1 must not be zero because Yc divides by it. Double division
        ' gives Infinity or NaN here rather than raising an error.
        Dim m2 As Double

        ' Find the slopes.
        m1 = (Y2 - Y1) / (X2 - X1)
        m2 = (Y3 - Y2) / (X3 - X2)

        ' Find the circle center point.
        Xc = (m1 * m2 * (Y1 - Y3) + m2 * (X1 + X2) - m1 * (X2 + X3)) / (2 * (m2 - m1))
        ' Yc comes from the bisector of P1P2 through its midpoint. For (0,1), (1,0), (0,-1):
        ' m1 = -1, m2 = 1, Xc = 0, Yc = 0, R = 1.
        Yc = -(1 / m1) * (Xc - (X1 + X2) / 2) + (Y1 + Y2) / 2

        ' Return the result.
        R = Sqrt((X1 - Xc) ^ 2 + (Y1 - Yc) ^ 2)
    End Sub


    ''' <summary>
    ''' Find the Center Value of three points
    ''' </summary>
    ''' <param name="N1"></param>
    ''' <param name="N2"></param>
    ''' <param name="N3"></param>
    ''' <param name="Nc"></param>
    ''' <remarks></remarks>
    Public Sub Circle_FindRadiusAndCenterFrom3Points(ByRef N1 As Node3D, ByRef N2 As Node3D, ByRef N3 As Node3D, ByRef Nc As Node3D, ByRef r As Double)
        ' Only X and Y are used. The Z of the inputs is ignored and Nc.Z is not written.
        Circle_FindRadiusAndCenterFrom3Points(N1.X, N1.Y, N2.X, N2.Y, N3.X, N3.Y, r, Nc.X, Nc.Y)
    End Sub

#End Region

#Region "Node Projection and Linear Shortest Distance"


    ''' <summary>
    ''' FIND THE PROJECTION FROM LEADER TO CHAINAGE LOCATION POINT  A SHORTEST PERPENDICULAR DISTANCE FROM TOW POINTS TO A PROJECTED LINE
    ''' </summary>
    ''' <param name="Yo">the given Northing of first node to be used to create a projected line from the given angle</param>
    ''' <param name="Xo">the given Easting of first node to be used to create a projected line from the given angle</param>
    ''' <param name="angle">the given Angle in Radian to Create a Projected distance</param>
    ''' <param name="X">the given Real Easting of second node to find the shortest perpendicular distance to projected line from angle</param>
    ''' <param name="Y">the given Real Northing of second node to find the shortest perpendicular distance to projected line from angle</param>
    ''' <param name="Xp">the Easting Location of perpendicular distance between Real point and projected line from angle </param>
    ''' <param name="Yp">the Northing Location of perpendicular distance between Real point and projected line from angle </param>
    ''' <remarks></remarks>
    Public Function FindProjectionPointToLine(ByRef Yo As Double, ByRef Xo As Double, ByRef angle As Double, ByRef X As Double, ByRef Y As Double, ByRef Xp As Double, ByRef Yp As Double) As Boolean
        ' Any runtime error jumps to Handle_error, and the function then returns its default
        ' of False.
        On Error GoTo Handle_error
        Dim Zm As Double
        Dim Cn As Double
        ' For an exactly vertical direction tan is unbounded, so the foot is taken straight
        ' across at Xo. The test is an exact comparison, so an angle whose sine falls just
        ' short of 1 goes through tan with a very large slope.
        If Abs(Math.Sin(angle)) = 1 Then
            FindProjectionPointToLine = True
            Xp = Xo
            Yp = Y
            Exit Function
        End If
        Zm = Math.Tan(angle)
        Cn = Yo - Zm * Xo       ': Line 1 Y = Zmx + Cn

        ' Foot of the perpendicular from (X, Y) onto the line y = Zm*x + Cn. For a 45 degree
        ' line through the origin (Zm = 1, Cn = 0) and the point (2, 0), the foot is (1, 1).
        Xp = (Zm * Y + X - Zm * Cn) / (Zm ^ 2 + 1)
        Yp = (Zm * Zm * Y + Zm * X + Cn) / (Zm ^ 2 + 1)
        FindProjectionPointToLine = True

        Exit Function
Handle_error:
        Err.Clear()
    End Function

    ''' <summary>
    ''' Find the shortest distance from point T to the extension of projected line created by the given two Points
    ''' </summary>
    ''' <param name="LineP1">the first point of the line </param>
    ''' <param name="LineP2">the second point of the line </param>
    ''' <param name="PT">is a point to find the shortest distance to the extension projected line </param>
    ''' <param name="PRJ">is a result on projection point from Point PT to project line from line P1 and P2</param>
    ''' <returns></returns>
    Public Function FindProjectionPointToLine(ByRef LineP1 As MitaRen.Vertex, ByRef LineP2 As MitaRen.Vertex, ByRef PT As MitaRen.Vertex,
                                        ByRef PRJ As MitaRen.Vertex) As Boolean
        ' The line direction is the angle of LineP2 seen from LineP1, computed by
        ' FindAnglefromX as for the circle angles. PRJ is created when the caller passes
        ' Nothing, so the result always has somewhere to go.
        Dim yang As Double = FindAnglefromX(LineP2.x, LineP2.y, LineP1.x, LineP1.y)
        If PRJ Is Nothing Then PRJ = New MitaRen.Vertex
        Return FindProjectionPointToLine(LineP1.y, LineP1.x, yang, PT.x, PT.y, PRJ.x, PRJ.y)
    End Function

    ''' <summary>
    ''' Find the shortest distance from point T to the extension of projected line created by the given two Points
    ''' </summary>
    ''' <param name="LineP1">the first point of the line </param>
    ''' <param name="LineP2">the second point of the line </param>
    ''' <param name="PT">is a point to find the shortest distance to the extension projected line </param>
    ''' <param name="PRJ">is a result on projection point from Point PT to project line from line P1 and P2</param>
    ''' <returns></returns>
    Public Function FindProjectionPointToLine(ByRef LineP1 As NODE, ByRef LineP2 As NODE, ByRef PT As NODE,
                                        ByRef PRJ As NODE) As Boolean
        Dim yang As Double = FindAnglefromX(LineP2.X, LineP2.Y, LineP1.X, LineP1.Y)
        ' The callee takes the northing (Y) before the easting (X), so LineP1.Y is passed
        ' first.
        Return FindProjectionPointToLine(LineP1.Y, LineP1.X, yang, PT.X, PT.Y, PRJ.X, PRJ.Y)
    End Function

    ''' <summary>
    ''' Find the shortest distance from point T to the extension of projected line created by the given two Points
    ''' </summary>
    ''' <param name="LineP1">the first point of the line </param>
    ''' <param name="LineP2">the second point of the line </param>
    ''' <param name="PT">is a point to find the shortest distance to the extension projected line </param>
    ''' <param name="PRJ">is a result on projection point from Point PT to project line from line P1 and P2</param>
    ''' <returns></returns>
    Public Function FindProjectionPointToLine(ByRef LineP1 As Node3D, ByRef LineP2 As Node3D, ByRef PT As Node3D,
                                        ByRef PRJ As Node3D) As Boolean
        Dim yang As Double = FindAnglefromX(LineP2.X, LineP2.Y, LineP1.X, LineP1.Y)
        ' The callee takes Y before X; only plan coordinates are used and Z is ignored.
        Return FindProjectionPointToLine(LineP1.Y, LineP1.X, yang, PT.X, PT.Y, PRJ.X, PRJ.Y)
    End Function

    ''' <summary>
    ''' Find the shortest distance from point T to the extension of projected line created by the given two Points and the angle of setted from
    ''' node of the line created by the given two Points
    ''' </summary>
    ''' <param name="LineP1">the first point of the line </param>
    ''' <param name="AngleRAD">the angle that has a line from the first point that created from the first line </param>
    ''' <param name="PT">is a point to find the shortest distance to the extension projected line </param>
    ''' <param name="PRJ">is a result on projection point from Point PT to project line from line P1 and P2</param>
    ''' <returns></returns>
    Public Function FindProjectionPointToLineVector(ByRef LineP1 As Node3D, ByRef AngleRAD As Double, ByRef PT As Node3D, ByRef PRJ As Node3D) As Boolean
        ' AngleRAD is used as given, so the line runs through LineP1 in that direction rather
        ' than toward a second point.
        Return FindProjectionPointToLine(LineP1.Y, LineP1.X, AngleRAD, PT.X, PT.Y, PRJ.X, PRJ.Y)
    End Function

    'WAS COPY OF FIND DISTANCE PERPENDICULAR
    Public Function FindDistance_ProjectionPointofpointinline_to_point(ByRef NL As sNodeCl, ByRef angle As Double, ByRef P1 As sNodeCl) As Double
        Dim C1 As Double = NL.x
        Dim C2 As Double = NL.y
        Dim P1xp As Double
        Dim p1yp As Double
        ' NL.y goes in as the northing and NL.x as the easting, matching the callee's order.
        ' The foot lies on the infinite line through NL, not on a segment.
        FindProjectionPointToLine(C2, C1, angle, P1.x, P1.y, P1xp, p1yp)
        Dim FootPt As New sNodeCl
        FootPt.x = P1xp
        FootPt.y = p1yp

        Return Sqrt((P1.x - FootPt.x) ^ 2 + (P1.y - FootPt.y) ^ 2 + (P1.z - FootPt.z) ^ 2)

    End Function

    ''' <summary>
    ''' Find the shortest distance from point T to the extension of projected line created by the given two Points
    ''' </summary>
    ''' <param name="LineP1">the first point of the line </param>
    ''' <param name="LineP2">the second point of the line </param>
    ''' <param name="PT">is a point to find the shortest distance to the extension projected line </param>
    ''' <param name="prj">is a result on projection point from Point PT to project line from line P1 and P2</param>
    ''' <returns></returns>
    Public Function FindProjectionPointToLineSegment(ByRef LineP1 As NODE, ByRef LineP2 As NODE, ByRef PT As NODE, ByRef prj As NODE) As Boolean
        If FindProjectionPointToLine(LineP1, LineP2, PT, prj) Then ' @Projected Point Method if PRJ point is on Between P1 and P2
            ' PRJ To P1
            Dim J As Double = Node_DistancePlan(LineP1, prj)
            Dim K As Double = Node_DistancePlan(LineP2, prj)

            Dim JK As Double = Node_Distance(LineP1, LineP2)
            ' J + K equals the segment length only when the foot lies on the segment, ends
            ' included, and rounding to 4 decimals absorbs float noise. For P1 (0,0) and P2
            ' (4,0), a foot at (1,0) gives 1 + 3 = 4 and passes, while a foot at (5,0) gives 5
            ' + 1 = 6 and fails.
            If Math.Round(J + K, 4) > Math.Round(JK, 4) Then 'Not between Line
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Point Interception within the Line Segment Distance from the first line segment to the Perpendicular Outside of Line Segment Distance within the line segment of PRJ
    ''' </summary>
    ''' <param name="LineP1"></param>
    ''' <param name="LineP2"></param>
    ''' <param name="PT"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PointIntersectionWithinLineDistanceProjection(ByRef LineP1 As NODE, ByRef LineP2 As NODE, ByRef PT As NODE) As Double

        Dim prj As New NODE(False)
        ' -1 marks a foot outside the segment or a failed projection. A real distance is never
        ' negative, so callers can test for a value below zero.
        If FindProjectionPointToLine(LineP1, LineP2, PT, prj) Then ' @Projected Point Method if PRJ point is on Between P1 and P2
            ' PRJ To P1
            Dim J As Double = Node_DistancePlan(LineP1, prj)
            Dim K As Double = Node_DistancePlan(LineP2, prj)

            Dim JK As Double = Node_Distance(LineP1, LineP2)
            If Math.Round(J + K, 4) > Math.Round(JK, 4) Then 'Not between Line
                Return -1
            Else
                Return Node_DistancePlan(prj, PT)
            End If
        Else
            Return -1
        End If
    End Function

#End Region

#Region "POINTS Intersection on Lines between path points"


    ''' <summary>
    ''' Collects every Y where the vertical line at X crosses the path's edges. Vertical edges
    ''' are skipped because they have no single Y at X. YT is resized only when a value is
    ''' added, so when the function returns False it still holds what the caller passed.
    ''' </summary>
    Public Function Inter_ClosedPath_MultiYatX(ByRef pt As List(Of Dpoint), ByRef YT() As Double, ByRef X As Double, ByVal DoSort As Boolean) As Boolean
        ' Approach 2 : Find YT that intersects with line AB
        Dim IntersectColl As Integer = -1
        Dim N1 As Integer
        Dim A As Integer
        Dim B As Integer

        Dim M As Double
        Dim YR As Double
        Try
            ' N1 is the last index, so the loop covers the pairs (0,1) through (N1-1,N1). With
            ' an empty list, pt(0) below throws; the exception is caught and the function
            ' returns False.
            N1 = pt.Count - 1
            For A = 0 To N1 - 1
                B = A + 1

                If pt(A).X <> pt(B).X Then
                    If X >= Min(pt(A).X, pt(B).X) And X <= Max(pt(A).X, pt(B).X) Then
                        'Find intersection of at least 2
                        M = (pt(B).Y - pt(A).Y) / (pt(B).X - pt(A).X)
                        YR = pt(A).Y + M * (X - pt(A).X)

                        If IntersectColl > 0 Then
                            If YR = YT(IntersectColl - 1) Then GoTo 100
                        End If
                        IntersectColl += 1
                        ReDim Preserve YT(IntersectColl)
                        YT(IntersectColl) = YR
                    End If
                End If
100:
            Next

            ' Close surface Check the last segment
            If pt(0).X <> pt(N1).X And pt(0).Y <> pt(N1).Y Then
                ' Reached only when the first and last points differ in both X and Y. A path
                ' that repeats its first point, or whose ends share an X or a Y, skips this
                ' edge.
                A = N1
                B = 0
                If pt(A).X <> pt(B).X Then
                    If X >= Min(pt(A).X, pt(B).X) And X <= Max(pt(A).X, pt(B).X) Then
                        'Find intersection of at least 2
                        M = (pt(B).Y - pt(A).Y) / (pt(B).X - pt(A).X)
                        YR = pt(A).Y + M * (X - pt(A).X)

                        If IntersectColl > 0 Then
                            If Round(YR, 7) = Round(YT(IntersectColl - 1), 7) Then GoTo 200
                        End If

                        If IsEven(IntersectColl) Then
                            IntersectColl += 1
                            ReDim Preserve YT(IntersectColl)
                            YT(IntersectColl) = YR
                        End If
                    End If
                End If

            End If
200:
            If IntersectColl >= 1 Then
                ' Sort in descending order
                If DoSort Then
                    For A = 0 To YT.GetUpperBound(0) - 1
                        For B = A + 1 To YT.GetUpperBound(0)
                            If YT(A) < YT(B) Then
                                SwapValues(YT(A), YT(B))
                            End If
                        Next
                    Next
                End If

            End If
        Catch ex As Exception
        End Try

        If IntersectColl >= 0 Then Return True
        Return False
    End Function


    ''' <summary>
    '''  Check the intersection of infinity horizontal line at an Easting/Y Line to a ClosePath with the given polyline path points that forming ClosePath at YL and YR
    ''' </summary>
    ''' <param name="xp">the ByRef polyline path of X Northing array to find the interception of infinity horizontal Line at Easting/Y Line value that passes thru the polyline path points to ByRef value YL and YR else exit function</param>
    ''' <param name="yp">the ByRef polyline path of Y Easting array to find the interception of infinity horizontal Line at Easting/Y Line value that passes thru the polyline path points to ByRef value YL and YR else exit function"</param>
    ''' <param name="XL">the infinity horizontal Line at Easting/Y Line value to find the interception with the polyline path points and will return the ByRef least X of lowest Northing value (YL) from the intersection of highest value Y line and the polyline path points </param>
    ''' <param name="XR">the infinity horizontal Line at Easting/Y Line value to find the interception with the polyline path points and will return the ByRef most X of highest Northing value (YR) from the interception of highest Y line and the polyline path points</param>
    ''' <param name="EL">the ByRef Easting/Y Value to intersect and will be find the YL and YR</param>
    ''' <returns>True if interception of XY points from Easting/Y Line find XL and XR</returns>
    Public Function Inter_ClosedPath_Y(ByRef xp() As Double, ByRef yp() As Double, ByRef XL As Double, ByRef XR As Double, ByRef EL As Double) As Boolean


        Dim Hit As Boolean = False
        Dim N12 As Integer = xp.GetUpperBound(0)
        Dim i As Integer
        ' DX and DY start 1e39 beyond the first X in opposite directions, so the first
        ' crossing replaces both. DZ keeps the starting DY so the end test can tell whether
        ' anything was found.
        Dim DX As Double = xp(0) + 1.0E+39
        Dim DY As Double = xp(0) - 1.0E+39
        Dim P1X As Double
        Dim P1Y As Double
        Dim P2X As Double
        Dim P2Y As Double
        Dim Min12 As Double
        Dim Max12 As Double
        Dim X1 As Double
        Dim DZ As Double = DY

        ' Only consecutive pairs are tested. The closing edge counts only when the last entry
        ' repeats the first point.
        For i = 0 To N12 - 1
            '        2-Point Form
            ' First Node and Second Node Value    y-y1/y2-y1 = x-x1/x2-x1
            P1X = xp(i)
            P1Y = yp(i)
            P2X = xp(i + 1)
            P2Y = yp(i + 1)

            Min12 = Min(P1Y, P2Y)
            Max12 = Max(P1Y, P2Y)

            ' Ends are included, so a vertex lying on EL is met by both of its edges. A
            ' horizontal edge lying on EL adds both of its end X values.
            If EL >= Min12 And EL <= Max12 Then
                ' The line Segments Intersect between i and i+1

                If Min12 <> Max12 Then
                    ' reassign 
                    X1 = Find_VALinBetweenX(EL, P1Y, P1X, P2Y, P2X)
                    DX = Min(X1, DX)
                    DY = Max(X1, DY)

                Else
                    ' FIND Minimum value of X
                    Min12 = Min(P1X, P2X)
                    DX = Min(DX, Min12)
                    ' FIND maximum value of X
                    Min12 = Max(P1X, P2X)
                    DY = Max(DY, Min12)

                End If
            End If
        Next


        ' DX = DY means the line met the outline at a single X, for example by touching one
        ' vertex. That case returns False and leaves XL and XR unchanged.
        If DX <> DY And DY <> DZ Then
            Hit = True
            XL = DX
            XR = DY
        End If
        Return Hit
    End Function

    ''' <summary>
    ''' Find an intersection line of vertical line of the closed path infinity Easting line of the given closed path polyline and vertical line of Easting value by the 2 for loop process of each node segment of the closed path polyline to the vertical line of infinity Easting
    ''' </summary>
    ''' <param name="xp">the closed path X of northing value of closed polyline path of X value of the asc array </param>
    ''' <param name="yp">the closed path Y of easting value of closed polyline path of Y value of the asc array </param>
    ''' <param name="yt">the topmost least of the lower value easting value of the Horizontal Easting/Y line of the closed path polyline</param>
    ''' <param name="yB">the infinity lowest of the upper value easting value of the Horizontal Easting/Y line of the closed path polyline</param>
    ''' <param name="X">the Given X value of Horizontal Easting/Y line of the closed path polyline</param>
    ''' <returns>True if found an intersection point of Horizontal Line with a valid closed path or return false</returns>
    ''' <remarks>the closed path polyline is valid or with value requirements so that it has a closed path intersection with the vertical line that defined</remarks>
    Public Function Inter_ClosedPath_X(ByRef xp() As Double, ByRef yp() As Double, ByRef YT As Double, ByRef YB As Double, ByRef X As Double) As Boolean
        Dim Hit As Boolean = False
        Dim N12 As Integer = xp.GetUpperBound(0)
        Dim i As Integer
        ' Same sentinel scheme as the horizontal case, here on Y: 1e39 beyond yp(0) on each
        ' side, with DZ recording the starting DY.
        Dim DX As Double = yp(0) + 1.0E+39
        Dim DY As Double = yp(0) - 1.0E+39
        Dim P1X As Double
        Dim P1Y As Double
        Dim P2X As Double
        Dim P2Y As Double
        Dim Min12 As Double
        Dim Max12 As Double
        Dim Y1 As Double
        Dim DZ As Double = DY

        ' Only consecutive pairs are tested, so the closing edge counts only when the last
        ' entry repeats the first point.
        For i = 0 To N12 - 1
            '        2-Point Form
            ' First Node and Second Node Value    y-y1/y2-y1 = x-x1/x2-x1
            P1X = xp(i)
            P1Y = yp(i)
            P2X = xp(i + 1)
            P2Y = yp(i + 1)

            Min12 = Min(P1X, P2X)
            Max12 = Max(P1X, P2X)

            ' Ends are included. A vertical edge at X adds both of its end Y values, so its
            ' full overlap with the line is covered.
            If X >= Min12 And X <= Max12 Then
                ' The line Segments Intersect between i and i+1

                If Min12 <> Max12 Then
                    ' reassign 
                    Y1 = Find_VALinBetweenX(X, P1X, P1Y, P2X, P2Y)
                    DY = Max(Y1, DY)
                    DX = Min(Y1, DX)
                Else
                    ' Find Max Y
                    Min12 = Max(P1Y, P2Y)
                    DY = Max(DY, Min12)
                    ' Find Min Y
                    Min12 = Min(P1Y, P2Y)
                    DX = Min(DX, Min12)

                End If
            End If
        Next


        ' YT receives the highest Y and YB the lowest. A single touching point returns False
        ' and leaves both unchanged.
        If DX <> DY And DY <> DZ Then
            Hit = True
            YT = DY
            YB = DX
        End If
        Return Hit
    End Function

    ''' <summary>
    ''' Find an intersection line of vertical line of the closed path infinity easting line of the given closed path polyline and vertical line of Easting value by the 2 for loop process of each node segment of the closed path polyline to the vertical line of infinity Easting
    ''' </summary>
    ''' <param name="L">the closed path points of the closed polyline</param>
    ''' <param name="YT">the topmost least of the lower value easting value of the Horizontal Easting/Y line of the closed path polyline</param>
    ''' <param name="YB">the infinity lowest of the upper value easting value of the Horizontal Easting/Y line of the closed path polyline</param>
    ''' <param name="X">the Given X value of the vertical line</param>
    ''' <returns>True if found an intersection point of Horizontal Line with a valid closed path or return false</returns>
    ''' <remarks>the closed path polyline is valid or with value requirements so that it has a closed path intersection with the vertical line that defined</remarks>
    Public Function Inter_ClosedPath_X(ByRef L() As PointF, ByRef YT As Double, ByRef YB As Double, ByRef X As Double) As Boolean
        Dim Hit As Boolean = False
        Dim N12 As Integer = L.GetUpperBound(0)
        Dim i As Integer
        Dim DX As Double = L(0).Y + 1.0E+39
        Dim DY As Double = L(0).Y - 1.0E+39
        Dim P1X As Double
        Dim P1Y As Double
        Dim P2X As Double
        Dim P2Y As Double
        Dim Min12 As Double
        Dim Max12 As Double
        Dim Y1 As Double
        Dim DZ As Double = DY

        For i = 0 To N12 - 1
            '        2-Point Form
            ' First Node and Second Node Value    y-y1/y2-y1 = x-x1/x2-x1
            P1X = L(i).X
            P1Y = L(i).Y
            P2X = L(i + 1).X
            P2Y = L(i + 1).Y

            Min12 = Min(P1X, P2X)
            Max12 = Max(P1X, P2X)

            If X >= Min12 And X <= Max12 Then
                ' The line Segments Intersect between i and i+1

                If Min12 <> Max12 Then
                    ' reassign 
                    Y1 = Find_VALinBetweenX(X, P1X, P1Y, P2X, P2Y)
                    DY = Max(Y1, DY)
                    DX = Min(Y1, DX)
                Else
                    ' Find Max Y
                    Min12 = Max(P1Y, P2Y)
                    DY = Max(DY, Min12)
                    ' Find Min Y
                    Min12 = Min(P1Y, P2Y)
                    DX = Min(DX, Min12)

                End If
            End If
        Next


        ' Close surface Check the last segment
        If N12 > 1 AndAlso L(0).X <> L(N12).X Then
            ' The closing edge from the last point back to the first is added when there are
            ' at least three points and the ends differ in X. An edge with equal X ends would
            ' be vertical and is left out.
            P1X = L(0).X
            P1Y = L(0).Y
            P2X = L(N12).X
            P2Y = L(N12).Y
            Min12 = Min(P1X, P2X)
            Max12 = Max(P1X, P2X)
            If X >= Min12 And X <= Max12 Then
                Y1 = Find_VALinBetweenX(X, P1X, P1Y, P2X, P2Y)
                DY = Max(Y1, DY)
                DX = Min(Y1, DX)
            End If

        End If

        If DX <> DY AndAlso DY <> DZ Then
            Hit = True
            YT = DY
            YB = DX
        End If
        Return Hit
    End Function

    ''' <summary>
    ''' Classify the re-entrant vertex of a closed path at the given point
    ''' </summary>
    ''' <param name="xp">the ByRef X value of polyline that has close path value of array</param>
    ''' <param name="Yp">the ByRef Y value of polyline that has close path value of array</param>
    ''' <param name="x">the X Value of the point</param>
    ''' <param name="y">the Y Value of the point</param>
    ''' <returns>9, 10, 11 or 12 for the classified re-entrant vertex, else -1</returns>
    Public Function Inter_ClosePath_ReEntrant(ByRef xp() As Double, ByRef Yp() As Double, ByRef x As Double, ByRef y As Double) As Integer

        Dim InterType As Integer = -1
        Dim N12 As Integer = xp.GetUpperBound(0)
        Dim i As Integer = 0
        Dim X1 As Double
        Dim x2 As Double
        Dim x3 As Double
        Dim y1 As Double
        Dim y2 As Double
        Dim ys As Double

        ' Only interior vertices are examined, since each needs a neighbour on both sides. The
        ' scan stops at the first vertex that equals (x, y) by exact comparison and returns -1
        ' when its shape matches none of the cases.
        For i = 1 To N12 - 1

            X1 = xp(i - 1)
            y1 = Yp(i - 1)
            x2 = xp(i)
            y2 = Yp(i)
            x3 = xp(i + 1)
            ys = Yp(i + 1)

            If y = y2 And x = x2 Then     ' Check the Interrupted Continuing Line or Path                        
                If y1 = y2 And x2 = x3 And x2 > X1 And ys > y2 Then
                    ' 12: arriving along constant Y from lower X, then leaving toward higher Y
                    ' either straight or toward higher X.
                    InterType = 12
                    Exit For
                ElseIf y1 = y2 And x2 < x3 And x2 > X1 And ys > y2 Then
                    InterType = 12
                    Exit For
                ElseIf X1 = x2 And y2 < y1 And y2 = ys And x3 > x2 Then
                    ' 9: arriving from higher Y (straight, or from lower X), then leaving
                    ' along constant Y toward higher X.
                    InterType = 9
                    Exit For

                ElseIf X1 < x2 And y2 < y1 And y2 = ys And x3 > x2 Then
                    InterType = 9
                    Exit For

                ElseIf x2 < X1 And y2 = y1 And ys < y2 And x2 = x3 Then     ' High Left
                    ' 10: arriving along constant Y from higher X, then leaving straight
                    ' toward lower Y.
                    InterType = 10
                    Exit For
                ElseIf X1 = x2 And y2 > y1 And y2 = ys And x3 < x2 Then
                    ' 11: arriving straight from lower Y, then leaving along constant Y toward
                    ' lower X.
                    InterType = 11
                    Exit For
                Else
                    X1 = x2
                    y1 = y2
                    Exit For
                End If
            End If
        Next i
        Return InterType
    End Function

    ''' <summary>
    ''' Check the intersection of infinity horizontal line at an Easting/Y Line to a ClosePath with the given polyline path points that forming ClosePath at YL and YR
    ''' </summary>
    ''' <param name="xp">the ByRef polyline path of X Northing array to find the interception of infinity horizontal Line at Easting/Y Line value that passes thru the polyline path points to ByRef value YL and YR else exit function</param>
    ''' <param name="yp">the ByRef polyline path of Y Easting array to find the interception of infinity horizontal Line at Easting/Y Line value that passes thru the polyline path points to ByRef value YL and YR else exit function"</param>
    ''' <param name="YT">the ByRef array of the Y values where the line crosses the polyline path points</param>
    ''' <param name="X">the Given value of infinity horizontal Line at Easting/Y Line to find the interception with the polyline path points and will return the ByRef most X of highest Northing value (YR) from the interception of highest Y line and the polyline path points</param>
    ''' <returns>True if at least one interception was found</returns>
    ''' <remarks></remarks>
    Public Function Inter_ClosedPath_MultiYatX(ByRef xp() As Double, ByRef yp() As Double, ByRef YT() As Double, ByRef X As Double, ByVal DoSort As Boolean) As Boolean

        ' Approach 2 : Find YT that intersects with line AB

        Dim IntersectColl As Integer = -1
        Dim N1 As Integer
        Dim A As Integer
        Dim B As Integer

        Dim M As Double
        Dim YR As Double
        Try
            ' N1 is the last start index, so the pairs run from (0,1) to the last two points;
            ' this overload adds no closing edge. An empty array gives N1 = -2, and the
            ' function returns False with YT untouched.
            N1 = xp.GetUpperBound(0) - 1
            For A = 0 To N1
                B = A + 1

                ' Vertical edges have no single Y at X and are skipped. A vertical side of the
                ' outline is therefore met only through its neighbouring edges.
                If xp(A) <> xp(B) Then
                    If X >= Min(xp(A), xp(B)) And X <= Max(xp(A), xp(B)) Then
                        'Find intersection of at least 2
                        M = (yp(B) - yp(A)) / (xp(B) - xp(A))
                        YR = yp(A) + M * (X - xp(A))

                        If IntersectColl > 0 Then
                            If YR = YT(IntersectColl - 1) Then GoTo 100
                        End If
                        IntersectColl += 1
                        ReDim Preserve YT(IntersectColl)
                        YT(IntersectColl) = YR
                    End If
                End If
100:
            Next
            If IntersectColl >= 1 Then
                ' Sort in descending order
                If DoSort Then
                    For A = 0 To YT.GetUpperBound(0) - 1
                        For B = A + 1 To YT.GetUpperBound(0)
                            If YT(A) < YT(B) Then
                                SwapValues(YT(A), YT(B))
                            End If
                        Next
                    Next
                End If

            End If
        Catch ex As Exception
        End Try

        If IntersectColl >= 0 Then Return True
        Return False

    End Function

    ''' <summary>
    ''' Check the intersection of infinity horizontal line at an Easting/Y Line to a ClosePath with the given closed polyline path points that forming ClosePath at YL and YR
    ''' </summary>
    ''' <param name="xp">the ByRef polyline array of closed path of X Northing array to find the interception of infinity horizontal Line at Easting/Y Line value that passes thru the polyline path points to ByRef value YL and YR else exit function</param>
    ''' <param name="yp">the ByRef polyline array of closed path of Y Easting array to find the interception of infinity horizontal Line at Easting/Y Line value that passes thru the polyline path points to ByRef value YL and YR else exit function"</param>
    ''' <param name="YT">the ByRef array of the Y values where the line crosses the polyline path points</param>
    ''' <param name="X">the Given value of infinity horizontal Line at Easting/Y Line to find the interception with the polyline path points and will return the ByRef most X of highest Northing value (YR) from the interception of highest Y line and the polyline path points</param>
    ''' <returns>True if at least one interception was found</returns>
    ''' <remarks></remarks>
    Public Function Inter_ClosedPath_MultiYatX(ByRef xp() As Double, ByRef yp() As Double, ByRef YT() As Double, ByRef X As Double, ByVal DoSort As Boolean, ByRef ClosePathB As Boolean) As Boolean

        ' Approach 2 : Find YT that intersects with line AB

        Dim IntersectColl As Integer = -1
        Dim N1 As Integer
        Dim A As Integer
        Dim B As Integer

        Dim M As Double
        Dim YR As Double
        Try
            N1 = xp.GetUpperBound(0)
            For A = 0 To N1 - 1
                B = A + 1

                If xp(A) <> xp(B) Then
                    If X >= Min(xp(A), xp(B)) And X <= Max(xp(A), xp(B)) Then
                        'Find intersection of at least 2
                        M = (yp(B) - yp(A)) / (xp(B) - xp(A))
                        YR = yp(A) + M * (X - xp(A))

                        If IntersectColl > 0 Then
                            If YR = YT(IntersectColl - 1) Then GoTo 100
                        End If
                        IntersectColl += 1
                        ReDim Preserve YT(IntersectColl)
                        YT(IntersectColl) = YR
                    End If
                End If
100:
            Next

            ' The closing edge is added only when ClosePathB is set and the path does not
            ' already end on its first point.
            If ClosePathB AndAlso Not (xp(N1) = xp(0) And yp(0) = yp(N1)) Then
                ' Close surface Check the last segment
                B = 0
                A = N1
                If xp(A) <> xp(B) Then
                    ' The lower X bound is strict here, so an X at the smaller end of the
                    ' closing edge adds nothing from this edge. No repeat check is made for
                    ' this value.
                    If X > Min(xp(A), xp(B)) And X <= Max(xp(A), xp(B)) Then
                        'Find intersection of at least 2
                        M = (yp(B) - yp(A)) / (xp(B) - xp(A))
                        YR = yp(A) + M * (X - xp(A))
                        IntersectColl += 1
                        ReDim Preserve YT(IntersectColl)
                        YT(IntersectColl) = YR
                    End If
                End If
            End If

            If IntersectColl >= 1 Then
                ' Sort in descending order
                If DoSort Then
                    For A = 0 To YT.GetUpperBound(0) - 1
                        For B = A + 1 To YT.GetUpperBound(0)
                            If YT(A) < YT(B) Then
                                SwapValues(YT(A), YT(B))
                            End If
                        Next
                    Next
                End If

            End If
        Catch ex As Exception
        End Try

        If IntersectColl >= 0 Then Return True
        Return False

    End Function


#End Region

End Module
