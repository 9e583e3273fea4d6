' Turns a slab finite-element result into a solid, colour-coded 3D mesh of the deformed pile cap
' and hands it to a GraphicsObjectInt for drawing. Each slab node yields two vertices, a top one
' at height SlabH and a bottom one at height zero, both moved by the scaled displacements Dx, Dy
' and Dz, so the slab keeps its thickness as it deforms. The result quantity chosen by
' SLabFEMresults becomes a texture coordinate per vertex, and each quad becomes filled faces and
' wire edges over both layers and its sides. The buffers are filled in a fixed order (vertices,
' then colours and texture coordinates, then face and wire indices) and are drawn only at the end.
Partial Module MOD_PileCapResults

    Partial Public Class PileCapMeshResults

        ''' <summary>
        ''' Reads SlabNodes, SlabQuads, the per-node result arrays and their min/max bounds from the
        ''' class. The displacement and result arrays must follow the same order as SlabNodes,
        ''' because node i's values are all read at position i. Only scale enters the geometry, and
        ''' the wire and fill buffers receive identical coordinates.
        ''' </summary>
        Public Sub draw3dDeform(SlabH As Double, ByRef wireoffset As Double, ByRef scale As Double)
            Dim slabinfo As New GraphicsObjectInt

            ' Vertex buffers hold two layers of flat x, y, z triples, 3 values per node on top and
            ' 3 on the bottom, hence 6 per node. With 10 nodes that is 60 values, and vertex k
            ' sits at positions 3k to 3k+2.
            ReDim slabinfo.vertices(0 To 6 * SlabNodes.Count - 1)
            ReDim slabinfo.Wirevertices(0 To 6 * SlabNodes.Count - 1)
            ReDim slabinfo.colors(0 To 6 * SlabNodes.Count - 1)
            ' Two texture coordinates per vertex across two layers gives 4 per node.
            ReDim slabinfo.texcoords(0 To 4 * SlabNodes.Count - 1)
            ReDim slabinfo.Wirecolors(0 To 6 * SlabNodes.Count - 1)
            ' Each quad needs 24 face indices: 4 for its top face, 4 for its bottom face and 4 for
            ' each of its four side faces. The wire buffer also needs 24: four top edges, four
            ' bottom edges and four vertical edges, at two indices per edge.
            ReDim slabinfo.indices(0 To 24 * SlabQuads.Count - 1)
            ReDim slabinfo.Wireindices(0 To 24 * SlabQuads.Count - 1)


            ' p walks the flat coordinate arrays in steps of 3. It is not reset before the bottom
            ' loop, so the bottom layer starts right after the top one, at vertex index
            ' SlabNodes.Count.
            Dim p = 0
            For i = 0 To SlabNodes.Count - 1
                slabinfo.vertices(p) = SlabNodes(i).x + scale * Dx(i)
                slabinfo.vertices(p + 1) = SlabNodes(i).y + scale * Dy(i)
                ' Top layer: the undeformed top sits at SlabH and is shifted by the scaled
                ' vertical displacement. For example, SlabH 0.8, scale 100 and Dz -0.002 give z =
                ' 0.6.
                slabinfo.vertices(p + 2) = SlabH + scale * Dz(i)
                slabinfo.Wirevertices(p) = SlabNodes(i).x + scale * Dx(i)
                slabinfo.Wirevertices(p + 1) = SlabNodes(i).y + scale * Dy(i)
                slabinfo.Wirevertices(p + 2) = SlabH + scale * Dz(i)
                p = p + 3
            Next
            For i = 0 To SlabNodes.Count - 1
                slabinfo.vertices(p) = SlabNodes(i).x + scale * Dx(i)
                slabinfo.vertices(p + 1) = SlabNodes(i).y + scale * Dy(i)
                ' The bottom layer starts from z = 0 and gets the same scaled Dz. With the numbers
                ' above it lands at -0.2, so the 0.8 thickness is preserved.
                slabinfo.vertices(p + 2) = 0.0 + scale * Dz(i)
                slabinfo.Wirevertices(p) = SlabNodes(i).x + scale * Dx(i)
                slabinfo.Wirevertices(p + 1) = SlabNodes(i).y + scale * Dy(i)
                slabinfo.Wirevertices(p + 2) = 0.0 + scale * Dz(i)
                p = p + 3
            Next


            ' p steps through colours by 3 and q through texture coordinates by 2. Both carry on
            ' from the top-layer loop into the bottom-layer loop, so vertex k gets its colours at
            ' 3k and its texcoords at 2k.
            p = 0
            Dim q = 0
            Dim value As Double
            Dim cc As Color
            For i = 0 To SlabNodes.Count - 1
                ' SLabFEMresults picks which per-node array, and which precomputed min/max pair,
                ' is mapped onto the colour bar. Each value from 1 to 11 selects one array.
                If SLabFEMresults = 1 Then 'deformationx
                    Dim col = Coloring.getColor(Dx(i), Dxmin, Dxmax, False)
                    cc = col
                    value = Coloring.getColorBarPosition(Dx(i), Dxmin, Dxmax, False)
                ElseIf SLabFEMresults = 2 Then 'deformationy
                    Dim col = Coloring.getColor(Dy(i), Dymin, Dymax, False)
                    cc = col
                    value = Coloring.getColorBarPosition(Dy(i), Dymin, Dymax, False)
                ElseIf SLabFEMresults = 3 Then 'deformationz
                    ' Only this deformation z case passes True as the last argument of both
                    ' coloring calls. Every other case passes False.
                    Dim col = Coloring.getColor(Dz(i), Dzmin, Dzmax, True)
                    cc = col
                    value = Coloring.getColorBarPosition(Dz(i), Dzmin, Dzmax, True)
                ElseIf SLabFEMresults = 4 Then
                    Dim col = Coloring.getColor(q1(i), q1min, q1max, False)
                    cc = col
                    value = Coloring.getColorBarPosition(q1(i), q1min, q1max, False)
                ElseIf SLabFEMresults = 5 Then
                    Dim col = Coloring.getColor(q2(i), q2min, q2max, False)
                    cc = col
                    value = Coloring.getColorBarPosition(q2(i), q2min, q2max, False)
                ElseIf SLabFEMresults = 6 Then
                    Dim col = Coloring.getColor(m11(i), m11min, m11max, False)
                    cc = col
                    value = Coloring.getColorBarPosition(m11(i), m11min, m11max, False)
                ElseIf SLabFEMresults = 7 Then
                    Dim col = Coloring.getColor(m22(i), m22min, m22max, False)
                    cc = col
                    value = Coloring.getColorBarPosition(m22(i), m22min, m22max, False)
                ElseIf SLabFEMresults = 8 Then
                    Dim col = Coloring.getColor(Reaction(i), Recmin, Recmax, False)
                    cc = col
                    value = Coloring.getColorBarPosition(Reaction(i), Recmin, Recmax, False)
                ElseIf SLabFEMresults = 9 Then
                    Dim col = Coloring.getColor(Rx(i), Rxmin, Rxmax, False)
                    cc = col
                    value = Coloring.getColorBarPosition(Rx(i), Rxmin, Rxmax, False)
                ElseIf SLabFEMresults = 10 Then
                    Dim col = Coloring.getColor(Ry(i), Rymin, Rymax, False)
                    cc = col
                    value = Coloring.getColorBarPosition(Ry(i), Rymin, Rymax, False)
                ElseIf SLabFEMresults = 11 Then
                    Dim col = Coloring.getColor(Rz(i), Rzmin, Rzmax, False)
                    cc = col
                    value = Coloring.getColorBarPosition(Rz(i), Rzmin, Rzmax, False)
                Else
                    ' Any SLabFEMresults outside 1 to 11 falls here, so every vertex gets colour
                    ' bar position 0, which the clamp below raises to 0.01.
                    value = 0.0 'no Slabres
                    cc = Color.LightGray
                End If
                ' Vertex colours are always white, whatever result is selected. The per-vertex
                ' result reaches the buffers only through the texture coordinate below.
                slabinfo.colors(p) = 1.0
                slabinfo.colors(p + 1) = 1.0
                slabinfo.colors(p + 2) = 1.0
                ' The colour bar position is clamped into 0.01 to 0.99 before narrowing to Single.
                ' A position of -0.3 becomes 0.01, 1.2 becomes 0.99 and 0.5 stays 0.5.
                slabinfo.texcoords(q) = CSng(Math.Min(Math.Max(value, 0.01), 0.99))
                ' The second coordinate is fixed at 1.0, so only the first coordinate varies with
                ' the result.
                slabinfo.texcoords(q + 1) = 1.0
                p = p + 3
                q = q + 2
            Next
            ' The bottom-layer pass repeats the same selection for the same node index. A node's
            ' top and bottom vertices therefore get identical texture coordinates.
            For i = 0 To SlabNodes.Count - 1
                Dim value2 As Double

                If SLabFEMresults = 1 Then 'deformationx
                    Dim col = Coloring.getColor(Dx(i), Dxmin, Dxmax, False)
                    cc = col
                    value2 = Coloring.getColorBarPosition(Dx(i), Dxmin, Dxmax, False)
                ElseIf SLabFEMresults = 2 Then 'deformationy
                    Dim col = Coloring.getColor(Dy(i), Dymin, Dymax, False)
                    cc = col
                    value2 = Coloring.getColorBarPosition(Dy(i), Dymin, Dymax, False)
                ElseIf SLabFEMresults = 3 Then 'deformationz
                    Dim col = Coloring.getColor(Dz(i), Dzmin, Dzmax, True)
                    cc = col
                    value2 = Coloring.getColorBarPosition(Dz(i), Dzmin, Dzmax, True)
                ElseIf SLabFEMresults = 4 Then
                    Dim col = Coloring.getColor(q1(i), q1min, q1max, False)
                    cc = col
                    value2 = Coloring.getColorBarPosition(q1(i), q1min, q1max, False)
                ElseIf SLabFEMresults = 5 Then
                    Dim col = Coloring.getColor(q2(i), q2min, q2max, False)
                    cc = col
                    value2 = Coloring.getColorBarPosition(q2(i), q2min, q2max, False)
                ElseIf SLabFEMresults = 6 Then
                    Dim col = Coloring.getColor(m11(i), m11min, m11max, False)
                    cc = col
                    value2 = Coloring.getColorBarPosition(m11(i), m11min, m11max, False)
                ElseIf SLabFEMresults = 7 Then
                    Dim col = Coloring.getColor(m22(i), m22min, m22max, False)
                    cc = col
                    value2 = Coloring.getColorBarPosition(m22(i), m22min, m22max, False)
                ElseIf SLabFEMresults = 8 Then
                    Dim col = Coloring.getColor(Reaction(i), Recmin, Recmax, False)
                    cc = col
                    value2 = Coloring.getColorBarPosition(Reaction(i), Recmin, Recmax, False)
                ElseIf SLabFEMresults = 9 Then
                    Dim col = Coloring.getColor(Rx(i), Rxmin, Rxmax, False)
                    cc = col
                    value2 = Coloring.getColorBarPosition(Rx(i), Rxmin, Rxmax, False)
                ElseIf SLabFEMresults = 10 Then
                    Dim col = Coloring.getColor(Ry(i), Rymin, Rymax, False)
                    cc = col
                    value2 = Coloring.getColorBarPosition(Ry(i), Rymin, Rymax, False)
                ElseIf SLabFEMresults = 11 Then
                    Dim col = Coloring.getColor(Rz(i), Rzmin, Rzmax, False)
                    cc = col
                    value2 = Coloring.getColorBarPosition(Rz(i), Rzmin, Rzmax, False)
                Else
                    value2 = 0.0 'no Slabres
                    cc = System.Drawing.Color.LightGray
                End If
                slabinfo.colors(p) = 1.0
                slabinfo.colors(p + 1) = 1.0
                slabinfo.colors(p + 2) = 1.0
                slabinfo.texcoords(q) = CSng(Math.Min(Math.Max(value2, 0.01), 0.99))
                slabinfo.texcoords(q + 1) = 1.0
                p = p + 3
                q = q + 2
            Next

            ' Node ids are 1-based, so id - 1 is the top vertex index and SlabNodes.Count + id - 1
            ' is the matching bottom vertex. With 10 nodes, node id 3 maps to top vertex 2 and
            ' bottom vertex 12. This reaches the right vertex only if each node's id equals its
            ' position in SlabNodes plus one.
            p = 0
            For i = 0 To SlabQuads.Count - 1
                ' The top face follows the quad's node order i, j, k, l.
                slabinfo.indices(p) = SlabQuads(i).Nodei.id - 1
                slabinfo.indices(p + 1) = SlabQuads(i).nodej.id - 1
                slabinfo.indices(p + 2) = SlabQuads(i).nodek.id - 1
                slabinfo.indices(p + 3) = SlabQuads(i).nodel.id - 1

                ' The bottom face repeats the same order on the bottom layer.
                slabinfo.indices(p + 4) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                slabinfo.indices(p + 5) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                slabinfo.indices(p + 6) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                slabinfo.indices(p + 7) = SlabNodes.Count + SlabQuads(i).nodel.id - 1

                ' There are four side faces, one per quad edge (i-j, j-k, k-l, l-i). Each runs top
                ' start, top end, bottom end, bottom start, so its four corners go around the face
                ' in order. A side shared by two neighbouring quads is written once for each quad.
                slabinfo.indices(p + 8) = SlabQuads(i).Nodei.id - 1
                slabinfo.indices(p + 9) = SlabQuads(i).nodej.id - 1
                slabinfo.indices(p + 10) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                slabinfo.indices(p + 11) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                slabinfo.indices(p + 12) = SlabQuads(i).nodej.id - 1
                slabinfo.indices(p + 13) = SlabQuads(i).nodek.id - 1
                slabinfo.indices(p + 14) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                slabinfo.indices(p + 15) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                slabinfo.indices(p + 16) = SlabQuads(i).nodek.id - 1
                slabinfo.indices(p + 17) = SlabQuads(i).nodel.id - 1
                slabinfo.indices(p + 18) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                slabinfo.indices(p + 19) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                slabinfo.indices(p + 20) = SlabQuads(i).nodel.id - 1
                slabinfo.indices(p + 21) = SlabQuads(i).Nodei.id - 1
                slabinfo.indices(p + 22) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                slabinfo.indices(p + 23) = SlabNodes.Count + SlabQuads(i).nodel.id - 1

                p = p + 24
            Next
            ' Wire indices are laid out as consecutive pairs, and each pair names the two ends of
            ' one edge.
            p = 0
            For i = 0 To SlabQuads.Count - 1
                ' Top outline: the pairs (i,j), (j,k), (k,l) and (l,i) close the quad's loop.
                slabinfo.Wireindices(p) = SlabQuads(i).Nodei.id - 1
                slabinfo.Wireindices(p + 1) = SlabQuads(i).nodej.id - 1
                slabinfo.Wireindices(p + 2) = SlabQuads(i).nodej.id - 1
                slabinfo.Wireindices(p + 3) = SlabQuads(i).nodek.id - 1
                slabinfo.Wireindices(p + 4) = SlabQuads(i).nodek.id - 1
                slabinfo.Wireindices(p + 5) = SlabQuads(i).nodel.id - 1
                slabinfo.Wireindices(p + 6) = SlabQuads(i).nodel.id - 1
                slabinfo.Wireindices(p + 7) = SlabQuads(i).Nodei.id - 1

                ' Same closed loop on the bottom layer, offset by SlabNodes.Count.
                slabinfo.Wireindices(p + 8) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                slabinfo.Wireindices(p + 9) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                slabinfo.Wireindices(p + 10) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                slabinfo.Wireindices(p + 11) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                slabinfo.Wireindices(p + 12) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                slabinfo.Wireindices(p + 13) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                slabinfo.Wireindices(p + 14) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                slabinfo.Wireindices(p + 15) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1

                ' Vertical edges join each corner's top vertex to its bottom vertex, one pair per
                ' corner.
                slabinfo.Wireindices(p + 16) = SlabQuads(i).Nodei.id - 1
                slabinfo.Wireindices(p + 17) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                slabinfo.Wireindices(p + 18) = SlabQuads(i).nodej.id - 1
                slabinfo.Wireindices(p + 19) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                slabinfo.Wireindices(p + 20) = SlabQuads(i).nodek.id - 1
                slabinfo.Wireindices(p + 21) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                slabinfo.Wireindices(p + 22) = SlabQuads(i).nodel.id - 1
                slabinfo.Wireindices(p + 23) = SlabNodes.Count + SlabQuads(i).nodel.id - 1

                p = p + 24
            Next

            ' Drawing happens only after every buffer is filled, and the wireframe call comes
            ' before the textured fill.
            slabinfo.drawWire()
            slabinfo.drawGraphicsTexture(1)
        End Sub
    End Class
End Module
