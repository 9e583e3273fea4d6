Partial Public Class SlabLineLoad
    ''' <summary>
    ''' Meshed slab: the line's end points and segment are mesh points, so the slab nodes lying on
    ''' the line carry it. Each stretch between neighbouring nodes gives its ends the consistent
    ''' shares of the linear load, L(2qa+qb)/6 and L(qa+2qb)/6. Writes "load" lines to file 1.
    ''' </summary>
    Sub recordLoad(nodes)
        Dim L As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
        If L <= 0 Then Return
        Dim tol As Double = 0.0001 * Math.Max(1, L)
        Dim ts As New List(Of Double), ids As New List(Of Integer)
        For i As Integer = 0 To nodes.Count - 1
            Dim t As Double = ((nodes(i).x - x1) * (x2 - x1) + (nodes(i).y - y1) * (y2 - y1)) / L ^ 2
            Dim dist As Double = Math.Abs((nodes(i).x - x1) * (y2 - y1) - (nodes(i).y - y1) * (x2 - x1)) / L
            If dist <= tol AndAlso t >= -tol / L AndAlso t <= 1 + tol / L Then
                ts.Add(Math.Min(1, Math.Max(0, t))) : ids.Add(nodes(i).id)
            End If
        Next
        If ts.Count < 2 Then Return
        Dim order As Integer() = Enumerable.Range(0, ts.Count).OrderBy(Function(k) ts(k)).ToArray()
        Dim F(ts.Count - 1) As Double
        For k As Integer = 0 To order.Length - 2
            Dim a As Integer = order(k), b As Integer = order(k + 1)
            Dim Lab As Double = (ts(b) - ts(a)) * L
            Dim qa As Double = q1 + ts(a) * (q2 - q1), qb As Double = q1 + ts(b) * (q2 - q1)
            F(a) += Lab * (2 * qa + qb) / 6
            F(b) += Lab * (qa + 2 * qb) / 6
        Next
        For k As Integer = 0 To ts.Count - 1
            If F(k) <> 0 Then writeNodal(ids(k), F(k))
        Next
    End Sub

    ''' <summary>
    ''' Slab meshed without the load line: the line is cut where it crosses element edges and each
    ''' piece goes to the element holding its midpoint, which spreads it to its corners by its shape
    ''' functions (ShellMit.RecordLineLoad).
    ''' </summary>
    Sub recordLoadMeshless(ByVal nodes As List(Of meshNodePY), ByVal elements As List(Of ShellMit))
        Dim L As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
        If L <= 0 Or nodes.Count = 0 Then Return
        Dim n0 As Integer = nodes(0).id - 1
        Dim ts As New List(Of Double) From {0.0, 1.0}
        For Each el As ShellMit In elements
            Dim c As Integer() = {el.Node1, el.node2, el.node3, el.node4}
            For k As Integer = 0 To 3
                Dim pa As meshNodePY = nodes(c(k) - 1 - n0), pb As meshNodePY = nodes(c((k + 1) Mod 4) - 1 - n0)
                Dim ex As Double = pb.x - pa.x, ey As Double = pb.y - pa.y
                Dim den As Double = (x2 - x1) * ey - (y2 - y1) * ex
                If Math.Abs(den) < 0.000000000001 Then Continue For
                Dim t As Double = ((pa.x - x1) * ey - (pa.y - y1) * ex) / den
                Dim s As Double = ((pa.x - x1) * (y2 - y1) - (pa.y - y1) * (x2 - x1)) / den
                If t > 0 And t < 1 And s >= 0 And s <= 1 Then ts.Add(t)
            Next
        Next
        ts.Sort()
        For k As Integer = 0 To ts.Count - 2
            If (ts(k + 1) - ts(k)) * L < 0.000001 Then Continue For
            Dim tm As Double = (ts(k) + ts(k + 1)) / 2
            Dim xm As Double = x1 + tm * (x2 - x1), ym As Double = y1 + tm * (y2 - y1)
            For Each el As ShellMit In elements
                If inQuad(el, nodes, n0, xm, ym) Then
                    el.getShapefunctions(nodes)
                    el.RecordLineLoad(x1 + ts(k) * (x2 - x1), y1 + ts(k) * (y2 - y1), x1 + ts(k + 1) * (x2 - x1), y1 + ts(k + 1) * (y2 - y1),
                                      q1 + ts(k) * (q2 - q1), q1 + ts(k + 1) * (q2 - q1), forcetype)
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>Point inside (or on) the convex quad: the point lies on one side of every edge.</summary>
    Private Shared Function inQuad(el As ShellMit, nodes As List(Of meshNodePY), n0 As Integer, xp As Double, yp As Double) As Boolean
        Dim c As Integer() = {el.Node1, el.node2, el.node3, el.node4}
        Dim pos As Boolean = False, neg As Boolean = False
        For k As Integer = 0 To 3
            Dim pa As meshNodePY = nodes(c(k) - 1 - n0), pb As meshNodePY = nodes(c((k + 1) Mod 4) - 1 - n0)
            Dim cr As Double = (pb.x - pa.x) * (yp - pa.y) - (pb.y - pa.y) * (xp - pa.x)
            If cr > 0.0000000001 Then pos = True
            If cr < -0.0000000001 Then neg = True
        Next
        Return Not (pos And neg)
    End Function

    ''' <summary>One nodal load in the direction of forcetype, as in ShellMit.RecordLineLoad (0 = -Z).</summary>
    Private Sub writeNodal(ByVal nid As Integer, ByVal F As Double)
        Dim c(5) As Double
        Select Case forcetype
            Case 0 : c(2) = -F
            Case 1 : c(1) = F
            Case 2 : c(0) = F
            Case 3 : c(3) = F
            Case 4 : c(4) = F
            Case 5 : c(5) = F
            Case Else : Return
        End Select
        PrintLine(1, "load " & nid & " " & c(0) & " " & c(1) & " " & c(2) & " " & c(3) & " " & c(4) & " " & c(5))
    End Sub
End Class
