' Builds the finite element model of soil and structures from the 3D tetrahedral mesh.
' ConstructModel clears the soil lists and the global Nodes list, then (unless IgnoreSoil) builds
' the soil part: mesh nodes and elements lying below a stage surface are copied, renumbered in
' ascending x by quicksort, given interfaces and properties, and appended to Nodes. Interface
' groups, soil loads, soil zones and each structural component type then build their parts, all
' receiving the soil counts NcN and NEcN, the mesh, Nodes and TolLength. Interfaces follow in a
' second pass, then activity and modified geometry. Water pressure loads are generated per stage
' on soil faces and on wall shells unless the analysis is dry. Node ids are 1-based, and element
' node ids must be remapped whenever soilNodes is reordered.
Partial Friend Class systematicFEMmodel3D

    '''''CONVENTIONS-Systematic FE 3Dmodel
    '''Stage 0 the final stage => initial conditions of soil necessitate geostatic load
    '''Stage 1: (i) initial geometry-excavate, model buildings as strip foundations +(ii) model soilzone strengths if still undefined (removeg)
    '''Stage 2...: perform APPLICATION 
    '''Stage nStages: finally remove ALL loads
    Public Sub additionalmeshforconnectionCompatibility()
        ' Struts, then walers, then free piles, then the piles inside each foundation add their
        ' edge and connection points to this model.
        For i = 0 To struts.Count - 1
            struts(i).contructnodes_Edgepoints_additionalConnectionPoints(Me)
        Next i
        For i = 0 To walers.Count - 1
            walers(i).contructnodes_Edgepoints_additionalConnectionPoints(Me)
        Next i
        For i = 0 To piles.Count - 1
            piles(i).contructnodes_Edgepoints_additionalConnectionPoints(Me)
        Next i
        For i = 0 To foundations.Count - 1
            For k = 0 To foundations(i).piles.Count - 1
                foundations(i).piles(k).contructnodes_Edgepoints_additionalConnectionPoints(Me)
            Next k
        Next i
    End Sub
    ''' <summary>
    ''' Reorders soilNodes by ascending x coordinate and renumbers them 1..n, then rewrites the ten
    ''' node ids of every soil element so they still name the same physical nodes. The quicksort is
    ''' not stable, so nodes with equal x have no guaranteed relative order.
    ''' </summary>
    Public Sub SortNodesByDepthLocation() 'ascending (check for nodes with the same depth)
        Dim d(soilNodes.Count - 1) As Double
        Dim id(soilNodes.Count - 1) As Integer
        Dim revID(soilNodes.Count - 1) As Integer

        'Sort in ascending depth
        For j = 0 To soilNodes.Count - 1
            d(j) = soilNodes(j).x
            ' id(j) is the node's zero-based original position; this holds because
            ' AssignSoilelementsNodesWithMesh sets each id to its list position plus one.
            id(j) = soilNodes(j).id - 1
        Next j
        ' After sorting, id(j) is the original index of the node now in sorted position j.
        ' Example: x = {5,2,9}, id = {0,1,2} gives d = {2,5,9}, id = {1,0,2}.
        qsort(d, id, 0, soilNodes.Count - 1)

        'Sort in ascending depth
        Dim newnodes As New List(Of FEnode3D)
        ' Copies are taken first so the original coordinates stay readable by index after
        ' soilNodes is cleared.
        For j = 0 To soilNodes.Count - 1
            newnodes.Add(New FEnode3D(soilNodes(j).id, soilNodes(j).x, soilNodes(j).y, soilNodes(j).z, soilNodes(j).Ndof))
        Next j
        soilNodes.Clear()
        For j = 0 To newnodes.Count - 1
            ' New node j+1 takes the coordinates of original node id(j); its old id is discarded.
            soilNodes.Add(New FEnode3D(j + 1, newnodes(id(j)).x, newnodes(id(j)).y, newnodes(id(j)).z, newnodes(id(j)).Ndof))
        Next j

        ' revID inverts the permutation, mapping original index to new position. With id =
        ' {1,0,2}: revID(1)=0, revID(0)=1, revID(2)=2, so an element node with old id 1 becomes id
        ' 2.
        For j = 0 To soilNodes.Count - 1
            revID(id(j)) = j
        Next j
        ' Only the ids of element nodes change; the element node objects keep their coordinates.
        For j = 0 To soilElements.Count - 1
            soilElements(j).N1.id = revID(soilElements(j).N1.id - 1) + 1
            soilElements(j).N2.id = revID(soilElements(j).N2.id - 1) + 1
            soilElements(j).N3.id = revID(soilElements(j).N3.id - 1) + 1
            soilElements(j).N4.id = revID(soilElements(j).N4.id - 1) + 1
            soilElements(j).N5.id = revID(soilElements(j).N5.id - 1) + 1
            soilElements(j).N6.id = revID(soilElements(j).N6.id - 1) + 1
            soilElements(j).N7.id = revID(soilElements(j).N7.id - 1) + 1
            soilElements(j).N8.id = revID(soilElements(j).N8.id - 1) + 1
            soilElements(j).N9.id = revID(soilElements(j).N9.id - 1) + 1
            soilElements(j).N10.id = revID(soilElements(j).N10.id - 1) + 1
        Next j
        ''***************END OF SUBROUTINE**************

    End Sub
    ''' <summary>
    ''' Recursive quicksort of a(l..r); every swap of a is mirrored in id, so each key stays paired
    ''' with its original index. Called with l=0 and r=Count-1; for zero or one item nothing
    ''' happens.
    ''' </summary>
    Public Sub qsort(ByRef a() As Double, ByRef id() As Integer, l As Integer, r As Integer) ' This routine based upon example in Sedgewick
        Dim i As Integer
        If l < r Then
            i = partition(a, id, l, r)
            qsort(a, id, l, i - 1)
            qsort(a, id, i + 1, r)
        End If
    End Sub
    ''' <summary>
    ''' Lomuto partition with pivot a(r): values strictly smaller than the pivot move left of
    ''' boundary c, then the pivot is placed at c and c returned. Values equal to the pivot stay on
    ''' the right. Example: a = {3,1,2}: pivot 2, only 1 moves, c becomes 1, result {1,2,3}, returns
    ''' 1.
    ''' </summary>
    Public Function partition(ByRef a() As Double, ByRef id() As Integer, l As Integer, r As Integer)
        Dim uu, c, itemp, iswap As Integer
        Dim x, temp As Double

        c = l 'point to left
        x = a(r)
        itemp = id(r)

        For uu = l To r - 1
            If (a(uu) < x) Then
                temp = a(uu)
                a(uu) = a(c)
                a(c) = temp

                iswap = id(uu)
                id(uu) = id(c)
                id(c) = iswap

                c = c + 1
            End If
        Next

        ' The pivot is swapped into c so everything left of c is smaller and everything right is
        ' not smaller.
        a(r) = a(c)
        a(c) = x

        id(r) = id(c)
        id(c) = itemp


        partition = c
    End Function
    ''' <summary>
    ''' Only the soil lists and the global Nodes list are cleared; the component lists stay, so
    ''' ConstructModel rebuilds from them.
    ''' </summary>
    Public Sub resetModel()
        soilNodes.Clear()
        soilElements.Clear()
        Nodes.Clear()
    End Sub
    ''' <summary>
    ''' Order matters: soil nodes and elements must exist before loads, zones and interface groups
    ''' look them up, and every component must be built before any interface pass.
    ''' </summary>
    Public Sub ConstructModel()
        resetModel()
        If Not Me.IgnoreSoil Then
            ConstructSoilModel()
        End If
        ' When IgnoreSoil is set these counts are zero, so components start numbering without any
        ' soil entries.
        Dim NcN As Integer = soilNodes.Count

        '***************GEOMETRY (MESH) OF SOIL MODEL GENERATED (ADDITIONAL SOIL MESH READY FOR FE ELEMENT CONSTRUCTION)*********
        Dim NEcN As Integer = soilElements.Count

        ' Interface groups receive the soil element count as their starting element number.
        For i = 0 To interfacegroups.Count - 1
            interfacegroups(i).constructModel(NEcN)
        Next i

        ' Water loads on soil faces are created for every stage before the other soil loads look
        ' up their nodes and elements.
        If Not DryAnalysis Then
            Construct3DwaterSurfacesoilLoad() 'construct water interfaces at all stage surfaces
        End If
        For i = 0 To planeLoadsSoil.Count - 1
            planeLoadsSoil(i).FindSoilNodesAndElements(soilElements)
        Next
        For i = 0 To LinearLoadsSoil.Count - 1
            LinearLoadsSoil(i).FindSoilNodes(soilNodes)
        Next i

        For i = 0 To pointLoadsSoil.Count - 1
            pointLoadsSoil(i).FindSoilNodes(soilNodes)
        Next 'i
        For i = 0 To planeContractionSoil.Count - 1
            planeContractionSoil(i).FindSoilNodesAndElements(soilNodes)
        Next i

        For i = 0 To soilzones.Count - 1
            soilzones(i).FindSoilNodesAndElements(soilElements)
        Next i

        '3D soil volumes
        For i = 0 To arb_Volumes.Count - 1
            ' Every component type gets the same mesh, Nodes list, soil counts and length
            ' tolerance; the loop order here is the order in which components are processed.
            arb_Volumes(i).ConstructModel(Mesh3D, Nodes, NcN, NEcN, Me.TolLength)
        Next i

        For i = 0 To walls.Count - 1
            walls(i).ConstructModel(Mesh3D, Nodes, NcN, NEcN, Me.TolLength)
        Next
        ' Placed after the wall loop because the wall water loads read each wall's slabNodes and
        ' slabElements.
        If Not DryAnalysis Then
            Construct3DwaterAboveSurfaceWallLoads()
        End If
        For i = 0 To walers.Count - 1
            walers(i).ConstructModel(Mesh3D, Nodes, NcN, NEcN, Me.TolLength)
        Next
        For i = 0 To struts.Count - 1
            struts(i).ConstructModel(Mesh3D, Nodes, NcN, NEcN, Me.TolLength)
        Next
        For i = 0 To slabs.Count - 1
            slabs(i).ConstructModel(Mesh3D, Nodes, NcN, NEcN, Me.TolLength)
        Next
        For i = 0 To Tiebacks.Count - 1
            Tiebacks(i).ConstructModel(Mesh3D, Nodes, NcN, NEcN, Me.TolLength)
        Next

        '*************************** Construct Piled Foundations *****************
        For i = 0 To Wallpiles.Count - 1
            Wallpiles(i).ConstructModel(Mesh3D, Nodes, NcN, NEcN, Me.TolLength)
        Next
        For i = 0 To foundations.Count - 1
            foundations(i).ConstructModel(Mesh3D, Nodes, NcN, NEcN, Me.TolLength)
        Next
        For i = 0 To piles.Count - 1
            piles(i).ConstructModel(Mesh3D, Nodes, NcN, NEcN, Me.TolLength)
        Next
        For i = 0 To TunnelLinings.Count - 1
            TunnelLinings(i).ConstructModel(Mesh3D, Nodes, NcN, NEcN, Me.TolLength)
        Next
        For i = 0 To Bolts.Count - 1
            Bolts(i).ConstructModel(Mesh3D, Nodes, NcN, NEcN, Me.TolLength)
        Next
        For i = 0 To TrainTracks.Count - 1
            TrainTracks(i).constructModel(Mesh3D, Nodes, NcN, NEcN, Me.TolLength)
        Next

        For i = 0 To buildings.Count - 1
            buildings(i).constructModel(Mesh3D, Nodes, NcN, NEcN, Me.TolLength)
        Next
        '__________________________________________________________________________________________________________
        '*************************** INTERFACES OF MODEL *************************
        For i = 0 To arb_Volumes.Count - 1
            arb_Volumes(i).ConstructInterfaces(Me, NEcN)
        Next i

        For i = 0 To walls.Count - 1
            walls(i).ConstructInterfaces(Me, NEcN)
        Next 'i
        For i = 0 To walers.Count - 1
            walers(i).ConstructInterfaces(Me, NEcN)
        Next 'i 
        For i = 0 To struts.Count - 1
            struts(i).ConstructInterfaces(Me, NEcN)
        Next 'i
        For i = 0 To slabs.Count - 1
            slabs(i).ConstructInterfaces(Me, NEcN)
        Next 'i
        For i = 0 To Anchors.Count - 1
            Anchors(i).ConstructInterfaces(Me, NEcN)
        Next 'i
        For i = 0 To Tiebacks.Count - 1
            Tiebacks(i).ConstructInterfaces(Me, NEcN)
        Next 'i
        For i = 0 To Wallpiles.Count - 1
            Wallpiles(i).ConstructInterfaces(Me, NEcN)
        Next 'i
        For i = 0 To foundations.Count - 1
            foundations(i).ConstructInterfaces(Me, NEcN)
        Next 'i
        For i = 0 To piles.Count - 1
            piles(i).ConstructInterfaces(Me, NEcN)
        Next 'i
        For i = 0 To TunnelLinings.Count - 1
            TunnelLinings(i).ConstructInterfaces(Me, NEcN)
        Next 'i
        For i = 0 To Bolts.Count - 1
            Bolts(i).ConstructInterfaces(Me, NEcN)
        Next
        For i = 0 To buildings.Count - 1
            buildings(i).ConstructInterfaces(Me, NEcN)
        Next
        ' The stored element total is the counter value left after all passes minus one.
        NumberofElements = NEcN - 1
        ' Node activity, element activity and structural activity are set after all numbering,
        ' followed by the modified geometry.
        DefineNodeActivity()
        DefineElementActivity()
        DefineStructuralNodesElementsActivity()
        ConstructModifiedGeometry()

        ' The cut graphics are rebuilt from the new soilElements, as createPlaneCutTriangles and
        ' createLineCutNodes do separately.
        If Not IsNothing(planeCutGraphics) Then
            planeCutGraphics.createTriangles(soilElements, project)
        End If

        If Not IsNothing(lineCutGraphics) Then
            lineCutGraphics.createNodes(soilElements, project)
        End If

    End Sub
    '______________________________________________________________________________________
    Public Sub Construct3DwaterSurfacesoilLoad()
        'For i = 0 To WaterSurfaces.Count - 1 Calculate Load on every soil element for every stage
        'For j = 0 To soilElements.Count - 1
        'find points within the soil surface
        'For k = 0 To 3
        'calculate water pressure at the point
        'if water pressure nonzero, create load water interface AT LIST SURFACE
        'END FOR K
        'end for j
        'end for i
        For i = 0 To Nstages
            ' A fresh flag array per stage marks only stage i true, so each generated load acts in
            ' exactly one stage.
            Dim stages(Nstages) As Boolean
            stages(i) = True
            For j = 0 To soilElements.Count - 1
                For k = 0 To 3
                    ' Each of the four faces of every soil element is tested by its face centroid,
                    ' which must lie on the stage surface without being on its boundary.
                    If StageSurfaces(i).pointOnSurface_exclBoundaries(soilElements(j).xcf(k), soilElements(j).ycf(k), soilElements(j).zcf(k)) Then
                        'point within the soil surface
                        Dim dp As Double = Math.Round(Me.Rho_x_g * (WaterSurfaces(i).SurfaceElevationAtHorPoint(soilElements(j).xcf(k), soilElements(j).ycf(k), soilElements(j).zcf(k)) - soilElements(j).zcf(k)), 3)
                        ' dp is Rho_x_g times the water head above the face centroid, rounded to
                        ' three decimals. Example: Rho_x_g = 10, water elevation 5, centroid z 2
                        ' gives dp = 30; a face at or above the water gives dp ≤ 0 and no load.
                        If dp > 0 Then 'takes into account only there is water pressure applied
                            ' The pressure is resolved along the face normal; the qx, qy, qz
                            ' arrays hold Nstages+1 values, zero except at stage i.
                            Dim vec() As Double = soilElements(j).TriangleNormalFace(k)
                            Dim qx(Nstages), qy(Nstages), qz(Nstages) As Double
                            qx(i) = dp * vec(0)
                            qy(i) = dp * vec(1)
                            qz(i) = dp * vec(2)
                            Dim loadnodes As List(Of FEnode3D) = soilElements(j).NodesOfFace(k)
                            ' Names run as "water<stage>-<running count>", so each load gets a
                            ' distinct name within the list.
                            Dim newload As New FEplaneloadSoil3D("water" & i.ToString + "-" & soilSurfaceLoadsWater.Count.ToString, loadnodes, qx, qy, qz, stages, 10 ^ 5, Nstages)
                            ' The load records its element and face index so it can be applied to
                            ' that face.
                            newload.loadElements.Add(soilElements(j))
                            newload.loadElementFaces.Add(k)
                            soilSurfaceLoadsWater.Add(newload)
                        End If
                    End If
                Next k
            Next j
        Next i
        ' The load scale is recalculated once all water loads exist.
        calculateMaxLoadScale()
    End Sub
    ''' <summary>
    ''' For every wall active in a stage, hydrostatic pressure is sampled 0.001 to each side of each
    ''' wall node along the normal. It is then turned into linear triangle loads on elements whose
    ''' offset centroid lies above or on that stage's soil surface.
    ''' </summary>
    Public Sub Construct3DwaterAboveSurfaceWallLoads()
        For Each wall As FEslab3D In Me.walls
            Dim normal(2) As Double
            normal = wall.WallPlane.norm
            ' The flip depends on the Tiebacks list of MOD_3D_Project.Project3D, not on this
            ' model's list.
            If MOD_3D_Project.Project3D.Tiebacks.Count = 0 Then
                normal(0) = -normal(0)
                normal(1) = -normal(1)
                normal(2) = -normal(2)
            End If
            For jStage = 0 To Nstages
                Dim stages(Nstages) As Boolean
                stages(jStage) = True
                If wall.isActive(jStage) Then
                    'extract nodal values of water pressure on the active wall

                    Dim wp_Aright(wall.slabNodes.Count - 1) As Double
                    Dim wp_Aleft(wall.slabNodes.Count - 1) As Double
                    ' Pressures are indexed by node id minus the first wall node's id, so the
                    ' wall's node ids must run consecutively from slabNodes(0).id.
                    Dim id_1Node As Integer = wall.slabNodes(0).id
                    Dim xnew, ynew, znew As Double

                    For k = 0 To wall.slabNodes.Count - 1
                        xnew = wall.slabNodes(k).x + normal(0) * 0.001
                        ynew = wall.slabNodes(k).y + normal(1) * 0.001
                        znew = wall.slabNodes(k).z + normal(2) * 0.001
                        ' Pressure is only taken where the offset point is above or on the soil
                        ' surface and below the water level. Example: Rho_x_g = 10, zsurf 4, znew
                        ' 1 gives -30 on the positive-normal side and +30 on the other.
                        If StageSurfaces(jStage).pointAboveOrOnSurface(xnew, ynew, znew) Then
                            Dim zsurf As Double = WaterSurfaces(jStage).SurfaceElevationAtHorPoint(xnew, ynew, znew)
                            If znew < zsurf Then
                                ' The negative sign on this side and the positive sign below,
                                ' multiplied by the normal, make both pressures push toward the
                                ' wall.
                                wp_Aright(k) = -(zsurf - znew) * Me.Rho_x_g
                            End If
                        End If
                        '***************************************
                        xnew = wall.slabNodes(k).x - normal(0) * 0.001
                        ynew = wall.slabNodes(k).y - normal(1) * 0.001
                        znew = wall.slabNodes(k).z - normal(2) * 0.001
                        If StageSurfaces(jStage).pointAboveOrOnSurface(xnew, ynew, znew) Then
                            Dim zsurf As Double = WaterSurfaces(jStage).SurfaceElevationAtHorPoint(xnew, ynew, znew)
                            If znew < zsurf Then
                                wp_Aleft(k) = (zsurf - znew) * Me.Rho_x_g
                            End If
                        End If
                    Next k

                    ' An element gets a load on a side when any of its three corner nodes N1 to N3
                    ' carries pressure there; the corner values define a linearly varying load.
                    For jElement = 0 To wall.slabElements.Count - 1
                        If StageSurfaces(jStage).pointAboveOrOnSurface(wall.slabElements(jElement).xc + normal(0) * 0.001,
                          wall.slabElements(jElement).yc + normal(1) * 0.001,
                          wall.slabElements(jElement).zc + normal(2) * 0.001) Then
                            ' The positive-normal side stores pressures as negative values, so
                            ' nonzero means less than zero here.
                            If wp_Aright(wall.slabElements(jElement).N1.id - id_1Node) < 0 Or wp_Aright(wall.slabElements(jElement).N2.id - id_1Node) < 0 Or wp_Aright(wall.slabElements(jElement).N3.id - id_1Node) < 0 Then

                                Dim qp1(2), qp2(2), qp3(2) As Double
                                qp1(0) = wp_Aright(wall.slabElements(jElement).N1.id - id_1Node) * normal(0)
                                qp1(1) = wp_Aright(wall.slabElements(jElement).N1.id - id_1Node) * normal(1)
                                qp1(2) = wp_Aright(wall.slabElements(jElement).N1.id - id_1Node) * normal(2)

                                qp2(0) = wp_Aright(wall.slabElements(jElement).N2.id - id_1Node) * normal(0)
                                qp2(1) = wp_Aright(wall.slabElements(jElement).N2.id - id_1Node) * normal(1)
                                qp2(2) = wp_Aright(wall.slabElements(jElement).N2.id - id_1Node) * normal(2)

                                qp3(0) = wp_Aright(wall.slabElements(jElement).N3.id - id_1Node) * normal(0)
                                qp3(1) = wp_Aright(wall.slabElements(jElement).N3.id - id_1Node) * normal(1)
                                qp3(2) = wp_Aright(wall.slabElements(jElement).N3.id - id_1Node) * normal(2)

                                wall.arealoads_meshless.Add(New FEShellAreaLoad3D_meshless(qp1, qp2, qp3, stages, wall.slabElements(jElement)))
                                ' Arrows are drawn for stage jStage with the current ArrowTh and
                                ' LoadScale.
                                wall.arealoads_meshless.Last.updateGraphics(ArrowTh, LoadScale, jStage, Color.SkyBlue)
                            End If
                        End If
                        If StageSurfaces(jStage).pointAboveOrOnSurface(wall.slabElements(jElement).xc - normal(0) * 0.001,
                          wall.slabElements(jElement).yc - normal(1) * 0.001,
                          wall.slabElements(jElement).zc - normal(2) * 0.001) Then
                            ' The other side stores positive pressures, so the test is greater
                            ' than zero.
                            If wp_Aleft(wall.slabElements(jElement).N1.id - id_1Node) > 0 Or
                                wp_Aleft(wall.slabElements(jElement).N2.id - id_1Node) > 0 Or
                                 wp_Aleft(wall.slabElements(jElement).N3.id - id_1Node) > 0 Then

                                Dim qp1(2), qp2(2), qp3(2) As Double
                                qp1(0) = wp_Aleft(wall.slabElements(jElement).N1.id - id_1Node) * normal(0)
                                qp1(1) = wp_Aleft(wall.slabElements(jElement).N1.id - id_1Node) * normal(1)
                                qp1(2) = wp_Aleft(wall.slabElements(jElement).N1.id - id_1Node) * normal(2)

                                qp2(0) = wp_Aleft(wall.slabElements(jElement).N2.id - id_1Node) * normal(0)
                                qp2(1) = wp_Aleft(wall.slabElements(jElement).N2.id - id_1Node) * normal(1)
                                qp2(2) = wp_Aleft(wall.slabElements(jElement).N2.id - id_1Node) * normal(2)

                                qp3(0) = wp_Aleft(wall.slabElements(jElement).N3.id - id_1Node) * normal(0)
                                qp3(1) = wp_Aleft(wall.slabElements(jElement).N3.id - id_1Node) * normal(1)
                                qp3(2) = wp_Aleft(wall.slabElements(jElement).N3.id - id_1Node) * normal(2)

                                wall.arealoads_meshless.Add(New FEShellAreaLoad3D_meshless(qp1, qp2, qp3, stages, wall.slabElements(jElement)))
                                wall.arealoads_meshless.Last.updateGraphics(ArrowTh, LoadScale, jStage, Color.SkyBlue)
                            End If
                        End If
                    Next

                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Refreshes the line cut nodes from the current soil elements without rebuilding the model.
    ''' </summary>
    Public Sub createLineCutNodes()
        If Not IsNothing(lineCutGraphics) Then
            lineCutGraphics.createNodes(soilElements, project)
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the plane cut triangles from the current soil elements without rebuilding the
    ''' model.
    ''' </summary>
    Public Sub createPlaneCutTriangles()
        If Not IsNothing(planeCutGraphics) Then
            planeCutGraphics.createTriangles(soilElements, project)
        End If
    End Sub


    ''' <summary>
    ''' Runs the health checks of the walers and the grouted beams of the tiebacks.
    ''' </summary>
    Public Sub CheckModelHealth()
        For i = 0 To Me.walers.Count - 1
            walers(i).healthCheck()
        Next
        For i = 0 To Tiebacks.Count - 1
            Tiebacks(i).GroutedBeam.healthCheck()
        Next
    End Sub

    ''' <summary>
    ''' Soil nodes are appended to Nodes last; when called from ConstructModel, Nodes was just
    ''' cleared, so soil nodes take the first positions, matching their 1-based ids.
    ''' </summary>
    Public Sub ConstructSoilModel()
        AssignSoilelementsNodesWithMesh()
        SortNodesByDepthLocation()
        AssignInterfaceRegions()
        'apply load and soil properties on the soil model

        ApplyPropertiesonSoils()
        '************ ADD SOIL NODES & ELEMENTS IN THE FEM MODEL
        For i = 0 To soilNodes.Count - 1
            Nodes.Add(soilNodes(i))
        Next
    End Sub
    Public Sub AssignSoilelementsNodesWithMesh()
        'Additional assignments that exclude structures
        'go over all soil nodes that are outside the structure
        Dim convertNodes(Mesh3D.nodes.Count) As Double
        Dim NcN As Integer = 1
        For i = 0 To Mesh3D.nodes.Count - 1
            For j = 0 To StageSurfaces.Count - 1
                ' A node is kept if it is not above at least one stage surface; Exit For stops it
                ' from being added once per surface.
                If Not (StageSurfaces(j).pointaboveSurface(Mesh3D.nodes(i).x, Mesh3D.nodes(i).y, Mesh3D.nodes(i).z)) Then
                    soilNodes.Add(Mesh3D.nodes(i).copyme())
                    ' Each id equals its list position plus one, which SortNodesByDepthLocation
                    ' relies on.
                    soilNodes(soilNodes.Count - 1).id = soilNodes.Count
                    convertNodes(Mesh3D.nodes(i).id) = NcN
                    NcN += 1
                    Exit For
                End If
            Next
        Next
        'go over all soil elements
        For i = 0 To Mesh3D.TetraQuadElements.Count - 1
            For j = 0 To StageSurfaces.Count - 1
                ' Elements are kept or dropped by their centroid alone, with the same any-surface
                ' rule as nodes.
                If Not (StageSurfaces(j).pointaboveSurface(Mesh3D.TetraQuadElements(i).xc, Mesh3D.TetraQuadElements(i).yc, Mesh3D.TetraQuadElements(i).zc)) Then
                    soilElements.Add(Mesh3D.TetraQuadElements(i).copyme())
                    ' Element ids are renumbered 1-based in kept order, and their node ids are
                    ' translated through convertNodes.
                    soilElements(soilElements.Count - 1).eleId = soilElements.Count
                    soilElements(soilElements.Count - 1).N1.id = convertNodes(Mesh3D.TetraQuadElements(i).N1.id)
                    soilElements(soilElements.Count - 1).N2.id = convertNodes(Mesh3D.TetraQuadElements(i).N2.id)
                    soilElements(soilElements.Count - 1).N3.id = convertNodes(Mesh3D.TetraQuadElements(i).N3.id)
                    soilElements(soilElements.Count - 1).N4.id = convertNodes(Mesh3D.TetraQuadElements(i).N4.id)
                    soilElements(soilElements.Count - 1).N5.id = convertNodes(Mesh3D.TetraQuadElements(i).N5.id)
                    soilElements(soilElements.Count - 1).N6.id = convertNodes(Mesh3D.TetraQuadElements(i).N6.id)
                    soilElements(soilElements.Count - 1).N7.id = convertNodes(Mesh3D.TetraQuadElements(i).N7.id)
                    soilElements(soilElements.Count - 1).N8.id = convertNodes(Mesh3D.TetraQuadElements(i).N8.id)
                    soilElements(soilElements.Count - 1).N9.id = convertNodes(Mesh3D.TetraQuadElements(i).N9.id)
                    soilElements(soilElements.Count - 1).N10.id = convertNodes(Mesh3D.TetraQuadElements(i).N10.id)
                    Exit For
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Compares every pair of soil nodes for exactly equal coordinates, which takes time
    ''' proportional to the square of the node count. The pairs are collected, but only their
    ''' existence triggers a warning; no node is removed here.
    ''' </summary>
    Public Sub CheckDoubleNodes()
        Dim NodesToBeDeleted, NodesToBedeleted_sameas As New List(Of FEnode3D)
        For i = 0 To soilNodes.Count - 1
            For j = i + 1 To soilNodes.Count - 1
                If soilNodes(i).x = soilNodes(j).x Then
                    If soilNodes(i).y = soilNodes(j).y Then
                        If soilNodes(i).z = soilNodes(j).z Then
                            NodesToBeDeleted.Add(soilNodes(i))
                            NodesToBedeleted_sameas.Add(soilNodes(j))
                        End If
                    End If
                End If
            Next
        Next
        If NodesToBeDeleted.Count > 0 Then
            MsgBox("multiple Nodes with the same coordinates generated from Mesh.", MsgBoxStyle.Exclamation)
        End If
    End Sub
End Class
