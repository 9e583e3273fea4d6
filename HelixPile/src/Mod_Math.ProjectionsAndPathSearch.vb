' Geometry and utility routines for plan coordinates. The projection helpers chain together:
' ProjectionPointAtPath calls ProjectionPointAtPathMultiple, which calls the angle form of
' Projection_PointToLine, which intersects two slope-intercept lines through
' LinesInfiniteIntersect. PointIsWithinZone builds two offset points and passes them to
' PointIsWithinStrip, and Integral_Array locates its limits with Find_StartPointInX. Most routines
' take ByRef arguments, and several return results through them (projected coordinates, segment
' indices, reset timestamps, rebuilt nodes), so callers must pass variables rather than
' expressions when they need those values. The remaining routines handle circle overlap areas,
' grid and table text export, image scaling, coordinate transforms and small list helpers.
Imports DeepEx
Imports HelixPile.mod_Geotech
Imports HelixPile.MOD_NodeClass
Imports HelixPile.MODgraphs

Partial Module Mod_Math

    ''' <summary>
    ''' Tests whether PT lies between P1 and P2 once both are projected by FindProjectionPointToLine
    ''' with direction THETArad and the coordinates of PT. If the test fails, no Return is reached,
    ''' so the function returns the Boolean default, False.
    ''' </summary>
    Public Function PointIsWithinStrip(ByRef P1 As MOD_RC_Slab.Node3D, ByRef P2 As MOD_RC_Slab.Node3D, ByRef THETArad As Double, ByRef PT As MOD_RC_Slab.Node3D) As Boolean
        Dim P1p As New MOD_RC_Slab.Node3D
        FindProjectionPointToLine(P1.Y, P1.X, THETArad, PT.X, PT.Y, P1p.X, P1p.Y)

        Dim P2p As New MOD_RC_Slab.Node3D
        FindProjectionPointToLine(P2.Y, P2.X, THETArad, PT.X, PT.Y, P2p.X, P2p.Y)

        Dim d1 As Double = Node_DistancePlan(PT, P1p)
        Dim d2 As Double = Node_DistancePlan(PT, P2p)
        Dim dT As Double = Node_DistancePlan(P1p, P2p)

        ' By the triangle inequality, d1 + d2 equals dT only when PT is on the segment P1p–P2p,
        ' and 0.1% slack absorbs rounding. Example: with dT = 10 and PT at the midpoint, 5 + 5 <
        ' 10.01 gives True; with PT 1 beyond an end, 11 + 1 gives False.
        If d1 + d2 < 1.001 * dT Then
            Return True
        End If

    End Function
    ''' <summary>
    ''' Projects (x, y) onto the line from (x0, y0) along the direction FindAnglefromX gives for the
    ''' two end points. The foot is written to xP and yP even when the result is False.
    ''' </summary>
    Public Function PointIsWithinLineSearchLimits(ByRef x As Double, ByRef y As Double, ByRef x0 As Double, ByRef y0 As Double, ByRef x1 As Double, ByRef y1 As Double,
                                             ByRef xP As Double, ByRef yP As Double, ByRef SearchDistance As Double) As Boolean
        Dim THETArad As Double = FindAnglefromX(x1, y1, x0, y0)
        FindProjectionPointToLine(y0, x0, THETArad, x, y, xP, yP)

        Dim d2 As Double = Math.Sqrt((xP - x) ^ 2 + (yP - y) ^ 2)
        ' First rejection: the perpendicular offset from the line is larger than the search band.
        If d2 > SearchDistance Then Return False

        Dim d1 As Double = Math.Sqrt((xP - x0) ^ 2 + (yP - y0) ^ 2)
        Dim dT As Double = Math.Sqrt((x1 - x0) ^ 2 + (y1 - y0) ^ 2)
        ' Second rejection: the foot lies farther from the start point than the segment is long.
        If d1 > dT Then Return False

        ' Third check: the direction from the start to the foot must match the segment direction
        ' to 3 decimals. A foot behind (x0, y0) points the opposite way and is rejected.
        If Math.Round(FindAnglefromX(xP, yP, x0, y0), 3) = Math.Round(THETArad, 3) Then
            Return True
        Else
            Return False
        End If


    End Function
    ''' <summary>
    ''' Returns text from the Count-th DIV at or after n0 up to, but not including, the next DIVfin,
    ''' and sets nFin past that DIVfin. Example: e = "a;b;c|", n0 = 0, DIV = ";", DIVfin = "|",
    ''' Count = 2 gives ";c" and nFin = 7. The returned text keeps the leading DIV. On a missing
    ''' marker or an exception it returns Nothing.
    ''' </summary>
    Public Function GetString_SkipChar(ByRef e As String, ByRef n0 As Integer, ByRef DIV As Char, ByRef DIVfin As Char, ByRef Count As Integer, ByRef nFin As Integer) As String
        Try
            Dim n As Integer = n0
            Dim LocBif = e.IndexOf(DIV, n)
            n += 1
            Dim LocBiFin = e.IndexOf(DIVfin, n)
            Dim i As Integer
            ' IndexOf results of 0 are treated like -1, so a marker at the very first character
            ' counts as not found.
            If LocBif > 0 And LocBiFin > 0 Then
                n = n0
                For i = 1 To Count
                    LocBif = e.IndexOf(DIV, n)
                    n = LocBif + 1
                    ' Each pass moves n one past the DIV just found. A missing occurrence stops
                    ' the search with no result. Count 0 leaves LocBif at the first DIV, the same
                    ' as Count 1.
                    If LocBif <= 0 Then Exit Function
                Next
                LocBiFin = e.IndexOf(DIVfin, n)
                If LocBiFin > 0 Then
                    GetString_SkipChar = e.Substring(LocBif, LocBiFin - LocBif)
                    nFin = LocBiFin
                    ' nFin is the DIVfin index plus 1 when DIVfin compares equal to vbNewLine, and
                    ' plus 2 otherwise.
                    If DIVfin = vbNewLine Then
                        nFin += 1
                    Else
                        nFin += 2
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Starts from the full area of a circle of diameter D and subtracts one circular segment cut
    ''' by the chord shared with an equal circle whose centre is S away. Example: D = 2, S = 1 gives
    ''' y1 = 0.866, A1 = π/3, sector 1.047, triangle 0.433, segment 0.614, result π − 0.614 = 2.528.
    ''' Exceptions are swallowed and leave the value assigned so far.
    ''' </summary>
    Public Function Area_InteresectingCircles(ByRef D As Double, ByRef S As Double) As Double
        'https://www.geeksforgeeks.org/area-of-intersection-of-two-circles/

        Try
            'area of intersection of equal circles
            Area_InteresectingCircles = Math.PI * (D ^ 2) / 4
            ' When the centres are at least one diameter apart, the chord does not exist and the
            ' full circle area is returned.
            If D <= S Then Exit Function
            'half of the distance between two centers
            Dim d1 As Double = 0.5 * S
            ' y1 is half the common chord, from the right triangle with hypotenuse r and base S/2.
            ' A1 is the half-angle at the centre.
            Dim y1 As Double = Math.Sqrt((0.5 * D) ^ 2 - d1 ^ 2)
            Dim A1 As Double = Math.Atan(y1 / d1)

            Dim CircularSegmentArea1 As Double = CircularSegmentArea(0.5 * D, A1 * 2)
            Dim TriangleArea1 As Double = d1 * y1
            ' The sector over angle 2·A1, minus the triangle formed by the centre and the chord
            ' (base 2·y1, height d1), gives the circular segment.
            Dim LensAreaArea1 As Double = CircularSegmentArea1 - TriangleArea1
            Area_InteresectingCircles -= LensAreaArea1

        Catch ex As Exception

        End Try

    End Function
    Public Function Area_InteresectionCircles(ByRef D As Double, ByRef S As Double, ByRef D2 As Double) As Double
        Return CalnotoCad.sCircleType.calculateCircleOverlapArea(D, D2, S)
    End Function
    ''' <summary>
    ''' Derives the centre distance from the two centre points, then clamps a NaN or negative
    ''' overlap from calculateCircleOverlapArea to 0.
    ''' </summary>
    Public Function Area_InteresectionCircles(ByRef D As Double, ByRef D2 As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double) As Double
        Dim S As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
        Area_InteresectionCircles = CalnotoCad.sCircleType.calculateCircleOverlapArea(D, D2, S)
        If Double.IsNaN(Area_InteresectionCircles) Or Area_InteresectionCircles < 0 Then Area_InteresectionCircles = 0
    End Function
    ''' <summary>
    ''' Computes θ·r²/2, the sector area, with θ clamped to the range [0, 2π].
    ''' </summary>
    Public Function CircularSegmentArea(ByRef r As Double, ByRef THETArad As Double) As Double
        Return Math.Max(Math.Min(THETArad, 2 * Math.PI), 0) * r ^ 2 / 2
    End Function
    ''' <summary>
    ''' Selects every cell, so the grid's current selection is lost, and copies the cells with
    ''' header text to the clipboard. Any clipboard or grid error is silently ignored.
    ''' </summary>
    Public Sub CopyDataGridToClipBoard(ByRef DGR As DataGridView)
        Try
            Clipboard.Clear()
            With DGR
                .SelectAll()
                .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
                Clipboard.SetDataObject(.GetClipboardContent)
            End With

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Writes a 2-D array as text, one output line per index of the second dimension, with cells
    ''' joined by D. Example: S(2, 1) gives two lines of the form S(0,j) D S(1,j) D S(2,j). An array
    ''' with no second-dimension entries returns Nothing.
    ''' </summary>
    Public Function WriteTableStringToString(ByRef S(,) As String, ByRef D As String) As String

        Dim i0 As Integer
        For i1 = 0 To S.GetUpperBound(1)
            For i0 = 0 To S.GetUpperBound(0) - 1
                WriteTableStringToString += S(i0, i1) & D
            Next
            ' After the inner For loop, i0 holds GetUpperBound(0), so the last cell in each line
            ' is written with a line break instead of the delimiter.
            WriteTableStringToString += S(i0, i1) & vbNewLine
        Next

    End Function
    ''' <summary>
    ''' Returns a new bitmap. The caller owns it, and the source image is left unchanged.
    ''' </summary>
    Public Function ResizeImage(ByVal image As Image, ByVal size As Size, Optional ByVal preserveAspectRatio As Boolean = True) As Image
        Dim newWidth As Integer
        Dim newHeight As Integer
        If preserveAspectRatio Then

            Dim originalWidth As Integer = image.Width
            Dim originalHeight As Integer = image.Height
            Dim percentWidth As Single = CSng(size.Width) / CSng(originalWidth)
            Dim percentHeight As Single = CSng(size.Height) / CSng(originalHeight)
            Dim percent As Single

            ' Uses the smaller scale factor so the whole image fits inside size. Example: 800×600
            ' into 400×400 gives factors 0.5 and 0.667, so the output is 400×300.
            If percentHeight < percentWidth Then
                percent = percentHeight
            Else
                percent = percentWidth
            End If
            newWidth = CInt(originalWidth * percent)
            newHeight = CInt(originalHeight * percent)
        Else
            newWidth = size.Width
            newHeight = size.Height
        End If
        Dim newImage As Image = New Bitmap(newWidth, newHeight)
        Using graphicsHandle As Graphics = Graphics.FromImage(newImage)
            graphicsHandle.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            graphicsHandle.DrawImage(image, 0, 0, newWidth, newHeight)
        End Using

        Return newImage
    End Function
    ''' <summary>
    ''' Only X and Y of the returned node are set from the projection, and Z keeps the node's
    ''' default.
    ''' </summary>
    Public Function Projection_PointToLine(ByRef LineNode1 As NODE, ByRef LineNode2 As NODE, ByRef PointNode As NODE) As NODE
        Dim xProjct As Double
        Dim yProjct As Double
        Projection_PointToLine(LineNode1.X, LineNode1.Y, LineNode2.X, LineNode2.Y, PointNode.X, PointNode.Y, xProjct, yProjct)
        Return New NODE(False) With {
            .X = xProjct,
            .Y = yProjct
        }
    End Function
    Public Function Projection_PointToLine(ByRef LineNode1 As MOD_RC_Slab.Node3D, ByRef LineNode2 As MOD_RC_Slab.Node3D, ByRef PointNode As MOD_RC_Slab.Node3D) As MOD_RC_Slab.Node3D
        Dim xProjct As Double
        Dim yProjct As Double
        Projection_PointToLine(LineNode1.X, LineNode1.Y, LineNode2.X, LineNode2.Y, PointNode.X, PointNode.Y, xProjct, yProjct)
        Return New MOD_RC_Slab.Node3D With {
            .X = xProjct,
            .Y = yProjct
        }
    End Function
    ''' <summary>
    ''' Finds the foot of the perpendicular from (Xp, Yp) to the infinite line through (x1, y1) and
    ''' (x2, y2). Example: line (0,0)–(2,2) and point (2,0) give m = 1, n = −1 and the foot (1,1).
    ''' </summary>
    Public Sub Projection_PointToLine(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef Xp As Double, ByRef Yp As Double, ByRef Xprojct As Double, ByRef Yprojct As Double)

        'https://math.stackexchange.com/questions/2193720/find-a-point-on-a-line-segment-which-is-the-closest-to-other-point-not-on-the-li
        If x1 = x2 Then
            ' Vertical and horizontal lines are handled directly, so neither m nor n = −1/m
            ' becomes infinite. Identical end points fall into the vertical branch.
            Xprojct = x1
            Yprojct = Yp
            Exit Sub
        ElseIf y2 = y1 Then
            Xprojct = Xp
            Yprojct = y1
            Exit Sub
        End If
        'slope of the line
        Dim m As Double = (y2 - y1) / (x2 - x1)
        ' n is the slope of the perpendicular through the point. Intersecting the two lines gives
        ' the projection.
        Dim n As Double = -1 / m

        LinesInfiniteIntersect(x1, y1, m, False, Xp, Yp, n, Xprojct, Yprojct)

    End Sub
    ''' <summary>
    ''' Same projection, but the line is given by a point and a direction angle in radians. Cos = 0
    ''' is treated as vertical and cos = 1 as horizontal.
    ''' </summary>
    Public Sub Projection_PointToLine(ByRef x1 As Double, ByRef y1 As Double, ByRef THETArad As Double, ByRef Xp As Double, ByRef Yp As Double, ByRef Xprojct As Double, ByRef Yprojct As Double)
        'https://math.stackexchange.com/questions/2193720/find-a-point-on-a-line-segment-which-is-the-closest-to-other-point-not-on-the-li
        If Math.Cos(THETArad) = 0 Then
            Xprojct = x1
            Yprojct = Yp
            Exit Sub
        ElseIf Math.Cos(THETArad) = 1 Then
            Xprojct = Xp
            Yprojct = y1
            Exit Sub
        End If
        'slope of the line
        Dim m As Double = Math.Tan(THETArad)
        ' tan(θ − π/2) equals −1/tan θ, the perpendicular slope.
        Dim n As Double = Math.Tan(THETArad - Math.PI / 2)

        LinesInfiniteIntersect(x1, y1, m, False, Xp, Yp, n, Xprojct, Yprojct)

    End Sub
    ''' <summary>
    ''' Returns the perpendicular distance, measured to the foot found by the angle form of
    ''' Projection_PointToLine.
    ''' </summary>
    Public Function PointDistanceToLine(ByRef x1 As Double, ByRef y1 As Double, ByRef THETArad As Double, ByRef xP As Double, ByRef yP As Double) As Double
        Dim xproj As Double
        Dim yproj As Double
        Projection_PointToLine(x1, y1, THETArad, xP, yP, xproj, yproj)
        Return Math.Sqrt((xP - xproj) ^ 2 + (yP - yproj) ^ 2)
    End Function
    ''' <summary>
    ''' Checks the sign of the 2-D cross product (b − a) × (c − a). A positive value means c is
    ''' counter-clockwise from the direction a→b, and collinear points return False. Example: a =
    ''' (0,0), b = (1,0), c = (0,1) gives 1 &gt; 0, so True.
    ''' </summary>
    Public Function PointIsLeft(ByRef a As Dpoint, ByRef b As Dpoint, ByRef c As Dpoint) As Boolean
        If (b.X - a.X) * (c.Y - a.Y) - (b.Y - a.Y) * (c.X - a.X) > 0 Then
            PointIsLeft = True
        Else
            PointIsLeft = False
        End If
    End Function
    ''' <summary>
    ''' Builds a second point 10 units along the direction. Its length does not affect the sign of
    ''' the cross product.
    ''' </summary>
    Public Function PointIsLeft(ByRef a As NODE, ByRef LineDirectionRad As Double, ByRef c As NODE) As Boolean
        Dim b As New NODE(False) With {
            .X = a.X + 10 * Math.Cos(LineDirectionRad),
            .Y = a.Y + 10 * Math.Sin(LineDirectionRad)
        }

        If (b.X - a.X) * (c.Y - a.Y) - (b.Y - a.Y) * (c.X - a.X) > 0 Then
            PointIsLeft = True
        Else
            PointIsLeft = False
        End If
    End Function
    ''' <summary>
    ''' Returns the projection onto the first segment of the polyline whose interior contains it,
    ''' and sets iP to that segment's index. It returns Nothing with iP = −1 when the list has fewer
    ''' than two nodes or no segment qualifies.
    ''' </summary>
    Public Function ProjectionPointAtPath(ByRef L As List(Of NODE), ByRef x As Double, ByRef y As Double, Optional ByRef iP As Integer = -1) As NODE
        iP = -1
        If L Is Nothing Then Return Nothing
        If L.Count <= 1 Then Return Nothing

        For i = 0 To L.Count - 2
            Dim PointNode As New NODE(False)
            Dim THETArad As Double = FindAnglefromX(L(i), L(i + 1))
            Projection_PointToLine(L(i).X, L(i).Y, THETArad, x, y, PointNode.X, PointNode.Y)
            Dim ThetaL As Double
            Dim ThetaP As Double
            ThetaL = FindAnglefromX(L(i), PointNode)
            ThetaP = FindAnglefromX(PointNode, L(i + 1))
            ' The foot lies between L(i) and L(i+1) only when the directions start→foot and
            ' foot→end agree, compared to 4 decimals.
            If Math.Round(ThetaL, 4) = Math.Round(ThetaP, 4) Then
                iP = i
                Return PointNode
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Gathers every segment that accepts the projection, then keeps the candidate nearest to (x,
    ''' y). iP receives that candidate's segment index. Ties keep the earlier segment.
    ''' </summary>
    Public Function ProjectionPointAtPath(ByRef L As List(Of MOD_RC_Slab.Node3D), ByRef x As Double, ByRef y As Double, Optional ByRef iP As Integer = -1) As MOD_RC_Slab.Node3D
        iP = -1
        If L Is Nothing Then Return Nothing
        If L.Count <= 1 Then Return Nothing

        Dim iPs As New List(Of Integer)
        Dim Ps As List(Of MOD_RC_Slab.Node3D) = ProjectionPointAtPathMultiple(L, x, y, iPs)
        If Ps Is Nothing Then Return Nothing
        If Ps.Count = 1 Then
            iP = iPs(0)
            Return Ps(0)
        ElseIf Ps.Count > 1 Then
            Dim PointNode As New MOD_RC_Slab.Node3D With {
                    .X = x,
                    .Y = y
                }
            ' iPs is filled in step with Ps, so iPs(k) is the segment index of Ps(k).
            iP = iPs(0)
            Dim d As Double = Node_DistancePlan(PointNode, Ps(0))
            Dim dT As Double
            Dim i0 As Integer = 0
            For i = 1 To Ps.Count - 1
                dT = Node_DistancePlan(PointNode, Ps(i))
                If dT < d Then
                    d = dT
                    iP = iPs(i)
                    i0 = i
                End If
            Next
            Return Ps(i0)
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' For each segment, adds at most one projected point to the result and appends its segment
    ''' index to iP, which must already exist. Returns Nothing rather than an empty list when no
    ''' segment qualifies.
    ''' </summary>
    Public Function ProjectionPointAtPathMultiple(ByRef L As List(Of MOD_RC_Slab.Node3D), ByRef x As Double, ByRef y As Double, ByRef iP As List(Of Integer)) As List(Of MOD_RC_Slab.Node3D)
        If L Is Nothing Then Return Nothing
        If L.Count <= 1 Then Return Nothing

        Dim C1 As New List(Of MOD_RC_Slab.Node3D)
        For i = 0 To L.Count - 2
            Dim PointNode As New MOD_RC_Slab.Node3D
            Dim THETArad As Double = FindAnglefromX(L(i), L(i + 1))
            Projection_PointToLine(L(i).X, L(i).Y, THETArad, x, y, PointNode.X, PointNode.Y)
            ' A foot that coincides with the segment start to 5 decimals is accepted as a clone of
            ' that vertex. The angle test is skipped there, since the start and foot would be the
            ' same point.
            If Math.Round(L(i).X, 5) = Math.Round(PointNode.X, 5) AndAlso Math.Round(L(i).Y, 5) = Math.Round(PointNode.Y, 5) Then
                iP.Add(i)
                C1.Add(L(i).Clone)
            Else
                Dim ThetaL As Double
                Dim ThetaP As Double
                ThetaL = FindAnglefromX(L(i), PointNode)
                ThetaP = FindAnglefromX(PointNode, L(i + 1))
                If Math.Round(ThetaL, 4) = Math.Round(ThetaP, 4) Then
                    iP.Add(i)
                    C1.Add(PointNode)
                Else
                    ' When the direction test fails, the projection is redone with the direction
                    ' turned by π, which describes the same line traversed backwards. The same two
                    ' tests are then applied to the new foot, and the reused PointNode is
                    ' overwritten.
                    THETArad += Math.PI

                    Projection_PointToLine(L(i).X, L(i).Y, THETArad, x, y, PointNode.X, PointNode.Y)

                    If Math.Round(L(i).X, 5) = Math.Round(PointNode.X, 5) AndAlso Math.Round(L(i).Y, 5) = Math.Round(PointNode.Y, 5) Then
                        iP.Add(i)
                        C1.Add(L(i).Clone)
                    Else
                        ThetaL = FindAnglefromX(L(i), PointNode)
                        ThetaP = FindAnglefromX(PointNode, L(i + 1))
                        If Math.Round(ThetaL, 4) = Math.Round(ThetaP, 4) Then
                            iP.Add(i)
                            C1.Add(PointNode)
                        End If
                    End If

                End If
            End If
        Next
        If C1.Count = 0 Then Return Nothing

        Return C1
    End Function
    Public Function PathDistanceToNode(ByRef L As List(Of NODE), ByRef iP As Integer) As Double
        If L Is Nothing Then Return 0
        If L.Count <= 1 Then Return 0
        If iP <= 0 Then Return 0

        ' Sums the segment lengths up to vertex iP, with iP capped at the last vertex. Example:
        ' (0,0), (3,0), (3,4) with iP = 2 gives 3 + 4 = 7, and iP = 5 also gives 7. Passing the iP
        ' from ProjectionPointAtPath gives the length up to the start of that segment.
        For i = 0 To Math.Min(iP, L.Count - 1) - 1
            PathDistanceToNode += Node_DistancePlan(L(i), L(i + 1))
        Next

    End Function
    Public Function PathDistanceToNode(ByRef L As List(Of MOD_RC_Slab.Node3D), ByRef iP As Integer) As Double
        If L Is Nothing Then Return 0
        If L.Count <= 1 Then Return 0
        If iP <= 0 Then Return 0

        For i = 0 To Math.Min(iP, L.Count - 1) - 1
            PathDistanceToNode += Node_DistancePlan(L(i), L(i + 1))
        Next

    End Function
    ''' <summary>
    ''' Returns a clone of the vertex with the smallest Node_DistancePlan to p, so callers cannot
    ''' change the path through the result. Ties keep the first vertex.
    ''' </summary>
    Public Function PathFindClosestNode(ByRef L As List(Of MOD_RC_Slab.Node3D), ByRef p As MOD_RC_Slab.Node3D) As MOD_RC_Slab.Node3D
        If L Is Nothing Then Return Nothing
        If L.Count = 0 Then Return Nothing
        If L.Count = 1 Then Return L(0).Clone

        Dim d As Double = Node_DistancePlan(L(0), p)
        Dim i0 As Integer = 0

        For i = 1 To L.Count - 1
            Dim dT As Double = Node_DistancePlan(L(i), p)
            If dT < d Then
                d = dT
                i0 = i
            End If
        Next

        Return L(i0).Clone

    End Function
    ''' <summary>
    ''' LXP and LYP are parallel coordinate arrays, and LYP must be at least as long as LXP. Returns
    ''' the index of the nearest point, keeping the first on ties, and returns 0 for a
    ''' single-element array.
    ''' </summary>
    Public Function PathFindClosestPointIndex(ByRef LXP() As Double, ByRef LYP() As Double, ByRef px As Double, ByRef py As Double) As Integer
        If LXP Is Nothing Then Return -1
        If LXP.GetUpperBound(0) = 0 Then Return 0

        Dim d As Double = Math.Sqrt((LXP(0) - px) ^ 2 + (LYP(0) - py) ^ 2)
        Dim i1 As Integer = 0
        For i = 1 To LXP.GetUpperBound(0)
            Dim dT As Double = Math.Sqrt((LXP(i) - px) ^ 2 + (LYP(i) - py) ^ 2)
            If dT < d Then
                d = dT
                i1 = i
            End If
        Next
        Return i1
    End Function
    Public Function Temperature_ConvertFtoC(ByRef tempF As Double) As Double
        Temperature_ConvertFtoC = tempF * 5 / 9
    End Function
    Public Function Temperature_ConvertCtoF(ByRef tempC As Double) As Double
        Temperature_ConvertCtoF = tempC * 9 / 5
    End Function
    ''' <summary>
    ''' The trapezoid integral of Y over [x1, x2] is split into a partial first panel, whole panels
    ''' and a partial last panel. Example: X = Y = 0, 1, 2, 3 with x1 = 0.5, x2 = 2.5, y1 = 0.5 and
    ''' y2 = 2.5 gives 0.375 + 1.5 + 1.125 = 3.0. X must be ascending with x1 ≤ x2. Any error jumps
    ''' to L0 and returns the sum accumulated so far.
    ''' </summary>
    Public Function Integral_Array(ByRef X() As Double, ByRef Y() As Double, ByRef x1 As Double, ByRef x2 As Double) As Double
        'Data are not uniform. Points belonging to X1 can be != X2 . 
        'Find value of the integral of Y from X1 to X2 using Trapez aproximation
        On Error GoTo L0
        Dim nCount As Integer = X.GetUpperBound(0)
        Dim i1 As Integer = Find_StartPointInX(X, x1)
        Dim i2 As Integer = Find_StartPointInX(X, x2)
        Dim y1 As Double
        Dim y2 As Double
        Find_VALatX(X, Y, x1, y1, 0)
        Find_VALatX(X, Y, x2, y2, 0)

        If i1 = i2 Then
            'there is not any data point within the branch X1-X2
            Integral_Array = 0.5 * (x2 - x1) * (y1 + y2)
        Else
            'data points are within the range x1-x2

            'branch x1 to X(i1+1)
            Integral_Array = 0.5 * (X(i1 + 1) - x1) * (y1 + Y(i1 + 1))

            Dim i As Integer
            'branches i1 to I2
            For i = i1 + 1 To i2 - 1
                Integral_Array += 0.5 * (X(i + 1) - X(i)) * (Y(i + 1) + Y(i))
            Next

            ' i2 is the interval holding x2, so the closing panel runs from X(i2) to x2.
            i = i2
            'branch X(i2) to x2
            Integral_Array += 0.5 * (x2 - X(i)) * (y2 + Y(i))
        End If
L0:
    End Function
    ''' <summary>
    ''' Returns the first interval index i with X(i) ≤ xi ≤ X(i+1), or −1 outside the data range. On
    ''' an interior data point, the earlier interval wins: X = 0, 1, 2 with xi = 1 gives 0. X must
    ''' be ascending.
    ''' </summary>
    Public Function Find_StartPointInX(ByRef X() As Double, ByRef xi As Double) As Integer
        Find_StartPointInX = -1
        If xi < X(0) Or xi > X(X.GetUpperBound(0)) Then Exit Function
        For i = 0 To X.GetUpperBound(0) - 1
            If xi >= X(i) And xi <= X(i + 1) Then
                Find_StartPointInX = i
                Exit Function
            End If
        Next
    End Function
    Public Function Find_StartPointInX(ByRef X As List(Of Double), ByRef xi As Double) As Integer
        Find_StartPointInX = -1
        Dim iLast As Integer = X.Count - 1
        If xi < X(0) Or xi > X(iLast) Then Exit Function
        For i = 0 To iLast - 1
            If xi >= X(i) And xi <= X(i + 1) Then
                Find_StartPointInX = i
                Exit Function
            End If
        Next
    End Function
    ''' <summary>
    ''' Returns True once DTime milliseconds have passed since DTstart, and resets DTstart to Now
    ''' through ByRef. Repeated calls therefore fire at most once per interval.
    ''' </summary>
    Public Function TimeFromStartExceedsLimit(ByRef DTstart As DateTime, ByRef DTime As Integer) As Boolean
        If (Now.Subtract(DTstart).TotalMilliseconds >= DTime) Then
            DTstart = Now
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Overwrites the fields of an existing N2 in place, so every holder of that object sees the
    ''' new coordinates. A new node is created only when N2 is Nothing.
    ''' </summary>
    Public Sub Copy_Node3D(ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D)
        If N2 Is Nothing Then N2 = New MOD_RC_Slab.Node3D
        N2.X = N1.X
        N2.Y = N1.Y
        N2.Z = N1.Z
    End Sub
    ''' <summary>
    ''' Unlike the Node3D form, always rebinds the caller's N2 to a fresh node. The object N2
    ''' referred to before is left unchanged.
    ''' </summary>
    Public Sub Copy_Node3D(ByRef N1 As NODE, ByRef N2 As NODE)
        N2 = New NODE(False) With {
            .X = N1.X,
            .Y = N1.Y,
            .Z = N1.Z
        }
    End Sub
    ''' <summary>
    ''' Piecewise-linear interpolation: 0% gives Qlow, 50% gives Qave and 100% gives Qhigh. Values
    ''' outside 0–100 extrapolate. Example: Qlow = 10, Qave = 20, Qhigh = 40 gives 15 at 25% and 30
    ''' at 75%.
    ''' </summary>
    Public Function ReturnValBetweenLowAveHigh(ByRef Qlow As Double, ByRef Qave As Double, ByRef Qhigh As Double, PercFromLow As Double)
        Dim PercFromAv As Double = PercFromLow - 50
        If PercFromAv <= 0 Then
            Return Qave + (Qave - Qlow) * PercFromAv / 50
        Else
            Return Qave + (Qhigh - Qave) * PercFromAv / 50
        End If
    End Function
    ''' <summary>
    ''' L2 is replaced with an independent list of the same values, so later changes to either list
    ''' do not affect the other.
    ''' </summary>
    Public Sub CloneList(ByRef L As List(Of Integer), ByRef L2 As List(Of Integer))
        L2 = New List(Of Integer)
        L2.AddRange(L)
    End Sub
    Public Sub AddValToList(ByRef L As List(Of Integer), ByRef val As Integer)
        L.Add(val)
    End Sub
    ''' <summary>
    ''' Shifts every element of L by val in place. A Nothing or empty list is left as is.
    ''' </summary>
    Public Sub AddValToListValues(ByRef L As List(Of Double), ByRef val As Double)
        If L Is Nothing OrElse L.Count = 0 Then Exit Sub
        For i = 0 To L.Count - 1
            L(i) += val
        Next
    End Sub
    ''' <summary>
    ''' The two zone edge points are built with OffSetNode at THETAdeg + 90, one by +PlusZone and
    ''' one by −MinusZone. Membership is then decided by PointIsWithinStrip using the wall
    ''' direction.
    ''' </summary>
    Public Function PointIsWithinZone(ByRef xWall As Double, ByRef yWall As Double, ByRef THETAdeg As Double, ByRef PlusZone As Double,
                                      ByRef MinusZone As Double, ByRef x1 As Double, ByRef y1 As Double) As Boolean
        'Returns true if (x1,y1) is within the Zone defined by the Wall

        'Find the 2 nodes that specify the rectangular Zone of Influence of the wall
        Dim P1 As MOD_RC_Slab.Node3D = OffSetNode(xWall, yWall, 0, PlusZone, THETAdeg + 90, 0)
        Dim P2 As MOD_RC_Slab.Node3D = OffSetNode(xWall, yWall, 0, -MinusZone, THETAdeg + 90, 0)

        Dim PT As MOD_RC_Slab.Node3D = New MOD_RC_Slab.Node3D
        PT.X = x1
        PT.Y = y1

        'check if point 1 is within strip
        Dim THETArad As Double = RAD(THETAdeg)
        If PointIsWithinStrip(P1, P2, THETArad, PT) Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Compares coordinates after rounding each to iRound decimals, so nearby points within that
    ''' rounding count as equal.
    ''' </summary>
    Public Function PointsMatch(ByRef p1 As Dpoint, ByRef p2 As Dpoint, ByRef iRound As Integer) As Boolean

        If Math.Round(p1.X, iRound) <> Math.Round(p2.X, iRound) Then Return False
        If Math.Round(p1.Y, iRound) <> Math.Round(p2.Y, iRound) Then Return False
        Return True

    End Function
    ''' <summary>
    ''' Shifts the point so (xRef, yRef) becomes the origin, rotates it there and shifts it back
    ''' unless KeepToZeroRef is set. Translating first makes (xRef, yRef) the pivot of the rotation.
    ''' </summary>
    Public Sub TransformCoordinatesXref(ByRef x1 As Double, ByRef y1 As Double, ByRef xRef As Double, ByRef yRef As Double, ByRef THETAdeg As Double, Optional ByVal KeepToZeroRef As Boolean = False)
        'Keeps Point at +xRef origin 0,0
        x1 += -xRef
        y1 += -yRef
        ' The angle passed to Rotate_Coordinates is −RAD(THETAdeg) about (0,0).
        Rotate_Coordinates(x1, y1, 0, 0, -RAD(THETAdeg))
        If KeepToZeroRef = False Then
            x1 += xRef
            y1 += yRef
        End If
    End Sub
    ''' <summary>
    ''' Array form of the same transform, applied to every coordinate pair.
    ''' </summary>
    Public Sub TransformCoordinatesXref(ByRef x1() As Double, ByRef y1() As Double, ByRef xRef As Double, ByRef yRef As Double, ByRef THETAdeg As Double, Optional ByVal KeepToZeroRef As Boolean = False)
        Move_Coordinates(x1, y1, -xRef, -yRef)
        Rotate_CoordinatesMult(x1, y1, 0, 0, -RAD(THETAdeg))
        If KeepToZeroRef = False Then
            Move_Coordinates(x1, y1, xRef, yRef)
        End If
    End Sub
    ''' <summary>
    ''' Node-list forms apply the same shift, rotate and shift-back sequence in place to each node.
    ''' </summary>
    Public Sub TransformCoordinatesXrefNodes(ByRef v As List(Of MOD_RC_Slab.Node3D), ByRef xRef As Double, ByRef yRef As Double, ByRef THETAdeg As Double, Optional ByVal KeepToZeroRef As Boolean = False)
        Move_Coordinates(v, -xRef, -yRef)
        Rotate_CoordinatesMult(v, 0, 0, -RAD(THETAdeg))
        If KeepToZeroRef = False Then
            Move_Coordinates(v, xRef, yRef)
        End If
    End Sub
    Public Sub TransformCoordinatesXrefNodes(ByRef v As List(Of NODE), ByRef xRef As Double, ByRef yRef As Double, ByRef THETAdeg As Double, Optional ByVal KeepToZeroRef As Boolean = False)
        Move_Coordinates(v, -xRef, -yRef)
        Rotate_CoordinatesMult(v, 0, 0, -RAD(THETAdeg))
        If KeepToZeroRef = False Then
            Move_Coordinates(v, xRef, yRef)
        End If
    End Sub
    ''' <summary>
    ''' Builds points on a circle at 64 equal angular steps, leaving Z at its default. A closed path
    ''' has 65 nodes, with the last repeating the first at angle 2π. An open path has 64. Example: r
    ''' = 1 at (0,0) puts node 16 at about (0,1).
    ''' </summary>
    Public Function SetCircularNodePath(ByRef r As Double, ByRef x As Double, ByRef y As Double, ClosePath As Boolean) As List(Of MOD_RC_Slab.Node3D)
        Dim V As New List(Of MOD_RC_Slab.Node3D)
        Dim n As Integer = 64
        If ClosePath = False Then n -= 1
        For i = 0 To n
            Dim THETArad As Double = 2 * Math.PI * i / 64
            V.Add(New MOD_RC_Slab.Node3D With {
            .X = r * Math.Cos(THETArad) + x,
            .Y = r * Math.Sin(THETArad) + y
            })
        Next
        Return V
    End Function

End Module
