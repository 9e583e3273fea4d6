''' <summary>
''' Structured quadrilateral meshes centred on the origin, in MeshLORNETIA form: Nodes rows (id, x, y),
''' Elements rows (id, n1, n2, n3, n4) counter-clockwise, interfaceNodes the node ids of the inner
''' boundary ring (counter-clockwise from the corner at -x, -y). MeshGrid meshes a full rectangle;
''' MeshGridHole meshes a rectangle around a rectangular hole, numbering its nodes after those of a
''' MeshGrid with the same divisions so that MeshLORNETIA.CombineMesh(grid, hole) joins the grid's
''' outline to the hole's edge with one ring of elements. mat and region are carried by the caller
''' (MeshLORNETIA holds geometry only).
''' </summary>
Public Class StructuredMeshing

    ''' <summary>Rectangle Lx x Ly in nx x ny equal quads; interfaceNodes its outline.</summary>
    Public Shared Function MeshGrid(ByVal Lx As Double, ByVal Ly As Double, ByVal nx As Integer, ByVal ny As Integer, ByVal mat As Integer, ByVal region As Integer) As MeshLORNETIA
        nx = Math.Max(1, nx) : ny = Math.Max(1, ny)
        Dim xs(nx), ys(ny) As Double
        For i As Integer = 0 To nx : xs(i) = -Lx / 2 + Lx * i / nx : Next
        For j As Integer = 0 To ny : ys(j) = -Ly / 2 + Ly * j / ny : Next
        Return Build(xs, ys, -1, -1, -1, -1, 0)
    End Function

    ''' <summary>
    ''' Rectangle Lx x Ly less the centred hole Hx x Hy. The hole edges carry nx and ny divisions
    ''' (as the grid it surrounds); the bands outside get as many divisions of about the same size
    ''' as fit. Node ids start after the (nx+1)(ny+1) nodes of MeshGrid(.., nx, ny, ..).
    ''' </summary>
    Public Shared Function MeshGridHole(ByVal Lx As Double, ByVal Ly As Double, ByVal nx As Integer, ByVal ny As Integer, ByVal Hx As Double, ByVal Hy As Double, ByVal mat As Integer, ByVal region As Integer) As MeshLORNETIA
        nx = Math.Max(1, nx) : ny = Math.Max(1, ny)
        Dim xs As Double() = Axis(Lx, Hx, nx), ys As Double() = Axis(Ly, Hy, ny)
        Dim mx As Integer = (xs.Length - 1 - nx) \ 2, my As Integer = (ys.Length - 1 - ny) \ 2
        Return Build(xs, ys, mx, mx + nx, my, my + ny, (nx + 1) * (ny + 1))
    End Function

    ''' <summary>Coordinates -L/2 .. L/2 with the hole span -H/2 .. H/2 in n parts and m parts each side.</summary>
    Private Shared Function Axis(ByVal L As Double, ByVal H As Double, ByVal n As Integer) As Double()
        Dim band As Double = (L - H) / 2
        Dim m As Integer = If(band > 0, Math.Max(1, CInt(Math.Round(band / (H / n)))), 0)
        Dim c As New List(Of Double)
        For k As Integer = 0 To m - 1 : c.Add(-L / 2 + band * k / m) : Next
        For k As Integer = 0 To n : c.Add(-H / 2 + H * k / n) : Next
        For k As Integer = 1 To m : c.Add(H / 2 + band * k / m) : Next
        Return c.ToArray()
    End Function

    ''' <summary>
    ''' Grid over xs x ys without the cells between grid lines i0..i1, j0..j1 (no hole when i0 is -1);
    ''' ids from first + 1, row by row from -y. interfaceNodes: the hole edge, else the outline.
    ''' </summary>
    Private Shared Function Build(ByVal xs() As Double, ByVal ys() As Double, ByVal i0 As Integer, ByVal i1 As Integer, ByVal j0 As Integer, ByVal j1 As Integer, ByVal first As Integer) As MeshLORNETIA
        Dim nx As Integer = xs.Length - 1, ny As Integer = ys.Length - 1
        Dim id(nx, ny) As Integer
        Dim pts As New List(Of Double())
        For j As Integer = 0 To ny
            For i As Integer = 0 To nx
                If i > i0 AndAlso i < i1 AndAlso j > j0 AndAlso j < j1 Then Continue For
                pts.Add({first + pts.Count + 1, xs(i), ys(j)})
                id(i, j) = CInt(pts(pts.Count - 1)(0))
            Next
        Next
        Dim els As New List(Of Integer())
        For j As Integer = 0 To ny - 1
            For i As Integer = 0 To nx - 1
                If i >= i0 AndAlso i < i1 AndAlso j >= j0 AndAlso j < j1 Then Continue For
                els.Add({els.Count + 1, id(i, j), id(i + 1, j), id(i + 1, j + 1), id(i, j + 1)})
            Next
        Next
        Dim M As New MeshLORNETIA
        ReDim M.Nodes(pts.Count - 1, 2)
        For k As Integer = 0 To pts.Count - 1
            For c As Integer = 0 To 2 : M.Nodes(k, c) = pts(k)(c) : Next
        Next
        ReDim M.Elements(els.Count - 1, 4)
        For k As Integer = 0 To els.Count - 1
            For c As Integer = 0 To 4 : M.Elements(k, c) = els(k)(c) : Next
        Next
        If i0 < 0 Then i0 = 0 : i1 = nx : j0 = 0 : j1 = ny
        Dim ring As New List(Of Integer)
        For i As Integer = i0 To i1 - 1 : ring.Add(id(i, j0)) : Next
        For j As Integer = j0 To j1 - 1 : ring.Add(id(i1, j)) : Next
        For i As Integer = i1 To i0 + 1 Step -1 : ring.Add(id(i, j1)) : Next
        For j As Integer = j1 To j0 + 1 Step -1 : ring.Add(id(i0, j)) : Next
        M.interfaceNodes = ring.ToArray()
        Return M
    End Function
End Class
