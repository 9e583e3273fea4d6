''' <summary>
''' Puts a surcharge onto a finite-element model as line loads, stage by stage. A constructor takes
''' the surcharge and can scale each stage by a load factor. AddinMesh then adds the load's points
''' and segments to the mesh. For surface-following loads it also stores each stage's surface trace
''' in xsurf/zsurf, which the surface path of activateLoad reads later, so AddinMesh must run first.
''' addMeshField adds a mesh size field along straight loads. recordStage, when the load and the
''' stage are active, finds the triangle edges that lie on the load and writes a Traction line for
''' each, with values interpolated linearly along the load.
''' </summary>
Friend Class DistributedLoadSoil   ' They are actually line loads

    Public PointLoad As Boolean = False
    Public Onwall As Boolean = False
    ''' <summary>
    ''' Gate checked by recordStage together with the surcharge's own activity for each stage.
    ''' </summary>
    Public active As Boolean = False

    Public meshDensitySoil As Double
    Public surc As Surcharge

    ''' <summary>
    ''' Surface coordinates for surface-following loads, one slot per stage; allocated by the
    ''' constructors only when IsSurface, filled by AddinMesh and read by activateLoadSurface.
    ''' </summary>
    Public xsurf As List(Of Double)()
    Public zsurf As List(Of Double)()

    Public Sub New(ByRef surc1 As Surcharge)
        surc1.Copy(surc)
        ' The arrays are sized to the stage count, and their entries stay Nothing until AddinMesh
        ' fills them.
        If surc.IsSurface Then
            Dim maxstg As Integer = surc.Q.Count - 1
            ReDim xsurf(maxstg)
            ReDim zsurf(maxstg)
        End If
    End Sub

    Public Sub New(ByRef surc1 As Surcharge, ByRef LF As List(Of Double))
        surc1.Copy(surc)
        ' Stages beyond the end of LF reuse its last factor: with 2 factors and 4 stages, hi = 1,
        ' so stages 0 and 1 take LF(0) and LF(1) and stages 2 and 3 both take LF(1). LF needs at
        ' least one entry, or LF(-1) is read.
        Dim hi As Integer = Math.Min(LF.Count - 1, surc.Q.Count - 1)
        For i = 0 To surc.Q.Count - 1
            Dim i0 As Integer = Math.Min(hi, i) : surc.MultiplyLoads(LF(i0), i)
        Next
        If surc.IsSurface Then
            Dim maxstg As Integer = surc.Q.Count - 1
            ReDim xsurf(maxstg)
            ReDim zsurf(maxstg)
        End If

    End Sub

    Public Sub AddinMesh(ByRef mesh As meshGMSH, ByRef meshdensitysOIL As Double, ByRef stagesurfaces As List(Of FEsurfaces))
        If surc.IsSurface Then
            For i = 0 To surc.Q.Count - 1
                Dim xs, zs As New List(Of Double)
                ' Takes the part of this stage's ground surface between the load's two x values;
                ' it is kept for every stage, active or not, so activateLoadSurface can index it
                ' by stage.
                stagesurfaces(i).getSurfaceSegment(surc.x(0), surc.x(1), xs, zs)
                If surc.IsActive(i) Then
                    ' Only active stages add geometry: consecutive surface points become mesh
                    ' segments, and a point already in the mesh at that location is reused.
                    For i0 = 0 To xs.Count - 2
                        Dim n0 As Integer = mesh.CheckIfExistingElseNewPoint(xs(i0), zs(i0), meshdensitysOIL, True)
                        Dim n1 As Integer = mesh.CheckIfExistingElseNewPoint(xs(i0 + 1), zs(i0 + 1), meshdensitysOIL, True)
                        mesh.addsegment(New MeshSegment(mesh.points(n0), mesh.points(n1)))
                    Next
                End If

                xsurf(i) = xs
                zsurf(i) = zs
            Next
        Else

            ' Straight loads add one segment per stage from (x(0), z(0,i)) to (x(1), z(1,i)),
            ' whether or not the stage is active.
            For i = 0 To surc.Q.Count - 1
                Dim n0 As Integer = mesh.CheckIfExistingElseNewPoint(surc.x(0), surc.z(0, i), meshdensitysOIL, True)
                Dim n1 As Integer = mesh.CheckIfExistingElseNewPoint(surc.x(1), surc.z(1, i), meshdensitysOIL, True)

                mesh.addsegment(New MeshSegment(mesh.points(n0), mesh.points(n1)))
            Next
        End If

    End Sub
    ''' <summary>
    ''' Only straight loads get a field. For each stage it collects the ids of active mesh segments
    ''' whose two end nodes both lie on the load segment, then registers an edge field numbered
    ''' after the existing ones, with the load length l, lsoil and half the length.
    ''' </summary>
    Public Sub addMeshField(ByRef mesh As meshGMSH, ByVal lsoil As Double)
        If surc.IsSurface = False Then
            For i = 0 To surc.Q.Count - 1
                Dim edgelist As New List(Of Integer)
                Dim x0, x1, z0, z1, l As Double
                x0 = surc.x(0) : x1 = surc.x(1) : z0 = surc.z(0, i) : z1 = surc.z(1, i) : l = Math.Sqrt((x1 - x0) ^ 2 + (z1 - z0) ^ 2)

                For j = 0 To mesh.segments.Count - 1
                    If mesh.segments(j).Active Then
                        If mesh.NodeInSegment(mesh.segments(j).n1.x, mesh.segments(j).n1.y, x0, z0, x1, z1) Then
                            If mesh.NodeInSegment(mesh.segments(j).n2.x, mesh.segments(j).n2.y, x0, z0, x1, z1) Then
                                edgelist.Add(mesh.segments(j).id)
                            End If
                        End If
                    End If
                Next

                mesh.meshEdgeFields.Add(New MeshFieldedge(mesh.meshEdgeFields.Count + 1, edgelist, l, lsoil, 0.5 * l, lsoil))
            Next

        End If
    End Sub

    ''' <summary>
    ''' Writes nothing unless both this object's active flag and the surcharge's activity for stage
    ''' stg are set.
    ''' </summary>
    Public Sub recordStage(factor, ByRef trianglelist, outputFile, stg)
        If active And surc.IsActive(stg) Then activateLoad(factor, trianglelist, outputFile, stg)
    End Sub

    Public Sub activateLoad(factor, ByRef trianglelist, outputFile, stg)
        If surc.IsSurface Then
            ' Each consecutive pair of stored surface points is handled as its own straight piece;
            ' with fewer than two points the loop does not run. Needs AddinMesh to have filled
            ' zsurf(stg).
            Dim imax As Integer = zsurf(stg).Count - 2
            For i = 0 To imax
                activateLoadSurface(i, i + 1, factor, trianglelist, outputFile, stg)
            Next
        Else

            Dim x0, y0, n, m, L12 As Double
            ' ref pairs node i1 with node ref(i1), so the edges tested are 0-2, 1-0 and 2-1.
            Dim ref As Integer() = {2, 0, 1}
            L12 = Math.Sqrt((surc.x(1) - surc.x(0)) ^ 2 + (surc.z(1, stg) - surc.z(0, stg)) ^ 2)
            ' The load line is z = alpha_s * x + gamma_s; an edge qualifies when its own slope and
            ' intercept match within 1e-5, or, for a load at a single x, when both its ends lie at
            ' that x within 1e-5.
            Dim vert As Boolean = (surc.x(1) = surc.x(0))
            ' For a vertical load these divisions give Infinity or NaN rather than an error; the
            ' vert branch below bypasses the slope and intercept tests.
            Dim alpha_s As Double = (surc.z(1, stg) - surc.z(0, stg)) / (surc.x(1) - surc.x(0))
            Dim gamma_s As Double = surc.z(0, stg) - (surc.z(1, stg) - surc.z(0, stg)) / (surc.x(1) - surc.x(0)) * surc.x(0)
            Dim edgelist As New List(Of MeshSegment)
            Dim imax As Integer = trianglelist.Count - 1
            For i = 0 To imax
                For i1 = 0 To 2
                    Dim x11, x12, z11, z12, alpha, gamma As Double
                    x11 = trianglelist(i).getNode(i1).x
                    x12 = trianglelist(i).getNode(ref(i1)).x
                    z11 = trianglelist(i).getNode(i1).y
                    z12 = trianglelist(i).getNode(ref(i1)).y
                    ' A vertical triangle edge gives an infinite slope and a NaN intercept, so
                    ' with a non-vertical load it never passes the slope test.
                    alpha = (z12 - z11) / (x12 - x11)
                    gamma = z11 - (z12 - z11) / (x12 - x11) * x11

                    If vert OrElse Math.Abs(alpha - alpha_s) <= 0.00001 Then
                        If If(vert, Math.Abs(x11 - surc.x(0)) <= 0.00001 AndAlso Math.Abs(x12 - surc.x(0)) <= 0.00001, Math.Abs(gamma - gamma_s) <= 0.00001) Then
                            ' The four extent checks keep only edges lying within the load's x and
                            ' z range, with the same 1e-5 tolerance.
                            If Math.Min(x11, x12) - Math.Min(surc.x(0), surc.x(1)) >= -0.00001 Then
                                If Math.Max(x11, x12) - Math.Max(surc.x(0), surc.x(1)) <= 0.00001 Then
                                    If Math.Min(z11, z12) - Math.Min(surc.z(0, stg), surc.z(1, stg)) >= -0.00001 Then
                                        If Math.Max(z11, z12) - Math.Max(surc.z(0, stg), surc.z(1, stg)) <= 0.00001 Then
                                            ' An edge shared by two triangles is written only
                                            ' once, for the first triangle that reaches it;
                                            ' edgelist lives for this call only.
                                            If checkreoccurance(x11, z11, x12, z12, edgelist) Then
                                                Dim L1_12, L2_12 As Double
                                                L1_12 = Math.Sqrt((x11 - surc.x(0)) ^ 2 + (z11 - surc.z(0, stg)) ^ 2)
                                                L2_12 = Math.Sqrt((x12 - surc.x(0)) ^ 2 + (z12 - surc.z(0, stg)) ^ 2)
                                                ' The load at each edge end is interpolated linearly
                                                ' by its distance from the load's first point and
                                                ' scaled by factor. For example, Qz(0)=10, Qz(1)=20,
                                                ' L12=4 and a node 1 away give 12.5 before factor.
                                                ' x0/y0 are the vertical values at the first/second
                                                ' end, and n/m are the horizontal ones.
                                                x0 = factor * (L1_12 / L12 * (surc.Qz(1, stg) - surc.Qz(0, stg)) + surc.Qz(0, stg)) : y0 = factor * (L2_12 / L12 * (surc.Qz(1, stg) - surc.Qz(0, stg)) + surc.Qz(0, stg))
                                                n = factor * (L1_12 / L12 * (surc.Qx(1, stg) - surc.Qx(0, stg)) + surc.Qx(0, stg)) : m = factor * (L2_12 / L12 * (surc.Qx(1, stg) - surc.Qx(0, stg)) + surc.Qx(0, stg))
                                                ' The triangle's 1-based number is followed by 12
                                                ' values. The horizontal pair (m, n) and the negated
                                                ' vertical pair (-y0, -x0) go in the slots for the
                                                ' matched edge: first pair for edge 1-0, second for
                                                ' 0-2, third for 2-1. The rest are zero.
                                                If i1 = 0 Then
                                                    outputFile.WriteLine("Traction " & i + 1 & " 0 0 " & m & " " & n & " 0 0  0 0 " & -y0 & " " & -x0 & " 0 0 ")
                                                ElseIf i1 = 1 Then
                                                    outputFile.WriteLine("Traction " & i + 1 & " " & m & " " & n & " 0 0 0 0 " & -y0 & " " & -x0 & " 0 0 0 0 ")
                                                Else
                                                    outputFile.WriteLine("Traction " & i + 1 & " 0 0 0 0 " & m & " " & n & " 0 0 0 0 " & -y0 & " " & -x0)
                                                End If
                                                edgelist.Add(New MeshSegment(New MeshNode(0, x11, z11, 0), New MeshNode(0, x12, z12, 0)))
                                                ' At most one edge per triangle is written per call;
                                                ' the triangle's remaining edges are skipped.
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        End If


    End Sub
    ''' <summary>
    ''' Same edge search as the straight case, but for the surface piece between stored points n0
    ''' and n1 of stage stg, and with no vertical branch. Distances are measured from the piece's
    ''' first point and divided by the piece's own length, so Qz and Qx run from their first to
    ''' their second values across this piece.
    ''' </summary>
    Public Sub activateLoadSurface(n0, n1, factor, ByRef trianglelist, outputFile, stg)
        Dim ref As Integer() = {2, 0, 1}
        Dim x4_0, x4_1, z4_0, z4_1 As Double
        x4_0 = xsurf(stg)(n0) : x4_1 = xsurf(stg)(n1) : z4_0 = zsurf(stg)(n0) : z4_1 = zsurf(stg)(n1)
        Dim x0, y0, n, m, L12 As Double
        L12 = Math.Sqrt((x4_1 - x4_0) ^ 2 + (z4_1 - z4_0) ^ 2)
        Dim alpha_s As Double = (z4_1 - z4_0) / (x4_1 - x4_0)
        Dim gamma_s As Double = z4_0 - (z4_1 - z4_0) / (x4_1 - x4_0) * x4_0
        Dim edgelist As New List(Of MeshSegment)
        Dim imax As Integer = trianglelist.Count - 1
        For i = 0 To imax
            For i1 = 0 To 2
                Dim x1, x2, z1, z2, alpha, gamma As Double
                x1 = trianglelist(i).getNode(i1).x
                x2 = trianglelist(i).getNode(ref(i1)).x
                z1 = trianglelist(i).getNode(i1).y
                z2 = trianglelist(i).getNode(ref(i1)).y
                alpha = (z2 - z1) / (x2 - x1)
                gamma = z1 - (z2 - z1) / (x2 - x1) * x1

                If Math.Abs(alpha - alpha_s) <= 0.00001 Then
                    If Math.Abs(gamma - gamma_s) <= 0.00001 Then
                        If Math.Min(x1, x2) - Math.Min(x4_0, x4_1) >= -0.00001 Then
                            If Math.Max(x1, x2) - Math.Max(x4_0, x4_1) <= 0.00001 Then
                                If Math.Min(z1, z2) - Math.Min(z4_0, z4_1) >= -0.00001 Then
                                    If Math.Max(z1, z2) - Math.Max(z4_0, z4_1) <= 0.00001 Then
                                        If checkreoccurance(x1, z1, x2, z2, edgelist) Then
                                            Dim L1_12, L2_12 As Double
                                            L1_12 = Math.Sqrt((x1 - x4_0) ^ 2 + (z1 - z4_0) ^ 2)
                                            L2_12 = Math.Sqrt((x2 - x4_0) ^ 2 + (z2 - z4_0) ^ 2)
                                            x0 = factor * (L1_12 / L12 * (surc.Qz(1, stg) - surc.Qz(0, stg)) + surc.Qz(0, stg)) : y0 = factor * (L2_12 / L12 * (surc.Qz(1, stg) - surc.Qz(0, stg)) + surc.Qz(0, stg))
                                            n = factor * (L1_12 / L12 * (surc.Qx(1, stg) - surc.Qx(0, stg)) + surc.Qx(0, stg)) : m = factor * (L2_12 / L12 * (surc.Qx(1, stg) - surc.Qx(0, stg)) + surc.Qx(0, stg))
                                            If i1 = 0 Then
                                                outputFile.WriteLine("Traction " & i + 1 & " 0 0 " & m & " " & n & " 0 0  0 0 " & -y0 & " " & -x0 & " 0 0 ")
                                            ElseIf i1 = 1 Then
                                                outputFile.WriteLine("Traction " & i + 1 & " " & m & " " & n & " 0 0 0 0 " & -y0 & " " & -x0 & " 0 0 0 0 ")
                                            Else
                                                outputFile.WriteLine("Traction " & i + 1 & " 0 0 0 0 " & m & " " & n & " 0 0 0 0 " & -y0 & " " & -x0)
                                            End If

                                            edgelist.Add(New MeshSegment(New MeshNode(0, x1, z1, 0), New MeshNode(0, x2, z2, 0)))
                                            Exit For
                                        End If
                                    End If


                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Returns True when no stored segment has the same x and y extents as the given edge.
    ''' Comparing minimum and maximum values makes the test independent of edge direction.
    ''' </summary>
    Public Function checkreoccurance(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef list As List(Of MeshSegment))
        Dim doesNotOccure As Boolean = True

        For i = 0 To list.Count - 1
            If Math.Min(x1, x2) = Math.Min(list(i).n1.x, list(i).n2.x) Then
                If Math.Max(x1, x2) = Math.Max(list(i).n1.x, list(i).n2.x) Then
                    If Math.Min(y1, y2) = Math.Min(list(i).n1.y, list(i).n2.y) Then
                        If Math.Max(y1, y2) = Math.Max(list(i).n1.y, list(i).n2.y) Then
                            doesNotOccure = False : Exit For
                        End If

                    End If
                End If
            End If

        Next

        Return doesNotOccure
    End Function
End Class
