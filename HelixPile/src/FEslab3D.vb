' Models a flat plate or wall panel as linear triangular shell elements inside a larger 3D
' finite-element model that includes soil. A constructor takes the perimeter and fixes a plane and
' a local triangulation. addMesh then feeds the outline, loads, holes and refinement fields into a
' shared Gmsh mesh. ConstructModel takes the quadratic triangles lying in the plane, splits each
' into four linear ones and numbers the new nodes consecutively. The record methods write element,
' load, activation and connection commands per stage to the solver input. The import methods read
' results back and average them at the nodes, and the graphics and Plot methods draw the mesh and
' results. Most lookups index node arrays by node id minus slabNodes(0).id, so they rely on the
' contiguous ids that constructNodes assigns.
Imports System.IO
Imports DeepEx.linearAlgebra3DClass
Imports HelixPile.PostprocessingGraphicsObjects
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double

''' <summary>
''' Holds the slab geometry, its material data, the finite-element nodes and elements built from the
''' shared mesh, and the per-node results used for drawing.
''' </summary>
Public Class FEslab3D
    Public tag As String
    ''' <summary>
    ''' Perimeter vertex coordinates in input order. The vertex count decides whether the local
    ''' triangulation uses one triangle, two triangles or a Gmsh run, and whether addMesh also adds
    ''' refinement along the diagonals.
    ''' </summary>
    Public xp(), yp(), zp() As Double
    ''' <summary>
    ''' Arithmetic mean of the perimeter vertices, computed in the constructors. The mesh and post
    ''' graphics scale the slab about this point when extruding.
    ''' </summary>
    Public xc, yc, zc As Double
    ''' <summary>
    ''' True from the E/v constructor and False from the plate-properties constructor; record uses
    ''' it to choose between isotropic and orthotropic element output.
    ''' </summary>
    Public isotropic As Boolean
    ''' <summary>
    ''' Thickness written with isotropic and OpenSees element output, and also used as the distance
    ''' between the two drawn layers when graphics are extruded.
    ''' </summary>
    Public h As Double
    ''' <summary>
    ''' Layer separation used by the graphics when extrusion is off, so the top and bottom faces
    ''' stay distinct but nearly coincident.
    ''' </summary>
    Public h_graphics As Double = 0.01
    Public E As Double
    ''' <summary>
    ''' Orthotropic section properties from the plate-properties constructor; they are only written
    ''' out through recordOtho when isotropic is False.
    ''' </summary>
    Public I1, I2, I12 As Double
    Public A1, A2, A12, A13, A23 As Double
    Public v As Double
    Public v12 As Double
    ''' <summary>
    ''' Unit in-plane directions from the constructor vectors and their cross product. dir3 is given
    ''' to every element as its orientation, and dir1 and dir2 are written with the element
    ''' properties.
    ''' </summary>
    Public dir1(2), dir2(2), dir3(2) As Double
    ''' <summary>
    ''' Assigned to each element's mass and written, negated, as the third component of the
    ''' per-stage area load on active elements.
    ''' </summary>
    Public rho As Double

    ''' <summary>
    ''' One flag per construction stage, indexed by stage number. defineActivity reads entries 0
    ''' through nstages, so the array needs at least nstages+1 entries.
    ''' </summary>
    Public isActive() As Boolean
    ''' <summary>
    ''' Target element size near the slab. addMesh adds edge refinement fields only when the
    ''' surrounding soil size lsoil is larger than this value.
    ''' </summary>
    Public MeshRefinement As Double
    Public renumberMeshorder As Boolean = False
    ''' <summary>
    ''' Rotated perimeter filled by renumberSurfaceMeshOrder; addMesh uses it in place of xp, yp, zp
    ''' only while renumberMeshorder is True.
    ''' </summary>
    Public xp_rev(), yp_rev(), zp_rev() As Double
    Public EmbededInSoil As Boolean = False
    ''' <summary>
    ''' Loads added through the Add methods. addMesh embeds their geometry in the mesh,
    ''' ConstructModel binds point and line loads to slab nodes and area loads to slab elements, and
    ''' recordStage writes them per stage.
    ''' </summary>
    Public Pointloads As New List(Of FEpointload3D)
    Public Lineloads As New List(Of FEslabLineLoad3D)
    Public arealoads As New List(Of FEslabAreaload3D)
    ''' <summary>
    ''' Meshless area loads are never given to the mesher or bound to elements here; they are only
    ''' recorded, drawn and included in GetMaxLoad.
    ''' </summary>
    Public arealoads_meshless As New List(Of FEShellAreaLoad3D_meshless)

    ''' <summary>
    ''' recordStage applies this field at the soil contact nodes ContactN1, so setting it requires
    ''' ConnectionSoil to exist.
    ''' </summary>
    Public ImposedDisplacementField As FEimposedDispShell3D

    ''' <summary>
    ''' Openings in the slab. Their outlines are meshed, and at each stage any element whose
    ''' centroid lies inside an active hole is deactivated and left out of the drawings.
    ''' </summary>
    Public SlabHoles As New List(Of FEslabHole3D)

    ''' <summary>
    ''' Plane through perimeter vertices 0 and 1 and the first later vertex not colinear with them.
    ''' IsInPlane on this plane decides which shared-mesh nodes and elements belong to the slab.
    ''' </summary>
    Public WallPlane As FEplane3D
    ''' <summary>
    ''' Local triangulation of the perimeter. withinperimeter uses it for point-inside tests and
    ''' updateGraphics_Pre draws it before the model mesh exists.
    ''' </summary>
    Public meshTriangles As New List(Of surfaceTriangle)

    ''' <summary>
    ''' Read only by ConstructModifiedGeometry, which does nothing while the flag is False.
    ''' </summary>
    Private HasModifiedGeometry As Boolean = False
    Private ModifiedGeometry As postConGeom
    'FE slab model
    Public slabNodes As New List(Of FEnode3D) '6DOF nodes for compatibility with shells
    ''' <summary>
    ''' Filled by ConstructModel with four linear triangles for each selected quadratic triangle;
    ''' their eleId values are consecutive.
    ''' </summary>
    Public slabElements As New List(Of FElinearTriangle3D)
    ''' <summary>
    ''' Created by the constructors only when embededinsoil is True. Use_R_soil_interface,
    ''' ConstructModifiedGeometry and the imposed-displacement branch of recordStage access it
    ''' without checking.
    ''' </summary>
    Public ConnectionSoil As ConnectionShellToSoil
    Public ShelltoShellConnections As New List(Of ConnectionShellToShell)
    Public ShelltoVolumeConnections As New List(Of ConnectionShellToVolume)
    Public shellToSpringConnections As New List(Of connectionShellToUniformSpring)

    ''' <summary>
    ''' Built by updateGraphics_Pre and by updateGraphics_Mesh or updateGraphics_Post, and drawn by
    ''' the matching render methods.
    ''' </summary>
    Private graphicObjects3D_pre As GraphicsObjectInt
    Private graphicObjects3D_post As GraphicsObjectInt

    ''' <summary>
    ''' Node-averaged membrane forces, moments and shears from SmoothingStresses, indexed by local
    ''' node index.
    ''' </summary>
    Public shellResults As New shellDKTResults3D


    ''' <summary>
    ''' Builds an isotropic slab from E, v and density. v1 and v2 are divided by their lengths, so
    ''' both must be nonzero vectors.
    ''' </summary>
    Public Sub New(ByRef tag As String, ByRef perimeter As List(Of FEnode3D), ByRef h As Double, ByRef E As Double, ByRef v As Double, ByRef rho As Double, ByRef meshrefinement As Double, ByRef isActive() As Boolean, ByRef embededinsoil As Boolean, ByRef v1() As Double, ByRef v2() As Double)
        Me.tag = tag
        Me.MeshRefinement = meshrefinement
        Me.h = h
        Me.E = E
        Me.v = v
        Me.rho = rho
        Me.isotropic = True
        Me.isActive = isActive
        Me.EmbededInSoil = embededinsoil
        ' The soil connection starts as type 1; Use_R_soil_interface later switches it to type 2.
        If embededinsoil Then Me.ConnectionSoil = New ConnectionShellToSoil(Me.tag, 1)
        Dim ll1 = Math.Sqrt(v1(0) ^ 2 + v1(1) ^ 2 + v1(2) ^ 2)
        Dim ll2 = Math.Sqrt(v2(0) ^ 2 + v2(1) ^ 2 + v2(2) ^ 2)
        dir1 = {v1(0) / ll1, v1(1) / ll1, v1(2) / ll1}
        dir2 = {v2(0) / ll2, v2(1) / ll2, v2(2) / ll2}
        ' The cross product of two unit vectors has length sin of the angle between them, so dir3
        ' is a unit normal only when v1 and v2 are perpendicular.
        dir3 = crossproduct3D(dir1, dir2)

        ' Copies the perimeter and sums the coordinates for the centroid. For example, (0,0,0),
        ' (4,0,0), (4,2,0), (0,2,0) give xc=2, yc=1, zc=0.
        ReDim xp(perimeter.Count - 1), yp(perimeter.Count - 1), zp(perimeter.Count - 1)
        For i = 0 To perimeter.Count - 1
            xp(i) = perimeter(i).x
            yp(i) = perimeter(i).y
            zp(i) = perimeter(i).z
            xc += xp(i)
            yc += yp(i)
            zc += zp(i)
        Next
        xc /= perimeter.Count
        yc /= perimeter.Count
        zc /= perimeter.Count
        Dim xp3, yp3, zp3 As Double
        ' The plane needs three points that are not on one line. The loop keeps edge 0-1 and takes
        ' the first vertex k whose offset from vertex 0 is not parallel to that edge. If no vertex
        ' qualifies, xp3, yp3, zp3 stay at the origin.
        For k = 2 To xp.GetUpperBound(0)
            Dim v11() = {xp(1) - xp(0), yp(1) - yp(0), zp(1) - zp(0)}
            Dim v22() = {xp(k) - xp(0), yp(k) - yp(0), zp(k) - zp(0)}
            If Colinear(v11, v22) = False Then
                xp3 = xp(k)
                yp3 = yp(k)
                zp3 = zp(k)
                Exit For
            End If
        Next
        WallPlane = New FEplane3D(xp(0), yp(0), zp(0), xp(1), yp(1), zp(1), xp3, yp3, zp3)
        ' The local triangles must exist before ConstructModel, because withinperimeter tests
        ' against them.
        createLocTriangles()

    End Sub
    ''' <summary>
    ''' Rebuilds perimeter nodes with id 0 and 0 dofs from the stored coordinate arrays.
    ''' </summary>
    Public Function getPerimeter() As List(Of FEnode3D)
        getPerimeter = New List(Of FEnode3D)
        For i = 0 To xp.Count - 1
            getPerimeter.Add(New FEnode3D(0, xp(i), yp(i), zp(i), 0))
        Next
    End Function
    ''' <summary>
    ''' Builds an orthotropic slab from a plate property set. It repeats the geometry steps of the
    ''' isotropic constructor but sets isotropic to False.
    ''' </summary>
    Friend Sub New(ByRef tag As String, ByRef perimeter As List(Of FEnode3D), ByRef h As Double, ByRef plateproperties As MOD_Walls.Plate3Dproperties, ByRef meshrefinement As Double, ByRef isActive() As Boolean, ByRef embededinsoil As Boolean, ByRef v1() As Double, ByRef v2() As Double)
        Me.tag = tag
        Me.MeshRefinement = meshrefinement
        Me.h = h
        Me.E = plateproperties.E1
        Me.v = plateproperties.v
        Me.A1 = plateproperties.A1
        Me.A2 = plateproperties.A2
        ' Keeps A12 at least 1% of A2. For example, A2=2000 and A12=5 give max(5, 20) = 20.
        Me.A12 = Math.Max(plateproperties.A12, 0.01 * plateproperties.A2)
        Me.A13 = plateproperties.A13
        Me.A23 = plateproperties.A23

        Me.I1 = plateproperties.I1
        Me.I2 = plateproperties.I2
        Me.I12 = plateproperties.I12

        ' Floors v12 at 0.001, so a zero input is written as 0.001.
        Me.v12 = Math.Max(plateproperties.v12, 0.001)
        ' The property set's gamma becomes rho, which is later used both as element mass and as
        ' the self-weight area load.
        Me.rho = plateproperties.gamma
        Me.isotropic = False

        Me.isActive = isActive
        Me.EmbededInSoil = embededinsoil
        If embededinsoil Then Me.ConnectionSoil = New ConnectionShellToSoil(Me.tag, 1)
        Dim ll1 = Math.Sqrt(v1(0) ^ 2 + v1(1) ^ 2 + v1(2) ^ 2)
        Dim ll2 = Math.Sqrt(v2(0) ^ 2 + v2(1) ^ 2 + v2(2) ^ 2)
        dir1 = {v1(0) / ll1, v1(1) / ll1, v1(2) / ll1}
        dir2 = {v2(0) / ll2, v2(1) / ll2, v2(2) / ll2}
        dir3 = crossproduct3D(dir1, dir2)

        ReDim xp(perimeter.Count - 1), yp(perimeter.Count - 1), zp(perimeter.Count - 1)
        For i = 0 To perimeter.Count - 1
            xp(i) = perimeter(i).x
            yp(i) = perimeter(i).y
            zp(i) = perimeter(i).z
            xc += xp(i)
            yc += yp(i)
            zc += zp(i)
        Next
        xc /= perimeter.Count
        yc /= perimeter.Count
        zc /= perimeter.Count
        Dim xp3, yp3, zp3 As Double
        For k = 2 To xp.GetUpperBound(0)
            Dim v11() = {xp(1) - xp(0), yp(1) - yp(0), zp(1) - zp(0)}
            Dim v22() = {xp(k) - xp(0), yp(k) - yp(0), zp(k) - zp(0)}
            If Colinear(v11, v22) = False Then
                xp3 = xp(k)
                yp3 = yp(k)
                zp3 = zp(k)
                Exit For
            End If
        Next
        WallPlane = New FEplane3D(xp(0), yp(0), zp(0), xp(1), yp(1), zp(1), xp3, yp3, zp3)
        createLocTriangles()

    End Sub
    ''' <summary>
    ''' Switches the soil connection to type 2 with the given interface region. ConnectionSoil
    ''' exists only for embedded slabs, so this must only be called on those.
    ''' </summary>
    Public Sub Use_R_soil_interface(ByRef InterfaceRegionName As String)
        Me.ConnectionSoil.InterfaceRegionName = InterfaceRegionName
        Me.ConnectionSoil.connectionType = 2
    End Sub
    ''' <summary>
    ''' Tests for an exact zero cross product. Vectors that are nearly parallel but give a small
    ''' nonzero result through rounding count as not colinear.
    ''' </summary>
    Public Function Colinear(ByRef v1() As Double, ByRef v2() As Double) As Boolean
        Dim v3() = crossproduct3D(v1, v2)
        If v3(0) = 0 And v3(1) = 0 And v3(2) = 0 Then Return True Else Return False
    End Function
    ''' <summary>
    ''' Rebuilds meshTriangles from the perimeter: one triangle for 3 vertices, two for 4 vertices,
    ''' otherwise a Gmsh surface mesh.
    ''' </summary>
    Public Sub createLocTriangles()
        Me.meshTriangles.Clear()
        ' A four-vertex perimeter is split along diagonal 0-2 into triangles (0,1,2) and (0,2,3).
        If xp.GetUpperBound(0) = 3 Then
            Me.meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, xp(0), yp(0), zp(0)), New surfacePoint(0, xp(1), yp(1), zp(1)), New surfacePoint(0, xp(2), yp(2), zp(2))))
            Me.meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, xp(0), yp(0), zp(0)), New surfacePoint(0, xp(2), yp(2), zp(2)), New surfacePoint(0, xp(3), yp(3), zp(3))))
        ElseIf xp.GetUpperBound(0) = 2 Then
            Me.meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, xp(0), yp(0), zp(0)), New surfacePoint(0, xp(1), yp(1), zp(1)), New surfacePoint(0, xp(2), yp(2), zp(2))))
        Else
            ' Polygons with more than four vertices are meshed in Gmsh. The geometry is written as
            ' MeshInput.geo in GMSH3Ddirectory, meshed with first-order elements, and its linear
            ' triangles are read back.
            Dim gmshmesh As New Gmsh3D
            gmshmesh.addplanarSurfaceMultiPoints(xp, yp, zp)
            gmshmesh.outMesh2Dsurfaces(GMSH3Ddirectory & "\MeshInput.geo")
            gmshmesh.meshorder = 1
            gmshmesh.rungmsh3D(GMSH3Ddirectory)
            gmshmesh.ReadMesh(GMSH3Ddirectory)
            For i = 0 To gmshmesh.TriangleLinearElements.Count - 1
                Me.meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, gmshmesh.TriangleLinearElements(i).N1.x, gmshmesh.TriangleLinearElements(i).N1.y, gmshmesh.TriangleLinearElements(i).N1.z),
                                                            New surfacePoint(0, gmshmesh.TriangleLinearElements(i).N2.x, gmshmesh.TriangleLinearElements(i).N2.y, gmshmesh.TriangleLinearElements(i).N2.z),
                                                            New surfacePoint(0, gmshmesh.TriangleLinearElements(i).N3.x, gmshmesh.TriangleLinearElements(i).N3.y, gmshmesh.TriangleLinearElements(i).N3.z)))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Loads are only embedded in the mesh if added before addMesh, and only bound to nodes or
    ''' elements if added before ConstructModel.
    ''' </summary>
    Public Sub AddAreaLoad(ByRef areaload As FEslabAreaload3D)
        Me.arealoads.Add(areaload)
    End Sub
    Public Sub AddLineLoad(ByRef lineload As FEslabLineLoad3D)
        Me.Lineloads.Add(lineload)
    End Sub
    Public Sub AddPointLoad(ByRef pointload As FEpointload3D)
        Me.Pointloads.Add(pointload)
    End Sub

    ''' <summary>
    ''' Creates the connection with this slab's tag first and the other shell's tag second, with
    ''' three translational and three rotational stiffnesses. ConstructInterfaces later resolves the
    ''' second tag.
    ''' </summary>
    Public Sub addSlabToSlabConnection(ByRef shelltag As String, ByRef connectionType As Integer, ByRef kx As Double, ByRef ky As Double, ByRef kz As Double, ByRef krx As Double, ByRef kry As Double, ByRef krz As Double)
        Me.ShelltoShellConnections.Add(New ConnectionShellToShell(Me.tag, shelltag, kx, ky, kz, krx, kry, krz))
    End Sub
    ''' <summary>
    ''' Like the shell connection, but to a volume component with translational stiffnesses only;
    ''' ConstructInterfaces resolves volumetag.
    ''' </summary>
    Public Sub addSlabToVolumeConnection(ByRef volumetag As String, ByRef connectionType As Integer, ByRef kx As Double, ByRef ky As Double, ByRef kz As Double)
        Me.ShelltoVolumeConnections.Add(New ConnectionShellToVolume(Me.tag, volumetag, kx, ky, kz))
    End Sub
    ''' <summary>
    ''' Rotates a four-vertex perimeter so the last vertex comes first; vertices A,B,C,D become
    ''' D,A,B,C. Other vertex counts reuse the same arrays, so the order is unchanged.
    ''' </summary>
    Public Sub renumberSurfaceMeshOrder()
        Me.renumberMeshorder = True
        If xp.GetUpperBound(0) = 3 Then
            xp_rev = {xp(3), xp(0), xp(1), xp(2)}
            yp_rev = {yp(3), yp(0), yp(1), yp(2)}
            zp_rev = {zp(3), zp(0), zp(1), zp(2)}
        Else
            xp_rev = xp
            yp_rev = yp
            zp_rev = zp
        End If
    End Sub
    ''' <summary>
    ''' Stores the geometry but sets HasModifiedGeometry to False, so ConstructModifiedGeometry
    ''' skips it after this call.
    ''' </summary>
    Public Sub EnableModifiedGeometry(ByRef ModifiedGeom As postConGeom)
        Me.HasModifiedGeometry = False   'not used fro meshing
        Me.ModifiedGeometry = ModifiedGeom
    End Sub
    ''' <summary>
    ''' Adds the slab outline to the shared mesh, then the geometry of each point, line and area
    ''' load and each hole, so mesh nodes fall on them. It then adds refinement fields.
    ''' </summary>
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)
        If renumberMeshorder Then
            mesh3d.addplanarSurfaceMultiPoints(xp_rev, yp_rev, zp_rev)
        Else
            mesh3d.addplanarSurfaceMultiPoints(xp, yp, zp)
        End If

        For i = 0 To Pointloads.Count - 1
            Pointloads(i).addMesh(mesh3d)
        Next
        For i = 0 To Lineloads.Count - 1
            Lineloads(i).addMesh(mesh3d)
        Next
        For i = 0 To arealoads.Count - 1
            arealoads(i).addMesh(mesh3d)
        Next
        For i = 0 To SlabHoles.Count - 1
            SlabHoles(i).addMesh(mesh3d)
        Next
        'put a refinement box around the perimeter
        If mesh3d.lsoil > Me.MeshRefinement Then

            For i = 0 To xp.GetUpperBound(0) - 1
                mesh3d.meshEdgeFields.Add(New MeshFieldedge3D(mesh3d.meshEdgeFields.Count + 1, Math.Min(xp(i), xp(i + 1)), Math.Min(yp(i), yp(i + 1)), Math.Min(zp(i), zp(i + 1)), Math.Max(xp(i), xp(i + 1)), Math.Max(yp(i), yp(i + 1)), Math.Max(zp(i), zp(i + 1)), Me.MeshRefinement, mesh3d.lsoil, 2 * Me.MeshRefinement, 3 * mesh3d.lsoil))
            Next

            ' Closing edge from the last vertex back to vertex 0, which the loop above does not
            ' cover.
            mesh3d.meshEdgeFields.Add(New MeshFieldedge3D(mesh3d.meshEdgeFields.Count + 1, Math.Min(xp(xp.GetUpperBound(0)), xp(0)), Math.Min(yp(yp.GetUpperBound(0)), yp(0)), Math.Min(zp(zp.GetUpperBound(0)), zp(0)), Math.Max(xp(xp.GetUpperBound(0)), xp(0)), Math.Max(yp(yp.GetUpperBound(0)), yp(0)), Math.Max(zp(zp.GetUpperBound(0)), zp(0)), Me.MeshRefinement, mesh3d.lsoil, 2 * Me.MeshRefinement, 3 * mesh3d.lsoil))

            ' Quadrilateral slabs also get fields along both diagonals, 0-2 and 1-3.
            If xp.GetUpperBound(0) = 3 Then
                mesh3d.meshEdgeFields.Add(New MeshFieldedge3D(mesh3d.meshEdgeFields.Count + 1, Math.Min(xp(0), xp(2)), Math.Min(yp(0), yp(2)), Math.Min(zp(0), zp(2)), Math.Max(xp(0), xp(2)), Math.Max(yp(0), yp(2)), Math.Max(zp(0), zp(2)), Me.MeshRefinement, mesh3d.lsoil, 2 * Me.MeshRefinement, 3 * mesh3d.lsoil))
                mesh3d.meshEdgeFields.Add(New MeshFieldedge3D(mesh3d.meshEdgeFields.Count + 1, Math.Min(xp(1), xp(3)), Math.Min(yp(1), yp(3)), Math.Min(zp(1), zp(3)), Math.Max(xp(1), xp(3)), Math.Max(yp(1), yp(3)), Math.Max(zp(1), zp(3)), Me.MeshRefinement, mesh3d.lsoil, 2 * Me.MeshRefinement, 3 * mesh3d.lsoil))
            End If

        End If
    End Sub
    ''' <summary>
    ''' Embedded slabs look up their soil interface among the system's soil nodes and interface
    ''' groups; other slabs do nothing.
    ''' </summary>
    Friend Sub locateSoilInterface(ByRef system As systematicFEMmodel3D)
        If EmbededInSoil Then
            ConnectionSoil.locateSoilInterface(Me, system.soilNodes, system.interfacegroups)
        End If
    End Sub
    ''' <summary>
    ''' Takes slab nodes and elements from a mesh built with quadratic triangles. NodeId and EleId
    ''' are shared counters passed by reference, so the caller sees them advanced. Nodes must
    ''' already hold exactly NodeId nodes in id order, because verifyElement reads Nodes(id-1).
    ''' </summary>
    Public Sub ConstructModel(ByRef mesh3D As Gmsh3D, ByRef Nodes As List(Of FEnode3D), ByRef NodeId As Integer, ByRef EleId As Integer, ByRef geotol As Double)
        'temporary data storage
        'check which nodes are inside plane and perimeter
        Dim SlabMeshBinary(mesh3D.nodes.Count - 1) As Integer

        ' Nodes first, so SlabMeshBinary maps mesh node positions to slab ids before any element
        ' is built.
        constructNodes(SlabMeshBinary, mesh3D, NodeId, geotol)
        ' Appended after numbering, so slab node ids keep matching their positions in Nodes.
        For i = 0 To slabNodes.Count - 1
            Nodes.Add(slabNodes(i))
        Next
        For i = 0 To mesh3D.TriangleQuadElements.Count - 1
            ' Elements are selected by their centroid. A quadratic triangle belongs to the slab
            ' when its centroid lies in WallPlane and inside the local perimeter triangles.
            If WallPlane.IsInPlane(mesh3D.TriangleQuadElements(i).xc, mesh3D.TriangleQuadElements(i).yc, mesh3D.TriangleQuadElements(i).zc) AndAlso withinperimeter(mesh3D.TriangleQuadElements(i).xc, mesh3D.TriangleQuadElements(i).yc, mesh3D.TriangleQuadElements(i).zc) Then
                ' Splits the 6-node triangle into four linear ones. With corner nodes N1-N3 and
                ' mid-side nodes N4 (N1-N2), N5 (N2-N3) and N6 (N3-N1), this first piece is the
                ' corner triangle at N1.
                slabElements.Add(New FElinearTriangle3D(mesh3D.TriangleQuadElements(i).N1.copyme, mesh3D.TriangleQuadElements(i).N4.copyme, mesh3D.TriangleQuadElements(i).N6.copyme, dir3))
                ' Replaces mesh ids with slab ids. If NodeId was 100 when mesh node 5 (index 4)
                ' was accepted, SlabMeshBinary(4)=100, and the element node gets 101, which
                ' matches the id that constructNodes gave it.
                slabElements(slabElements.Count - 1).N1.id = SlabMeshBinary(slabElements(slabElements.Count - 1).N1.id - 1) + 1
                slabElements(slabElements.Count - 1).N2.id = SlabMeshBinary(slabElements(slabElements.Count - 1).N2.id - 1) + 1
                slabElements(slabElements.Count - 1).N3.id = SlabMeshBinary(slabElements(slabElements.Count - 1).N3.id - 1) + 1
                slabElements(slabElements.Count - 1).eleId = EleId + 1
                ' Every sub-triangle carries the slab's rho as its mass.
                slabElements(slabElements.Count - 1).mass = rho

                EleId = EleId + 1
                ' Checks right after numbering that the remapped ids point to nodes with identical
                ' coordinates.
                Me.verifyElement(slabElements(slabElements.Count - 1), Nodes)

                ' Corner triangle at N2.
                slabElements.Add(New FElinearTriangle3D(mesh3D.TriangleQuadElements(i).N4.copyme, mesh3D.TriangleQuadElements(i).N2.copyme, mesh3D.TriangleQuadElements(i).N5.copyme, dir3))
                slabElements(slabElements.Count - 1).N1.id = SlabMeshBinary(slabElements(slabElements.Count - 1).N1.id - 1) + 1
                slabElements(slabElements.Count - 1).N2.id = SlabMeshBinary(slabElements(slabElements.Count - 1).N2.id - 1) + 1
                slabElements(slabElements.Count - 1).N3.id = SlabMeshBinary(slabElements(slabElements.Count - 1).N3.id - 1) + 1
                slabElements(slabElements.Count - 1).eleId = EleId + 1
                slabElements(slabElements.Count - 1).mass = rho
                EleId = EleId + 1
                Me.verifyElement(slabElements(slabElements.Count - 1), Nodes)

                ' Centre triangle built only from the three mid-side nodes.
                slabElements.Add(New FElinearTriangle3D(mesh3D.TriangleQuadElements(i).N4.copyme, mesh3D.TriangleQuadElements(i).N5.copyme, mesh3D.TriangleQuadElements(i).N6.copyme, dir3))
                slabElements(slabElements.Count - 1).N1.id = SlabMeshBinary(slabElements(slabElements.Count - 1).N1.id - 1) + 1
                slabElements(slabElements.Count - 1).N2.id = SlabMeshBinary(slabElements(slabElements.Count - 1).N2.id - 1) + 1
                slabElements(slabElements.Count - 1).N3.id = SlabMeshBinary(slabElements(slabElements.Count - 1).N3.id - 1) + 1
                slabElements(slabElements.Count - 1).eleId = EleId + 1
                slabElements(slabElements.Count - 1).mass = rho
                EleId = EleId + 1
                Me.verifyElement(slabElements(slabElements.Count - 1), Nodes)

                ' Corner triangle at N3; the four pieces together cover the parent triangle.
                slabElements.Add(New FElinearTriangle3D(mesh3D.TriangleQuadElements(i).N5.copyme, mesh3D.TriangleQuadElements(i).N3.copyme, mesh3D.TriangleQuadElements(i).N6.copyme, dir3))
                slabElements(slabElements.Count - 1).N1.id = SlabMeshBinary(slabElements(slabElements.Count - 1).N1.id - 1) + 1
                slabElements(slabElements.Count - 1).N2.id = SlabMeshBinary(slabElements(slabElements.Count - 1).N2.id - 1) + 1
                slabElements(slabElements.Count - 1).N3.id = SlabMeshBinary(slabElements(slabElements.Count - 1).N3.id - 1) + 1
                slabElements(slabElements.Count - 1).eleId = EleId + 1
                slabElements(slabElements.Count - 1).mass = rho
                EleId = EleId + 1
                Me.verifyElement(slabElements(slabElements.Count - 1), Nodes)
            End If
        Next

        ' The soil interface is built after the slab elements, so its element ids continue from
        ' the updated EleId.
        If EmbededInSoil Then
            ConnectionSoil.CreateInterface(Me, EleId)
        End If
        'pointloads
        For i = 0 To Pointloads.Count - 1
            ' Loads are bound only after all slab nodes and elements exist, since they search
            ' those lists.
            Pointloads(i).FindNode(slabNodes)
        Next
        'line load
        For i = 0 To Lineloads.Count - 1
            Lineloads(i).FindSlabNodes(slabNodes)
        Next
        'area
        For i = 0 To arealoads.Count - 1
            arealoads(i).FindSlabElements(slabElements)
        Next

    End Sub
    ''' <summary>
    ''' Compares each element node's coordinates exactly with Nodes(id-1) and shows a message box
    ''' for each mismatching coordinate. It relies on global ids starting at 1 with no gaps.
    ''' </summary>
    Public Sub verifyElement(ByRef tt As FElinearTriangle3D, ByRef Nodes As List(Of FEnode3D))
        If tt.N1.x <> Nodes(tt.N1.id - 1).x Then MsgBox("gg")
        If tt.N1.y <> Nodes(tt.N1.id - 1).y Then MsgBox("gg")
        If tt.N1.z <> Nodes(tt.N1.id - 1).z Then MsgBox("gg")
        If tt.N2.x <> Nodes(tt.N2.id - 1).x Then MsgBox("gg")
        If tt.N2.y <> Nodes(tt.N2.id - 1).y Then MsgBox("gg")
        If tt.N2.z <> Nodes(tt.N2.id - 1).z Then MsgBox("gg")
        If tt.N3.x <> Nodes(tt.N3.id - 1).x Then MsgBox("gg")
        If tt.N3.y <> Nodes(tt.N3.id - 1).y Then MsgBox("gg")
        If tt.N3.z <> Nodes(tt.N3.id - 1).z Then MsgBox("gg")
    End Sub
    ''' <summary>
    ''' Creates a slab node for every shared-mesh node that lies in the plane and inside the
    ''' perimeter, with ids NodeId+1, NodeId+2 and so on, in mesh order.
    ''' </summary>
    Public Sub constructNodes(ByRef SlabMeshBinary() As Integer, ByRef mesh3D As Gmsh3D, ByRef NodeId As Integer, ByRef geotol As Double)
        'temporary data storage
        'check which nodes are inside plane and perimeter
        For i = 0 To SlabMeshBinary.GetUpperBound(0)
            ' -100 marks mesh nodes outside the slab; elements taken by ConstructModel should only
            ' reference accepted nodes.
            SlabMeshBinary(i) = -100
        Next
        For i = 0 To mesh3D.nodes.Count - 1
            If WallPlane.IsInPlane(mesh3D.nodes(i).x, mesh3D.nodes(i).y, mesh3D.nodes(i).z) AndAlso withinperimeter(mesh3D.nodes(i).x, mesh3D.nodes(i).y, mesh3D.nodes(i).z) Then
                slabNodes.Add(New FEnode3D(NodeId + 1, mesh3D.nodes(i).x, mesh3D.nodes(i).y, mesh3D.nodes(i).z, 6))
                ' Stores the counter before incrementing, so the slab id equals the stored value
                ' plus 1, which ConstructModel adds back.
                SlabMeshBinary(i) = NodeId   'temporarily store global NodeId  with respect to mesh
                NodeId = NodeId + 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds shell, volume and spring connections. Other components are looked up by tag in
    ''' System, so they must already be constructed; eleid is shared and advanced by each call.
    ''' </summary>
    Friend Sub ConstructInterfaces(ByRef System As systematicFEMmodel3D, ByRef eleid As Integer)
        For i = 0 To ShelltoShellConnections.Count - 1
            ShelltoShellConnections(i).createInterface(Me, System.getComponent(ShelltoShellConnections(i).ShellTag2), eleid)
        Next
        For i = 0 To ShelltoVolumeConnections.Count - 1
            ShelltoVolumeConnections(i).createInterface(Me, System.getComponent(ShelltoVolumeConnections(i).volumeTag), eleid)
        Next
        For i = 0 To shellToSpringConnections.Count - 1
            shellToSpringConnections(i).createInterface(Me, System, eleid)
        Next
    End Sub

    ''' <summary>
    ''' Returns True when any local perimeter triangle contains the point. With Gmsh triangles this
    ''' also handles polygons that are not convex.
    ''' </summary>
    Public Function withinperimeter(ByVal xo As Double, yo As Double, zo As Double) As Boolean
        For i = 0 To meshTriangles.Count - 1
            If meshTriangles(i).withinTriangle(xo, yo, zo) = True Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns the z component of the cross product of two planar vectors; the arguments are
    ''' late-bound and must expose x and y.
    ''' </summary>
    Public Function cross2D(ByVal u, ByVal v)
        Return u.x * v.y - u.y * v.x
    End Function
    ''' <summary>
    ''' Returns the first slab node within 0.0001 of the point in each coordinate, with a message
    ''' box when none matches.
    ''' </summary>
    Public Function getNode(ByRef x As Double, ByRef y As Double, ByRef z As Double)
        For i = 0 To slabNodes.Count - 1
            If Math.Abs(slabNodes(i).x - x) <= 0.0001 AndAlso Math.Abs(slabNodes(i).y - y) <= 0.0001 AndAlso Math.Abs(slabNodes(i).z - z) <= 0.0001 Then Return slabNodes(i)
        Next
        MsgBox("node not found (wall plate element)!!!")
        Return -1
    End Function
    ''' <summary>
    ''' Sets per-stage Active flags on elements and nodes. It must run after ConstructModel, and
    ''' isActive must cover stages 0 to nstages.
    ''' </summary>
    Public Sub defineActivity(ByRef nstages As Integer)
        'first set activity for elements within slab holes
        For j = 0 To slabNodes.Count - 1
            ' ReDim gives nstages+1 entries, all False, so stages where the slab is inactive leave
            ' every element and node inactive.
            ReDim slabNodes(j).Active(nstages)
        Next
        For j = 0 To slabElements.Count - 1
            ReDim slabElements(j).Active(nstages)
        Next
        For i = 0 To nstages
            If isActive(i) Then
                For j = 0 To slabElements.Count - 1
                    slabElements(j).Active(i) = True

                    ' An element is switched off as soon as it finds the first hole that is active
                    ' at this stage and contains its centroid.
                    For k = 0 To SlabHoles.Count - 1
                        If SlabHoles(k).isactive(i) Then
                            If SlabHoles(k).InPolygon(Me.slabElements(j).xc, Me.slabElements(j).yc, Me.slabElements(j).zc) Then
                                slabElements(j).Active(i) = False
                                Exit For
                            End If
                        End If
                    Next

                Next
            End If
        Next
        ' A node is active at a stage only if at least one active element uses it, so nodes that
        ' only touch hole elements are switched off.
        For i = 0 To nstages
            If isActive(i) Then
                Dim nodeCounts = New Boolean(slabNodes.Count - 1) {}
                ' Local index is id minus the first slab id, relying on the consecutive numbering
                ' from constructNodes.
                Dim mi = slabNodes(0).id
                For j = 0 To slabElements.Count - 1
                    If slabElements(j).Active(i) = True Then
                        nodeCounts(slabElements(j).N1.id - mi) = True
                        nodeCounts(slabElements(j).N2.id - mi) = True
                        nodeCounts(slabElements(j).N3.id - mi) = True
                    End If
                Next
                For j = 0 To slabNodes.Count - 1
                    slabNodes(j).Active(i) = nodeCounts(j)
                Next
            End If
        Next

    End Sub
    ''' <summary>
    ''' Passes every slab node and both sets of soil contact nodes to the modified geometry when the
    ''' flag is set. The contact lists need ConnectionSoil.
    ''' </summary>
    Public Sub ConstructModifiedGeometry()
        If HasModifiedGeometry Then
            For i = 0 To slabNodes.Count - 1
                ModifiedGeometry.ModifyNode(slabNodes(i))
            Next
            For i = 0 To ConnectionSoil.ContactN1.Count - 1
                ModifiedGeometry.ModifyNode(ConnectionSoil.ContactN1(i))
            Next
            For i = 0 To ConnectionSoil.ContactN2.Count - 1
                ModifiedGeometry.ModifyNode(ConnectionSoil.ContactN2(i))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Spreads each element's area equally over its three nodes and sums per node. For example, a
    ''' node shared by two triangles of areas 0.6 and 0.3 gets 0.2 + 0.1 = 0.3.
    ''' </summary>
    Public Function getNodeAreaContribution() As Double()
        Dim ll(slabNodes.Count - 1) As Double
        For i = 0 To slabElements.Count - 1
            Dim ai = slabElements(i).area / 3
            ll(slabElements(i).N1.id - slabNodes(0).id) += ai
            ll(slabElements(i).N2.id - slabNodes(0).id) += ai
            ll(slabElements(i).N3.id - slabNodes(0).id) += ai
        Next
        Return ll
    End Function
    ''' <summary>
    ''' Writes each element with isotropic or orthotropic section data, then the soil interface
    ''' elements for embedded slabs.
    ''' </summary>
    Public Sub record(ByRef outputfile As StreamWriter)
        For i = 0 To slabElements.Count - 1
            If isotropic Then
                slabElements(i).record(outputfile, E, h, v, dir1, dir2)
            Else
                slabElements(i).recordOtho(outputfile, E, A1, A2, A12, A13, A23, v, v12, I1, I2, I12, dir1, dir2)
            End If
        Next
        If EmbededInSoil Then
            ConnectionSoil.record(outputfile)
        End If
    End Sub
    ''' <summary>
    ''' Writes the connection elements built by ConstructInterfaces, in the order shell, volume,
    ''' spring.
    ''' </summary>
    Public Sub recordInterfaces(ByRef outputfile As StreamWriter)
        For i = 0 To ShelltoShellConnections.Count - 1
            ShelltoShellConnections(i).record(outputfile)
        Next
        For i = 0 To ShelltoVolumeConnections.Count - 1
            ShelltoVolumeConnections(i).record(outputfile)
        Next
        For i = 0 To shellToSpringConnections.Count - 1
            shellToSpringConnections(i).record(outputfile)
        Next
    End Sub
    ''' <summary>
    ''' Writes one stage's commands. When the structure is disabled or the slab is inactive, every
    ''' element and node is deactivated. Otherwise only the hole-related elements and nodes are
    ''' deactivated, and active elements receive self weight.
    ''' </summary>
    Public Sub recordStage(ByRef outputfile As StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        If disablestruct = True Or isActive(stg) = False Then
            For i = 0 To slabElements.Count - 1
                outputfile.WriteLine("EleDeactivate " & slabElements(i).eleId)
            Next
            For i = 0 To slabNodes.Count - 1
                outputfile.WriteLine("NodeDeactivate " & slabNodes(i).id)
            Next
        Else
            'deactivate elements and slab nodes inside hole
            For i = 0 To slabElements.Count - 1
                If slabElements(i).Active(stg) = False Then
                    outputfile.WriteLine("EleDeactivate " & slabElements(i).eleId)
                End If
            Next
            For i = 0 To slabNodes.Count - 1
                If slabNodes(i).Active(stg) = False Then
                    outputfile.WriteLine("NodeDeactivate " & slabNodes(i).id)
                End If
            Next
            ' Self weight goes in as an area load of -rho in the third global direction, so rho
            ' must already be a weight per unit area.
            For i = 0 To slabElements.Count - 1
                If slabElements(i).Active(stg) Then
                    slabElements(i).recordAreaLoad(outputfile, 0.0, 0.0, -rho, 0.0, 0.0, 0.0)
                End If
            Next
        End If
        ' Connections receive a flag that is True when the structure is enabled and the slab is
        ' active at this stage.
        If EmbededInSoil Then
            ConnectionSoil.recordStage(outputfile, stg, disablestruct = False And isActive(stg))
        End If
        For i = 0 To ShelltoShellConnections.Count - 1
            ShelltoShellConnections(i).recordStage(stg, outputfile, disablestruct = False And isActive(stg))
        Next
        For i = 0 To ShelltoVolumeConnections.Count - 1
            ShelltoVolumeConnections(i).recordStage(stg, outputfile, disablestruct = False And isActive(stg))
        Next
        For i = 0 To shellToSpringConnections.Count - 1
            shellToSpringConnections(i).recordStage(outputfile, stg, disablestruct = False And isActive(stg))
        Next
        ' Loads receive the opposite flag: True when the structure is disabled or the slab is
        ' inactive.
        For i = 0 To Pointloads.Count - 1
            Pointloads(i).record(outputfile, stg, disablestruct Or isActive(stg) = False)
        Next
        For i = 0 To Lineloads.Count - 1
            Lineloads(i).record(outputfile, stg, disablestruct Or isActive(stg) = False)
        Next
        For i = 0 To arealoads.Count - 1
            arealoads(i).record(outputfile, stg, disablestruct Or isActive(stg) = False)
        Next
        'imposed displ
        If IsNothing(Me.ImposedDisplacementField) = False Then
            If disablestruct = False And ImposedDisplacementField.IsActive(stg) Then
                For i = 0 To Me.ConnectionSoil.ContactN1.Count - 1
                    If ConnectionSoil.ContactN1(i).Active(stg) Then ImposedDisplacementField.record(outputfile, stg, ConnectionSoil.ContactN1(i).id, ConnectionSoil.ContactN1(i).x, ConnectionSoil.ContactN1(i).y, ConnectionSoil.ContactN1(i).z)
                Next
            End If
        End If
        'get areaload
        outputfile.WriteLine("//*// Area mesh load from wall  " & Me.tag)
        For i = 0 To Me.arealoads_meshless.Count - 1
            arealoads_meshless(i).record(outputfile, stg, disablestruct Or isActive(stg) = False)
        Next
    End Sub
    ''' <summary>
    ''' Writes slab nodes with coordinates and shell elements with E, v and h in OpenSees form.
    ''' Embedded slabs also get zeroLength springs over all six directions with fixed material tags.
    ''' </summary>
    Public Sub recordopensees(ByRef outputfile As StreamWriter, ByRef stg As Integer)
        For i = 0 To slabNodes.Count - 1
            outputfile.WriteLine("node " & slabNodes(i).id & " " & slabNodes(i).x & " " & slabNodes(i).y & " " & slabNodes(i).z)
        Next
        For i = 0 To slabElements.Count - 1
            slabElements(i).recordOpensees(outputfile, E, v, h)
        Next
        If EmbededInSoil Then
            For i = 0 To ConnectionSoil.springElements.Count - 1
                outputfile.WriteLine(" element zeroLength " & ConnectionSoil.springElements(i).eleid & " " & ConnectionSoil.springElements(i).nodei.id & " " & ConnectionSoil.springElements(i).nodej.id & " -mat 5000001 5000002 5000003 5000004 5000005 5000006  -dir 1 2 3 4 5 6")
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes area loads for OpenSees, marked off when the slab is inactive at the stage.
    ''' </summary>
    Public Sub recordLoadsOpensees(ByRef outputfile As StreamWriter, ByRef stg As Integer)
        For i = 0 To arealoads.Count - 1
            arealoads(i).recordOpensees(outputfile, stg, isActive(stg) = False)
        Next
    End Sub
    ''' <summary>
    ''' Reads this stage's element results from the solver output file.
    ''' </summary>
    Public Sub Import(ByRef stg As Integer)
        ImportStress(stg)
    End Sub

    ''' <summary>
    ''' Reads element results from an in-memory table where row eleId-1 holds eight values for each
    ''' of four result points in columns 1 to 32. Column 0 is not read and no sign is changed.
    ''' </summary>
    Public Sub Import(ByRef stresses As Double(,), ByRef stg As Integer)
        If slabElements.Count = 0 Then Exit Sub
        For i = 0 To slabElements.Count - 1
            slabElements(i).S11g(0) = stresses(slabElements(i).eleId - 1, 1)
            slabElements(i).S22g(0) = stresses(slabElements(i).eleId - 1, 2)
            slabElements(i).S12g(0) = stresses(slabElements(i).eleId - 1, 3)
            slabElements(i).M11g(0) = stresses(slabElements(i).eleId - 1, 4)
            slabElements(i).M22g(0) = stresses(slabElements(i).eleId - 1, 5)
            slabElements(i).M12g(0) = stresses(slabElements(i).eleId - 1, 6)
            slabElements(i).Q1g(0) = stresses(slabElements(i).eleId - 1, 7)
            slabElements(i).Q2g(0) = stresses(slabElements(i).eleId - 1, 8)

            slabElements(i).S11g(1) = stresses(slabElements(i).eleId - 1, 9)
            slabElements(i).S22g(1) = stresses(slabElements(i).eleId - 1, 10)
            slabElements(i).S12g(1) = stresses(slabElements(i).eleId - 1, 11)
            slabElements(i).M11g(1) = stresses(slabElements(i).eleId - 1, 12)
            slabElements(i).M22g(1) = stresses(slabElements(i).eleId - 1, 13)
            slabElements(i).M12g(1) = stresses(slabElements(i).eleId - 1, 14)
            slabElements(i).Q1g(1) = stresses(slabElements(i).eleId - 1, 15)
            slabElements(i).Q2g(1) = stresses(slabElements(i).eleId - 1, 16)

            slabElements(i).S11g(2) = stresses(slabElements(i).eleId - 1, 17)
            slabElements(i).S22g(2) = stresses(slabElements(i).eleId - 1, 18)
            slabElements(i).S12g(2) = stresses(slabElements(i).eleId - 1, 19)
            slabElements(i).M11g(2) = stresses(slabElements(i).eleId - 1, 20)
            slabElements(i).M22g(2) = stresses(slabElements(i).eleId - 1, 21)
            slabElements(i).M12g(2) = stresses(slabElements(i).eleId - 1, 22)
            slabElements(i).Q1g(2) = stresses(slabElements(i).eleId - 1, 23)
            slabElements(i).Q2g(2) = stresses(slabElements(i).eleId - 1, 24)

            slabElements(i).S11g(3) = stresses(slabElements(i).eleId - 1, 25)
            slabElements(i).S22g(3) = stresses(slabElements(i).eleId - 1, 26)
            slabElements(i).S12g(3) = stresses(slabElements(i).eleId - 1, 27)
            slabElements(i).M11g(3) = stresses(slabElements(i).eleId - 1, 28)
            slabElements(i).M22g(3) = stresses(slabElements(i).eleId - 1, 29)
            slabElements(i).M12g(3) = stresses(slabElements(i).eleId - 1, 30)
            slabElements(i).Q1g(3) = stresses(slabElements(i).eleId - 1, 31)
            slabElements(i).Q2g(3) = stresses(slabElements(i).eleId - 1, 32)
        Next
        ' Averages the element values to nodes before the spring connections read the same table.
        Me.SmoothingStresses()
        For i = 0 To shellToSpringConnections.Count - 1
            shellToSpringConnections(i).Import(stresses, stg)
        Next
    End Sub
    ''' <summary>
    ''' Reads OUTstress{stg+1}.txt, one line per element in eleId order starting with element 1. The
    ''' slab's elements must be contiguous in that file.
    ''' </summary>
    Public Sub ImportStress(ByRef stg As Integer)
        If slabElements.Count = 0 Then Exit Sub
        Dim pth As String
        pth = FEMsolutionsDirectory & "FEM3D/results/OUTstress" & stg + 1 & ".txt"
        Dim filereader As New System.IO.StreamReader(pth)
        'move to the beginning of slab elenets
        For i = 1 To slabElements(0).eleId - 1
            filereader.ReadLine()
        Next

        For i = 0 To slabElements.Count - 1
            Try
                ' Splits on spaces and tabs. The first token is ignored and tokens 1 to 32 hold
                ' four groups of s11, s22, s12, m11, m22, m12, q1, q2.
                Dim pmm() = filereader.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)

                '   @s11  @s22  @s12  @m11  @m22  @m12  @q1  @q2
                'node 1
                slabElements(i).S11g(0) = CDbl(pmm(1))
                slabElements(i).S22g(0) = CDbl(pmm(2))
                slabElements(i).S12g(0) = CDbl(pmm(3))
                ' M11 is stored with its sign flipped in all four groups, unlike the other seven
                ' quantities.
                slabElements(i).M11g(0) = -CDbl(pmm(4))
                slabElements(i).M22g(0) = CDbl(pmm(5))
                slabElements(i).M12g(0) = CDbl(pmm(6))
                slabElements(i).Q1g(0) = CDbl(pmm(7))
                slabElements(i).Q2g(0) = CDbl(pmm(8))
                'node 2
                slabElements(i).S11g(1) = CDbl(pmm(9))
                slabElements(i).S22g(1) = CDbl(pmm(10))
                slabElements(i).S12g(1) = CDbl(pmm(11))
                slabElements(i).M11g(1) = -CDbl(pmm(12))
                slabElements(i).M22g(1) = CDbl(pmm(13))
                slabElements(i).M12g(1) = CDbl(pmm(14))
                slabElements(i).Q1g(1) = CDbl(pmm(15))
                slabElements(i).Q2g(1) = CDbl(pmm(16))
                'node 3
                slabElements(i).S11g(2) = CDbl(pmm(17))
                slabElements(i).S22g(2) = CDbl(pmm(18))
                slabElements(i).S12g(2) = CDbl(pmm(19))
                slabElements(i).M11g(2) = -CDbl(pmm(20))
                slabElements(i).M22g(2) = CDbl(pmm(21))
                slabElements(i).M12g(2) = CDbl(pmm(22))
                slabElements(i).Q1g(2) = CDbl(pmm(23))
                slabElements(i).Q2g(2) = CDbl(pmm(24))
                'node 4
                slabElements(i).S11g(3) = CDbl(pmm(25))
                slabElements(i).S22g(3) = CDbl(pmm(26))
                slabElements(i).S12g(3) = CDbl(pmm(27))
                slabElements(i).M11g(3) = -CDbl(pmm(28))
                slabElements(i).M22g(3) = CDbl(pmm(29))
                slabElements(i).M12g(3) = CDbl(pmm(30))
                slabElements(i).Q1g(3) = CDbl(pmm(31))
                slabElements(i).Q2g(3) = CDbl(pmm(32))
            Catch ex As Exception

            End Try
        Next
        filereader.Close()
        Me.SmoothingStresses()
    End Sub
    ''' <summary>
    ''' Builds node values by averaging over the elements that share each node, then updates the min
    ''' and max.
    ''' </summary>
    Public Sub SmoothingStresses()
        Dim nodeCounts(slabNodes.Count - 1) As Integer
        Dim ni As Integer
        ' Resets the result arrays to one slot per slab node before accumulating.
        shellResults.redimResults(slabNodes.Count - 1)
        For i = 0 To slabElements.Count - 1
            ' Result slot 3 is added to N1, slot 2 to N2 and slot 1 to N3; slot 0 is not used
            ' here.
            ni = slabElements(i).N1.id - slabNodes(0).id
            shellResults.s11(ni) += slabElements(i).S11g(3)
            shellResults.s22(ni) += slabElements(i).S22g(3)
            shellResults.s12(ni) += slabElements(i).S12g(3)
            shellResults.m11(ni) += slabElements(i).M11g(3)
            shellResults.m22(ni) += slabElements(i).M22g(3)
            shellResults.m12(ni) += slabElements(i).M12g(3)
            shellResults.q1(ni) += slabElements(i).Q1g(3)
            shellResults.q2(ni) += slabElements(i).Q2g(3)
            nodeCounts(ni) += 1
            ni = slabElements(i).N2.id - slabNodes(0).id
            shellResults.s11(ni) += slabElements(i).S11g(2)
            shellResults.s22(ni) += slabElements(i).S22g(2)
            shellResults.s12(ni) += slabElements(i).S12g(2)
            shellResults.m11(ni) += slabElements(i).M11g(2)
            shellResults.m22(ni) += slabElements(i).M22g(2)
            shellResults.m12(ni) += slabElements(i).M12g(2)
            shellResults.q1(ni) += slabElements(i).Q1g(2)
            shellResults.q2(ni) += slabElements(i).Q2g(2)
            nodeCounts(ni) += 1
            ni = slabElements(i).N3.id - slabNodes(0).id
            shellResults.s11(ni) += slabElements(i).S11g(1)
            shellResults.s22(ni) += slabElements(i).S22g(1)
            shellResults.s12(ni) += slabElements(i).S12g(1)
            shellResults.m11(ni) += slabElements(i).M11g(1)
            shellResults.m22(ni) += slabElements(i).M22g(1)
            shellResults.m12(ni) += slabElements(i).M12g(1)
            shellResults.q1(ni) += slabElements(i).Q1g(1)
            shellResults.q2(ni) += slabElements(i).Q2g(1)
            nodeCounts(ni) += 1
        Next
        ' Divides by the number of contributing elements. For example, a node in three elements
        ' with s11 values 2, 4 and 6 gets 4.
        For i = 0 To slabNodes.Count - 1
            shellResults.s11(i) /= nodeCounts(i)
            shellResults.s22(i) /= nodeCounts(i)
            shellResults.s12(i) /= nodeCounts(i)
            shellResults.m11(i) /= nodeCounts(i)
            shellResults.m22(i) /= nodeCounts(i)
            shellResults.m12(i) /= nodeCounts(i)
            shellResults.q1(i) /= nodeCounts(i)
            shellResults.q2(i) /= nodeCounts(i)
        Next
        shellResults.CalculateMinMax()
        shellResults.CalculateMinMaxDisp(slabNodes)
    End Sub
    ''' <summary>
    ''' Reads OUTdisp{stg+1}.txt for this slab's nodes, then interpolates ux, uy and uz at each
    ''' query point p into dx, dy and dz.
    ''' </summary>
    Friend Sub ImportPointResults(ByRef stg As Integer, ByRef p() As MOD_NodeClass.NODE, ByRef dx() As Double, ByRef dy() As Double, ByRef dz() As Double)
        If slabNodes.Count = 0 Then Exit Sub
        Dim pth As String
        pth = FEMsolutionsDirectory & "FEM3D/results/OUTdisp" & stg + 1 & ".txt"
        Dim filereader As New System.IO.StreamReader(pth)
        'move to the beginning of slab elenets
        For i = 1 To slabNodes(0).id - 1
            filereader.ReadLine()
        Next
        Dim ux(slabNodes.Count - 1), uy(slabNodes.Count - 1), uz(slabNodes.Count - 1) As Double
        For i = 0 To slabNodes.Count - 1
            Try
                ' Tokens 1 to 3 are ux, uy and uz. A bad line leaves zeros for that node.
                Dim pmm() = filereader.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                ux(i) = CDbl(pmm(1))
                uy(i) = CDbl(pmm(2))
                uz(i) = CDbl(pmm(3))
            Catch ex As Exception

            End Try
        Next


        ' vals is a new zero array for each point, so a point outside every element gets zero
        ' displacement.
        For i = 0 To p.GetUpperBound(0)
            Dim vals(2) As Double
            getTriangleWithP(p(i).X, p(i).Y, p(i).Z, ux, uy, uz, vals)
            dx(i) = vals(0)
            dy(i) = vals(1)
            dz(i) = vals(2)
        Next

        filereader.Close()
    End Sub
    ''' <summary>
    ''' Blends the three node values with the weights from PointInTriangle. The loop does not stop
    ''' at the first match, so the last element containing the point decides the result.
    ''' </summary>
    Public Sub getTriangleWithP(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef ux() As Double, ByRef uy() As Double, ByRef uz() As Double, ByRef vals As Double())
        Dim lambda1, lambda2, lambda3 As Double
        Dim mii = slabNodes(0).id
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, lambda1, lambda2, lambda3) Then
                vals(0) = lambda1 * ux(slabElements(i).N1.id - mii) + lambda2 * ux(slabElements(i).N2.id - mii) + lambda3 * ux(slabElements(i).N3.id - mii)
                vals(1) = lambda1 * uy(slabElements(i).N1.id - mii) + lambda2 * uy(slabElements(i).N2.id - mii) + lambda3 * uy(slabElements(i).N3.id - mii)
                vals(2) = lambda1 * uz(slabElements(i).N1.id - mii) + lambda2 * uz(slabElements(i).N2.id - mii) + lambda3 * uz(slabElements(i).N3.id - mii)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Widens the coordinator's global ranges with each node's displacements and smoothed results.
    ''' SmoothingStresses must have sized shellResults first.
    ''' </summary>
    Public Sub adjustMinMax(ByVal shellResultsCoordinator As shellResultsCoordinator)
        For i = 0 To slabNodes.Count - 1
            shellResultsCoordinator.updateDuMinMax(slabNodes(i).ux, slabNodes(i).uy, slabNodes(i).uz, slabNodes(i).rx, slabNodes(i).ry, slabNodes(i).rz)
            shellResultsCoordinator.updatestressMinMax(shellResults.s11(i), shellResults.s22(i), shellResults.s12(i), shellResults.m11(i), shellResults.m22(i), shellResults.m12(i), shellResults.q1(i), shellResults.q2(i))
        Next
    End Sub
    ''' <summary>
    ''' Builds a flat gray surface from the local perimeter triangles, plus a closed wire around the
    ''' perimeter.
    ''' </summary>
    Public Sub updateGraphics_Pre()
        'draw element
        Dim gres = New GraphicsObjectInt
        Dim nt = meshTriangles.Count
        ' Vertices are not shared: each triangle has 9 floats of position, normal and color and 3
        ' indices, so every face can carry its own normal.
        ReDim gres.vertices(9 * nt - 1), gres.normals(9 * nt - 1), gres.colors(9 * nt - 1), gres.indices(3 * nt - 1)
        Dim color As System.Drawing.Color = System.Drawing.Color.Gray
        Dim countt As Integer = 0
        For j = 0 To meshTriangles.Count - 1
            gres.vertices(9 * countt) = meshTriangles(j).p1.x
            gres.vertices(9 * countt + 1) = meshTriangles(j).p1.y
            gres.vertices(9 * countt + 2) = meshTriangles(j).p1.z

            gres.vertices(9 * countt + 3) = meshTriangles(j).p2.x
            gres.vertices(9 * countt + 4) = meshTriangles(j).p2.y
            gres.vertices(9 * countt + 5) = meshTriangles(j).p2.z

            gres.vertices(9 * countt + 6) = meshTriangles(j).p3.x
            gres.vertices(9 * countt + 7) = meshTriangles(j).p3.y
            gres.vertices(9 * countt + 8) = meshTriangles(j).p3.z
            'normals
            Dim n_x, n_y, n_z As Single
            ' All three vertices of a triangle get the same normal, which gives flat shading.
            meshTriangles(j).normal(n_x, n_y, n_z)
            gres.normals(9 * countt) = n_x
            gres.normals(9 * countt + 1) = n_y
            gres.normals(9 * countt + 2) = n_z
            gres.normals(9 * countt + 3) = n_x
            gres.normals(9 * countt + 4) = n_y
            gres.normals(9 * countt + 5) = n_z
            gres.normals(9 * countt + 6) = n_x
            gres.normals(9 * countt + 7) = n_y
            gres.normals(9 * countt + 8) = n_z
            'color
            gres.colors(9 * countt) = color.R / 255
            gres.colors(9 * countt + 1) = color.G / 255
            gres.colors(9 * countt + 2) = color.B / 255
            gres.colors(9 * countt + 3) = color.R / 255
            gres.colors(9 * countt + 4) = color.G / 255
            gres.colors(9 * countt + 5) = color.B / 255
            gres.colors(9 * countt + 6) = color.R / 255
            gres.colors(9 * countt + 7) = color.G / 255
            gres.colors(9 * countt + 8) = color.B / 255
            ' Indices simply count up, because each triangle owns its three vertices.
            gres.indices(3 * countt) = 3 * countt
            gres.indices(3 * countt + 1) = 3 * countt + 1
            gres.indices(3 * countt + 2) = 3 * countt + 2
            countt += 1
        Next

        ' Wire data uses one vertex per perimeter point and one segment per edge, so a 4-point
        ' perimeter gives pairs 0-1, 1-2, 2-3 and 3-0.
        ReDim gres.Wirevertices(3 * (xp.GetUpperBound(0) + 1) - 1), gres.Wirecolors(3 * (xp.GetUpperBound(0) + 1) - 1), gres.Wireindices(2 * (xp.GetUpperBound(0) + 1) - 1)
        For i = 0 To xp.GetUpperBound(0)
            gres.Wirevertices(3 * i + 0) = xp(i)
            gres.Wirevertices(3 * i + 1) = yp(i)
            gres.Wirevertices(3 * i + 2) = zp(i)
        Next
        For i = 0 To xp.GetUpperBound(0) - 1
            gres.Wireindices(2 * i + 0) = i 'node1
            gres.Wireindices(2 * i + 1) = i + 1 'node2
        Next
        ' The last segment joins the final vertex back to vertex 0.
        gres.Wireindices(2 * (xp.GetUpperBound(0) + 1) - 2) = xp.GetUpperBound(0)
        gres.Wireindices(2 * (xp.GetUpperBound(0) + 1) - 1) = 0

        Me.graphicObjects3D_pre = gres
    End Sub
    Public Sub updateGraphics_Pre_Holes(ByRef stg As Integer)
        For i = 0 To SlabHoles.Count - 1
            SlabHoles(i).updateGraphics_Pre(stg)
        Next
    End Sub
    ''' <summary>
    ''' Draws the holes first, then the slab wire and lit surface; updateGraphics_Pre must have run.
    ''' </summary>
    Public Sub renderGraphics_Pre()
        For i = 0 To SlabHoles.Count - 1
            SlabHoles(i).renderGraphics_Pre()
        Next
        graphicObjects3D_pre.renderingStyle = 1
        graphicObjects3D_pre.drawWire()
        graphicObjects3D_pre.drawGraphicsLight()
    End Sub
    ''' <summary>
    ''' Builds a two-layer display of the element mesh for stage stg, leaving out elements inside
    ''' active holes and giving the mesh a uniform light gray color.
    ''' </summary>
    Public Sub updateGraphics_Mesh(ByRef stg As Integer, ByRef ExtrudeGraphics As Boolean)
        If Me.slabNodes.Count = 0 Then Exit Sub
        Dim Me_h As Double
        Dim Me_xscale As Double
        ' Extruded view uses the real thickness and enlarges the slab 1% about its centroid;
        ' otherwise the thin display thickness and no scaling are used.
        If ExtrudeGraphics Then
            Me_h = Me.h
            Me_xscale = 1.01
        Else
            Me_h = h_graphics
            Me_xscale = 1.0
        End If

        Dim result_graphicsobject = New GraphicsObjectInt
        result_graphicsobject.renderingStyle = 1
        result_graphicsobject.PlotGraphicsType = 0 ' strictly traingulated(fast graphics)

        ' Maps global node id to local index; sized by the last slab id, which is the largest
        ' because ids are consecutive.
        Dim nodeindexMapper(slabNodes(slabNodes.Count - 1).id) As Integer
        ReDim result_graphicsobject.vertices(6 * slabNodes.Count - 1)
        ReDim result_graphicsobject.Wirevertices(6 * slabNodes.Count - 1)
        ReDim result_graphicsobject.colors(6 * slabNodes.Count - 1)
        ReDim result_graphicsobject.texcoords(4 * slabNodes.Count - 1)
        Dim ct As Integer = 0
        'walls as points
        For j = 0 To slabNodes.Count - 1
            ' First layer is offset by half the thickness along the plane normal and then scaled
            ' about the centroid. For example, x=10, normal x=1, Me_h=0.4, xc=4 and scale 1.01
            ' give (10+0.2-4)*1.01+4 = 10.262.
            result_graphicsobject.vertices(ct) = (slabNodes(j).x + Me.WallPlane.norm(0) * Me_h / 2 - xc) * Me_xscale + xc
            result_graphicsobject.vertices(ct + 1) = (slabNodes(j).y + Me.WallPlane.norm(1) * Me_h / 2 - yc) * Me_xscale + yc
            result_graphicsobject.vertices(ct + 2) = (slabNodes(j).z + Me.WallPlane.norm(2) * Me_h / 2 - zc) * Me_xscale + zc

            result_graphicsobject.Wirevertices(ct) = (slabNodes(j).x + Me.WallPlane.norm(0) * Me_h / 2 - xc) * Me_xscale + xc
            result_graphicsobject.Wirevertices(ct + 1) = (slabNodes(j).y + Me.WallPlane.norm(1) * Me_h / 2 - yc) * Me_xscale + yc
            result_graphicsobject.Wirevertices(ct + 2) = (slabNodes(j).z + Me.WallPlane.norm(2) * Me_h / 2 - zc) * Me_xscale + zc
            ct += 3
            nodeindexMapper(slabNodes(j).id) = j
        Next
        ' Second layer, offset in the opposite direction, fills vertex positions N to 2N-1, where
        ' N is the number of slab nodes.
        For j = 0 To slabNodes.Count - 1
            result_graphicsobject.vertices(ct) = (slabNodes(j).x - Me.WallPlane.norm(0) * Me_h / 2 - xc) * Me_xscale + xc
            result_graphicsobject.vertices(ct + 1) = (slabNodes(j).y - Me.WallPlane.norm(1) * Me_h / 2 - yc) * Me_xscale + yc
            result_graphicsobject.vertices(ct + 2) = (slabNodes(j).z - Me.WallPlane.norm(2) * Me_h / 2 - zc) * Me_xscale + zc

            result_graphicsobject.Wirevertices(ct) = (slabNodes(j).x - Me.WallPlane.norm(0) * Me_h / 2 - xc) * Me_xscale + xc
            result_graphicsobject.Wirevertices(ct + 1) = (slabNodes(j).y - Me.WallPlane.norm(1) * Me_h / 2 - yc) * Me_xscale + yc
            result_graphicsobject.Wirevertices(ct + 2) = (slabNodes(j).z - Me.WallPlane.norm(2) * Me_h / 2 - zc) * Me_xscale + zc

            ct += 3
        Next

        ct = 0
        Dim texturecounter As Integer = 0
        For j = 0 To slabNodes.Count - 1

            ' With sss at 0 the clamp gives texture coordinate 0.01 for every vertex.
            Dim sss = 0.0
            Dim color As System.Drawing.Color
            color = Color.LightGray
            result_graphicsobject.colors(ct) = color.R / 255
            result_graphicsobject.colors(ct + 1) = color.G / 255
            result_graphicsobject.colors(ct + 2) = color.B / 255

            result_graphicsobject.texcoords(texturecounter) = Math.Min(Math.Max(sss, 0.01), 0.99)
            result_graphicsobject.texcoords(texturecounter + 1) = 1

            ' The second-layer vertex of the same node gets the same color and texture.
            result_graphicsobject.colors(ct + 3 * slabNodes.Count) = color.R / 255
            result_graphicsobject.colors(ct + 1 + 3 * slabNodes.Count) = color.G / 255
            result_graphicsobject.colors(ct + 2 + 3 * slabNodes.Count) = color.B / 255

            result_graphicsobject.texcoords(texturecounter + 2 * slabNodes.Count) = Math.Min(Math.Max(sss, 0.01), 0.99)
            result_graphicsobject.texcoords(texturecounter + 1 + 2 * slabNodes.Count) = 1

            ct += 3
            texturecounter += 2
        Next
        'indicies elements
        'first ignore elemnts in holes
        Dim ignoreelementinhole(slabElements.Count - 1) As Boolean
        ' Marks elements inside holes active at this stage, counting each element once through
        ' Exit For.
        Dim ncutelements As Integer = 0
        For i = 0 To slabElements.Count - 1
            For j = 0 To Me.SlabHoles.Count - 1
                If Me.SlabHoles(j).isactive(stg) Then
                    If Me.SlabHoles(j).InPolygon(Me.slabElements(i).xc, Me.slabElements(i).yc, Me.slabElements(i).zc) Then
                        ignoreelementinhole(i) = True
                        ncutelements += 1
                        Exit For
                    End If
                End If
            Next
        Next
        ' After this subtraction the count holds the elements that will be drawn.
        ncutelements = slabElements.Count - ncutelements
        ' Each drawn element uses 24 indices: two cap triangles and three side quads of two
        ' triangles each.
        ReDim result_graphicsobject.indices(24 * ncutelements - 1)
        ct = 0
        For j = 0 To slabElements.Count - 1
            If ignoreelementinhole(j) = False Then
                result_graphicsobject.indices(ct) = nodeindexMapper(Me.slabElements(j).N1.id)
                result_graphicsobject.indices(ct + 1) = nodeindexMapper(Me.slabElements(j).N2.id)
                result_graphicsobject.indices(ct + 2) = nodeindexMapper(Me.slabElements(j).N3.id)

                result_graphicsobject.indices(ct + 3) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 4) = nodeindexMapper(Me.slabElements(j).N2.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 5) = nodeindexMapper(Me.slabElements(j).N3.id) + slabNodes.Count

                ' Side quad along edge N1-N2 between the two layers; the next two blocks cover
                ' N1-N3 and N2-N3.
                result_graphicsobject.indices(ct + 6) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 7) = nodeindexMapper(Me.slabElements(j).N2.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 8) = nodeindexMapper(Me.slabElements(j).N2.id)
                result_graphicsobject.indices(ct + 9) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 10) = nodeindexMapper(Me.slabElements(j).N2.id)
                result_graphicsobject.indices(ct + 11) = nodeindexMapper(Me.slabElements(j).N1.id)

                result_graphicsobject.indices(ct + 12) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 13) = nodeindexMapper(Me.slabElements(j).N3.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 14) = nodeindexMapper(Me.slabElements(j).N3.id)
                result_graphicsobject.indices(ct + 15) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 16) = nodeindexMapper(Me.slabElements(j).N3.id)
                result_graphicsobject.indices(ct + 17) = nodeindexMapper(Me.slabElements(j).N1.id)

                result_graphicsobject.indices(ct + 18) = nodeindexMapper(Me.slabElements(j).N2.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 19) = nodeindexMapper(Me.slabElements(j).N3.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 20) = nodeindexMapper(Me.slabElements(j).N3.id)
                result_graphicsobject.indices(ct + 21) = nodeindexMapper(Me.slabElements(j).N2.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 22) = nodeindexMapper(Me.slabElements(j).N3.id)
                result_graphicsobject.indices(ct + 23) = nodeindexMapper(Me.slabElements(j).N2.id)

                ct += 24
            End If
        Next
        'wire colors
        ReDim result_graphicsobject.Wirecolors(6 * slabNodes.Count - 1)

        'render wire
        ReDim result_graphicsobject.Wireindices(18 * ncutelements - 1)
        ' Each drawn element uses 18 wire indices: three edges on each layer and three vertical
        ' edges joining the layers.
        ct = 0
        For j = 0 To slabElements.Count - 1
            If ignoreelementinhole(j) = False Then
                result_graphicsobject.Wireindices(ct) = nodeindexMapper(Me.slabElements(j).N1.id)
                result_graphicsobject.Wireindices(ct + 1) = nodeindexMapper(Me.slabElements(j).N2.id)
                result_graphicsobject.Wireindices(ct + 2) = nodeindexMapper(Me.slabElements(j).N2.id)
                result_graphicsobject.Wireindices(ct + 3) = nodeindexMapper(Me.slabElements(j).N3.id)
                result_graphicsobject.Wireindices(ct + 4) = nodeindexMapper(Me.slabElements(j).N3.id)
                result_graphicsobject.Wireindices(ct + 5) = nodeindexMapper(Me.slabElements(j).N1.id)
                result_graphicsobject.Wireindices(ct + 6) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count
                result_graphicsobject.Wireindices(ct + 7) = nodeindexMapper(Me.slabElements(j).N2.id) + slabNodes.Count
                result_graphicsobject.Wireindices(ct + 8) = nodeindexMapper(Me.slabElements(j).N2.id) + slabNodes.Count
                result_graphicsobject.Wireindices(ct + 9) = nodeindexMapper(Me.slabElements(j).N3.id) + slabNodes.Count
                result_graphicsobject.Wireindices(ct + 10) = nodeindexMapper(Me.slabElements(j).N3.id) + slabNodes.Count
                result_graphicsobject.Wireindices(ct + 11) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count

                result_graphicsobject.Wireindices(ct + 12) = nodeindexMapper(Me.slabElements(j).N1.id)
                result_graphicsobject.Wireindices(ct + 13) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count
                result_graphicsobject.Wireindices(ct + 14) = nodeindexMapper(Me.slabElements(j).N2.id)
                result_graphicsobject.Wireindices(ct + 15) = nodeindexMapper(Me.slabElements(j).N2.id) + slabNodes.Count
                result_graphicsobject.Wireindices(ct + 16) = nodeindexMapper(Me.slabElements(j).N3.id)
                result_graphicsobject.Wireindices(ct + 17) = nodeindexMapper(Me.slabElements(j).N3.id) + slabNodes.Count
                ct += 18
            End If
        Next

        Me.graphicObjects3D_post = result_graphicsobject
    End Sub
    ''' <summary>
    ''' Draws the mesh or post object if one has been built.
    ''' </summary>
    Public Sub renderGraphics_Mesh()
        If IsNothing(graphicObjects3D_post) Then Exit Sub
        graphicObjects3D_post.renderingStyle = 1
        graphicObjects3D_post.drawWire()
        graphicObjects3D_post.drawgraphicsAuto()
    End Sub

    ''' <summary>
    ''' Rebuilds load glyphs for the stage, colored by load kind: sky blue meshless, red area, coral
    ''' line and magenta point loads.
    ''' </summary>
    Public Sub updateGraphics_Mesh_Loads(ByRef Arrow_t As Double, ByRef scale_trap As Double, ByRef stg As Integer)

        For i = 0 To arealoads_meshless.Count - 1
            arealoads_meshless(i).updateGraphics(Arrow_t, scale_trap, stg, Color.SkyBlue)
        Next
        'areaload
        For i = 0 To arealoads.Count - 1
            arealoads(i).updateGraphics(Arrow_t, scale_trap, stg, Color.Red)
        Next
        'lineloads
        For i = 0 To Lineloads.Count - 1
            Lineloads(i).updateGraphics(Arrow_t, scale_trap, stg, Color.Coral)
        Next
        'pointloads
        For i = 0 To Pointloads.Count - 1
            Pointloads(i).updateGraphics(Arrow_t, scale_trap, scale_trap, stg, Color.Magenta)
        Next

    End Sub
    ''' <summary>
    ''' Meshless area loads are drawn only when active at the stage; the other loads always call
    ''' their render methods.
    ''' </summary>
    Public Sub renderGraphics_Mesh_Loads(ByRef stg As Integer)
        For i = 0 To arealoads_meshless.Count - 1
            If arealoads_meshless(i).isActive(stg) Then arealoads_meshless(i).renderGraphics()
        Next
        For i = 0 To Pointloads.Count - 1
            Pointloads(i).renderGraphics()
        Next
        For i = 0 To Lineloads.Count - 1
            Lineloads(i).renderGraphics()
        Next

        For i = 0 To arealoads.Count - 1
            arealoads(i).renderGraphics()
        Next

    End Sub
    ''' <summary>
    ''' Like updateGraphics_Mesh, but vertices can be moved by the nodal displacements and colored
    ''' by a chosen result, with the range taken from the system across all shells.
    ''' </summary>
    Friend Sub updateGraphics_Post(ByRef stg As Integer, ByRef ExtrudeGraphics As Boolean, ByRef slabFEMresults As Integer, ByRef shellResultsCoordinator As shellResultsCoordinator, ByRef showdeform As Boolean, ByRef deformscale As Double, ByRef system As systematicFEMmodel3D)

        If Me.slabNodes.Count = 0 Then Exit Sub
        Dim Me_h As Double
        Dim Me_xscale As Double
        If ExtrudeGraphics Then
            Me_h = Me.h
            Me_xscale = 1.01
        Else
            Me_h = h_graphics
            Me_xscale = 1.0
        End If
        Dim defscale As Double = 0.0
        ' Displacements are added only when showdeform is set, scaled by deformscale.
        If showdeform Then defscale = 1.0

        Dim result_graphicsobject = New GraphicsObjectInt
        result_graphicsobject.renderingStyle = 1
        ' A result code of -1 gives the plain triangulated mode; any other code gives mode 1.
        If slabFEMresults = -1 Then
            result_graphicsobject.PlotGraphicsType = 0 ' strictly traingulated(fast graphics)
        Else
            result_graphicsobject.PlotGraphicsType = 1
        End If
        Dim nodeindexMapper(slabNodes(slabNodes.Count - 1).id) As Integer
        ReDim result_graphicsobject.vertices(6 * slabNodes.Count - 1)
        ReDim result_graphicsobject.Wirevertices(6 * slabNodes.Count - 1)
        ReDim result_graphicsobject.colors(6 * slabNodes.Count - 1)
        ReDim result_graphicsobject.texcoords(4 * slabNodes.Count - 1)
        Dim ct As Integer = 0
        'walls as points
        For j = 0 To slabNodes.Count - 1
            ' Every vertex of both layers gets the same displacement, so the drawn thickness does
            ' not change under deformation.
            result_graphicsobject.vertices(ct) = (slabNodes(j).x + Me.WallPlane.norm(0) * Me_h / 2 - xc) * Me_xscale + xc + defscale * deformscale * slabNodes(j).ux
            result_graphicsobject.vertices(ct + 1) = (slabNodes(j).y + Me.WallPlane.norm(1) * Me_h / 2 - yc) * Me_xscale + yc + defscale * deformscale * slabNodes(j).uy
            result_graphicsobject.vertices(ct + 2) = (slabNodes(j).z + Me.WallPlane.norm(2) * Me_h / 2 - zc) * Me_xscale + zc + defscale * deformscale * slabNodes(j).uz

            result_graphicsobject.Wirevertices(ct) = (slabNodes(j).x + Me.WallPlane.norm(0) * Me_h / 2 - xc) * Me_xscale + xc + defscale * deformscale * slabNodes(j).ux
            result_graphicsobject.Wirevertices(ct + 1) = (slabNodes(j).y + Me.WallPlane.norm(1) * Me_h / 2 - yc) * Me_xscale + yc + defscale * deformscale * slabNodes(j).uy
            result_graphicsobject.Wirevertices(ct + 2) = (slabNodes(j).z + Me.WallPlane.norm(2) * Me_h / 2 - zc) * Me_xscale + zc + defscale * deformscale * slabNodes(j).uz
            ct += 3
            nodeindexMapper(slabNodes(j).id) = j
        Next
        For j = 0 To slabNodes.Count - 1
            result_graphicsobject.vertices(ct) = (slabNodes(j).x - Me.WallPlane.norm(0) * Me_h / 2 - xc) * Me_xscale + xc + defscale * deformscale * slabNodes(j).ux
            result_graphicsobject.vertices(ct + 1) = (slabNodes(j).y - Me.WallPlane.norm(1) * Me_h / 2 - yc) * Me_xscale + yc + defscale * deformscale * slabNodes(j).uy
            result_graphicsobject.vertices(ct + 2) = (slabNodes(j).z - Me.WallPlane.norm(2) * Me_h / 2 - zc) * Me_xscale + zc + defscale * deformscale * slabNodes(j).uz

            result_graphicsobject.Wirevertices(ct) = (slabNodes(j).x - Me.WallPlane.norm(0) * Me_h / 2 - xc) * Me_xscale + xc + defscale * deformscale * slabNodes(j).ux
            result_graphicsobject.Wirevertices(ct + 1) = (slabNodes(j).y - Me.WallPlane.norm(1) * Me_h / 2 - yc) * Me_xscale + yc + defscale * deformscale * slabNodes(j).uy
            result_graphicsobject.Wirevertices(ct + 2) = (slabNodes(j).z - Me.WallPlane.norm(2) * Me_h / 2 - zc) * Me_xscale + zc + defscale * deformscale * slabNodes(j).uz
            ct += 3
        Next

        ct = 0
        Dim texturecounter As Integer = 0

        Dim Valmin, Valmax As Double
        ' Valmin and Valmax come from the system for the chosen result, so colors are consistent
        ' across components.
        system.GetShellResultsMinMax(shellResultsCoordinator, Valmin, Valmax, slabFEMresults)

        For j = 0 To slabNodes.Count - 1
            Dim sss As Double
            Dim color As Color
            ' Codes 0 to 7 pick smoothed s11, s22, s12, m11, m22, m12, q1 or q2. Codes 8 to 13
            ' pick node ux, uy, uz, rx, ry or rz. Codes 14 and 15 pick in-plane magnitudes. The
            ' value sets the texture coordinate along the color bar, and the vertex color stays
            ' white.
            Select Case slabFEMresults
                Case 0  'sig11 3
                    color = Color.White
                    sss = Coloring.getColorBarPosition(shellResults.s11(j), Valmax, Valmin, False)
                Case 1  'sig22 3
                    color = Color.White
                    sss = Coloring.getColorBarPosition(shellResults.s22(j), Valmax, Valmin, False)
                Case 2  'sig12  3
                    color = Color.White
                    sss = Coloring.getColorBarPosition(shellResults.s12(j), Valmax, Valmin, False)
                Case 3  'm11 3
                    color = Color.White
                    sss = Coloring.getColorBarPosition(shellResults.m11(j), Valmax, Valmin, False)
                Case 4  'm22 3
                    color = Color.White
                    sss = Coloring.getColorBarPosition(shellResults.m22(j), Valmax, Valmin, False)
                Case 5  'm12 3
                    color = Color.White
                    sss = Coloring.getColorBarPosition(shellResults.m12(j), Valmax, Valmin, False)
                Case 6  'q1 3
                    color = Color.White
                    sss = Coloring.getColorBarPosition(shellResults.q1(j), Valmax, Valmin, False)
                Case 7  'q2 3
                    color = Color.White
                    sss = Coloring.getColorBarPosition(shellResults.q2(j), Valmax, Valmin, False)
                Case 8  'ux 3
                    color = Color.White
                    sss = Coloring.getColorBarPosition(slabNodes(j).ux, Valmax, Valmin, False)
                Case 9  'uy 3
                    color = Color.White
                    sss = Coloring.getColorBarPosition(slabNodes(j).uy, Valmax, Valmin, False)
                Case 10  'uz 3
                    color = Coloring.getColor(slabNodes(j).uz, Valmax, Valmin, False)
                    color = Color.White
                    sss = Coloring.getColorBarPosition(slabNodes(j).uz, Valmax, Valmin, False)
                Case 11  'rx 3
                    color = Color.White
                    sss = Coloring.getColorBarPosition(slabNodes(j).rx, Valmax, Valmin, False)
                Case 12  'ry 3
                    color = Color.White
                    sss = Coloring.getColorBarPosition(slabNodes(j).ry, Valmax, Valmin, False)
                Case 13  'rz 3
                    color = Color.White
                    sss = Coloring.getColorBarPosition(slabNodes(j).rz, Valmax, Valmin, False)
                ' Magnitude of the two normal membrane components. For example, s11=3 and s22=4
                ' give 5.
                Case 14  'sqrt(s11^2+s22^2)
                    color = Color.White
                    sss = Coloring.getColorBarPosition(Math.Sqrt(shellResults.s11(j) ^ 2 + shellResults.s22(j) ^ 2), Valmax, Valmin, False)
                Case 15  'sqrt(ux^2+uy^2)
                    color = Color.White
                    sss = Coloring.getColorBarPosition(Math.Sqrt(slabNodes(j).ux ^ 2 + slabNodes(j).uy ^ 2), Valmax, Valmin, False)
                ' Unknown codes give light gray with texture coordinate 0.01 after clamping.
                Case Else
                    sss = 0.0
                    color = Color.LightGray
            End Select
            result_graphicsobject.colors(ct) = color.R / 255
            result_graphicsobject.colors(ct + 1) = color.G / 255
            result_graphicsobject.colors(ct + 2) = color.B / 255

            ' Texture coordinates are kept within 0.01 to 0.99 so they never land exactly on the
            ' ends of the color bar.
            result_graphicsobject.texcoords(texturecounter) = Math.Min(Math.Max(sss, 0.01), 0.99)
            result_graphicsobject.texcoords(texturecounter + 1) = 1

            result_graphicsobject.colors(ct + 3 * slabNodes.Count) = color.R / 255
            result_graphicsobject.colors(ct + 1 + 3 * slabNodes.Count) = color.G / 255
            result_graphicsobject.colors(ct + 2 + 3 * slabNodes.Count) = color.B / 255

            result_graphicsobject.texcoords(texturecounter + 2 * slabNodes.Count) = Math.Min(Math.Max(sss, 0.01), 0.99)
            result_graphicsobject.texcoords(texturecounter + 1 + 2 * slabNodes.Count) = 1

            ct += 3
            texturecounter += 2
        Next
        'indicies elements
        'first ignore elemnts in holes
        Dim ignoreelementinhole(slabElements.Count - 1) As Boolean
        ' Hole filtering and the index layouts below match updateGraphics_Mesh.
        Dim ncutelements As Integer = 0
        For i = 0 To slabElements.Count - 1
            For j = 0 To Me.SlabHoles.Count - 1
                If Me.SlabHoles(j).isactive(stg) Then
                    If Me.SlabHoles(j).InPolygon(Me.slabElements(i).xc, Me.slabElements(i).yc, Me.slabElements(i).zc) Then
                        ignoreelementinhole(i) = True
                        ncutelements += 1
                        Exit For
                    End If
                End If
            Next
        Next
        ncutelements = slabElements.Count - ncutelements
        ReDim result_graphicsobject.indices(24 * ncutelements - 1)
        ct = 0
        For j = 0 To slabElements.Count - 1
            If ignoreelementinhole(j) = False Then
                result_graphicsobject.indices(ct) = nodeindexMapper(Me.slabElements(j).N1.id)
                result_graphicsobject.indices(ct + 1) = nodeindexMapper(Me.slabElements(j).N2.id)
                result_graphicsobject.indices(ct + 2) = nodeindexMapper(Me.slabElements(j).N3.id)

                result_graphicsobject.indices(ct + 3) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 4) = nodeindexMapper(Me.slabElements(j).N2.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 5) = nodeindexMapper(Me.slabElements(j).N3.id) + slabNodes.Count

                result_graphicsobject.indices(ct + 6) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 7) = nodeindexMapper(Me.slabElements(j).N2.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 8) = nodeindexMapper(Me.slabElements(j).N2.id)
                result_graphicsobject.indices(ct + 9) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 10) = nodeindexMapper(Me.slabElements(j).N2.id)
                result_graphicsobject.indices(ct + 11) = nodeindexMapper(Me.slabElements(j).N1.id)

                result_graphicsobject.indices(ct + 12) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 13) = nodeindexMapper(Me.slabElements(j).N3.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 14) = nodeindexMapper(Me.slabElements(j).N3.id)
                result_graphicsobject.indices(ct + 15) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 16) = nodeindexMapper(Me.slabElements(j).N3.id)
                result_graphicsobject.indices(ct + 17) = nodeindexMapper(Me.slabElements(j).N1.id)

                result_graphicsobject.indices(ct + 18) = nodeindexMapper(Me.slabElements(j).N2.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 19) = nodeindexMapper(Me.slabElements(j).N3.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 20) = nodeindexMapper(Me.slabElements(j).N3.id)
                result_graphicsobject.indices(ct + 21) = nodeindexMapper(Me.slabElements(j).N2.id) + slabNodes.Count
                result_graphicsobject.indices(ct + 22) = nodeindexMapper(Me.slabElements(j).N3.id)
                result_graphicsobject.indices(ct + 23) = nodeindexMapper(Me.slabElements(j).N2.id)

                ct += 24
            End If
        Next
        'wire colors
        ReDim result_graphicsobject.Wirecolors(6 * slabNodes.Count - 1)

        'render wire
        ReDim result_graphicsobject.Wireindices(18 * ncutelements - 1)
        ct = 0
        For j = 0 To slabElements.Count - 1
            If ignoreelementinhole(j) = False Then
                result_graphicsobject.Wireindices(ct) = nodeindexMapper(Me.slabElements(j).N1.id)
                result_graphicsobject.Wireindices(ct + 1) = nodeindexMapper(Me.slabElements(j).N2.id)
                result_graphicsobject.Wireindices(ct + 2) = nodeindexMapper(Me.slabElements(j).N2.id)
                result_graphicsobject.Wireindices(ct + 3) = nodeindexMapper(Me.slabElements(j).N3.id)
                result_graphicsobject.Wireindices(ct + 4) = nodeindexMapper(Me.slabElements(j).N3.id)
                result_graphicsobject.Wireindices(ct + 5) = nodeindexMapper(Me.slabElements(j).N1.id)
                result_graphicsobject.Wireindices(ct + 6) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count
                result_graphicsobject.Wireindices(ct + 7) = nodeindexMapper(Me.slabElements(j).N2.id) + slabNodes.Count
                result_graphicsobject.Wireindices(ct + 8) = nodeindexMapper(Me.slabElements(j).N2.id) + slabNodes.Count
                result_graphicsobject.Wireindices(ct + 9) = nodeindexMapper(Me.slabElements(j).N3.id) + slabNodes.Count
                result_graphicsobject.Wireindices(ct + 10) = nodeindexMapper(Me.slabElements(j).N3.id) + slabNodes.Count
                result_graphicsobject.Wireindices(ct + 11) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count

                result_graphicsobject.Wireindices(ct + 12) = nodeindexMapper(Me.slabElements(j).N1.id)
                result_graphicsobject.Wireindices(ct + 13) = nodeindexMapper(Me.slabElements(j).N1.id) + slabNodes.Count
                result_graphicsobject.Wireindices(ct + 14) = nodeindexMapper(Me.slabElements(j).N2.id)
                result_graphicsobject.Wireindices(ct + 15) = nodeindexMapper(Me.slabElements(j).N2.id) + slabNodes.Count
                result_graphicsobject.Wireindices(ct + 16) = nodeindexMapper(Me.slabElements(j).N3.id)
                result_graphicsobject.Wireindices(ct + 17) = nodeindexMapper(Me.slabElements(j).N3.id) + slabNodes.Count
                ct += 18
            End If
        Next

        Me.graphicObjects3D_post = result_graphicsobject
    End Sub
    ''' <summary>
    ''' Draws the post object if updateGraphics_Post has built one.
    ''' </summary>
    Public Sub renderGraphics_Post()
        If IsNothing(graphicObjects3D_post) Then Exit Sub
        graphicObjects3D_post.renderingStyle = 1
        graphicObjects3D_post.drawWire()
        graphicObjects3D_post.drawgraphicsAuto()
    End Sub
    ''' <summary>
    ''' Largest value reported by any load, starting from 0, so the result is never negative.
    ''' </summary>
    Public Function GetMaxLoad() As Double
        Dim ll As Double = 0
        For j = 0 To arealoads_meshless.Count - 1
            ll = Math.Max(ll, arealoads_meshless(j).getMaxLoad())
        Next
        For j = 0 To arealoads.Count - 1
            ll = Math.Max(ll, arealoads(j).getMaxLoad())
        Next
        For j = 0 To Lineloads.Count - 1
            ll = Math.Max(ll, Lineloads(j).getMaxLoad())
        Next
        For j = 0 To Pointloads.Count - 1
            ll = Math.Max(ll, Pointloads(j).getMaxLoad())
        Next
        Return ll
    End Function
    ''' <summary>
    ''' Draws each element in 2D on a GDI surface using x and y only. Each triangle gets a gradient
    ''' brush with corner colors from the chosen result at its nodes; codes 1 to 8 are handled.
    ''' </summary>
    Friend Sub Plot(ByRef Myxo As Double, ByRef Myyo As Double, ByRef MyG As MODgraphs.GraphSetting, ByRef Sclp As Double, ByRef g As System.Drawing.Graphics, ByRef slabfemresults As Integer, ByRef shellresultscoord As shellResultsCoordinator)
        'polygons
        Dim k As Integer
        Dim myp() As Point
        For k = 0 To slabElements.Count - 1
            ReDim myp(2)
            ' Screen mapping with the y axis flipped. For example, Myxo=5, Xmin=0, x=3 and Sclp=20
            ' give X=65; Myyo=5, Ymax=10 and y=4 give Y=125.
            myp(0).X = Myxo + (slabElements(k).N1.x - MyG.Xmin) * Sclp
            myp(0).Y = Myyo + (MyG.Ymax - slabElements(k).N1.y) * Sclp
            myp(1).X = Myxo + (slabElements(k).N2.x - MyG.Xmin) * Sclp
            myp(1).Y = Myyo + (MyG.Ymax - slabElements(k).N2.y) * Sclp
            myp(2).X = Myxo + (slabElements(k).N3.x - MyG.Xmin) * Sclp
            myp(2).Y = Myyo + (MyG.Ymax - slabElements(k).N3.y) * Sclp
            Dim A As New System.Drawing.Drawing2D.GraphicsPath
            A.AddLines(myp)
            A.CloseFigure()
            ' An exception while building the brush or filling skips that triangle, and drawing
            ' continues with the next one.
            Try
                'draw AroundTriangle
                Dim MyBrush As New System.Drawing.Drawing2D.PathGradientBrush(A)
                'choose your color set
                If slabfemresults = 1 Then
                    Dim values(2), d1, d2 As Double

                    ' Code 1 colors by ux over the coordinator's x-displacement range. Each node
                    ' value is found again by searching the elements at that node's position.
                    d1 = shellresultscoord.Dxmin
                    d2 = shellresultscoord.Dxmax
                    Dim xc As Double
                    'node 1   
                    xc = Me.getUxGslabValue(slabElements(k).N1.x, slabElements(k).N1.y, slabElements(k).N1.z)
                    values(0) = xc
                    'node 2
                    xc = Me.getUxGslabValue(slabElements(k).N2.x, slabElements(k).N2.y, slabElements(k).N2.z)
                    values(1) = xc
                    'node 3
                    xc = Me.getUxGslabValue(slabElements(k).N3.x, slabElements(k).N3.y, slabElements(k).N3.z)
                    values(2) = xc

                    Dim mycolors(2) As Color
                    mycolors(0) = Coloring.getColor(values(0), d1, d2, False)
                    mycolors(1) = Coloring.getColor(values(1), d1, d2, False)
                    mycolors(2) = Coloring.getColor(values(2), d1, d2, False)

                    Dim color3 = mycolors
                    ' The center color uses the mean of the three corner values, so the fill
                    ' matches a linear blend toward the centroid.
                    MyBrush.CenterColor = Coloring.getColor((values(0) + values(1) + values(2)) / 3, d1, d2, False)
                    MyBrush.SurroundColors = color3
                ElseIf slabfemresults = 2 Then
                    Dim values(2), d1, d2 As Double
                    'find max
                    d1 = shellresultscoord.Dymin
                    d2 = shellresultscoord.Dymax
                    'node 1
                    values(0) = Me.getUyGslabValue(slabElements(k).N1.x, slabElements(k).N1.y, slabElements(k).N1.z)
                    values(1) = Me.getUyGslabValue(slabElements(k).N2.x, slabElements(k).N2.y, slabElements(k).N2.z)
                    values(2) = Me.getUyGslabValue(slabElements(k).N3.x, slabElements(k).N3.y, slabElements(k).N3.z)

                    Dim mycolors(2) As Color
                    mycolors(0) = Coloring.getColor(values(0), d1, d2, False)
                    mycolors(1) = Coloring.getColor(values(1), d1, d2, False)
                    mycolors(2) = Coloring.getColor(values(2), d1, d2, False)
                    Dim color3 = mycolors
                    MyBrush.CenterColor = Coloring.getColor((values(0) + values(1) + values(2)) / 3, d1, d2, False)
                    MyBrush.SurroundColors = color3
                ElseIf slabfemresults = 3 Then
                    Dim values(2), d1, d2 As Double
                    'find max
                    d1 = shellresultscoord.Dzmin
                    d2 = shellresultscoord.Dzmax
                    'node 1
                    values(0) = Me.getUzGslabValue(slabElements(k).N1.x, slabElements(k).N1.y, slabElements(k).N1.z)
                    'node 2
                    values(1) = Me.getUzGslabValue(slabElements(k).N2.x, slabElements(k).N2.y, slabElements(k).N2.z)
                    values(2) = Me.getUzGslabValue(slabElements(k).N3.x, slabElements(k).N3.y, slabElements(k).N3.z)

                    Dim mycolors(2) As Color
                    mycolors(0) = Coloring.getColor(values(0), d1, d2, False)
                    mycolors(1) = Coloring.getColor(values(1), d1, d2, False)
                    mycolors(2) = Coloring.getColor(values(2), d1, d2, False)
                    Dim color3 = mycolors
                    MyBrush.CenterColor = Coloring.getColor((values(0) + values(1) + values(2)) / 3, d1, d2, False)
                    MyBrush.SurroundColors = color3
                ElseIf slabfemresults = 4 Then
                    Dim values(2), d1, d2 As Double
                    'find max
                    d1 = shellresultscoord.q1min
                    d2 = shellresultscoord.q1max
                    'node 1
                    values(0) = Me.getQ1slabValue(slabElements(k).N1.x, slabElements(k).N1.y, slabElements(k).N1.z)
                    'node 2
                    values(1) = Me.getQ1slabValue(slabElements(k).N2.x, slabElements(k).N2.y, slabElements(k).N2.z)
                    '3
                    values(2) = Me.getQ1slabValue(slabElements(k).N3.x, slabElements(k).N3.y, slabElements(k).N3.z)

                    Dim mycolors(2) As Color
                    mycolors(0) = Coloring.getColor(values(0), d1, d2, False)
                    mycolors(1) = Coloring.getColor(values(1), d1, d2, False)
                    mycolors(2) = Coloring.getColor(values(2), d1, d2, False)
                    Dim color3 = mycolors
                    MyBrush.CenterColor = Coloring.getColor((values(0) + values(1) + values(2)) / 3, d1, d2, False)
                    MyBrush.SurroundColors = color3
                ElseIf slabfemresults = 5 Then
                    Dim values(2) As Double
                    Dim d1, d2 As Double
                    'find max
                    d1 = shellresultscoord.q2min
                    d2 = shellresultscoord.q2max
                    values(0) = Me.getQ2slabValue(slabElements(k).N1.x, slabElements(k).N1.y, slabElements(k).N1.z)
                    '2
                    values(1) = Me.getQ2slabValue(slabElements(k).N2.x, slabElements(k).N2.y, slabElements(k).N2.z)
                    ' 3
                    values(2) = Me.getQ2slabValue(slabElements(k).N3.x, slabElements(k).N3.y, slabElements(k).N3.z)
                    Dim mycolors(2) As Color
                    mycolors(0) = Coloring.getColor(values(0), d1, d2, False)
                    mycolors(1) = Coloring.getColor(values(1), d1, d2, False)
                    mycolors(2) = Coloring.getColor(values(2), d1, d2, False)
                    Dim color3 = mycolors
                    MyBrush.CenterColor = Coloring.getColor((values(0) + values(1) + values(2)) / 3, d1, d2, False)
                    MyBrush.SurroundColors = color3
                ElseIf slabfemresults = 6 Then
                    Dim values(2) As Double
                    Dim d1, d2 As Double
                    'find max
                    d1 = shellresultscoord.m11min
                    d2 = shellresultscoord.m11max
                    values(0) = Me.getM11slabValue(slabElements(k).N1.x, slabElements(k).N1.y, slabElements(k).N1.z)
                    values(1) = Me.getM11slabValue(slabElements(k).N2.x, slabElements(k).N2.y, slabElements(k).N2.z)
                    values(2) = Me.getM11slabValue(slabElements(k).N3.x, slabElements(k).N3.y, slabElements(k).N3.z)

                    Dim mycolors(2) As Color
                    mycolors(0) = Coloring.getColor(values(0), d1, d2, False)
                    mycolors(1) = Coloring.getColor(values(1), d1, d2, False)
                    mycolors(2) = Coloring.getColor(values(2), d1, d2, False)
                    Dim color3 = mycolors
                    MyBrush.CenterColor = Coloring.getColor((values(0) + values(1) + values(2)) / 3, d1, d2, False)
                    MyBrush.SurroundColors = color3
                ElseIf slabfemresults = 7 Then
                    Dim values(2) As Double
                    Dim d1, d2 As Double
                    'find max
                    d1 = shellresultscoord.m22min
                    d2 = shellresultscoord.m22max
                    values(0) = Me.getM22slabValue(slabElements(k).N1.x, slabElements(k).N1.y, slabElements(k).N1.z)
                    values(1) = Me.getM22slabValue(slabElements(k).N2.x, slabElements(k).N2.y, slabElements(k).N2.z)
                    values(2) = Me.getM22slabValue(slabElements(k).N3.x, slabElements(k).N3.y, slabElements(k).N3.z)

                    Dim mycolors(2) As Color
                    mycolors(0) = Coloring.getColor(values(0), d1, d2, False)
                    mycolors(1) = Coloring.getColor(values(1), d1, d2, False)
                    mycolors(2) = Coloring.getColor(values(2), d1, d2, False)
                    Dim color3 = mycolors
                    MyBrush.CenterColor = Coloring.getColor((values(0) + values(1) + values(2)) / 3, d1, d2, False)
                    MyBrush.SurroundColors = color3
                ElseIf slabfemresults = 8 Then
                    ' Code 8 shows the third reaction row of the first spring connection, indexed
                    ' by local node index.
                    If shellToSpringConnections.Count > 0 Then
                        Dim values(2) As Double
                        Dim d1, d2 As Double
                        'find max
                        d1 = shellToSpringConnections(0).ReactionMin(2)
                        d2 = shellToSpringConnections(0).ReactionMax(2)
                        values(0) = shellToSpringConnections(0).Reactions(2, slabElements(k).N1.id - slabNodes(0).id)
                        values(1) = shellToSpringConnections(0).Reactions(2, slabElements(k).N2.id - slabNodes(0).id)
                        values(2) = shellToSpringConnections(0).Reactions(2, slabElements(k).N3.id - slabNodes(0).id)

                        Dim mycolors(2) As Color
                        mycolors(0) = Coloring.getColor(values(0), d1, d2, False)
                        mycolors(1) = Coloring.getColor(values(1), d1, d2, False)
                        mycolors(2) = Coloring.getColor(values(2), d1, d2, False)
                        Dim color3 = mycolors
                        MyBrush.CenterColor = Coloring.getColor((values(0) + values(1) + values(2)) / 3, d1, d2, False)
                        MyBrush.SurroundColors = color3

                    Else
                        ' Without spring connections every corner is colored as 0 on a range of -1
                        ' to 1.
                        Dim d1 As Double = -1.0
                        Dim d2 As Double = 1.0
                        Dim values() = {0.0, 0.0, 0.0}
                        Dim mycolors(2) As Color
                        mycolors(0) = Coloring.getColor(values(0), d1, d2, False)
                        mycolors(1) = Coloring.getColor(values(1), d1, d2, False)
                        mycolors(2) = Coloring.getColor(values(2), d1, d2, False)
                        Dim color3 = mycolors
                        MyBrush.CenterColor = Coloring.getColor((values(0) + values(1) + values(2)) / 3, d1, d2, False)
                        MyBrush.SurroundColors = color3
                    End If
                End If
                ' Fills the closed triangle path with the gradient brush.
                g.FillPath(MyBrush, A)
            Catch ex As Exception

            End Try

        Next
    End Sub
    ''' <summary>
    ''' Outlines every element in black on the undeformed x-y projection.
    ''' </summary>
    Friend Sub PlotOriginal(ByRef Myxo As Double, ByRef Myyo As Double, ByRef MyG As MODgraphs.GraphSetting, ByRef Sclp As Double, ByRef g As System.Drawing.Graphics)
        'polygons
        Dim k As Integer
        Dim myp() As Point
        For k = 0 To slabElements.Count - 1
            ReDim myp(2)
            myp(0).X = Myxo + (slabElements(k).N1.x - MyG.Xmin) * Sclp
            myp(0).Y = Myyo + (MyG.Ymax - slabElements(k).N1.y) * Sclp
            myp(1).X = Myxo + (slabElements(k).N2.x - MyG.Xmin) * Sclp
            myp(1).Y = Myyo + (MyG.Ymax - slabElements(k).N2.y) * Sclp
            myp(2).X = Myxo + (slabElements(k).N3.x - MyG.Xmin) * Sclp
            myp(2).Y = Myyo + (MyG.Ymax - slabElements(k).N3.y) * Sclp
            Dim A As New System.Drawing.Drawing2D.GraphicsPath
            A.AddLines(myp)
            A.CloseFigure()
            g.DrawPath(Pens.Black, A)

        Next
    End Sub
    ''' <summary>
    ''' Outlines the elements after moving each node by scale times its interpolated ux and uy.
    ''' </summary>
    Friend Sub PlotDeformedMesh(ByRef Myxo As Double, ByRef Myyo As Double, ByRef MyG As MODgraphs.GraphSetting, ByRef Sclp As Double, ByRef g As System.Drawing.Graphics, ByRef scale As Double)
        'polygons
        Dim k As Integer
        Dim myp() As Point
        For k = 0 To slabElements.Count - 1
            ReDim myp(2)
            myp(0).X = Myxo + (slabElements(k).N1.x + scale * getUxGslabValue(slabElements(k).N1.x, slabElements(k).N1.y, slabElements(k).N1.z) - MyG.Xmin) * Sclp
            ' The y displacement is subtracted because screen y grows downward.
            myp(0).Y = Myyo + (MyG.Ymax - slabElements(k).N1.y - scale * getUyGslabValue(slabElements(k).N1.x, slabElements(k).N1.y, slabElements(k).N1.z)) * Sclp
            myp(1).X = Myxo + (slabElements(k).N2.x + scale * getUxGslabValue(slabElements(k).N2.x, slabElements(k).N2.y, slabElements(k).N2.z) - MyG.Xmin) * Sclp
            myp(1).Y = Myyo + (MyG.Ymax - slabElements(k).N2.y - scale * getUyGslabValue(slabElements(k).N2.x, slabElements(k).N2.y, slabElements(k).N2.z)) * Sclp
            myp(2).X = Myxo + (slabElements(k).N3.x + scale * getUxGslabValue(slabElements(k).N3.x, slabElements(k).N3.y, slabElements(k).N3.z) - MyG.Xmin) * Sclp
            myp(2).Y = Myyo + (MyG.Ymax - slabElements(k).N3.y - scale * getUyGslabValue(slabElements(k).N3.x, slabElements(k).N3.y, slabElements(k).N3.z)) * Sclp
            Dim A As New System.Drawing.Drawing2D.GraphicsPath
            A.AddLines(myp)
            A.CloseFigure()
            g.DrawPath(Pens.SlateGray, A)
        Next
    End Sub
    ''' <summary>
    ''' Interpolates a result at a point using the first element that contains it. Type 0 is s11, 1
    ''' is s12, 2 is s22, 3 is m11, 4 is m12, 5 is m22, 6 is q1, 7 is q2, and 8 to 13 are ux to rz.
    ''' This order differs from the codes used in updateGraphics_Post.
    ''' </summary>
    Public Function getslabValue(ByRef type As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            ' PointInTriangle returns the three weights. For example, weights 0.2, 0.3 and 0.5
            ' with node values 10, 20 and 30 give 23.
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Select Case type
                    Case 0
                        Return m1 * shellResults.s11(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.s11(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.s11(slabElements(i).N3.id - slabNodes(0).id)
                    Case 1
                        Return m1 * shellResults.s12(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.s12(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.s12(slabElements(i).N3.id - slabNodes(0).id)
                    Case 2
                        Return m1 * shellResults.s22(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.s22(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.s22(slabElements(i).N3.id - slabNodes(0).id)
                    Case 3
                        Return m1 * shellResults.m11(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.m11(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.m11(slabElements(i).N3.id - slabNodes(0).id)
                    Case 4
                        Return m1 * shellResults.m12(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.m12(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.m12(slabElements(i).N3.id - slabNodes(0).id)
                    Case 5
                        Return m1 * shellResults.m22(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.m22(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.m22(slabElements(i).N3.id - slabNodes(0).id)
                    Case 6
                        Return m1 * shellResults.q1(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.q1(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.q1(slabElements(i).N3.id - slabNodes(0).id)
                    Case 7
                        Return m1 * shellResults.q2(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.q2(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.q2(slabElements(i).N3.id - slabNodes(0).id)
                    Case 8
                        Return m1 * slabNodes(slabElements(i).N1.id - slabNodes(0).id).ux + m2 * slabNodes(slabElements(i).N2.id - slabNodes(0).id).ux + m3 * slabNodes(slabElements(i).N3.id - slabNodes(0).id).ux
                    Case 9
                        Return m1 * slabNodes(slabElements(i).N1.id - slabNodes(0).id).uy + m2 * slabNodes(slabElements(i).N2.id - slabNodes(0).id).uy + m3 * slabNodes(slabElements(i).N3.id - slabNodes(0).id).uy
                    Case 10
                        Return m1 * slabNodes(slabElements(i).N1.id - slabNodes(0).id).uz + m2 * slabNodes(slabElements(i).N2.id - slabNodes(0).id).uz + m3 * slabNodes(slabElements(i).N3.id - slabNodes(0).id).uz
                    Case 11
                        Return m1 * slabNodes(slabElements(i).N1.id - slabNodes(0).id).rx + m2 * slabNodes(slabElements(i).N2.id - slabNodes(0).id).rx + m3 * slabNodes(slabElements(i).N3.id - slabNodes(0).id).rx
                    Case 12
                        Return m1 * slabNodes(slabElements(i).N1.id - slabNodes(0).id).ry + m2 * slabNodes(slabElements(i).N2.id - slabNodes(0).id).ry + m3 * slabNodes(slabElements(i).N3.id - slabNodes(0).id).ry
                    Case 13
                        Return m1 * slabNodes(slabElements(i).N1.id - slabNodes(0).id).rz + m2 * slabNodes(slabElements(i).N2.id - slabNodes(0).id).rz + m3 * slabNodes(slabElements(i).N3.id - slabNodes(0).id).rz
                End Select
            End If
        Next
        ' A point outside every element, or a type code outside 0 to 13, gives 0.
        Return 0

    End Function
    ''' <summary>
    ''' Smoothed s11 at a point, by the same first-match weighted blend as getslabValue; 0 when no
    ''' element contains the point.
    ''' </summary>
    Public Function getN11slabValue(ByVal x As Double, ByVal y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Return m1 * shellResults.s11(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.s11(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.s11(slabElements(i).N3.id - slabNodes(0).id)
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Smoothed s12 at a point; 0 outside the slab.
    ''' </summary>
    Public Function getN12slabValue(ByVal x As Double, ByVal y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Return m1 * shellResults.s12(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.s12(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.s12(slabElements(i).N3.id - slabNodes(0).id)
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Smoothed s22 at a point; 0 outside the slab.
    ''' </summary>
    Public Function getN22slabValue(ByVal x As Double, ByVal y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Return m1 * shellResults.s22(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.s22(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.s22(slabElements(i).N3.id - slabNodes(0).id)
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Smoothed m11 at a point, used by Plot code 6; 0 outside the slab.
    ''' </summary>
    Public Function getM11slabValue(ByVal x As Double, ByVal y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Return m1 * shellResults.m11(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.m11(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.m11(slabElements(i).N3.id - slabNodes(0).id)
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Smoothed m12 at a point; 0 outside the slab.
    ''' </summary>
    Public Function getM12slabValue(ByVal x As Double, ByVal y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Return m1 * shellResults.m12(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.m12(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.m12(slabElements(i).N3.id - slabNodes(0).id)
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Smoothed m22 at a point, used by Plot code 7; 0 outside the slab.
    ''' </summary>
    Public Function getM22slabValue(ByVal x As Double, ByVal y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Return m1 * shellResults.m22(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.m22(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.m22(slabElements(i).N3.id - slabNodes(0).id)
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Smoothed q1 at a point, used by Plot code 4; 0 outside the slab.
    ''' </summary>
    Public Function getQ1slabValue(ByVal x As Double, ByVal y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Return m1 * shellResults.q1(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.q1(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.q1(slabElements(i).N3.id - slabNodes(0).id)
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Smoothed q2 at a point, used by Plot code 5; 0 outside the slab.
    ''' </summary>
    Public Function getQ2slabValue(ByVal x As Double, ByVal y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Return m1 * shellResults.q2(slabElements(i).N1.id - slabNodes(0).id) + m2 * shellResults.q2(slabElements(i).N2.id - slabNodes(0).id) + m3 * shellResults.q2(slabElements(i).N3.id - slabNodes(0).id)
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Interpolated ux from the node displacements, used by Plot and PlotDeformedMesh; 0 outside
    ''' the slab.
    ''' </summary>
    Public Function getUxGslabValue(ByVal x As Double, ByVal y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Return m1 * slabNodes(slabElements(i).N1.id - slabNodes(0).id).ux + m2 * slabNodes(slabElements(i).N2.id - slabNodes(0).id).ux + m3 * slabNodes(slabElements(i).N3.id - slabNodes(0).id).ux
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Interpolated uy at a point; 0 outside the slab.
    ''' </summary>
    Public Function getUyGslabValue(ByVal x As Double, ByVal y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Return m1 * slabNodes(slabElements(i).N1.id - slabNodes(0).id).uy + m2 * slabNodes(slabElements(i).N2.id - slabNodes(0).id).uy + m3 * slabNodes(slabElements(i).N3.id - slabNodes(0).id).uy
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Interpolated uz at a point, used by Plot code 3; 0 outside the slab.
    ''' </summary>
    Public Function getUzGslabValue(ByVal x As Double, ByVal y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Return m1 * slabNodes(slabElements(i).N1.id - slabNodes(0).id).uz + m2 * slabNodes(slabElements(i).N2.id - slabNodes(0).id).uz + m3 * slabNodes(slabElements(i).N3.id - slabNodes(0).id).uz
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Interpolated rotation rx at a point; 0 outside the slab.
    ''' </summary>
    Public Function getRxGslabValue(ByVal x As Double, ByVal y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Return m1 * slabNodes(slabElements(i).N1.id - slabNodes(0).id).rx + m2 * slabNodes(slabElements(i).N2.id - slabNodes(0).id).rx + m3 * slabNodes(slabElements(i).N3.id - slabNodes(0).id).rx
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Interpolated rotation ry at a point; 0 outside the slab.
    ''' </summary>
    Public Function getRyGslabValue(ByVal x As Double, ByVal y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Return m1 * slabNodes(slabElements(i).N1.id - slabNodes(0).id).ry + m2 * slabNodes(slabElements(i).N2.id - slabNodes(0).id).ry + m3 * slabNodes(slabElements(i).N3.id - slabNodes(0).id).ry
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Interpolated rotation rz at a point; 0 outside the slab.
    ''' </summary>
    Public Function getRzGslabValue(ByVal x As Double, ByVal y As Double, ByRef z As Double) As Double
        Dim m1, m2, m3 As Double
        For i = 0 To slabElements.Count - 1
            If slabElements(i).PointInTriangle(x, y, z, m1, m2, m3) Then
                Return m1 * slabNodes(slabElements(i).N1.id - slabNodes(0).id).rz + m2 * slabNodes(slabElements(i).N2.id - slabNodes(0).id).rz + m3 * slabNodes(slabElements(i).N3.id - slabNodes(0).id).rz
            End If
        Next
        Return 0
    End Function
    Public Function getMyyslabValue(ByVal MyN As Integer, ByVal x As Double, y As Double) As Double
        Return 0
    End Function
    Public Function getqxslabValue(ByVal MyN As Integer, ByVal x As Double, y As Double) As Double
        Return 0
    End Function
    Public Function getqyslabValue(ByVal MyN As Integer, ByVal x As Double, y As Double) As Double
        Return 0
    End Function

End Class
