''' <summary>
''' Builds an excavation or fill volume as a vertical prism over a project perimeter.
''' addExcavationDKclass copies the perimeter nodes into bottom (xi, yi, zi) and top (xf, yf, zf)
''' lists that share x and y. It takes the bottom level from the base surface and the top from the
''' stage topography or the user level, then caches the plan bounding box and the wall triangles.
''' Every other member reads this shared state, so addExcavationDKclass has to run first. addMesh
''' extrudes the outline into the Gmsh3D mesh, InBoundaryExcavationSurfaces tests triangle centroids
''' against the walls, and the horizontal tests classify plan points by an even-odd ray count built
''' on SegmentsIntersecting.
''' </summary>
Public Class FEextrudedPerimeter3D
    Public xi As New List(Of Double)
    Public yi As New List(Of Double)
    Public zi As New List(Of Double)
    Public xf As New List(Of Double)
    Public yf As New List(Of Double)
    Public zf As New List(Of Double)
    Public sideLocTriangles As New List(Of surfaceTriangle)
    Public type As Integer = type_Horizontal

    Public Const type_Horizontal = 0
    Public ExcavationType As Integer = excavationType_cut
    Public Const excavationType_cut As Integer = 0
    Public Const excavationType_fill As Integer = 1

    ''' <summary>
    ''' Plan bounding box of the perimeter. It is set by addExcavationDKclass and read only by
    ''' withinperimeterHorizontal_OnlyInternal as a quick reject, so it holds nothing useful before
    ''' that call.
    ''' </summary>
    Dim Xmin_ap As Double
    Dim Xmax_ap As Double
    Dim Ymin_ap As Double
    Dim Ymax_ap As Double
    Friend Sub addExcavationDKclass(ByRef project As MOD_3D_Project.Project3D_Deep,
                              ByRef DKsurf As MOD_Surfaces3D.Surface3D, ByRef BaseSurf As FEsurface3D, ByRef stg As Integer)
        ' Every list is cleared first, so calling again for another stage replaces the prism
        ' instead of adding to it. CreateLocationSideTriangles depends on this because it only
        ' appends.
        xi.Clear()
        yi.Clear()
        zi.Clear()
        xf.Clear()
        yf.Clear()
        zf.Clear()
        sideLocTriangles.Clear()

        ExcavationType = excavationType_cut
        ' A surface excavation type of 2 maps to fill; any other value stays cut unless the level
        ' test below applies.
        If DKsurf.ExcavationType = 2 Then
            ExcavationType = excavationType_fill
        End If
        ' Clamps the stage to the last Zuser entry, so later stages reuse the final user level;
        ' e.g. with Zuser(0 to 2) and stg 5, stg1 is 2.
        Dim stg1 As Integer = Math.Min(stg, DKsurf.Zuser.GetUpperBound(0))
        ' A flat base (type 0) lying below the stage level means material is placed upward, so
        ' this also counts as fill.
        If BaseSurf.type = 0 And BaseSurf.Zo < DKsurf.Zuser(stg1) Then
            ExcavationType = excavationType_fill
        End If

        Dim DKstage As MOD_Surfaces3D.TopoStageCollection = DKsurf.ReturnStageTopoForStage(stg)

        For i = 0 To project.Perimeters3D(DKsurf.iPER).PTS.Count - 1
            ' Top and bottom vertices share the node's x and y, so every wall is vertical. The
            ' loop counts PTS but reads N1, so N1 needs at least PTS.Count entries.
            xi.Add(project.NODES(project.Perimeters3D(DKsurf.iPER).N1(i)).X)
            xf.Add(project.NODES(project.Perimeters3D(DKsurf.iPER).N1(i)).X)
            yi.Add(project.NODES(project.Perimeters3D(DKsurf.iPER).N1(i)).Y)
            yf.Add(project.NODES(project.Perimeters3D(DKsurf.iPER).N1(i)).Y)

            ' Flat base: the bottom is at Zo. Base type 1: the bottom is at zmin when the
            ' surface's excavation type is 2 and at zmax otherwise.
            If BaseSurf.type = 0 Then
                zi.Add(BaseSurf.Zo)
            ElseIf BaseSurf.type = 1 Then
                If DKsurf.ExcavationType = 2 Then
                    zi.Add(BaseSurf.zmin)
                Else
                    zi.Add(BaseSurf.zmax)
                End If
            End If

            ' Without stage topography the top is flat at Zuser(stg1). With it, the top follows
            ' the ground sampled at each vertex, so zf can vary around the outline.
            If DKstage Is Nothing Then
                zf.Add(DKsurf.Zuser(stg1))
            Else
                zf.Add(DKstage.GetElevationAtPoint(xi(i), yi(i)))
            End If

        Next

        If DKstage IsNot Nothing Then
            For Each pt In DKstage.TopoPoints.Points
                Mod_Math.PointInPolygon(xi,
                                        yi,
                                        CType(pt, ValriLix.sVector2).x,
                                        CType(pt, ValriLix.sVector2).y)
            Next
        End If

        ' Needs at least one perimeter point, since xi(0) fails on an empty list.
        Xmin_ap = xi(0)
        Xmax_ap = xi(0)
        Ymin_ap = yi(0)
        Ymax_ap = yi(0)
        For i As Integer = 0 To xi.Count - 1
            Xmin_ap = Math.Min(xi(i), Xmin_ap)
            Ymin_ap = Math.Min(yi(i), Ymin_ap)
            Xmax_ap = Math.Max(xi(i), Xmax_ap)
            Ymax_ap = Math.Max(yi(i), Ymax_ap)
        Next
        CreateLocationSideTriangles()
    End Sub

    Sub CreateLocationSideTriangles()
        ' Each edge from i to i+1 becomes a wall quad split into two triangles: (bottom i, bottom
        ' i+1, top i) and (top i, top i+1, bottom i+1). For four points the loop makes six
        ' triangles and the closing edge adds two, eight in all.
        For i As Integer = 0 To xi.Count - 2
            sideLocTriangles.Add(New surfaceTriangle(0,
                                                New surfacePoint(0, xi(i), yi(i), zi(i)),
                                                New surfacePoint(0, xi(i + 1), yi(i + 1), zi(i + 1)),
                                                New surfacePoint(0, xf(i), yf(i), zf(i))))

            sideLocTriangles.Add(New surfaceTriangle(0,
                                                   New surfacePoint(0, xf(i), yf(i), zf(i)),
                                                   New surfacePoint(0, xf(i + 1), yf(i + 1), zf(i + 1)),
                                                   New surfacePoint(0, xi(i + 1), yi(i + 1), zi(i + 1))))

        Next
        ' Closing wall from the last vertex back to the first, split the same way. If the last
        ' point repeats the first, this wall has zero width.
        sideLocTriangles.Add(New surfaceTriangle(0,
                                                 New surfacePoint(0, xi(xi.Count - 1), yi(xi.Count - 1), zi(xi.Count - 1)),
                                                   New surfacePoint(0, xi(0), yi(0), zi(0)),
                                                   New surfacePoint(0, xf(xi.Count - 1), yf(xi.Count - 1), zf(xi.Count - 1))))

        sideLocTriangles.Add(New surfaceTriangle(0,
                                                New surfacePoint(0, xf(xi.Count - 1), yf(xi.Count - 1), zf(xi.Count - 1)),
                                                New surfacePoint(0, xf(0), yf(0), zf(0)),
                                                  New surfacePoint(0, xi(0), yi(0), zi(0))))
    End Sub

    ''' <summary>
    ''' True when every top level equals its bottom level exactly, with no tolerance, meaning the
    ''' prism has no height. Empty lists also give True.
    ''' </summary>
    Function IgnoreExc_sameZ() As Boolean
        For i As Integer = 0 To zf.Count - 1
            If zf(i) <> zi(i) Then
                Return False
            End If
        Next
        Return True
    End Function

    Sub addMesh(ByRef mesh3d As Gmsh3D)

        ' The plan outline is copied out of the lists into arrays for addExtrudedPolygon.
        Dim xiP(xi.Count - 1) As Double
        Dim yiP(yi.Count - 1) As Double

        For i = 0 To xi.Count - 1
            xiP(i) = xi(i)
            yiP(i) = yi(i)
        Next


        ' A zero-height prism is skipped. The extrusion runs from zi(0) to zf(0), so a top that
        ' follows topography is meshed flat at the first vertex's level.
        If IgnoreExc_sameZ() = False Then
            mesh3d.addExtrudedPolygon(xiP, yiP,
                                      0, 0, zi(0),
                                      0, 0, zf(0))
        End If
    End Sub

    ''' <summary>
    ''' True when withinTriangle accepts the triangle's centroid for any wall triangle. An empty
    ''' wall list gives False.
    ''' </summary>
    Function InBoundaryExcavationSurfaces(ByRef triangle As FElinearTriangle3D) As Boolean
        For i = 0 To sideLocTriangles.Count - 1
            If sideLocTriangles(i).withinTriangle(triangle.xc, triangle.yc, triangle.zc) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Accepts only points on the bottom plane: z must be within 1e-8 of zi(0), and then the plan
    ''' test decides. The result is late-bound Object.
    ''' </summary>
    Public Function InInitialPerimeter(ByRef xp As Double, ByRef yp As Double, ByRef zp As Double)
        If type = type_Horizontal Then
            If Math.Abs(zp - zi(0)) < 0.00000001 Then
                Return withinperimeterHorizontal(xp, yp)
            Else
                Return False
            End If
        End If
    End Function

    Function withinperimeterHorizontal(ByVal xo As Double, ByVal yo As Double) As Boolean
        Dim xmax As Double = -1000000
        Dim ymax As Double = -1000000
        For i = 0 To xi.Count - 1
            xmax = Math.Max(xmax, xi(i))
            ymax = Math.Max(ymax, yi(i))
        Next

        Dim number_intersections As Integer = 0
        ' Pushes the ray's far end past the outline's largest x and y. For example, xmax 100 and
        ' ymax 50 give (117, 53.15), and xmax -10 gives TOO -8.3, which is still beyond. A value
        ' within 0.001 of zero becomes 1, which keeps the end past a near-zero maximum.
        Dim TOO As Double = xmax + Math.Abs(0.17 * xmax)
        If Math.Abs(TOO) <= 0.001 Then TOO = 1.0#
        Dim DELTAO As Double = ymax + Math.Abs(0.063 * ymax)
        If Math.Abs(DELTAO) <= 0.001 Then DELTAO = 1.0#
        'STP1----draw segments between pt_i and pt_i+1 and find if they intersect with the boundary segments
        'first draw the segment between the two points
        For i = 0 To xi.Count - 2
            'STP2 compare this segment if it intersects any of the boundary segments
            Dim segexc As Object = SegmentsIntersecting(New MeshSegment(New MeshNode(0, xi(i), yi(i), 0), New MeshNode(0, xi(i + 1), yi(i + 1), 0)), New MeshSegment(New MeshNode(0, TOO, DELTAO, 0), New MeshNode(0, xo, yo, 0)))
            ' Collinear contact and an end touch with (xo, yo) on the edge return True at once, so
            ' a point on the outline counts as inside; a ray through a vertex is counted by RayHit.
            Dim touch As Integer = FEhelix3D.RayHit(segexc, xi(i), yi(i), xi(i + 1), yi(i + 1), xo, yo, TOO, DELTAO)
            If touch < 0 Then Return True
            number_intersections += touch
        Next

        ' Closing edge from the last vertex to the first, tested like the others.
        Dim segexc2 As Object = SegmentsIntersecting(New MeshSegment(New MeshNode(0, xi(xi.Count - 1), yi(xi.Count - 1), 0), New MeshNode(0, xi(0), yi(0), 0)), New MeshSegment(New MeshNode(0, TOO, DELTAO, 0), New MeshNode(0, xo, yo, 0)))
        Dim touch2 As Integer = FEhelix3D.RayHit(segexc2, xi(xi.Count - 1), yi(xi.Count - 1), xi(0), yi(0), xo, yo, TOO, DELTAO)
        If touch2 < 0 Then Return True
        number_intersections += touch2

        ' Even-odd rule: an odd number of counted crossings puts (xo, yo) inside. A point in the
        ' middle of a square crosses one edge; a point beyond the outline crosses none or two.
        If number_intersections Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Same ray test as withinperimeterHorizontal, but it returns 0 outside, 1 inside and 2 on the
    ''' outline. It first rejects points outside the cached bounding box; a point on the box edge
    ''' still reaches the ray test.
    ''' </summary>
    Public Function withinperimeterHorizontal_OnlyInternal(ByVal xo As Double, ByVal yo As Double) As Integer
        If xo < Xmin_ap Then Return 0
        If xo > Xmax_ap Then Return 0
        If yo < Ymin_ap Then Return 0
        If yo > Ymax_ap Then Return 0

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
            If touch < 0 Then Return 2
            number_intersections += touch
        Next

        Dim segexc2 As Object = SegmentsIntersecting(New MeshSegment(New MeshNode(0, xi(xi.Count - 1), yi(xi.Count - 1), 0), New MeshNode(0, xi(0), yi(0), 0)), New MeshSegment(New MeshNode(0, TOO, DELTAO, 0), New MeshNode(0, xo, yo, 0)))
        Dim touch2 As Integer = FEhelix3D.RayHit(segexc2, xi(xi.Count - 1), yi(xi.Count - 1), xi(0), yi(0), xo, yo, TOO, DELTAO)
        If touch2 < 0 Then Return 2
        number_intersections += touch2

        If number_intersections Mod 2 = 0 Then
            Return 0
        Else
            Return 1
        End If
    End Function


    ''' <summary>
    ''' True only when zp is strictly above the first vertex's top level zf(0), so an equal z counts
    ''' as not above. Any type other than horizontal falls through to the default False.
    ''' </summary>
    Function pointaboveSurface(ByRef xp As Double, ByRef yp As Double, ByRef zp As Double) As Boolean
        If type = type_Horizontal Then
            If zp > zf(0) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Classifies two 2D segments by the first element of the returned array: 0 none, 1 collinear
    ''' and overlapping, 2 meeting at an endpoint, 3 crossing, followed by the crossing x and y.
    ''' Callers read element 0, and for code 2 also elements 1 and 2 (which end touches), never the
    ''' crossing x and y.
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

        ' u and v are the directions of the two segments, and w runs from P1 to P3.
        Dim u As New MeshNode(0, P2.x - P1.x, P2.y - P1.y, 0)
        Dim v As New MeshNode(0, P4.x - P3.x, P4.y - P3.y, 0)
        Dim w As New MeshNode(0, P3.x - P1.x, P3.y - P1.y, 0)
        ' D is zero for parallel directions. When sI is also zero, P3 lies on seg1's line, so the
        ' segments are collinear.
        Dim D As Double = cross2D(u, v)
        Dim sI As Double = cross2D(w, u)
        Dim tI As Double = cross2D(w, v)
        ' Identical segments, in the same or reverse order, report no intersection; e.g.
        ' (0,0)-(1,0) against (1,0)-(0,0) gives {0}, not the collinear code 1.
        If P1.x = P4.x And P1.y = P4.y And P2.x = P3.x And P2.y = P3.y Then
            Return New Integer() {0}
        End If
        If P1.x = P3.x And P1.y = P3.y And P2.x = P4.x And P2.y = P4.y Then
            Return New Integer() {0}
        End If

        '       PARALLEL LINES OR IDENTICAL
        If Math.Abs(D) <= tol And Math.Abs(sI) <= tol Then
            ' Collinear segments with disjoint x or y extents give 0. Otherwise they give 1, which
            ' includes segments that only share an endpoint.
            If Math.Max(P1.x, P2.x) < Math.Min(P3.x, P4.x) Or Math.Max(P3.x, P4.x) < Math.Min(P1.x, P2.x) Or Math.Max(P1.y, P2.y) < Math.Min(P3.y, P4.y) Or Math.Max(P3.y, P4.y) < Math.Min(P1.y, P2.y) Then Return New Integer() {0}
            Return New Integer() {1}
        ElseIf Math.Abs(D) <= tol And sI <> 0.0 Then
            Return New Integer() {0}
        End If

        ' Solving P1 + s·u = P3 + t·v, sI_ratio is the position along seg1 and tI_ratio the
        ' position along seg2. Each is 0 at the segment's first node and 1 at its second.
        Dim sI_ratio As Double = tI / D
        Dim tI_ratio As Double = sI / D
        ' Rounding to 8 places lets an end contact blurred by floating error, such as 0.999999999,
        ' still compare equal to 1.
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

    ''' <summary>
    ''' Late-bound z-component of the 2D cross product; e.g. u (1, 0) and v (0, 1) give 1, and the
    ''' reverse order gives -1.
    ''' </summary>
    Function cross2D(ByVal u As Object, ByVal v As Object) As Object
        Return u.x * v.y - u.y * v.x
    End Function

End Class
