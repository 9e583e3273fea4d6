''' <summary>
''' Models a ground surface inside a rectangular box, either a horizontal plane at Zo or a
''' ConformingPolySurface, together with excavation and backfill perimeters that cut into it. The
''' add methods set the type, the box and the elevation range, and excavations must be registered
''' before generateLocationMesh runs. That method builds a Gmsh3D box, has the base surface and each
''' excavation add geometry, runs the mesher, then AdjustGeneratedMesh filters the produced
''' triangles into meshTriangles and CalcNonBoundaries counts the ones off the box faces. The point
''' queries cast a ray against meshTriangles and use the parity of the crossings. updateGraphics and
''' updateGraphicsTriangles build a GraphicsObjectInt from the current mesh, and the render methods
''' draw the last one built.
''' </summary>
Public Class FEsurface3D

    ''' <summary>
    ''' Box extents. The horizontal setup stores its top in Zo and leaves zmax as it was, while both
    ''' conforming setups set zmax to the polygon surface's highest elevation.
    ''' </summary>
    Public xmin As Double
    Public xmax As Double
    Public ymin As Double
    Public ymax As Double
    Public zmin As Double
    Public zmax As Double

    ''' <summary>
    ''' Chooses whether Zo or ConformingPolySurface describes the ground, and so which branch each
    ''' meshing and filtering step takes.
    ''' </summary>
    Public type As Integer = type_Horizontal
    Public Const type_Horizontal = 0
    Public Zo As Double
    Public Const type_ComformingPolys = 1
    Public ConformingPolySurface As ConformingPolySurface


    ''' <summary>
    ''' Each entry adds its own geometry to the mesh, and in AdjustGeneratedMesh it can remove
    ''' triangles that fall inside its horizontal perimeter.
    ''' </summary>
    Public ExcavationsBackfills As New List(Of FEextrudedPerimeter3D)

    ''' <summary>
    ''' Parallel lists: entry i of N1 and entry i of N2 are side triangles of two different
    ''' excavations that lie in the same plane. GetOverlappingSideSurfaces appends to them.
    ''' </summary>
    Private OverlapingPlanesN1 As New List(Of surfaceTriangle)
    Private OverlapingPlanesN2 As New List(Of surfaceTriangle)

    ''' <summary>
    ''' Triangles kept after filtering. Every point query and both graphics builders read this list.
    ''' </summary>
    Public meshTriangles As New List(Of surfaceTriangle)
    ''' <summary>
    ''' Number of meshTriangles whose centroid is not on a box side or on the bottom. updateGraphics
    ''' sizes its arrays from it, so it has to be recounted whenever meshTriangles changes.
    ''' </summary>
    Private NumNonBoundaries As Integer
    ''' <summary>
    ''' Slack on the ray parameter and on the barycentric weights, so that hits on triangle edges or
    ''' at the query point are still recognised.
    ''' </summary>
    Private tol_RayCast As Double = 0.00000001

    ''' <summary>
    ''' Lowest and highest elevation of the base surface, so pointaboveSurfaceWithAprox can answer
    ''' for points outside this band without ray casting.
    ''' </summary>
    Private ZbaseSurMin As Double
    Private ZbaseSurMax As Double

    Public roundOrder As Integer = 8
    ''' <summary>
    ''' Tolerance for comparing triangle centroid elevations with zmin and zmax in
    ''' AdjustGeneratedMesh.
    ''' </summary>
    Public tolEle As Double = 0.0001

    ''' <summary>
    ''' The zmax argument becomes the plane elevation Zo, and both base surface bounds collapse to
    ''' Zo. The arguments are ByRef but are only read.
    ''' </summary>
    Public Sub addHorizontalBaseSurface(ByRef xmin As Double, ByRef xmax As Double, ByRef ymin As Double, ByRef ymax As Double, ByRef zmin As Double, ByRef zmax As Double)


        Me.type = FEsurface3D.type_Horizontal
        Me.xmin = xmin
        Me.xmax = xmax
        Me.ymin = ymin
        Me.ymax = ymax
        Me.zmin = zmin
        Me.Zo = zmax

        Me.ZbaseSurMin = Me.Zo
        Me.ZbaseSurMax = Me.Zo

    End Sub
    ''' <summary>
    ''' Takes an existing polygon surface and derives zmax and the base elevation band from it, so
    ''' it must be fully built before this call.
    ''' </summary>
    Public Sub addConformingPolygonSurface(ByRef xmin As Double, ByRef xmax As Double, ByRef ymin As Double, ByRef ymax As Double, ByRef zmin As Double, ByRef ConformingPolySurface As ConformingPolySurface)


        Me.type = FEsurface3D.type_ComformingPolys
        Me.xmin = xmin
        Me.xmax = xmax
        Me.ymin = ymin
        Me.ymax = ymax
        Me.zmin = zmin
        Me.ConformingPolySurface = ConformingPolySurface
        Me.zmax = Me.ConformingPolySurface.CalcZmax

        Me.ZbaseSurMin = Me.ConformingPolySurface.CalcZmin
        Me.ZbaseSurMax = Me.ConformingPolySurface.CalcZmax
    End Sub

    ''' <summary>
    ''' Same as addConformingPolygonSurface, except the polygon surface is built here from the box,
    ''' the topography points and the natural surface.
    ''' </summary>
    Friend Sub addTopoPointsSurface(ByRef xmin As Double, ByRef xmax As Double, ByRef ymin As Double, ByRef ymax As Double, ByRef zmin As Double, ByRef topoPoints As List(Of Node3D), ByRef naturalsurface As Surface3D)

        Me.type = FEsurface3D.type_ComformingPolys
        Me.xmin = xmin
        Me.xmax = xmax
        Me.ymin = ymin
        Me.ymax = ymax
        Me.zmin = zmin
        Me.ConformingPolySurface = New ConformingPolySurface(xmin, xmax, ymin, ymax, zmin, topoPoints, naturalsurface)
        Me.zmax = Me.ConformingPolySurface.CalcZmax

        Me.ZbaseSurMin = Me.ConformingPolySurface.CalcZmin
        Me.ZbaseSurMax = Me.ConformingPolySurface.CalcZmax
    End Sub
    ''' <summary>
    ''' Excavations added after generateLocationMesh play no part in the current meshTriangles until
    ''' the mesh is generated again.
    ''' </summary>
    Public Sub addExcSurface(ByRef ExcPerimeter As FEextrudedPerimeter3D)

        ExcavationsBackfills.Add(ExcPerimeter)


    End Sub
    ''' <summary>
    ''' Starts from -1.0E+07, so an empty mesh gives that value for the horizontal type. For the
    ''' conforming type the highest vertex is raised by a tenth of its height above zmin, e.g. top
    ''' 10 and zmin -20 give 10 + 3 = 13. Without an As clause the result is returned as Object.
    ''' </summary>
    Public Function calculateTop()
        Dim topZ As Double = -1.0E+07
        For i = 0 To meshTriangles.Count - 1
            topZ = Math.Max(topZ, meshTriangles(i).p1.z)
            topZ = Math.Max(topZ, meshTriangles(i).p2.z)
            topZ = Math.Max(topZ, meshTriangles(i).p3.z)
        Next
        If Me.type = FEsurface3D.type_ComformingPolys Then
            topZ = topZ + (topZ - Me.zmin) * 0.1
        End If

        Return topZ
    End Function


    ''' <summary>
    ''' Compares the centroid with the box faces using = and no tolerance, so only triangles whose
    ''' centroid lies exactly on a side face or on the bottom count. The top of the box is never
    ''' tested, so triangles there count as surface.
    ''' </summary>
    Public Function IsBoundary(ByRef surfT As surfaceTriangle) As Boolean
        If surfT.xc = Me.xmin Or surfT.xc = Me.xmax Then
            Return True
        ElseIf surfT.yc = Me.ymin Or surfT.yc = Me.ymax Then
            Return True
        ElseIf surfT.zc = Me.zmin Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Same test for raw mesher triangles. AdjustGeneratedMesh uses it before those triangles are
    ''' turned into surfaceTriangles.
    ''' </summary>
    Public Function IsBoundary(ByRef surfT As FElinearTriangle3D) As Boolean
        If surfT.xc = Me.xmin Or surfT.xc = Me.xmax Then
            Return True
        ElseIf surfT.yc = Me.ymin Or surfT.yc = Me.ymax Then

            Return True
        ElseIf surfT.zc = Me.zmin Then

            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Clears meshTriangles first, so the filtered result replaces the previous mesh instead of
    ''' adding to it.
    ''' </summary>
    Public Sub generateLocationMesh()
        '  prepare Mesh file
        Me.meshTriangles.Clear()
        Dim Mesh3d As Gmsh3D

        ' For the horizontal type the box's upper z is Zo itself, and no separate base surface is
        ' added. The conforming type uses zmax and adds its polygons.
        If Me.type = FEsurface3D.type_Horizontal Then
            Mesh3d = New Gmsh3D(Me.xmin, Me.ymin, Me.zmin, Me.xmax, Me.ymax, Me.Zo, 1000)
        ElseIf Me.type = FEsurface3D.type_ComformingPolys Then
            Mesh3d = New Gmsh3D(Me.xmin, Me.ymin, Me.zmin, Me.xmax, Me.ymax, Me.zmax, 1000)
            Me.ConformingPolySurface.addMesh(Mesh3d)
        End If

        For k = 0 To ExcavationsBackfills.Count - 1
            ExcavationsBackfills(k).addMesh(Mesh3d)
        Next

        Mesh3d.LimitToSurfaceOnVolumes = True
        ' The geometry file is written, meshed and read back in this order, because each step
        ' works on the files the step before it produced in GMSH3Ddirectory.
        Mesh3d.outMesh(GMSH3Ddirectory & "\MeshInput.geo")
        Mesh3d.rungmsh2D(GMSH3Ddirectory)
        Mesh3d.ReadMesh(GMSH3Ddirectory)


        ' Filtering fills meshTriangles. The boundary count has to come after it because it reads
        ' that list.
        AdjustGeneratedMesh(Mesh3d)
        CalcNonBoundaries()

    End Sub
    ''' <summary>
    ''' Must run after every change to meshTriangles, otherwise updateGraphics allocates arrays of
    ''' the wrong size for the triangles it writes.
    ''' </summary>
    Public Sub CalcNonBoundaries()
        Me.NumNonBoundaries = 0
        For i = 0 To meshTriangles.Count - 1
            If Not IsBoundary(Me.meshTriangles(i)) Then
                Me.NumNonBoundaries = Me.NumNonBoundaries + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Decides for each mesher triangle whether it stays. posStat records the last excavation whose
    ''' horizontal perimeter held the centroid: 0 for none, 1 for ExcavationType 0, 2 for
    ''' ExcavationType 1. excSameZ keeps that type 1 excavation's zf(0) for the top-cap test further
    ''' down.
    ''' </summary>
    Public Sub AdjustGeneratedMesh(ByRef Mesh3d As Gmsh3D)

        ' The overlapping wall pairs must be known before any triangle reaches
        ' CheckIfInOverlappingSideSurfaces.
        GetOverlappingSideSurfaces()
        Dim include As Boolean
        Dim posStat As Integer
        Dim excSameZ As Double
        For i = 0 To Mesh3d.TriangleLinearElements.Count - 1
            posStat = 0
            excSameZ = 0
            include = True
            For k = 0 To Me.ExcavationsBackfills.Count - 1

                ' Excavations flagged IgnoreExc_sameZ never remove triangles and leave posStat
                ' untouched.
                If Not Me.ExcavationsBackfills(k).IgnoreExc_sameZ Then
                    If Me.type = FEsurface3D.type_Horizontal Then
                        ' On a flat ground, any triangle whose centroid lies in the excavation's
                        ' initial perimeter is dropped.
                        If Me.ExcavationsBackfills(k).InInitialPerimeter(Mesh3d.TriangleLinearElements(i).xc, Mesh3d.TriangleLinearElements(i).yc, Mesh3d.TriangleLinearElements(i).zc) Then
                            include = False
                            Exit For
                        End If

                    ElseIf Me.type = FEsurface3D.type_ComformingPolys Then
                        ' ExcavationType 0: a ground triangle inside the perimeter is dropped when
                        ' the point at the excavation's first final elevation zf(0) is not above
                        ' the ground there.
                        If Me.ExcavationsBackfills(k).ExcavationType = 0 Then

                            If Me.ExcavationsBackfills(k).withinperimeterHorizontal(Mesh3d.TriangleLinearElements(i).xc, Mesh3d.TriangleLinearElements(i).yc) Then
                                posStat = 1
                                If Me.ConformingPolySurface.pointOnSurface(Mesh3d.TriangleLinearElements(i).xc, Mesh3d.TriangleLinearElements(i).yc, Mesh3d.TriangleLinearElements(i).zc) Then
                                    ' pointaboveSurface returns False both for points below the
                                    ' ground and for points on it, so zf(0) lying exactly on the
                                    ' ground also removes the triangle.
                                    If Me.ConformingPolySurface.pointaboveSurface(Mesh3d.TriangleLinearElements(i).xc, Mesh3d.TriangleLinearElements(i).yc, Me.ExcavationsBackfills(k).zf(0)) = False Then
                                        include = False
                                        Exit For
                                    End If

                                End If


                            End If
                        ElseIf Me.ExcavationsBackfills(k).ExcavationType = 1 Then
                            ' ExcavationType 1: a ground triangle inside the perimeter is dropped
                            ' when zf(0) lies on or above the ground at its centroid.
                            If Me.ExcavationsBackfills(k).withinperimeterHorizontal(Mesh3d.TriangleLinearElements(i).xc, Mesh3d.TriangleLinearElements(i).yc) Then
                                posStat = 2
                                excSameZ = Me.ExcavationsBackfills(k).zf(0)
                                If Me.ConformingPolySurface.pointOnSurface(Mesh3d.TriangleLinearElements(i).xc, Mesh3d.TriangleLinearElements(i).yc, Mesh3d.TriangleLinearElements(i).zc) Then
                                    If Me.ConformingPolySurface.pointOnSurface(Mesh3d.TriangleLinearElements(i).xc, Mesh3d.TriangleLinearElements(i).yc, Me.ExcavationsBackfills(k).zf(0)) Then
                                        include = False
                                        Exit For
                                    ElseIf Me.ConformingPolySurface.pointaboveSurface(Mesh3d.TriangleLinearElements(i).xc, Mesh3d.TriangleLinearElements(i).yc, Me.ExcavationsBackfills(k).zf(0)) Then
                                        include = False
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' A triangle on a box face that matches one of the excavation's boundary
                    ' surfaces is dropped, except for ExcavationType 1.
                    If Me.IsBoundary(Mesh3d.TriangleLinearElements(i)) AndAlso Me.ExcavationsBackfills(k).InBoundaryExcavationSurfaces(Mesh3d.TriangleLinearElements(i)) And Me.ExcavationsBackfills(k).ExcavationType <> 1 Then
                        include = False
                        Exit For
                    End If
                End If
            Next

            ' Removes the shared wall between two neighbouring excavations, which would otherwise
            ' split the ground volume.
            If include Then
                ' check if the element is on the overlapingRegion
                CheckIfInOverlappingSideSurfaces(include, Mesh3d.TriangleLinearElements(i))
            End If


            If include And Me.type = FEsurface3D.type_ComformingPolys Then

                ' Outside any type 1 excavation, triangles whose centroid lies above the
                ' conforming ground are removed, including box side pieces that stick out above
                ' the terrain.
                If posStat = 0 Or posStat = 1 Then Call CheckIfAboveConformingPolySurface(include, Mesh3d.TriangleLinearElements(i))
                If posStat = 2 Then
                    ' Inside a type 1 perimeter, a triangle on the box top is dropped when
                    ' excSameZ is below zmax, e.g. zmax 12, excSameZ 10, zc 12.00005. Otherwise
                    ' only triangles strictly below the ground are dropped.
                    If Math.Abs(Mesh3d.TriangleLinearElements(i).zc - Me.zmax) < tolEle And excSameZ < Me.zmax Then
                        include = False
                    Else
                        CheckIfBellowConformingPolySurface(include, Mesh3d.TriangleLinearElements(i))
                    End If
                End If
            End If

            ' A bottom triangle under a type 1 perimeter is kept whatever the earlier checks
            ' decided, so the enclosing volume keeps its base.
            If Math.Abs(Me.zmin - Mesh3d.TriangleLinearElements(i).zc) < tolEle And posStat = 2 Then
                include = True
            End If

            If include Then
                ' The point and triangle ids are passed as 0. Only the coordinates of the three
                ' nodes carry over.
                Dim p1 As New surfacePoint(0, Mesh3d.TriangleLinearElements(i).N1.x, Mesh3d.TriangleLinearElements(i).N1.y, Mesh3d.TriangleLinearElements(i).N1.z)
                Dim p2 As New surfacePoint(0, Mesh3d.TriangleLinearElements(i).N2.x, Mesh3d.TriangleLinearElements(i).N2.y, Mesh3d.TriangleLinearElements(i).N2.z)
                Dim p3 As New surfacePoint(0, Mesh3d.TriangleLinearElements(i).N3.x, Mesh3d.TriangleLinearElements(i).N3.y, Mesh3d.TriangleLinearElements(i).N3.z)
                Me.meshTriangles.Add(New surfaceTriangle(0, p1, p2, p3))
            End If

        Next

    End Sub
    ''' <summary>
    ''' Only ever clears include, so an exclusion made earlier is never undone here.
    ''' </summary>
    Public Sub CheckIfAboveConformingPolySurface(ByRef include As Boolean, ByRef triangle As FElinearTriangle3D)

        If Me.ConformingPolySurface.pointaboveSurface(triangle.xc, triangle.yc, triangle.zc) Then
            include = False
        End If

    End Sub
    ''' <summary>
    ''' Clears include only for a centroid that is neither above the conforming ground nor on it,
    ''' that is, strictly below it.
    ''' </summary>
    Public Sub CheckIfBellowConformingPolySurface(ByRef include As Boolean, ByRef triangle As FElinearTriangle3D)

        If Me.ConformingPolySurface.pointaboveSurface(triangle.xc, triangle.yc, triangle.zc) = False Then
            If Me.ConformingPolySurface.pointOnSurface(triangle.xc, triangle.yc, triangle.zc) = False Then
                include = False
            End If
        End If

    End Sub
    ''' <summary>
    ''' Visits each unordered pair of excavations once (m &gt; i) and every pair of their side
    ''' triangles, recording the pairs whose planes are the same. The cost grows with the product of
    ''' the two side triangle counts.
    ''' </summary>
    Public Sub GetOverlappingSideSurfaces()
        ' calculation for overlapping surfaces
        For i = 0 To Me.ExcavationsBackfills.Count - 1
            For m = i + 1 To Me.ExcavationsBackfills.Count - 1
                For k = 0 To Me.ExcavationsBackfills(i).sideLocTriangles.Count - 1
                    For n = 0 To Me.ExcavationsBackfills(m).sideLocTriangles.Count - 1

                        If Me.ExcavationsBackfills(i).sideLocTriangles(k).plane.SamePlane(Me.ExcavationsBackfills(m).sideLocTriangles(n).plane) Then
                            Me.OverlapingPlanesN1.Add(Me.ExcavationsBackfills(i).sideLocTriangles(k))
                            Me.OverlapingPlanesN2.Add(Me.ExcavationsBackfills(m).sideLocTriangles(n))

                        End If

                    Next
                Next
            Next
        Next

    End Sub
    ''' <summary>
    ''' Drops a mesh triangle when all three vertices lie in a recorded shared plane and its
    ''' centroid lies inside both triangles of that pair, meaning it sits on wall area common to
    ''' both excavations.
    ''' </summary>
    Public Sub CheckIfInOverlappingSideSurfaces(ByRef include As Boolean, ByRef triangle As FElinearTriangle3D)

        For i = 0 To Me.OverlapingPlanesN1.Count - 1

            If Me.OverlapingPlanesN1(i).plane.IsInPlane(triangle.N1.x, triangle.N1.y, triangle.N1.z) Then
                If Me.OverlapingPlanesN1(i).plane.IsInPlane(triangle.N2.x, triangle.N2.y, triangle.N2.z) Then
                    If Me.OverlapingPlanesN1(i).plane.IsInPlane(triangle.N3.x, triangle.N3.y, triangle.N3.z) Then
                        If Me.OverlapingPlanesN1(i).withinTriangle(triangle.xc, triangle.yc, triangle.zc) Then

                            If Me.OverlapingPlanesN2(i).withinTriangle(triangle.xc, triangle.yc, triangle.zc) Then

                                include = False
                                Exit For
                            End If
                        End If
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Adds this surface's geometry to a mesh owned by the caller, base surface first and then each
    ''' excavation.
    ''' </summary>
    Public Sub AddMesh(ByRef Mesh3D As Gmsh3D)
        ' AddMesh Base Sruface
        Call AddBaseMesh(Mesh3D)
        ' Add Mesh To Excavations Backfills


        For i = 0 To Me.ExcavationsBackfills.Count - 1
            Me.ExcavationsBackfills(i).addMesh(Mesh3D)
        Next

    End Sub
    ''' <summary>
    ''' The horizontal plane is added only when Zo differs exactly from both Mesh3D.zi and
    ''' Mesh3D.zf. The conforming type always adds its polygons.
    ''' </summary>
    Public Sub AddBaseMesh(ByRef Mesh3D As Gmsh3D)


        If Me.type = FEsurface3D.type_Horizontal Then

            If Me.Zo <> Mesh3D.zf And Me.Zo <> Mesh3D.zi Then
                Call Mesh3D.addplanarsurface(Me.xmin, Me.ymin, Me.Zo, Me.xmax, Me.ymin, Me.Zo, Me.xmax, Me.ymax, Me.Zo, Me.xmin, Me.ymax, Me.Zo)
            End If
        ElseIf Me.type = FEsurface3D.type_ComformingPolys Then
            Me.ConformingPolySurface.addMesh(Mesh3D)
        End If

    End Sub

    ''' <summary>
    ''' Returns an Integer: a Boolean result becomes -1 for True or 0 for False. The first
    ''' excavation whose internal perimeter test gives 1 answers with its own surface, and 2 falls
    ''' back to this surface's ray cast. With no such excavation and a band from 5 to 12, zp 3 gives
    ''' 0 and zp 15 gives -1 without casting a ray.
    ''' </summary>
    Public Function pointaboveSurfaceWithAprox(ByVal xp As Double, ByVal yp As Double, ByVal zp As Double) As Integer
        For k = 0 To Me.ExcavationsBackfills.Count - 1
            Dim excav_i_pos As Integer = Me.ExcavationsBackfills(k).withinperimeterHorizontal_OnlyInternal(xp, yp)
            If excav_i_pos = 1 Then

                Return Me.ExcavationsBackfills(k).pointaboveSurface(xp, yp, zp) ' check the surface above 
            ElseIf excav_i_pos = 2 Then

                Return Me.pointaboveSurface(xp, yp, zp)
            End If
        Next
        If zp < Me.ZbaseSurMin Then
            Return 0
        ElseIf zp > ZbaseSurMax Then
            Return -1
        Else
            Return Me.pointaboveSurface(xp, yp, zp)
        End If

    End Function


    ''' <summary>
    ''' Casts a segment from the fixed start point n1 to the query point and counts the triangles it
    ''' crosses strictly before the query point. An even count means the point lies outside the
    ''' volume closed by the ground, sides and bottom, and it is reported as above. A point lying on
    ''' a triangle is reported as not above.
    ''' </summary>
    Public Function pointaboveSurface(ByVal xp As Double, ByVal yp As Double, ByVal zp As Double) As Boolean

        Dim n1(2) As Double


        ' The start point lies below the minimum corner by a fraction that differs per axis, e.g.
        ' xmin = -20 or 20 gives -27.4 or 12.6. A zero coordinate would stay zero, so it is
        ' replaced by a fixed negative value.
        n1(0) = Me.xmin - Math.Abs(Me.xmin) * 0.37
        n1(1) = Me.ymin - Math.Abs(Me.ymin) * 0.53
        n1(2) = Me.zmin - Math.Abs(Me.zmin) * 0.77
        If n1(0) = 0.0 Then n1(0) = -10.23
        If n1(1) = 0.0 Then n1(1) = -10.15
        If n1(2) = 0.0 Then n1(2) = -10.37

        Dim n2(2) As Double
        n2(0) = xp
        n2(1) = yp
        n2(2) = zp

        ' la is the segment vector, so the ray parameter x(0) is 0 at n1 and 1 at the query point.
        Dim la(2) As Double
        la(0) = n2(0) - n1(0)
        la(1) = n2(1) - n1(1)
        la(2) = n2(2) - n1(2)

        Dim i As Integer
        Dim counter As Integer = 0

        ' Edges already crossed during this cast, so a ray passing through an edge shared by two
        ' triangles is counted once.
        Dim oe_n1 As New List(Of surfacePoint)
        Dim oe_n2 As New List(Of surfacePoint)

        Dim x(2) As Double

        ' Check for intersection surfaces
        For i = 0 To Me.meshTriangles.Count - 1
            ' Worked case: from (0,0,-1) to (0,0,1), against p1(-1,-1,0), p2(1,-1,0), p3(-1,1,0),
            ' gives t 0.5, v1 0.5 and v2 0.5. That is a crossing on edge p2–p3.
            Call IntersectSurface(i, la, n1, x)

            '  is in range v1+v2<1 and v1>0, v2>0
            If x(1) >= 0.0 - tol_RayCast And x(1) <= 1.0 + tol_RayCast Then
                If x(2) >= 0.0 - tol_RayCast And x(2) <= 1.0 + tol_RayCast Then
                    If (x(1) + x(2)) <= 1.0 + tol_RayCast Then
                        ' t > 0 skips hits at the start point, and t below 1 - tol skips hits at
                        ' the query point, which the next branch handles.
                        If x(0) > 0.0 And x(0) < 1.0 - tol_RayCast Then
                            If Me.OnEdgePreexistingInterfacePoint(x, Me.meshTriangles(i), oe_n1, oe_n2) = False Then
                                counter = counter + 1
                            End If
                        ElseIf Math.Abs(x(0) - 1) <= tol_RayCast Then
                            ' The query point sits on a surface triangle, so it is not strictly
                            ' above it.
                            Return False
                        End If
                    End If
                End If
            End If
        Next

        ' counter odd is inside, even is outside
        If counter Mod 2 = 0 Then
            Return True
        Else
            Return False
        End If


    End Function
    ''' <summary>
    ''' Same ray cast as pointaboveSurface, except that a query point lying on a triangle returns
    ''' True.
    ''' </summary>
    Public Function pointAboveOrOnSurface(ByVal xp As Double, ByVal yp As Double, ByVal zp As Double) As Boolean

        Dim n1(2) As Double


        n1(0) = Me.xmin - Math.Abs(Me.xmin) * 0.37
        n1(1) = Me.ymin - Math.Abs(Me.ymin) * 0.53
        n1(2) = Me.zmin - Math.Abs(Me.zmin) * 0.77
        If n1(0) = 0.0 Then n1(0) = -10.23
        If n1(1) = 0.0 Then n1(1) = -10.15
        If n1(2) = 0.0 Then n1(2) = -10.37

        Dim n2(2) As Double
        n2(0) = xp
        n2(1) = yp
        n2(2) = zp

        Dim la(2) As Double
        la(0) = n2(0) - n1(0)
        la(1) = n2(1) - n1(1)
        la(2) = n2(2) - n1(2)

        Dim i As Integer
        Dim counter As Integer = 0

        Dim oe_n1 As New List(Of surfacePoint)
        Dim oe_n2 As New List(Of surfacePoint)

        Dim x(2) As Double

        ' Check for intersection surfaces
        For i = 0 To Me.meshTriangles.Count - 1
            Call IntersectSurface(i, la, n1, x)

            '  is in range v1+v2<1 and v1>0, v2>0
            If x(1) >= 0.0 - tol_RayCast And x(1) <= 1.0 + tol_RayCast Then
                If x(2) >= 0.0 - tol_RayCast And x(2) <= 1.0 + tol_RayCast Then
                    If (x(1) + x(2)) <= 1.0 + tol_RayCast Then
                        If x(0) > 0.0 And x(0) < 1.0 - tol_RayCast Then
                            If Me.OnEdgePreexistingInterfacePoint(x, Me.meshTriangles(i), oe_n1, oe_n2) = False Then
                                counter = counter + 1
                            End If
                        ElseIf Math.Abs(x(0) - 1) <= tol_RayCast Then
                            ' On the surface counts as above or on.
                            Return True
                        End If
                    End If
                End If
            End If
        Next

        ' counter odd is inside, even is outside
        If counter Mod 2 = 0 Then
            Return True
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' True at the first triangle whose withinTriangle accepts the point. An empty mesh gives
    ''' False. Without an As clause the result is returned as Object.
    ''' </summary>
    Public Function pointOnSurface(ByRef x As Double, ByRef y As Double, ByRef z As Double)
        Dim i As Integer
        For i = 0 To Me.meshTriangles.Count - 1
            If Me.meshTriangles(i).withinTriangle(x, y, z) Then

                Return True
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' Same test, skipping triangles on the box side and bottom faces, so only the ground itself
    ''' and the box top are matched.
    ''' </summary>
    Public Function pointOnSurface_exclBoundaries(ByRef x As Double, ByRef y As Double, ByRef z As Double)
        Dim i As Integer
        For i = 0 To Me.meshTriangles.Count - 1
            If Not Me.IsBoundary(Me.meshTriangles(i)) Then
                If Me.meshTriangles(i).withinTriangle(x, y, z) Then

                    Return True
                End If
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' From the barycentric weights: x(1) near 0 means edge p1–p3, x(2) near 0 means edge p1–p2,
    ''' and a sum near 1 means edge p2–p3. Both orders of the edge are looked up because the
    ''' neighbouring triangle may store it reversed. A repeat returns True so the caller skips it,
    ''' and a first hit is recorded and returns False.
    ''' </summary>
    Public Function OnEdgePreexistingInterfacePoint(ByRef x() As Double, ByRef triangle As surfaceTriangle, ByRef oe_n1 As List(Of surfacePoint), ByRef oe_n2 As List(Of surfacePoint)) As Boolean
        ' check edges x(1)=0 edge1   x(2)=0 edge2    x(1)+x(2)=1  edge3

        If Math.Abs(x(1)) <= tol_RayCast Then
            If Me.PreexistingEdgeNodesOnList(triangle.p1, triangle.p3, oe_n1, oe_n2) Then
                Return True
            ElseIf Me.PreexistingEdgeNodesOnList(triangle.p3, triangle.p1, oe_n1, oe_n2) Then
                Return True
            End If
            oe_n1.Add(triangle.p1)
            oe_n2.Add(triangle.p3)
        ElseIf Math.Abs(x(2)) <= tol_RayCast Then

            If Me.PreexistingEdgeNodesOnList(triangle.p1, triangle.p2, oe_n1, oe_n2) Then
                Return True
            ElseIf Me.PreexistingEdgeNodesOnList(triangle.p2, triangle.p1, oe_n1, oe_n2) Then
                Return True
            End If
            oe_n1.Add(triangle.p1)
            oe_n2.Add(triangle.p2)

        ElseIf Math.Abs(x(1) + x(2) - 1) <= tol_RayCast Then

            If Me.PreexistingEdgeNodesOnList(triangle.p2, triangle.p3, oe_n1, oe_n2) Then
                Return True
            ElseIf Me.PreexistingEdgeNodesOnList(triangle.p3, triangle.p2, oe_n1, oe_n2) Then
                Return True
            End If
            oe_n1.Add(triangle.p2)
            oe_n2.Add(triangle.p3)
        End If

        Return False
    End Function
    ''' <summary>
    ''' Matches by exact coordinate equality of both endpoints at the same index. When nothing
    ''' matches, the function ends without a Return, and a Boolean function then gives False.
    ''' </summary>
    Public Function PreexistingEdgeNodesOnList(ByRef pi As surfacePoint, ByRef pj As surfacePoint, ByRef oe_n1 As List(Of surfacePoint), ByRef oe_n2 As List(Of surfacePoint)) As Boolean
        For i = 0 To oe_n1.Count - 1
            If oe_n1(i).x = pi.x Then
                If oe_n1(i).y = pi.y Then
                    If oe_n1(i).z = pi.z Then
                        If oe_n2(i).x = pj.x Then
                            If oe_n2(i).y = pj.y Then
                                If oe_n2(i).z = pj.z Then

                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Solves n1 + t*dir = p1 + v1*(p2-p1) + v2*(p3-p1) for the triangle at index id, where lab is
    ''' the ray direction and la the ray start. x receives (t, v1, v2). When the determinant is
    ''' zero, meaning the ray is parallel to the triangle's plane, x receives NaNs, which fail every
    ''' range test, so a previous triangle's hit is not counted again.
    ''' </summary>
    Public Sub IntersectSurface(ByRef id As Integer, ByRef lab() As Double, ByRef la() As Double, ByRef x() As Double)
        Dim A(2, 2) As Double
        A(0, 0) = -lab(0)
        A(1, 0) = -lab(1)
        A(2, 0) = -lab(2)

        A(0, 1) = Me.meshTriangles(id).p2.x - Me.meshTriangles(id).p1.x
        A(1, 1) = Me.meshTriangles(id).p2.y - Me.meshTriangles(id).p1.y
        A(2, 1) = Me.meshTriangles(id).p2.z - Me.meshTriangles(id).p1.z

        A(0, 2) = Me.meshTriangles(id).p3.x - Me.meshTriangles(id).p1.x
        A(1, 2) = Me.meshTriangles(id).p3.y - Me.meshTriangles(id).p1.y
        A(2, 2) = Me.meshTriangles(id).p3.z - Me.meshTriangles(id).p1.z
        Dim detA As Double
        detA = LinearAlgebra3D.det3x3(A)
        If Not detA = 0.0 Then
            Dim b(2) As Double
            b(0) = la(0) - Me.meshTriangles(id).p1.x
            b(1) = la(1) - Me.meshTriangles(id).p1.y
            b(2) = la(2) - Me.meshTriangles(id).p1.z

            ' x is ByRef, so assigning the new array here replaces the caller's array variable.
            x = LinearAlgebra3D.solve3x3(A, b)

        Else
            x = {Double.NaN, Double.NaN, Double.NaN}
        End If

    End Sub

    ''' <summary>
    ''' Gives z from the first non-boundary triangle whose horizontal projection contains (xp, yp).
    ''' When none does, zp is returned unchanged as the fallback.
    ''' </summary>
    Public Function SurfaceElevationAtHorPoint(ByRef xp As Double, ByRef yp As Double, ByRef zp As Double) As Double

        For i = 0 To Me.meshTriangles.Count - 1
            If Not Me.IsBoundary(Me.meshTriangles(i)) Then
                If Me.meshTriangles(i).withinTriangleHor(xp, yp) Then

                    Return Me.meshTriangles(i).getZfromXY(xp, yp)
                End If
            End If
        Next

        Return zp

    End Function


    ''Graphics 3D'#######################################################################################################################################################################################################
    Dim graphics3D As GraphicsObjectInt
    ''' <summary>
    ''' Each kept triangle takes 9 floats for vertices, normals and colours and 3 indices, so 10
    ''' non-boundary triangles need 90 floats and 30 indices. cpos shifts every z. Colour bytes are
    ''' scaled to 0–1, and the one face normal is repeated for all three vertices.
    ''' </summary>
    Public Sub updateGraphics(ByRef color As System.Drawing.Color, ByRef cpos As Single)
        ' general 3D graphics
        Dim NNBound = Me.NumNonBoundaries
        Dim localgraphics3D As New GraphicsObjectInt
        localgraphics3D.vertices = (New Single(9 * NNBound - 1) {})
        localgraphics3D.normals = (New Single(9 * NNBound - 1) {})
        localgraphics3D.colors = (New Single(9 * NNBound - 1) {})
        localgraphics3D.indices = (New Integer(3 * NNBound - 1) {})

        Dim count As Integer = 0
        Dim i As Integer

        '  Case 2 STRUC SURFACE

        For i = 0 To meshTriangles.Count - 1
            ' The same boundary test as CalcNonBoundaries, so count ends at exactly
            ' NumNonBoundaries and fills the arrays.
            If Not IsBoundary(Me.meshTriangles(i)) Then
                localgraphics3D.vertices(9 * count) = meshTriangles(i).p1.x
                localgraphics3D.vertices(9 * count + 1) = meshTriangles(i).p1.y
                localgraphics3D.vertices(9 * count + 2) = meshTriangles(i).p1.z + cpos

                localgraphics3D.vertices(9 * count + 3) = meshTriangles(i).p2.x
                localgraphics3D.vertices(9 * count + 4) = meshTriangles(i).p2.y
                localgraphics3D.vertices(9 * count + 5) = meshTriangles(i).p2.z + cpos

                localgraphics3D.vertices(9 * count + 6) = meshTriangles(i).p3.x
                localgraphics3D.vertices(9 * count + 7) = meshTriangles(i).p3.y
                localgraphics3D.vertices(9 * count + 8) = meshTriangles(i).p3.z + cpos

                Dim nx As Single
                Dim ny As Single
                Dim nz As Single

                meshTriangles(i).normal(nx, ny, nz)
                localgraphics3D.normals(9 * count) = nx
                localgraphics3D.normals(9 * count + 1) = ny
                localgraphics3D.normals(9 * count + 2) = nz

                localgraphics3D.normals(9 * count + 3) = nx
                localgraphics3D.normals(9 * count + 4) = ny
                localgraphics3D.normals(9 * count + 5) = nz

                localgraphics3D.normals(9 * count + 6) = nx
                localgraphics3D.normals(9 * count + 7) = ny
                localgraphics3D.normals(9 * count + 8) = nz

                localgraphics3D.colors(9 * count) = color.R / 255
                localgraphics3D.colors(9 * count + 1) = color.G / 255
                localgraphics3D.colors(9 * count + 2) = color.B / 255

                localgraphics3D.colors(9 * count + 3) = color.R / 255
                localgraphics3D.colors(9 * count + 4) = color.G / 255
                localgraphics3D.colors(9 * count + 5) = color.B / 255

                localgraphics3D.colors(9 * count + 6) = color.R / 255
                localgraphics3D.colors(9 * count + 7) = color.G / 255
                localgraphics3D.colors(9 * count + 8) = color.B / 255

                localgraphics3D.indices(3 * count) = 3 * count
                localgraphics3D.indices(3 * count + 1) = 3 * count + 1
                localgraphics3D.indices(3 * count + 2) = 3 * count + 2

                count = count + 1
            End If
        Next
        '  Case 2 STRUC SURFACE WIRE

        Dim FV, FI As Integer
        FV = 4
        FI = 4
        For i = 0 To Me.ExcavationsBackfills.Count - 1
            If Not Me.ExcavationsBackfills(i).IgnoreExc_sameZ Then
                FV = FV + 2 * Me.ExcavationsBackfills(i).xi.Count
                FI = FI + 3 * Me.ExcavationsBackfills(i).xi.Count
            End If
        Next
        ' allocate values
        localgraphics3D.Wirevertices = (New Single(3 * FV - 1) {})
        localgraphics3D.Wirecolors = (New Single(3 * FV - 1) {})
        localgraphics3D.Wireindices = (New Integer(2 * FI - 1) {})

        ' The box top rectangle at Zo, shifted by cpos like the triangles.
        localgraphics3D.Wirevertices(0) = Me.xmin
        localgraphics3D.Wirevertices(1) = Me.ymin
        localgraphics3D.Wirevertices(2) = Me.Zo + cpos

        localgraphics3D.Wirevertices(3) = Me.xmin
        localgraphics3D.Wirevertices(4) = Me.ymax
        localgraphics3D.Wirevertices(5) = Me.Zo + cpos

        localgraphics3D.Wirevertices(6) = Me.xmax
        localgraphics3D.Wirevertices(7) = Me.ymax
        localgraphics3D.Wirevertices(8) = Me.Zo + cpos

        localgraphics3D.Wirevertices(9) = Me.xmax
        localgraphics3D.Wirevertices(10) = Me.ymin
        localgraphics3D.Wirevertices(11) = Me.Zo + cpos

        ' Index pairs forming the four sides of the rectangle, closing back to corner 0.
        localgraphics3D.Wireindices(0) = 0
        localgraphics3D.Wireindices(1) = 1
        localgraphics3D.Wireindices(2) = 1
        localgraphics3D.Wireindices(3) = 2
        localgraphics3D.Wireindices(4) = 2
        localgraphics3D.Wireindices(5) = 3
        localgraphics3D.Wireindices(6) = 3
        localgraphics3D.Wireindices(7) = 0

        Dim FV_count, FI_count As Integer
        FV_count = 4
        FI_count = 4
        For i = 0 To Me.ExcavationsBackfills.Count - 1
            If Not Me.ExcavationsBackfills(i).IgnoreExc_sameZ Then

                ' The initial ring takes vertex slots FV_count onward, and the final ring follows
                ' directly after it.
                For j = 0 To Me.ExcavationsBackfills(i).xi.Count - 1
                    localgraphics3D.Wirevertices(3 * (FV_count + j) + 1 - 1) = Me.ExcavationsBackfills(i).xi(j)
                    localgraphics3D.Wirevertices(3 * (FV_count + j) + 2 - 1) = Me.ExcavationsBackfills(i).yi(j)
                    localgraphics3D.Wirevertices(3 * (FV_count + j) + 3 - 1) = Me.ExcavationsBackfills(i).zi(j) + cpos
                Next
                For j = 0 To Me.ExcavationsBackfills(i).xi.Count - 1
                    localgraphics3D.Wirevertices(3 * (FV_count + Me.ExcavationsBackfills(i).xi.Count + j) + 1 - 1) = Me.ExcavationsBackfills(i).xf(j)
                    localgraphics3D.Wirevertices(3 * (FV_count + Me.ExcavationsBackfills(i).xi.Count + j) + 2 - 1) = Me.ExcavationsBackfills(i).yf(j)
                    localgraphics3D.Wirevertices(3 * (FV_count + Me.ExcavationsBackfills(i).xi.Count + j) + 3 - 1) = Me.ExcavationsBackfills(i).zf(j) + cpos
                Next

                ' Joins each initial point to the next one. The pair written after the loop closes
                ' the ring between the first and last point.
                For j = 0 To Me.ExcavationsBackfills(i).xi.Count - 2
                    localgraphics3D.Wireindices(2 * (FI_count + j) + 1 - 1) = FV_count + j
                    localgraphics3D.Wireindices(2 * (FI_count + j) + 2 - 1) = FV_count + j + 1
                Next
                localgraphics3D.Wireindices(2 * (FI_count + Me.ExcavationsBackfills(i).xi.Count - 1) + 1 - 1) = FV_count
                localgraphics3D.Wireindices(2 * (FI_count + Me.ExcavationsBackfills(i).xi.Count - 1) + 2 - 1) = FV_count + Me.ExcavationsBackfills(i).xi.Count - 1

                ' The same ring of segments for the final perimeter, offset by n vertices and n
                ' segments.
                For j = 0 To Me.ExcavationsBackfills(i).xi.Count - 2
                    localgraphics3D.Wireindices(2 * (FI_count + Me.ExcavationsBackfills(i).xi.Count + j) + 1 - 1) = FV_count + Me.ExcavationsBackfills(i).xi.Count + j
                    localgraphics3D.Wireindices(2 * (FI_count + Me.ExcavationsBackfills(i).xi.Count + j) + 2 - 1) = FV_count + Me.ExcavationsBackfills(i).xi.Count + j + 1
                Next
                localgraphics3D.Wireindices(2 * (FI_count + Me.ExcavationsBackfills(i).xi.Count + Me.ExcavationsBackfills(i).xi.Count - 1) + 1 - 1) = FV_count + Me.ExcavationsBackfills(i).xi.Count
                localgraphics3D.Wireindices(2 * (FI_count + Me.ExcavationsBackfills(i).xi.Count + Me.ExcavationsBackfills(i).xi.Count - 1) + 2 - 1) = FV_count + Me.ExcavationsBackfills(i).xi.Count + Me.ExcavationsBackfills(i).xi.Count - 1

                ' Connects each initial point to its matching final point, giving the n vertical
                ' edges.
                For j = 0 To Me.ExcavationsBackfills(i).xi.Count - 1
                    localgraphics3D.Wireindices(2 * (FI_count + 2 * Me.ExcavationsBackfills(i).xi.Count + j) + 1 - 1) = FV_count + j
                    localgraphics3D.Wireindices(2 * (FI_count + 2 * Me.ExcavationsBackfills(i).xi.Count + j) + 2 - 1) = FV_count + Me.ExcavationsBackfills(i).xi.Count + j
                Next
                ' Advance by the same 2n and 3n used for the allocation, so the next excavation
                ' starts right after this one.
                FV_count = FV_count + 2 * Me.ExcavationsBackfills(i).xi.Count
                FI_count = FI_count + 3 * Me.ExcavationsBackfills(i).xi.Count
            End If
        Next

        graphics3D = localgraphics3D

    End Sub

    ''' <summary>
    ''' Draws every triangle, including those on the box faces, in a fixed colour and raised 0.01 in
    ''' z. The wire view reuses the same vertex array and draws each triangle as three segments, six
    ''' indices each. Wirecolors stays all zeros.
    ''' </summary>
    Public Sub updateGraphicsTriangles()
        ' general 3D graphics
        Dim localgraphics3D As New GraphicsObjectInt
        Dim nsurf As Integer = Me.meshTriangles.Count
        localgraphics3D.vertices = (New Single(9 * nsurf - 1) {})
        localgraphics3D.normals = (New Single(9 * nsurf - 1) {})
        localgraphics3D.colors = (New Single(9 * nsurf - 1) {})
        localgraphics3D.indices = (New Integer(3 * nsurf - 1) {})

        Dim color2 As System.Drawing.Color = System.Drawing.Color.LightGoldenrodYellow
        Dim extrawidth As Single = 0.01

        '  Case 2 STRUC SURFACE
        Dim count As Integer = 0
        Dim i As Integer

        For i = 0 To meshTriangles.Count - 1
            localgraphics3D.vertices(9 * count) = meshTriangles(i).p1.x
            localgraphics3D.vertices(9 * count + 1) = meshTriangles(i).p1.y
            localgraphics3D.vertices(9 * count + 2) = meshTriangles(i).p1.z + extrawidth

            localgraphics3D.vertices(9 * count + 3) = meshTriangles(i).p2.x
            localgraphics3D.vertices(9 * count + 4) = meshTriangles(i).p2.y
            localgraphics3D.vertices(9 * count + 5) = meshTriangles(i).p2.z + extrawidth

            localgraphics3D.vertices(9 * count + 6) = meshTriangles(i).p3.x
            localgraphics3D.vertices(9 * count + 7) = meshTriangles(i).p3.y
            localgraphics3D.vertices(9 * count + 8) = meshTriangles(i).p3.z + extrawidth

            Dim nx As Single
            Dim ny As Single
            Dim nz As Single

            meshTriangles(i).normal(nx, ny, nz)
            localgraphics3D.normals(9 * count) = nx
            localgraphics3D.normals(9 * count + 1) = ny
            localgraphics3D.normals(9 * count + 2) = nz

            localgraphics3D.normals(9 * count + 3) = nx
            localgraphics3D.normals(9 * count + 4) = ny
            localgraphics3D.normals(9 * count + 5) = nz

            localgraphics3D.normals(9 * count + 6) = nx
            localgraphics3D.normals(9 * count + 7) = ny
            localgraphics3D.normals(9 * count + 8) = nz

            localgraphics3D.colors(9 * count) = color2.R / 255
            localgraphics3D.colors(9 * count + 1) = color2.G / 255
            localgraphics3D.colors(9 * count + 2) = color2.B / 255

            localgraphics3D.colors(9 * count + 3) = color2.R / 255
            localgraphics3D.colors(9 * count + 4) = color2.G / 255
            localgraphics3D.colors(9 * count + 5) = color2.B / 255

            localgraphics3D.colors(9 * count + 6) = color2.R / 255
            localgraphics3D.colors(9 * count + 7) = color2.G / 255
            localgraphics3D.colors(9 * count + 8) = color2.B / 255

            localgraphics3D.indices(3 * count) = 3 * count
            localgraphics3D.indices(3 * count + 1) = 3 * count + 1
            localgraphics3D.indices(3 * count + 2) = 3 * count + 2

            count = count + 1

        Next

        ' show wire triangles
        localgraphics3D.Wirevertices = localgraphics3D.vertices
        localgraphics3D.Wirecolors = (New Single(9 * nsurf - 1) {})
        localgraphics3D.Wireindices = (New Integer(6 * nsurf - 1) {})

        count = 0
        For i = 0 To meshTriangles.Count - 1
            localgraphics3D.Wireindices(6 * count) = 3 * count
            localgraphics3D.Wireindices(6 * count + 1) = 3 * count + 1

            localgraphics3D.Wireindices(6 * count + 2) = 3 * count + 1
            localgraphics3D.Wireindices(6 * count + 3) = 3 * count + 2

            localgraphics3D.Wireindices(6 * count + 4) = 3 * count + 2
            localgraphics3D.Wireindices(6 * count + 5) = 3 * count

            count = count + 1
        Next

        graphics3D = localgraphics3D

    End Sub

    ''' <summary>
    ''' Does nothing until one of the update methods has built an object.
    ''' </summary>
    Public Sub renderGraphics()
        'access from UI thread
        If Not IsNothing(graphics3D) Then
            graphics3D.renderingStyle = RenderStyle.Plane
            graphics3D.drawWire()
            graphics3D.drawGraphicsLight()

        End If

    End Sub

    ''' <summary>
    ''' Same as renderGraphics, with the surface drawn at opacity 0.5 instead of lit.
    ''' </summary>
    Public Sub renderGraphicsOpacity()
        'access from UI thread
        If Not IsNothing(graphics3D) Then
            graphics3D.renderingStyle = RenderStyle.Plane
            graphics3D.drawWire()
            graphics3D.drawGraphicsOpacity(0.5)
        End If

    End Sub

End Class
