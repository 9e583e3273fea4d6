' Turns one straight 3D member between a start point and an end point into finite-element nodes
' and elements, writes them out stage by stage, reads solved results back and draws them. The
' constructor and ModifyProperties set the geometry, the section data and the local axes n1, n2
' and n3. Connections, loads and refinement are registered next, and addMesh passes the geometry
' to the mesher. For edge-point members, contructnodes_Edgepoints_additionalConnectionPoints
' collects inner node positions that ConstructModel then reads. ConstructModel builds nodes sorted
' from the start point and numbers elements through the shared NodeId and EleId counters, and
' ConstructInterfaces, record, recordInterfaces and recordStage write the model. Import and
' ImportStress refill element end values in element-id order, and the Get functions, adjustMinMax
' and the graphics routines read those values by distance from the start point.
Imports MOD_3D_Project.Project3D

''' <summary>
''' beamNodes, beamElements and axialElements are filled only by ConstructModel and its helpers.
''' Most later methods (record, import, queries, graphics) loop over those lists, so calling them
''' earlier finds empty lists and either writes nothing or returns 0.
''' </summary>
Public Class FEgenericBeam3D

    '0 element global coordinates and local coordinates
    '--------------------------------------------------

    Public tag As String
    ''' <summary>
    ''' The start point (xs, ys, zs) and end point (xf, yf, zf) define the member. theta goes into
    ''' Math.Cos and Math.Sin in calcLocalCoordinates, so it is in radians. L is the start-to-end
    ''' distance, set once in the constructor and used to scale graphics offsets.
    ''' </summary>
    Public xs, ys, zs, xf, yf, zf, theta, L As Double
    ''' <summary>
    ''' Offsets are applied only to drawn geometry in this class; nodes, elements and written output
    ''' use the unshifted points. Between the ends, the offset is interpolated by distance from the
    ''' start point.
    ''' </summary>
    Public offsetXs, offsetYs, offsetZs As Double
    Public offsetXf, offsetYf, offsetZf As Double
    ''' <summary>
    ''' Holds one flag per construction stage, indexed by the stage number that recordStage
    ''' receives. Its upper bound also sizes IsPrestressed.
    ''' </summary>
    Public isActive() As Boolean
    'elasticity properties
    Public E, G As Double
    'cross section properties
    Public A, Iy, Iz, J, gw As Double
    ''' <summary>
    ''' Chooses which FEbeamEuler3D constructor ConstructModel calls: True passes FiberSectionId,
    ''' False passes E, G, A, Iy, Iz and J. Each ModifyProperties overload sets it.
    ''' </summary>
    Public IsInelastic As Boolean
    Public FiberSectionId As Integer

    'loads
    Public Pointloads As New List(Of FEpointload3D)
    ''' <summary>
    ''' Loads and imposed displacements are linked to beam nodes by FindNode in ConstructModel, once
    ''' nodes exist. For edge-point meshing, their positions also become extra nodes.
    ''' </summary>
    Public PointImposedDisps As New List(Of FEpointImposedDisp3D)
    'prestressing
    Public IgnorePrestress As Boolean = True
    ''' <summary>
    ''' Runs parallel to isActive. AddPrestressAtInstallation sets at most one entry, and
    ''' recordStage writes the prestress only in a stage whose entry is True.
    ''' </summary>
    Public IsPrestressed() As Boolean
    ''' <summary>
    ''' This value follows the element id on each DefinePrestress line, and it is used only when
    ''' IgnorePrestress is False.
    ''' </summary>
    Public PrestressFoce As Double

    'element with 1 node or edge
    Public MeshType As Integer
    ''' <summary>
    ''' Edge-point meshing makes nodes only at the two ends plus any collected connection points.
    ''' Line-segment meshing takes every mesher node that lies on the segment.
    ''' </summary>
    Public Const MeshType_EdgePoints As Integer = 0
    Public Const MeshType_lineSeg As Integer = 1
    'linesegment
    Public Line As FEline3D
    ''' <summary>
    ''' Only addMeshRefinement sets these. addMesh then adds a refinement field when meshrefinement
    ''' is smaller than the mesher's lsoil.
    ''' </summary>
    Dim useMeshRefinement As Boolean = False
    Dim meshrefinement As Double

    'interface
    'wall to any other elements
    Public beamToBeamConnections As New List(Of ConnectionBeamToBeam)
    'wall to shell
    Public beamToShellConnections As New List(Of ConnectionBeamToShell)
    'wall to soil
    Public EmbbededinSoil As Boolean = False
    ''' <summary>
    ''' Created only when the member is embedded; every use in this class first checks
    ''' EmbbededinSoil.
    ''' </summary>
    Public ConnectionSoil As connectionBeamToSoil
    'wall to fixed springs
    Public beamToSpringConnections As New List(Of ConnectionBeamToFixedSpring)

    '3 element nodes/elements
    Public beamNodes As New List(Of FEnode3D)
    ''' <summary>
    ''' Inner positions for edge-point meshing, added through AddAdditionalConnectionNode. Only
    ''' their coordinates are copied into beamNodes, with fresh ids.
    ''' </summary>
    Public AdditionalConnectionNodes As New List(Of FEnode3D)
    ''' <summary>
    ''' With prestress, beamElements and axialElements get one entry per node pair in the same
    ''' order, so index t in one list matches index t in the other.
    ''' </summary>
    Public beamElements As New List(Of FEbeamEuler3D)
    Public axialElements As New List(Of FEtruss3D)

    'link to hammer segment, to follow its guide (if needed)
    Public WallSegmentTag As String = ""

    '12 graphics
    '-----------

    Public GraphicsSection As Graphics3DbeamSection
    'pre
    Private graphicObjects3D_pre As GraphicsObjectInt
    'post
    Private graphicObjects3D_post As New List(Of GraphicsObjectInt)
    ''' <summary>
    ''' Cleared and rebuilt together by updateGraphics_PostMNQ. The contour path clears them, so
    ''' renderGraphics_Post draws no leftover diagrams.
    ''' </summary>
    Private graphicObjects3D_postMNQ As New List(Of GraphicsObjectInt)
    Private MNQ_Text As New List(Of DigitalText)
    Private MNQ_TextA As New List(Of GenText3D)

    ''' <summary>
    ''' n1 is the unit member axis and n2 and n3 are the cross-section axes, all from
    ''' calcLocalCoordinates. They are passed to body loads, force queries and diagrams.
    ''' </summary>
    Private n1(2), n2(2), n3(2) As Double

    ''' <summary>
    ''' Stores the geometry, builds the segment used for on-line tests, computes L and sizes
    ''' IsPrestressed to the stage count. theta is still 0 here, so the axes computed at the end
    ''' stay unrotated until a ModifyProperties overload stores theta and recomputes them.
    ''' </summary>
    Public Sub New(ByRef tag As String, ByRef MeshType As Integer, ByRef xs As Double, ByRef ys As Double, ByRef zs As Double, ByRef xf As Double, ByRef yf As Double, ByRef zf As Double, ByRef isactive() As Boolean, ByRef GraphicsSection As Graphics3DbeamSection, ByRef EmbbededinSoil As Boolean)
        Me.tag = tag
        Me.xs = xs
        Me.ys = ys
        Me.zs = zs
        Me.xf = xf
        Me.yf = yf
        Me.zf = zf
        Me.MeshType = MeshType
        Me.EmbbededinSoil = EmbbededinSoil
        If EmbbededinSoil Then
            ConnectionSoil = New connectionBeamToSoil(Me.tag, 1)
        End If
        ' Line is built only here and is used by every isInLineSegment test in this class.
        ' Changing xs to zf later does not rebuild it.
        Me.Line = New FEline3D(xs, ys, zs, xf, yf, zf)
        Me.isActive = isactive
        Me.GraphicsSection = GraphicsSection
        '12 length calculation
        Me.L = Math.Sqrt((xf - xs) ^ 2 + (yf - ys) ^ 2 + (zf - zs) ^ 2)

        'prestress
        ReDim Me.IsPrestressed(isActive.GetUpperBound(0))

        'orientations
        calcLocalCoordinates()
    End Sub
    ''' <summary>
    ''' Switches soil embedding after construction. Passing False clears the flag but keeps any
    ''' existing ConnectionSoil, which every soil call then skips because it checks the flag first.
    ''' </summary>
    Public Sub ConnectionToSoil(ByRef EmbbededinSoil As Boolean)
        Me.EmbbededinSoil = EmbbededinSoil
        If EmbbededinSoil Then
            ConnectionSoil = New connectionBeamToSoil(tag, 1)
        End If
    End Sub


    ''' <summary>
    ''' Turns prestress on and flags only the first active stage. Example: isActive {False, False,
    ''' True, True} sets IsPrestressed(2) only, so the prestress is written in stage 2 and not in
    ''' stage 3. With no active stage, no entry is flagged, but ConstructModel still builds the
    ''' truss elements because IgnorePrestress is now False.
    ''' </summary>
    Public Sub AddPrestressAtInstallation(ByRef PrestressFoce As Double)
        Me.IgnorePrestress = False
        Me.PrestressFoce = PrestressFoce
        For t = 0 To isActive.GetUpperBound(0)
            If isActive(t) Then
                IsPrestressed(t) = True
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds the local axes. n1 is the unit vector from start to end, so the two points must
    ''' differ. n2 is a reference direction with its component along n1 removed, and n3 comes from
    ''' crossproduct3D of n2 and n1.
    ''' </summary>
    Public Sub calcLocalCoordinates()
        Dim length As Double = Math.Sqrt((xf - xs) ^ 2 + (yf - ys) ^ 2 + (zf - zs) ^ 2)
        n1(0) = (xf - xs) / length
        n1(1) = (yf - ys) / length
        n1(2) = (zf - zs) / length
        ' The reference direction starts as straight down, (0, 0, -1).
        Dim zp(2) As Double
        zp(0) = 0
        zp(1) = 0
        zp(2) = -1
        ' For an exactly vertical member the reference is parallel to n1, and removing that
        ' component would leave n2 at zero, so (-1, 0, 0) is used instead. The test is exact, so a
        ' member only slightly off vertical keeps (0, 0, -1).
        If n1(0) = 0 And n1(1) = 0 And (n1(2) = 1 Or n1(2) = -1) Then
            zp(0) = -1
            zp(1) = 0
            zp(2) = 0
        End If

        ' Example without roll: a member along (1, 0, 1) gives n1 = (0.707, 0, 0.707) and zp·n1 =
        ' -0.707. So n2 = (0, 0, -1) + 0.707·n1 = (0.5, 0, -0.5), whose length in this case is
        ' 0.707.
        If theta = 0 Then
            n2(0) = zp(0) - n1(0) * dotproduct3D(zp, n1)
            n2(1) = zp(1) - n1(1) * dotproduct3D(zp, n1)
            n2(2) = zp(2) - n1(2) * dotproduct3D(zp, n1)
            n3 = crossproduct3D(n2, n1)
        Else
            ' With a roll angle, the same projected vector z0 is computed first and then turned
            ' about n1 by theta.
            Dim z0(2) As Double
            z0(0) = zp(0) - n1(0) * dotproduct3D(zp, n1)
            z0(1) = zp(1) - n1(1) * dotproduct3D(zp, n1)
            z0(2) = zp(2) - n1(2) * dotproduct3D(zp, n1)
            Dim ct As Double = Math.Cos(theta)
            Dim st As Double = Math.Sin(theta)
            Dim nx As Double = n1(0)
            Dim ny As Double = n1(1)
            Dim nz As Double = n1(2)

            ' Rotates z0 about the unit axis n1 by theta: z0·cos + (n1 × z0)·sin + n1(n1·z0)(1 −
            ' cos). Because z0 is already perpendicular to n1, the last term is zero up to
            ' rounding. Example: for a member along x with z0 = (0, 0, -1) and theta = π/2, n2 =
            ' (0, 1, 0).
            n2(0) = z0(0) * ct + (ny * z0(2) - nz * z0(1)) * st + nx * (nx * z0(0) + ny * z0(1) + nz * z0(2)) * (1 - ct)
            n2(1) = z0(1) * ct + (nz * z0(0) - nx * z0(2)) * st + ny * (nx * z0(0) + ny * z0(1) + nz * z0(2)) * (1 - ct)
            n2(2) = z0(2) * ct + (nx * z0(1) - ny * z0(0)) * st + nz * (nx * z0(0) + ny * z0(1) + nz * z0(2)) * (1 - ct)
            n3 = crossproduct3D(n2, n1)
        End If

    End Sub
    ''' <summary>
    ''' The elastic overload clears IsInelastic so ConstructModel uses these values, then stores
    ''' theta and recomputes the axes. theta takes effect only through one of the two overloads.
    ''' </summary>
    Public Sub ModifyProperties(ByRef E As Double, ByRef G As Double, ByRef A As Double, ByRef Iy As Double, ByRef Iz As Double, ByRef J As Double, ByRef theta As Double, ByRef gw As Double)
        IsInelastic = False
        Me.E = E
        Me.G = G
        Me.A = A
        Me.Iy = Iy
        Me.Iz = Iz
        Me.J = J
        Me.theta = theta
        Me.gw = gw
        'calculate L,n1,n2,n3
        calcLocalCoordinates()
    End Sub
    ''' <summary>
    ''' The fiber overload sets IsInelastic so ConstructModel passes FiberSectionId. E, G, A, Iy, Iz
    ''' and J keep whatever they held, and the prestress branch of ConstructModel still reads them.
    ''' </summary>
    Public Sub ModifyProperties(ByRef fibersectionid As Integer, ByRef theta As Double, ByRef gw As Double)
        IsInelastic = True
        Me.FiberSectionId = fibersectionid
        Me.theta = theta
        Me.gw = gw
        'calculate L,n1,n2,n3
        calcLocalCoordinates()
    End Sub
    ''' <summary>
    ''' Registers a spring at (x, y, z). For edge-point meshing this point becomes an extra node,
    ''' and the spring's element is built later in ConstructInterfaces.
    ''' </summary>
    Public Sub addBeamToFixedSpringConnection(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef isactive() As Boolean, ByRef uniaxialMats() As Integer)
        beamToSpringConnections.Add(New ConnectionBeamToFixedSpring(tag, x, y, z, isactive, uniaxialMats))
    End Sub
    ''' <summary>
    ''' Passes connection type 2 together with the six values. The overload below passes a
    ''' caller-chosen type without values.
    ''' </summary>
    Public Sub addBeamToBeamConnectionSprings(ByRef beamtag As String, ByRef kx As Double, ByRef ky As Double, ByRef kz As Double, ByRef krx As Double, ByRef kry As Double, ByRef krz As Double)
        beamToBeamConnections.Add(New ConnectionBeamToBeam(tag, beamtag, 2, kx, ky, kz, krx, kry, krz))
    End Sub
    Public Sub addBeamToBeamConnection(ByRef beamtag As String, ByRef connectionType As Integer)
        beamToBeamConnections.Add(New ConnectionBeamToBeam(tag, beamtag, connectionType))
    End Sub
    Public Sub addBeamToSlabConnection(ByRef shelltag As String, ByRef connectionType As Integer, ByRef kx As Double, ByRef ky As Double, ByRef kz As Double, ByRef krx As Double, ByRef kry As Double, ByRef krz As Double)
        beamToShellConnections.Add(New ConnectionBeamToShell(tag, shelltag, kx, ky, kz, krx, kry, krz))
    End Sub
    Public Sub addBeamToSlabConnection(ByRef shelltag As String, ByRef connectionType As Integer)
        beamToShellConnections.Add(New ConnectionBeamToShell(tag, shelltag, connectionType))
    End Sub
    Public Sub ModifyOffset(ByRef offsetXs As Double, ByRef offsetYs As Double, ByRef offsetZs As Double, ByRef offsetXf As Double, ByRef offsetYf As Double, ByRef offsetZf As Double)
        Me.offsetXs = offsetXs
        Me.offsetYs = offsetYs
        Me.offsetZs = offsetZs
        Me.offsetXf = offsetXf
        Me.offsetYf = offsetYf
        Me.offsetZf = offsetZf
    End Sub
    Public Sub addMeshRefinement(ByRef meshrefinement As Double)
        useMeshRefinement = True
        Me.meshrefinement = meshrefinement
    End Sub

    ''' <summary>
    ''' Compares coordinates exactly with no tolerance, so only a point equal to the start or the
    ''' end returns True.
    ''' </summary>
    Public Function PointOnEdges(ByRef xo As Double, ByRef yo As Double, ByRef zo As Double) As Boolean
        If xo = xs AndAlso yo = ys AndAlso zo = zs Then
            Return True
        ElseIf xo = xf AndAlso yo = yf AndAlso zo = zf Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub AddPointLoad(ByRef pointload As FEpointload3D)
        'add to list
        Pointloads.Add(pointload)

    End Sub
    Public Sub AddPointImposedDisp(ByRef pointImposedDIsp As FEpointImposedDisp3D)
        'add to list
        PointImposedDisps.Add(pointImposedDIsp)
    End Sub

    ''' <summary>
    ''' Feeds this member to the mesher before any nodes are built. Line-segment members add the
    ''' whole line plus their load and imposed-displacement points, so the mesher places nodes
    ''' there. Edge-point members add only their two ends; their inner points come from
    ''' contructnodes_Edgepoints_additionalConnectionPoints.
    ''' </summary>
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)
        'add a line
        If MeshType = MeshType_lineSeg Then
            mesh3d.addLineInVolume(xs, ys, zs, xf, yf, zf)
            '2 add any pointload to the mesh
            For t = 0 To Pointloads.Count - 1
                Pointloads(t).addMesh(mesh3d)
            Next
            '2 add any imposed discplacement to the mesh
            For t = 0 To PointImposedDisps.Count - 1
                PointImposedDisps(t).addMesh(mesh3d)
            Next
        ElseIf MeshType = MeshType_EdgePoints Then
            mesh3d.addgetPointInVolume(xs, ys, zs)
            mesh3d.addgetPointInVolume(xf, yf, zf)
        End If

        ' The field is added only when refinement was requested and its size is below the mesher's
        ' lsoil. It is numbered one past the current field count and spans the whole segment.
        If useMeshRefinement And mesh3d.lsoil > meshrefinement Then
            mesh3d.meshEdgeFields.Add(New MeshFieldedge3D(mesh3d.meshEdgeFields.Count + 1, xs, ys, zs, xf, yf, zf, meshrefinement, mesh3d.lsoil, meshrefinement * 1, 1 * mesh3d.lsoil))
        End If
    End Sub
    ''' <summary>
    ''' Hands the system's soil nodes to the soil connection. A member that is not embedded does
    ''' nothing here.
    ''' </summary>
    Friend Sub locateSoilInterface(ByRef system As systematicFEMmodel3D)
        If EmbbededinSoil Then
            ConnectionSoil.locateSoilInterface(Me, system.soilNodes)
        End If
    End Sub

    ''' <summary>
    ''' Builds nodes, then elements, then the soil interface, then links loads. NodeId and EleId are
    ''' shared counters passed by reference: each new node or element takes the next number, so
    ''' after the call they hold the last number used. Example: EleId 10 and four beam nodes give
    ''' elements 11, 12 and 13; with prestress, the trusses follow as 14, 15 and 16.
    ''' </summary>
    Public Sub ConstructModel(ByRef mesh3D As Gmsh3D, ByRef nodes As List(Of FEnode3D), ByRef NodeId As Integer, ByRef EleId As Integer, ByRef geotol As Double)
        'for line segment
        '12 construct nodes
        If MeshType = MeshType_lineSeg Then
            ConstructNodes_lineseg(mesh3D, nodes, NodeId, EleId, geotol)
        ElseIf MeshType = MeshType_EdgePoints Then
            'link to the nodes at start and end of the wall
            ConstructNodes_EdgePoints(mesh3D, nodes, NodeId, EleId, geotol)
        End If

        ' Without prestress, each consecutive node pair gets one beam element, built with either
        ' the fiber section or the elastic values.
        If IgnorePrestress Then
            For t = 0 To beamNodes.Count - 2
                If IsInelastic Then
                    beamElements.Add(New FEbeamEuler3D(EleId + 1, beamNodes(t), beamNodes(t + 1), FiberSectionId, theta, gw))
                Else
                    beamElements.Add(New FEbeamEuler3D(EleId + 1, beamNodes(t), beamNodes(t + 1), A, E, G, Iy, Iz, J, theta, gw))
                End If
                EleId += 1
            Next
        Else
            ' With prestress, each node pair gets two elements on the same nodes: a beam with a
            ' thousandth of A and a truss with the full A. All beam ids come first as one block
            ' and the truss ids follow as a second block, the order ImportStress reads them in.
            ' This branch uses the elastic values whatever IsInelastic holds.
            For t = 0 To beamNodes.Count - 2
                beamElements.Add(New FEbeamEuler3D(EleId + 1, beamNodes(t), beamNodes(t + 1), 0.001 * A, E, G, Iy, Iz, J, theta, gw))
                EleId += 1
            Next

            For t = 0 To beamNodes.Count - 2
                axialElements.Add(New FEtruss3D(EleId + 1, beamNodes(t), beamNodes(t + 1), A, E))
                EleId += 1
            Next
        End If
        '12 create interface elements
        If EmbbededinSoil Then
            ' Soil interface elements are numbered from the counter after all beam and truss
            ' elements.
            ConnectionSoil.CreateInterface(Me, EleId)
        End If

        '2 link to load to closest element node
        '--------------------------------------     
        For t = 0 To Pointloads.Count - 1
            ' Loads are linked only now because beamNodes is empty until the nodes above are
            ' built.
            Pointloads(t).FindNode(beamNodes)
        Next
        For t = 0 To PointImposedDisps.Count - 1
            PointImposedDisps(t).FindNode(beamNodes)
        Next

    End Sub
    ''' <summary>
    ''' Edge-point nodes are the start, each collected connection point, then the end, each with a
    ''' fresh id and 6 as Ndof. The sort afterwards moves coordinates while ids stay in slot order.
    ''' Example: start id 21, a point 8 from the start with id 22, a point 3 from the start with id
    ''' 23 and end id 24 end up as distances 0, 3, 8, L with ids 21, 22, 23, 24.
    ''' </summary>
    Public Sub ConstructNodes_EdgePoints(ByRef mesh3D As Gmsh3D, ByRef nodes As List(Of FEnode3D), ByRef NodeId As Integer, ByRef EleId As Integer, ByRef geotol As Double)
        'add the start node
        beamNodes.Add(New FEnode3D(NodeId + 1, xs, ys, zs, 6))
        NodeId = NodeId + 1
        'add any additional connection node
        For t = 0 To AdditionalConnectionNodes.Count - 1
            beamNodes.Add(New FEnode3D(NodeId + 1, AdditionalConnectionNodes(t).x, AdditionalConnectionNodes(t).y, AdditionalConnectionNodes(t).z, 6))
            NodeId = NodeId + 1
        Next
        'add the last node
        beamNodes.Add(New FEnode3D(NodeId + 1, xf, yf, zf, 6))
        NodeId = NodeId + 1

        'sort beamnodes
        NodeSortBydistance(xs, ys, zs, beamNodes, True)

        'add in model nodes
        For t = 0 To beamNodes.Count - 1
            nodes.Add(beamNodes(t))
        Next
    End Sub


    ''' <summary>
    ''' Adds a position unless it exactly repeats an already collected point or falls on the
    ''' member's start or end. The start is matched exactly; the end is matched within 0.0000001 in
    ''' each coordinate.
    ''' </summary>
    Public Sub AddAdditionalConnectionNode(ByRef node As FEnode3D)
        'check if any other node has already same coordinates 
        For t = 0 To AdditionalConnectionNodes.Count - 1
            If AdditionalConnectionNodes(t).x = node.x And AdditionalConnectionNodes(t).y = node.y And AdditionalConnectionNodes(t).z = node.z Then
                'node allready exists
                Exit Sub
            End If
        Next
        'check if node is start or end of line
        If node.x = xs And node.y = ys And node.z = zs Then
            Exit Sub
        ElseIf Math.Abs(node.x - xf) < 0.0000001 And Math.Abs(node.y - yf) < 0.0000001 And Math.Abs(node.z - zf) < 0.0000001 Then
            Exit Sub
        Else
            AdditionalConnectionNodes.Add(node)
        End If
    End Sub

    ''' <summary>
    ''' Acts only on edge-point members, and its results are read by ConstructNodes_EdgePoints
    ''' inside ConstructModel, so it has to run before that. It gathers every point between the ends
    ''' where something attaches.
    ''' </summary>
    Friend Sub contructnodes_Edgepoints_additionalConnectionPoints(ByRef system As systematicFEMmodel3D)
        If MeshType = MeshType_EdgePoints Then
            'for all connectioins check if any additional connection point is required
            '----------------------------------------------

            'with extra beam
            For t = 0 To beamToBeamConnections.Count - 1
                Dim otherBeam As FEgenericBeam3D = system.getComponent(beamToBeamConnections(t).Beam2Tag)
                ' Only pairs where the other member is also edge-point meshed are checked;
                ' line-segment members get their nodes from the mesher instead.
                If otherBeam.MeshType = MeshType_EdgePoints Then
                    'skip same start and end point
                    If (xs = otherBeam.xs And ys = otherBeam.ys And zs = otherBeam.zs) Or (xf = otherBeam.xs And yf = otherBeam.ys And zf = otherBeam.zs) Then
                        Continue For
                    End If
                    'skip if the 2 beams seem the same
                    If (xs = otherBeam.xf And ys = otherBeam.yf And zs = otherBeam.zf) Or (xf = otherBeam.xf And yf = otherBeam.yf And zf = otherBeam.zf) Then
                        Continue For
                    End If
                    ' At most one of the four cases applies per pair, checked in this order. If
                    ' the other member's start or end lies on this member, this member gains a
                    ' node. Otherwise, if this member's start or end lies on the other member, the
                    ' other member gains a node. Example: a member that starts mid-span on this
                    ' one gives this one an extra node at that point.
                    If Line.isInLineSegment(otherBeam.xs, otherBeam.ys, otherBeam.zs) Then
                        'add start point of other beam to other beam contribution nodes
                        Dim node As New FEnode3D(0, otherBeam.xs, otherBeam.ys, otherBeam.zs, 6)
                        AddAdditionalConnectionNode(node)
                    ElseIf Line.isInLineSegment(otherBeam.xf, otherBeam.yf, otherBeam.zf) Then
                        'add end point of other beam to other beam contribution nodes
                        Dim node As New FEnode3D(0, otherBeam.xf, otherBeam.yf, otherBeam.zf, 6)
                        AddAdditionalConnectionNode(node)
                    ElseIf otherBeam.Line.isInLineSegment(xs, ys, zs) Then
                        'add line start node to other beam contribution nodes
                        Dim node As New FEnode3D(0, xs, ys, zs, 6)
                        otherBeam.AddAdditionalConnectionNode(node)
                    ElseIf otherBeam.Line.isInLineSegment(xf, yf, zf) Then
                        'add line end node to other beam contribution nodes
                        Dim node As New FEnode3D(0, xf, yf, zf, 6)
                        otherBeam.AddAdditionalConnectionNode(node)
                    End If
                End If
            Next
            'add any additional node from beamToFixedSprings
            For t = 0 To beamToSpringConnections.Count - 1
                ' Spring, load and imposed-displacement positions also become nodes, so that each
                ' of these positions has a node of its own.
                Dim node As New FEnode3D(0, beamToSpringConnections(t).xc, beamToSpringConnections(t).yc, beamToSpringConnections(t).zc, 6)
                AddAdditionalConnectionNode(node)
            Next

            'add any additional node from point loads
            For t = 0 To Pointloads.Count - 1
                Dim node As New FEnode3D(0, Pointloads(t).x, Pointloads(t).y, Pointloads(t).z, 6)
                AddAdditionalConnectionNode(node)
            Next

            'add any additional node from point imposed disps
            For t = 0 To PointImposedDisps.Count - 1
                Dim node As New FEnode3D(0, PointImposedDisps(t).x, PointImposedDisps(t).y, PointImposedDisps(t).z, 6)
                AddAdditionalConnectionNode(node)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Line-segment nodes are every mesher node lying on the segment, numbered from NodeId, sorted
    ''' from the start point and then appended to the model list.
    ''' </summary>
    Public Sub ConstructNodes_lineseg(ByRef mesh3D As Gmsh3D, ByRef nodes As List(Of FEnode3D), ByRef NodeId As Integer, ByRef EleId As Integer, ByRef geotol As Double)

        '1 construct beam nodes from the mesh
        constructNodes(mesh3D, NodeId, geotol)

        'order nodes per distance
        NodeSortBydistance(xs, ys, zs, beamNodes, True)

        'add in model nodes
        For t = 0 To beamNodes.Count - 1
            nodes.Add(beamNodes(t))
        Next
    End Sub

    ''' <summary>
    ''' Scans all mesher nodes. Each one that isInLineSegment accepts gets a new FEnode3D with the
    ''' next id, in mesher order; sorting happens afterwards.
    ''' </summary>
    Public Sub constructNodes(ByRef mesh3D As Gmsh3D, ByRef NodeId As Integer, ByRef geotol As Double)
        For t = 0 To mesh3D.nodes.Count - 1
            If Line.isInLineSegment(mesh3D.nodes(t).x, mesh3D.nodes(t).y, mesh3D.nodes(t).z) Then
                beamNodes.Add(New FEnode3D(NodeId + 1, mesh3D.nodes(t).x, mesh3D.nodes(t).y, mesh3D.nodes(t).z, 6))
                NodeId = NodeId + 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the first beam node within 0.0001 of (x, y, z) in each coordinate. When none
    ''' matches, it shows a message box naming the member and returns -1. Since no return type is
    ''' declared, callers receive an Object.
    ''' </summary>
    Public Function getNode(ByRef x As Double, ByRef y As Double, ByRef z As Double)
        For t = 0 To beamNodes.Count - 1
            If Math.Abs(beamNodes(t).x - x) <= 0.0001 AndAlso Math.Abs(beamNodes(t).y - y) <= 0.0001 AndAlso Math.Abs(beamNodes(t).z - z) <= 0.0001 Then
                Return beamNodes(t)
            End If
        Next
        MsgBox("node not found (3D Euler bernouli beam) :" & tag)
        Return -1
    End Function
    ''' <summary>
    ''' Insertion sort by distance from (xo, yo, zo). It first builds new FEnode3D objects holding
    ''' only id, coordinates and Ndof, sorts that copy, then replaces the caller's list, which works
    ''' because nodelist is passed by reference. With keepIds True, ids stay in their slots and only
    ''' coordinates move; with False, each id travels with its coordinates.
    ''' </summary>
    Public Sub NodeSortBydistance(ByRef xo As Double, ByRef yo As Double, ByRef zo As Double, ByRef nodelist As List(Of FEnode3D), ByRef keepIds As Boolean)
        Dim nodesToSort As New List(Of FEnode3D)
        For k = 0 To nodelist.Count - 1
            nodesToSort.Add(New FEnode3D(nodelist(k).id, nodelist(k).x, nodelist(k).y, nodelist(k).z, nodelist(k).Ndof))
        Next
        ' Example: distances 5, 0, 2 with ids 1, 2, 3 and keepIds True end as distances 0, 2, 5
        ' with ids 1, 2, 3. Ids therefore ascend from the start of the member.
        For t = 1 To nodesToSort.Count - 1
            Dim distance, nx, ny, nz As Double
            Dim nz_new As Integer
            distance = Math.Sqrt((nodesToSort(t).y - yo) ^ 2 + (nodesToSort(t).x - xo) ^ 2 + (nodesToSort(t).z - zo) ^ 2)
            If keepIds = False Then nz_new = nodesToSort(t).id
            nx = nodesToSort(t).x
            ny = nodesToSort(t).y
            nz = nodesToSort(t).z
            Dim s As Integer = t - 1
            ' Shifts farther nodes up one slot until it finds one no farther than the current
            ' node. Because the test is <=, nodes at equal distance keep their original order.
            While s >= 0
                If Math.Sqrt((nodesToSort(s).y - yo) ^ 2 + (nodesToSort(s).x - xo) ^ 2 + (nodesToSort(s).z - zo) ^ 2) <= distance Then
                    Exit While
                End If
                nodesToSort(s + 1).y = nodesToSort(s).y
                If keepIds = False Then nodesToSort(s + 1).id = nodesToSort(s).id
                nodesToSort(s + 1).x = nodesToSort(s).x
                nodesToSort(s + 1).z = nodesToSort(s).z
                s -= 1
            End While
            nodesToSort(s + 1).y = ny
            nodesToSort(s + 1).x = nx
            nodesToSort(s + 1).z = nz
            If keepIds = False Then nodesToSort(s + 1).id = nz_new
        Next
        nodelist = nodesToSort
    End Sub

    ''' <summary>
    ''' Builds connection elements after ConstructModel, when the nodes of this member exist. eleid
    ''' is shared across shells, then beams, then springs, in that order. Connected shells and
    ''' members are looked up by tag through getComponent.
    ''' </summary>
    Friend Sub ConstructInterfaces(ByRef System As systematicFEMmodel3D, ByRef eleid As Integer)
        '2 interface with slabs
        For tt = 0 To beamToShellConnections.Count - 1
            beamToShellConnections(tt).createInterface(Me, System.getComponent(beamToShellConnections(tt).ShellTag), eleid)
        Next
        '2 interface with beams
        For tt = 0 To beamToBeamConnections.Count - 1
            beamToBeamConnections(tt).createInterface(Me, System.getComponent(beamToBeamConnections(tt).Beam2Tag), eleid)
        Next
        '2 interface with fixed springs
        For tt = 0 To beamToSpringConnections.Count - 1
            beamToSpringConnections(tt).createInterface(Me, eleid)
        Next

    End Sub

    ''' <summary>
    ''' Adds one warning for each consecutive node pair whose squared distance is zero, that is, two
    ''' nodes at exactly the same point. Each beam connection then adds its own warnings.
    ''' </summary>
    Public Sub checkWarnings(ByRef Warnings As List(Of String))
        'beam zero length
        For t = 0 To beamNodes.Count - 2
            If (beamNodes(t).x - beamNodes(t + 1).x) ^ 2 + (beamNodes(t).y - beamNodes(t + 1).y) ^ 2 + (beamNodes(t).z - beamNodes(t + 1).z) ^ 2 <= 0 Then
                Warnings.Add("Zero length beam in " & Me.tag)
            End If
        Next
        For t = 0 To beamToBeamConnections.Count - 1
            beamToBeamConnections(t).checkWarnings(Warnings)
        Next
    End Sub

    ''' <summary>
    ''' Writes this member's element definitions: beams first, trusses only with prestress, then the
    ''' soil interface.
    ''' </summary>
    Public Sub record(ByRef outputfile As System.IO.StreamWriter)
        'elements
        '------------------------------------

        For t = 0 To beamElements.Count - 1
            beamElements(t).record(outputfile)
        Next

        If Not IgnorePrestress Then
            For t = 0 To axialElements.Count - 1
                axialElements(t).record(outputfile)
            Next
        End If

        If EmbbededinSoil Then
            ConnectionSoil.record(outputfile)
        End If

    End Sub
    ''' <summary>
    ''' Writes connection elements in the same order ConstructInterfaces built them: shells, beams,
    ''' then springs.
    ''' </summary>
    Public Sub recordInterfaces(ByRef outputfile As System.IO.StreamWriter)
        'elements
        '------------------------------------
        For t = 0 To beamToShellConnections.Count - 1
            beamToShellConnections(t).record(outputfile)
        Next
        For t = 0 To beamToBeamConnections.Count - 1
            beamToBeamConnections(t).record(outputfile)
        Next
        For t = 0 To beamToSpringConnections.Count - 1
            beamToSpringConnections(t).record(outputfile)
        Next
    End Sub

    ''' <summary>
    ''' Writes one stage's commands. A stage counts as off when disablestruct is set or
    ''' isActive(stg) is False; then every beam element, truss element and node is deactivated.
    ''' Otherwise prestress lines are written for every truss, but only in the stage flagged in
    ''' IsPrestressed.
    ''' </summary>
    Public Sub recordStage(ByRef outputfile As System.IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        'write nodes
        '-----------------------
        If disablestruct Or isActive(stg) = False Then
            For t = 0 To beamElements.Count - 1
                outputfile.WriteLine("EleDeactivate " & beamElements(t).eleid)
            Next
            For t = 0 To axialElements.Count - 1
                outputfile.WriteLine("EleDeactivate " & axialElements(t).eleid)
            Next
            For t = 0 To beamNodes.Count - 1
                outputfile.WriteLine("NodeDeactivate " & beamNodes(t).id)
            Next
        Else
            'write prestress
            If IgnorePrestress = False Then
                For t = 0 To axialElements.Count - 1
                    If IsPrestressed(stg) Then
                        outputfile.WriteLine("DefinePrestress " & axialElements(t).eleid & " " & PrestressFoce)
                    End If
                Next
            End If
        End If
        ' Body loads take the cross-section axes n2 and n3 and are written whether or not the
        ' stage is off.
        For t = 0 To beamElements.Count - 1
            beamElements(t).recordBodyLoad(outputfile, n2, n3)
        Next

        If EmbbededinSoil Then
            ' Connections receive an active flag, which is the negation of the off condition,
            ' while loads and imposed displacements below receive the off condition itself.
            ' Example: isActive(stg) False gives connections False and loads True.
            ConnectionSoil.recordStage(stg, outputfile, Not (disablestruct Or isActive(stg) = False))
        End If
        '2 record shell interfaces and mat
        For t = 0 To beamToShellConnections.Count - 1
            beamToShellConnections(t).recordStage(stg, outputfile, Not (disablestruct Or isActive(stg) = False))
        Next
        '2 record beam interfaces and mat
        For t = 0 To beamToBeamConnections.Count - 1
            beamToBeamConnections(t).recordStage(outputfile, Not (disablestruct Or isActive(stg) = False))
        Next
        '2 record spring supports (fixed or linear)
        For t = 0 To beamToSpringConnections.Count - 1
            beamToSpringConnections(t).recordStage(outputfile, stg, Not (disablestruct Or isActive(stg) = False))
        Next


        '2 record loads
        For t = 0 To Pointloads.Count - 1
            Pointloads(t).record(outputfile, stg, disablestruct Or isActive(stg) = False)
        Next
        '2 record imposedDisp
        For t = 0 To PointImposedDisps.Count - 1
            PointImposedDisps(t).record(outputfile, stg, disablestruct Or isActive(stg) = False)
        Next

    End Sub

    ''' <summary>
    ''' Builds one graphics object from the offset end points. updateGraphics_Mesh below builds the
    ''' same object into the same field.
    ''' </summary>
    Public Sub updateGraphics_Pre()
        graphicObjects3D_pre = GraphicsSection.createGraphics(xs + offsetXs, ys + offsetYs, zs + offsetZs, xf + offsetXf, yf + offsetYf, zf + offsetZf)
    End Sub

    ''' <summary>
    ''' Requires updateGraphics_Pre or updateGraphics_Mesh first, because graphicObjects3D_pre is
    ''' set only there.
    ''' </summary>
    Public Sub renderGraphics_Pre()
        graphicObjects3D_pre.drawWire()
        graphicObjects3D_pre.drawGraphicsLight()
    End Sub

    Public Sub updateGraphics_Mesh()
        graphicObjects3D_pre = GraphicsSection.createGraphics(xs + offsetXs, ys + offsetYs, zs + offsetZs, xf + offsetXf, yf + offsetYf, zf + offsetZf)
    End Sub

    Public Sub renderGraphics_Mesh()
        graphicObjects3D_pre.drawWire()
        graphicObjects3D_pre.drawGraphicsLight()
    End Sub

    ''' <summary>
    ''' Result indices up to 5 are drawn as MNQ diagrams along the member, and higher indices as
    ''' colour contours. The contour path clears the MNQ objects and texts, so no old diagram is
    ''' drawn alongside it.
    ''' </summary>
    Public Sub updateGraphics_Post(ByRef beamResults As EulerBeamResults3D, ByRef resultIndex As Integer, ByRef showdeform As Boolean, ByRef deformscale As Double)

        Dim font = New font3D(0)
        font.load14Font()

        'do MNQ graphics
        If resultIndex <= 5 Then
            updateGraphics_PostMNQ(beamResults, resultIndex, font, showdeform, deformscale)
        Else
            updateGraphics_PostContour(beamResults, resultIndex, showdeform, deformscale)
            'clear outline
            graphicObjects3D_postMNQ.Clear()
            MNQ_Text.Clear()
            MNQ_TextA.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds one coloured segment per element. Each end is placed at its node plus the
    ''' interpolated offset plus, when showdeform is set, deformscale times the node displacement.
    ''' The two colours come from the element's end values.
    ''' </summary>
    Public Sub updateGraphics_PostContour(ByRef beamResults As EulerBeamResults3D, ByRef resultIndex As Integer, ByRef showdeform As Boolean, ByRef deformscale As Double)
        'clear current objects
        graphicObjects3D_post.Clear()
        'add beams
        For t = 0 To beamElements.Count - 1
            Dim vali, valj As Double
            beamElements(t).getValue(vali, valj, resultIndex)
            'define displacement parameter for deform plot
            Dim def As Double = 0
            If showdeform Then def = 1
            Dim distancei, distancej As Double
            distancei = Math.Sqrt((beamElements(t).nodei.x - xs) ^ 2 + (beamElements(t).nodei.y - ys) ^ 2 + (beamElements(t).nodei.z - zs) ^ 2)
            distancej = Math.Sqrt((beamElements(t).nodej.x - xs) ^ 2 + (beamElements(t).nodej.y - ys) ^ 2 + (beamElements(t).nodej.z - zs) ^ 2)
            'offsets
            Dim offsetXi As Double = offsetXs + (offsetXf - offsetXs) * distancei / L
            Dim offsetYi As Double = offsetYs + (offsetYf - offsetYs) * distancei / L
            Dim offsetZi As Double = offsetZs + (offsetZf - offsetZs) * distancei / L
            Dim offsetXj As Double = offsetXs + (offsetXf - offsetXs) * distancej / L
            Dim offsetYj As Double = offsetYs + (offsetYf - offsetYs) * distancej / L
            Dim offsetZj As Double = offsetZs + (offsetZf - offsetZs) * distancej / L
            graphicObjects3D_post.Add(GraphicsSection.createGraphicsColor(beamResults.getColor(vali, resultIndex), beamResults.getColor(valj, resultIndex), beamElements(t).nodei.x + offsetXi + def * deformscale * beamElements(t).nodei.ux, beamElements(t).nodei.y + offsetYi + def * deformscale * beamElements(t).nodei.uy, beamElements(t).nodei.z + offsetZi + def * deformscale * beamElements(t).nodei.uz, beamElements(t).nodej.x + offsetXj + def * deformscale * beamElements(t).nodej.ux, beamElements(t).nodej.y + offsetYj + def * deformscale * beamElements(t).nodej.uy, beamElements(t).nodej.z + offsetZj + def * deformscale * beamElements(t).nodej.uz))
        Next
    End Sub


    ''' <summary>
    ''' Draws uncoloured segments placed the same way as in the contour view, then asks each element
    ''' to add its MNQ diagram objects and texts. The scale passed is getLmnq divided by the largest
    ''' absolute result, for example 2 / 400 = 0.005. The diagram offsets match the segment offsets
    ''' but leave out the deformation.
    ''' </summary>
    Public Sub updateGraphics_PostMNQ(ByRef beamResults As EulerBeamResults3D, ByRef resultIndex As Integer, ByRef font As font3D, ByRef showdeform As Boolean, ByRef deformscale As Double)
        'clear current objects
        graphicObjects3D_post.Clear()
        'add beams
        'for deformation
        Dim def As Double = 0
        If showdeform Then def = 1
        graphicObjects3D_postMNQ.Clear()
        MNQ_Text.Clear()
        MNQ_TextA.Clear()

        For t = 0 To beamElements.Count - 1
            Dim vali, valj As Double
            beamElements(t).getValue(vali, valj, resultIndex)
            Dim distancei, distancej As Double
            distancei = Math.Sqrt((beamElements(t).nodei.x - xs) ^ 2 + (beamElements(t).nodei.y - ys) ^ 2 + (beamElements(t).nodei.z - zs) ^ 2)
            distancej = Math.Sqrt((beamElements(t).nodej.x - xs) ^ 2 + (beamElements(t).nodej.y - ys) ^ 2 + (beamElements(t).nodej.z - zs) ^ 2)
            'offsets
            Dim offsetXi As Double = offsetXs + (offsetXf - offsetXs) * distancei / L
            Dim offsetYi As Double = offsetYs + (offsetYf - offsetYs) * distancei / L
            Dim offsetZi As Double = offsetZs + (offsetZf - offsetZs) * distancei / L
            Dim offsetXj As Double = offsetXs + (offsetXf - offsetXs) * distancej / L
            Dim offsetYj As Double = offsetYs + (offsetYf - offsetYs) * distancej / L
            Dim offsetZj As Double = offsetZs + (offsetZf - offsetZs) * distancej / L
            graphicObjects3D_post.Add(GraphicsSection.createGraphics(beamElements(t).nodei.x + offsetXi + def * deformscale * beamElements(t).nodei.ux, beamElements(t).nodei.y + offsetYi + def * deformscale * beamElements(t).nodei.uy, beamElements(t).nodei.z + offsetZi + def * deformscale * beamElements(t).nodei.uz, beamElements(t).nodej.x + offsetXj + def * deformscale * beamElements(t).nodej.ux, beamElements(t).nodej.y + offsetYj + def * deformscale * beamElements(t).nodej.uy, beamElements(t).nodej.z + offsetZj + def * deformscale * beamElements(t).nodej.uz))
            'the MNQ graphicobject 
            beamElements(t).MNQplotMultiPoints(graphicObjects3D_postMNQ, beamResults, vali, valj, New Double() {offsetXi, offsetYi, offsetZi}, New Double() {offsetXj, offsetYj, offsetZj}, Project3D.FEM3D_modelproperties.getLmnq() / beamResults.getMaxAbsValue(resultIndex), resultIndex, n1, n2, n3, beamResults.getColor(vali, resultIndex), beamResults.getColor(valj, resultIndex), MNQ_Text, MNQ_TextA, font)

        Next
    End Sub


    ''' <summary>
    ''' Draws the segments solid and the MNQ objects at 0.5 opacity, then both text lists. Empty
    ''' lists draw nothing.
    ''' </summary>
    Public Sub renderGraphics_Post()
        For t = 0 To graphicObjects3D_post.Count - 1
            graphicObjects3D_post(t).drawWire()
            graphicObjects3D_post(t).drawGraphicsLight()
        Next
        For t = 0 To graphicObjects3D_postMNQ.Count - 1
            graphicObjects3D_postMNQ(t).drawWire()
            graphicObjects3D_postMNQ(t).drawGraphicsOpacity(0.5)
        Next
        For t = 0 To MNQ_Text.Count - 1
            MNQ_Text(t).renderGraphics()
        Next
        For t = 0 To MNQ_TextA.Count - 1
            MNQ_TextA(t).drawGraphics3D()
        Next
    End Sub
    ''' <summary>
    ''' Reads stage results from file; the overload below takes them from an array already in
    ''' memory.
    ''' </summary>
    Public Sub Import(ByRef stg As Integer)
        ImportStress(stg)
    End Sub

    ''' <summary>
    ''' Row eleid − 1 of stresses belongs to one element, and column 0 is not read. Columns 1 to 6
    ''' fill end i and columns 7 to 12 fill end j. At end i, N is negated; at end j, every value
    ''' except N is negated. Every value except N is also multiplied by sign.
    ''' </summary>
    Public Sub Import(ByRef stresses(,) As Double, ByRef stg As Integer)
        If beamElements.Count <> 0 Then

            For t = 0 To beamElements.Count - 1

                'for lines or forward beams: sign = +
                'for vertical beam: sign =+
                'for backward beams: sign=-

                Dim sign As Double = 1
                ' sign is −1 only for an element whose two nodes have the same z and whose i node
                ' has the larger x. Example: nodei (5, 0, 0) and nodej (2, 0, 0) give −1; any
                ' element whose ends differ in z keeps +1.
                If beamElements(t).nodei.z = beamElements(t).nodej.z AndAlso beamElements(t).nodei.x > beamElements(t).nodej.x Then
                    sign = -1
                End If

                beamElements(t).N(0) = -stresses(beamElements(t).eleid - 1, 1)
                beamElements(t).Q3(0) = sign * stresses(beamElements(t).eleid - 1, 2)
                beamElements(t).Q2(0) = sign * stresses(beamElements(t).eleid - 1, 3)
                beamElements(t).T(0) = sign * stresses(beamElements(t).eleid - 1, 4)
                beamElements(t).M3(0) = sign * stresses(beamElements(t).eleid - 1, 5)
                beamElements(t).M2(0) = sign * stresses(beamElements(t).eleid - 1, 6)


                beamElements(t).N(1) = stresses(beamElements(t).eleid - 1, 7)
                beamElements(t).Q3(1) = sign * -stresses(beamElements(t).eleid - 1, 8)
                beamElements(t).Q2(1) = sign * -stresses(beamElements(t).eleid - 1, 9)
                beamElements(t).T(1) = sign * -stresses(beamElements(t).eleid - 1, 10)
                beamElements(t).M3(1) = sign * -stresses(beamElements(t).eleid - 1, 11)
                beamElements(t).M2(1) = sign * -stresses(beamElements(t).eleid - 1, 12)

                ' Adjusts the stored values using the cross-section axes, so it must follow the
                ' twelve assignments above.
                beamElements(t).AdjustForEquivalentWorkNodalLoads(n2, n3)

            Next
            If IgnorePrestress = False Then
                For t = 0 To axialElements.Count - 1

                    beamElements(t).N(0) = -stresses(axialElements(t).eleid - 1, 1)
                    beamElements(t).N(1) = stresses(axialElements(t).eleid - 1, 2)

                Next
            End If

            'spring 3D
            For t = 0 To beamToSpringConnections.Count - 1
                ' Each spring element's row supplies six columns, stored in Fres 0 to 5.
                For s = 0 To 5
                    beamToSpringConnections(t).spring.Fres(s) = stresses(beamToSpringConnections(t).spring.eleid - 1, s + 1)
                Next

            Next
        End If

    End Sub

    ''' <summary>
    ''' Reads OUTstress&lt;stg+1&gt;.txt from the results folder, so stage 0 reads OUTstress1.txt.
    ''' File line k is counted as element id k: the reader skips to the first beam element's line,
    ''' then reads one line per element in list order, relying on the consecutive ids ConstructModel
    ''' assigned. Truss lines follow directly because their ids come right after the beams.
    ''' </summary>
    Public Sub ImportStress(ByRef stg As Integer)
        If beamElements.Count <> 0 Then

            'open stress output     
            Dim stressfile As String = FEMsolutionsDirectory & "FEM3D/results/OUTstress" & stg + 1 & ".txt"
            Dim inputfile As System.IO.StreamReader = New System.IO.StreamReader(stressfile)
            ' The Finally block closes the reader on every path, including when a later read
            ' throws.
            Try

            Dim parts() As String

            Dim readline As Integer = 1
            While readline < beamElements(0).eleid
                inputfile.ReadLine()
                readline += 1
            End While

            For t = 0 To beamElements.Count - 1
                'for lines or forward beams: sign = +
                'for vertical beam: sign =+
                'for backward beams: sign=-

                Dim sign As Double = 1
                If beamElements(t).nodei.z = beamElements(t).nodej.z AndAlso beamElements(t).nodei.x > beamElements(t).nodej.x Then
                    sign = -1
                End If

                'read one line 
                Try
                    ' Splits on spaces and tabs with empty entries removed. Field 0 is not read,
                    ' and fields 1 to 12 are converted from text by the arithmetic. A line that
                    ' fails to convert leaves that element's values as they were, and the loop
                    ' moves on to the next element.
                    parts = inputfile.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                    readline += 1

                    beamElements(t).N(0) = -parts(1)
                    beamElements(t).Q3(0) = sign * parts(2)
                    beamElements(t).Q2(0) = sign * parts(3)
                    beamElements(t).T(0) = sign * parts(4)
                    beamElements(t).M3(0) = sign * parts(5)
                    beamElements(t).M2(0) = sign * parts(6)

                    beamElements(t).N(1) = parts(7)
                    beamElements(t).Q3(1) = sign * -parts(8)
                    beamElements(t).Q2(1) = sign * -parts(9)
                    beamElements(t).T(1) = sign * -parts(10)
                    beamElements(t).M3(1) = sign * -parts(11)
                    beamElements(t).M2(1) = sign * -parts(12)
                    beamElements(t).AdjustForEquivalentWorkNodalLoads(n2, n3)
                Catch ex As Exception

                End Try


            Next
            If IgnorePrestress = False Then
                For t = 0 To axialElements.Count - 1
                    'read one line   
                    parts = inputfile.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                    readline += 1

                    beamElements(t).N(0) = -parts(1)
                    beamElements(t).N(1) = parts(2)

                Next
            End If

            If beamToSpringConnections.Count > 0 Then
                ' Skips forward to the first spring element's line; the lines in between belong to
                ' other elements.
                While readline < beamToSpringConnections(0).spring.eleid
                    inputfile.ReadLine()
                    readline += 1
                End While

                ' Springs are read from consecutive lines, so their element ids must also be
                ' consecutive. Fields 1 to 6 of each line become Fres.
                For t = 0 To beamToSpringConnections.Count - 1
                    'read one line 
                    parts = inputfile.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                    beamToSpringConnections(t).spring.Fres = {CDbl(parts(1)), CDbl(parts(2)), CDbl(parts(3)), CDbl(parts(4)), CDbl(parts(5)), CDbl(parts(6))}
                Next
            End If

            Finally
                inputfile.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Feeds every node's displacements and rotations, and every element's values, into the running
    ''' extremes kept by beamResults. Q3 and M2 use axis n3; Q2 and M3 use n2.
    ''' </summary>
    Public Sub adjustMinMax(beamResults As EulerBeamResults3D)

        'scan beam element results
        For t = 0 To beamNodes.Count - 1
            beamResults.updateDuMinMax(beamNodes(t).ux, beamNodes(t).uy, beamNodes(t).uz, beamNodes(t).rx, beamNodes(t).ry, beamNodes(t).rz)
        Next
        For t = 0 To beamElements.Count - 1
            beamResults.updatestressMinMax(beamElements(t).N, New Double() {beamElements(t).getQ3min(n3), beamElements(t).getQ3max(n3)}, New Double() {beamElements(t).getQ2min(n2), beamElements(t).getQ2max(n2)}, beamElements(t).T, New Double() {beamElements(t).getM3min(n2), beamElements(t).getM3max(n2)}, New Double() {beamElements(t).getM2min(n3), beamElements(t).getM2max(n3)})
        Next

    End Sub
    ''' <summary>
    ''' Finds the first element whose end distances from the start point bracket lc and interpolates
    ''' N linearly between its ends. This relies on nodei being nearer the start than nodej, which
    ''' the sorted beamNodes give. At a shared node the earlier element's end value is used, and lc
    ''' outside the member returns 0. Example: dist_i 2, dist_j 4, N(0) 10, N(1) 20 and lc 3 give
    ''' 15.
    ''' </summary>
    Public Function GetN(ByRef lc As Double) As Double
        For t = 0 To beamElements.Count - 1
            'get distance from start
            Dim dist_i As Double = Math.Sqrt((beamElements(t).nodei.x - xs) ^ 2 + (beamElements(t).nodei.y - ys) ^ 2 + (beamElements(t).nodei.z - zs) ^ 2)
            Dim dist_j As Double = Math.Sqrt((beamElements(t).nodej.x - xs) ^ 2 + (beamElements(t).nodej.y - ys) ^ 2 + (beamElements(t).nodej.z - zs) ^ 2)
            If lc >= dist_i AndAlso lc <= dist_j Then
                Return beamElements(t).N(0) + (lc - dist_i) * (beamElements(t).N(1) - beamElements(t).N(0)) / (dist_j - dist_i)
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Starts from 0, so the result is never above 0. If every N lies between 5 and 8 it returns 0,
    ''' and with no elements it also returns 0.
    ''' </summary>
    Public Function GetNmin() As Double
        Dim val As Double = 0
        For t = 0 To beamElements.Count - 1
            val = Math.Min(val, Math.Min(beamElements(t).N(0), beamElements(t).N(1)))
        Next
        Return val
    End Function

    ''' <summary>
    ''' Starts from 0, so the result is never below 0, and with no elements it returns 0.
    ''' </summary>
    Public Function GetNmax() As Double
        Dim val As Double = 0
        For t = 0 To beamElements.Count - 1
            val = Math.Max(val, Math.Max(beamElements(t).N(0), beamElements(t).N(1)))
        Next
        Return val
    End Function

    ''' <summary>
    ''' Uses the same bracketing as GetN, but asks the element for Q3 at distance lc − dist_i from
    ''' its i node, using axis n3.
    ''' </summary>
    Public Function GetQ1(ByRef lc As Double) As Double
        For t = 0 To beamElements.Count - 1
            'get distance from start
            Dim dist_i As Double = Math.Sqrt((beamElements(t).nodei.x - xs) ^ 2 + (beamElements(t).nodei.y - ys) ^ 2 + (beamElements(t).nodei.z - zs) ^ 2)
            Dim dist_j As Double = Math.Sqrt((beamElements(t).nodej.x - xs) ^ 2 + (beamElements(t).nodej.y - ys) ^ 2 + (beamElements(t).nodej.z - zs) ^ 2)
            If lc >= dist_i AndAlso lc <= dist_j Then
                Return beamElements(t).getQ3(lc - dist_i, n3)
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Asks the element for Q2 at the local distance from its i node, using axis n2.
    ''' </summary>
    Public Function GetQ2(ByRef lc As Double) As Double
        For t = 0 To beamElements.Count - 1
            'get distance from start
            Dim dist_i As Double = Math.Sqrt((beamElements(t).nodei.x - xs) ^ 2 + (beamElements(t).nodei.y - ys) ^ 2 + (beamElements(t).nodei.z - zs) ^ 2)
            Dim dist_j As Double = Math.Sqrt((beamElements(t).nodej.x - xs) ^ 2 + (beamElements(t).nodej.y - ys) ^ 2 + (beamElements(t).nodej.z - zs) ^ 2)
            If lc >= dist_i AndAlso lc <= dist_j Then
                Return beamElements(t).getQ2(lc - dist_i, n2)
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Asks the element for M3 at the local distance from its i node, using axis n2.
    ''' </summary>
    Public Function GetM1(ByRef lc As Double) As Double
        For t = 0 To beamElements.Count - 1
            'get distance from start
            Dim dist_i As Double = Math.Sqrt((beamElements(t).nodei.x - xs) ^ 2 + (beamElements(t).nodei.y - ys) ^ 2 + (beamElements(t).nodei.z - zs) ^ 2)
            Dim dist_j As Double = Math.Sqrt((beamElements(t).nodej.x - xs) ^ 2 + (beamElements(t).nodej.y - ys) ^ 2 + (beamElements(t).nodej.z - zs) ^ 2)
            If lc >= dist_i AndAlso lc <= dist_j Then
                Return beamElements(t).getM3(lc - dist_i, n2)
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Asks the element for M2 at the local distance from its i node, using axis n3.
    ''' </summary>
    Public Function GetM2(ByRef lc As Double) As Double
        For t = 0 To beamElements.Count - 1
            'get distance from start
            Dim dist_i As Double = Math.Sqrt((beamElements(t).nodei.x - xs) ^ 2 + (beamElements(t).nodei.y - ys) ^ 2 + (beamElements(t).nodei.z - zs) ^ 2)
            Dim dist_j As Double = Math.Sqrt((beamElements(t).nodej.x - xs) ^ 2 + (beamElements(t).nodej.y - ys) ^ 2 + (beamElements(t).nodej.z - zs) ^ 2)
            If lc >= dist_i AndAlso lc <= dist_j Then
                Return beamElements(t).getM2(lc - dist_i, n3)
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' This function and the next three start from 0, so maxima are at least 0 and minima at most
    ''' 0. M3 extremes use n2 and M2 extremes use n3.
    ''' </summary>
    Public Function GetM1max() As Double
        Dim val As Double = 0
        For t = 0 To beamElements.Count - 1
            val = Math.Max(val, beamElements(t).getM3max(n2))
        Next
        Return val
    End Function
    Public Function GetM1min() As Double
        Dim val As Double = 0
        For t = 0 To beamElements.Count - 1
            val = Math.Min(val, beamElements(t).getM3min(n2))
        Next
        Return val
    End Function
    Public Function GetM2max() As Double
        Dim val As Double = 0
        For t = 0 To beamElements.Count - 1
            val = Math.Max(val, beamElements(t).getM2max(n3))
        Next
        Return val
    End Function
    Public Function GetM2min() As Double
        Dim val As Double = 0
        For t = 0 To beamElements.Count - 1
            val = Math.Min(val, beamElements(t).getM2min(n3))
        Next
        Return val
    End Function
    ''' <summary>
    ''' Interpolates T linearly between the bracketing element's two ends, as GetN does for N.
    ''' </summary>
    Public Function GetT(ByRef lc As Double) As Double
        For t = 0 To beamElements.Count - 1
            'get distance from start
            Dim dist_i As Double = Math.Sqrt((beamElements(t).nodei.x - xs) ^ 2 + (beamElements(t).nodei.y - ys) ^ 2 + (beamElements(t).nodei.z - zs) ^ 2)
            Dim dist_j As Double = Math.Sqrt((beamElements(t).nodej.x - xs) ^ 2 + (beamElements(t).nodej.y - ys) ^ 2 + (beamElements(t).nodej.z - zs) ^ 2)
            If lc >= dist_i AndAlso lc <= dist_j Then
                Return beamElements(t).T(0) + (lc - dist_i) * (beamElements(t).T(1) - beamElements(t).T(0)) / (dist_j - dist_i)
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Interpolates the node displacement linearly between the bracketing element's nodes. GetDY
    ''' through GetRZ below do the same for the other five components.
    ''' </summary>
    Public Function GetDX(ByRef lc As Double) As Double
        For t = 0 To beamElements.Count - 1
            'get distance from start
            Dim dist_i As Double = Math.Sqrt((beamElements(t).nodei.x - xs) ^ 2 + (beamElements(t).nodei.y - ys) ^ 2 + (beamElements(t).nodei.z - zs) ^ 2)
            Dim dist_j As Double = Math.Sqrt((beamElements(t).nodej.x - xs) ^ 2 + (beamElements(t).nodej.y - ys) ^ 2 + (beamElements(t).nodej.z - zs) ^ 2)
            If lc >= dist_i AndAlso lc <= dist_j Then
                Return beamElements(t).nodei.ux + (lc - dist_i) * (beamElements(t).nodej.ux - beamElements(t).nodei.ux) / (dist_j - dist_i)
            End If
        Next
        Return 0
    End Function
    Public Function GetDY(ByRef lc As Double) As Double
        For t = 0 To beamElements.Count - 1
            'get distance from start
            Dim dist_i As Double = Math.Sqrt((beamElements(t).nodei.x - xs) ^ 2 + (beamElements(t).nodei.y - ys) ^ 2 + (beamElements(t).nodei.z - zs) ^ 2)
            Dim dist_j As Double = Math.Sqrt((beamElements(t).nodej.x - xs) ^ 2 + (beamElements(t).nodej.y - ys) ^ 2 + (beamElements(t).nodej.z - zs) ^ 2)
            If lc >= dist_i AndAlso lc <= dist_j Then
                Return beamElements(t).nodei.uy + (lc - dist_i) * (beamElements(t).nodej.uy - beamElements(t).nodei.uy) / (dist_j - dist_i)
            End If
        Next
        Return 0
    End Function
    Public Function GetDZ(ByRef lc As Double) As Double
        For t = 0 To beamElements.Count - 1
            'get distance from start
            Dim dist_i As Double = Math.Sqrt((beamElements(t).nodei.x - xs) ^ 2 + (beamElements(t).nodei.y - ys) ^ 2 + (beamElements(t).nodei.z - zs) ^ 2)
            Dim dist_j As Double = Math.Sqrt((beamElements(t).nodej.x - xs) ^ 2 + (beamElements(t).nodej.y - ys) ^ 2 + (beamElements(t).nodej.z - zs) ^ 2)
            If lc >= dist_i AndAlso lc <= dist_j Then
                Return beamElements(t).nodei.uz + (lc - dist_i) * (beamElements(t).nodej.uz - beamElements(t).nodei.uz) / (dist_j - dist_i)
            End If
        Next
        Return 0
    End Function
    Public Function GetRX(ByRef lc As Double) As Double
        For t = 0 To beamElements.Count - 1
            'get distance from start
            Dim dist_i As Double = Math.Sqrt((beamElements(t).nodei.x - xs) ^ 2 + (beamElements(t).nodei.y - ys) ^ 2 + (beamElements(t).nodei.z - zs) ^ 2)
            Dim dist_j As Double = Math.Sqrt((beamElements(t).nodej.x - xs) ^ 2 + (beamElements(t).nodej.y - ys) ^ 2 + (beamElements(t).nodej.z - zs) ^ 2)
            If lc >= dist_i AndAlso lc <= dist_j Then
                Return beamElements(t).nodei.rx + (lc - dist_i) * (beamElements(t).nodej.rx - beamElements(t).nodei.rx) / (dist_j - dist_i)
            End If
        Next
        Return 0
    End Function
    Public Function GetRY(ByRef lc As Double) As Double
        For t = 0 To beamElements.Count - 1
            'get distance from start
            Dim dist_i As Double = Math.Sqrt((beamElements(t).nodei.x - xs) ^ 2 + (beamElements(t).nodei.y - ys) ^ 2 + (beamElements(t).nodei.z - zs) ^ 2)
            Dim dist_j As Double = Math.Sqrt((beamElements(t).nodej.x - xs) ^ 2 + (beamElements(t).nodej.y - ys) ^ 2 + (beamElements(t).nodej.z - zs) ^ 2)
            If lc >= dist_i AndAlso lc <= dist_j Then
                Return beamElements(t).nodei.ry + (lc - dist_i) * (beamElements(t).nodej.ry - beamElements(t).nodei.ry) / (dist_j - dist_i)
            End If
        Next
        Return 0
    End Function
    Public Function GetRZ(ByRef lc As Double) As Double
        For t = 0 To beamElements.Count - 1
            'get distance from start
            Dim dist_i As Double = Math.Sqrt((beamElements(t).nodei.x - xs) ^ 2 + (beamElements(t).nodei.y - ys) ^ 2 + (beamElements(t).nodei.z - zs) ^ 2)
            Dim dist_j As Double = Math.Sqrt((beamElements(t).nodej.x - xs) ^ 2 + (beamElements(t).nodej.y - ys) ^ 2 + (beamElements(t).nodej.z - zs) ^ 2)
            If lc >= dist_i AndAlso lc <= dist_j Then
                Return beamElements(t).nodei.rz + (lc - dist_i) * (beamElements(t).nodej.rz - beamElements(t).nodei.rz) / (dist_j - dist_i)
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Shows a message box for each element shorter than 0.0001, meaning a squared length under
    ''' 0.00000001. The node-count checks sit inside the element loop, so they repeat once per
    ''' element and do not run when there are no elements. An embedded member must have as many
    ''' nodes as its soil connection; otherwise, with shell connections, as many as the first
    ''' connection's nodei list.
    ''' </summary>
    Public Sub healthCheck()
        For t = 0 To beamElements.Count - 1
            If (beamElements(t).nodei.x - beamElements(t).nodej.x) ^ 2 + (beamElements(t).nodei.y - beamElements(t).nodej.y) ^ 2 + (beamElements(t).nodei.z - beamElements(t).nodej.z) ^ 2 < 0.00000001 Then
                MsgBox("beam element " & Me.tag & "has zero length.")
            End If
            If beamNodes.Count = 0 Then
                MsgBox("beam element " & Me.tag & "has no nodes.")
            End If
            If EmbbededinSoil Then
                If beamNodes.Count <> ConnectionSoil.nodesBeam.Count Then
                    MsgBox("beam element " & Me.tag & "not connected properly.")
                End If
            ElseIf beamToShellConnections.Count > 0 Then
                If beamNodes.Count <> beamToShellConnections(0).nodei.Count Then
                    MsgBox("beam element " & Me.tag & "not connected properly.")
                End If
            End If

        Next
    End Sub
End Class
