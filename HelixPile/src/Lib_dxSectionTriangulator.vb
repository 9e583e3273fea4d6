' The maker's section triangulator (dxSectionTriangulator) as this program calls it in-process:
' the generator and DTM classes are CalnotoCad's own deepSectionGenerator and sDtmLite.
Imports HelixPile.CalnotoCad

Namespace Global.dxSectionTriangulator.CalnotoCadExtras

    ''' <summary>Triangulates a section generator's points into a DTM without user interaction.</summary>
    Public Class TriangulatorConnector

        ''' <summary>
        ''' Delaunay triangulation (Bowyer-Watson) of the generator's points; coincident points are
        ''' taken once. When outerBound has three or more vertices, triangles whose centroid lies
        ''' outside it are dropped. With fewer than three points in pointArray the outerBound
        ''' vertices are used. Vertex ids are list positions and names are the point names.
        ''' Returns Nothing when fewer than three distinct points remain.
        ''' </summary>
        Public Function TriangulateUnattended(ByVal gen As deepSectionGenerator) As sDtmLite
            Dim pts As New List(Of sDtmVertexL)
            Dim seen As New HashSet(Of String)
            Dim add = Sub(x As Double, y As Double, z As Double, name As String)
                          If seen.Add(Math.Round(x, 6) & ";" & Math.Round(y, 6)) Then pts.Add(New sDtmVertexL With {.x = x, .y = y, .z = z, .name = name})
                      End Sub
            For Each p In gen.pointArray
                If p IsNot Nothing AndAlso p.position IsNot Nothing Then add(p.position.x, p.position.y, p.position.z, p.name)
            Next
            Dim bound As List(Of sPolylineVertexType) = If(gen.outerBound IsNot Nothing, gen.outerBound.vertex, Nothing)
            If pts.Count < 3 AndAlso bound IsNot Nothing Then
                For Each v In bound
                    add(v.x, v.y, v.z, "")
                Next
            End If
            If pts.Count < 3 Then Return Nothing

            Dim dtm As New sDtmLite
            For i = 0 To pts.Count - 1
                pts(i).id = i
                dtm.vertexList.Add(pts(i))
            Next
            For Each t In Delaunay(pts)
                If bound IsNot Nothing AndAlso bound.Count >= 3 Then
                    Dim cx = (pts(t(0)).x + pts(t(1)).x + pts(t(2)).x) / 3, cy = (pts(t(0)).y + pts(t(1)).y + pts(t(2)).y) / 3
                    If Not Inside(bound, cx, cy) Then Continue For
                End If
                dtm.triangleList.Add(New sDtmTriangleL With {.v0 = t(0), .v1 = t(1), .v2 = t(2), .id = dtm.triangleList.Count})
            Next
            dtm.initialize()
            Return dtm
        End Function

        ''' <summary>Counter-clockwise index triples of the Delaunay triangles of the points.</summary>
        Private Shared Function Delaunay(pts As List(Of sDtmVertexL)) As List(Of Integer())
            Dim n = pts.Count
            Dim xs As New List(Of Double), ys As New List(Of Double)
            For Each p In pts
                xs.Add(p.x) : ys.Add(p.y)
            Next
            Dim minX = xs.Min, minY = ys.Min, d = Math.Max(xs.Max - minX, ys.Max - minY) + 1
            Dim midX = minX + d / 2, midY = minY + d / 2
            ' Super triangle corners as indices n, n+1, n+2.
            xs.AddRange({midX - 20 * d, midX, midX + 20 * d}) : ys.AddRange({midY - d, midY + 20 * d, midY - d})
            Dim tris As New List(Of Integer()) From {New Integer() {n, n + 2, n + 1}}
            For i = 0 To n - 1
                Dim bad = tris.Where(Function(t) InCircle(xs, ys, t, xs(i), ys(i))).ToList()
                ' Edges of the cavity: those belonging to exactly one bad triangle.
                Dim edges As New List(Of Integer())
                For Each t In bad
                    For k = 0 To 2
                        Dim a = t(k), b = t((k + 1) Mod 3)
                        Dim shared_ = bad.Any(Function(u) u IsNot t AndAlso u.Contains(a) AndAlso u.Contains(b))
                        If Not shared_ Then edges.Add({a, b})
                    Next
                Next
                For Each t In bad
                    tris.Remove(t)
                Next
                For Each e As Integer() In edges
                    tris.Add(Ccw(xs, ys, e(0), e(1), i))
                Next
            Next
            Return tris.Where(Function(t) t.All(Function(v) v < n)).ToList()
        End Function

        Private Shared Function Ccw(xs As List(Of Double), ys As List(Of Double), a As Integer, b As Integer, c As Integer) As Integer()
            Dim cross = (xs(b) - xs(a)) * (ys(c) - ys(a)) - (ys(b) - ys(a)) * (xs(c) - xs(a))
            Return If(cross >= 0, New Integer() {a, b, c}, New Integer() {a, c, b})
        End Function

        Private Shared Function InCircle(xs As List(Of Double), ys As List(Of Double), t As Integer(), px As Double, py As Double) As Boolean
            Dim ax = xs(t(0)) - px, ay = ys(t(0)) - py, bx = xs(t(1)) - px, by = ys(t(1)) - py, cx = xs(t(2)) - px, cy = ys(t(2)) - py
            Return (ax * ax + ay * ay) * (bx * cy - cx * by) - (bx * bx + by * by) * (ax * cy - cx * ay) + (cx * cx + cy * cy) * (ax * by - bx * ay) > 0
        End Function

        Private Shared Function Inside(poly As List(Of sPolylineVertexType), x As Double, y As Double) As Boolean
            Dim c As Boolean = False
            Dim j = poly.Count - 1
            For i = 0 To poly.Count - 1
                If (poly(i).y > y) <> (poly(j).y > y) AndAlso x < (poly(j).x - poly(i).x) * (y - poly(i).y) / (poly(j).y - poly(i).y) + poly(i).x Then c = Not c
                j = i
            Next
            Return c
        End Function

    End Class

End Namespace
