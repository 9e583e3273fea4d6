''' <summary>
''' Planar outline given by vertex arrays, with its centroid and the plane through its first three
''' points.
''' </summary>
Public Class FEperimeter3D
    Public xi() As Double
    Public yi() As Double
    Public zi() As Double
    Public xc As Double
    Public yc As Double
    Public zc As Double
    Public Plane As New FEplane3D
    ''' <summary>
    ''' Keeps the caller's arrays by reference, not copies, so later changes to them show here. At
    ''' least three points are needed for the plane.
    ''' </summary>
    Sub New(ByRef xi() As Double, ByRef yi() As Double, ByRef zi() As Double)
        Me.xi = xi
        Me.yi = yi
        Me.zi = zi
        ' Averages all but the last point, dividing by the upper bound. For a closed square
        ' (0,0),(2,0),(2,2),(0,2),(0,0) the upper bound is 4 and xc = (0+2+2+0)/4 = 1.
        For i = 0 To xi.GetUpperBound(0) - 1
            xc += xi(i) / xi.GetUpperBound(0)
            yc += yi(i) / xi.GetUpperBound(0)
            zc += zi(i) / xi.GetUpperBound(0)
        Next
        Plane = New FEplane3D(xi(0), yi(0), zi(0),
                          xi(1), yi(1), zi(1),
                          xi(2), yi(2), zi(2))
    End Sub
    Sub addMesh(ByRef mesh3d As Gmsh3D)
        mesh3d.addplanarSurfaceMultiPoints(xi, yi, zi)
    End Sub


    ''' <summary>
    ''' Even-odd ray test: the ray runs from (xo, yo) to a point right of every vertex. A point on
    ''' the outline returns True; a ray through a vertex is counted by FEhelix3D.RayHit.
    ''' </summary>
    Function withinperimeterHorizontal(ByVal xo As Double, ByVal yo As Double) As Boolean
        Dim xmax As Double = -1000000
        Dim ymax As Double = -1000000
        For i = 0 To xi.Count - 1
            xmax = Math.Max(xmax, xi(i))
            ymax = Math.Max(ymax, yi(i))
        Next

        Dim number_intersections As Integer = 0
        Dim TOO As Double = xmax + Math.Abs(0.17 * xmax)
        If Math.Abs(TOO) <= 0.001 Then TOO = 1.0#
        Dim DELTAO As Double = ymax + Math.Abs(0.063 * ymax)
        If Math.Abs(DELTAO) <= 0.001 Then DELTAO = 1.0#
        'STP1----draw segments between pt_i and pt_i+1 and find if they intersect with the boundary segments
        'first draw the segment between the two points
        For i = 0 To xi.Count - 2
            'STP2 compare this segment if it intersects any of the boundary segments
            Dim segexc As Object = SegmentsIntersecting(New MeshSegment(New MeshNode(0, xi(i), yi(i), 0), New MeshNode(0, xi(i + 1), yi(i + 1), 0)), New MeshSegment(New MeshNode(0, TOO, DELTAO, 0), New MeshNode(0, xo, yo, 0)))
            Dim touch As Integer = FEhelix3D.RayHit(segexc, xi(i), yi(i), xi(i + 1), yi(i + 1), xo, yo, TOO, DELTAO)
            If touch < 0 Then Return True
            number_intersections += touch
        Next

        Dim segexc2 As Object = SegmentsIntersecting(New MeshSegment(New MeshNode(0, xi(xi.Count - 1), yi(xi.Count - 1), 0), New MeshNode(0, xi(0), yi(0), 0)), New MeshSegment(New MeshNode(0, TOO, DELTAO, 0), New MeshNode(0, xo, yo, 0)))
        Dim touch2 As Integer = FEhelix3D.RayHit(segexc2, xi(xi.Count - 1), yi(xi.Count - 1), xi(0), yi(0), xo, yo, TOO, DELTAO)
        If Not (xi(xi.Count - 1) = xi(0) And yi(xi.Count - 1) = yi(0)) AndAlso touch2 < 0 Then
            Return True
        ElseIf touch2 > 0 Then
            number_intersections += touch2
        End If

        If number_intersections Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Classifies two segments by element 0 of the result: 0 none, 1 collinear and overlapping, 2
    ''' endpoint contact, 3 crossing, followed by its rounded x and y.
    ''' </summary>
    Function SegmentsIntersecting(ByVal seg1 As MeshSegment, ByVal seg2 As MeshSegment)
        'tolerance Dim
        Dim tol As Double = 0.0000001
        'A segment from P1 to P2
        Dim P1 As MeshNode = seg1.n1
        Dim P2 As MeshNode = seg1.n2
        'and segment from P3 to P4
        Dim P3 As MeshNode = seg2.n1
        Dim P4 As MeshNode = seg2.n2

        Dim u As New MeshNode(0, P2.x - P1.x, P2.y - P1.y, 0)
        Dim v As New MeshNode(0, P4.x - P3.x, P4.y - P3.y, 0)
        Dim w As New MeshNode(0, P3.x - P1.x, P3.y - P1.y, 0)
        Dim D As Double = cross2D(u, v)
        Dim sI As Double = cross2D(w, u)
        Dim tI As Double = cross2D(w, v)
        If P1.x = P4.x And P1.y = P4.y And P2.x = P3.x And P2.y = P3.y Then
            Return New Integer() {0}
        End If
        If P1.x = P3.x And P1.y = P3.y And P2.x = P4.x And P2.y = P4.y Then
            Return New Integer() {0}
        End If

        '       PARALLEL LINES OR IDENTICAL
        If Math.Abs(D) <= tol And Math.Abs(sI) <= tol Then
            If Math.Max(P1.x, P2.x) < Math.Min(P3.x, P4.x) Or Math.Max(P3.x, P4.x) < Math.Min(P1.x, P2.x) Or Math.Max(P1.y, P2.y) < Math.Min(P3.y, P4.y) Or Math.Max(P3.y, P4.y) < Math.Min(P1.y, P2.y) Then Return New Integer() {0}
            Return New Integer() {1}
        ElseIf Math.Abs(D) <= tol And sI <> 0.0 Then
            Return New Integer() {0}
        End If

        ' sI_ratio is the parameter along seg1 and tI_ratio the one along seg2. Here abs(D) > tol,
        ' so the division is defined.
        Dim sI_ratio As Double = tI / D
        Dim tI_ratio As Double = sI / D
        sI_ratio = Math.Round(sI_ratio, 8)
        tI_ratio = Math.Round(tI_ratio, 8)
        If (sI_ratio = 1.0 Or sI_ratio = 0.0) And (tI_ratio = 1.0 Or tI_ratio = 0.0) Then
            Return New Integer() {2}
        ElseIf sI_ratio = 1.0 And (tI_ratio > 0 And tI_ratio < 1.0) Then
            Return New Integer() {2, 2, 2}
        ElseIf sI_ratio = 0.0 And (tI_ratio > 0 And tI_ratio < 1.0) Then
            Return New Integer() {2, 2, 1}
        ElseIf tI_ratio = 1.0 And (sI_ratio > 0 And sI_ratio < 1.0) Then
            Return New Integer() {2, 1, 2}
        ElseIf tI_ratio = 0.0 And (sI_ratio > 0 And sI_ratio < 1.0) Then
            Return New Integer() {2, 1, 1}
        ElseIf D <> 0.0 And (sI_ratio >= 0.0 And sI_ratio <= 1.0) And (tI_ratio >= 0.0 And tI_ratio <= 1.0) Then
            '         SEGMENTS INTERSECTING AT A POINT
            Return New Double() {3, Math.Round(P1.x + sI_ratio * u.x, 8), Math.Round(P1.y + sI_ratio * u.y, 8)}
        Else
            Return New Integer() {0}
        End If
    End Function

    Function cross2D(ByVal u As Object, ByVal v As Object) As Object
        Return u.x * v.y - u.y * v.x
    End Function
End Class
