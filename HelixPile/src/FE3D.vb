' Turns line loads, planar contraction zones and planar surface loads into per-stage records for a
' soil finite element input file, and builds their 3D drawings. Each object keeps its geometry and
' per-stage load and activity arrays, and builds a line or plane from the given points. Planar
' outlines are split into triangles: by hand for three or four points, and through Gmsh otherwise.
' Once the soil mesh exists, a FindSoil... call collects the mesh nodes on the line, or the nodes
' or tetrahedral faces inside the outline, and record then writes them for one stage, so the
' collection must come first. updateGraphics fills a private list of drawing objects that
' renderGraphics then draws.
Imports DeepEx

'#####################################################################################
'#####################################################################################
'#####################################################################################
'Add classes for soild objects 
'load and contraction

'#####################################################################################
Public Class FElinearloadSoil3D
    'NetForce is provided in force per unit length
    Public qx() As Double
    ''' <summary>
    ''' qx, qy and qz hold one load component per stage, and every method reads them with the same
    ''' stage index as isActive.
    ''' </summary>
    Public qy() As Double
    Public qz() As Double
    Public x1 As Double
    Public y1 As Double
    Public z1 As Double
    Public x2 As Double
    Public y2 As Double
    Public z2 As Double
    ''' <summary>
    ''' Built once in the constructor from the two end points; FindSoilNodes uses it to test which
    ''' soil nodes lie on the segment.
    ''' </summary>
    Public Line As FEline3D
    Public isActive() As Boolean
    Public MeshRefinement As Double

    ''' <summary>
    ''' After FindSoilNodes the entries are ordered by distance from (x1,y1,z1), and Leq(i) belongs
    ''' to LoadNodes(i).
    ''' </summary>
    Public LoadNodes As New List(Of FEnode3D) 'Nodes within the load region
    Public Leq As New List(Of Double) 'distributed length of the force
    ''' <summary>
    ''' Arrays are stored as references, so later changes the caller makes to qx, qy, qz or isActive
    ''' are seen here.
    ''' </summary>
    Sub New(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByRef qx() As Double, ByRef qy() As Double, ByRef qz() As Double, ByRef isActive() As Boolean, ByRef meshrefinement As Double)
        Me.MeshRefinement = meshrefinement
        Me.isActive = isActive
        Me.x1 = x1
        Me.y1 = y1
        Me.z1 = z1
        Me.x2 = x2
        Me.y2 = y2
        Me.z2 = z2
        Me.qx = qx
        Me.qy = qy
        Me.qz = qz
        Me.Line = New FEline3D(x1, y1, z1, x2, y2, z2)
    End Sub
    ''' <summary>
    ''' Registers the two end points with the Gmsh model through addgetPoint, then the segment
    ''' between them.
    ''' </summary>
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)
        Dim pt1 As Integer = mesh3d.addgetPoint(x1, y1, z1)
        Dim pt2 As Integer = mesh3d.addgetPoint(x2, y2, z2)
        Dim linetag As Integer
        mesh3d.addgetsegment(mesh3d.points(pt1), mesh3d.points(pt2), linetag)

    End Sub
    ''' <summary>
    ''' The order matters: nodes are appended first, then sorted along the line, and only then does
    ''' adjustLeq read the gaps between neighbouring sorted nodes.
    ''' </summary>
    Public Sub FindSoilNodes(ByRef soilNodes As List(Of FEnode3D))

        For i As Integer = 0 To soilNodes.Count - 1
            If Me.Line.isInLineSegment(soilNodes(i).x, soilNodes(i).y, soilNodes(i).z) Then
                Me.LoadNodes.Add(soilNodes(i).copyme)
            End If
        Next


        'sort nodes by distance
        NodeSortBydistance(Me.x1, Me.y1, Me.z1, Me.LoadNodes, False)
        adjustLeq()
    End Sub
    ''' <summary>
    ''' Insertion sort by straight distance from (xo,yo,zo), done on new node objects built from id,
    ''' coordinates and Ndof; distances 3, 1, 2 come out as 1, 2, 3, and equal distances keep their
    ''' earlier order because of the &lt;= test.
    ''' </summary>
    Public Sub NodeSortBydistance(ByRef xo As Double, ByRef yo As Double, ByRef zo As Double, ByRef nodelist As List(Of FEnode3D), ByRef keepIds As Boolean)
        Dim id As Integer  'dummy node id variable
        Dim i As Integer  ' dummy variable to assist sorting
        Dim dist1 As Double 'distances used in sorting
        Dim dummy As New List(Of FEnode3D)
        For i = 0 To nodelist.Count - 1
            dummy.Add(New FEnode3D(nodelist(i).id, nodelist(i).x, nodelist(i).y, nodelist(i).z, nodelist(i).Ndof))
        Next
        ' Starts at 1 because a single entry is already sorted; an empty or one-node list comes
        ' back as an unchanged new copy.
        For j = 1 To dummy.Count - 1
            dist1 = System.Math.Sqrt((dummy(j).y - yo) ^ 2 + (dummy(j).x - xo) ^ 2 + (dummy(j).z - zo) ^ 2)
            ' With keepIds False the id moves with the coordinates; with True the ids stay in
            ' their list slots and only the coordinates move.
            If keepIds = False Then
                id = dummy(j).id
            End If
            Dim dummyx As Double = dummy(j).x
            Dim dummyy As Double = dummy(j).y
            Dim dummyz As Double = dummy(j).z
            ' Shifts each farther node up one slot; if no nearer node stops the loop, i ends at -1
            ' and the held node lands at index 0.
            For i = j - 1 To 0 Step -1
                If System.Math.Sqrt((dummy(i).y - yo) ^ 2 + (dummy(i).x - xo) ^ 2 + (dummy(i).z - zo) ^ 2) <= dist1 Then
                    Exit For
                Else
                    dummy(i + 1).y = dummy(i).y
                    If keepIds = False Then dummy(i + 1).id = dummy(i).id
                    dummy(i + 1).x = dummy(i).x
                    dummy(i + 1).z = dummy(i).z
                End If
            Next
            dummy(i + 1).y = dummyy
            dummy(i + 1).x = dummyx
            dummy(i + 1).z = dummyz
            If keepIds = False Then dummy(i + 1).id = id ' if dummy(j).id isn't readily available as an integer

        Next j
        ' Because nodelist is ByRef, the caller's variable now refers to the sorted new list.
        nodelist = dummy
    End Sub
    ''' <summary>
    ''' Gives each node a tributary length, so that the load per length times Leq is a nodal force.
    ''' </summary>
    Public Sub adjustLeq()
        'load this is the load over the total length of the origional line
        'we need to know the spacing between nodes to know how to distribute the load
        ' Leq is the length over which the net force is distributed
        ' h1+h2
        'if leq at the first and last node is only 1/2 and the total at any other is the sum of 1/2 to adjacent neighbors
        ' |_______|______|______|________|
        ' with distributed load in each direction vx, vy, vz              

        If LoadNodes.Count < 2 Then Return
        ' The first node takes only half the gap to its single neighbour.
        Leq.Add(NodeDist(LoadNodes(0), LoadNodes(1)) / 2)
        For imc = 1 To LoadNodes.Count - 2
            Leq.Add(NodeDist(LoadNodes(imc), LoadNodes(imc - 1)) / 2 + NodeDist(LoadNodes(imc), LoadNodes(imc + 1)) / 2)
        Next
        ' Nodes at distances 0, 1 and 3 get Leq of 0.5, 1.5 and 1.0, which sums to the 3 between
        ' the outer nodes.
        Leq.Add(NodeDist(LoadNodes(LoadNodes.Count - 1), LoadNodes(LoadNodes.Count - 2)) / 2)
    End Sub
    Public Function NodeDist(ByRef n1 As FEnode3D, ByRef n2 As FEnode3D) As Double
        Return Math.Sqrt((n1.x - n2.x) ^ 2 + (n1.y - n2.y) ^ 2 + (n1.z - n2.z) ^ 2)
    End Function
    ''' <summary>
    ''' Writes one nodal force per load node, found as load per length times Leq; with qx = 10 and
    ''' Leq = 1.5 the x force is 15.
    ''' </summary>
    Public Sub record(ByRef outputfile As System.IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        ' Or evaluates both sides, so isActive(stg) must be a valid index even when disablestruct
        ' is True.
        If disablestruct Or isActive(stg) = False Then Exit Sub
        ' write the nodal load information,. "pointload" followed by node number (id) and the load in each direction.
        For i As Integer = 0 To LoadNodes.Count - 1
            'pointload" followed by node number (id)  and the  load in each direction.
            outputfile.WriteLine("pointload " & LoadNodes(i).id & " " & qx(stg) * Leq(i) & " " & qy(stg) * Leq(i) & " " & qz(stg) * Leq(i))
        Next
    End Sub
    ''' <summary>
    ''' color is ByRef, so turning it gray for an inactive stage also changes the caller's variable.
    ''' </summary>
    Public Sub updateGraphics(ByRef Arrow_t As Double, ByRef scale_trap As Double, ByRef stg As Integer, ByRef color As System.Drawing.Color)

        If isActive(stg) = False Then
            color = Drawing.Color.DarkSlateGray
        End If

        graphicObjects3D.Clear()
        ' The list is already cleared, so a zero load leaves nothing to draw.
        If qx(stg) = 0 And qy(stg) = 0 And qz(stg) = 0 Then Return
        Dim dummyArrow = New GraphicsObjectInt
        ' Arrow at the first end, raised 0.1 in z, pointing along the load with length scale_trap
        ' times its magnitude; q = (3,0,4) with scale 0.1 gives 0.5.
        dummyArrow.createArrow(New Single() {x1, y1, 0.1 + z1}, New Single() {qx(stg), qy(stg), qz(stg)}, Arrow_t, scale_trap * Math.Sqrt(qx(stg) ^ 2 + qy(stg) ^ 2 + qz(stg) ^ 2), color)
        graphicObjects3D.Add(dummyArrow)
        Dim dummyArrow2 = New GraphicsObjectInt
        dummyArrow2.createArrow(New Single() {x2, y2, 0.1 + z2}, New Single() {qx(stg), qy(stg), qz(stg)}, Arrow_t, scale_trap * Math.Sqrt(qx(stg) ^ 2 + qy(stg) ^ 2 + qz(stg) ^ 2), color)
        graphicObjects3D.Add(dummyArrow2)
        Dim tractionArrow = New GraphicsObjectInt
        ' Four-corner band between the load line and a copy shifted by -q times scale_trap, so the
        ' arrows end on the line; q = (0,0,-10) with scale 0.1 puts the far edge at z+1.1 against
        ' z+0.1.
        tractionArrow.createPerimeter(New Double() {x1 - qx(stg) * scale_trap, x2 - qx(stg) * scale_trap, x2, x1},
                                      New Double() {y1 - qy(stg) * scale_trap, y2 - qy(stg) * scale_trap, y2, y1},
                                      New Double() {z1 - qz(stg) * scale_trap + 0.1, z2 - qz(stg) * scale_trap + 0.1, z2 + 0.1, z1 + 0.1}, color)
        graphicObjects3D.Add(tractionArrow)

    End Sub
    ''' <summary>
    ''' Rebuilt by updateGraphics and drawn by renderGraphics.
    ''' </summary>
    Private graphicObjects3D As New List(Of GraphicsObjectInt)
    ''' <summary>
    ''' Each object is drawn as a wire and then as a filled shape.
    ''' </summary>
    Public Sub renderGraphics()
        For i = 0 To graphicObjects3D.Count - 1
            graphicObjects3D(i).drawWire()
            graphicObjects3D(i).drawGraphics()


        Next
    End Sub
    ''' <summary>
    ''' Largest resultant load over all stages, whether active or not, with 0 as the floor; the loop
    ''' runs to qz's upper bound, so qx and qy need at least as many entries.
    ''' </summary>
    Public Function getMaxLoad() As Double
        Dim maxLoad As Double = 0
        For i = 0 To qz.GetUpperBound(0)
            maxLoad = System.Math.Max(maxLoad, Math.Sqrt(qx(i) ^ 2 + qy(i) ^ 2 + qz(i) ^ 2))
        Next
        Return maxLoad
    End Function

End Class


'#####################################################################################
Public Class FEplaneContractionSoil3D
    Public tag As String
    ''' <summary>
    ''' Perimeter coordinates copied from the constructor's nodes; their order defines the outline.
    ''' </summary>
    Public xp() As Double
    Public yp() As Double
    Public zp() As Double

    Public Plane As FEplane3D
    ''' <summary>
    ''' Triangles covering the outline, which withinperimeter tests points against.
    ''' </summary>
    Public meshTriangles As New List(Of surfaceTriangle)
    ''' <summary>
    ''' Records the prescribed displacement for each captured node.
    ''' </summary>
    Public imposeDisp As FEimposedDispShell3D
    Public isActive() As Boolean
    Public includeperimeter As Boolean

    ''' <summary>
    ''' Needs at least three perimeter nodes, because the plane is built from the first three; the
    ''' triangles are built at once.
    ''' </summary>
    Sub New(ByRef tag As String, ByRef perimeter As List(Of FEnode3D), ByRef imposeDisp As FEimposedDispShell3D, ByRef isActive() As Boolean, ByRef IncludePerimeter As Boolean)
        Me.tag = tag
        Me.isActive = isActive
        Me.imposeDisp = imposeDisp
        includeperimeter = IncludePerimeter

        ReDim xp(perimeter.Count - 1)
        ReDim yp(perimeter.Count - 1)
        ReDim zp(perimeter.Count - 1)

        For i = 0 To perimeter.Count - 1
            xp(i) = perimeter(i).x
            yp(i) = perimeter(i).y
            zp(i) = perimeter(i).z
        Next
        Me.Plane = New FEplane3D(xp(0), yp(0), zp(0), xp(1), yp(1), zp(1), xp(2), yp(2), zp(2))
        createLocTriangles()
    End Sub
    ''' <summary>
    ''' Clears first, so a repeated call rebuilds the triangles; four points are split as a fan from
    ''' point 0 into (0,1,2) and (0,2,3).
    ''' </summary>
    Public Sub createLocTriangles()
        meshTriangles.Clear()
        If xp.GetUpperBound(0) = 3 Then
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, xp(0), yp(0), zp(0)), New surfacePoint(0, xp(1), yp(1), zp(1)), New surfacePoint(0, xp(2), yp(2), zp(2))))
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, xp(0), yp(0), zp(0)), New surfacePoint(0, xp(2), yp(2), zp(2)), New surfacePoint(0, xp(3), yp(3), zp(3))))
        ElseIf xp.GetUpperBound(0) = 2 Then 'simple triangle 
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, xp(0), yp(0), zp(0)), New surfacePoint(0, xp(1), yp(1), zp(1)), New surfacePoint(0, xp(2), yp(2), zp(2))))
        Else
            AddGmshTriangles(xp, yp, zp, meshTriangles)
        End If

    End Sub
    ''' <summary>
    ''' Triangulates the outline with Gmsh and adds the triangles to meshTriangles.
    ''' </summary>
    Friend Shared Sub AddGmshTriangles(xp() As Double, yp() As Double, zp() As Double, meshTriangles As List(Of surfaceTriangle))
        ' A new Gmsh3D for each call; the outline is written as a .geo file, meshed and read back.
        Dim TriangleMesh As New Gmsh3D
        TriangleMesh.addplanarSurfaceMultiPoints(xp, yp, zp)
        TriangleMesh.outMesh2Dsurfaces(ModMain.GMSH3Ddirectory & "\MeshInput.geo")
        ' Set after the .geo file is written but before Gmsh runs, so only linear triangles are
        ' read back.
        TriangleMesh.meshorder = 1
        TriangleMesh.rungmsh3D(ModMain.GMSH3Ddirectory)
        TriangleMesh.ReadMesh(ModMain.GMSH3Ddirectory)
        ' Only the three corner nodes of each linear triangle are kept, each triangle tagged 0.
        For i = 0 To TriangleMesh.TriangleLinearElements.Count - 1
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, TriangleMesh.TriangleLinearElements(i).N1.x, TriangleMesh.TriangleLinearElements(i).N1.y, TriangleMesh.TriangleLinearElements(i).N1.z),
                                                  New surfacePoint(0, TriangleMesh.TriangleLinearElements(i).N2.x, TriangleMesh.TriangleLinearElements(i).N2.y, TriangleMesh.TriangleLinearElements(i).N2.z),
                                                  New surfacePoint(0, TriangleMesh.TriangleLinearElements(i).N3.x, TriangleMesh.TriangleLinearElements(i).N3.y, TriangleMesh.TriangleLinearElements(i).N3.z)))
        Next
    End Sub
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)

    End Sub
    ''' <summary>
    ''' Holds the soil node objects themselves, as added from soilNodes.
    ''' </summary>
    Public ImposedNodes As New List(Of FEnode3D) 'Nodes within the load region, for this plane only
    ''' <summary>
    ''' Clears first, so repeated calls replace the result; a node must lie in the plane and also
    ''' inside one of the outline triangles.
    ''' </summary>
    Public Sub FindSoilNodesAndElements(ByRef soilNodes As List(Of FEnode3D))
        ImposedNodes.Clear()

        For i As Integer = 0 To soilNodes.Count - 1

            If Me.Plane.IsInPlane(soilNodes(i).x, soilNodes(i).y, soilNodes(i).z) Then
                If Me.withinperimeter(soilNodes(i).x, soilNodes(i).y, soilNodes(i).z) Then
                    Me.ImposedNodes.Add(soilNodes(i))
                End If
            End If

        Next
    End Sub
    ''' <summary>
    ''' True at the first triangle that contains the point; False when no triangle does, and also
    ''' when there are no triangles.
    ''' </summary>
    Public Function withinperimeter(ByVal xo As Double, ByVal yo As Double, ByVal zo As Double) As Boolean
        For i = 0 To Me.meshTriangles.Count - 1
            If Me.meshTriangles(i).withinTriangle(xo, yo, zo) Then Return True
        Next
        Return False
    End Function
    Public Function OnPerimeter(ByVal xo As Double, ByVal yo As Double, ByVal zo As Double) As Boolean

    End Function
    ''' <summary>
    ''' Both conditions are evaluated; for each captured node active at this stage the imposed
    ''' displacement writes its own entry with the node's id and position.
    ''' </summary>
    Public Sub record(ByRef outputfile As System.IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        If disablestruct Or isActive(stg) = False Then Exit Sub
        For i = 0 To ImposedNodes.Count - 1
            If ImposedNodes(i).Active(stg) Then
                imposeDisp.record(outputfile, stg, ImposedNodes(i).id, ImposedNodes(i).x, ImposedNodes(i).y, ImposedNodes(i).z)
            End If
        Next
    End Sub
End Class

' to define a plane within which to distribute a load.  
' This load can be constant over the elements or be defined at each node and linearly interpolated 
' (How to linearly interpolation within an element to create net force for each element)
' Load is set as stress --  force per area along each surface
'   (Distributed load defined as the force per unit area in the global frame. 
'   x direction forces qy point in local x (as defined above),  
'   y direction forces qy point in local y
Public Class FEplaneloadSoil3D
    Public tag As String
    Public xp() As Double
    Public yp() As Double
    Public zp() As Double
    Public qx() As Double
    Public qy() As Double
    ''' <summary>
    ''' In the constant-load constructor qz is stored with its sign flipped.
    ''' </summary>
    Public qz() As Double

    ''' <summary>
    ''' Selects which arrays record and the graphics use; with field loads, qx, qy and qz are never
    ''' allocated and only the _NC arrays are filled.
    ''' </summary>
    Public NonConstantPressure As Boolean = False 'True if FEpressureField used
    Public qx_NC() As FEpressureField3D
    Public qy_NC() As FEpressureField3D
    Public qz_NC() As FEpressureField3D

    Public Plane As FEplane3D
    Public meshTriangles As New List(Of surfaceTriangle)
    Public isActive() As Boolean

    ''' <summary>
    ''' One entry per element found, and loadElementFaces(i) gives the face index 0 to 3 of
    ''' loadElements(i).
    ''' </summary>
    Public loadElements As New List(Of FEquadTetrahedral3D) 'Nodes within the load region


    Public loadElementFaces As New List(Of Integer) 'if in contact on
    Public MeshRefinement As Double

    ''' <summary>
    ''' Stage arrays get nSTmax+1 entries, and stages past the last given one repeat it; with
    ''' isActive1 up to stage 2 and nSTmax 5, stages 3 to 5 copy stage 2.
    ''' </summary>
    Sub New(ByRef tag As String, ByRef perimeter As List(Of FEnode3D), ByRef qx1() As Double, ByRef qy1() As Double, ByRef qz1() As Double, ByRef isActive1() As Boolean, ByRef meshrefinement As Double, ByRef nSTmax As Integer)
        Me.tag = tag
        Me.MeshRefinement = meshrefinement

        ReDim qz(nSTmax), qx(nSTmax), qy(nSTmax)
        Dim stgmax As Integer = isActive1.GetUpperBound(0)
        ReDim isActive(nSTmax)
        For i = 0 To nSTmax
            Dim j = Math.Min(stgmax, i)
            ' The vertical component is negated here, so record, the graphics and getMaxLoad all
            ' see the flipped sign.
            qz(i) = -qz1(j)
            qx(i) = qx1(j)
            qy(i) = qy1(j)
            isActive(i) = isActive1(j)
        Next

        ReDim xp(perimeter.Count - 1)
        ReDim yp(perimeter.Count - 1)
        ReDim zp(perimeter.Count - 1)

        For i = 0 To perimeter.Count - 1
            xp(i) = perimeter(i).x
            yp(i) = perimeter(i).y
            zp(i) = perimeter(i).z
        Next
        Me.Plane = New FEplane3D(xp(0), yp(0), zp(0), xp(1), yp(1), zp(1), xp(2), yp(2), zp(2))
        createLocTriangles()
    End Sub
    ''' <summary>
    ''' Same stage padding as the constant constructor, but the fields are stored without a sign
    ''' change and the padded stages share the same field objects.
    ''' </summary>
    Sub New(ByRef tag As String, ByRef perimeter As List(Of FEnode3D), ByRef qx1() As FEpressureField3D, ByRef qy1() As FEpressureField3D, ByRef qz1() As FEpressureField3D, ByRef isActive1() As Boolean, ByRef meshrefinement As Double, ByRef nSTmax As Integer)
        Me.tag = tag
        Me.MeshRefinement = meshrefinement

        NonConstantPressure = True

        ReDim qz_NC(nSTmax), qx_NC(nSTmax), qy_NC(nSTmax)
        Dim stgmax As Integer = isActive1.GetUpperBound(0)
        ReDim isActive(nSTmax)
        For i = 0 To nSTmax
            Dim j = Math.Min(stgmax, i)
            qz_NC(i) = qz1(j)
            qx_NC(i) = qx1(j)
            qy_NC(i) = qy1(j)
            isActive(i) = isActive1(j)
        Next

        ReDim xp(perimeter.Count - 1)
        ReDim yp(perimeter.Count - 1)
        ReDim zp(perimeter.Count - 1)

        For i = 0 To perimeter.Count - 1
            xp(i) = perimeter(i).x
            yp(i) = perimeter(i).y
            zp(i) = perimeter(i).z
        Next
        Me.Plane = New FEplane3D(xp(0), yp(0), zp(0), xp(1), yp(1), zp(1), xp(2), yp(2), zp(2))

        createLocTriangles()
    End Sub
    Public Sub createLocTriangles()
        meshTriangles.Clear()
        If xp.GetUpperBound(0) = 3 Then
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, xp(0), yp(0), zp(0)), New surfacePoint(0, xp(1), yp(1), zp(1)), New surfacePoint(0, xp(2), yp(2), zp(2))))
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, xp(0), yp(0), zp(0)), New surfacePoint(0, xp(2), yp(2), zp(2)), New surfacePoint(0, xp(3), yp(3), zp(3))))
        ElseIf xp.GetUpperBound(0) = 2 Then 'simple triangle 
            ' With five or more points the outline is triangulated by Gmsh below.
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, xp(0), yp(0), zp(0)), New surfacePoint(0, xp(1), yp(1), zp(1)), New surfacePoint(0, xp(2), yp(2), zp(2))))
        Else
            FEplaneContractionSoil3D.AddGmshTriangles(xp, yp, zp, meshTriangles)
        End If
    End Sub

    ''' <summary>
    ''' Adds the outline as a planar surface; only when the soil element size lsoil is larger than
    ''' MeshRefinement does it add edge fields over the bounding box of each side's end points,
    ''' numbered on from the current field count.
    ''' </summary>
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)
        'xp = perimeter pt 1, pt2, pt3 ...
        mesh3d.addplanarSurfaceMultiPoints(xp, yp, zp)
        If mesh3d.lsoil > MeshRefinement Then
            'restrict element size along the edge based on user input
            For i = 0 To xp.GetUpperBound(0) - 1
                mesh3d.meshEdgeFields.Add(New MeshFieldedge3D(mesh3d.meshEdgeFields.Count + 1, Math.Min(xp(i), xp(i + 1)),
                                                             Math.Min(yp(i), yp(i + 1)), Math.Min(zp(i), zp(i + 1)), Math.Max(xp(i), xp(i + 1)),
                                                              Math.Max(yp(i), yp(i + 1)), Math.Max(zp(i), zp(i + 1)), MeshRefinement, mesh3d.lsoil, MeshRefinement * 2, 2 * mesh3d.lsoil))
            Next
            mesh3d.meshEdgeFields.Add(New MeshFieldedge3D(mesh3d.meshEdgeFields.Count + 1, Math.Min(xp(xp.GetUpperBound(0)), xp(0)),
                                                         Math.Min(yp(yp.GetUpperBound(0)), yp(0)), Math.Min(zp(zp.GetUpperBound(0)), zp(0)),
                                                          Math.Max(xp(xp.GetUpperBound(0)), xp(0)), Math.Max(yp(yp.GetUpperBound(0)), yp(0)),
                                                           Math.Max(zp(zp.GetUpperBound(0)), zp(0)), MeshRefinement, mesh3d.lsoil, MeshRefinement * 2, 2 * mesh3d.lsoil))
            ' A four-point outline also gets both diagonals, 0 to 2 and 1 to 3, refined.
            If xp.GetUpperBound(0) = 3 Then
                mesh3d.meshEdgeFields.Add(New MeshFieldedge3D(mesh3d.meshEdgeFields.Count + 1, Math.Min(xp(0), xp(2)),
                                                              Math.Min(yp(0), yp(2)), Math.Min(zp(0), zp(2)), Math.Max(xp(0), xp(2)),
                                                              Math.Max(yp(0), yp(2)), Math.Max(zp(0), zp(2)), MeshRefinement, mesh3d.lsoil, MeshRefinement * 2, 2 * mesh3d.lsoil))
                mesh3d.meshEdgeFields.Add(New MeshFieldedge3D(mesh3d.meshEdgeFields.Count + 1, Math.Min(xp(1), xp(3)),
                                                              Math.Min(yp(1), yp(3)), Math.Min(zp(1), zp(3)), Math.Max(xp(1), xp(3)),
                                                              Math.Max(yp(1), yp(3)), Math.Max(zp(1), zp(3)), MeshRefinement, mesh3d.lsoil, MeshRefinement * 2, 2 * mesh3d.lsoil))
            End If

        End If
    End Sub

    ''' <summary>
    ''' for each soil element, check if there are any load faces that are within the specified contact plane.  If so, they will be imposed with this contactplane
    ''' </summary>
    ''' <param name="soilelements"></param>
    ''' <remarks></remarks>
    Public Sub FindSoilNodesAndElements(ByRef soilelements As List(Of FEquadTetrahedral3D))

        ' Tests faces 0 to 3 of each element at the point xcf, ycf, zcf; results are appended
        ' without clearing.
        For i As Integer = 0 To soilelements.Count - 1
            For j = 0 To 3
                'find a valid face for each element per combination and all combos
                If Me.Plane.IsInPlane(soilelements(i).xcf(j), soilelements(i).ycf(j), soilelements(i).zcf(j)) Then
                    If Me.withinperimeter(soilelements(i).xcf(j), soilelements(i).ycf(j), soilelements(i).zcf(j)) Then
                        Me.loadElements.Add(soilelements(i))
                        Me.loadElementFaces.Add(j)

                        ' Leaves only the face loop, so each element is added at most once, with
                        ' its first matching face.
                        Exit For
                    End If
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' True at the first triangle that holds the point, False otherwise.
    ''' </summary>
    Public Function withinperimeter(ByVal xo As Double, ByVal yo As Double, ByVal zo As Double) As Boolean
        For i = 0 To Me.meshTriangles.Count - 1
            If Me.meshTriangles(i).withinTriangle(xo, yo, zo) Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' For each element active at this stage, writes its traction for the stored face, using the
    ''' field loads or the constant ones as NonConstantPressure says.
    ''' </summary>
    Public Sub record(ByRef outputfile As System.IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        If disablestruct Or isActive(stg) = False Then Exit Sub
        For i = 0 To loadElements.Count - 1
            If loadElements(i).Active(stg) Then
                'write traction loads for specific face
                If NonConstantPressure Then
                    loadElements(i).recordTractionLoad_NC(outputfile, loadElementFaces(i), qx_NC(stg), qy_NC(stg), qz_NC(stg))
                Else
                    loadElements(i).recordTractionLoad(outputfile, loadElementFaces(i), qx(stg), qy(stg), qz(stg)) 'convert to force per sqr area (acts on surface element plane)
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' The stage is clamped to isActive's last index; with a bound of 3, stage 7 draws stage 3.
    ''' </summary>
    Public Sub updateGraphics(ByRef Arrow_t As Double, ByRef scale_trap As Double, ByRef stg1 As Integer, ByRef color As System.Drawing.Color)
        If Me.isActive Is Nothing Then Return

        Dim stg = Math.Min(stg1, Me.isActive.GetUpperBound(0))
        If isActive(stg) = False Then
            color = Drawing.Color.DarkSlateGray
        End If
        graphicObjects3D.Clear()
        'plot arrows per node
        For i = 0 To xp.Count - 1
            ' Field loads draw no arrows, and their offsets below are zero, so the traction
            ' outline then lies on the surface outline.
            If NonConstantPressure Then Exit For
            Dim dummyArrow = New GraphicsObjectInt
            dummyArrow.createArrow(New Single() {xp(i), yp(i), 0.1 + zp(i)}, New Single() {qx(stg), qy(stg), qz(stg)}, Arrow_t, scale_trap * Math.Sqrt(qx(stg) ^ 2 + qy(stg) ^ 2 + qz(stg) ^ 2), color)
            graphicObjects3D.Add(dummyArrow)
        Next
        Dim tractionArrow = New GraphicsObjectInt
        ' Outline shifted by -q times scale_trap and raised 0.1, added after the arrows.
        Dim xtractionArrow(xp.Count - 1) As Double 'create saddle for arrow
        Dim ytractionArrow(xp.Count - 1) As Double
        Dim ztractionArrow(xp.Count - 1) As Double
        For i = 0 To xp.Count - 1
            'draw two points at either side of the arrow, then extend part of the figure by the traction force scale_trap 
            xtractionArrow(i) = xp(i) - If(NonConstantPressure, 0, qx(stg)) * scale_trap
            ytractionArrow(i) = yp(i) - If(NonConstantPressure, 0, qy(stg)) * scale_trap
            ztractionArrow(i) = zp(i) + 0.1 - If(NonConstantPressure, 0, qz(stg)) * scale_trap
        Next
        tractionArrow.createPerimeter(xtractionArrow, ytractionArrow, ztractionArrow, color)
        graphicObjects3D.Add(tractionArrow)

        'plot loaded surface
        Dim contactArrow = New GraphicsObjectInt
        ' The loaded surface outline raised 0.1 is the last object added, which renderGraphics
        ' relies on.
        Dim zcontartArrow(xp.Count - 1) As Double 'create saddle for arrow
        For i = 0 To xp.Count - 1
            zcontartArrow(i) = zp(i) + 0.1
        Next
        contactArrow.createPerimeter(xp, yp, zcontartArrow, color)
        graphicObjects3D.Add(contactArrow)

    End Sub
    ''' <summary>
    ''' Adds one traction drawing per active element face, and only for constant loads; field loads
    ''' leave the list empty.
    ''' </summary>
    Public Sub updateGraphics_Mesh(ByRef Arrow_t As Double, ByRef scale_trap As Double, ByRef stg1 As Integer, ByRef color As System.Drawing.Color)
        'this draws the load separately based on the element faces (only plot on element faces in contact with the plane) if in the plane
        If Me.isActive Is Nothing Then Return
        Dim stg = Math.Min(stg1, Me.isActive.GetUpperBound(0))
        If isActive(stg) = False Then
            color = Drawing.Color.DarkSlateGray
        End If
        graphicObjects3D.Clear()
        For i = 0 To loadElements.Count - 1
            If loadElements(i).Active(stg) Then
                If NonConstantPressure = False Then 'constant traction (pressure) 
                    loadElements(i).AddGraphicsTractionLoad(graphicObjects3D, loadElementFaces(i), qx(stg), qy(stg), qz(stg), Arrow_t, scale_trap)
                End If
            End If
        Next

    End Sub
    Private graphicObjects3D As New List(Of GraphicsObjectInt)
    ''' <summary>
    ''' Expects the list from updateGraphics, whose last two entries are the shifted outline and the
    ''' surface outline, drawn only as wires; the arrows before them are drawn as wire and fill.
    ''' </summary>
    Public Sub renderGraphics()
        For i = 0 To graphicObjects3D.Count - 3
            graphicObjects3D(i).drawWire()
            graphicObjects3D(i).drawGraphics()
        Next
        'render contact surface (-2)
        graphicObjects3D(graphicObjects3D.Count - 2).drawWire()
        'render outline (-1)
        graphicObjects3D.Last.drawWire()

    End Sub
    ''' <summary>
    ''' Draws every object, as built by updateGraphics_Mesh in the same private list.
    ''' </summary>
    Public Sub renderGraphics_mesh()
        For i = 0 To graphicObjects3D.Count - 1
            graphicObjects3D(i).drawWire()
            graphicObjects3D(i).drawGraphics()
        Next
    End Sub
    ''' <summary>
    ''' Reads only the constant-load arrays; the negated qz does not change the magnitude.
    ''' </summary>
    Public Function getMaxLoad() As Double
        Dim maxLoad As Double = 0
        For i = 0 To qz.GetUpperBound(0)
            maxLoad = System.Math.Max(maxLoad, Math.Sqrt(qx(i) ^ 2 + qy(i) ^ 2 + qz(i) ^ 2))
        Next
        Return maxLoad
    End Function

End Class


'#####################################################################################
'#####################################################################################
'#####################################################################################
