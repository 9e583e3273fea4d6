' Renders a pile-cap slab's finite-element results as a 3D prism. The quad mesh in SlabNodes and
' SlabQuads is extruded from z = 0 up to the given slab height, and the result chosen by
' SLabFEMresults is mapped onto it through a colour-bar texture. draw3d fills one
' GraphicsObjectInt in a fixed order: top-layer then bottom-layer vertices, per-vertex colours and
' texture coordinates in that same layer order, solid-face indices, then wireframe line indices.
' It then draws the wireframe and the textured solid. The per-node result arrays (Dx, q1, m11,
' Reaction and so on) and their min/max bounds come from the class state and are indexed in step
' with SlabNodes.
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices.ComTypes
Imports DeepEx2.Graphics

Partial Module MOD_PileCapResults
    Partial Public Class PileCapMeshResults
        ''' <summary>
        ''' Builds the whole prism from scratch on each call, so any change to SlabNodes, SlabQuads
        ''' or the selected result needs only another call. With N nodes the vertex buffer holds 2N
        ''' points: the top copy of node i is vertex i and its bottom copy is vertex N + i.
        ''' </summary>
        Public Sub draw3d(ByVal SlabH As Double, ByRef wireoffset As Double)
            Dim tempobject As New GraphicsObjectInt
            ' Six floats per node: two layers of x, y, z each.
            tempobject.vertices = New Single(6 * SlabNodes.Count - 1) {}
            tempobject.Wirevertices = New Single(6 * SlabNodes.Count - 1) {}
            tempobject.colors = New Single(6 * SlabNodes.Count - 1) {}
            ' Two texture coordinates per vertex over 2N vertices, hence 4N.
            tempobject.texcoords = New Single(4 * SlabNodes.Count - 1) {}
            tempobject.Wirecolors = New Single(6 * SlabNodes.Count - 1) {}
            ' Each quad yields six four-index faces (top, bottom and four sides), so 24 indices
            ' per quad. The wireframe also uses 24 per quad, as 12 two-index line segments.
            tempobject.indices = New Integer(24 * SlabQuads.Count - 1) {}
            tempobject.Wireindices = New Integer(24 * SlabQuads.Count - 1) {}
            Dim index As Integer = 0
            ' Top layer: every node placed at z = SlabH, filling vertex slots 0 to N-1.
            For i = 0 To SlabNodes.Count - 1
                tempobject.vertices(index) = SlabNodes(i).x
                tempobject.vertices(index + 1) = SlabNodes(i).y
                tempobject.vertices(index + 2) = SlabH
                tempobject.Wirevertices(index) = SlabNodes(i).x
                tempobject.Wirevertices(index + 1) = SlabNodes(i).y
                tempobject.Wirevertices(index + 2) = SlabH
                index += 3
            Next
            ' Bottom layer at z = 0. index carries on from 3N here, so these become vertex slots N
            ' to 2N-1.
            For i = 0 To SlabNodes.Count - 1
                tempobject.vertices(index) = SlabNodes(i).x
                tempobject.vertices(index + 1) = SlabNodes(i).y
                tempobject.vertices(index + 2) = 0
                tempobject.Wirevertices(index) = SlabNodes(i).x
                tempobject.Wirevertices(index + 1) = SlabNodes(i).y
                tempobject.Wirevertices(index + 2) = 0
                index += 3
            Next
            ' Both counters restart for the colour pass. index steps 3 per vertex into colors and
            ' onedindex steps 2 per vertex into texcoords, so they stay aligned with the vertex
            ' order above.
            index = 0
            Dim onedindex As Integer = 0
            For i = 0 To SlabNodes.Count - 1
                Dim myposition As Double
                Dim coloring As Color

                ' Selects which result field drives the colour. Values 1 to 11 each pick one
                ' per-node array with its own min/max pair, and any other value falls through to
                ' the neutral case below.
                If (SLabFEMresults = 1) Then
                    coloring = getColor(Dx(i), Dxmin, Dxmax, False)
                    myposition = getColorBarPosition(Dx(i), Dxmin, Dxmax, False)
                ElseIf SLabFEMresults = 2 Then
                    coloring = getColor(Dy(i), Dymin, Dymax, False)
                    myposition = getColorBarPosition(Dy(i), Dymin, Dymax, False)
                ElseIf SLabFEMresults = 3 Then
                    ' Vertical displacement is the only case that passes True as the last argument
                    ' to both colour helpers.
                    coloring = getColor(Dz(i), Dzmin, Dzmax, True)
                    myposition = getColorBarPosition(Dz(i), Dzmin, Dzmax, True)
                ElseIf SLabFEMresults = 4 Then
                    coloring = getColor(q1(i), q1min, q1max, False)
                    myposition = getColorBarPosition(q1(i), q1min, q1max, False)
                ElseIf SLabFEMresults = 5 Then
                    coloring = getColor(q2(i), q2min, q2max, False)
                    myposition = getColorBarPosition(q2(i), q2min, q2max, False)
                ElseIf SLabFEMresults = 6 Then
                    coloring = getColor(m11(i), m11min, m11max, False)
                    myposition = getColorBarPosition(m11(i), m11min, m11max, False)
                ElseIf SLabFEMresults = 7 Then
                    coloring = getColor(m22(i), m22min, m22max, False)
                    myposition = getColorBarPosition(m22(i), m22min, m22max, False)
                ElseIf SLabFEMresults = 8 Then
                    coloring = getColor(Reaction(i), Recmin, Recmax, False)
                    myposition = getColorBarPosition(Reaction(i), Recmin, Recmax, False)
                ElseIf SLabFEMresults = 9 Then
                    coloring = getColor(Rx(i), Rxmin, Rxmax, False)
                    myposition = getColorBarPosition(Rx(i), Rxmin, Rxmax, False)
                ElseIf SLabFEMresults = 10 Then
                    coloring = getColor(Ry(i), Rymin, Rymax, False)
                    myposition = getColorBarPosition(Ry(i), Rymin, Rymax, False)
                ElseIf SLabFEMresults = 11 Then
                    coloring = getColor(Rz(i), Rzmin, Rzmax, False)
                    myposition = getColorBarPosition(Rz(i), Rzmin, Rzmax, False)
                Else
                    ' With no recognised result the position 0 is clamped to 0.01 below, so every
                    ' vertex samples the same end of the colour bar.
                    myposition = 0
                    coloring = Color.LightGray
                End If

                ' The vertex colour is plain white, so the visible colour comes only from the
                ' texture sampled at the position in texcoords.
                tempobject.colors(index) = 1
                tempobject.colors(index + 1) = 1
                tempobject.colors(index + 2) = 1
                ' The position is clamped to 0.01..0.99 so out-of-range or extreme values stay
                ' just inside the colour-bar strip. For example, -0.2 becomes 0.01, 1.3 becomes
                ' 0.99, and 0.42 is unchanged. The second coordinate is fixed at 1.
                tempobject.texcoords(onedindex) = Math.Min(Math.Max(myposition, 0.01), 0.99)
                tempobject.texcoords(onedindex + 1) = 1
                index += 3
                onedindex += 2
            Next

            ' This repeats the same lookup for the bottom layer, so each bottom vertex N + i gets
            ' the same texture position as its top vertex i and the side faces show a uniform
            ' colour vertically.
            For i = 0 To SlabNodes.Count - 1
                Dim myposition As Double
                Dim coloring As Color

                If (SLabFEMresults = 1) Then
                    coloring = getColor(Dx(i), Dxmin, Dxmax, False)
                    myposition = getColorBarPosition(Dx(i), Dxmin, Dxmax, False)
                ElseIf SLabFEMresults = 2 Then
                    coloring = getColor(Dy(i), Dymin, Dymax, False)
                    myposition = getColorBarPosition(Dy(i), Dymin, Dymax, False)
                ElseIf SLabFEMresults = 3 Then
                    coloring = getColor(Dz(i), Dzmin, Dzmax, True)
                    myposition = getColorBarPosition(Dz(i), Dzmin, Dzmax, True)
                ElseIf SLabFEMresults = 4 Then
                    coloring = getColor(q1(i), q1min, q1max, False)
                    myposition = getColorBarPosition(q1(i), q1min, q1max, False)
                ElseIf SLabFEMresults = 5 Then
                    coloring = getColor(q2(i), q2min, q2max, False)
                    myposition = getColorBarPosition(q2(i), q2min, q2max, False)
                ElseIf SLabFEMresults = 6 Then
                    coloring = getColor(m11(i), m11min, m11max, False)
                    myposition = getColorBarPosition(m11(i), m11min, m11max, False)
                ElseIf SLabFEMresults = 7 Then
                    coloring = getColor(m22(i), m22min, m22max, False)
                    myposition = getColorBarPosition(m22(i), m22min, m22max, False)
                ElseIf SLabFEMresults = 8 Then
                    coloring = getColor(Reaction(i), Recmin, Recmax, False)
                    myposition = getColorBarPosition(Reaction(i), Recmin, Recmax, False)
                ElseIf SLabFEMresults = 9 Then
                    coloring = getColor(Rx(i), Rxmin, Rxmax, False)
                    myposition = getColorBarPosition(Rx(i), Rxmin, Rxmax, False)
                ElseIf SLabFEMresults = 10 Then
                    coloring = getColor(Ry(i), Rymin, Rymax, False)
                    myposition = getColorBarPosition(Ry(i), Rymin, Rymax, False)
                ElseIf SLabFEMresults = 11 Then
                    coloring = getColor(Rz(i), Rzmin, Rzmax, False)
                    myposition = getColorBarPosition(Rz(i), Rzmin, Rzmax, False)
                Else
                    myposition = 0
                    coloring = Color.LightGray
                End If

                tempobject.colors(index) = 1
                tempobject.colors(index + 1) = 1
                tempobject.colors(index + 2) = 1
                tempobject.texcoords(onedindex) = Math.Min(Math.Max(myposition, 0.01), 0.99)
                tempobject.texcoords(onedindex + 1) = 1
                index += 3
                onedindex += 2


            Next

            ' Face indices turn each node's 1-based id into a vertex slot. This assumes
            ' SlabNodes(id - 1) is the node with that id; a gap or reordering in the ids would
            ' attach faces to the wrong points or index past the buffer.
            index = 0
            For i = 0 To SlabQuads.Count - 1
                ' Top face: for a quad with ids 1, 2, 3, 4 this gives 0, 1, 2, 3.
                tempobject.indices(index) = SlabQuads(i).Nodei.id - 1
                tempobject.indices(index + 1) = SlabQuads(i).nodej.id - 1
                tempobject.indices(index + 2) = SlabQuads(i).nodek.id - 1
                tempobject.indices(index + 3) = SlabQuads(i).nodel.id - 1

                ' Bottom face: the same corners shifted by N. With N = 4 and ids 1 to 4 this gives
                ' 4, 5, 6, 7.
                tempobject.indices(index + 4) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                tempobject.indices(index + 5) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                tempobject.indices(index + 6) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                tempobject.indices(index + 7) = SlabNodes.Count + SlabQuads(i).nodel.id - 1

                ' The four side walls follow, one per edge i-j, j-k, k-l and l-i. Each wall goes
                ' top-a, top-b, bottom-b, bottom-a, so edge 1-2 with N = 4 gives 0, 1, 5, 4.
                tempobject.indices(index + 8) = SlabQuads(i).Nodei.id - 1
                tempobject.indices(index + 9) = SlabQuads(i).nodej.id - 1
                tempobject.indices(index + 10) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                tempobject.indices(index + 11) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1

                tempobject.indices(index + 12) = SlabQuads(i).nodej.id - 1
                tempobject.indices(index + 13) = SlabQuads(i).nodek.id - 1
                tempobject.indices(index + 14) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                tempobject.indices(index + 15) = SlabNodes.Count + SlabQuads(i).nodej.id - 1

                tempobject.indices(index + 16) = SlabQuads(i).nodek.id - 1
                tempobject.indices(index + 17) = SlabQuads(i).nodel.id - 1
                tempobject.indices(index + 18) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                tempobject.indices(index + 19) = SlabNodes.Count + SlabQuads(i).nodek.id - 1

                tempobject.indices(index + 20) = SlabQuads(i).nodel.id - 1
                tempobject.indices(index + 21) = SlabQuads(i).Nodei.id - 1
                tempobject.indices(index + 22) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                tempobject.indices(index + 23) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                index += 24
            Next
            ' Wireframe indices are consumed as pairs forming line segments. An edge shared by two
            ' quads is emitted once for each quad.
            index = 0
            For i = 0 To SlabQuads.Count - 1
                ' The first eight indices are the four top-layer edges.
                tempobject.Wireindices(index) = SlabQuads(i).Nodei.id - 1
                tempobject.Wireindices(index + 1) = SlabQuads(i).nodej.id - 1

                tempobject.Wireindices(index + 2) = SlabQuads(i).nodej.id - 1
                tempobject.Wireindices(index + 3) = SlabQuads(i).nodek.id - 1
                tempobject.Wireindices(index + 4) = SlabQuads(i).nodek.id - 1
                tempobject.Wireindices(index + 5) = SlabQuads(i).nodel.id - 1

                tempobject.Wireindices(index + 6) = SlabQuads(i).nodel.id - 1
                tempobject.Wireindices(index + 7) = SlabQuads(i).Nodei.id - 1

                ' The next eight indices are the same four edges on the bottom layer, offset by N.
                tempobject.Wireindices(index + 8) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                tempobject.Wireindices(index + 9) = SlabNodes.Count + SlabQuads(i).nodej.id - 1

                tempobject.Wireindices(index + 10) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                tempobject.Wireindices(index + 11) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                tempobject.Wireindices(index + 12) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                tempobject.Wireindices(index + 13) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                tempobject.Wireindices(index + 14) = SlabNodes.Count + SlabQuads(i).nodel.id - 1
                tempobject.Wireindices(index + 15) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1

                ' The last eight indices are vertical edges joining each corner's top vertex to
                ' its bottom copy.
                tempobject.Wireindices(index + 16) = SlabQuads(i).Nodei.id - 1
                tempobject.Wireindices(index + 17) = SlabNodes.Count + SlabQuads(i).Nodei.id - 1
                tempobject.Wireindices(index + 18) = SlabQuads(i).nodej.id - 1
                tempobject.Wireindices(index + 19) = SlabNodes.Count + SlabQuads(i).nodej.id - 1
                tempobject.Wireindices(index + 20) = SlabQuads(i).nodek.id - 1
                tempobject.Wireindices(index + 21) = SlabNodes.Count + SlabQuads(i).nodek.id - 1
                tempobject.Wireindices(index + 22) = SlabQuads(i).nodel.id - 1
                tempobject.Wireindices(index + 23) = SlabNodes.Count + SlabQuads(i).nodel.id - 1

                index += 24
            Next

            ' Drawing happens only after every buffer is filled; the wireframe is issued first,
            ' then the textured solid.
            tempobject.drawWire()
            tempobject.drawGraphicsTexture(1)

        End Sub

    End Class
End Module
