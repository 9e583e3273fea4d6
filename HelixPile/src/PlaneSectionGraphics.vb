' Cuts the tetrahedral soil mesh with an axis-aligned plane (x, y or z equal to v_ct) and turns
' each element's cross-section into triangles for drawing. createTriangles picks a per-axis loop
' from PLaneType. That loop filters elements by bounding box, gathers edge and vertex intersection
' points, and splits them into one or two PlaneSectionTriangle objects with barycentric weights in
' the element; soil colors follow. The updateGraphics overloads refresh the triangles plainly or
' with nodal values mapped to color-bar positions, and renderGraphics draws them. Each pass skips
' elements inactive at the given stage.
Imports MOD_3D_Project


Imports System.Math

Public Class PlaneSectionGraphics
    ''' <summary>
    ''' Expected to hold one of the three constants below; with any other value createTriangles
    ''' neither clears nor rebuilds PlaneTriangles and only recolors what is already there.
    ''' </summary>
    Public PLaneType As Integer '0 plano xct, 1 plano yct, 2 plano zct
    ''' <summary>
    ''' Valor de x,y,z de corte
    ''' </summary>

    Public v_ct As Double = 0
    ''' <summary>
    ''' Rebuilt by each createTriangles call; every triangle keeps the 1-based id of the element it
    ''' was cut from, which later passes use to look up the element and its stage activity.
    ''' </summary>
    Public PlaneTriangles As New List(Of PlaneSectionTriangle)
    Public Const PlaneType_xct As Integer = 0
    Public Const PlaneType_yct As Integer = 1
    Public Const PlaneType_zct As Integer = 2
    Public Sub New(ByRef planetype As Integer, ByRef v_ct As Double)
        Me.PLaneType = planetype
        Me.v_ct = v_ct
    End Sub

    ''' <summary>
    ''' Dispatches on PLaneType, then overwrites every triangle's color with its soil color,
    ''' replacing the yellow, blue or red set by addTrianglesfromIntersections.
    ''' </summary>
    Friend Sub createTriangles(ByRef soilElements As List(Of FEquadTetrahedral3D), ByRef project As Project3D_Deep)

        If Me.PLaneType = PlaneType_xct Then
            createTriangles_xct(soilElements)
        ElseIf PLaneType = PlaneType_yct Then

            createTriangles_Yct(soilElements)

        ElseIf PLaneType = PlaneType_zct Then
            createTriangles_Zct(soilElements)

        End If

        For i = 0 To PlaneTriangles.Count - 1
            ' eleid is 1-based, so eleid - 1 indexes soilElements; the element's matId is shifted
            ' by one to index project.Soils.
            PlaneTriangles(i).color = project.Soils(soilElements(PlaneTriangles(i).eleid - 1).matId + 1).Color
        Next
    End Sub

    Public Sub createTriangles_xct(ByRef soilElements As List(Of FEquadTetrahedral3D))

        PlaneTriangles.Clear()
        For i = 0 To soilElements.Count - 1
            ' Inclusive bounds keep elements that only touch the plane at a face, edge or vertex;
            ' those produce fewer than three points and so add no triangle.
            If v_ct <= soilElements(i).Xmax Then
                If v_ct >= soilElements(i).Xmin Then
                    addTrianglesfromIntersections(GetVerticeIntersections_xct(soilElements(i)), soilElements(i))
                End If
            End If
        Next
    End Sub

    Public Sub createTriangles_Yct(ByRef soilElements As List(Of FEquadTetrahedral3D))

        PlaneTriangles.Clear()
        For i = 0 To soilElements.Count - 1
            If v_ct <= soilElements(i).Ymax Then
                If v_ct >= soilElements(i).Ymin Then
                    addTrianglesfromIntersections(GetVerticeIntersections_Yct(soilElements(i)), soilElements(i))
                End If
            End If
        Next
    End Sub

    Public Sub createTriangles_Zct(ByRef soilElements As List(Of FEquadTetrahedral3D))

        PlaneTriangles.Clear()
        For i = 0 To soilElements.Count - 1
            If v_ct <= soilElements(i).Zmax Then
                If v_ct >= soilElements(i).Zmin Then
                    addTrianglesfromIntersections(GetVerticeIntersections_Zct(soilElements(i)), soilElements(i))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Edges use strict inequalities, so an edge counts only when the plane passes strictly between
    ''' its endpoints; a vertex exactly on the plane is added once by the checks at the end, never
    ''' also by an edge. A two-two split of the vertices yields four edge points, a one-three split
    ''' three. Points come out in edge order N1N2, N1N3, N1N4, N2N3, N2N4, N3N4, which for four
    ''' points is not necessarily their order around the cut.
    ''' </summary>
    Public Function GetVerticeIntersections_xct(ByRef ele As FEquadTetrahedral3D) As List(Of surfacePoint)
        Dim Points As New List(Of surfacePoint)
        If v_ct > Math.Min(ele.N1.x, ele.N2.x) Then
            If v_ct < Math.Max(ele.N1.x, ele.N2.x) Then
                Points.Add(intersectionLinePlane_Xct(ele.N1, ele.N2))
            End If
        End If

        If v_ct > Math.Min(ele.N1.x, ele.N3.x) Then
            If v_ct < Math.Max(ele.N1.x, ele.N3.x) Then
                Points.Add(intersectionLinePlane_Xct(ele.N1, ele.N3))
            End If
        End If

        If v_ct > Math.Min(ele.N1.x, ele.N4.x) Then
            If v_ct < Math.Max(ele.N1.x, ele.N4.x) Then
                Points.Add(intersectionLinePlane_Xct(ele.N1, ele.N4))
            End If
        End If

        If v_ct > Math.Min(ele.N2.x, ele.N3.x) Then
            If v_ct < Math.Max(ele.N2.x, ele.N3.x) Then
                Points.Add(intersectionLinePlane_Xct(ele.N2, ele.N3))
            End If
        End If

        If v_ct > Math.Min(ele.N2.x, ele.N4.x) Then
            If v_ct < Math.Max(ele.N2.x, ele.N4.x) Then
                Points.Add(intersectionLinePlane_Xct(ele.N2, ele.N4))
            End If
        End If

        If v_ct > Math.Min(ele.N3.x, ele.N4.x) Then
            If v_ct < Math.Max(ele.N3.x, ele.N4.x) Then
                Points.Add(intersectionLinePlane_Xct(ele.N3, ele.N4))
            End If
        End If

        'verificar si el plano coincide con algunos de los vertices
        If v_ct = ele.N1.x Then
            Points.Add(New surfacePoint(0, ele.N1.x, ele.N1.y, ele.N1.z))
        End If

        If v_ct = ele.N2.x Then
            Points.Add(New surfacePoint(0, ele.N2.x, ele.N2.y, ele.N2.z))
        End If

        If v_ct = ele.N3.x Then
            Points.Add(New surfacePoint(0, ele.N3.x, ele.N3.y, ele.N3.z))
        End If

        If v_ct = ele.N4.x Then
            Points.Add(New surfacePoint(0, ele.N4.x, ele.N4.y, ele.N4.z))
        End If
        Return Points
    End Function

    ''' <summary>
    ''' Same edge and vertex tests as GetVerticeIntersections_xct, using the y coordinate.
    ''' </summary>
    Public Function GetVerticeIntersections_Yct(ByRef ele As FEquadTetrahedral3D) As List(Of surfacePoint)
        Dim Points As New List(Of surfacePoint)
        If v_ct > Math.Min(ele.N1.y, ele.N2.y) Then
            If v_ct < Math.Max(ele.N1.y, ele.N2.y) Then
                Points.Add(intersectionLinePlane_Yct(ele.N1, ele.N2))
            End If
        End If

        If v_ct > Math.Min(ele.N1.y, ele.N3.y) Then
            If v_ct < Math.Max(ele.N1.y, ele.N3.y) Then
                Points.Add(intersectionLinePlane_Yct(ele.N1, ele.N3))
            End If
        End If

        If v_ct > Math.Min(ele.N1.y, ele.N4.y) Then
            If v_ct < Math.Max(ele.N1.y, ele.N4.y) Then
                Points.Add(intersectionLinePlane_Yct(ele.N1, ele.N4))
            End If
        End If

        If v_ct > Math.Min(ele.N2.y, ele.N3.y) Then
            If v_ct < Math.Max(ele.N2.y, ele.N3.y) Then
                Points.Add(intersectionLinePlane_Yct(ele.N2, ele.N3))
            End If
        End If

        If v_ct > Math.Min(ele.N2.y, ele.N4.y) Then
            If v_ct < Math.Max(ele.N2.y, ele.N4.y) Then
                Points.Add(intersectionLinePlane_Yct(ele.N2, ele.N4))
            End If
        End If

        If v_ct > Math.Min(ele.N3.y, ele.N4.y) Then
            If v_ct < Math.Max(ele.N3.y, ele.N4.y) Then
                Points.Add(intersectionLinePlane_Yct(ele.N3, ele.N4))
            End If
        End If


        'verificar si el plano coincide con algunos de los vertices
        If v_ct = ele.N1.y Then
            Points.Add(New surfacePoint(0, ele.N1.x, ele.N1.y, ele.N1.z))
        End If

        If v_ct = ele.N2.y Then
            Points.Add(New surfacePoint(0, ele.N2.x, ele.N2.y, ele.N2.z))
        End If

        If v_ct = ele.N3.y Then
            Points.Add(New surfacePoint(0, ele.N3.x, ele.N3.y, ele.N3.z))
        End If

        If v_ct = ele.N4.y Then
            Points.Add(New surfacePoint(0, ele.N4.x, ele.N4.y, ele.N4.z))
        End If


        Return Points
    End Function

    ''' <summary>
    ''' Same edge and vertex tests as GetVerticeIntersections_xct, using the z coordinate.
    ''' </summary>
    Public Function GetVerticeIntersections_Zct(ByRef ele As FEquadTetrahedral3D) As List(Of surfacePoint)
        Dim Points As New List(Of surfacePoint)
        If v_ct > Math.Min(ele.N1.z, ele.N2.z) Then
            If v_ct < Math.Max(ele.N1.z, ele.N2.z) Then
                Points.Add(intersectionLinePlane_Zct(ele.N1, ele.N2))
            End If
        End If

        If v_ct > Math.Min(ele.N1.z, ele.N3.z) Then
            If v_ct < Math.Max(ele.N1.z, ele.N3.z) Then
                Points.Add(intersectionLinePlane_Zct(ele.N1, ele.N3))
            End If
        End If

        If v_ct > Math.Min(ele.N1.z, ele.N4.z) Then
            If v_ct < Math.Max(ele.N1.z, ele.N4.z) Then
                Points.Add(intersectionLinePlane_Zct(ele.N1, ele.N4))
            End If
        End If

        If v_ct > Math.Min(ele.N2.z, ele.N3.z) Then
            If v_ct < Math.Max(ele.N2.z, ele.N3.z) Then
                Points.Add(intersectionLinePlane_Zct(ele.N2, ele.N3))
            End If
        End If

        If v_ct > Math.Min(ele.N2.z, ele.N4.z) Then
            If v_ct < Math.Max(ele.N2.z, ele.N4.z) Then
                Points.Add(intersectionLinePlane_Zct(ele.N2, ele.N4))
            End If
        End If

        If v_ct > Math.Min(ele.N3.z, ele.N4.z) Then
            If v_ct < Math.Max(ele.N3.z, ele.N4.z) Then
                Points.Add(intersectionLinePlane_Zct(ele.N3, ele.N4))
            End If
        End If

        'verificar si el plano coincide con algunos de los vertices
        If v_ct = ele.N1.z Then
            Points.Add(New surfacePoint(0, ele.N1.x, ele.N1.y, ele.N1.z))
        End If

        If v_ct = ele.N2.z Then
            Points.Add(New surfacePoint(0, ele.N2.x, ele.N2.y, ele.N2.z))
        End If

        If v_ct = ele.N3.z Then
            Points.Add(New surfacePoint(0, ele.N3.x, ele.N3.y, ele.N3.z))
        End If

        If v_ct = ele.N4.z Then
            Points.Add(New surfacePoint(0, ele.N4.x, ele.N4.y, ele.N4.z))
        End If
        Return Points
    End Function

    ''' <summary>
    ''' Three points make one triangle, four points a quadrilateral split into two triangles; any
    ''' other count adds nothing. Each corner gets barycentric weights in the element so that
    ''' updateGraphics can later interpolate nodal values there.
    ''' </summary>
    Public Sub addTrianglesfromIntersections(ByRef intersecpoints As List(Of surfacePoint), ByRef ele As FEquadTetrahedral3D)

        'coordenadas barycentricas
        If intersecpoints.Count = 3 Then

            Dim w1 As Double() = ele.getBarycentric(intersecpoints(0).x, intersecpoints(0).y, intersecpoints(0).z)
            Dim w2 As Double() = ele.getBarycentric(intersecpoints(1).x, intersecpoints(1).y, intersecpoints(1).z)
            Dim w3 As Double() = ele.getBarycentric(intersecpoints(2).x, intersecpoints(2).y, intersecpoints(2).z)

            PlaneTriangles.Add(New PlaneSectionTriangle(ele.eleId, intersecpoints(0), intersecpoints(1), intersecpoints(2), w1, w2, w3))

        ElseIf intersecpoints.Count = 4 Then
            'determinar orientacion
            Dim w1 As Double() = ele.getBarycentric(intersecpoints(0).x, intersecpoints(0).y, intersecpoints(0).z)
            ' The four points arrive in edge order, not in order around the quadrilateral, so the
            ' tests below find which pair of segments are the crossing diagonals.
            Dim w2 As Double() = ele.getBarycentric(intersecpoints(1).x, intersecpoints(1).y, intersecpoints(1).z)
            Dim w3 As Double() = ele.getBarycentric(intersecpoints(2).x, intersecpoints(2).y, intersecpoints(2).z)
            Dim w4 As Double() = ele.getBarycentric(intersecpoints(3).x, intersecpoints(3).y, intersecpoints(3).z)

            ' verificar segmentos 2-3 con 4-1

            If SegmentsNotIntersecting({intersecpoints(1), intersecpoints(2)}, {intersecpoints(3), intersecpoints(0)}) And SegmentsNotIntersecting({intersecpoints(0), intersecpoints(1)}, {intersecpoints(2), intersecpoints(3)}) Then
                'dividir en triangulos
                PlaneTriangles.Add(New PlaneSectionTriangle(ele.eleId, intersecpoints(0), intersecpoints(1), intersecpoints(2), w1, w2, w3))
                PlaneTriangles.Add(New PlaneSectionTriangle(ele.eleId, intersecpoints(2), intersecpoints(3), intersecpoints(0), w3, w4, w1))
                PlaneTriangles(PlaneTriangles.Count - 2).color = Color.Yellow
                PlaneTriangles(PlaneTriangles.Count - 1).color = Color.Yellow
                Exit Sub

            ElseIf SegmentsNotIntersecting({intersecpoints(0), intersecpoints(2)}, {intersecpoints(1), intersecpoints(3)}) And SegmentsNotIntersecting({intersecpoints(1), intersecpoints(2)}, {intersecpoints(0), intersecpoints(3)}) Then
                PlaneTriangles.Add(New PlaneSectionTriangle(ele.eleId, intersecpoints(0), intersecpoints(1), intersecpoints(2), w1, w2, w3))
                PlaneTriangles.Add(New PlaneSectionTriangle(ele.eleId, intersecpoints(0), intersecpoints(1), intersecpoints(3), w1, w2, w4))
                PlaneTriangles(PlaneTriangles.Count - 2).color = Color.Blue
                PlaneTriangles(PlaneTriangles.Count - 1).color = Color.Blue
                Exit Sub
            Else
                ' Falls back to p1-p2 as the diagonal; in the N1N2 against N3N4 example that joins
                ' the N1N4 and N2N3 points, and p0 and p3 lie on either side of it.
                PlaneTriangles.Add(New PlaneSectionTriangle(ele.eleId, intersecpoints(1), intersecpoints(2), intersecpoints(0), w2, w3, w1))
                PlaneTriangles.Add(New PlaneSectionTriangle(ele.eleId, intersecpoints(1), intersecpoints(2), intersecpoints(3), w2, w3, w4))
                PlaneTriangles(PlaneTriangles.Count - 2).color = Color.Red
                PlaneTriangles(PlaneTriangles.Count - 1).color = Color.Red
            End If

        End If
    End Sub

    ''' <Summary> 
    ''' verifica si segmentos no están colineales y no se intersectan
    ''' </Summary> 
    Public Function SegmentsNotIntersecting(ByRef seg1 As surfacePoint(), ByRef seg2 As surfacePoint())
        ' Points are projected onto the two axes lying in the cut plane. With A + T·AB = C + u·CD,
        ' T = cross(CA, CD) / cross(AB, CD) and u = cross(CA, AB) / cross(AB, CD). Example: A
        ' (0,0), B (2,0), C (1,-1), D (1,1) give denominator 4 and T = u = 0.5, so the segments
        ' cross and the result is False.
        Dim EPS = 0.0000001
        Dim A = seg1(0)
        Dim B = seg1(1)

        Dim C = seg2(0)
        Dim D = seg2(1)

        Dim AB As surfacePoint
        Dim CD As surfacePoint
        Dim CA As surfacePoint

        If PLaneType = PlaneType_xct Then
            AB = New surfacePoint(0, B.y - A.y, B.z - A.z, 0)
            CD = New surfacePoint(0, D.y - C.y, D.z - C.z, 0)
            CA = New surfacePoint(0, C.y - A.y, C.z - A.z, 0)
        ElseIf PLaneType = PlaneType_yct Then
            AB = New surfacePoint(0, B.x - A.x, B.z - A.z, 0)
            CD = New surfacePoint(0, D.x - C.x, D.z - C.z, 0)
            CA = New surfacePoint(0, C.x - A.x, C.z - A.z, 0)
        ElseIf PLaneType = PlaneType_zct Then
            AB = New surfacePoint(0, B.x - A.x, B.y - A.y, 0)
            CD = New surfacePoint(0, D.x - C.x, D.y - C.y, 0)
            CA = New surfacePoint(0, C.x - A.x, C.y - A.y, 0)
        End If

        Dim denominator As Double = cross2D(AB, CD)
        Dim numeratorT As Double = cross2D(CA, AB)
        Dim numeratorU As Double = cross2D(CA, CD)

        If Abs(denominator) <= EPS And numeratorT <> 0 Then     ' under some conditions, e.g. CDA degenerates to a line and AB touches C or D, they are considered intersecting
            Return True   ' collinear, handle as a special case
        End If

        ' Rounding to 8 decimals lets a value pushed just past 0 or 1 by floating error, such as
        ' 1.000000001, count as an endpoint touch. The closed [0, 1] tests below therefore also
        ' treat touching at an endpoint as crossing.
        Dim T As Double = Round(numeratorU / denominator, 8)
        Dim u As Double = Round(numeratorT / denominator, 8)

        ' A denominator of exactly 0 makes T and u infinite or NaN; the denominator <> 0 guard
        ' then returns True for exactly parallel or collinear segments.
        If denominator <> 0 And (T >= 0 And T <= 1) And (u >= 0 And u <= 1) Then
            Return False ' AB and CD intersect
        Else
            Return True ' AB and CD do not intersect
        End If
    End Function

    ''' <summary>
    ''' Z component of the 2D cross product; the parameters are untyped Object, so x and y are
    ''' resolved by late binding at run time.
    ''' </summary>
    Public Function cross2D(ByVal u, ByVal v)
        Return u.x * v.y - u.y * v.x
    End Function

    ''' <summary>
    ''' T is the fraction along N1 to N2 where z reaches v_ct, e.g. N1.z = 0, N2.z = 4 and v_ct = 1
    ''' give T = 0.25. Callers pass only edges that strictly straddle the plane, so the denominator
    ''' is nonzero. The cut coordinate is set to v_ct itself rather than interpolated.
    ''' </summary>
    Public Function intersectionLinePlane_Zct(ByRef N1 As FEnode3D, ByRef N2 As FEnode3D) As surfacePoint
        Dim T = (v_ct - N1.z) / (N2.z - N1.z)

        Return New surfacePoint(0, N1.x + T * (N2.x - N1.x), N1.y + T * (N2.y - N1.y), v_ct)
    End Function

    ''' <summary>
    ''' Same interpolation as intersectionLinePlane_Zct, using y as the cut coordinate.
    ''' </summary>
    Public Function intersectionLinePlane_Yct(ByRef N1 As FEnode3D, ByRef N2 As FEnode3D) As surfacePoint
        Dim T = (v_ct - N1.y) / (N2.y - N1.y)

        Return New surfacePoint(0, N1.x + T * (N2.x - N1.x), v_ct, N1.z + T * (N2.z - N1.z))
    End Function

    ''' <summary>
    ''' Same interpolation as intersectionLinePlane_Zct, using x as the cut coordinate.
    ''' </summary>
    Public Function intersectionLinePlane_Xct(ByRef N1 As FEnode3D, ByRef N2 As FEnode3D) As surfacePoint
        Dim T = (v_ct - N1.x) / (N2.x - N1.x)

        Return New surfacePoint(0, v_ct, N1.y + T * (N2.y - N1.y), N1.z + T * (N2.z - N1.z))
    End Function

    ''' <summary>
    ''' Refreshes the plain, non-result graphics of triangles whose element is active at stage stg.
    ''' </summary>
    Public Sub updateGraphics(ByRef soilElements As List(Of FEquadTetrahedral3D), ByRef stg As Integer)

        For i = 0 To PlaneTriangles.Count - 1
            If soilElements(PlaneTriangles(i).eleid - 1).Active(stg) Then
                PlaneTriangles(i).updateGraphics()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Values is indexed by 1-based node id minus one. Each corner's value is the four nodal values
    ''' of the element weighted by that corner's barycentric weights. It is then mapped to a
    ''' color-bar position with vmin, vmax and reverse. The positions are passed on only for active
    ''' elements; nothing happens when Values is Nothing.
    ''' </summary>
    Public Sub updateGraphics(ByRef soilElements As List(Of FEquadTetrahedral3D), ByRef stg As Integer, ByRef Values As List(Of Double), ByRef vmin As Double, ByRef vmax As Double, ByRef reverse As Boolean)
        If Values IsNot Nothing Then
            For i = 0 To PlaneTriangles.Count - 1
                Dim n1 As Integer = soilElements(PlaneTriangles(i).eleid - 1).N1.id - 1
                Dim n2 As Integer = soilElements(PlaneTriangles(i).eleid - 1).N2.id - 1
                Dim n3 As Integer = soilElements(PlaneTriangles(i).eleid - 1).N3.id - 1
                Dim n4 As Integer = soilElements(PlaneTriangles(i).eleid - 1).N4.id - 1
                Dim V1 As Double = Values(n1) * PlaneTriangles(i).w1(0) + Values(n2) * PlaneTriangles(i).w1(1) + Values(n3) * PlaneTriangles(i).w1(2) + Values(n4) * PlaneTriangles(i).w1(3)
                Dim V2 As Double = Values(n1) * PlaneTriangles(i).w2(0) + Values(n2) * PlaneTriangles(i).w2(1) + Values(n3) * PlaneTriangles(i).w2(2) + Values(n4) * PlaneTriangles(i).w2(3)
                Dim V3 As Double = Values(n1) * PlaneTriangles(i).w3(0) + Values(n2) * PlaneTriangles(i).w3(1) + Values(n3) * PlaneTriangles(i).w3(2) + Values(n4) * PlaneTriangles(i).w3(3)
                Dim w1 As Double = Coloring.getColorBarPosition(V1, vmin, vmax, reverse)
                Dim w2 As Double = Coloring.getColorBarPosition(V2, vmin, vmax, reverse)
                Dim w3 As Double = Coloring.getColorBarPosition(V3, vmin, vmax, reverse)
                If soilElements(PlaneTriangles(i).eleid - 1).Active(stg) Then
                    PlaneTriangles(i).updateGraphicsPost({w1, w2, w3})
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Draws only triangles whose element is active at stage stg; the triangles come from the last
    ''' createTriangles call.
    ''' </summary>
    Public Sub renderGraphics(ByRef soilElements As List(Of FEquadTetrahedral3D), ByRef stg As Integer)
        For i = 0 To PlaneTriangles.Count - 1
            If soilElements(PlaneTriangles(i).eleid - 1).Active(stg) Then
                PlaneTriangles(i).renderGraphics()
            End If

        Next
    End Sub

End Class
