' Averages the corner results of quadrilateral slab elements onto their shared mesh nodes, forces
' the values at nodes lying on the slab perimeter to zero, then copies the node values back into
' every element corner. SmoothingStresses runs the whole pass over eight parallel node lists (s11,
' s22, s12, m11, m22, m12, q1, q2), each indexed by node id minus one. inperimeteR decides which
' nodes lie on the closed polyline formed by perimeterNodes, using distance. The pass relies on
' each node's 1-based id matching its position in SlabNodes.
Partial Module MOD_PileCapResults
    Partial Public Class PileCapMeshResults

        Sub SmoothingStresses()
            ' Counts how many quads touch each node, so the sums can be turned into averages
            ' later; it is sized from SlabNodes, so an id above SlabNodes.Count would index past
            ' its end.
            Dim ncount(SlabNodes.Count - 1) As Integer
            ' Clearing and refilling with zeros lets every call start from empty sums, and keeps
            ' the lists from growing when the method runs again.
            s11.Clear()
            s22.Clear()
            s12.Clear()

            m11.Clear()
            m22.Clear()
            m12.Clear()
            q1.Clear()
            q2.Clear()
            For i = 0 To SlabNodes.Count - 1
                s11.Add(0)
                s22.Add(0)
                s12.Add(0)

                m11.Add(0)
                m22.Add(0)
                m12.Add(0)

                q1.Add(0)
                q2.Add(0)

            Next
            ' Corner slot 0 belongs to Nodei, 1 to nodej, 2 to nodek and 3 to nodel; the same
            ' mapping is used when the values are written back.
            For i = 0 To SlabQuads.Count - 1
                s11(SlabQuads(i).Nodei.id - 1) += SlabQuads(i).S11g(0)
                s11(SlabQuads(i).nodej.id - 1) += SlabQuads(i).S11g(1)
                s11(SlabQuads(i).nodek.id - 1) += SlabQuads(i).S11g(2)
                s11(SlabQuads(i).nodel.id - 1) += SlabQuads(i).S11g(3)

                s22(SlabQuads(i).Nodei.id - 1) += SlabQuads(i).S22g(0)
                s22(SlabQuads(i).nodej.id - 1) += SlabQuads(i).S22g(1)
                s22(SlabQuads(i).nodek.id - 1) += SlabQuads(i).S22g(2)
                s22(SlabQuads(i).nodel.id - 1) += SlabQuads(i).S22g(3)

                s12(SlabQuads(i).Nodei.id - 1) += SlabQuads(i).S12g(0)
                s12(SlabQuads(i).nodej.id - 1) += SlabQuads(i).S12g(1)
                s12(SlabQuads(i).nodek.id - 1) += SlabQuads(i).S12g(2)
                s12(SlabQuads(i).nodel.id - 1) += SlabQuads(i).S12g(3)

                m11(SlabQuads(i).Nodei.id - 1) += SlabQuads(i).M11g(0)
                m11(SlabQuads(i).nodej.id - 1) += SlabQuads(i).M11g(1)
                m11(SlabQuads(i).nodek.id - 1) += SlabQuads(i).M11g(2)
                m11(SlabQuads(i).nodel.id - 1) += SlabQuads(i).M11g(3)

                m22(SlabQuads(i).Nodei.id - 1) += SlabQuads(i).M22g(0)
                m22(SlabQuads(i).nodej.id - 1) += SlabQuads(i).M22g(1)
                m22(SlabQuads(i).nodek.id - 1) += SlabQuads(i).M22g(2)
                m22(SlabQuads(i).nodel.id - 1) += SlabQuads(i).M22g(3)

                m12(SlabQuads(i).Nodei.id - 1) += SlabQuads(i).M12g(0)
                m12(SlabQuads(i).nodej.id - 1) += SlabQuads(i).M12g(1)
                m12(SlabQuads(i).nodek.id - 1) += SlabQuads(i).M12g(2)
                m12(SlabQuads(i).nodel.id - 1) += SlabQuads(i).M12g(3)

                q1(SlabQuads(i).Nodei.id - 1) += SlabQuads(i).Q1g(0)
                q1(SlabQuads(i).nodej.id - 1) += SlabQuads(i).Q1g(1)
                q1(SlabQuads(i).nodek.id - 1) += SlabQuads(i).Q1g(2)
                q1(SlabQuads(i).nodel.id - 1) += SlabQuads(i).Q1g(3)

                q2(SlabQuads(i).Nodei.id - 1) += SlabQuads(i).Q2g(0)
                q2(SlabQuads(i).nodej.id - 1) += SlabQuads(i).Q2g(1)
                q2(SlabQuads(i).nodek.id - 1) += SlabQuads(i).Q2g(2)
                q2(SlabQuads(i).nodel.id - 1) += SlabQuads(i).Q2g(3)

                ' A node shared by four quads ends with a count of 4, and a mesh edge node shared
                ' by two ends with 2.
                ncount(SlabQuads(i).Nodei.id - 1) += 1
                ncount(SlabQuads(i).nodej.id - 1) += 1
                ncount(SlabQuads(i).nodek.id - 1) += 1
                ncount(SlabQuads(i).nodel.id - 1) += 1

            Next

            ' Example: a node shared by four quads whose s11 corners are 2, 4, 6 and 8 sums to 20,
            ' which divided by its count of 4 gives 5.
            For i = 0 To SlabNodes.Count - 1

                s11(i) = s11(i) / ncount(i)
                s22(i) = s22(i) / ncount(i)
                s12(i) = s12(i) / ncount(i)

                m11(i) = m11(i) / ncount(i)
                m22(i) = m22(i) / ncount(i)
                m12(i) = m12(i) / ncount(i)

                q1(i) = q1(i) / ncount(i)
                q2(i) = q2(i) / ncount(i)

            Next
            ' Runs after averaging so the zero overrides the average, and before write-back so the
            ' zeros reach the element corners.
            For i = 0 To SlabNodes.Count - 1
                If inperimeteR(SlabNodes(i)) Then
                    s11(i) = 0
                    s22(i) = 0
                    s12(i) = 0

                    m11(i) = 0
                    m22(i) = 0
                    m12(i) = 0

                    q1(i) = 0
                    q2(i) = 0
                End If
            Next

            ' After this loop, every quad that shares a node holds the same value at that corner,
            ' so results no longer jump between neighbouring elements.
            For i = 0 To SlabQuads.Count - 1
                SlabQuads(i).S11g(0) = s11(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).S11g(1) = s11(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).S11g(2) = s11(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).S11g(3) = s11(SlabQuads(i).nodel.id - 1)

                SlabQuads(i).S22g(0) = s22(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).S22g(1) = s22(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).S22g(2) = s22(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).S22g(3) = s22(SlabQuads(i).nodel.id - 1)

                SlabQuads(i).S12g(0) = s12(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).S12g(1) = s12(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).S12g(2) = s12(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).S12g(3) = s12(SlabQuads(i).nodel.id - 1)

                SlabQuads(i).M11g(0) = m11(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).M11g(1) = m11(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).M11g(2) = m11(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).M11g(3) = m11(SlabQuads(i).nodel.id - 1)

                SlabQuads(i).M22g(0) = m22(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).M22g(1) = m22(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).M22g(2) = m22(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).M22g(3) = m22(SlabQuads(i).nodel.id - 1)

                SlabQuads(i).M12g(0) = m12(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).M12g(1) = m12(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).M12g(2) = m12(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).M12g(3) = m12(SlabQuads(i).nodel.id - 1)

                SlabQuads(i).Q1g(0) = q1(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).Q1g(1) = q1(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).Q1g(2) = q1(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).Q1g(3) = q1(SlabQuads(i).nodel.id - 1)

                SlabQuads(i).Q2g(0) = q2(SlabQuads(i).Nodei.id - 1)
                SlabQuads(i).Q2g(1) = q2(SlabQuads(i).nodej.id - 1)
                SlabQuads(i).Q2g(2) = q2(SlabQuads(i).nodek.id - 1)
                SlabQuads(i).Q2g(3) = q2(SlabQuads(i).nodel.id - 1)

            Next
        End Sub
        ''' <summary>
        ''' A node counts as being on segment AB when |AN|+|NB| equals |AB| within 0.000001. For
        ''' A(0,0), B(4,0), N(1,0), 1+3-4=0 gives True; N(1,1) gives 1.414+3.162-4, about 0.58, so
        ''' False. The tolerance is absolute, in the mesh's length units.
        ''' </summary>
        Function inperimeteR(ByVal node As MeshNode)
            ' Checks each consecutive pair of perimeter nodes as one open segment and returns on
            ' the first match.
            For i = 0 To perimeterNodes.Count - 2


                If Math.Abs(distance(perimeterNodes(i), node) + distance(node, perimeterNodes(i + 1)) - distance(perimeterNodes(i), perimeterNodes(i + 1))) < 0.000001 Then
                    Return True
                End If
            Next
            ' The segment from the last perimeter node back to the first closes the polygon, so
            ' nodes on that final edge are found too.
            If Math.Abs(distance(perimeterNodes(perimeterNodes.Count - 1), node) + distance(node, perimeterNodes(0)) - distance(perimeterNodes(perimeterNodes.Count - 1), perimeterNodes(0))) < 0.000001 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Planar straight-line length that uses only the x and y coordinates of the two nodes.
        ''' </summary>
        Function distance(ByVal node1 As MeshNode, ByVal node2 As MeshNode)
            Return Math.Sqrt((node1.x - node2.x) ^ 2 + (node1.y - node2.y) ^ 2)
        End Function
    End Class
End Module
