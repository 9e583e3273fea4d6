''' <summary>
''' Builds a layered 3D soil block under a rectangular plate foundation, ties the plate to the soil
''' surface, and writes lumped nodal mass and boundary damping vectors in a reordered
''' degree-of-freedom layout. ShallowFoundationModel extrudes a combined plan mesh, whose outer part
''' is first stretched by ReadjustMeshQuadratic, into depth slices of brick elements. It then adds
''' boundary elements on the outer sides and bottom, and plate quads on duplicated surface nodes
''' linked by equalDOF. The array matrixindex, which turns a node ID into its position in
''' model.Nodes, is used by every later step. The permutation matrixToStaad, reordered by
''' RemoveAndAddatBottom, is applied to both output vectors so their entries line up; getArea
''' supplies the signed areas for brick masses and boundary faces.
''' </summary>
Module FoundationModelGenerator
    Public Function ShallowFoundationModel(bx, by, H, Ef, vf, rhof, ByRef layers, RigidBottom, url)
        Dim meshMassToSpring As Integer = 4
        Dim meshMassToSpringz As Integer = 4
        Dim region As Integer = 0
        Dim mat As Integer = 0
        ' Before stretching, the outer mesh spans six footprint widths in each plan direction.
        Dim LX As Double = 6 * bx
        Dim ly As Double = 6 * by
        Dim meshInternal As MeshLORNETIA = StructuredMeshing.MeshGrid(bx, by, meshMassToSpring, meshMassToSpringz, mat, region)
        ' The hole size is the footprint plus 2·bx/meshMassToSpring (likewise in y), so bx = 2
        ' gives a hole width of 3.
        Dim meshExternal As MeshLORNETIA = StructuredMeshing.MeshGridHole(LX, ly, meshMassToSpring, meshMassToSpringz, bx + 2 * bx / meshMassToSpring, by + 2 * by / meshMassToSpringz, mat, region)
        ' Outer node coordinates are remapped so that |x| = bx/2 stays put and |x| = LX/2 = 3·bx
        ' moves out to 10·bx. For bx = 2 this maps 6 to 20, which is why xEdge below uses 20·bx/2.
        ReadjustMeshQuadratic(meshExternal.Nodes, bx / 2, by / 2, LX / 2, ly / 2, 20 * bx / 2, 20 * by / 2)
        Dim mesh As New MeshLORNETIA
        mesh.CombineMesh(meshInternal, meshExternal)
        ' Dmax is the larger plan cell width, bx/2 or by/2, and it sets the target slice
        ' thickness.
        Dim Dmax As Double = Math.Max(2 * bx / meshMassToSpring, 2 * by / meshMassToSpringz)
        ' The slice count is |deepest Zf| / Dmax rounded by CInt and clamped to 6..12. For
        ' example, bx = by = 2 with Zf = -10 gives Dmax = 1 and dtop = 10, while Zf = -40 is
        ' capped at 12.
        Dim dtop As Integer = Math.Min(Math.Max(CInt(Math.Abs(layers(layers.count - 1).Zf) / Dmax), 6), 12)
        Dim layerThickness As Double
        ' The thickness keeps the sign of Zf, so a negative Zf gives levels 0, -1, -2, … going
        ' down.
        layerThickness = layers(layers.count - 1).Zf / dtop
        Dim Zcoordinates As New List(Of Double)
        Dim materials As New List(Of Double)
        Dim sections As New List(Of Double)
        Zcoordinates.Add(0.0#)
        For layerIndex As Integer = 1 To dtop
            Zcoordinates.Add(Zcoordinates(layerIndex - 1) + layerThickness)
        Next
        Dim model As New FEMssi3D
        ' The plan node ID in the last row, N, serves as the per-level ID stride: a node's global
        ' ID is N·level + plan ID. The array is indexed by that ID and holds the node's position
        ' in model.Nodes.
        Dim matrixindex(Zcoordinates.Count * mesh.Nodes(mesh.Nodes.GetUpperBound(0), 0)) As Integer
        For i = 0 To layers.count - 1
            ' Material tags are 1-based, but the soil index chosen below is used 0-based for
            ' ndMaterials lookups and +1 as the brick's tag.
            model.ndMaterials.Add(New ndElastic(i + 1, layers(i).E, layers(i).v, layers(i).rho))
        Next
        For layerindex = 0 To Zcoordinates.Count - 1
            For nodeindex = 0 To mesh.Nodes.GetUpperBound(0)
                ' Level 0 IDs equal the plan IDs, and each deeper level adds N. The later plate
                ' and mass steps depend on this.
                model.Nodes.Add(New NodeLORNETIA(mesh.Nodes(mesh.Nodes.GetUpperBound(0), 0) * layerindex + mesh.Nodes(nodeindex, 0), mesh.Nodes(nodeindex, 1), mesh.Nodes(nodeindex, 2), Zcoordinates(layerindex), 0, 0, 0, 0))
                matrixindex(mesh.Nodes(mesh.Nodes.GetUpperBound(0), 0) * layerindex + mesh.Nodes(nodeindex, 0)) = model.Nodes.Count - 1
            Next
        Next
        Dim Eindex As Integer = 1
        For layerindex = 0 To Zcoordinates.Count - 2
            Dim zmid As Double = (Zcoordinates(layerindex) + Zcoordinates(layerindex + 1)) / 2
            Dim soil As Integer = 0
            ' The first layer whose |Zf| reaches the slice's mid-depth is chosen, and the last
            ' layer is the fallback. With Zf = -3 and -10, mid-depth -2.5 picks layer 0 and -3.5
            ' picks layer 1.
            While soil < layers.count - 1 AndAlso Math.Abs(zmid) > Math.Abs(layers(soil).Zf)
                soil += 1
            End While
            For elindex = 0 To mesh.Elements.GetUpperBound(0)
                ' Plan corners are read in the order 1, 4, 3, 2, reversing the plan element's
                ' order. Nodes 5 to 8 repeat the same plan positions one level deeper.
                Dim Node1 As Integer = mesh.Elements(elindex, 1) + mesh.Nodes(mesh.Nodes.GetUpperBound(0), 0) * layerindex
                Dim node2 As Integer = mesh.Elements(elindex, 4) + mesh.Nodes(mesh.Nodes.GetUpperBound(0), 0) * layerindex
                Dim node3 As Integer = mesh.Elements(elindex, 3) + mesh.Nodes(mesh.Nodes.GetUpperBound(0), 0) * layerindex
                Dim node4 As Integer = mesh.Elements(elindex, 2) + mesh.Nodes(mesh.Nodes.GetUpperBound(0), 0) * layerindex
                Dim node5 As Integer = mesh.Elements(elindex, 1) + mesh.Nodes(mesh.Nodes.GetUpperBound(0), 0) * (layerindex + 1)
                Dim node6 As Integer = mesh.Elements(elindex, 4) + mesh.Nodes(mesh.Nodes.GetUpperBound(0), 0) * (layerindex + 1)
                Dim node7 As Integer = mesh.Elements(elindex, 3) + mesh.Nodes(mesh.Nodes.GetUpperBound(0), 0) * (layerindex + 1)
                Dim node8 As Integer = mesh.Elements(elindex, 2) + mesh.Nodes(mesh.Nodes.GetUpperBound(0), 0) * (layerindex + 1)
                ' The face built from nodes 1 to 4 is projected onto x-y to get the plan area used
                ' for this brick's mass.
                Dim layer As polygon = New polygon(1)
                layer.addPoint(New point2d(model.Nodes(matrixindex(Node1)).x, model.Nodes(matrixindex(Node1)).y))
                layer.addPoint(New point2d(model.Nodes(matrixindex(node2)).x, model.Nodes(matrixindex(node2)).y))
                layer.addPoint(New point2d(model.Nodes(matrixindex(node3)).x, model.Nodes(matrixindex(node3)).y))
                layer.addPoint(New point2d(model.Nodes(matrixindex(node4)).x, model.Nodes(matrixindex(node4)).y))
                ' Despite its name, thisvolume holds a mass: density × area × slice height. Each
                ' brick uses the rho and material of the layer holding its mid-depth. The signed
                ' area turns negative when the corners run clockwise.
                Dim thisvolume As Double = model.ndMaterials(soil).rho * getArea(layer) * Math.Abs(model.Nodes(matrixindex(node4)).z - model.Nodes(matrixindex(node8)).z)
                model.bricks.Add(New Brick(Eindex, Node1, node2, node3, node4, node5, node6, node7, node8, soil + 1, thisvolume))
                Eindex += 1
            Next
        Next
        ' Outer faces after ReadjustMeshQuadratic (±20·bx/2, ±20·by/2) and the bottom level.
        Dim xEdge As Double = Math.Round(20 * bx / 2, 5)
        Dim yEdge As Double = Math.Round(20 * by / 2, 5)
        ' Coordinates are rounded to 5 decimals on both sides so that floating-point results of
        ' the stretching and of the depth sums match the edge values exactly.
        Dim zBottom As Double = Math.Round(Zcoordinates(Zcoordinates.Count - 1), 5)
        ' Each brick is tested independently, so a corner brick gets both an x and a y face
        ' element, and a bottom corner brick gets three.
        For i = 0 To model.bricks.Count - 1
            ' Outer faces are detected through node5 for the minimum side and node7 for the
            ' maximum side. The face nodes 4, 1, 5, 8 lie on the x = -xEdge plane, and the
            ' direction code is 1.
            If Math.Round(model.Nodes(matrixindex(model.bricks(i).node5)).x, 5) = -xEdge Then
                Dim dist As Double = Math.Sqrt((model.Nodes(matrixindex(model.bricks(i).node5)).z) ^ 2 + model.Nodes(matrixindex(model.bricks(i).node5)).x ^ 2 + model.Nodes(matrixindex(model.bricks(i).node5)).y ^ (2))
                ' Every boundary element takes E, G and rho from layers(0), whatever its depth.
                ' dist is the node's distance from the origin, and tags continue after the last
                ' brick's tag through Eindex.
                model.boundaryelements.Add(New boundaryelement(Eindex, model.bricks(i).node4, model.bricks(i).Node1, model.bricks(i).node5, model.bricks(i).node8, layers(0).E, layers(0).G, layers(0).rho, dist, 1, 1.33, 0.67, True))
                ' Direction 1 projects the face onto y-z. The area is signed, so its sign follows
                ' the node order just given.
                model.boundaryelements(model.boundaryelements.Count - 1).Area = (getArea(model.Nodes(matrixindex(model.bricks(i).node4)), model.Nodes(matrixindex(model.bricks(i).Node1)), model.Nodes(matrixindex(model.bricks(i).node5)), model.Nodes(matrixindex(model.bricks(i).node8)), 1))
                Eindex += 1
            ElseIf Math.Round(model.Nodes(matrixindex(model.bricks(i).node7)).x, 5) = xEdge Then
                Dim dist As Double = Math.Sqrt((model.Nodes(matrixindex(model.bricks(i).node7)).z) ^ 2 + model.Nodes(matrixindex(model.bricks(i).node7)).x ^ 2 + model.Nodes(matrixindex(model.bricks(i).node7)).y ^ (2))
                model.boundaryelements.Add(New boundaryelement(Eindex, model.bricks(i).node3, model.bricks(i).node2, model.bricks(i).node6, model.bricks(i).node7, layers(0).E, layers(0).G, layers(0).rho, dist, 1, 1.33, 0.67, True))
                model.boundaryelements(model.boundaryelements.Count - 1).Area = (getArea(model.Nodes(matrixindex(model.bricks(i).node3)), model.Nodes(matrixindex(model.bricks(i).node2)), model.Nodes(matrixindex(model.bricks(i).node6)), model.Nodes(matrixindex(model.bricks(i).node7)), 1))
                Eindex += 1
            End If
            ' The y sides follow the same pattern with direction code 2 and an x-z projection.
            If Math.Round(model.Nodes(matrixindex(model.bricks(i).node5)).y, 5) = -yEdge Then
                Dim dist As Double = Math.Sqrt((model.Nodes(matrixindex(model.bricks(i).node5)).z) ^ 2 + model.Nodes(matrixindex(model.bricks(i).node5)).x ^ 2 + model.Nodes(matrixindex(model.bricks(i).node5)).y ^ (2))
                model.boundaryelements.Add(New boundaryelement(Eindex, model.bricks(i).Node1, model.bricks(i).node5, model.bricks(i).node6, model.bricks(i).node2, layers(0).E, layers(0).G, layers(0).rho, dist, 2, 1.33, 0.67, True))
                model.boundaryelements(model.boundaryelements.Count - 1).Area = (getArea(model.Nodes(matrixindex(model.bricks(i).Node1)), model.Nodes(matrixindex(model.bricks(i).node5)), model.Nodes(matrixindex(model.bricks(i).node6)), model.Nodes(matrixindex(model.bricks(i).node2)), 2))
                Eindex += 1
            ElseIf Math.Round(model.Nodes(matrixindex(model.bricks(i).node7)).y, 5) = yEdge Then
                Dim dist As Double = Math.Sqrt((model.Nodes(matrixindex(model.bricks(i).node5)).z) ^ 2 + model.Nodes(matrixindex(model.bricks(i).node7)).x ^ 2 + model.Nodes(matrixindex(model.bricks(i).node7)).y ^ (2))
                model.boundaryelements.Add(New boundaryelement(Eindex, model.bricks(i).node4, model.bricks(i).node8, model.bricks(i).node7, model.bricks(i).node3, layers(0).E, layers(0).G, layers(0).rho, dist, 2, 1.33, 0.67, True))
                model.boundaryelements(model.boundaryelements.Count - 1).Area = (getArea(model.Nodes(matrixindex(model.bricks(i).node4)), model.Nodes(matrixindex(model.bricks(i).node8)), model.Nodes(matrixindex(model.bricks(i).node7)), model.Nodes(matrixindex(model.bricks(i).node3)), 2))
                Eindex += 1
            End If
            ' Bottom faces are bricks whose lower level equals the last Z coordinate, and they use
            ' nodes 5 to 8 with direction 3.
            If Math.Round(model.Nodes(matrixindex(model.bricks(i).node5)).z, 5) = zBottom Then
                Dim dist As Double = Math.Sqrt((model.Nodes(matrixindex(model.bricks(i).node5)).z) ^ 2 + model.Nodes(matrixindex(model.bricks(i).node5)).x ^ 2 + model.Nodes(matrixindex(model.bricks(i).node5)).y ^ (2))
                ' Only the arguments differ between the two branches: the rigid case passes rho =
                ' 100000, 1000 and 1000 in place of 1.33 and 0.67, and False as the last flag.
                If RigidBottom = False Then
                    model.boundaryelements.Add(New boundaryelement(Eindex, model.bricks(i).node5, model.bricks(i).node6, model.bricks(i).node7, model.bricks(i).node8, layers(0).E, layers(0).G, layers(0).rho, dist, 3, 1.33, 0.67, True))
                Else
                    model.boundaryelements.Add(New boundaryelement(Eindex, model.bricks(i).node5, model.bricks(i).node6, model.bricks(i).node7, model.bricks(i).node8, layers(0).E, layers(0).G, 100000, dist, 3, 1000, 1000, False))
                End If

                model.boundaryelements(model.boundaryelements.Count - 1).Area = (getArea(model.Nodes(matrixindex(model.bricks(i).node5)), model.Nodes(matrixindex(model.bricks(i).node6)), model.Nodes(matrixindex(model.bricks(i).node7)), model.Nodes(matrixindex(model.bricks(i).node8)), 3))

                Eindex += 1
            End If
        Next
        ' Section tag 1 is the one every plate quad below refers to.
        model.sections.Add(New PlateElasticSection(1, Ef, vf, H, rhof))
        Dim nodeIDfix As Integer
        Dim nodeID As Integer
        For nodeindex = 0 To meshInternal.Nodes.GetUpperBound(0)
            ' The centre node must sit exactly at (0,0). It gets plate ID 20000 + count + 1 rather
            ' than 20000 + its own ID. If no node matches, nodeIDfix and nodeID stay 0.
            If meshInternal.Nodes(nodeindex, 1) = 0 And meshInternal.Nodes(nodeindex, 2) = 0 Then
                nodeIDfix = meshInternal.Nodes(nodeindex, 0)
                nodeID = 20000 + meshInternal.Nodes.GetUpperBound(0) + 2
                model.Nodes3dof.Add(New NodeLORNETIA(nodeID, meshInternal.Nodes(nodeindex, 1), meshInternal.Nodes(nodeindex, 2), 0, 0, 0, 0, 0))
                ' Each plate node is linked by equalDOF to the surface soil node with the same
                ' plan ID; level 0 needs no offset.
                model.equalDOF.Add(New equalDOF(nodeID, meshInternal.Nodes(nodeindex, 0)))
            Else
                ' Every other plate node's ID is its plan ID shifted by 20000.
                model.Nodes3dof.Add(New NodeLORNETIA(20000 + meshInternal.Nodes(nodeindex, 0), meshInternal.Nodes(nodeindex, 1), meshInternal.Nodes(nodeindex, 2), 0, 0, 0, 0, 0))
                model.equalDOF.Add(New equalDOF(meshInternal.Nodes(nodeindex, 0) + 20000, meshInternal.Nodes(nodeindex, 0)))
            End If
        Next
        For elindex = 0 To meshInternal.Elements.GetUpperBound(0)
            Dim Node1 As Integer = 20000 + meshInternal.Elements(elindex, 1)
            Dim node2 As Integer = 20000 + meshInternal.Elements(elindex, 2)
            Dim node3 As Integer = 20000 + meshInternal.Elements(elindex, 3)
            Dim node4 As Integer = 20000 + meshInternal.Elements(elindex, 4)
            ' Quad corners that refer to the centre node are redirected to its renumbered plate
            ' ID.
            If meshInternal.Elements(elindex, 1) = nodeIDfix Then
                Node1 = nodeID
            End If
            If meshInternal.Elements(elindex, 2) = nodeIDfix Then
                node2 = nodeID
            End If
            If meshInternal.Elements(elindex, 3) = nodeIDfix Then
                node3 = nodeID
            End If
            If meshInternal.Elements(elindex, 4) = nodeIDfix Then
                node4 = nodeID
            End If
            ' Quad tags are the plan element IDs shifted by 20000, and all quads use section 1.
            model.quads.Add(New quad(20000 + meshInternal.Elements(elindex, 0), Node1, node2, node3, node4, 1))
        Next
        model.record(url, "ReducedModel")
        Dim matrixToStaad As New List(Of Integer)
        ' The vector has one entry per output DOF: three per soil node plus three per plate node.
        For i = 0 To 3 * model.Nodes.Count + 3 * model.Nodes3dof.Count - 1
            matrixToStaad.Add(0)
        Next
        Dim ifix As Integer = 0
        Dim i3dof As Integer = 0
        ' The output places soil-only nodes first, three entries each. It then places one
        ' six-entry block per foundation node: three soil DOFs followed by the node's three plate
        ' DOFs, which sit at 3·Nodes.Count + 3·i3dof in massVector. For example, with 5 nodes of
        ' which the first 2 are foundation nodes, the output order is 6,7,8, 9,10,11, 12,13,14,
        ' 0,1,2,15,16,17, 3,4,5,18,19,20.
        For index = 0 To model.Nodes.Count - 1
            If i3dof <= meshInternal.Nodes.GetUpperBound(0) Then
                ' Foundation nodes are matched one after another in meshInternal order. The else
                ' branches index 3·(index − nInt), so the first nInt model nodes must be those
                ' foundation nodes in that same order.
                If matrixindex(meshInternal.Nodes(i3dof, 0)) = index Then
                    matrixToStaad(3 * model.Nodes.Count - 3 * (meshInternal.Nodes.GetUpperBound(0) + 1) + i3dof * 6) = 3 * index
                    matrixToStaad(3 * model.Nodes.Count - 3 * (meshInternal.Nodes.GetUpperBound(0) + 1) + i3dof * 6 + 1) = 3 * index + 1
                    matrixToStaad(3 * model.Nodes.Count - 3 * (meshInternal.Nodes.GetUpperBound(0) + 1) + i3dof * 6 + 2) = 3 * index + 2
                    ' Each entry stores the source index in massVector or NodalDamping, so the
                    ' list acts as an output-to-source map.
                    matrixToStaad(3 * model.Nodes.Count - 3 * (meshInternal.Nodes.GetUpperBound(0) + 1) + i3dof * 6 + 3) = 3 * model.Nodes.Count + i3dof * 3
                    matrixToStaad(3 * model.Nodes.Count - 3 * (meshInternal.Nodes.GetUpperBound(0) + 1) + i3dof * 6 + 4) = 3 * model.Nodes.Count + i3dof * 3 + 1
                    matrixToStaad(3 * model.Nodes.Count - 3 * (meshInternal.Nodes.GetUpperBound(0) + 1) + i3dof * 6 + 5) = 3 * model.Nodes.Count + i3dof * 3 + 2
                    i3dof += 1
                    ' ifix advances by three for every node, so it always equals 3·index.
                    ifix += 3
                Else
                    matrixToStaad(3 * index - 3 * meshInternal.Nodes.GetUpperBound(0) - 3) = ifix
                    matrixToStaad(3 * index - 3 * meshInternal.Nodes.GetUpperBound(0) - 2) = ifix + 1
                    matrixToStaad(3 * index - 3 * meshInternal.Nodes.GetUpperBound(0) - 1) = ifix + 2
                    ifix += 3
                End If
            Else
                matrixToStaad(3 * index - 3 * meshInternal.Nodes.GetUpperBound(0) - 3) = ifix
                matrixToStaad(3 * index - 3 * meshInternal.Nodes.GetUpperBound(0) - 2) = ifix + 1
                matrixToStaad(3 * index - 3 * meshInternal.Nodes.GetUpperBound(0) - 1) = ifix + 2
                ifix += 3
            End If
        Next

        ' Assuming the plan IDs run from 1, the centre node's six-entry block is moved to the end.
        ' This makes its DOFs last, matching its plate ID, which is larger than the others.
        RemoveAndAddatBottom(matrixToStaad, 3 * model.Nodes.Count - 3 * model.Nodes3dof.Count + (nodeIDfix - 1) * 6, 6)

        Dim massVector(3 * model.Nodes.Count + 3 * model.Nodes3dof.Count - 1) As Double
        ' Lumped mass: each brick's mass is split into eighths, and each eighth is added to the x,
        ' y and z entries of one of its eight corners. The plate DOFs receive nothing here.
        For bricki = 0 To model.bricks.Count - 1
            ' The message box only reports the problem; the negative mass is still added.
            If model.bricks(bricki).Volume < 0 Then
                MsgBox("error negative mass on brick: " & CStr(bricki))
            End If
            massVector(3 * matrixindex(model.bricks(bricki).Node1)) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).Node1) + 1) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).Node1) + 2) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node2)) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node2) + 1) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node2) + 2) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node3)) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node3) + 1) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node3) + 2) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node4)) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node4) + 1) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node4) + 2) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node5)) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node5) + 1) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node5) + 2) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node6)) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node6) + 1) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node6) + 2) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node7)) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node7) + 1) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node7) + 2) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node8)) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node8) + 1) += model.bricks(bricki).Volume / 8
            massVector(3 * matrixindex(model.bricks(bricki).node8) + 2) += model.bricks(bricki).Volume / 8
        Next
        Dim v1(3 * model.Nodes.Count + 3 * model.Nodes3dof.Count - 1) As Double
        For i = 0 To v1.GetUpperBound(0)
            ' Output entry i takes the mass at source index matrixToStaad(i).
            v1(i) = massVector(matrixToStaad(i))
        Next
        ' File number 1 is reused, and opening for output overwrites any existing Mass.txt in the
        ' url folder. Values are written one per line in output order.
        FileOpen(1, url & "\Mass.txt", OpenMode.Output)
        For i = 0 To v1.GetUpperBound(0)
            PrintLine(1, v1(i))
        Next
        FileClose(1)
        'Calculate Nodal Damping coefficients
        Dim NodalDamping(3 * model.Nodes.Count + 3 * model.Nodes3dof.Count - 1) As Double
        ' Each boundary element adds its getC values for directions 1, 2 and 3 to the x, y and z
        ' entries of its four nodes. Shared nodes therefore accumulate contributions from
        ' neighbouring faces.
        For bei = 0 To model.boundaryelements.Count - 1
            NodalDamping(3 * matrixindex(model.boundaryelements(bei).n1)) += model.boundaryelements(bei).getC(1)
            NodalDamping(3 * matrixindex(model.boundaryelements(bei).n1) + 1) += model.boundaryelements(bei).getC(2)
            NodalDamping(3 * matrixindex(model.boundaryelements(bei).n1) + 2) += model.boundaryelements(bei).getC(3)
            NodalDamping(3 * matrixindex(model.boundaryelements(bei).n2)) += model.boundaryelements(bei).getC(1)
            NodalDamping(3 * matrixindex(model.boundaryelements(bei).n2) + 1) += model.boundaryelements(bei).getC(2)
            NodalDamping(3 * matrixindex(model.boundaryelements(bei).n2) + 2) += model.boundaryelements(bei).getC(3)
            NodalDamping(3 * matrixindex(model.boundaryelements(bei).n3)) += model.boundaryelements(bei).getC(1)
            NodalDamping(3 * matrixindex(model.boundaryelements(bei).n3) + 1) += model.boundaryelements(bei).getC(2)
            NodalDamping(3 * matrixindex(model.boundaryelements(bei).n3) + 2) += model.boundaryelements(bei).getC(3)
            NodalDamping(3 * matrixindex(model.boundaryelements(bei).n4)) += model.boundaryelements(bei).getC(1)
            NodalDamping(3 * matrixindex(model.boundaryelements(bei).n4) + 1) += model.boundaryelements(bei).getC(2)
            NodalDamping(3 * matrixindex(model.boundaryelements(bei).n4) + 2) += model.boundaryelements(bei).getC(3)
        Next
        Dim dampingV(3 * model.Nodes.Count + 3 * model.Nodes3dof.Count - 1) As Double
        For i = 0 To dampingV.GetUpperBound(0)
            ' The damping values are reordered with the same map as the masses, so the two files
            ' line up entry by entry.
            dampingV(i) = NodalDamping(matrixToStaad(i))
        Next
        FileOpen(1, url & "\Cdamping.txt", OpenMode.Output)
        For i = 0 To dampingV.GetUpperBound(0)
            PrintLine(1, dampingV(i))
        Next
        FileClose(1)
        ' The model's GraphicsComponent is returned, while the mass and damping results exist only
        ' in the files.
        Return model.GraphicsComponent
    End Function

    ''' <summary>
    ''' The four nodes are projected onto x-y for dir 3, x-z for dir 2 and y-z for dir 1; any other
    ''' dir leaves the polygon empty.
    ''' </summary>
    Public Function getArea(ByRef node1, ByRef node2, ByRef node3, ByRef node4, dir) As Object
        Dim polyg As polygon = New polygon(1)
        Dim area As Double = 0
        If dir = 3 Then
            polyg.addPoint(New point2d(node1.x, node1.y))
            polyg.addPoint(New point2d(node2.x, node2.y))
            polyg.addPoint(New point2d(node3.x, node3.y))
            polyg.addPoint(New point2d(node4.x, node4.y))
        ElseIf dir = 2 Then
            polyg.addPoint(New point2d(node1.x, node1.z))
            polyg.addPoint(New point2d(node2.x, node2.z))
            polyg.addPoint(New point2d(node3.x, node3.z))
            polyg.addPoint(New point2d(node4.x, node4.z))
        ElseIf dir = 1 Then
            polyg.addPoint(New point2d(node1.y, node1.z))
            polyg.addPoint(New point2d(node2.y, node2.z))
            polyg.addPoint(New point2d(node3.y, node3.z))
            polyg.addPoint(New point2d(node4.y, node4.z))
        End If
        For index = 0 To polyg.points2d.Count - 2
            ' This is the trapezoid sum of (x_i − x_{i+1})(y_i + y_{i+1})/2. For (0,0), (1,0),
            ' (1,1), (0,1) only the third edge contributes, giving (1−0)(1+1)/2 = 1, which is
            ' positive for counter-clockwise order.
            area += 1.0# * (polyg.points2d(index).x - polyg.points2d(index + 1).x) * (polyg.points2d(index).y + polyg.points2d(index + 1).y) / 2
        Next
        ' The closing edge from the last point back to the first completes the loop.
        area += 1.0# * (polyg.points2d(polyg.points2d.Count - 1).x - polyg.points2d(0).x) * (polyg.points2d(polyg.points2d.Count - 1).y + polyg.points2d(0).y) / 2
        Return area
    End Function
    ''' <summary>
    ''' The same signed trapezoid sum is applied to a polygon that already holds its points.
    ''' </summary>
    Public Function getArea(ByVal polygon As polygon) As Object
        Dim area As Double = 0
        For index = 0 To polygon.points2d.Count - 2
            area += 1.0# * (polygon.points2d(index).x - polygon.points2d(index + 1).x) * (polygon.points2d(index).y + polygon.points2d(index + 1).y) / 2
        Next
        area += 1.0# * (polygon.points2d(polygon.points2d.Count - 1).x - polygon.points2d(0).x) * (polygon.points2d(polygon.points2d.Count - 1).y + polygon.points2d(0).y) / 2
        Return area
    End Function
    ''' <summary>
    ''' Entries i and j are swapped, with the held value passing through a Double.
    ''' </summary>
    Public Sub RePlace(ByRef Vector, i, j)
        Dim dummy As Double = Vector(i)
        Vector(i) = Vector(j)
        Vector(j) = dummy
    End Sub
    ''' <summary>
    ''' num entries starting at id are copied, removed, and appended in their original order. For
    ''' example, [a,b,c,d,e] with id 1 and num 2 becomes [a,d,e,b,c]. vector must be a List for
    ''' RemoveRange to work.
    ''' </summary>
    Public Sub RemoveAndAddatBottom(ByRef vector, id, num)
        Dim elementtomove As New List(Of Integer)
        For inode = 1 To num
            elementtomove.Add(vector(id + inode - 1))
        Next
        vector.RemoveRange(id, num)
        For inode = 1 To num
            vector.Add(elementtomove(inode - 1))
        Next

    End Sub
    ''' <summary>
    ''' Coordinates are mapped by sign(x)·(alpha·x² + beta), chosen so that initialX maps to itself
    ''' and FinalX maps to adjFX. Checking the far end: alpha·FinalX² + initialX − alpha·initialX² =
    ''' initialX − (initialX − adjFX) = adjFX. initialX and FinalX must differ, or alpha divides by
    ''' zero.
    ''' </summary>
    Public Sub ReadjustMeshQuadratic(ByRef nodes, ByVal initialX, ByVal initialY, ByVal FinalX, ByVal FinalY, adjFX, adjFy)
        Dim alphax = (initialX - adjFX) / (initialX ^ 2 - FinalX ^ 2)
        Dim betax = initialX - alphax * (initialX ^ 2)
        Dim alphay = (initialY - adjFy) / (initialY ^ 2 - FinalY ^ 2)
        Dim betay = initialY - alphay * (initialY ^ 2)
        For index = 0 To nodes.GetUpperBound(0)
            ' Math.Sign gives 0 for a zero coordinate, so nodes on an axis stay on it. The mapping
            ' is symmetric about both axes.
            nodes(index, 1) = Math.Sign(nodes(index, 1)) * (alphax * nodes(index, 1) ^ 2 + betax)
            nodes(index, 2) = Math.Sign(nodes(index, 2)) * (alphay * nodes(index, 2) ^ 2 + betay)
        Next
    End Sub

End Module
