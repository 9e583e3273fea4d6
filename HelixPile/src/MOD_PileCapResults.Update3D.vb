' Builds 3D render geometry for the slab mesh results by emitting every slab node twice, once at
' height SlabH and once at zero, with xg, yg and zg added to every vertex. Each quad therefore
' becomes a closed prism. Each vertex gets a texture coordinate taken from the result quantity
' chosen by SLabFEMresults, mapped through Coloring onto a color-bar position, so the solid is
' shaded by that result. Face and wireframe index lists are built from the quads' node ids into
' the same doubled vertex list, and the filled GraphicsObjectInt is returned. getDeformScale
' separately turns the largest displacement magnitude into a scale factor.
Option Explicit On

Imports HelixPile.PileCapResults
Imports System.Drawing
Imports GMap.NET

Partial Module MOD_PileCapResults


    Partial Public Class PileCapMeshResults

        ''' <summary>
        ''' Every array is sized from SlabNodes.Count (N) and SlabQuads.Count, so both collections
        ''' and the per-node result arrays must be filled before this is called. An empty mesh gives
        ''' arrays with upper bound -1 and loops that never run.
        ''' </summary>
        Public Function update3d(SlabH As Double, ByRef wireoffset As Double, ByRef xg As Double, ByRef yg As Double, ByRef zg As Double)
            Dim planegraphic As New GraphicsObjectInt
            ' Each vertex array holds 2N vertices of 3 coordinates: the top copy of each node
            ' followed by the bottom copy.
            ReDim planegraphic.vertices(6 * SlabNodes.Count - 1)
            ReDim planegraphic.Wirevertices(6 * SlabNodes.Count - 1)
            ReDim planegraphic.colors(6 * SlabNodes.Count - 1)
            ' There are two texture coordinates per vertex over 2N vertices, which gives 4N
            ' entries.
            ReDim planegraphic.texcoords(4 * SlabNodes.Count - 1)
            ReDim planegraphic.Wirecolors(6 * SlabNodes.Count - 1)
            ' Each quad needs 24 indices: six 4-index faces for the solid, and twelve 2-index
            ' edges for the wireframe.
            ReDim planegraphic.indices(24 * SlabQuads.Count - 1)
            ReDim planegraphic.Wireindices(24 * SlabQuads.Count - 1)
            Dim i, j As Integer
            Dim ti As Double
            Dim currentcolor As Color

            'create vertices
            i = 0
            ' The top copy fills vertex slots 0 to N-1 in SlabNodes order. The face loops assume
            ' the node with id k+1 sits in slot k, so node ids must be 1-based and follow list
            ' order.
            For j = 0 To SlabNodes.Count - 1
                planegraphic.vertices(i) = SlabNodes(j).x + xg
                planegraphic.vertices(i + 1) = SlabNodes(j).y + yg
                planegraphic.vertices(i + 2) = SlabH + zg
                planegraphic.Wirevertices(i) = SlabNodes(j).x + xg
                planegraphic.Wirevertices(i + 1) = SlabNodes(j).y + yg
                planegraphic.Wirevertices(i + 2) = SlabH + zg
                i += 3
            Next
            ' The bottom copy fills slots N to 2N-1 at z = zg. Slot N+k always mirrors slot k,
            ' which the index loops rely on.
            For j = 0 To SlabNodes.Count - 1
                planegraphic.vertices(i) = SlabNodes(j).x + xg
                planegraphic.vertices(i + 1) = SlabNodes(j).y + yg
                planegraphic.vertices(i + 2) = 0 + zg
                planegraphic.Wirevertices(i) = SlabNodes(j).x + xg
                planegraphic.Wirevertices(i + 1) = SlabNodes(j).y + yg
                planegraphic.Wirevertices(i + 2) = 0 + zg
                i += 3
            Next
            'create colors
            i = 0
            j = 0

            ' The result arrays are indexed by node position k, so entry k of Dx, q1, Reaction and
            ' the others must belong to SlabNodes(k). Each case pairs a quantity with its own
            ' min/max pair.
            For k As Integer = 0 To SlabNodes.Count - 1
                If SLabFEMresults = 1 Then
                    currentcolor = Coloring.getColor(Dx(k), Dxmin, Dxmax, False)
                    ti = Coloring.getColorBarPosition(Dx(k), Dxmin, Dxmax, False)
                ElseIf SLabFEMresults = 2 Then
                    currentcolor = Coloring.getColor(Dy(k), Dymin, Dymax, False)
                    ti = Coloring.getColorBarPosition(Dy(k), Dymin, Dymax, False)
                ElseIf SLabFEMresults = 3 Then
                    ' Dz is the only quantity passed True as the last argument of both Coloring
                    ' calls.
                    currentcolor = Coloring.getColor(Dz(k), Dzmin, Dzmax, True)
                    ti = Coloring.getColorBarPosition(Dz(k), Dzmin, Dzmax, True)
                ElseIf SLabFEMresults = 4 Then
                    currentcolor = Coloring.getColor(q1(k), q1min, q1max, False)
                    ti = Coloring.getColorBarPosition(q1(k), q1min, q1max, False)
                ElseIf SLabFEMresults = 5 Then
                    currentcolor = Coloring.getColor(q2(k), q2min, q2max, False)
                    ti = Coloring.getColorBarPosition(q2(k), q2min, q2max, False)
                ElseIf SLabFEMresults = 6 Then
                    currentcolor = Coloring.getColor(m11(k), m11min, m11max, False)
                    ti = Coloring.getColorBarPosition(m11(k), m11min, m11max, False)
                ElseIf SLabFEMresults = 7 Then
                    currentcolor = Coloring.getColor(m22(k), m22min, m22max, False)
                    ti = Coloring.getColorBarPosition(m22(k), m22min, m22max, False)
                ElseIf SLabFEMresults = 8 Then
                    currentcolor = Coloring.getColor(Reaction(k), Recmin, Recmax, False)
                    ti = Coloring.getColorBarPosition(Reaction(k), Recmin, Recmax, False)
                ElseIf SLabFEMresults = 9 Then
                    currentcolor = Coloring.getColor(Rx(k), Rxmin, Rxmax, False)
                    ti = Coloring.getColorBarPosition(Rx(k), Rxmin, Rxmax, False)
                ElseIf SLabFEMresults = 10 Then
                    currentcolor = Coloring.getColor(Ry(k), Rymin, Rymax, False)
                    ti = Coloring.getColorBarPosition(Ry(k), Rymin, Rymax, False)
                ElseIf SLabFEMresults = 11 Then
                    currentcolor = Coloring.getColor(Rz(k), Rzmin, Rzmax, False)
                    ti = Coloring.getColorBarPosition(Rz(k), Rzmin, Rzmax, False)
                Else
                    ' With no recognized quantity selected, ti of 0 is clamped to 0.01 below, so
                    ' every vertex lands at the low end of the color bar.
                    ti = 0
                    currentcolor = Color.LightGray
                End If
                ' Vertex colors are set to 1 in every channel for every vertex, so the result
                ' shading comes from the texture coordinate alone.
                planegraphic.colors(i) = 1
                planegraphic.colors(i + 1) = 1
                planegraphic.colors(i + 2) = 1


                ' The color-bar position becomes u and is clamped to [0.01, 0.99]. For example,
                ' 1.2 becomes 0.99, -0.3 becomes 0.01 and 0.5 stays 0.5. This keeps out-of-range
                ' values at the bar's ends. v is fixed at 1.
                planegraphic.texcoords(j) = Math.Min(Math.Max(ti, 0.01), 0.99)
                planegraphic.texcoords(j + 1) = 1
                i += 3
                j += 2
            Next
            ' i and j are not reset, so this loop continues at the bottom-vertex slots (i = 3N, j
            ' = 2N). Bottom vertex N+k gets exactly the same value as top vertex k, so each side
            ' wall shows no gradient between its two levels.
            For k As Integer = 0 To SlabNodes.Count - 1

                If SLabFEMresults = 1 Then
                    currentcolor = Coloring.getColor(Dx(k), Dxmin, Dxmax, False)
                    ti = Coloring.getColorBarPosition(Dx(k), Dxmin, Dxmax, False)
                ElseIf SLabFEMresults = 2 Then
                    currentcolor = Coloring.getColor(Dy(k), Dymin, Dymax, False)
                    ti = Coloring.getColorBarPosition(Dy(k), Dymin, Dymax, False)
                ElseIf SLabFEMresults = 3 Then
                    currentcolor = Coloring.getColor(Dz(k), Dzmin, Dzmax, True)
                    ti = Coloring.getColorBarPosition(Dz(k), Dzmin, Dzmax, True)
                ElseIf SLabFEMresults = 4 Then
                    currentcolor = Coloring.getColor(q1(k), q1min, q1max, False)
                    ti = Coloring.getColorBarPosition(q1(k), q1min, q1max, False)
                ElseIf SLabFEMresults = 5 Then
                    currentcolor = Coloring.getColor(q2(k), q2min, q2max, False)
                    ti = Coloring.getColorBarPosition(q2(k), q2min, q2max, False)
                ElseIf SLabFEMresults = 6 Then
                    currentcolor = Coloring.getColor(m11(k), m11min, m11max, False)
                    ti = Coloring.getColorBarPosition(m11(k), m11min, m11max, False)
                ElseIf SLabFEMresults = 7 Then
                    currentcolor = Coloring.getColor(m22(k), m22min, m22max, False)
                    ti = Coloring.getColorBarPosition(m22(k), m22min, m22max, False)
                ElseIf SLabFEMresults = 8 Then
                    currentcolor = Coloring.getColor(Reaction(k), Recmin, Recmax, False)
                    ti = Coloring.getColorBarPosition(Reaction(k), Recmin, Recmax, False)
                ElseIf SLabFEMresults = 9 Then
                    currentcolor = Coloring.getColor(Rx(k), Rxmin, Rxmax, False)
                    ti = Coloring.getColorBarPosition(Rx(k), Rxmin, Rxmax, False)
                ElseIf SLabFEMresults = 10 Then
                    currentcolor = Coloring.getColor(Ry(k), Rymin, Rymax, False)
                    ti = Coloring.getColorBarPosition(Ry(k), Rymin, Rymax, False)
                ElseIf SLabFEMresults = 11 Then
                    currentcolor = Coloring.getColor(Rz(k), Rzmin, Rzmax, False)
                    ti = Coloring.getColorBarPosition(Rz(k), Rzmin, Rzmax, False)
                Else
                    ti = 0
                    currentcolor = Color.LightGray
                End If
                planegraphic.colors(i) = 1
                planegraphic.colors(i + 1) = 1
                planegraphic.colors(i + 2) = 1


                planegraphic.texcoords(j) = Math.Min(Math.Max(ti, 0.01), 0.99)
                planegraphic.texcoords(j + 1) = 1
                i += 3
                j += 2
            Next


            'create faces
            j = 0
            ' Each quad is written as a prism made of a top face, a bottom face and four side
            ' walls, each as 4 consecutive indices.
            For k As Integer = 0 To SlabQuads.Count - 1
                ' Node ids are 1-based, so subtracting 1 gives the top-copy slot.
                planegraphic.indices(j) = SlabQuads(k).Nodei.id - 1
                planegraphic.indices(j + 1) = SlabQuads(k).nodej.id - 1
                planegraphic.indices(j + 2) = SlabQuads(k).nodek.id - 1
                planegraphic.indices(j + 3) = SlabQuads(k).nodel.id - 1

                ' Adding N selects the bottom copy. With N = 100 and a quad with ids 5, 6, 12 and
                ' 11, the top face is 4, 5, 11, 10 and the bottom face is 104, 105, 111, 110.
                planegraphic.indices(j + 4) = SlabNodes.Count + SlabQuads(k).Nodei.id - 1
                planegraphic.indices(j + 5) = SlabNodes.Count + SlabQuads(k).nodej.id - 1
                planegraphic.indices(j + 6) = SlabNodes.Count + SlabQuads(k).nodek.id - 1
                planegraphic.indices(j + 7) = SlabNodes.Count + SlabQuads(k).nodel.id - 1

                ' Each side wall takes one quad edge, going top i to top j to bottom j to bottom
                ' i. In the same example this gives 4, 5, 105, 104. The same winding pattern
                ' repeats for edges j-k, k-l and l-i.
                planegraphic.indices(j + 8) = SlabQuads(k).Nodei.id - 1
                planegraphic.indices(j + 9) = SlabQuads(k).nodej.id - 1
                planegraphic.indices(j + 10) = SlabNodes.Count + SlabQuads(k).nodej.id - 1
                planegraphic.indices(j + 11) = SlabNodes.Count + SlabQuads(k).Nodei.id - 1

                planegraphic.indices(j + 12) = SlabQuads(k).nodej.id - 1
                planegraphic.indices(j + 13) = SlabQuads(k).nodek.id - 1
                planegraphic.indices(j + 14) = SlabNodes.Count + SlabQuads(k).nodek.id - 1
                planegraphic.indices(j + 15) = SlabNodes.Count + SlabQuads(k).nodej.id - 1

                planegraphic.indices(j + 16) = SlabQuads(k).nodek.id - 1
                planegraphic.indices(j + 17) = SlabQuads(k).nodel.id - 1
                planegraphic.indices(j + 18) = SlabNodes.Count + SlabQuads(k).nodel.id - 1
                planegraphic.indices(j + 19) = SlabNodes.Count + SlabQuads(k).nodek.id - 1

                planegraphic.indices(j + 20) = SlabQuads(k).nodel.id - 1
                planegraphic.indices(j + 21) = SlabQuads(k).Nodei.id - 1
                planegraphic.indices(j + 22) = SlabNodes.Count + SlabQuads(k).Nodei.id - 1
                planegraphic.indices(j + 23) = SlabNodes.Count + SlabQuads(k).nodel.id - 1
                j += 24
            Next
            j = 0
            ' Wire indices come in pairs, each pair being one line segment: four edges of the top
            ' outline, then four of the bottom outline. Edges shared by neighboring quads are
            ' emitted once per quad.
            For k As Integer = 0 To SlabQuads.Count - 1
                planegraphic.Wireindices(j) = SlabQuads(k).Nodei.id - 1
                planegraphic.Wireindices(j + 1) = SlabQuads(k).nodej.id - 1
                planegraphic.Wireindices(j + 2) = SlabQuads(k).nodej.id - 1
                planegraphic.Wireindices(j + 3) = SlabQuads(k).nodek.id - 1
                planegraphic.Wireindices(j + 4) = SlabQuads(k).nodek.id - 1
                planegraphic.Wireindices(j + 5) = SlabQuads(k).nodel.id - 1
                planegraphic.Wireindices(j + 6) = SlabQuads(k).nodel.id - 1
                planegraphic.Wireindices(j + 7) = SlabQuads(k).Nodei.id - 1

                planegraphic.Wireindices(j + 8) = SlabNodes.Count + SlabQuads(k).Nodei.id - 1
                planegraphic.Wireindices(j + 9) = SlabNodes.Count + SlabQuads(k).nodej.id - 1
                planegraphic.Wireindices(j + 10) = SlabNodes.Count + SlabQuads(k).nodej.id - 1
                planegraphic.Wireindices(j + 11) = SlabNodes.Count + SlabQuads(k).nodek.id - 1
                planegraphic.Wireindices(j + 12) = SlabNodes.Count + SlabQuads(k).nodek.id - 1
                planegraphic.Wireindices(j + 13) = SlabNodes.Count + SlabQuads(k).nodel.id - 1
                planegraphic.Wireindices(j + 14) = SlabNodes.Count + SlabQuads(k).nodel.id - 1
                planegraphic.Wireindices(j + 15) = SlabNodes.Count + SlabQuads(k).Nodei.id - 1

                ' The last four segments join each top node to its bottom copy, giving the
                ' vertical edges of the prism.
                planegraphic.Wireindices(j + 16) = SlabQuads(k).Nodei.id - 1
                planegraphic.Wireindices(j + 17) = SlabNodes.Count + SlabQuads(k).Nodei.id - 1
                planegraphic.Wireindices(j + 18) = SlabQuads(k).nodej.id - 1
                planegraphic.Wireindices(j + 19) = SlabNodes.Count + SlabQuads(k).nodej.id - 1
                planegraphic.Wireindices(j + 20) = SlabQuads(k).nodek.id - 1
                planegraphic.Wireindices(j + 21) = SlabNodes.Count + SlabQuads(k).nodek.id - 1
                planegraphic.Wireindices(j + 22) = SlabQuads(k).nodel.id - 1
                planegraphic.Wireindices(j + 23) = SlabNodes.Count + SlabQuads(k).nodel.id - 1
                j += 24
            Next
            ' The function has no declared return type, so the object is returned as Object and
            ' the caller must cast it.
            Return planegraphic

        End Function

        ''' <summary>
        ''' Returns the reciprocal of the largest absolute value among the six extreme displacements
        ''' (Dx, Dy and Dz minima and maxima). For example, Dxmax = 0.002 and Dzmin = -0.005 give a
        ''' maximum of 0.005 and a scale of 200, so the largest deformation scales to one unit.
        ''' </summary>
        Public Function getDeformScale()
            Dim maxvalsi As Double
            'calculate max defoms and scale factor
            maxvalsi = Math.Max(Math.Max(Math.Max(Math.Abs(Dxmax), Math.Abs(Dxmin)), Math.Max(Math.Abs(Dymax), Math.Abs(Dymin))), Math.Max(Math.Abs(Dzmax), Math.Abs(Dzmin)))
            ' If all six extremes are zero, dividing by the Double zero yields positive infinity
            ' rather than raising an exception.
            Return 1 / maxvalsi
        End Function
    End Class

End Module
