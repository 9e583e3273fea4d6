' Builds a finite-element body from a prism whose start and end faces are given by the Xi/Yi/Zi
' and Xf/Yf/Zf polygons. The constructor meshes the prism's surface on its own and keeps the
' bounds. AddMesh then puts the same geometry into a shared mesh. ConstructModel takes the nodes
' and tetrahedra of that shared mesh that lie inside this body, renumbers them with counters
' shared across bodies, and gives them this body's properties. The recording methods write
' elements, soil and volume-to-volume interfaces, and per-stage activation to a stream.
' ImportStress reads the stresses back per element.
Imports TriangleNetElements
Imports gmshInterface3D

Public Class FEgenericExtrudedVolume3D
    Inherits FEvolume3D
    Public tag As String
    ''' <summary>
    ''' One flag per construction stage, read by index in defineActivity and recordStage; it must
    ''' cover indices 0 to nstages.
    ''' </summary>
    Public isActive() As Boolean


    Public Mycolor As Color
    Public EmbeddedInSoil As Boolean = True

    Public Xi() As Double
    Public Yi() As Double
    Public Zi() As Double

    Public Xf() As Double
    Public Yf() As Double
    Public Zf() As Double


    ''' <summary>
    ''' Set only by modifyProperties and copied onto each element in ConstructModel, so they must be
    ''' set before that call.
    ''' </summary>
    Private kx As Double
    Private ky As Double
    Private kz As Double
    Private rho As Double
    Private wx As Double
    Private wy As Double
    Private wz As Double

    ''' <summary>
    ''' Filled by constructNodes; the ids are global because they come from the shared NodeId
    ''' counter.
    ''' </summary>
    Public volumeNodes As New List(Of FEnode3D)
    Public volumeElements As New List(Of FEquadTetrahedral3D)

    Public ConnectionToSoil As connectionVolumeToSoil
    Public ConnectionsVolumeToVolume As New List(Of ConnectionVolumeToVolume)

    Public Sub New(ByRef tag As String, ByRef Xi() As Double, ByRef Yi() As Double, ByRef Zi() As Double, ByRef Xf() As Double, ByRef Yf() As Double, ByRef Zf() As Double, ByRef isactive() As Boolean, ByRef EmbeddedInSoil As Boolean)



        Me.tag = tag
        Me.Xi = Xi
        Me.Yi = Yi
        Me.Zi = Zi
        Me.Xf = Xf
        Me.Yf = Yf
        Me.Zf = Zf
        Me.isActive = isactive
        Me.Mycolor = Color.Red
        Me.EmbeddedInSoil = EmbeddedInSoil

        ' The soil connection exists only when embedded, and every later use of it checks the same
        ' flag.
        If EmbeddedInSoil = True Then
            ConnectionToSoil = New connectionVolumeToSoil(Me.tag, 1)
        End If

        ' The surface triangles come from a separate gmsh run on this prism alone, before any
        ' global mesh exists.
        CreatelocTriangles()
        calculateMinMaxCord()

    End Sub

    ''' <summary>
    ''' Only the first three entries of K and w are read. The values reach elements only when
    ''' ConstructModel runs later, so elements built earlier keep the old values.
    ''' </summary>
    Public Sub modifyProperties(ByRef matid As Integer, ByRef rho As Double, ByRef K() As Double, ByRef w() As Double)
        Me.matid = matid
        Me.rho = rho
        kx = K(0)
        ky = K(1)
        kz = K(2)
        Me.wx = w(0)
        Me.wy = w(1)
        Me.wz = w(2)
    End Sub

    ''' <summary>
    ''' Writes a geometry file to GMSH3Ddirectory, meshes it at order 1 and reads the result back.
    ''' Each linear triangle becomes a surfaceTriangle with zero ids. Triangles are appended without
    ''' clearing, so each call adds another set.
    ''' </summary>
    Public Sub CreatelocTriangles()
        Dim Gmsh3Dinput As New Gmsh3D
        Gmsh3Dinput.addExtrudedPolygonArb(Xi, Yi, Zi, Xf, Yf, Zf)

        Gmsh3Dinput.outMesh2Dsurfaces(GMSH3Ddirectory & "\MeshInput.geo")
        Gmsh3Dinput.meshorder = 1
        Gmsh3Dinput.rungmsh3D(GMSH3Ddirectory)
        Gmsh3Dinput.ReadMesh(GMSH3Ddirectory)
        For i As Integer = 0 To Gmsh3Dinput.TriangleLinearElements.Count - 1
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, Gmsh3Dinput.TriangleLinearElements(i).N1.x, Gmsh3Dinput.TriangleLinearElements(i).N1.y, Gmsh3Dinput.TriangleLinearElements(i).N1.z), New surfacePoint(0, Gmsh3Dinput.TriangleLinearElements(i).N2.x, Gmsh3Dinput.TriangleLinearElements(i).N2.y, Gmsh3Dinput.TriangleLinearElements(i).N2.z), New surfacePoint(0, Gmsh3Dinput.TriangleLinearElements(i).N3.x, Gmsh3Dinput.TriangleLinearElements(i).N3.y, Gmsh3Dinput.TriangleLinearElements(i).N3.z)))

        Next
    End Sub

    ''' <summary>
    ''' The kx, ky, kz parameters hide the private fields of the same name; they go only to the new
    ''' connection and leave the body's own values unchanged. The connection records this body's tag
    ''' as its first volume.
    ''' </summary>
    Public Sub addVolumeToVolumeConnection(ByRef voltag As String, ByRef connectionType As Integer, ByRef kx As Double, ByRef ky As Double, ByRef kz As Double)
        ConnectionsVolumeToVolume.Add(New ConnectionVolumeToVolume(tag, voltag, kx, ky, kz))
    End Sub




    ''' <summary>
    ''' Adds the same prism to the shared mesh builder, so ConstructModel can later find this body's
    ''' part of the combined mesh by position.
    ''' </summary>
    Public Overrides Sub AddMesh(ByRef mesh3d As Gmsh3D)
        mesh3d.addExtrudedPolygonArb(Xi, Yi, Zi, Xf, Yf, Zf)
    End Sub

    ''' <summary>
    ''' Starts far below any real coordinate, so the result is the largest z on either face. For
    ''' example, Zi={0,0,0} and Zf={-5,-5,-5} give 0. If both arrays are empty it returns -1E11.
    ''' </summary>
    Public Function calculateTop() As Double
        Dim out As Double = -1.0E+11
        For i As Integer = 0 To Zi.GetUpperBound(0)
            out = Math.Max(out, Zi(i))
        Next
        For i As Integer = 0 To Zf.GetUpperBound(0)
            out = Math.Max(out, Zf(i))
        Next
        Return out
    End Function

    Friend Sub locateSoilInterface(ByRef system As systematicFEMmodel3D)
        If EmbeddedInSoil = True Then
            ConnectionToSoil.locateSoilInterface(Me, system.soilNodes)

        End If

    End Sub


    ''' <summary>
    ''' NodeId and EleId are running counters passed by reference, so calling this for each body in
    ''' turn gives ids that do not overlap. Nodes is the model-wide list, and this body's nodes are
    ''' appended to it.
    ''' </summary>
    Public Sub ConstructModel(ByRef mesh3D As Gmsh3D, ByRef Nodes As List(Of FEnode3D), ByRef NodeId As Integer, ByRef EleId As Integer, ByRef geotol As Double)
        ' we create a binary table to transfer from gmsh node id to fem node id
        Dim meshNodesBinary(mesh3D.nodes.Count - 1) As Integer
        ' Fills the lookup table from gmsh node index to FEM number; nodes outside this body stay
        ' at -100.
        constructNodes(meshNodesBinary, mesh3D, NodeId, geotol)
        For i As Integer = 0 To volumeNodes.Count - 1
            Nodes.Add(volumeNodes(i))
        Next
        ' then we construct the elements

        For i As Integer = 0 To mesh3D.TetraQuadElements.Count - 1
            ' An element belongs to this body when its centroid passes the quick box test and then
            ' the exact inside test.
            If InMinMaxBox(mesh3D.TetraQuadElements(i).xc, mesh3D.TetraQuadElements(i).yc, mesh3D.TetraQuadElements(i).zc) Then
                If pointInVolume(mesh3D.TetraQuadElements(i).xc, mesh3D.TetraQuadElements(i).yc, mesh3D.TetraQuadElements(i).zc) Then
                    volumeElements.Add(mesh3D.TetraQuadElements(i).copyme)
                    ' The gmsh node ids are 1-based. For example, gmsh node 7 reads slot 6; if
                    ' constructNodes stored 41 there, the element gets id 42, which matches the
                    ' FEnode3D created with NodeId+1.
                    volumeElements(volumeElements.Count - 1).N1.id = meshNodesBinary(volumeElements(volumeElements.Count - 1).N1.id - 1) + 1
                    volumeElements(volumeElements.Count - 1).N2.id = meshNodesBinary(volumeElements(volumeElements.Count - 1).N2.id - 1) + 1
                    volumeElements(volumeElements.Count - 1).N3.id = meshNodesBinary(volumeElements(volumeElements.Count - 1).N3.id - 1) + 1
                    volumeElements(volumeElements.Count - 1).N4.id = meshNodesBinary(volumeElements(volumeElements.Count - 1).N4.id - 1) + 1
                    volumeElements(volumeElements.Count - 1).N5.id = meshNodesBinary(volumeElements(volumeElements.Count - 1).N5.id - 1) + 1
                    volumeElements(volumeElements.Count - 1).N6.id = meshNodesBinary(volumeElements(volumeElements.Count - 1).N6.id - 1) + 1
                    volumeElements(volumeElements.Count - 1).N7.id = meshNodesBinary(volumeElements(volumeElements.Count - 1).N7.id - 1) + 1
                    volumeElements(volumeElements.Count - 1).N8.id = meshNodesBinary(volumeElements(volumeElements.Count - 1).N8.id - 1) + 1
                    volumeElements(volumeElements.Count - 1).N9.id = meshNodesBinary(volumeElements(volumeElements.Count - 1).N9.id - 1) + 1
                    volumeElements(volumeElements.Count - 1).N10.id = meshNodesBinary(volumeElements(volumeElements.Count - 1).N10.id - 1) + 1
                    ' The properties come from modifyProperties and the inherited matid.
                    volumeElements(volumeElements.Count - 1).matId = matid
                    volumeElements(volumeElements.Count - 1).wx = wx
                    volumeElements(volumeElements.Count - 1).wy = wy
                    volumeElements(volumeElements.Count - 1).wz = wz
                    volumeElements(volumeElements.Count - 1).rho = rho
                    volumeElements(volumeElements.Count - 1).Kx = kx
                    volumeElements(volumeElements.Count - 1).Ky = ky
                    volumeElements(volumeElements.Count - 1).Kz = kz
                    ' Element ids are consecutive within this body, and ImportStress relies on
                    ' that.
                    volumeElements(volumeElements.Count - 1).eleId = EleId + 1
                    EleId += 1
                End If
            End If
        Next
        If EmbeddedInSoil = True Then
            ' Soil interface elements take their ids from the same counter, after this body's
            ' tetrahedra.
            ConnectionToSoil.CreateInterface(Me, EleId)
        End If
    End Sub

    ''' <summary>
    ''' Each accepted node stores the counter value before it is increased, so the table holds the
    ''' 0-based number and the node's id is that number plus one.
    ''' </summary>
    Public Sub constructNodes(ByRef MeshBinary() As Integer, ByRef mesh3D As Gmsh3D, ByRef NodeId As Integer, ByRef geotol As Double)
        For i As Integer = 0 To MeshBinary.GetUpperBound(0)
            MeshBinary(i) = -100
        Next
        For i As Integer = 0 To mesh3D.nodes.Count - 1
            If InMinMaxBox(mesh3D.nodes(i).x, mesh3D.nodes(i).y, mesh3D.nodes(i).z) Then
                If pointInVolume(mesh3D.nodes(i).x, mesh3D.nodes(i).y, mesh3D.nodes(i).z) Then
                    volumeNodes.Add(New FEnode3D(NodeId + 1, mesh3D.nodes(i).x, mesh3D.nodes(i).y, mesh3D.nodes(i).z, 3))
                    MeshBinary(i) = NodeId
                    NodeId += 1
                End If

            End If
        Next
    End Sub

    Friend Sub ConstructInterfaces(ByRef System As systematicFEMmodel3D, ByRef eleid As Integer)
        For i As Integer = 0 To ConnectionsVolumeToVolume.Count - 1
            ' The other body is looked up by its tag on the system; interface element ids continue
            ' from eleid.
            ConnectionsVolumeToVolume(i).createInterface(Me, System.getComponent(ConnectionsVolumeToVolume(i).volTag2), eleid)
        Next
    End Sub

    ''' <summary>
    ''' A cheap bounding-box test, widened by tolEle on every side, used before the more exact
    ''' inside test.
    ''' </summary>
    Public Function InMinMaxBox(ByRef xo As Double, ByRef yo As Double, ByRef zo As Double) As Boolean
        If xo <= xmax + tolEle And xo >= xmin - tolEle Then
            If yo <= ymax + tolEle And yo >= ymin - tolEle Then
                If zo <= zmax + tolEle And zo >= zmin - tolEle Then

                    Return True

                End If
            End If
        End If
        Return False

    End Function


    ''' <summary>
    ''' VB array bounds are inclusive, so each array has nstages+1 entries, indexed 0 to nstages.
    ''' Each node and element gets its own array with the same stage flags as the body.
    ''' </summary>
    Public Sub defineActivity(ByRef nstages As Integer)

        For i As Integer = 0 To volumeNodes.Count - 1
            volumeNodes(i).Active = New Boolean(nstages) {}
        Next
        For i As Integer = 0 To volumeElements.Count - 1
            volumeElements(i).Active = New Boolean(nstages) {}
        Next

        For i As Integer = 0 To nstages
            For nd As Integer = 0 To volumeNodes.Count - 1
                volumeNodes(nd).Active(i) = isActive(i)
            Next
            For nd As Integer = 0 To volumeElements.Count - 1
                volumeElements(nd).Active(i) = isActive(i)
            Next
        Next
    End Sub


    Public Sub record(ByRef outputfile As IO.StreamWriter)
        For i As Integer = 0 To volumeElements.Count - 1
            volumeElements(i).record(outputfile)
        Next
        If EmbeddedInSoil = True Then
            ConnectionToSoil.record(outputfile)

        End If
    End Sub

    Public Sub recordInterfaces(ByRef outputfile As IO.StreamWriter)
        For i As Integer = 0 To ConnectionsVolumeToVolume.Count - 1
            ConnectionsVolumeToVolume(i).record(outputfile)
        Next
    End Sub

    Public Sub recordStage(ByRef outputfile As IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)

        ' The body counts as off at a stage if the structure is disabled or its own flag is False;
        ' then every element and node is deactivated. Otherwise only the element body-load lines
        ' are written.
        If disablestruct = True Or isActive(stg) = False Then
            For i As Integer = 0 To volumeElements.Count - 1
                outputfile.WriteLine("EleDeactivate " & volumeElements(i).eleId)
            Next
            For i As Integer = 0 To volumeNodes.Count - 1
                outputfile.WriteLine("NodeDeactivate " & volumeNodes(i).id)
            Next
        Else
            For i As Integer = 0 To volumeElements.Count - 1
                volumeElements(i).recordBodyLoad(outputfile)
            Next
        End If

        If EmbeddedInSoil = True Then
            ' The connections get the opposite of the "off" test. For example, disablestruct=False
            ' with isActive(stg)=True passes True.
            ConnectionToSoil.recordStage(outputfile, stg, Not (disablestruct = True Or isActive(stg) = False))
        End If
        For i As Integer = 0 To ConnectionsVolumeToVolume.Count - 1
            ConnectionsVolumeToVolume(i).recordStage(outputfile, Not (disablestruct = True Or isActive(stg) = False))
        Next

    End Sub


    ''' <summary>
    ''' Row eleId-1 holds the element's values. Columns 6p+1 to 6p+6 are the six components at point
    ''' p, so p=2 reads columns 13 to 18. The stg argument is not used here.
    ''' </summary>
    Public Sub Import(ByRef stresses(,) As Double, ByRef stg As Integer)
        If Not volumeElements.Count = 0 Then
            For e As Integer = 0 To volumeElements.Count - 1
                For p As Integer = 0 To 3
                    volumeElements(e).Sxx(p) = stresses(volumeElements(e).eleId - 1, 6 * p + 1)
                    volumeElements(e).Syy(p) = stresses(volumeElements(e).eleId - 1, 6 * p + 2)
                    volumeElements(e).Szz(p) = stresses(volumeElements(e).eleId - 1, 6 * p + 3)
                    volumeElements(e).Sxy(p) = stresses(volumeElements(e).eleId - 1, 6 * p + 4)
                    volumeElements(e).Szx(p) = stresses(volumeElements(e).eleId - 1, 6 * p + 5)
                    volumeElements(e).Syz(p) = stresses(volumeElements(e).eleId - 1, 6 * p + 6)

                Next
            Next
            SmoothingStresses()
        End If

    End Sub

    Public Sub Import(ByRef stg As Integer)
        ImportStress(stg)
    End Sub
    Public Sub ImportStress(ByRef stg As Integer)
        If Not volumeElements.Count = 0 Then
            ' The file number is one more than the stage index, so stage 0 reads OUTstress1.txt.
            Dim filename = FEMsolutionsDirectory & "FEM3D/results/OUTstress" & stg + 1 & ".txt"
            Dim SRc As New IO.StreamReader(filename)
            ' Skips the lines of elements numbered before this body. This assumes one line per
            ' element in id order and the consecutive ids given by ConstructModel.
            For i As Integer = 1 To volumeElements(0).eleId - 1
                SRc.ReadLine()
            Next
            For e As Integer = 0 To volumeElements.Count - 1
                Try
                    ' The text fields are converted to Double implicitly. A line that fails to
                    ' parse is skipped, and that element keeps its earlier stresses.
                    Dim values() As String = SRc.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                    For p As Integer = 0 To 3
                        volumeElements(e).Sxx(p) = values(6 * p + 1)
                        volumeElements(e).Syy(p) = values(6 * p + 2)
                        volumeElements(e).Szz(p) = values(6 * p + 3)
                        volumeElements(e).Sxy(p) = values(6 * p + 4)
                        volumeElements(e).Szx(p) = values(6 * p + 5)
                        volumeElements(e).Syz(p) = values(6 * p + 6)

                    Next
                Catch ex As Exception

                End Try
            Next
            SRc.Close()
            SmoothingStresses()
        End If
    End Sub
    Public Sub SmoothingStresses()

    End Sub


    Public Sub adjustMinMax(ByVal shellResultsCoordinator As shellResultsCoordinator)
        For i As Integer = 0 To volumeNodes.Count - 1
        Next

    End Sub


    Public Sub updateGraphics_Mesh()
        ' Rebuilt only when nodes exist; otherwise the previous graphics list is kept.
        If Not volumeNodes.Count = 0 Then
            graphicObjects3d_mesh.Clear()
            For el As Integer = 0 To volumeElements.Count - 1
                graphicObjects3d_mesh.Add(volumeElements(el).renderObject(Mycolor, False, 0.0))
            Next
        End If
    End Sub
    Private graphicObjects3d_mesh As New List(Of GraphicsObjectInt)
    Public Sub renderGraphics_Mesh()
        ' Each element is drawn as a wireframe and then as a lit surface.
        For el As Integer = 0 To graphicObjects3d_mesh.Count - 1
            graphicObjects3d_mesh(el).drawWire()
            graphicObjects3d_mesh(el).drawGraphicsLight()

        Next
    End Sub
    Private graphicObjects3D_post As GraphicsObjectInt

    Public Sub updateGraphics_Post(ByRef slabFEMresults As Integer, ByRef shellResultsCoordinator As shellResultsCoordinator, ByRef showdeform As Boolean, ByRef deformscale As Double)

    End Sub

    Public Sub renderGraphics_Post()

    End Sub
End Class
