''' <summary>
''' Models one plate of a helical pile as a flat 12-sided disc, tilted by theta and turned by
''' planangle about its centre, and turns a shared Gmsh3D mesh into this plate's shell model. The
''' constructor fixes the outer and inner outlines. ConstructModel then keeps the mesh nodes and
''' triangles that lie on the disc, renumbers them from the caller's running counters, marks those
''' inside the inner outline as rigid and pairs each node with a soil node at the same rounded
''' position. The record methods write OpenSees commands to file number 1, and importOutputOPENSEES
''' reads the solver's files back into helixplateResults, which the graphics, plot and value methods
''' then read by node position.
''' </summary>
Public Class FEhelix3D
    ''' <summary>
    ''' Plate centre. Every rotation and both outlines are taken about this point, and a mesh node
    ''' counts as on the plate only if it lies within 1e-6 of the plate's plane through it.
    ''' </summary>
    Public xc As Double
    Public yc As Double
    Public zc As Double
    ''' <summary>
    ''' Circumradius of the 12-gon outer outline. The edges are chords, so an edge midpoint sits at
    ''' Radius * cos 15°, e.g. 0.483 for Radius 0.5. It also sets the scale of drawSectionPlot.
    ''' </summary>
    Public Radius As Double
    ''' <summary>
    ''' Size of the inner outline: radius of its 12-gon when RinType is 0, half the side of the
    ''' square when it is 1. Mesh nodes and triangles inside it are flagged rigid.
    ''' </summary>
    Public Rin As Double
    ''' <summary>
    ''' 0 selects a circular inner outline of 12 vertices, 1 a square one. The constructor folds
    ''' every positive input to 1.
    ''' </summary>
    Public RinType As Integer
    Const RinType_circ = 0
    Const RinType_rec = 1
    ''' <summary>
    ''' E and v go to each shell element's OpenSees record, with E multiplied by 10 for rigid
    ''' shells. Th is passed as the shell thickness and also lifts the top layer of the 3D graphics
    ''' above the nodes.
    ''' </summary>
    Public E, v, Th As Double 'material properties of the helical-shape pile considered as-well as the thickness
    ''' <summary>
    ''' Degrees. 90 means a horizontal plate; any other value tilts the plate about the y axis
    ''' through the centre by 90 - theta degrees, e.g. theta = 80 gives 10 degrees (0.1745 rad).
    ''' Every test against 90 is an exact Double comparison.
    ''' </summary>
    Public theta As Double 'the pitch angle that defines the inclination of the plate relative to the horizontal
    ''' <summary>
    ''' Degrees, applied about the vertical axis through the centre after the tilt; ignored whenever
    ''' theta is 90.
    ''' </summary>
    Public planangle As Double  'the planar orientation angle

    Public PitchAngle As Double
    ''' <summary>
    ''' xp, yp, zp hold the 12 outer vertices after tilting and turning, in global space. xpRot and
    ''' ypRot hold the same vertices before any rotation, that is, the outline in the plate's own
    ''' flat frame, which withinperimeterRot tests against once a point has been rotated back.
    ''' </summary>
    Public xp(11), yp(11), zp(11), xpRot(11), ypRot(11) As Double 'slab perimeter coordinates
    ''' <summary>
    ''' Same pairing for the inner outline. For a square inner outline CreateCoordinates replaces
    ''' these arrays with 4-element arrays, so code that walks them uses Count rather than 12.
    ''' </summary>
    Public xp_internal(11), yp_internal(11), zp_internal(11), xpRot_internal(11), ypRot_internal(11) As Double 'slab perimeter coordinates

    ''' <summary>
    ''' Pile node handed to ConstructModel; recordElementsOpensees ties it to plateConnNode through
    ''' equalDOF on dofs 1 to 5.
    ''' </summary>
    Public Pilenode As FEnode3D
    ''' <summary>
    ''' Set in constructNodes to the last plate node whose rounded coordinates match the centre
    ''' node. It stays Nothing if none matches, and recordElementsOpensees reads its id.
    ''' </summary>
    Public plateConnNode As FEnode3D 'the node of the FEM model corresponding to the central node of the plate within the pile cap model.
    ''' <summary>
    ''' Plate nodes in mesh order, with ids NodeId+1, NodeId+2 and so on from the caller's counter,
    ''' so the ids are consecutive. The result code indexes by id - helixnodes(0).id, and the Tcl
    ''' loops run over that id range.
    ''' </summary>
    Public helixnodes As New List(Of FEnode3D)
    ''' <summary>
    ''' Parallel to helixnodes: True when the node is inside the inner outline. For a flat plate,
    ''' nodes exactly on the inner outline are False.
    ''' </summary>
    Public IsRigidNodes As New List(Of Boolean)
    ''' <summary>
    ''' Parallel to helixnodes: id of the soil node at the same position rounded to 4 decimals, or
    ''' -1 when there is none.
    ''' </summary>
    Public interfaceSoilnodes As New List(Of Integer)
    ''' <summary>
    ''' Triangles whose centroid lies on the plate. Their node ids are rewritten to plate node ids,
    ''' and element ids are taken from the caller's counter in list order.
    ''' </summary>
    Public helixElements As New List(Of FElinearTriangle3D)
    ''' <summary>
    ''' Parallel to helixElements: True when the centroid is inside or on the inner outline. Such
    ''' shells get ten times E and are left out of drawSectionPlot.
    ''' </summary>
    Public IsRigidShell As New List(Of Boolean)
    Public VerSrings As New List(Of FEspring3D)  'vertical (translational) NLspring to represent the axial interaction between the plate and the soil.

    ''' <summary>
    ''' Leaves all coordinates, radii and outline arrays at zero and does not call
    ''' CreateCoordinates, so the within tests only give meaningful answers after the fields are set
    ''' and CreateCoordinates has run.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies the geometry and material inputs and then builds both outlines. CreateCoordinates
    ''' reads theta, planangle, Radius, Rin and RinType, so the call has to stay after every
    ''' assignment above it. The ByRef arguments are only read.
    ''' </summary>
    Sub New(ByRef xc As Double, ByRef yc As Double, ByRef zc As Double, ByRef angle As Double, ByRef planangle As Double, ByRef radius As Double, ByRef Rin As Double, ByRef Rtype As Integer, ByRef E As Double, ByRef v As Double, ByRef th As Double)
        Me.xc = xc
        Me.yc = yc
        Me.zc = zc
        Me.theta = angle
        Me.planangle = planangle
        Me.Radius = radius
        Me.Rin = Rin 'keep this as input.
        Me.RinType = Rtype 'keep this as input.
        ' Any positive Rtype becomes 1, a square inner outline. A negative value is stored
        ' unchanged and matches neither constant, so CreateCoordinates fills no inner outline and
        ' the inner arrays keep their zero entries.
        If Rtype > 0 Then Me.RinType = 1 'all other values than zero, represents a rectangle slab.
        Me.E = E
        Me.v = v
        Me.Th = th
        CreateCoordinates()

    End Sub
    ''' <summary>
    ''' Builds the outer 12-gon at 30 degree steps starting from +x, e.g. Radius 0.5 about (0, 0)
    ''' gives (0.5, 0), (0.433, 0.25), (0.25, 0.433) and so on. Each vertex is tilted about y and
    ''' then turned about z, as two separate rotatePoint calls in that order, and withinSurface
    ''' undoes them in reverse. The unrotated copies go to the Rot arrays, and the inner outline
    ''' follows the same steps for a circle or a square.
    ''' </summary>
    Sub CreateCoordinates()
        Dim i As Integer
        For i = 0 To 11
            xp(i) = xc + Radius * Math.Cos(Math.PI * 2 * i / 12)
            yp(i) = yc + Radius * Math.Sin(Math.PI * 2 * i / 12)
            zp(i) = zc
            xpRot(i) = xc + Radius * Math.Cos(Math.PI * 2 * i / 12)
            ypRot(i) = yc + Radius * Math.Sin(Math.PI * 2 * i / 12)
            If theta <> 90 Then
                ' The angle is -(theta - 90) degrees in radians. With theta = 80 it is +10
                ' degrees, and rotatePoint's y rotation takes the vertex (xc + 0.5, yc, zc) to
                ' about (xc + 0.4924, yc, zc - 0.0868), so the +x side dips.
                rotatePoint(xp(i), yp(i), zp(i), xc, yc, zc, 0, -(theta - 90) / 360 * 2 * Math.PI, 0)
            End If
            ' The turn about z is skipped for a flat plate, so a horizontal outline keeps its
            ' first vertex on the +x side of the centre whatever planangle is.
            If planangle <> 0 And theta <> 90 Then
                rotatePoint(xp(i), yp(i), zp(i), xc, yc, zc, 0, 0, planangle / 360 * 2 * Math.PI)
            End If
        Next

        ' Inner circle: the same 12 angles at radius Rin, rotated exactly like the outer outline
        ' so both outlines stay in one plane.
        If Me.RinType = RinType_circ Then
            For i = 0 To 11
                xp_internal(i) = xc + Rin * Math.Cos(Math.PI * 2 * i / 12)
                yp_internal(i) = yc + Rin * Math.Sin(Math.PI * 2 * i / 12)
                xpRot_internal(i) = xc + Rin * Math.Cos(Math.PI * 2 * i / 12)
                ypRot_internal(i) = yc + Rin * Math.Sin(Math.PI * 2 * i / 12)
                zp_internal(i) = zc
                If theta <> 90 Then
                    rotatePoint(xp_internal(i), yp_internal(i), zp_internal(i), xc, yc, zc, 0, -(theta - 90) / 360 * 2 * Math.PI, 0)
                End If
                If planangle <> 0 And theta <> 90 Then
                    rotatePoint(xp_internal(i), yp_internal(i), zp_internal(i), xc, yc, zc, 0, 0, planangle / 360 * 2 * Math.PI)
                End If
            Next i
        ElseIf RinType = RinType_rec Then
            ' Inner square of side 2 * Rin, axis-aligned in the flat frame, with corners listed
            ' counter-clockwise from the lower left; e.g. Rin = 0.1 puts the corners at xc ± 0.1,
            ' yc ± 0.1. These assignments replace the 12-element arrays.
            xp_internal = {xc - Rin, xc + Rin, xc + Rin, xc - Rin}
            yp_internal = {yc - Rin, yc - Rin, yc + Rin, yc + Rin}
            zp_internal = {zc, zc, zc, zc}
            xpRot_internal = {xc - Rin, xc + Rin, xc + Rin, xc - Rin}
            ypRot_internal = {yc - Rin, yc - Rin, yc + Rin, yc + Rin}
            For i = 0 To 3 'there are four vertices in internal rectangle 
                If theta <> 90 Then
                    rotatePoint(xp_internal(i), yp_internal(i), zp_internal(i), xc, yc, zc, 0, -(theta - 90) / 360 * 2 * Math.PI, 0)
                End If
                If planangle <> 0 And theta <> 90 Then
                    rotatePoint(xp_internal(i), yp_internal(i), zp_internal(i), xc, yc, zc, 0, 0, planangle / 360 * 2 * Math.PI)
                End If
            Next i

        End If

    End Sub

    ''' <summary>
    ''' Rotates (x, y, z) in place about (xc, yc, zc); these are parameters here and shadow the
    ''' fields. Angles are in radians and are applied about z, then x, then y, and each step is
    ''' skipped when its angle is 0. The parameters are untyped, so the arithmetic is late-bound,
    ''' and each rotated pair passes through Single temporaries.
    ''' </summary>
    Sub rotatePoint(ByRef x, ByRef y, ByRef z, xc, yc, zc, thetax, thetay, thetaz)
        Dim temp1, temp2, temp3 As Single
        ' Shifting to the centre first makes each rotation pivot about it; the shift is undone at
        ' the end.
        x = x - xc
        y = y - yc
        z = z - zc
        If thetaz <> 0 Then '.......................Rotation around z 
            ' Counter-clockwise in x-y seen from +z: e.g. (1, 0) with thetaz = pi / 2 becomes (0,
            ' 1).
            temp1 = x * Math.Cos(thetaz) - y * Math.Sin(thetaz)
            temp2 = x * Math.Sin(thetaz) + y * Math.Cos(thetaz)
            x = temp1
            y = temp2
        End If
        If thetax <> 0 Then '.......................Rotation around X
            ' Counter-clockwise in y-z seen from +x. Every call in this class passes 0 for thetax.
            temp2 = y * Math.Cos(thetax) - z * Math.Sin(thetax)
            temp3 = y * Math.Sin(thetax) + z * Math.Cos(thetax)
            z = temp3
            y = temp2
        End If
        If thetay <> 0 Then '.......................Rotation around y
            ' With this sign a positive thetay turns +x toward -z: (1, 0, 0) with thetay = pi / 2
            ' becomes (0, 0, -1). withinSurface passes the opposite sign from CreateCoordinates to
            ' bring points back to the flat frame.
            temp3 = z * Math.Cos(thetay) - x * Math.Sin(thetay)
            temp1 = z * Math.Sin(thetay) + x * Math.Cos(thetay)
            x = temp1
            z = temp3
        End If
        x = x + xc
        y = y + yc
        z = z + zc
    End Sub

    ''' <summary>
    ''' Builds this plate's part of the model from the shared mesh in three passes. constructNodes
    ''' selects and renumbers nodes, the loop below selects triangles by their centroid and maps
    ''' their node ids through Slabmeshbinary, and constructSoilInterface pairs nodes with soil
    ''' nodes. NodeId and EleId are the caller's running counters and come back advanced by the
    ''' number of nodes and elements added, so several plates can share one numbering.
    ''' </summary>
    Sub ConstructModel(ByRef NodeCenter As FEnode3D, ByRef mesh3D As Gmsh3D, ByRef soilnodes As List(Of FEnode3D), ByRef NodeId As Integer, ByRef EleId As Integer, ByRef geotol As Double)
        Me.Pilenode = NodeCenter
        ' One slot per mesh node, indexed by mesh node id - 1. constructNodes fills it with the
        ' counter value each selected node was created from, or -100.
        Dim Slabmeshbinary(mesh3D.nodes.Count - 1) As Integer

        constructNodes(Slabmeshbinary, mesh3D, NodeId, NodeCenter, geotol)

        For i = 0 To mesh3D.TriangleLinearElements.Count - 1 'these are boundary triangles

            ' A triangle belongs to the plate when its centroid passes withinSurface; its three
            ' nodes are then expected to have been selected as well.
            If withinSurface(mesh3D.TriangleLinearElements(i).xc, mesh3D.TriangleLinearElements(i).yc, mesh3D.TriangleLinearElements(i).zc) Then


                Me.helixElements.Add(New FElinearTriangle3D(mesh3D.TriangleLinearElements(i).N1.copyme, mesh3D.TriangleLinearElements(i).N2.copyme, mesh3D.TriangleLinearElements(i).N3.copyme))
                ' If constructNodes did not select a node of this triangle, the message is shown
                ' and the method ends at once. The triangle just added keeps its mesh ids, gets no
                ' IsRigidShell entry, and constructSoilInterface is not run.
                If Slabmeshbinary(Me.helixElements.Last.N1.id - 1) = -100 Then MsgBox("mesh identification issue in helical plates!", MsgBoxStyle.Critical) : Exit Sub
                If Slabmeshbinary(Me.helixElements.Last.N2.id - 1) = -100 Then MsgBox("mesh identification issue in helical plates.", MsgBoxStyle.Critical) : Exit Sub
                If Slabmeshbinary(Me.helixElements.Last.N3.id - 1) = -100 Then MsgBox("mesh identification issue in helical plates.", MsgBoxStyle.Critical) : Exit Sub


                ' Mesh id to plate id: if mesh node 57 was selected while NodeId was 200, then
                ' Slabmeshbinary(56) is 200 and the plate node was created with id 201, which the
                ' + 1 recovers.
                Me.helixElements.Last.N1.id = Slabmeshbinary(Me.helixElements.Last.N1.id - 1) + 1
                Me.helixElements.Last.N2.id = Slabmeshbinary(Me.helixElements.Last.N2.id - 1) + 1
                Me.helixElements.Last.N3.id = Slabmeshbinary(Me.helixElements.Last.N3.id - 1) + 1

                ' IncludePerimeter is True here, so a flat plate's triangle whose centroid lies on
                ' the inner outline still counts as rigid.
                If withinSurface_Internal(mesh3D.TriangleLinearElements(i).xc, mesh3D.TriangleLinearElements(i).yc, mesh3D.TriangleLinearElements(i).zc, True) Then
                    IsRigidShell.Add(True)
                Else
                    IsRigidShell.Add(False) 'it is a linear element.
                End If

                ' Element ids run on from the caller's counter in the order triangles are
                ' accepted. This keeps them consecutive for the Tcl stress loop in
                ' recordResultsOPENSEES.
                Me.helixElements.Last.eleId = EleId + 1
                EleId = EleId + 1
            End If

        Next
        constructSoilInterface(soilnodes)

    End Sub
    ''' <summary>
    ''' Marks every mesh node -100, then handles each mesh node on the plate. It creates a 6-dof
    ''' plate node with the next id, records in SlabMeshBinary the counter value before the
    ''' increment, checks whether the node is the centre node and records whether it is rigid.
    ''' IsRigidNodes grows in step with helixnodes, so the two lists stay index-aligned.
    ''' </summary>
    Sub constructNodes(ByRef SlabMeshBinary() As Integer, ByRef mesh3D As Gmsh3D, ByRef NodeId As Integer, ByRef CenterNode As FEnode3D, ByRef geotol As Double)

        For i = 0 To SlabMeshBinary.Count - 1
            SlabMeshBinary(i) = -100
        Next

        For i = 0 To mesh3D.nodes.Count - 1

            If withinSurface(mesh3D.nodes(i).x, mesh3D.nodes(i).y, mesh3D.nodes(i).z) Then

                Me.helixnodes.Add(New FEnode3D(NodeId + 1, mesh3D.nodes(i).x, mesh3D.nodes(i).y, mesh3D.nodes(i).z, 6))
                Me.helixnodes.Last.Ndof = 6
                ' Stored before NodeId is increased, so it is one less than the new node's id;
                ' ConstructModel adds the 1 back.
                SlabMeshBinary(i) = NodeId
                NodeId = NodeId + 1

                ' The centre match compares coordinates rounded to 4 decimals, e.g. 1.23456 and
                ' 1.23462 both give 1.2346. Values just either side of a rounding boundary, such
                ' as 0.00004 and 0.00006, do not match. If several nodes match, the last one wins.
                If Math.Round(mesh3D.nodes(i).x, 4) = Math.Round(CenterNode.x, 4) And Math.Round(mesh3D.nodes(i).y, 4) = Math.Round(CenterNode.y, 4) And Math.Round(mesh3D.nodes(i).z, 4) = Math.Round(CenterNode.z, 4) Then
                    plateConnNode = Me.helixnodes.Last
                End If

                ' IncludePerimeter is False, so for a flat plate nodes exactly on the inner
                ' outline are not rigid and can still be tied to soil. For a tilted plate
                ' withinSurface_Internal does not forward the flag, and nodes on the outline count
                ' as rigid.
                If withinSurface_Internal(mesh3D.nodes(i).x, mesh3D.nodes(i).y, mesh3D.nodes(i).z, False) Then
                    IsRigidNodes.Add(True)
                Else
                    IsRigidNodes.Add(False)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' First stores one -1 per plate node. Then, for each plate node, it scans all soil nodes and
    ''' keeps the id of the first whose x, y and z round to the same 4 decimals. This takes plate
    ''' nodes times soil nodes comparisons, and nodes with no partner keep -1 and get no equalDOF
    ''' line.
    ''' </summary>
    Sub constructSoilInterface(ByRef soilnodes As List(Of FEnode3D))
        For j = 0 To Me.helixnodes.Count - 1
            interfaceSoilnodes.Add(-1)
        Next
        For j = 0 To helixnodes.Count - 1
            For i = 0 To soilnodes.Count - 1
                If Math.Round(Me.helixnodes(j).x, 4) = Math.Round(soilnodes(i).x, 4) AndAlso Math.Round(Me.helixnodes(j).y, 4) = Math.Round(soilnodes(i).y, 4) AndAlso Math.Round(Me.helixnodes(j).z, 4) = Math.Round(soilnodes(i).z, 4) Then
                    interfaceSoilnodes(j) = soilnodes(i).id
                    Exit For
                End If
            Next i
        Next j
    End Sub

    ''' <summary>
    ''' True when the point lies in the plate's plane within 1e-6 and inside the outer outline. A
    ''' flat plate (theta = 90) is tested in global x and y directly. Otherwise the point is first
    ''' turned by -planangle about z and then by +(theta - 90) about y around the centre, and is
    ''' then tested against the flat outline.
    ''' </summary>
    Public Function withinSurface(ByVal xo As Double, ByVal yo As Double, ByVal zo As Double) As Boolean

        If theta = 90 Then
            ' Flat plate: the point has to lie within 1e-6 of the plane z = zc before the 2D
            ' outline test.
            If zo <= zc + 0.000001 And zo >= zc - 0.000001 Then
                Return withinperimeter(xo, yo)
            Else
                Return False
            End If
        Else
            Dim xProj, yProj, zProj As Double

            xProj = xo
            yProj = yo
            zProj = zo
            ' Undoes CreateCoordinates in reverse order: first turn back by -planangle about z,
            ' then tilt back about y, so that a point on the tilted plate lands in z = zc.
            If planangle <> 0 And theta <> 90 Then
                rotatePoint(xProj, yProj, zProj, xc, yc, zc, 0, 0, -planangle / 360 * 2 * Math.PI)
            End If

            If theta <> 90 Then
                rotatePoint(xProj, yProj, zProj, xc, yc, zc, 0, (theta - 90) / 360 * 2 * Math.PI, 0)
            End If
            ' After the inverse rotations, a point on the plate has zProj = zc within 1e-6. Its x
            ' and y are then in the flat frame, which is why the unrotated outline is used.
            If zProj <= zc + 0.000001 And zProj >= zc - 0.000001 Then
                Return withinperimeterRot(xProj, yProj)
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Even-odd ray test of (xo, yo) against the global outline xp/yp. The ray runs from the query
    ''' point to a point beyond the outline's largest x and y, so its far end is always outside. An
    ''' odd number of crossings means inside, and a point on an edge or vertex returns True at once.
    ''' A ray passing through a vertex is counted by RayHit.
    ''' </summary>
    Function withinperimeter(ByVal xo As Double, ByVal yo As Double) As Boolean
        Dim maxmyx As Double = -1 * 10 ^ 6
        Dim maxmyy As Double = -1 * 10 ^ 6
        Dim countIntersections As Integer
        Dim minx As Double
        Dim miny As Double
        For i = 0 To xp.Count - 1 'find minimum and maximum coordinates to construct the rectangle.
            maxmyx = Math.Max(maxmyx, xp(i))
            maxmyy = Math.Max(maxmyy, yp(i))
        Next
        countIntersections = 0
        ' Far end of the test ray: 17 % beyond the largest x and 6.3 % beyond the largest y,
        ' measured on their magnitudes so it stays beyond them even when the maxima are negative.
        ' E.g. max x = 1.5 gives 1.755, and max y = -2 gives -1.874.
        minx = maxmyx + Math.Abs(0.17 * maxmyx)
        ' A zero maximum would give a zero offset and put the far end on the outline's extreme, so
        ' the far end is moved to 1.
        If minx = 0 Then minx = 1
        miny = maxmyy + Math.Abs(0.063 * maxmyy)
        If miny = 0 Then miny = 1

        ' Edges run from vertex i to i + 1; the closing edge from the last vertex back to the
        ' first is tested after the loop.
        For i = 0 To xp.Count - 2
            Dim check = SegmentsIntersecting(New dpSegment(New dpNode(0, xp(i), yp(i), 0), New dpNode(0, xp(i + 1), yp(i + 1), 0)), New dpSegment(New dpNode(0, minx, miny, 0), New dpNode(0, xo, yo, 0)))
            ' RayHit gives -1 when the point is on this edge, 1 when the ray crosses the edge, or
            ' a vertex touch counted by its side rule. Summing these over all edges gives the
            ' parity.
            Dim hit As Integer = RayHit(check, xp(i), yp(i), xp(i + 1), yp(i + 1), xo, yo, minx, miny)
            If hit < 0 Then
                Return True 'the point lays on the boundary perimeter of the slab or is equal to the vertices of the slab
            End If
            countIntersections += hit
        Next i
        Dim check2 = SegmentsIntersecting(New dpSegment(New dpNode(0, xp.Last, yp.Last, 0), New dpNode(0, xp(0), yp(0), 0)), New dpSegment(New dpNode(0, minx, miny, 0), New dpNode(0, xo, yo, 0)))
        Dim hit2 As Integer = RayHit(check2, xp.Last, yp.Last, xp(0), yp(0), xo, yo, minx, miny)
        If hit2 < 0 Then
            Return True 'the point lays on the boundary perimeter of the slab or is equal to the vertices of the slab
        End If
        countIntersections += hit2


        ' Points on the outline have already returned, so only crossings reach this count.
        If countIntersections Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    'Rotated!
    Public Function withinperimeterRot(ByVal xo As Double, ByVal yo As Double) As Boolean
        ' Same ray test as withinperimeter, but against xpRot/ypRot, the unrotated outline around
        ' (xc, yc). withinSurface uses it for points already rotated back into the flat frame.
        Dim maxmyx As Double = -1 * 10 ^ 6
        Dim maxmyy As Double = -1 * 10 ^ 6
        Dim countIntersections As Integer
        Dim minx As Double
        Dim miny As Double
        For i = 0 To xpRot.Count - 1 'find minimum and maximum coordinates to construct the rectangle.
            maxmyx = Math.Max(maxmyx, xpRot(i))
            maxmyy = Math.Max(maxmyy, ypRot(i))
        Next
        countIntersections = 0
        ' Same far-end offsets as withinperimeter, taken from the flat-frame maxima.
        minx = maxmyx + Math.Abs(0.17 * maxmyx)
        If minx = 0 Then minx = 1
        miny = maxmyy + Math.Abs(0.063 * maxmyy)
        If miny = 0 Then miny = 1

        For i = 0 To xpRot.Count - 2
            Dim check = SegmentsIntersecting(New dpSegment(New dpNode(0, xpRot(i), ypRot(i), 0), New dpNode(0, xpRot(i + 1), ypRot(i + 1), 0)), New dpSegment(New dpNode(0, minx, miny, 0), New dpNode(0, xo, yo, 0)))

            Dim hit As Integer = RayHit(check, xpRot(i), ypRot(i), xpRot(i + 1), ypRot(i + 1), xo, yo, minx, miny)
            If hit < 0 Then
                Return True 'the point lays on the boundary perimeter of the slab or is equal to the vertices of the slab
            End If
            countIntersections += hit
        Next i
        ' Closing edge from the last vertex back to vertex 0.
        Dim check2 = SegmentsIntersecting(New dpSegment(New dpNode(0, xpRot.Last, ypRot.Last, 0), New dpNode(0, xpRot(0), ypRot(0), 0)), New dpSegment(New dpNode(0, minx, miny, 0), New dpNode(0, xo, yo, 0)))
        Dim hit2 As Integer = RayHit(check2, xpRot.Last, ypRot.Last, xpRot(0), ypRot(0), xo, yo, minx, miny)
        If hit2 < 0 Then
            Return True 'the point lays on the boundary perimeter of the slab or is equal to the vertices of the slab
        End If
        countIntersections += hit2
        ' An odd count means inside. For example, a point at the centre sends its ray out through
        ' one edge, giving a count of 1, while a point beyond the outline sees 0 or 2 crossings.
        If countIntersections Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Inner-outline counterpart of withinSurface, with the same plane tolerance and inverse
    ''' rotations. IncludePerimeter decides the answer for points on the inner outline, but only on
    ''' the flat branch. The tilted branch calls withinperimeterRot_Internal, which reports outline
    ''' points as inside.
    ''' </summary>
    Public Function withinSurface_Internal(ByVal xo As Double, ByVal yo As Double, ByVal zo As Double, ByVal IncludePerimeter As Boolean) As Boolean
        Dim result As Boolean
        'Rotate the pointCoordinates as well to check whether they are on the rotated plate in 3D based on our second approach in rotated reference frames in 3D.
        If theta = 90 Then
            ' Flat plate: the same ±1e-6 plane check as withinSurface.
            If zo <= zc + 0.000001 And zo >= zc - 0.000001 Then
                result = withinperimeter_Internal(xo, yo, IncludePerimeter)
                Return result
            Else
                Return False
            End If
        Else
            Dim xProj, yProj, zProj As Double

            xProj = xo
            yProj = yo
            zProj = zo
            ' Same inverse rotation order as withinSurface: -planangle about z, then +(theta - 90)
            ' about y.
            If planangle <> 0 And theta <> 90 Then
                rotatePoint(xProj, yProj, zProj, xc, yc, zc, 0, 0, -planangle / 360 * 2 * Math.PI)
            End If

            If theta <> 90 Then
                rotatePoint(xProj, yProj, zProj, xc, yc, zc, 0, (theta - 90) / 360 * 2 * Math.PI, 0)
            End If
            If zProj <= zc + 0.000001 And zProj >= zc - 0.000001 Then
                result = withinperimeterRot_Internal(xProj, yProj)
                Return result
            Else
                Return False
            End If
        End If

    End Function

    'determines if a point lays within the internal surface
    Function withinperimeter_Internal(ByVal xo As Double, ByVal yo As Double, ByRef IncludePerimeter As Boolean) As Boolean
        ' Ray test against xp_internal/yp_internal, which for a flat plate are the flat inner
        ' outline. It handles both the 12 circle vertices and the 4 square vertices because it
        ' walks Count. IncludePerimeter is ByRef but only read.
        Dim maxmyx As Double = -1 * 10 ^ 6
        Dim maxmyy As Double = -1 * 10 ^ 6
        Dim countIntersections As Integer
        Dim minx As Double
        Dim miny As Double

        For i = 0 To xp_internal.Count - 1 'find minimum and maximum coordinates to construct the rectangle.
            maxmyx = Math.Max(maxmyx, xp_internal(i))
            maxmyy = Math.Max(maxmyy, yp_internal(i))
        Next i
        countIntersections = 0
        minx = maxmyx + Math.Abs(0.17 * maxmyx)
        If minx = 0 Then minx = 1
        miny = maxmyy + Math.Abs(0.063 * maxmyy)
        If miny = 0 Then miny = 1

        For i = 0 To xp_internal.Count - 2
            Dim check = SegmentsIntersecting(New dpSegment(New dpNode(0, xp_internal(i), yp_internal(i), 0), New dpNode(0, xp_internal(i + 1), yp_internal(i + 1), 0)), New dpSegment(New dpNode(0, minx, miny, 0), New dpNode(0, xo, yo, 0)))
            Dim hit As Integer = RayHit(check, xp_internal(i), yp_internal(i), xp_internal(i + 1), yp_internal(i + 1), xo, yo, minx, miny)
            If hit < 0 Then
                ' Returning the flag lets ConstructModel count flat outline triangles as rigid
                ' (True) while constructNodes keeps flat outline nodes flexible (False).
                Return IncludePerimeter 'the point lays on the boundary perimeter of the plate or is equal to the vertices of the plate
            End If
            countIntersections += hit
        Next
        Dim check2 = SegmentsIntersecting(New dpSegment(New dpNode(0, xp_internal.Last, yp_internal.Last, 0), New dpNode(0, xp_internal(0), yp_internal(0), 0)), New dpSegment(New dpNode(0, minx, miny, 0), New dpNode(0, xo, yo, 0)))
        Dim hit2 As Integer = RayHit(check2, xp_internal.Last, yp_internal.Last, xp_internal(0), yp_internal(0), xo, yo, minx, miny)
        If hit2 < 0 Then
            Return IncludePerimeter 'the point lays on the boundary perimeter of the plate or is equal to the vertices of the plate
        End If
        countIntersections += hit2

        If countIntersections Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Ray test against the unrotated inner outline, used for points already rotated back into the
    ''' flat frame. Points on the outline always count as inside.
    ''' </summary>
    Function withinperimeterRot_Internal(ByVal xo As Double, ByVal yo As Double) As Boolean
        Dim maxmyx As Double = -1 * 10 ^ 6
        Dim maxmyy As Double = -1 * 10 ^ 6
        Dim countIntersections As Integer
        Dim minx As Double
        Dim miny As Double
        For i = 0 To xpRot_internal.Count - 1 'find minimum and maximum coordinates to construct the rectangle.
            maxmyx = Math.Max(maxmyx, xpRot_internal(i))
            maxmyy = Math.Max(maxmyy, ypRot_internal(i))
        Next
        countIntersections = 0
        minx = maxmyx + Math.Abs(0.17 * maxmyx)
        If minx = 0 Then minx = 1
        miny = maxmyy + Math.Abs(0.063 * maxmyy)
        If miny = 0 Then miny = 1

        For i = 0 To xpRot_internal.Count - 2
            Dim check = SegmentsIntersecting(New dpSegment(New dpNode(0, xpRot_internal(i), ypRot_internal(i), 0), New dpNode(0, xpRot_internal(i + 1), ypRot_internal(i + 1), 0)), New dpSegment(New dpNode(0, minx, miny, 0), New dpNode(0, xo, yo, 0)))

            Dim hit As Integer = RayHit(check, xpRot_internal(i), ypRot_internal(i), xpRot_internal(i + 1), ypRot_internal(i + 1), xo, yo, minx, miny)
            If hit < 0 Then
                Return True 'the point lays on the boundary perimeter of the slab or is equal to the vertices of the slab
            End If
            countIntersections += hit
        Next

        Dim check2 = SegmentsIntersecting(New dpSegment(New dpNode(0, xpRot_internal.Last, ypRot_internal.Last, 0), New dpNode(0, xpRot_internal(0), ypRot_internal(0), 0)), New dpSegment(New dpNode(0, minx, miny, 0), New dpNode(0, xo, yo, 0)))
        Dim hit2 As Integer = RayHit(check2, xpRot_internal.Last, ypRot_internal.Last, xpRot_internal(0), ypRot_internal(0), xo, yo, minx, miny)
        If hit2 < 0 Then
            Return True 'the point lays on the boundary perimeter of the slab or is equal to the vertices of the slab
        End If
        countIntersections += hit2

        If countIntersections Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    'determines if a point lays within the perimeter of the rotated internal surface; same test as withinperimeterRot_Internal
    Function withinperimeterRotInternal(ByVal xo As Double, ByVal yo As Double) As Boolean
        Return withinperimeterRot_Internal(xo, yo)
    End Function
    ''' <summary>
    ''' Classifies how two segments meet, using only x and y. The first array entry is the code: 0
    ''' for no contact, for two segments with the same end points, or for parallel lines that are
    ''' not collinear or do not overlap; 1 for collinear and overlapping; 2 when an end point of one
    ''' segment lies on the other; 3 for a proper crossing, with the crossing's x and y in entries 1
    ''' and 2. The return type is Object and both Integer and Double arrays come back, so callers
    ''' read check(0) late-bound.
    ''' </summary>
    Function SegmentsIntersecting(ByVal seg1 As dpSegment, ByVal seg2 As dpSegment)

        ' Writes the segments as u + s * U1 and w + t * V1. Solving u + s * U1 = w + t * V1 with
        ' 2D cross products gives s = Ic / D and t = Sc / D, where D = U1 x V1, Ic = W1 x V1 and
        ' Sc = W1 x U1. In the ray tests seg1 is the outline edge and seg2 runs from the far point
        ' to the query point, so t = 1 is the query point itself.
        Dim u, v As dpNode
        Dim w As dpNode
        Dim D, Sc, Ic As Double

        u = seg1.n1
        v = seg1.n2
        w = seg2.n1
        Dim endNode As dpNode = seg2.n2
        ' Absolute tolerance on the cross products D and Sc for the parallel and collinear cases.
        Dim tol As Double = 0.0000001

        Dim U1 As dpNode = New dpNode(0, v.x - u.x, v.y - u.y, 0)
        Dim V1 As dpNode = New dpNode(0, endNode.x - w.x, endNode.y - w.y, 0)
        Dim W1 As dpNode = New dpNode(0, w.x - u.x, w.y - u.y, 0)
        D = cross2D(U1, V1)
        Sc = cross2D(W1, U1)
        Ic = cross2D(W1, V1)
        If u.x = endNode.x And u.y = endNode.y And v.x = w.x And v.y = w.y Then
            Dim a(0) As Integer
            Return a
        ElseIf u.x = w.x And u.y = w.y And v.x = endNode.x And v.y = endNode.y Then
            Dim a(0) As Integer
            Return a
        ElseIf Math.Abs(D) <= tol And Math.Abs(Sc) <= tol Then
            Dim a(0) As Integer
            If Math.Max(u.x, v.x) < Math.Min(w.x, endNode.x) Or Math.Max(w.x, endNode.x) < Math.Min(u.x, v.x) Or Math.Max(u.y, v.y) < Math.Min(w.y, endNode.y) Or Math.Max(w.y, endNode.y) < Math.Min(u.y, v.y) Then Return a 'collinear, not overlapping
            a(0) = 1
            Return a 'collinear
        ElseIf Math.Abs(D) <= tol And Sc <> 0 Then
            Dim a(0) As Integer
            Return a 'not intersect because of parallel lines
        Else
            Dim sI, tI As Double
            ' Rounding to 5 decimals snaps parameters close to an end onto it. For example, s =
            ' 0.999996 becomes 1 and is handled as an end-point contact rather than a crossing.
            sI = Math.Round(Ic / D, 5)
            tI = Math.Round(Sc / D, 5)

            ' Both parameters at an end means the segments share an end point. In the ray tests t
            ' = 1 means the query point is an outline vertex, and this length-1 code-2 array makes
            ' RayHit return -1.
            If (sI = 1 Or sI = 0) And (tI = 1 Or tI = 0) Then Dim a(0) As Integer : a(0) = 2 : Return a 'one of the end nodes is intersecting the line segment
            ' s = 1 with t inside means the edge's second vertex lies on the ray. Entry 2 = 2
            ' tells RayHit to judge the side of the edge's first vertex.
            If sI = 1 And (tI > 0 And tI < 1) Then Dim a(2) As Integer : a(0) = 2 : a(1) = 2 : a(2) = 2 : Return a '2nd node of seg 1 is intersecting the seg2
            ' s = 0 with t inside means the edge's first vertex lies on the ray, so entry 2 = 1
            ' points RayHit at the second vertex.
            If sI = 0 And (tI > 0 And tI < 1) Then Dim a(2) As Integer : a(0) = 2 : a(1) = 2 : a(2) = 1 : Return a '1st node of seg 1 is intersecting the seg2

            ' t = 1 with s inside means the query point lies inside the edge. Entry 1 = 1 makes
            ' RayHit return -1.
            If tI = 1 And (sI > 0 And sI < 1) Then Dim a(2) As Integer : a(0) = 2 : a(1) = 1 : a(2) = 2 : Return a '2nd node of seg 2 is intersecting the seg1
            ' t = 0 with s inside means the far end of the ray lies on the edge; RayHit returns -1
            ' for this too.
            If tI = 0 And (sI > 0 And sI < 1) Then Dim a(2) As Integer : a(0) = 2 : a(1) = 1 : a(2) = 1 : Return a '1st node of seg 2 is intersecting the seg1


            If D <> 0 Then
                ' A proper crossing has both parameters in [0, 1]. The point u + s * U1 is rounded
                ' to 8 decimals and returned in a Double array with code 3.
                If sI >= 0 And sI <= 1 Then If tI >= 0 And tI <= 1 Then Dim a(2) As Double : a(0) = 3 : a(1) = Math.Round(u.x + sI * U1.x, 8) : a(2) = Math.Round(u.y + sI * U1.y, 8) : Return a
            End If

        End If

        ' Reached when the lines cross outside one of the segments.
        Return New Integer() {0}

    End Function

    ''' <summary>
    ''' z component of the 2D cross product, late-bound on x and y: (1, 0) x (0, 1) = 1. A positive
    ''' value means v points counter-clockwise from u.
    ''' </summary>
    Function cross2D(ByVal u, ByVal v)
        Return u.x * v.y - u.y * v.x
    End Function

    ''' <summary>
    ''' Reads a SegmentsIntersecting result (this class's or FEextrudedPerimeter3D's, which use the
    ''' same codes) for the edge (xa, ya)-(xb, yb) and the ray from (minx, miny) to (xo, yo): -1 when (xo, yo) is on the edge, 1 for a crossing, or for a ray through a
    ''' vertex when the edge's other end lies strictly left of the ray, else 0.
    ''' </summary>
    Friend Shared Function RayHit(ByVal check As Object, ByVal xa As Double, ByVal ya As Double, ByVal xb As Double, ByVal yb As Double,
                            ByVal xo As Double, ByVal yo As Double, ByVal minx As Double, ByVal miny As Double) As Integer
        ' check is read late-bound, so both the Integer and the Double arrays from
        ' SegmentsIntersecting work here. Code 1, a collinear overlap with the ray, is reported as
        ' on the edge.
        If check(0) = 1 Then Return -1
        If check(0) = 3 Then Return 1
        If check(0) <> 2 Then Return 0
        ' A code-2 array of length 1, or one with entry 1 = 1, means the query point or the far
        ' end touches the edge, so the result is -1.
        If check.Length < 3 OrElse check(1) <> 2 Then Return -1
        ' For a vertex on the ray, take the edge's other end. Entry 2 = 2 means the second vertex
        ' (xb, yb) is on the ray, so (xa, ya) is judged, and the reverse for entry 2 = 1.
        Dim xk As Double = If(check(2) = 2, xa, xb)
        Dim yk As Double = If(check(2) = 2, ya, yb)
        ' Counts the edge only if its other end lies strictly left of the ray from the query point
        ' toward the far point. The two edges at a touched vertex then add 1 when their other ends
        ' are on opposite sides, which is a real crossing, and 0 or 2 when both lie on one side,
        ' which keeps the parity. E.g. for a ray from (0, 0) to (2, 1) and other end (1, 2): 2 * 2
        ' - 1 * 1 = 3 > 0, so the edge is counted.
        If (minx - xo) * (yk - yo) - (miny - yo) * (xk - xo) > 0 Then Return 1
        Return 0
    End Function


    ''' <summary>
    ''' Writes each plate node's OpenSees definition through the node's own recordOpensees, in
    ''' helixnodes order.
    ''' </summary>
    Sub recordNodesOpensees()
        For i = 0 To helixnodes.Count - 1
            helixnodes(i).recordOpensees()
        Next
    End Sub
    ''' <summary>
    ''' Writes the shell elements, then the equalDOF ties. Relies on interfaceSoilnodes,
    ''' IsRigidNodes and plateConnNode from ConstructModel, and on file number 1 being open for
    ''' output, since PrintLine(1, ...) writes there.
    ''' </summary>
    Sub recordElementsOpensees()
        For i = 0 To helixElements.Count - 1
            ' Rigid shells inside the inner outline are given 10 * E; v and Th are unchanged.
            If Me.IsRigidShell(i) = True Then
                helixElements(i).recordOpensees(10 * E, v, Th)
            Else
                helixElements(i).recordOpensees(E, v, Th)
            End If

        Next
        For i = 0 To helixnodes.Count - 1
            ' Only nodes paired with a soil node are tied; -1 means no partner.
            If interfaceSoilnodes(i) > -1 Then
                If helixnodes(i).id <> plateConnNode.id And Not IsRigidNodes(i) Then
                    ' Flexible plate nodes follow the soil. A flat plate shares only dof 3, the
                    ' vertical translation, while a tilted plate shares all three translations 1,
                    ' 2 and 3.
                    If theta = 90 Then
                        PrintLine(1, "equalDOF " & helixnodes(i).id & " " & interfaceSoilnodes(i) & " 3 ") 'make the plate deflected vertically with respect to the soil ( translational) 
                    Else
                        PrintLine(1, "equalDOF " & helixnodes(i).id & " " & interfaceSoilnodes(i) & " 1 2 3 ") 'make the plate deflected vertically with respect to the soil ( translational) 
                    End If
                Else
                    ' Rigid nodes and the connection node are not tied to soil. Instead the pile
                    ' node is tied to the plate's centre node on dofs 1 to 5, the translations and
                    ' the rotations about x and y. This same line is written once for every such
                    ' node that has a soil partner.
                    PrintLine(1, "equalDOF " & Me.Pilenode.id & " " & Me.plateConnNode.id & " 1 2 3 4 5 ") 'memo_ HPP
                End If

            End If
        Next i
    End Sub
    ''' <summary>
    ''' Appends Tcl that writes one nodeDisp line per plate node and one stresses line per plate
    ''' element to files named by pile group, pile, plate and stage. importOutputOPENSEES builds the
    ''' same names, so both patterns have to change together. Needs at least one node and one
    ''' element.
    ''' </summary>
    Sub recordResultsOPENSEES(ByRef PilegroupId As Integer, ByRef pileid As Integer, ByRef plateid As Integer, ByRef tclsaveDir As String, ByRef stgId As String)

        ' Backslashes become forward slashes so that the path works inside a Tcl string. The file
        ' name is appended directly, so tclsaveDir has to end with a separator.
        PrintLine(1, "set Disp  [ open """ & tclsaveDir.Replace("\", "/") & "dispPilegroupFEM" & PilegroupId & "Pile" & pileid & "Plate" & plateid & "stg" & stgId & ".txt"" w+]")
        ' Loops from the first to the last plate node id inclusive. This covers exactly the plate
        ' nodes because constructNodes hands out consecutive ids.
        PrintLine(1, "for {set i " & helixnodes(0).id & "} {$i < " & helixnodes.Last.id + 1 & "} {incr i} {")
        PrintLine(1, "puts $Disp [nodeDisp $i]")
        PrintLine(1, "}")
        PrintLine(1, "close $Disp")

        PrintLine(1, "set stress  [ open """ & tclsaveDir.Replace("\", "/") & "stressPilegroupFEM" & PilegroupId & "Pile" & pileid & "Plate" & plateid & "stg" & stgId & ".txt"" w+]")
        ' Same for the element ids, which ConstructModel makes consecutive; each line holds one
        ' element's stresses response.
        PrintLine(1, "for {set i " & helixElements(0).eleId & "} {$i < " & helixElements.Last.eleId + 1 & "} {incr i} {")
        PrintLine(1, "puts $stress [eleResponse $i  stresses]")
        PrintLine(1, "}")
        PrintLine(1, "close $stress")

    End Sub

    ''' <summary>
    ''' Reads the two files that the Tcl from recordResultsOPENSEES writes for the same ids and
    ''' stage. Displacements fill helixplateResults.Dx, Dy and Dz in node order before their
    ''' extremes are computed. Stresses go line by line to helixElements in element order and are
    ''' then smoothed to the nodes before their extremes are computed. Each file's line order
    ''' follows the id order, which matches the list order.
    ''' </summary>
    Sub importOutputOPENSEES(ByRef pilegroupid As Integer, ByRef pileid As Integer, ByRef plateid As Integer, ByRef tclsaveDir As String, ByRef stg As String)
        ' Clearing first keeps exactly one entry per node, since the graphics later index these
        ' lists by node position.
        helixplateResults.Dx.Clear()
        helixplateResults.Dy.Clear()
        helixplateResults.Dz.Clear()
        Dim debuging As Boolean = ModMain.debugLateralAnalysis
        Dim filepath As String
        Dim sr As IO.StreamReader
        Dim line() As String
        Dim i As Integer


        filepath = tclsaveDir + "dispPilegroupFEM" & pilegroupid & "Pile" & pileid & "Plate" & plateid & "stg" & stg & ".txt"

        WaitFileToOpen(tclsaveDir + "dispPilegroupFEM" & pilegroupid & "Pile" & pileid & "Plate" & plateid & "stg" & stg & ".txt", 0.1, 1.5)
        WaitIfFileExists(tclsaveDir + "dispPilegroupFEM" & pilegroupid & "Pile" & pileid & "Plate" & plateid & "stg" & stg & ".txt", 0.1, 1.5)
        filepath = tclsaveDir + "dispPilegroupFEM" & pilegroupid & "Pile" & pileid & "Plate" & plateid & "stg" & stg & ".txt"
        ' The reader is opened only after both wait helpers have returned for this path.
        sr = New IO.StreamReader(filepath)
        Try
        i = 0
        While Not (sr.EndOfStream)
            ' Fields are split on spaces with empty entries dropped. Each nodeDisp line starts
            ' with the three translations; only these are kept, scaled by ConvLD, and any further
            ' values on the line are ignored.
            line = sr.ReadLine.Split({" ", "   "}, StringSplitOptions.RemoveEmptyEntries)
            helixplateResults.Dx.Add(line(0) * MOD_3D_Project.GeneralInfo.ConvLD)
            helixplateResults.Dy.Add(line(1) * MOD_3D_Project.GeneralInfo.ConvLD)
            helixplateResults.Dz.Add(line(2) * MOD_3D_Project.GeneralInfo.ConvLD)
            i = i + 1
        End While

        Finally
            ' Disposal sits in Finally, so a short line that throws on indexing still closes the
            ' file.
            sr.Dispose()
        End Try
        ' Extremes are computed only after all displacements are in.
        helixplateResults.getDuMinMax()

        WaitFileToOpen(tclsaveDir + "stressPilegroupFEM" & pilegroupid & "Pile" & pileid & "Plate" & plateid & "stg" & stg & ".txt", 0.1, 1.5)


        WaitIfFileExists(tclsaveDir + "stressPilegroupFEM" & pilegroupid & "Pile" & pileid & "Plate" & plateid & "stg" & stg & ".txt", 0.1, 1.5)
        filepath = tclsaveDir + "stressPilegroupFEM" & pilegroupid & "Pile" & pileid & "Plate" & plateid & "stg" & stg & ".txt"
        sr = New IO.StreamReader(filepath)
        Try
        i = 0
        While Not (sr.EndOfStream)
            ' Each stresses line carries 32 values in four groups of 8, one group per index 0 to 3
            ' of the element's arrays. Each group is ordered S11, S22, S12, M11, M22, M12, Q1, Q2;
            ' e.g. group 2 starts at field 16.
            line = sr.ReadLine.Split({" ", "   "}, StringSplitOptions.RemoveEmptyEntries)

            helixElements(i).S11g(0) = line(0)
            helixElements(i).S22g(0) = line(1)
            helixElements(i).S12g(0) = line(2)

            helixElements(i).M11g(0) = line(3)
            helixElements(i).M22g(0) = line(4)
            helixElements(i).M12g(0) = line(5)

            helixElements(i).Q1g(0) = line(6)
            helixElements(i).Q2g(0) = line(7)


            helixElements(i).S11g(1) = line(8)
            helixElements(i).S22g(1) = line(9)
            helixElements(i).S12g(1) = line(10)

            helixElements(i).M11g(1) = line(11)
            helixElements(i).M22g(1) = line(12)
            helixElements(i).M12g(1) = line(13)

            helixElements(i).Q1g(1) = line(14)
            helixElements(i).Q2g(1) = line(15)


            helixElements(i).S11g(2) = line(16)
            helixElements(i).S22g(2) = line(17)
            helixElements(i).S12g(2) = line(18)

            helixElements(i).M11g(2) = line(19)
            helixElements(i).M22g(2) = line(20)
            helixElements(i).M12g(2) = line(21)

            helixElements(i).Q1g(2) = line(22)
            helixElements(i).Q2g(2) = line(23)


            helixElements(i).S11g(3) = line(24)
            helixElements(i).S22g(3) = line(25)
            helixElements(i).S12g(3) = line(26)

            helixElements(i).M11g(3) = line(27)
            helixElements(i).M22g(3) = line(28)
            helixElements(i).M12g(3) = line(29)

            helixElements(i).Q1g(3) = line(30)
            helixElements(i).Q2g(3) = line(31)
            ' Called once all four of the element's groups are stored.
            helixElements(i).allocateStressesandRotate()
            i = i + 1
        End While
        Finally
            sr.Dispose()
        End Try
        ' Smoothing needs both the node list and the filled elements, and it runs before the
        ' stress extremes are taken.
        helixplateResults.SmoothingStresses(helixnodes, helixElements)
        helixplateResults.getStressMinMax()
    End Sub

    ''' <summary>
    ''' Replaced as a whole by updateGraphics and updateGraphicsDeformed, and drawn by
    ''' rendergraphics.
    ''' </summary>
    Public graphicObject3D As New GraphicsObjectInt
    ''' <summary>
    ''' Result store filled by importOutputOPENSEES; its node lists are indexed by position in
    ''' helixnodes.
    ''' </summary>
    Public helixplateResults As New PileCapResults3D

    ''' <summary>
    ''' Builds a solid view of the plate as a prism. Each node appears twice, at z + Th on top and
    ''' at z below, each triangle becomes two caps and three side quads, and the wire lists every
    ''' top, bottom and vertical edge. The displayed result is chosen by SLabFEMresults. Requires a
    ''' built model with at least one node and, for result views, result lists with one entry per
    ''' node.
    ''' </summary>
    Sub updateGraphics(ByRef ShowResults As Boolean, ByRef stg As Integer)
        Dim myGraphicsObject As New GraphicsObjectInt

        myGraphicsObject.renderingStyle = 1
        If SLabFEMresults = 0 Then
            myGraphicsObject.PlotGraphicsType = 0
        Else
            myGraphicsObject.PlotGraphicsType = 1
        End If
        Dim nodebinary() As Integer
        ' Maps a node id to its position in helixnodes. The array is sized to the last id because
        ' ids rise with list position.
        ReDim nodebinary(helixnodes.Last.id)
        ' Vertices are laid out top layer first (positions 0 to Count - 1) and then the bottom
        ' layer, 3 values each, so adding helixnodes.Count to a position picks the bottom copy.
        ReDim myGraphicsObject.vertices(6 * helixnodes.Count - 1)
        ReDim myGraphicsObject.Wirevertices(6 * helixnodes.Count - 1)
        ReDim myGraphicsObject.colors(6 * helixnodes.Count - 1)
        ' Two texture values per vertex over both layers, matching the three colour values per
        ' vertex above.
        ReDim myGraphicsObject.texcoords(4 * helixnodes.Count - 1)

        Dim i, j As Integer
        i = 0
        For j = 0 To helixnodes.Count - 1  'these are actually the nodes of the top surface of the plate (for reasons of graphics drawing)
            myGraphicsObject.vertices(i) = helixnodes(j).x
            myGraphicsObject.vertices(i + 1) = helixnodes(j).y
            myGraphicsObject.vertices(i + 2) = helixnodes(j).z + Th
            myGraphicsObject.Wirevertices(i) = helixnodes(j).x
            myGraphicsObject.Wirevertices(i + 1) = helixnodes(j).y
            myGraphicsObject.Wirevertices(i + 2) = helixnodes(j).z + Th
            i += 3
            nodebinary(helixnodes(j).id) = j
        Next
        For j = 0 To helixnodes.Count - 1  'these are actually the nodes at the bottom of the plate (for reasons of graphics drawing)
            myGraphicsObject.vertices(i) = helixnodes(j).x
            myGraphicsObject.vertices(i + 1) = helixnodes(j).y
            myGraphicsObject.vertices(i + 2) = helixnodes(j).z
            myGraphicsObject.Wirevertices(i) = helixnodes(j).x
            myGraphicsObject.Wirevertices(i + 1) = helixnodes(j).y
            myGraphicsObject.Wirevertices(i + 2) = helixnodes(j).z
            i += 3
        Next
        i = 0
        Dim k As Integer
        k = 0
        For j = 0 To helixnodes.Count - 1  'the drawing of the plate is based on the nodes of the plate top surface 

            If SLabFEMresults = 1 Then
                Dim mydxCol = Coloring.getColor(helixplateResults.Dx(j), helixplateResults.Dxmin, helixplateResults.Dxmax, False)
                Dim mycol As Color
                If mydxCol Is Nothing Then mycol = Nothing Else mycol = mydxCol
                ' The vertex colour ends as white in every result branch; the value itself is
                ' carried by the texture coordinate set below.
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now modeify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.Dx(j), helixplateResults.Dxmin, helixplateResults.Dxmax, False)
                ' Clamped to [0.01, 0.99], e.g. 1.2 becomes 0.99 and -0.3 becomes 0.01. The second
                ' coordinate is fixed at 1.
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                ' Bottom-layer copy of the same colour and texture value, offset by 3 * Count in
                ' colors and 2 * Count in texcoords.
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now modeify the texture matrix accordingly..

                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1

            ElseIf SLabFEMresults = 2 Then
                Dim mycol As Color
                Dim mydyCol = Coloring.getColor(helixplateResults.Dy(j), helixplateResults.Dymin, helixplateResults.Dymax, False)
                If mydyCol Is Nothing Then mycol = Nothing Else mycol = mydyCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now modify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.Dy(j), helixplateResults.Dymin, helixplateResults.Dymax, False)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now modeify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1

            ElseIf SLabFEMresults = 3 Then 'deflection Dz
                Dim mycol As Color
                ' In this method Dz is the only result passed True as the last argument of
                ' getColor and getColorBarPosition.
                Dim mydzCol = Coloring.getColor(helixplateResults.Dz(j), helixplateResults.Dzmin, helixplateResults.Dzmax, True)
                If mydzCol Is Nothing Then mycol = Nothing Else mycol = mydzCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now modify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.Dz(j), helixplateResults.Dzmin, helixplateResults.Dzmax, True)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now modify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1

            ElseIf SLabFEMresults = 4 Then 'qx of allocated at nodes
                Dim mycol As Color
                ' Shear, moment and reaction views read their lists by node position j, as the
                ' displacements do.
                Dim myqxCol = Coloring.getColor(helixplateResults.q1(j), helixplateResults.q1min, helixplateResults.q1max, False)
                If myqxCol Is Nothing Then mycol = Nothing Else mycol = myqxCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now modeify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.q1(j), helixplateResults.q1min, helixplateResults.q1max, False)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now modeify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1
            ElseIf SLabFEMresults = 5 Then 'qyof allocated at nodes
                Dim mycol As Color
                Dim myqyCol = Coloring.getColor(helixplateResults.q2(j), helixplateResults.q2min, helixplateResults.q2max, False)
                If myqyCol Is Nothing Then mycol = Nothing Else mycol = myqyCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.q2(j), helixplateResults.q2min, helixplateResults.q2max, False)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1

            ElseIf SLabFEMresults = 6 Then 'mxof allocated at nodes
                Dim mycol As Color
                Dim mymxCol = Coloring.getColor(helixplateResults.m11(j), helixplateResults.m11min, helixplateResults.m11max, False)
                If mymxCol Is Nothing Then mycol = Nothing Else mycol = mymxCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now modeify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.m11(j), helixplateResults.m11min, helixplateResults.m11max, False)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now modeify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1
            ElseIf SLabFEMresults = 7 Then 'mxof allocated at nodes
                Dim mycol As Color
                Dim mymyCol = Coloring.getColor(helixplateResults.m22(j), helixplateResults.m22min, helixplateResults.m22max, False)
                If mymyCol Is Nothing Then mycol = Nothing Else mycol = mymyCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.m22(j), helixplateResults.m22min, helixplateResults.m22max, False)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1
            ElseIf SLabFEMresults = 8 Then 'contact pressure
                Dim mycol As Color
                ' View 8 here reads Reaction with Recmin and Recmax.
                Dim mymyCol = Coloring.getColor(helixplateResults.Reaction(j), helixplateResults.Recmin, helixplateResults.Recmax, False)
                If mymyCol Is Nothing Then mycol = Nothing Else mycol = mymyCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.Reaction(j), helixplateResults.Recmin, helixplateResults.Recmax, False)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1

            Else
                ' Without a result view, every vertex is light grey and the texture coordinate is
                ' clamped from 0 up to 0.01.
                Dim dtemp1 As Double = 0
                myGraphicsObject.colors(i) = Color.LightGray.R / 255
                myGraphicsObject.colors(i + 1) = Color.LightGray.G / 255
                myGraphicsObject.colors(i + 2) = Color.LightGray.B / 255
                'now mod ify the texture matrix accordingly..
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp1, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1

                myGraphicsObject.colors(i + 3 * helixnodes.Count) = Color.LightGray.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = Color.LightGray.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = Color.LightGray.B / 255
                'now mod ify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp1, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1

            End If
            i += 3
            k += 2
        Next


        'Left side element graphics (1)
        ReDim myGraphicsObject.indices(24 * helixElements.Count - 1)
        ' 24 indices per triangle: top cap, bottom cap, then the sides N1-N2, N1-N3 and N2-N3,
        ' each as two triangles joining the top and bottom copies.
        i = 0
        For j = 0 To helixElements.Count - 1
            myGraphicsObject.indices(i) = nodebinary(helixElements(j).N1.id)
            myGraphicsObject.indices(i + 1) = nodebinary(helixElements(j).N2.id)
            myGraphicsObject.indices(i + 2) = nodebinary(helixElements(j).N3.id)
            myGraphicsObject.indices(i + 3) = nodebinary(helixElements(j).N1.id) + helixnodes.Count
            myGraphicsObject.indices(i + 4) = nodebinary(helixElements(j).N2.id) + helixnodes.Count
            myGraphicsObject.indices(i + 5) = nodebinary(helixElements(j).N3.id) + helixnodes.Count

            myGraphicsObject.indices(i + 6) = nodebinary(helixElements(j).N1.id) + helixnodes.Count
            myGraphicsObject.indices(i + 7) = nodebinary(helixElements(j).N2.id) + helixnodes.Count
            myGraphicsObject.indices(i + 8) = nodebinary(helixElements(j).N2.id)
            myGraphicsObject.indices(i + 9) = nodebinary(helixElements(j).N1.id) + helixnodes.Count
            myGraphicsObject.indices(i + 10) = nodebinary(helixElements(j).N2.id)
            myGraphicsObject.indices(i + 11) = nodebinary(helixElements(j).N1.id)

            myGraphicsObject.indices(i + 12) = nodebinary(helixElements(j).N1.id) + helixnodes.Count
            myGraphicsObject.indices(i + 13) = nodebinary(helixElements(j).N3.id) + helixnodes.Count
            myGraphicsObject.indices(i + 14) = nodebinary(helixElements(j).N3.id)
            myGraphicsObject.indices(i + 15) = nodebinary(helixElements(j).N1.id) + helixnodes.Count
            myGraphicsObject.indices(i + 16) = nodebinary(helixElements(j).N3.id)
            myGraphicsObject.indices(i + 17) = nodebinary(helixElements(j).N1.id)

            myGraphicsObject.indices(i + 18) = nodebinary(helixElements(j).N2.id) + helixnodes.Count
            myGraphicsObject.indices(i + 19) = nodebinary(helixElements(j).N3.id) + helixnodes.Count
            myGraphicsObject.indices(i + 20) = nodebinary(helixElements(j).N3.id)
            myGraphicsObject.indices(i + 21) = nodebinary(helixElements(j).N2.id) + helixnodes.Count
            myGraphicsObject.indices(i + 22) = nodebinary(helixElements(j).N3.id)
            myGraphicsObject.indices(i + 23) = nodebinary(helixElements(j).N2.id)

            i = i + 24
        Next
        'boundary surface
        'make wire
        ReDim myGraphicsObject.Wirecolors(6 * helixnodes.Count - 1)
        ' 18 indices per triangle, making 9 line segments: three top edges, three bottom edges and
        ' the three vertical edges at N1, N2 and N3. An edge shared by two triangles is listed
        ' once for each.
        ReDim myGraphicsObject.Wireindices(18 * helixElements.Count - 1)
        i = 0
        For j = 0 To helixElements.Count - 1
            myGraphicsObject.Wireindices(i) = nodebinary(helixElements(j).N1.id)
            myGraphicsObject.Wireindices(i + 1) = nodebinary(helixElements(j).N2.id)

            myGraphicsObject.Wireindices(i + 2) = nodebinary(helixElements(j).N2.id)
            myGraphicsObject.Wireindices(i + 3) = nodebinary(helixElements(j).N3.id)

            myGraphicsObject.Wireindices(i + 4) = nodebinary(helixElements(j).N3.id)
            myGraphicsObject.Wireindices(i + 5) = nodebinary(helixElements(j).N1.id)

            myGraphicsObject.Wireindices(i + 6) = nodebinary(helixElements(j).N1.id) + helixnodes.Count
            myGraphicsObject.Wireindices(i + 7) = nodebinary(helixElements(j).N2.id) + helixnodes.Count

            myGraphicsObject.Wireindices(i + 8) = nodebinary(helixElements(j).N2.id) + helixnodes.Count
            myGraphicsObject.Wireindices(i + 9) = nodebinary(helixElements(j).N3.id) + helixnodes.Count

            myGraphicsObject.Wireindices(i + 10) = nodebinary(helixElements(j).N3.id) + helixnodes.Count
            myGraphicsObject.Wireindices(i + 11) = nodebinary(helixElements(j).N1.id) + helixnodes.Count

            myGraphicsObject.Wireindices(i + 12) = nodebinary(helixElements(j).N1.id)
            myGraphicsObject.Wireindices(i + 13) = nodebinary(helixElements(j).N1.id) + helixnodes.Count

            myGraphicsObject.Wireindices(i + 14) = nodebinary(helixElements(j).N2.id)
            myGraphicsObject.Wireindices(i + 15) = nodebinary(helixElements(j).N2.id) + helixnodes.Count

            myGraphicsObject.Wireindices(i + 16) = nodebinary(helixElements(j).N3.id)
            myGraphicsObject.Wireindices(i + 17) = nodebinary(helixElements(j).N3.id) + helixnodes.Count

            i = i + 18
        Next

        ' Assigned only once the object is complete.
        Me.graphicObject3D = myGraphicsObject
    End Sub

    ''' <summary>
    ''' Same prism and colouring as updateGraphics, with each node moved by scale times its
    ''' displacement; e.g. scale 100 and Dz = -0.002 lower both copies by 0.2. Dx, Dy and Dz have to
    ''' hold one value per node in helixnodes order, so importOutputOPENSEES must have run.
    ''' </summary>
    Sub updateGraphicsDeformed(ByRef ShowResults As Boolean, ByRef stg As Integer, ByRef scale As Double)
        Dim myGraphicsObject As New GraphicsObjectInt

        myGraphicsObject.renderingStyle = 1
        If SLabFEMresults = 0 Then
            myGraphicsObject.PlotGraphicsType = 0
        Else
            myGraphicsObject.PlotGraphicsType = 1
        End If
        Dim nodebinary() As Integer
        ReDim nodebinary(helixnodes.Last.id)
        ReDim myGraphicsObject.vertices(6 * helixnodes.Count - 1)
        ReDim myGraphicsObject.Wirevertices(6 * helixnodes.Count - 1)
        ReDim myGraphicsObject.colors(6 * helixnodes.Count - 1)
        ReDim myGraphicsObject.texcoords(4 * helixnodes.Count - 1)

        Dim i, j As Integer
        i = 0
        For j = 0 To helixnodes.Count - 1  'these are actually the nodes of the top surface of the plate (for reasons of graphics drawing)
            ' Displacement j belongs to helixnodes(j) because both lists follow node order.
            myGraphicsObject.vertices(i) = helixnodes(j).x + scale * helixplateResults.Dx(j)
            myGraphicsObject.vertices(i + 1) = helixnodes(j).y + scale * helixplateResults.Dy(j)
            myGraphicsObject.vertices(i + 2) = helixnodes(j).z + Th + scale * helixplateResults.Dz(j)
            myGraphicsObject.Wirevertices(i) = helixnodes(j).x + scale * helixplateResults.Dx(j)
            myGraphicsObject.Wirevertices(i + 1) = helixnodes(j).y + scale * helixplateResults.Dy(j)
            myGraphicsObject.Wirevertices(i + 2) = helixnodes(j).z + Th + scale * helixplateResults.Dz(j)
            i += 3
            nodebinary(helixnodes(j).id) = j
        Next
        For j = 0 To helixnodes.Count - 1  'these are actually the nodes at the bottom of the plate (for reasons of graphics drawing)
            myGraphicsObject.vertices(i) = helixnodes(j).x + scale * helixplateResults.Dx(j)
            myGraphicsObject.vertices(i + 1) = helixnodes(j).y + scale * helixplateResults.Dy(j)
            myGraphicsObject.vertices(i + 2) = helixnodes(j).z + scale * helixplateResults.Dz(j)
            myGraphicsObject.Wirevertices(i) = helixnodes(j).x + scale * helixplateResults.Dx(j)
            myGraphicsObject.Wirevertices(i + 1) = helixnodes(j).y + scale * helixplateResults.Dy(j)
            myGraphicsObject.Wirevertices(i + 2) = helixnodes(j).z + scale * helixplateResults.Dz(j)
            i += 3
        Next
        i = 0
        Dim k As Integer
        k = 0
        For j = 0 To helixnodes.Count - 1  'the drawing of the plate is based on the nodes of the plate top surface 

            ' The colouring branches are the same as in updateGraphics.
            If SLabFEMresults = 1 Then
                Dim mydxCol = Coloring.getColor(helixplateResults.Dx(j), helixplateResults.Dxmin, helixplateResults.Dxmax, False)
                Dim mycol As Color
                If mydxCol Is Nothing Then mycol = Nothing Else mycol = mydxCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now modeify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.Dx(j), helixplateResults.Dxmin, helixplateResults.Dxmax, False)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now modeify the texture matrix accordingly..

                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1

            ElseIf SLabFEMresults = 2 Then
                Dim mycol As Color
                Dim mydyCol = Coloring.getColor(helixplateResults.Dy(j), helixplateResults.Dymin, helixplateResults.Dymax, False)
                If mydyCol Is Nothing Then mycol = Nothing Else mycol = mydyCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.Dy(j), helixplateResults.Dymin, helixplateResults.Dymax, False)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1

            ElseIf SLabFEMresults = 3 Then 'deflection Dz
                Dim mycol As Color
                Dim mydzCol = Coloring.getColor(helixplateResults.Dz(j), helixplateResults.Dzmin, helixplateResults.Dzmax, True)
                If mydzCol Is Nothing Then mycol = Nothing Else mycol = mydzCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.Dz(j), helixplateResults.Dzmin, helixplateResults.Dzmax, True)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1

            ElseIf SLabFEMresults = 4 Then 'qx of allocated at nodes
                Dim mycol As Color
                Dim myqxCol = Coloring.getColor(helixplateResults.q1(j), helixplateResults.q1min, helixplateResults.q1max, False)
                If myqxCol Is Nothing Then mycol = Nothing Else mycol = myqxCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.q1(j), helixplateResults.q1min, helixplateResults.q1max, False)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1
            ElseIf SLabFEMresults = 5 Then 'qyof allocated at nodes
                Dim mycol As Color
                Dim myqyCol = Coloring.getColor(helixplateResults.q2(j), helixplateResults.q2min, helixplateResults.q2max, False)
                If myqyCol Is Nothing Then mycol = Nothing Else mycol = myqyCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now modeify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.q2(j), helixplateResults.q2min, helixplateResults.q2max, False)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1

            ElseIf SLabFEMresults = 6 Then 'mxof allocated at nodes
                Dim mycol As Color
                Dim mymxCol = Coloring.getColor(helixplateResults.m11(j), helixplateResults.m11min, helixplateResults.m11max, False)
                If mymxCol Is Nothing Then mycol = Nothing Else mycol = mymxCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.m11(j), helixplateResults.m11min, helixplateResults.m11max, False)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1
            ElseIf SLabFEMresults = 7 Then 'mxof allocated at nodes
                Dim mycol As Color
                Dim mymyCol = Coloring.getColor(helixplateResults.m22(j), helixplateResults.m22min, helixplateResults.m22max, False)
                If mymyCol Is Nothing Then mycol = Nothing Else mycol = mymyCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.m22(j), helixplateResults.m22min, helixplateResults.m22max, False)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1
            ElseIf SLabFEMresults = 8 Then 'contact pressure
                Dim mycol As Color
                Dim mymyCol = Coloring.getColor(helixplateResults.Reaction(j), helixplateResults.Recmin, helixplateResults.Recmax, False)
                If mymyCol Is Nothing Then mycol = Nothing Else mycol = mymyCol
                mycol = Color.White
                myGraphicsObject.colors(i) = mycol.R / 255
                myGraphicsObject.colors(i + 1) = mycol.G / 255
                myGraphicsObject.colors(i + 2) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                Dim dtemp As Double
                dtemp = Coloring.getColorBarPosition(helixplateResults.Reaction(j), helixplateResults.Recmin, helixplateResults.Recmax, False)
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1
                myGraphicsObject.colors(i + 3 * helixnodes.Count) = mycol.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = mycol.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = mycol.B / 255
                'now mod ify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1

            Else
                Dim dtemp1 As Double = 0
                myGraphicsObject.colors(i) = Color.LightGray.R / 255
                myGraphicsObject.colors(i + 1) = Color.LightGray.G / 255
                myGraphicsObject.colors(i + 2) = Color.LightGray.B / 255
                'now mod ify the texture matrix accordingly..
                myGraphicsObject.texcoords(k) = Math.Min(Math.Max(dtemp1, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1) = 1

                myGraphicsObject.colors(i + 3 * helixnodes.Count) = Color.LightGray.R / 255
                myGraphicsObject.colors(i + 1 + 3 * helixnodes.Count) = Color.LightGray.G / 255
                myGraphicsObject.colors(i + 2 + 3 * helixnodes.Count) = Color.LightGray.B / 255
                'now mod ify the texture matrix accordingly..
                myGraphicsObject.texcoords(k + 2 * helixnodes.Count) = Math.Min(Math.Max(dtemp1, 0.01), 0.99) 'assigns a value between zero and one for coloring purposes
                myGraphicsObject.texcoords(k + 1 + 2 * helixnodes.Count) = 1

            End If
            i += 3
            k += 2
        Next


        'Left side element graphics (1)
        ReDim myGraphicsObject.indices(24 * helixElements.Count - 1)
        ' Index layout as in updateGraphics; the displaced positions are already in the vertex
        ' arrays.
        i = 0
        For j = 0 To helixElements.Count - 1
            myGraphicsObject.indices(i) = nodebinary(helixElements(j).N1.id)
            myGraphicsObject.indices(i + 1) = nodebinary(helixElements(j).N2.id)
            myGraphicsObject.indices(i + 2) = nodebinary(helixElements(j).N3.id)
            myGraphicsObject.indices(i + 3) = nodebinary(helixElements(j).N1.id) + helixnodes.Count
            myGraphicsObject.indices(i + 4) = nodebinary(helixElements(j).N2.id) + helixnodes.Count
            myGraphicsObject.indices(i + 5) = nodebinary(helixElements(j).N3.id) + helixnodes.Count

            myGraphicsObject.indices(i + 6) = nodebinary(helixElements(j).N1.id) + helixnodes.Count
            myGraphicsObject.indices(i + 7) = nodebinary(helixElements(j).N2.id) + helixnodes.Count
            myGraphicsObject.indices(i + 8) = nodebinary(helixElements(j).N2.id)
            myGraphicsObject.indices(i + 9) = nodebinary(helixElements(j).N1.id) + helixnodes.Count
            myGraphicsObject.indices(i + 10) = nodebinary(helixElements(j).N2.id)
            myGraphicsObject.indices(i + 11) = nodebinary(helixElements(j).N1.id)

            myGraphicsObject.indices(i + 12) = nodebinary(helixElements(j).N1.id) + helixnodes.Count
            myGraphicsObject.indices(i + 13) = nodebinary(helixElements(j).N3.id) + helixnodes.Count
            myGraphicsObject.indices(i + 14) = nodebinary(helixElements(j).N3.id)
            myGraphicsObject.indices(i + 15) = nodebinary(helixElements(j).N1.id) + helixnodes.Count
            myGraphicsObject.indices(i + 16) = nodebinary(helixElements(j).N3.id)
            myGraphicsObject.indices(i + 17) = nodebinary(helixElements(j).N1.id)

            myGraphicsObject.indices(i + 18) = nodebinary(helixElements(j).N2.id) + helixnodes.Count
            myGraphicsObject.indices(i + 19) = nodebinary(helixElements(j).N3.id) + helixnodes.Count
            myGraphicsObject.indices(i + 20) = nodebinary(helixElements(j).N3.id)
            myGraphicsObject.indices(i + 21) = nodebinary(helixElements(j).N2.id) + helixnodes.Count
            myGraphicsObject.indices(i + 22) = nodebinary(helixElements(j).N3.id)
            myGraphicsObject.indices(i + 23) = nodebinary(helixElements(j).N2.id)

            i = i + 24
        Next
        'boundary surface
        'make wire
        ReDim myGraphicsObject.Wirecolors(6 * helixnodes.Count - 1)
        ReDim myGraphicsObject.Wireindices(18 * helixElements.Count - 1)
        i = 0
        For j = 0 To helixElements.Count - 1
            myGraphicsObject.Wireindices(i) = nodebinary(helixElements(j).N1.id)
            myGraphicsObject.Wireindices(i + 1) = nodebinary(helixElements(j).N2.id)

            myGraphicsObject.Wireindices(i + 2) = nodebinary(helixElements(j).N2.id)
            myGraphicsObject.Wireindices(i + 3) = nodebinary(helixElements(j).N3.id)

            myGraphicsObject.Wireindices(i + 4) = nodebinary(helixElements(j).N3.id)
            myGraphicsObject.Wireindices(i + 5) = nodebinary(helixElements(j).N1.id)

            myGraphicsObject.Wireindices(i + 6) = nodebinary(helixElements(j).N1.id) + helixnodes.Count
            myGraphicsObject.Wireindices(i + 7) = nodebinary(helixElements(j).N2.id) + helixnodes.Count

            myGraphicsObject.Wireindices(i + 8) = nodebinary(helixElements(j).N2.id) + helixnodes.Count
            myGraphicsObject.Wireindices(i + 9) = nodebinary(helixElements(j).N3.id) + helixnodes.Count

            myGraphicsObject.Wireindices(i + 10) = nodebinary(helixElements(j).N3.id) + helixnodes.Count
            myGraphicsObject.Wireindices(i + 11) = nodebinary(helixElements(j).N1.id) + helixnodes.Count

            myGraphicsObject.Wireindices(i + 12) = nodebinary(helixElements(j).N1.id)
            myGraphicsObject.Wireindices(i + 13) = nodebinary(helixElements(j).N1.id) + helixnodes.Count

            myGraphicsObject.Wireindices(i + 14) = nodebinary(helixElements(j).N2.id)
            myGraphicsObject.Wireindices(i + 15) = nodebinary(helixElements(j).N2.id) + helixnodes.Count

            myGraphicsObject.Wireindices(i + 16) = nodebinary(helixElements(j).N3.id)
            myGraphicsObject.Wireindices(i + 17) = nodebinary(helixElements(j).N3.id) + helixnodes.Count

            i = i + 18
        Next

        Me.graphicObject3D = myGraphicsObject
    End Sub

    ''' <summary>
    ''' Draws the wire first, then the filled surfaces of the last built graphics object.
    ''' </summary>
    Sub rendergraphics()
        graphicObject3D.drawWire()
        graphicObject3D.drawgraphicsAuto()
    End Sub

    ''' <summary>
    ''' Draws a plan view of the flexible part of the plate into an off-screen buffer, which is then
    ''' rendered onto graphics. Triangles are shaded with a gradient from the nodal values of the
    ''' chosen result and outlined in black, and a 10-interval legend is added for any result above
    ''' 0. Rigid shells are skipped, so the inner outline area shows the background colour.
    ''' </summary>
    Friend Sub drawSectionPlot(ByRef illustration As PictureBox, ByRef graphics As Graphics, ByRef slabfemresults As Integer)

        Dim ctlGr As System.Drawing.Graphics = illustration.CreateGraphics
        Dim bfSec As BufferedGraphics = BufferedGraphicsManager.Current.Allocate(ctlGr, illustration.DisplayRectangle)

        Dim ww As Integer = illustration.Width
        Dim hh As Integer = illustration.Height

        bfSec.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        bfSec.Graphics.Clear(illustration.BackColor)

        ' Pixels per length unit, chosen so that the plate diameter fits in 80 % of the width and
        ' 95 % of the height; e.g. 400 x 300 pixels and Radius 0.5 give min(320, 285) = 285.
        Dim Sclp As Double = Math.Min(0.8 * ww / (2 * Radius), 0.95 * hh / (2 * Radius))

        Dim Mymax As Double
        Dim Mymin As Double
        Dim mytit As String


        For i = 0 To helixElements.Count - 1
            If Not IsRigidShell(i) Then
                'draw mesh
                Dim Pt(2) As Point
                ' The centre goes to the middle of the box, and y is flipped because screen y
                ' grows downward.
                Pt(0).X = ww / 2 + (helixElements(i).N1.x - xc) * Sclp
                Pt(0).Y = hh / 2 + (yc - helixElements(i).N1.y) * Sclp
                Pt(1).X = ww / 2 + (helixElements(i).N2.x - xc) * Sclp
                Pt(1).Y = hh / 2 + (yc - helixElements(i).N2.y) * Sclp
                Pt(2).X = ww / 2 + (helixElements(i).N3.x - xc) * Sclp
                Pt(2).Y = hh / 2 + (yc - helixElements(i).N3.y) * Sclp
                Dim myPath As New Drawing2D.GraphicsPath
                myPath.AddLines(Pt)
                myPath.CloseFigure()

                ' Any exception for a triangle, for example a result index beyond the lists before
                ' results are imported, skips that triangle's fill and outline.
                Try
                    Dim myGradientBrush As New Drawing2D.PathGradientBrush(myPath)
                    Dim dI As Double
                    Dim dJ As Double
                    Dim dK As Double
                    If slabfemresults = 1 Then
                        Mymin = helixplateResults.Dxmin
                        Mymax = helixplateResults.Dxmax
                        ' The nodal result position is id - helixnodes(0).id, which is valid
                        ' because plate node ids are consecutive in list order.
                        dI = helixplateResults.Dx(helixElements(i).N1.id - helixnodes(0).id)
                        dJ = helixplateResults.Dx(helixElements(i).N2.id - helixnodes(0).id)
                        dK = helixplateResults.Dx(helixElements(i).N3.id - helixnodes(0).id)

                        Dim surr() As Color = {Coloring.getColor(dI, Mymin, Mymax, False), Coloring.getColor(dJ, Mymin, Mymax, False), Coloring.getColor(dK, Mymin, Mymax, False)}
                        ' The centre colour uses the mean of the three nodal values, and the
                        ' corners use the nodal colours.
                        myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, Mymin, Mymax, False)
                        myGradientBrush.SurroundColors = surr

                    ElseIf slabfemresults = 2 Then
                        Mymin = helixplateResults.Dymin
                        Mymax = helixplateResults.Dymax
                        dI = helixplateResults.Dy(helixElements(i).N1.id - helixnodes(0).id)
                        dJ = helixplateResults.Dy(helixElements(i).N2.id - helixnodes(0).id)
                        dK = helixplateResults.Dy(helixElements(i).N3.id - helixnodes(0).id)

                        Dim surr() As Color = {Coloring.getColor(dI, Mymin, Mymax, False), Coloring.getColor(dJ, Mymin, Mymax, False), Coloring.getColor(dK, Mymin, Mymax, False)}
                        myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, Mymin, Mymax, False)
                        myGradientBrush.SurroundColors = surr

                    ElseIf slabfemresults = 3 Then
                        Mymin = helixplateResults.Dzmin
                        Mymax = helixplateResults.Dzmax
                        dI = helixplateResults.Dz(helixElements(i).N1.id - helixnodes(0).id)
                        dJ = helixplateResults.Dz(helixElements(i).N2.id - helixnodes(0).id)
                        dK = helixplateResults.Dz(helixElements(i).N3.id - helixnodes(0).id)

                        Dim surr() As Color = {Coloring.getColor(dI, Mymin, Mymax, False), Coloring.getColor(dJ, Mymin, Mymax, False), Coloring.getColor(dK, Mymin, Mymax, False)}
                        myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, Mymin, Mymax, False)
                        myGradientBrush.SurroundColors = surr

                    ElseIf slabfemresults = 4 Then
                        Mymin = helixplateResults.q1min
                        Mymax = helixplateResults.q1max
                        dI = helixplateResults.q1(helixElements(i).N1.id - helixnodes(0).id)
                        dJ = helixplateResults.q1(helixElements(i).N2.id - helixnodes(0).id)
                        dK = helixplateResults.q1(helixElements(i).N3.id - helixnodes(0).id)

                        Dim surr() As Color = {Coloring.getColor(dI, Mymin, Mymax, False), Coloring.getColor(dJ, Mymin, Mymax, False), Coloring.getColor(dK, Mymin, Mymax, False)}
                        myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, Mymin, Mymax, False)
                        myGradientBrush.SurroundColors = surr

                    ElseIf slabfemresults = 5 Then
                        Mymin = helixplateResults.q2min
                        Mymax = helixplateResults.q2max
                        dI = helixplateResults.q2(helixElements(i).N1.id - helixnodes(0).id)
                        dJ = helixplateResults.q2(helixElements(i).N2.id - helixnodes(0).id)
                        dK = helixplateResults.q2(helixElements(i).N3.id - helixnodes(0).id)

                        Dim surr() As Color = {Coloring.getColor(dI, Mymin, Mymax, False), Coloring.getColor(dJ, Mymin, Mymax, False), Coloring.getColor(dK, Mymin, Mymax, False)}
                        myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, Mymin, Mymax, False)
                        myGradientBrush.SurroundColors = surr

                    ElseIf slabfemresults = 6 Then
                        Mymin = helixplateResults.m11min
                        Mymax = helixplateResults.m11max
                        dI = helixplateResults.m11(helixElements(i).N1.id - helixnodes(0).id)
                        dJ = helixplateResults.m11(helixElements(i).N2.id - helixnodes(0).id)
                        dK = helixplateResults.m11(helixElements(i).N3.id - helixnodes(0).id)

                        Dim surr() As Color = {Coloring.getColor(dI, Mymin, Mymax, False), Coloring.getColor(dJ, Mymin, Mymax, False), Coloring.getColor(dK, Mymin, Mymax, False)}
                        myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, Mymin, Mymax, False)
                        myGradientBrush.SurroundColors = surr

                    ElseIf slabfemresults = 7 Then
                        Mymin = helixplateResults.m22min
                        Mymax = helixplateResults.m22max
                        dI = helixplateResults.m22(helixElements(i).N1.id - helixnodes(0).id)
                        dJ = helixplateResults.m22(helixElements(i).N2.id - helixnodes(0).id)
                        dK = helixplateResults.m22(helixElements(i).N3.id - helixnodes(0).id)

                        Dim surr() As Color = {Coloring.getColor(dI, Mymin, Mymax, False), Coloring.getColor(dJ, Mymin, Mymax, False), Coloring.getColor(dK, Mymin, Mymax, False)}
                        myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, Mymin, Mymax, False)
                        myGradientBrush.SurroundColors = surr

                    ElseIf slabfemresults = 8 Then

                        Mymin = helixplateResults.mtotmin
                        Mymax = helixplateResults.mtotmax
                        ' Result 8 here is the moment magnitude sqrt(m11² + m22²), e.g. m11 = 3
                        ' and m22 = 4 give 5, scaled by mtotmin and mtotmax. Plot and the 3D views
                        ' use Reaction for 8.
                        dI = Math.Sqrt((helixplateResults.m22(helixElements(i).N1.id - helixnodes(0).id)) ^ 2 + (helixplateResults.m11(helixElements(i).N1.id - helixnodes(0).id)) ^ 2)
                        dJ = Math.Sqrt((helixplateResults.m22(helixElements(i).N2.id - helixnodes(0).id)) ^ 2 + (helixplateResults.m11(helixElements(i).N2.id - helixnodes(0).id)) ^ 2)
                        dK = Math.Sqrt((helixplateResults.m22(helixElements(i).N3.id - helixnodes(0).id)) ^ 2 + (helixplateResults.m11(helixElements(i).N3.id - helixnodes(0).id)) ^ 2)

                        Dim surr() As Color = {Coloring.getColor(dI, Mymin, Mymax, False), Coloring.getColor(dJ, Mymin, Mymax, False), Coloring.getColor(dK, Mymin, Mymax, False)}
                        myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, Mymin, Mymax, False)
                        myGradientBrush.SurroundColors = surr

                    End If
                    bfSec.Graphics.FillPath(myGradientBrush, myPath)
                    bfSec.Graphics.DrawPath(Pens.Black, myPath)
                Catch ex As Exception
                End Try
            End If
        Next


        If slabfemresults > 0 Then
            If slabfemresults = 1 Then
                Mymax = helixplateResults.Dxmax
                Mymin = helixplateResults.Dxmin
                mytit = "Dx" & " (" & GeneralInfo.UnitD & ")"
            ElseIf slabfemresults = 2 Then
                Mymax = helixplateResults.Dymax
                Mymin = helixplateResults.Dymin
                mytit = "Dy" & " (" & GeneralInfo.UnitD & ")"
            ElseIf slabfemresults = 3 Then
                Mymax = helixplateResults.Dzmax
                Mymin = helixplateResults.Dzmin
                mytit = "Dz" & " (" & GeneralInfo.UnitD & ")"
            ElseIf slabfemresults = 4 Then 'qx
                Mymax = helixplateResults.q1max
                Mymin = helixplateResults.q1min
                mytit = "qx" & " (" & GeneralInfo.UnitF & " / " & GeneralInfo.UnitL & ")"
            ElseIf slabfemresults = 5 Then 'qy
                Mymax = helixplateResults.q2max
                Mymin = helixplateResults.q2min
                mytit = "qy" & " (" & GeneralInfo.UnitF & " / " & GeneralInfo.UnitL & ")"
            ElseIf slabfemresults = 6 Then 'mxx
                Mymax = helixplateResults.m11max
                Mymin = helixplateResults.m11min
                mytit = "mxx" & " (" & GeneralInfo.UnitM & " / " & GeneralInfo.UnitL & ")"
            ElseIf slabfemresults = 7 Then 'myy
                Mymax = helixplateResults.m22max
                Mymin = helixplateResults.m22min
                mytit = "myy" & " (" & GeneralInfo.UnitM & " / " & GeneralInfo.UnitL & ")"
            ElseIf slabfemresults = 8 Then 'mtot
                Mymax = helixplateResults.mtotmax
                Mymin = helixplateResults.mtotmin
                mytit = "mtot" & " (" & GeneralInfo.UnitM & " / " & GeneralInfo.UnitL & ")"
            End If


            ' Legend bar at (20, 20), 15 by 130 pixels, with 10 intervals and labels rounded to 3
            ' decimals.
            DrawShadeMeasur(bfSec.Graphics, 20, 20, 15, 130, Mymin, Mymax, 10, mytit, 8, 255, 0, 0, 0, 0, 255, 3)
        End If


        ' Render copies the buffer to the target; the buffer and the control graphics are disposed
        ' afterwards.
        bfSec.Render(graphics)
        bfSec.Dispose()
        ctlGr.Dispose()

    End Sub

    ''' <summary>
    ''' Draws a vertical colour bar of nINT rows, with labels from VAL1 at the top to VAL2 at the
    ''' bottom and the title above. Row colours come from Coloring.getColor on a ramp from 1 to 0.
    ''' Drawing exceptions are swallowed, and the pen, brushes and font are disposed afterwards.
    ''' </summary>
    Sub DrawShadeMeasur(ByRef g As Graphics, ByRef MyX As Integer, ByRef MyY As Integer, ByRef MyW As Integer, ByRef MyH As Integer, ByRef VAL1 As Double, ByRef VAL2 As Double, ByRef nINT As Integer, ByRef myTitle As String, ByRef Fsize As Single, ByRef R1 As Integer, ByRef R2 As Integer, ByRef G1 As Integer, ByRef G2 As Integer, ByRef B1 As Integer, ByRef B2 As Integer, ByVal rounding As Integer)

        Dim PenBl As Pen = New Pen(Color.Black)
        Dim BrushR As SolidBrush = New SolidBrush(Color.Red)
        Dim FontGrp As Font = New Font("Arial", Fsize)
        Dim RrushGrph As SolidBrush = New SolidBrush(Color.Black)

        BrushR.Color = Color.FromArgb(R1, G1, B1)

        Dim myText As String
        Dim myX1 As Integer
        Dim rowY As Integer
        Dim rowH As Integer
        Dim myW1 As Integer
        Dim myX2 As Integer    'text position
        Dim gI As Integer   ' col counter
        Dim I As Integer   ' row counter
        Dim myDelta As Double
        Dim incr As Integer
        Dim doText As Integer

        ' Label step: e.g. VAL1 = -2, VAL2 = 3 and nINT = 10 give 0.5, so the rows read -2, -1.5,
        ' up to 2.5, and 3 is written at the bottom.
        myDelta = (VAL2 - VAL1) / nINT
        Try

            I = nINT
            myX1 = MyX
            myW1 = MyW
            myX2 = myX1 + MyW + 5
            Dim dr As Double = CDbl(R2 - R1) / CDbl(I)
            Dim dg As Double = CDbl(G2 - G1) / CDbl(I)
            Dim db As Double = CDbl(B2 - B1) / CDbl(I)
            ' Row height in whole pixels, e.g. 130 / 10 = 13.
            rowH = CInt(MyH / I)
            incr = 1
            ' For rows below 15 pixels, incr is min(2, 15 / rowH) stored as an Integer. A height
            ' of 13 gives 1.15, i.e. 1, which labels every row; a height of 7 gives 2, which
            ' labels every second row.
            If rowH < 15 Then incr = Math.Min(2.0, 15.0 / rowH)
            ' Starting one below incr makes sure the first row gets a label.
            doText = incr - 1
            For gI = 0 To I - 1

                Dim rI As Integer = R1 + dr * gI
                Dim bI As Integer = G1 + dg * gI
                Dim gi1 As Integer = B1 + db * gI

                ' The ramp value 1 - gI / (I - 1) runs from 1 on the top row to 0 on the last.
                BrushR.Color = Coloring.getColor(1.0 - gI / CDbl(I - 1), 0, 1, True)
                rowY = MyY + rowH * gI
                g.FillRectangle(BrushR, myX1, rowY, myW1, rowH)
                g.DrawRectangle(PenBl, myX1, rowY, myW1, rowH)
                ' Label for the top edge of row gI.
                myText = CStr(Math.Round(VAL1 + gI * myDelta, rounding))

                doText = doText + 1
                If doText = incr Then
                    g.DrawString(myText, FontGrp, RrushGrph, myX2, rowY - 5)
                    g.DrawLine(PenBl, myX1 + MyW, rowY, myX1 + MyW + 5, rowY)
                    doText = 0
                End If

            Next gI
            ' Final label at the bottom edge of the bar.
            myText = CStr(Math.Round(VAL2, rounding))
            g.DrawString(myText, FontGrp, RrushGrph, myX2, MyY + MyH - 5)
            ' main text
            g.DrawString(myTitle, FontGrp, RrushGrph, MyX - 5, MyY - 20)

        Catch ex As Exception

        End Try
        ' These are disposed after the Try, so they are released even when drawing throws.
        PenBl.Dispose()
        BrushR.Dispose()
        FontGrp.Dispose()
        RrushGrph.Dispose()

    End Sub
    ''' <summary>
    ''' Fills every triangle, rigid ones included, in a plan view mapped by MyG: x from Xmin and y
    ''' downward from Ymax at Sclp pixels per unit, offset by (Myxo, Myyo). Colouring follows
    ''' drawSectionPlot except for result 8, and no outlines are drawn here.
    ''' </summary>
    Friend Sub Plot(ByRef Myxo As Double, ByRef Myyo As Double, ByRef MyG As GraphSetting, ByRef Sclp As Double, ByRef g As Graphics, ByRef slabfemresults As Integer)
        Dim myMax As Double
        Dim myMin As Double

        Dim iii As Integer

        'draw mesh of slab in scr
        For iii = 0 To Me.helixElements.Count - 1
            'draw mesh
            Dim Pt(2) As Point
            ' E.g. N1.x = 2, Xmin = 1, Sclp = 50 and Myxo = 10 give pixel x = 60.
            Pt(0).X = Myxo + (helixElements(iii).N1.x - MyG.Xmin) * Sclp
            Pt(0).Y = Myyo + (MyG.Ymax - helixElements(iii).N1.y) * Sclp
            Pt(1).X = Myxo + (helixElements(iii).N2.x - MyG.Xmin) * Sclp
            Pt(1).Y = Myyo + (MyG.Ymax - helixElements(iii).N2.y) * Sclp
            Pt(2).X = Myxo + (helixElements(iii).N3.x - MyG.Xmin) * Sclp
            Pt(2).Y = Myyo + (MyG.Ymax - helixElements(iii).N3.y) * Sclp
            Dim myPath As New Drawing2D.GraphicsPath
            myPath.AddLines(Pt)
            myPath.CloseFigure()

            Try
                Dim myGradientBrush As New Drawing2D.PathGradientBrush(myPath)
                Dim dI As Double
                Dim dJ As Double
                Dim dK As Double
                If slabfemresults = 1 Then
                    myMin = helixplateResults.Dxmin
                    myMax = helixplateResults.Dxmax
                    dI = helixplateResults.Dx(helixElements(iii).N1.id - helixnodes(0).id)
                    dJ = helixplateResults.Dx(helixElements(iii).N2.id - helixnodes(0).id)
                    dK = helixplateResults.Dx(helixElements(iii).N3.id - helixnodes(0).id)

                    Dim surr() As Color = {Coloring.getColor(dI, myMin, myMax, False), Coloring.getColor(dJ, myMin, myMax, False), Coloring.getColor(dK, myMin, myMax, False)}
                    myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, myMin, myMax, False)
                    myGradientBrush.SurroundColors = surr

                ElseIf slabfemresults = 2 Then
                    myMin = helixplateResults.Dymin
                    myMax = helixplateResults.Dymax
                    dI = helixplateResults.Dy(helixElements(iii).N1.id - helixnodes(0).id)
                    dJ = helixplateResults.Dy(helixElements(iii).N2.id - helixnodes(0).id)
                    dK = helixplateResults.Dy(helixElements(iii).N3.id - helixnodes(0).id)

                    Dim surr() As Color = {Coloring.getColor(dI, myMin, myMax, False), Coloring.getColor(dJ, myMin, myMax, False), Coloring.getColor(dK, myMin, myMax, False)}
                    myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, myMin, myMax, False)
                    myGradientBrush.SurroundColors = surr

                ElseIf slabfemresults = 3 Then
                    myMin = helixplateResults.Dzmin
                    myMax = helixplateResults.Dzmax
                    dI = helixplateResults.Dz(helixElements(iii).N1.id - helixnodes(0).id)
                    dJ = helixplateResults.Dz(helixElements(iii).N2.id - helixnodes(0).id)
                    dK = helixplateResults.Dz(helixElements(iii).N3.id - helixnodes(0).id)

                    Dim surr() As Color = {Coloring.getColor(dI, myMin, myMax, False), Coloring.getColor(dJ, myMin, myMax, False), Coloring.getColor(dK, myMin, myMax, False)}
                    myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, myMin, myMax, False)
                    myGradientBrush.SurroundColors = surr

                    ' Shear force
                ElseIf slabfemresults = 4 Then
                    myMin = helixplateResults.q1min
                    myMax = helixplateResults.q1max
                    dI = helixplateResults.q1(helixElements(iii).N1.id - helixnodes(0).id)
                    dJ = helixplateResults.q1(helixElements(iii).N2.id - helixnodes(0).id)
                    dK = helixplateResults.q1(helixElements(iii).N3.id - helixnodes(0).id)

                    Dim surr() As Color = {Coloring.getColor(dI, myMin, myMax, False), Coloring.getColor(dJ, myMin, myMax, False), Coloring.getColor(dK, myMin, myMax, False)}
                    myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, myMin, myMax, False)
                    myGradientBrush.SurroundColors = surr

                ElseIf slabfemresults = 5 Then
                    myMin = helixplateResults.q2min
                    myMax = helixplateResults.q2max
                    dI = helixplateResults.q2(helixElements(iii).N1.id - helixnodes(0).id)
                    dJ = helixplateResults.q2(helixElements(iii).N2.id - helixnodes(0).id)
                    dK = helixplateResults.q2(helixElements(iii).N3.id - helixnodes(0).id)

                    Dim surr() As Color = {Coloring.getColor(dI, myMin, myMax, False), Coloring.getColor(dJ, myMin, myMax, False), Coloring.getColor(dK, myMin, myMax, False)}
                    myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, myMin, myMax, False)
                    myGradientBrush.SurroundColors = surr

                    ' Bending moment
                ElseIf slabfemresults = 6 Then
                    myMin = helixplateResults.m11min
                    myMax = helixplateResults.m11max
                    dI = helixplateResults.m11(helixElements(iii).N1.id - helixnodes(0).id)
                    dJ = helixplateResults.m11(helixElements(iii).N2.id - helixnodes(0).id)
                    dK = helixplateResults.m11(helixElements(iii).N3.id - helixnodes(0).id)

                    Dim surr() As Color = {Coloring.getColor(dI, myMin, myMax, False), Coloring.getColor(dJ, myMin, myMax, False), Coloring.getColor(dK, myMin, myMax, False)}
                    myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, myMin, myMax, False)
                    myGradientBrush.SurroundColors = surr

                ElseIf slabfemresults = 7 Then
                    myMin = helixplateResults.m22min
                    myMax = helixplateResults.m22max
                    dI = helixplateResults.m22(helixElements(iii).N1.id - helixnodes(0).id)
                    dJ = helixplateResults.m22(helixElements(iii).N2.id - helixnodes(0).id)
                    dK = helixplateResults.m22(helixElements(iii).N3.id - helixnodes(0).id)

                    Dim surr() As Color = {Coloring.getColor(dI, myMin, myMax, False), Coloring.getColor(dJ, myMin, myMax, False), Coloring.getColor(dK, myMin, myMax, False)}
                    myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, myMin, myMax, False)
                    myGradientBrush.SurroundColors = surr

                ElseIf slabfemresults = 8 Then
                    myMax = helixplateResults.Recmax
                    myMin = helixplateResults.Recmin
                    dI = helixplateResults.Reaction(helixElements(iii).N1.id - helixnodes(0).id)
                    dJ = helixplateResults.Reaction(helixElements(iii).N2.id - helixnodes(0).id)
                    dK = helixplateResults.Reaction(helixElements(iii).N3.id - helixnodes(0).id)

                    ' For Reaction the bounds are passed to getColor as (max, min) rather than
                    ' (min, max), so this scale runs the other way from the other results.
                    Dim surr() As Color = {Coloring.getColor(dI, myMax, myMin, False), Coloring.getColor(dJ, myMax, myMin, False), Coloring.getColor(dK, myMax, myMin, False)}
                    myGradientBrush.CenterColor = Coloring.getColor((dI + dJ + dK) / 3, myMax, myMin, False)
                    myGradientBrush.SurroundColors = surr

                End If
                ' An exception for a triangle skips only its fill.
                g.FillPath(myGradientBrush, myPath)
            Catch ex As Exception

            End Try
        Next

    End Sub

    ''' <summary>
    ''' Outlines each triangle in black at its undeformed plan position, using the same mapping as
    ''' Plot.
    ''' </summary>
    Friend Sub PlotOriginal(ByRef Myxo As Double, ByRef Myyo As Double, ByRef MyG As GraphSetting, ByRef Sclp As Double, ByRef g As Graphics)

        For iii = 0 To Me.helixElements.Count - 1

            Dim Pt(2) As Point
            Pt(0).X = Myxo + (helixElements(iii).N1.x - MyG.Xmin) * Sclp
            Pt(0).Y = Myyo + (MyG.Ymax - helixElements(iii).N1.y) * Sclp
            Pt(1).X = Myxo + (helixElements(iii).N2.x - MyG.Xmin) * Sclp
            Pt(1).Y = Myyo + (MyG.Ymax - helixElements(iii).N2.y) * Sclp
            Pt(2).X = Myxo + (helixElements(iii).N3.x - MyG.Xmin) * Sclp
            Pt(2).Y = Myyo + (MyG.Ymax - helixElements(iii).N3.y) * Sclp
            Dim myPath As New Drawing2D.GraphicsPath
            myPath.AddLines(Pt)
            myPath.CloseFigure()


            g.DrawPath(Pens.Black, myPath)

        Next

    End Sub
    ''' <summary>
    ''' Outlines each triangle in slate grey at its plan position moved by scale times Dx and Dy. Dy
    ''' is subtracted because screen y grows downward, and imported displacements are required.
    ''' </summary>
    Friend Sub PlotDeformedMesh(ByRef Myxo As Double, ByRef Myyo As Double, ByRef MyG As GraphSetting, ByRef Sclp As Double, ByRef g As Graphics, ByRef scale As Double)

        For iii = 0 To Me.helixElements.Count - 1
            Dim Pt(2) As Point
            ' E.g. N1.x = 2, Dx = 0.001, scale 500, Xmin = 1, Sclp = 50 and Myxo = 0 give (2 + 0.5
            ' - 1) * 50 = 75.
            Pt(0).X = Myxo + (helixElements(iii).N1.x + scale * helixplateResults.Dx(helixElements(iii).N1.id - helixnodes(0).id) - MyG.Xmin) * Sclp
            Pt(0).Y = Myyo + (MyG.Ymax - helixElements(iii).N1.y - scale * helixplateResults.Dy(helixElements(iii).N1.id - helixnodes(0).id)) * Sclp
            Pt(1).X = Myxo + (helixElements(iii).N2.x + scale * helixplateResults.Dx(helixElements(iii).N2.id - helixnodes(0).id) - MyG.Xmin) * Sclp
            Pt(1).Y = Myyo + (MyG.Ymax - helixElements(iii).N2.y - scale * helixplateResults.Dy(helixElements(iii).N2.id - helixnodes(0).id)) * Sclp
            Pt(2).X = Myxo + (helixElements(iii).N3.x + scale * helixplateResults.Dx(helixElements(iii).N3.id - helixnodes(0).id) - MyG.Xmin) * Sclp
            Pt(2).Y = Myyo + (MyG.Ymax - helixElements(iii).N3.y - scale * helixplateResults.Dy(helixElements(iii).N3.id - helixnodes(0).id)) * Sclp

            Dim myPath As New Drawing2D.GraphicsPath
            myPath.AddLines(Pt)
            myPath.CloseFigure()


            g.DrawPath(Pens.SlateGray, myPath)

        Next

    End Sub
    ''' <summary>
    ''' Interpolated Dz at the plan point (xc, yc); these are parameters here and shadow the centre
    ''' fields. The first triangle for which PointInTriangle is True supplies the weights N1, N2, N3
    ''' for its three nodal values, e.g. 0.2, 0.3 and 0.5 on Dz of -1, -2 and -3 give -2.3. The
    ''' return type is Object.
    ''' </summary>
    Function getDZslabValue(ByRef MyN As Integer, ByRef xc As Double, ByRef yc As Double)
        Dim N1, N2, N3 As Double
        For i = 0 To Me.helixElements.Count - 1
            If helixElements(i).PointInTriangle(xc, yc, N1, N2, N3) Then
                Return N1 * helixplateResults.Dz(helixElements(i).N1.id - helixnodes(0).id) + N2 * helixplateResults.Dz(helixElements(i).N2.id - helixnodes(0).id) + N3 * helixplateResults.Dz(helixElements(i).N3.id - helixnodes(0).id)
            End If
        Next i
        ' A point outside every triangle gives 0, the same as a true zero value.
        Return 0
    End Function
    ''' <summary>
    ''' Same lookup as getDZslabValue, applied to m11.
    ''' </summary>
    Function getMxslabValue(ByRef MyN As Integer, ByRef xc As Double, ByRef yc As Double)
        Dim N1, N2, N3 As Double
        For i = 0 To Me.helixElements.Count - 1
            If helixElements(i).PointInTriangle(xc, yc, N1, N2, N3) Then
                Return N1 * helixplateResults.m11(helixElements(i).N1.id - helixnodes(0).id) + N2 * helixplateResults.m11(helixElements(i).N2.id - helixnodes(0).id) + N3 * helixplateResults.m11(helixElements(i).N3.id - helixnodes(0).id)
            End If
        Next i
        Return 0
    End Function
    ''' <summary>
    ''' Same lookup as getDZslabValue, applied to m22.
    ''' </summary>
    Function getMyslabValue(ByRef MyN As Integer, ByRef xc As Double, ByRef yc As Double)
        Dim N1, N2, N3 As Double
        For i = 0 To Me.helixElements.Count - 1
            If helixElements(i).PointInTriangle(xc, yc, N1, N2, N3) Then
                Return N1 * helixplateResults.m22(helixElements(i).N1.id - helixnodes(0).id) + N2 * helixplateResults.m22(helixElements(i).N2.id - helixnodes(0).id) + N3 * helixplateResults.m22(helixElements(i).N3.id - helixnodes(0).id)
            End If
        Next i
        Return 0
    End Function
    ''' <summary>
    ''' Same lookup as getDZslabValue, applied to q1.
    ''' </summary>
    Function getQxslabValue(ByRef MyN As Integer, ByRef xc As Double, ByRef yc As Double)
        Dim N1, N2, N3 As Double
        For i = 0 To Me.helixElements.Count - 1
            If helixElements(i).PointInTriangle(xc, yc, N1, N2, N3) Then
                Return N1 * helixplateResults.q1(helixElements(i).N1.id - helixnodes(0).id) + N2 * helixplateResults.q1(helixElements(i).N2.id - helixnodes(0).id) + N3 * helixplateResults.q1(helixElements(i).N3.id - helixnodes(0).id)
            End If
        Next i
        Return 0
    End Function
    ''' <summary>
    ''' Same lookup as getDZslabValue, applied to q2.
    ''' </summary>
    Function getQyslabValue(ByRef MyN As Integer, ByRef xc As Double, ByRef yc As Double)
        Dim N1, N2, N3 As Double
        For i = 0 To Me.helixElements.Count - 1
            If helixElements(i).PointInTriangle(xc, yc, N1, N2, N3) Then
                Return N1 * helixplateResults.q2(helixElements(i).N1.id - helixnodes(0).id) + N2 * helixplateResults.q2(helixElements(i).N2.id - helixnodes(0).id) + N3 * helixplateResults.q2(helixElements(i).N3.id - helixnodes(0).id)
            End If
        Next i
        Return 0
    End Function

End Class
