Public Class TriangleMeshGEO3D
    Public Triangles As New List(Of surfaceTriangle)
    Sub New()
        'empty constructor
    End Sub
    Public Function singleElevationCopy(ByRef zel As Double) As TriangleMeshGEO3D
        Dim newmesh As New TriangleMeshGEO3D
        For Each triangle In Me.Triangles
            ' Builds new points at the single elevation zel, leaving this mesh unchanged.
            newmesh.Triangles.Add(New surfaceTriangle(0, New surfacePoint(0, triangle.p1.x, triangle.p1.y, zel), New surfacePoint(0, triangle.p2.x, triangle.p2.y, zel), New surfacePoint(0, triangle.p3.x, triangle.p3.y, zel)))
        Next
        Return newmesh
    End Function
    Public Sub ResetPlaneCoordinates()
        For i = 0 To Triangles.Count - 1
            ' Rebuilds each triangle from its own corners, so anything surfaceTriangle derives
            ' from them is recomputed once corner z values have changed.
            Triangles(i) = New surfaceTriangle(0, Triangles(i).p1, Triangles(i).p2, Triangles(i).p3)
        Next
    End Sub
    ''' <summary>
    ''' Marks an elevation as not yet known. Every test is an exact compare, so a real elevation of
    ''' exactly -99999 would also count as unknown.
    ''' </summary>
    Dim _Nan As Integer = -99999
    Friend Sub TriangleMeshCreation(ByRef lsoil As Double, ByRef x As List(Of Double), ByRef y As List(Of Double), ByRef xmin As Double, ByRef xmax As Double, ByRef ymin As Double, ByRef ymax As Double)
        'Create Bottom ELEMENT:
        'fill bottom elements points
        Triangles.Clear()
        Dim mshr As New Gmsh3D
        mshr.IgnoreBox = True
        mshr.lsoil = lsoil
        ' All mesh points start at the marker so the later passes can tell which corners still
        ' lack an elevation.
        Dim z As Double = _Nan
        ' The site rectangle is given counterclockwise from (xmin, ymin), and the boreholes are
        ' added as extra points inside it.
        mshr.addplanarSurfaceMultiPoints(New Double() {xmin, xmax, xmax, xmin}, New Double() {ymin, ymin, ymax, ymax}, New Double() {z, z, z, z})
        'x (from left to right) and Y coordinates (from Down to Top)
        'Add pont of interest.
        For i = 0 To x.Count - 1
            mshr.addgetPoint(x(i), y(i), z)
        Next
        mshr.useDelaunay = True
        mshr.AllPointsInSurfaces = True
        ' The geometry file must be written before gmsh runs, and the triangles come only from
        ' what ReadMesh returns.
        mshr.outMesh(GMSH3Ddirectory + "\MeshInput.geo")
        mshr.rungmsh2D(GMSH3Ddirectory)
        mshr.ReadMesh(GMSH3Ddirectory)
        'Must read mesh and not assume that it will be like this:!
        'Form new triangles:
        For i = 0 To mshr.TriangleLinearElements.Count - 1
            ' Each triangle gets its own point objects even where nodes are shared. Later passes
            ' therefore update every triangle's copy of a corner separately.
            Dim P1 As New surfacePoint(0, mshr.TriangleLinearElements(i).N1.x, mshr.TriangleLinearElements(i).N1.y, mshr.TriangleLinearElements(i).N1.z)
            Dim P2 As New surfacePoint(0, mshr.TriangleLinearElements(i).N2.x, mshr.TriangleLinearElements(i).N2.y, mshr.TriangleLinearElements(i).N2.z)
            Dim P3 As New surfacePoint(0, mshr.TriangleLinearElements(i).N3.x, mshr.TriangleLinearElements(i).N3.y, mshr.TriangleLinearElements(i).N3.z)
            Triangles.Add(New surfaceTriangle(0, P1, P2, P3))
        Next
    End Sub

    Friend Sub ImposeKnownPoints(ByRef x As List(Of Double), ByRef y As List(Of Double), ByRef ztop As List(Of Double))
        'Update z of triangle by imposing corresponding points Z values
        For i = 0 To Triangles.Count - 1
            ' Matches on exact x and y equality, so a borehole is found only if the mesher returns
            ' its coordinates unchanged. Once a corner is set it is no longer the marker, so among
            ' duplicate points the first in the list wins.
            For j = 0 To x.Count - 1
                'Poit1
                If x(j) = Triangles(i).p1.x And y(j) = Triangles(i).p1.y And Triangles(i).p1.z = _Nan Then
                    'Find corresponding input point
                    Triangles(i).p1.z = ztop(j)
                End If
                'Point 2
                If x(j) = Triangles(i).p2.x And y(j) = Triangles(i).p2.y And Triangles(i).p2.z = _Nan Then
                    'Find corresponding input point
                    Triangles(i).p2.z = ztop(j)
                End If
                'Point 3
                If x(j) = Triangles(i).p3.x And y(j) = Triangles(i).p3.y And Triangles(i).p3.z = _Nan Then
                    'Find corresponding input point
                    Triangles(i).p3.z = ztop(j)
                End If
            Next
        Next
    End Sub
    Friend Sub NearestNeighborExtrapolation(ByRef x As List(Of Double), ByRef y As List(Of Double), ByRef ztop As List(Of Double))
        'Update z of triangle by imposing corresponding points Z values
        For i = 0 To Triangles.Count - 1

            'Poit1
            If Triangles(i).p1.z = _Nan Then
                'Find corresponding input point
                Dim ClosestVals As Integer() = GetClosestVals(Triangles(i).p1, x, y, ztop)
                ' Needs at least one input point. With none, the index stays -1 and this lookup
                ' throws.
                Triangles(i).p1.z = ztop(ClosestVals(0))
            End If
            'Point 2
            If Triangles(i).p2.z = _Nan Then
                'Find corresponding input point
                Dim ClosestVals As Integer() = GetClosestVals(Triangles(i).p2, x, y, ztop)
                Triangles(i).p2.z = ztop(ClosestVals(0))
            End If
            'Point 3
            If Triangles(i).p3.z = _Nan Then
                'Find corresponding input point
                Dim ClosestVals As Integer() = GetClosestVals(Triangles(i).p3, x, y, ztop)
                Triangles(i).p3.z = ztop(ClosestVals(0))
            End If

        Next
    End Sub
    Function GetClosestVals(ByVal Point As surfacePoint, ByRef x As List(Of Double), ByRef y As List(Of Double), ByRef ztop As List(Of Double))
        Dim mindist As Double = -1
        Dim mindist_2 As Double = -1
        Dim indices(2) As Integer
        indices(0) = -1
        indices(1) = -1
        For i = 0 To x.Count - 1
            ' Keeps the two nearest input points, with -1 meaning no distance yet. For example,
            ' distances 5, 2 and 3 give indices(0)=1 and indices(1)=2.
            If Math.Sqrt((x(i) - Point.x) * (x(i) - Point.x) + (y(i) - Point.y) * (y(i) - Point.y)) < mindist Or mindist = -1 Then
                mindist_2 = mindist
                indices(1) = indices(0)
                mindist = Math.Sqrt((x(i) - Point.x) * (x(i) - Point.x) + (y(i) - Point.y) * (y(i) - Point.y))
                indices(0) = i
            ElseIf Math.Sqrt((x(i) - Point.x) * (x(i) - Point.x) + (y(i) - Point.y) * (y(i) - Point.y)) < mindist_2 Or mindist_2 = -1 Then
                mindist_2 = Math.Sqrt((x(i) - Point.x) * (x(i) - Point.x) + (y(i) - Point.y) * (y(i) - Point.y))
                indices(1) = i
            End If
        Next
        Return indices
    End Function
    ''' <summary>
    ''' Fills unknown corners from the plane of the nearest complete triangle, measured from its
    ''' centre point xc, yc.
    ''' </summary>
    Friend Sub LinearExtrapolation(ByRef x As List(Of Double), ByRef y As List(Of Double), ByRef ztop As List(Of Double))
        'Determine boolean list of which points are good
        Dim InConvexList(Triangles.Count - 1) As Boolean
        ' This snapshot is taken before any filling, so triangles completed inside this loop are
        ' never used as sources.
        For i = 0 To Triangles.Count - 1
            If Triangles(i).p1.z <> _Nan And Triangles(i).p2.z <> _Nan And Triangles(i).p3.z <> _Nan Then
                InConvexList(i) = True
            Else
                InConvexList(i) = False
            End If
        Next
        'Loop all triangles to adapt the planes for triangles that have points not defined:
        For i = 0 To Triangles.Count - 1
            'Point 1 extrapolation if necessary:
            If (Triangles(i).p1.z = _Nan) Then
                'Get closest triangle within the "ReadyList"
                'Create array of which triangles are done.
                'Get closest
                Dim closestTriangleindex As Integer = GetClosestTriangle(InConvexList, Triangles(i).p1)
                ' When no triangle is complete the index is -1 and the corner keeps the -99999
                ' marker.
                If closestTriangleindex > -1 Then
                    Triangles(i).p1.z = Triangles(closestTriangleindex).plane.getZ(Triangles(i).p1.x, Triangles(i).p1.y)
                End If
            End If
            'Point 2 extrapolation if necessary:
            If (Triangles(i).p2.z = _Nan) Then
                'Get closest triangle within the "ReadyList"
                'Create array of which triangles are done.
                'Get closest
                Dim closestTriangleindex As Integer = GetClosestTriangle(InConvexList, Triangles(i).p2)
                If closestTriangleindex > -1 Then
                    Triangles(i).p2.z = Triangles(closestTriangleindex).plane.getZ(Triangles(i).p2.x, Triangles(i).p2.y)
                End If
            End If
            'Point 3 extrapolation if necessary:
            If (Triangles(i).p3.z = _Nan) Then
                'Get closest triangle within the "ReadyList"
                'Create array of which triangles are done.
                'Get closest
                Dim closestTriangleindex As Integer = GetClosestTriangle(InConvexList, Triangles(i).p3)
                If closestTriangleindex > -1 Then
                    Triangles(i).p3.z = Triangles(closestTriangleindex).plane.getZ(Triangles(i).p3.x, Triangles(i).p3.y)
                End If
            End If


        Next
        'Some plains will not get updated, but for these it working.
    End Sub
    Function GetClosestTriangle(ByRef AreInConvex As Boolean(), ByRef Point As surfacePoint)
        ' A triangle whose centre lies 1e8 or more away is never chosen.
        Dim mindist As Double = 100000000
        Dim bestTriangleindex As Integer = -1
        For i = 0 To Triangles.Count - 1
            If AreInConvex(i) = True Then
                Dim dist = Math.Sqrt((Point.x - Triangles(i).xc) ^ 2 + (Point.y - Triangles(i).yc) ^ 2)
                If dist < mindist Then
                    mindist = dist
                    bestTriangleindex = i
                End If
            End If
        Next
        Return bestTriangleindex
    End Function
    ''' <summary>
    ''' Uses the first triangle containing the point, so a point on a shared edge takes the earlier
    ''' triangle. Outside every triangle it shows a message box and returns 0.
    ''' </summary>
    Public Function getZ(ByRef x As Double, ByRef y As Double) As Double
        For i = 0 To Triangles.Count - 1
            If Triangles(i).withinTriangleHor(x, y) Then
                Return Triangles(i).getZfromXY(x, y)
            End If
        Next
        'Must extrapolate
        MsgBox("need extrapolation!")
        Return 0
    End Function
End Class
Public Class layerGEO3D
    Public Soilindex As Double 'Layer index
    Public x As New List(Of Double)
    Public y As New List(Of Double)
    Public ztop As New List(Of Double)
    Public Ztop_mean As Double 'mean layer elevation

    Public TriangleBasicMesh As TriangleMeshGEO3D 'Triangle interpolated list for point and n-1 borehole triangulation
    Public TriangleSmoothedMesh As TriangleMeshGEO3D 'Updated triangles ifater smoothing
    'Volumetric layers
    Public VolTriangles As New List(Of surfaceTriangle)
    Public CubicInterpolationPlains As New List(Of BycubicInterp_Rec)
    Public CubicMesh As New TriangleMeshGEO3D

    Public graphics3D As GraphicsObjectInt
    Sub New(ByRef index As Integer)
        Soilindex = index
    End Sub
    Public Sub AddTopPoint(ByRef xp As Double, ByRef yp As Double, ByRef zp As Double)
        'Add a top triangle point
        x.Add(xp)
        y.Add(yp)
        ztop.Add(zp)
    End Sub
    Public Sub calcZmean()
        Ztop_mean = 0
        For i = 0 To ztop.Count - 1
            Ztop_mean += ztop(i)
        Next
        ' With no points this is 0/0, which leaves NaN.
        Ztop_mean /= ztop.Count
    End Sub
    Public Sub CreateTriangleBasis_NNextrap(ByRef Xmin As Double, ByRef Xmax As Double, ByRef Ymin As Double, ByRef Ymax As Double)
        'Create triangle basis with interpolation within borehole data
        '------------------------------Create First triangle layer based on input data:
        'Create Ztop First basic
        TriangleBasicMesh = New TriangleMeshGEO3D
        TriangleBasicMesh.TriangleMeshCreation(lsoil:=100000, x:=x, y:=y, xmin:=Xmin, xmax:=Xmax, ymin:=Ymin, ymax:=Ymax) 'Form internal plain elements (no extrapolation required)
        'update z dort top surface: CHECKED
        TriangleBasicMesh.ImposeKnownPoints(x, y, ztop)
        'extrapolate missing points:
        TriangleBasicMesh.NearestNeighborExtrapolation(x, y, ztop)
        '------------------------------First Triangle layer is done!
        'First triangle layer is done:
        'Create other triangle layers based on input data:
        'Reset coordinates
        TriangleBasicMesh.ResetPlaneCoordinates()
    End Sub

    Public Sub CreateTriangleBasis_LinearExtrap(ByRef Xmin As Double, ByRef Xmax As Double, ByRef Ymin As Double, ByRef Ymax As Double)
        'Create triangle basis with extrapolations in external boundary geometry to increase quality
        '------------------------------Create First triangle layer based on input data:
        'create first basis
        TriangleBasicMesh = New TriangleMeshGEO3D
        'Create Ztop First basic
        TriangleBasicMesh.TriangleMeshCreation(lsoil:=100000, x:=x, y:=y, xmin:=Xmin, xmax:=Xmax, ymin:=Ymin, ymax:=Ymax) 'Form internal plain elements (no extrapolation required)
        'update z dort top surface: CHECKED
        TriangleBasicMesh.ImposeKnownPoints(x, y, ztop)
        'extrapolate missing points:
        'Reset coordinates
        TriangleBasicMesh.ResetPlaneCoordinates()
        ' Planes are rebuilt before this call so complete triangles extrapolate from their imposed
        ' elevations, and again after it so filled triangles take on their new corners.
        TriangleBasicMesh.LinearExtrapolation(x, y, ztop)
        TriangleBasicMesh.ResetPlaneCoordinates()
    End Sub
    Public Overridable Sub updateGraphics(ByRef color As System.Drawing.Color, ByRef usebicubic As Boolean)
        'Updates graphic surface
        Dim gr As New GraphicsObjectInt
        'Create triangles:
        Dim m As Integer
        ' TriangleSmoothedMesh must be set even when usebicubic is True, because its Triangles is
        ' read first.
        Dim usedtriangles As List(Of surfaceTriangle) = TriangleSmoothedMesh.Triangles
        If usebicubic = True Then usedtriangles = CubicMesh.Triangles
        m = usedtriangles.Count
        ' Each triangle has its own three vertices, so every face keeps one flat normal. Two
        ' triangles need 18 vertex floats and 6 indices, and none gives empty arrays.
        ReDim gr.vertices(9 * m - 1)
        ReDim gr.normals(9 * m - 1)
        ReDim gr.colors(9 * m - 1)
        ReDim gr.indices(3 * m - 1)
        Dim Triangeli As Integer = 0
        Dim i As Integer
        Dim nx, ny, nz As Single
        For i = 0 To usedtriangles.Count - 1
            'Nodal coordinates
            gr.vertices(9 * Triangeli) = usedtriangles(i).p1.x 'vtx
            gr.vertices(9 * Triangeli + 1) = usedtriangles(i).p1.y 'vty
            gr.vertices(9 * Triangeli + 2) = usedtriangles(i).p1.z 'vtz
            gr.vertices(9 * Triangeli + 3) = usedtriangles(i).p2.x 'vtx
            gr.vertices(9 * Triangeli + 4) = usedtriangles(i).p2.y 'vty
            gr.vertices(9 * Triangeli + 5) = usedtriangles(i).p2.z 'vtz
            gr.vertices(9 * Triangeli + 6) = usedtriangles(i).p3.x 'vtx
            gr.vertices(9 * Triangeli + 7) = usedtriangles(i).p3.y 'vty
            gr.vertices(9 * Triangeli + 8) = usedtriangles(i).p3.z 'vtz
            'Normals:
            usedtriangles(i).normal(nx, ny, nz)
            gr.normals(9 * Triangeli) = nx
            gr.normals(9 * Triangeli + 1) = ny
            gr.normals(9 * Triangeli + 2) = nz
            gr.normals(9 * Triangeli + 3) = nx
            gr.normals(9 * Triangeli + 4) = ny
            gr.normals(9 * Triangeli + 5) = nz
            gr.normals(9 * Triangeli + 6) = nx
            gr.normals(9 * Triangeli + 7) = ny
            gr.normals(9 * Triangeli + 8) = nz
            'Colors
            gr.colors(9 * Triangeli) = color.R / 255
            gr.colors(9 * Triangeli + 1) = color.G / 255
            gr.colors(9 * Triangeli + 2) = color.B / 255
            gr.colors(9 * Triangeli + 3) = color.R / 255
            gr.colors(9 * Triangeli + 4) = color.G / 255
            gr.colors(9 * Triangeli + 5) = color.B / 255
            gr.colors(9 * Triangeli + 6) = color.R / 255
            gr.colors(9 * Triangeli + 7) = color.G / 255
            gr.colors(9 * Triangeli + 8) = color.B / 255
            ' Indices run straight through because no vertex is shared.
            gr.indices(3 * Triangeli) = 3 * Triangeli
            gr.indices(3 * Triangeli + 1) = 3 * Triangeli + 1
            gr.indices(3 * Triangeli + 2) = 3 * Triangeli + 2
            Triangeli += 1
        Next
        'Add wires:
        gr.Wirevertices = gr.vertices
        ReDim gr.Wirecolors(9 * m - 1)
        ' Six indices per triangle make three segments, so edges shared by two triangles are drawn
        ' twice.
        ReDim gr.Wireindices(6 * m - 1)
        Triangeli = 0
        For i = 0 To usedtriangles.Count - 1
            gr.Wireindices(6 * Triangeli) = 3 * Triangeli              'p1-p2
            gr.Wireindices(6 * Triangeli + 1) = 3 * Triangeli + 1
            gr.Wireindices(6 * Triangeli + 2) = 3 * Triangeli + 1 'p2-p3
            gr.Wireindices(6 * Triangeli + 3) = 3 * Triangeli + 2
            gr.Wireindices(6 * Triangeli + 4) = 3 * Triangeli + 2 'p3-p1
            gr.Wireindices(6 * Triangeli + 5) = 3 * Triangeli
            Triangeli += 1
        Next
        'end add wires
        Me.graphics3D = gr
    End Sub
    Public Overridable Sub renderGraphics()
        If IsNothing(Me.graphics3D) = False Then
            Me.graphics3D.renderingStyle = 1
            'Render wires:
            graphics3D.drawWire()
            'Render surface:
            graphics3D.drawGraphicsLight()
        End If
    End Sub

    Public Function getCubicZ(ByRef x As Double, ByRef y As Double) As Double
        'Returns an interpolation value
        For i = 0 To CubicInterpolationPlains.Count - 1
            ' The first patch containing the point wins. Outside all patches the result is 0,
            ' which cannot be told apart from a real 0 elevation.
            If CubicInterpolationPlains(i).IsInRec(x, y) Then
                Return CubicInterpolationPlains(i).Get_Z_for_XY(x, y)
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Builds an N by N grid of patches, each sampled at 4 by 4 points spaced in thirds of its
    ''' cell. For example, Xmin 0, Xmax 30 and N 3 give dxl 10, and patch i=1 samples x at 10,
    ''' 13.33, 16.67 and 20. Neighbouring patches sample the same edge points. Patches are appended,
    ''' so a second call duplicates them.
    ''' </summary>
    Public Sub CreateCubicPlains(ByRef Xmin As Double, ByRef Xmax As Double, ByRef Ymin As Double, ByRef Ymax As Double, ByRef NumberOfPlains As Integer)
        'Creates Number of plains x * Number of plains y (x wo y) plains for volumetric layers
        Dim dxl = (Xmax - Xmin) / NumberOfPlains
        Dim dyl = (Ymax - Ymin) / NumberOfPlains
        For i = 0 To NumberOfPlains - 1
            For j = 0 To NumberOfPlains - 1
                Dim newCurve As New List(Of surfacePoint)
                ' Points are added with x outer and y inner, so point (ii, jj) sits at index
                ' 4*ii+jj.
                For ii = 0 To 3
                    For jj = 0 To 3
                        Dim xc As Double = Xmin + dxl * i + dxl * ii / 3
                        Dim yc As Double = Ymin + dyl * j + dyl * jj / 3
                        ' Outer patches sample the site boundary, so any sample outside the mesh
                        ' gets 0 after a message box.
                        Dim zc As Double = Me.TriangleBasicMesh.getZ(xc, yc)
                        Dim newpoint As New surfacePoint(0, xc, yc, zc)
                        newCurve.Add(newpoint)
                    Next
                Next
                Dim newRec As New BycubicInterp_Rec(newCurve)
                CubicInterpolationPlains.Add(newRec)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing when no patch gives a value, so callers must check before converting.
    ''' </summary>
    Public Function get_z(ByRef x As Double, ByRef y As Double)
        For Each elem In CubicInterpolationPlains
            If Not elem.Get_Z_for_XY(x, y) Is Nothing Then
                Return CDbl(elem.Get_Z_for_XY(x, y))
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Appends to CubicMesh without clearing it, so repeated calls duplicate triangles.
    ''' </summary>
    Public Sub CreateCubicTriangles()
        For Each elem In CubicInterpolationPlains
            For i = 0 To elem.GenTriangles.Count - 1
                Me.CubicMesh.Triangles.Add(elem.GenTriangles(i))
            Next
        Next
    End Sub
End Class
