' Turns a quad mesh and its nodal results into a displaced solid for 3D display. Each node in
' SlabNodes is moved by scale times its Dx, Dy, Dz displacement and emitted twice, once on a top
' layer and once on a bottom layer. Each quad in SlabQuads becomes a closed box of six faces plus
' a twelve-edge wire outline. update3dDeform builds such a GraphicsObjectInt with a global offset
' and a per-vertex colour-bar coordinate for the result chosen by ModMain.SLabFEMresults, and
' returns it undrawn. draw3dDeformed builds the same topology centred on z = 0 in flat light gray
' and draws it at once. Both methods expect the class's per-node arrays to hold one entry per node
' in SlabNodes order, and both take a node's id minus one as its position in SlabNodes.
Partial Module MOD_PileCapResults
    Partial Public Class PileCapMeshResults



        ''' <summary>
        ''' Builds the displaced solid without drawing it. The top layer sits at SlabH and the
        ''' bottom layer at zero, both shifted by scale times Dz, and xg, yg, zg are added to every
        ''' coordinate. For example, with Dz = -0.004, scale 100, SlabH 0.8 and zg 5, the top z is
        ''' 0.8 - 0.4 + 5 = 5.4 and the bottom z is 4.6. None of the ByRef arguments is assigned, so
        ''' the caller's variables are left unchanged.
        ''' </summary>
        Public Function update3dDeform(SlabH As Double, ByRef wireoffset As Double, ByRef scale As Double, ByRef xg As Double, ByRef yg As Double, ByRef zg As Double)

            Dim Graphic As New GraphicsObjectInt

            ' Each node yields two vertices (top and bottom) of three values each, so the vertex,
            ' wire vertex and colour arrays hold 6 values per node. With 100 nodes that is 600
            ' entries, indices 0 to 599.
            ReDim Graphic.vertices(6 * SlabNodes.Count - 1)
            ReDim Graphic.Wirevertices(6 * SlabNodes.Count - 1)
            ReDim Graphic.colors(6 * SlabNodes.Count - 1)
            ' Texture coordinates take two values (u, v) per vertex, so there are 4 per node.
            ReDim Graphic.texcoords(4 * SlabNodes.Count - 1)

            ReDim Graphic.Wirecolors(6 * SlabNodes.Count - 1)
            ' Each quad contributes six four-index faces and twelve two-index edges, which are 24
            ' indices either way, so the face and wire index arrays have the same size.
            ReDim Graphic.indices(24 * SlabQuads.Count - 1)
            ReDim Graphic.Wireindices(24 * SlabQuads.Count - 1)

            Dim p As Integer = 0
            Dim k As Integer = 0
            ' The first pass fills vertices 0 to N-1, the top layer, where N is SlabNodes.Count. p
            ' advances by three per node and ends at 3N, where the bottom layer continues.
            For i = 0 To SlabNodes.Count - 1
                Graphic.vertices(p) = SlabNodes(i).x + scale * Dx(i) + xg
                Graphic.vertices(p + 1) = SlabNodes(i).y + scale * Dy(i) + yg
                Graphic.vertices(p + 2) = SlabH + scale * Dz(i) + zg

                Graphic.Wirevertices(p) = SlabNodes(i).x + scale * Dx(i) + xg
                Graphic.Wirevertices(p + 1) = SlabNodes(i).y + scale * Dy(i) + yg
                Graphic.Wirevertices(p + 2) = SlabH + scale * Dz(i) + zg
                p = p + 3
            Next

            ' The second pass fills vertices N to 2N-1, the bottom layer, in the same node order,
            ' so the bottom copy of node i is vertex N + i. The index loops below rely on this
            ' offset. Only z differs from the top layer, so the box keeps the thickness SlabH
            ' however far a node moves.
            For i = 0 To SlabNodes.Count - 1

                Graphic.vertices(p) = SlabNodes(i).x + scale * Dx(i) + xg
                Graphic.vertices(p + 1) = SlabNodes(i).y + scale * Dy(i) + yg
                Graphic.vertices(p + 2) = 0.0 + scale * Dz(i) + zg

                Graphic.Wirevertices(p) = SlabNodes(i).x + scale * Dx(i) + xg
                Graphic.Wirevertices(p + 1) = SlabNodes(i).y + scale * Dy(i) + yg
                Graphic.Wirevertices(p + 2) = 0.0 + scale * Dz(i) + zg

                p = p + 3
            Next

            ' The colour and texture cursors restart at zero. p walks three colour values per
            ' vertex and k walks two texture values per vertex, over the same 2N vertices in the
            ' same order as the positions.
            p = 0
            k = 0

            ' This is the top-layer colouring. ModMain.SLabFEMresults (1 to 11) picks one per-node
            ' result array and its own min/max pair, and col becomes that node's colour-bar
            ' position as returned by Coloring.getColorBarPosition.
            For i = 0 To SlabNodes.Count - 1

                Dim col As Double
                If ModMain.SLabFEMresults = 1 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(Dx(i), Dxmin, Dxmax, False)
                    col = Coloring.getColorBarPosition(Dx(i), Dxmin, Dxmax, False)
                ElseIf ModMain.SLabFEMresults = 2 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(Dy(i), Dymin, Dymax, False)
                    col = Coloring.getColorBarPosition(Dy(i), Dymin, Dymax, False)
                ElseIf ModMain.SLabFEMresults = 3 Then
                    ' Only the Dz case passes True as the last argument to both Coloring calls;
                    ' the other ten cases pass False.
                    Dim tcol As System.Drawing.Color = Coloring.getColor(Dz(i), Dzmin, Dzmax, True)
                    col = Coloring.getColorBarPosition(Dz(i), Dzmin, Dzmax, True)
                ElseIf ModMain.SLabFEMresults = 4 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(q1(i), q1min, q1max, False)
                    col = Coloring.getColorBarPosition(q1(i), q1min, q1max, False)
                ElseIf ModMain.SLabFEMresults = 5 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(q2(i), q2min, q2max, False)
                    col = Coloring.getColorBarPosition(q2(i), q2min, q2max, False)
                ElseIf ModMain.SLabFEMresults = 6 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(m11(i), m11min, m11max, False)
                    col = Coloring.getColorBarPosition(m11(i), m11min, m11max, False)
                ElseIf ModMain.SLabFEMresults = 7 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(m22(i), m22min, m22max, False)
                    col = Coloring.getColorBarPosition(m22(i), m22min, m22max, False)
                ElseIf ModMain.SLabFEMresults = 8 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(Reaction(i), Recmin, Recmax, False)
                    col = Coloring.getColorBarPosition(Reaction(i), Recmin, Recmax, False)
                ElseIf ModMain.SLabFEMresults = 9 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(Rx(i), Rxmin, Rxmax, False)
                    col = Coloring.getColorBarPosition(Rx(i), Rxmin, Rxmax, False)
                ElseIf ModMain.SLabFEMresults = 10 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(Ry(i), Rymin, Rymax, False)
                    col = Coloring.getColorBarPosition(Ry(i), Rymin, Rymax, False)
                ElseIf ModMain.SLabFEMresults = 11 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(Rz(i), Rzmin, Rzmax, False)
                    col = Coloring.getColorBarPosition(Rz(i), Rzmin, Rzmax, False)
                Else
                    ' When no recognised result is selected, col stays 0 and the clamp below turns
                    ' it into u = 0.01, so every vertex gets the same texture coordinate.
                    col = 0
                    Dim tcol As System.Drawing.Color = Drawing.Color.LightGray
                End If

                ' The vertex colour is plain white (1, 1, 1) for every vertex, so it carries no
                ' result information. The result shows only through the texture coordinate set
                ' next.
                Graphic.colors(p) = 1
                Graphic.colors(p + 1) = 1
                Graphic.colors(p + 2) = 1

                ' u is clamped to [0.01, 0.99], which keeps it off the exact ends 0 and 1. For
                ' example, a position of 1.2 becomes 0.99 and -0.3 becomes 0.01. v is fixed at 1,
                ' so only u varies along the colour bar.
                Graphic.texcoords(k) = Math.Min(Math.Max(col, 0.01), 0.99)
                Graphic.texcoords(k + 1) = 1
                p = p + 3
                k = k + 2
            Next


            ' The bottom-layer colouring repeats the same selection per node, so bottom vertex N +
            ' i receives exactly the same u as top vertex i. Side faces therefore show no colour
            ' change through the thickness. p and k continue from 3N and 2N.
            For i = 0 To SlabNodes.Count - 1


                Dim col As Double
                If ModMain.SLabFEMresults = 1 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(Dx(i), Dxmin, Dxmax, False)
                    col = Coloring.getColorBarPosition(Dx(i), Dxmin, Dxmax, False)
                ElseIf ModMain.SLabFEMresults = 2 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(Dy(i), Dymin, Dymax, False)
                    col = Coloring.getColorBarPosition(Dy(i), Dymin, Dymax, False)
                ElseIf ModMain.SLabFEMresults = 3 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(Dz(i), Dzmin, Dzmax, True)
                    col = Coloring.getColorBarPosition(Dz(i), Dzmin, Dzmax, True)
                ElseIf ModMain.SLabFEMresults = 4 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(q1(i), q1min, q1max, False)
                    col = Coloring.getColorBarPosition(q1(i), q1min, q1max, False)
                ElseIf ModMain.SLabFEMresults = 5 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(q2(i), q2min, q2max, False)
                    col = Coloring.getColorBarPosition(q2(i), q2min, q2max, False)
                ElseIf ModMain.SLabFEMresults = 6 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(m11(i), m11min, m11max, False)
                    col = Coloring.getColorBarPosition(m11(i), m11min, m11max, False)
                ElseIf ModMain.SLabFEMresults = 7 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(m22(i), m22min, m22max, False)
                    col = Coloring.getColorBarPosition(m22(i), m22min, m22max, False)
                ElseIf ModMain.SLabFEMresults = 8 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(Reaction(i), Recmin, Recmax, False)
                    col = Coloring.getColorBarPosition(Reaction(i), Recmin, Recmax, False)
                ElseIf ModMain.SLabFEMresults = 9 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(Rx(i), Rxmin, Rxmax, False)
                    col = Coloring.getColorBarPosition(Rx(i), Rxmin, Rxmax, False)
                ElseIf ModMain.SLabFEMresults = 10 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(Ry(i), Rymin, Rymax, False)
                    col = Coloring.getColorBarPosition(Ry(i), Rymin, Rymax, False)
                ElseIf ModMain.SLabFEMresults = 11 Then
                    Dim tcol As System.Drawing.Color = Coloring.getColor(Rz(i), Rzmin, Rzmax, False)
                    col = Coloring.getColorBarPosition(Rz(i), Rzmin, Rzmax, False)
                Else
                    col = 0
                    Dim tcol As System.Drawing.Color = Drawing.Color.LightGray
                End If


                Graphic.colors(p) = 1
                Graphic.colors(p + 1) = 1
                Graphic.colors(p + 2) = 1

                Graphic.texcoords(k) = Math.Min(Math.Max(col, 0.01), 0.99)
                Graphic.texcoords(k + 1) = 1
                p = p + 3
                k = k + 2
            Next


            ' For each quad there are six four-vertex faces: top, bottom, then one side face for
            ' each of the edges i-j, j-k, k-l and l-i.
            p = 0
            For i = 0 To SlabQuads.Count - 1
                ' Node ids are taken as one-based, so id - 1 is the top vertex and N + id - 1 the
                ' bottom vertex. For example, with N = 100 and a quad on ids 5, 6, 17, 16, the top
                ' face is 4, 5, 16, 15 and the bottom face is 104, 105, 116, 115.
                Graphic.indices(p) = SlabQuads(i).Nodei.id - 1
                Graphic.indices(p + 1) = SlabQuads(i).nodej.id - 1
                Graphic.indices(p + 2) = SlabQuads(i).nodek.id - 1
                Graphic.indices(p + 3) = SlabQuads(i).nodel.id - 1

                Graphic.indices(p + 4) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                Graphic.indices(p + 5) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                Graphic.indices(p + 6) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                Graphic.indices(p + 7) = SlabNodes.Count + SlabQuads(i).nodel.id - 1

                ' Each side face walks top i, top j, bottom j, bottom i, going round the rectangle
                ' under one edge. For the example quad the i-j side is 4, 5, 105, 104. The other
                ' three edges follow the same top-forward, bottom-reversed pattern.
                Graphic.indices(p + 8) = SlabQuads(i).Nodei.id - 1
                Graphic.indices(p + 9) = SlabQuads(i).nodej.id - 1
                Graphic.indices(p + 10) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                Graphic.indices(p + 11) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1

                Graphic.indices(p + 12) = SlabQuads(i).nodej.id - 1
                Graphic.indices(p + 13) = SlabQuads(i).nodek.id - 1
                Graphic.indices(p + 14) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                Graphic.indices(p + 15) = SlabNodes.Count + SlabQuads(i).nodej.id - 1

                Graphic.indices(p + 16) = SlabQuads(i).nodek.id - 1
                Graphic.indices(p + 17) = SlabQuads(i).nodel.id - 1
                Graphic.indices(p + 18) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                Graphic.indices(p + 19) = SlabNodes.Count + SlabQuads(i).nodek.id - 1

                Graphic.indices(p + 20) = SlabQuads(i).nodel.id - 1
                Graphic.indices(p + 21) = SlabQuads(i).Nodei.id - 1
                Graphic.indices(p + 22) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                Graphic.indices(p + 23) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                p = p + 24
            Next


            ' Wire indices come in pairs, one line segment per pair. There are four edges round
            ' the top layer, four round the bottom, then four vertical edges joining each corner
            ' to its bottom copy.
            p = 0
            For i = 0 To SlabQuads.Count - 1

                Graphic.Wireindices(p) = SlabQuads(i).Nodei.id - 1
                Graphic.Wireindices(p + 1) = SlabQuads(i).nodej.id - 1

                Graphic.Wireindices(p + 2) = SlabQuads(i).nodej.id - 1
                Graphic.Wireindices(p + 3) = SlabQuads(i).nodek.id - 1

                Graphic.Wireindices(p + 4) = SlabQuads(i).nodek.id - 1
                Graphic.Wireindices(p + 5) = SlabQuads(i).nodel.id - 1

                Graphic.Wireindices(p + 6) = SlabQuads(i).nodel.id - 1
                Graphic.Wireindices(p + 7) = SlabQuads(i).Nodei.id - 1

                ' The bottom outline repeats the top loop shifted by N. For the example quad that
                ' gives 104-105, 105-116, 116-115 and 115-104.
                Graphic.Wireindices(p + 8) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                Graphic.Wireindices(p + 9) = SlabNodes.Count + SlabQuads(i).nodej.id - 1

                Graphic.Wireindices(p + 10) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                Graphic.Wireindices(p + 11) = SlabNodes.Count + SlabQuads(i).nodek.id - 1

                Graphic.Wireindices(p + 12) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                Graphic.Wireindices(p + 13) = SlabNodes.Count + SlabQuads(i).nodel.id - 1

                Graphic.Wireindices(p + 14) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                Graphic.Wireindices(p + 15) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1

                ' These are the vertical corner edges. Each quad emits all of its own edges, so an
                ' edge shared by two neighbouring quads appears twice in the index list.
                Graphic.Wireindices(p + 16) = SlabQuads(i).Nodei.id - 1
                Graphic.Wireindices(p + 17) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1

                Graphic.Wireindices(p + 18) = SlabQuads(i).nodej.id - 1
                Graphic.Wireindices(p + 19) = SlabNodes.Count + SlabQuads(i).nodej.id - 1

                Graphic.Wireindices(p + 20) = SlabQuads(i).nodek.id - 1
                Graphic.Wireindices(p + 21) = SlabNodes.Count + SlabQuads(i).nodek.id - 1

                Graphic.Wireindices(p + 22) = SlabQuads(i).nodel.id - 1
                Graphic.Wireindices(p + 23) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                p = p + 24
            Next


            ' The object is handed back undrawn, so when it is rendered is left to the caller.
            Return Graphic


        End Function

        ''' <summary>
        ''' Builds and at once draws the same box topology, but centred on z = 0, with the top layer
        ''' at +SlabH/2 and the bottom at -SlabH/2. It adds no xg, yg, zg offset, sets no texture
        ''' coordinates and uses a single flat colour.
        ''' </summary>
        Public Sub draw3dDeformed(SlabH As Double, scale As Double)
            Dim Graphic As New GraphicsObjectInt

            ' The sizing matches update3dDeform: six values per node for the two layers and 24
            ' indices per quad. No texture coordinate array is allocated here.
            ReDim Graphic.vertices(6 * SlabNodes.Count - 1)
            ReDim Graphic.Wirevertices(6 * SlabNodes.Count - 1)
            ReDim Graphic.colors(6 * SlabNodes.Count - 1)
            ReDim Graphic.Wirecolors(6 * SlabNodes.Count - 1)
            ReDim Graphic.indices(24 * SlabQuads.Count - 1)
            ReDim Graphic.Wireindices(24 * SlabQuads.Count - 1)

            Dim p As Integer = 0
            For i = 0 To SlabNodes.Count - 1
                Graphic.vertices(p) = SlabNodes(i).x + scale * Dx(i)
                Graphic.vertices(p + 1) = SlabNodes(i).y + scale * Dy(i)
                Graphic.vertices(p + 2) = SlabH / 2 + scale * Dz(i)

                Graphic.Wirevertices(p) = SlabNodes(i).x + scale * Dx(i)
                Graphic.Wirevertices(p + 1) = SlabNodes(i).y + scale * Dy(i)
                ' Wire vertices sit 5 % farther from the mid-plane than the face vertices, so the
                ' outline lies just outside the solid. With SlabH = 0.8 the faces are at ±0.4 and
                ' the wires at ±0.42, before the Dz shift.
                Graphic.Wirevertices(p + 2) = 1.05 * SlabH / 2 + scale * Dz(i)
                p = p + 3
            Next

            For i = 0 To SlabNodes.Count - 1

                Graphic.vertices(p) = SlabNodes(i).x + scale * Dx(i)
                Graphic.vertices(p + 1) = SlabNodes(i).y + scale * Dy(i)
                ' This is the bottom layer, again vertex N + i for node i, mirrored about the
                ' mid-plane.
                Graphic.vertices(p + 2) = -SlabH / 2 + scale * Dz(i)

                Graphic.Wirevertices(p) = SlabNodes(i).x + scale * Dx(i)
                Graphic.Wirevertices(p + 1) = SlabNodes(i).y + scale * Dy(i)
                Graphic.Wirevertices(p + 2) = -1.05 * SlabH / 2 + scale * Dz(i)

                p = p + 3
            Next

            ' Every vertex, top and bottom, gets LightGray. The colour's 0 to 255 byte channels
            ' are divided by 255.0 to give the 0 to 1 range used in the colour array, matching the
            ' white 1, 1, 1 in update3dDeform.
            p = 0
            For i = 0 To SlabNodes.Count - 1

                Dim col As System.Drawing.Color = Drawing.Color.LightGray
                Graphic.colors(p) = col.R / 255.0
                Graphic.colors(p + 1) = col.G / 255.0
                Graphic.colors(p + 2) = col.B / 255.0
                p = p + 3
            Next

            For i = 0 To SlabNodes.Count - 1
                Dim col As System.Drawing.Color = Drawing.Color.LightGray
                Graphic.colors(p) = col.R / 255.0
                Graphic.colors(p + 1) = col.G / 255.0
                Graphic.colors(p + 2) = col.B / 255.0
                p = p + 3
            Next


            ' The face indices are identical to update3dDeform's and rely on the same top i /
            ' bottom N + i layout and one-based node ids.
            p = 0
            For i = 0 To SlabQuads.Count - 1
                Graphic.indices(p) = SlabQuads(i).Nodei.id - 1
                Graphic.indices(p + 1) = SlabQuads(i).nodej.id - 1
                Graphic.indices(p + 2) = SlabQuads(i).nodek.id - 1
                Graphic.indices(p + 3) = SlabQuads(i).nodel.id - 1

                Graphic.indices(p + 4) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                Graphic.indices(p + 5) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                Graphic.indices(p + 6) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                Graphic.indices(p + 7) = SlabNodes.Count + SlabQuads(i).nodel.id - 1

                Graphic.indices(p + 8) = SlabQuads(i).Nodei.id - 1
                Graphic.indices(p + 9) = SlabQuads(i).nodej.id - 1
                Graphic.indices(p + 10) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                Graphic.indices(p + 11) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1

                Graphic.indices(p + 12) = SlabQuads(i).nodej.id - 1
                Graphic.indices(p + 13) = SlabQuads(i).nodek.id - 1
                Graphic.indices(p + 14) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                Graphic.indices(p + 15) = SlabNodes.Count + SlabQuads(i).nodej.id - 1

                Graphic.indices(p + 16) = SlabQuads(i).nodek.id - 1
                Graphic.indices(p + 17) = SlabQuads(i).nodel.id - 1
                Graphic.indices(p + 18) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                Graphic.indices(p + 19) = SlabNodes.Count + SlabQuads(i).nodek.id - 1

                Graphic.indices(p + 20) = SlabQuads(i).nodel.id - 1
                Graphic.indices(p + 21) = SlabQuads(i).Nodei.id - 1
                Graphic.indices(p + 22) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                Graphic.indices(p + 23) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                p = p + 24
            Next


            ' The wire segments also match update3dDeform: a top loop, a bottom loop and four
            ' verticals per quad.
            p = 0
            For i = 0 To SlabQuads.Count - 1

                Graphic.Wireindices(p) = SlabQuads(i).Nodei.id - 1
                Graphic.Wireindices(p + 1) = SlabQuads(i).nodej.id - 1

                Graphic.Wireindices(p + 2) = SlabQuads(i).nodej.id - 1
                Graphic.Wireindices(p + 3) = SlabQuads(i).nodek.id - 1

                Graphic.Wireindices(p + 4) = SlabQuads(i).nodek.id - 1
                Graphic.Wireindices(p + 5) = SlabQuads(i).nodel.id - 1

                Graphic.Wireindices(p + 6) = SlabQuads(i).nodel.id - 1
                Graphic.Wireindices(p + 7) = SlabQuads(i).Nodei.id - 1

                Graphic.Wireindices(p + 8) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                Graphic.Wireindices(p + 9) = SlabNodes.Count + SlabQuads(i).nodej.id - 1

                Graphic.Wireindices(p + 10) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                Graphic.Wireindices(p + 11) = SlabNodes.Count + SlabQuads(i).nodek.id - 1

                Graphic.Wireindices(p + 12) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                Graphic.Wireindices(p + 13) = SlabNodes.Count + SlabQuads(i).nodel.id - 1

                Graphic.Wireindices(p + 14) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                Graphic.Wireindices(p + 15) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1

                Graphic.Wireindices(p + 16) = SlabQuads(i).Nodei.id - 1
                Graphic.Wireindices(p + 17) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1

                Graphic.Wireindices(p + 18) = SlabQuads(i).nodej.id - 1
                Graphic.Wireindices(p + 19) = SlabNodes.Count + SlabQuads(i).nodej.id - 1

                Graphic.Wireindices(p + 20) = SlabQuads(i).nodek.id - 1
                Graphic.Wireindices(p + 21) = SlabNodes.Count + SlabQuads(i).nodek.id - 1

                Graphic.Wireindices(p + 22) = SlabQuads(i).nodel.id - 1
                Graphic.Wireindices(p + 23) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                p = p + 24
            Next

            ' Faces are drawn before the wire outline, from the arrays just filled; the method
            ' returns nothing.
            Graphic.drawGraphics()
            Graphic.drawWire()

        End Sub


    End Class

End Module
