''' <summary>
''' Models a ballast layer as a prism swept along a polyline. The constructor stores the section
''' dimensions and the soil-derived material values, then calls AddLocator, which turns each
''' polyline segment into eight corner nodes in Ni and twelve surface triangles. AddMesh reads Ni in
''' groups of four and hands a Gmsh3D the start and end caps, the longitudinal faces and the edge
''' size fields. isInBase tests a point against two base triangles, and ApplySoilProperties copies
''' the stored material onto a tetrahedral element. AddLocator must have filled Ni and meshTriangles
''' before AddMesh or isInBase is called.
''' </summary>
Public Class FEballastLayer3D
    Inherits FEvolume3D
    Public WidthB As Double
    Public WidthU As Double
    Public H As Double
    ''' <summary>
    ''' Field initializers run before the constructor body, so this is already True when the
    ''' constructor calls AddLocator, which then builds a half section.
    ''' </summary>
    Public isSymmetric As Boolean = True
    ''' <summary>
    ''' Corner nodes, eight per segment: four at its start, then four at its end. Each group is
    ''' ordered base outer, base inner, top inner, top outer, and the inner nodes lie on the
    ''' polyline when symmetric.
    ''' </summary>
    Public Ni As New List(Of FEnode3D)
    'Material
    Public Kx As Double
    Public Ky As Double
    Public Kz As Double
    Public rho As Double
    Public Wz As Double
    ''' <summary>
    ''' The dimensions must be assigned before AddLocator runs, because it reads WidthB, WidthU and
    ''' H to place the nodes.
    ''' </summary>
    Friend Sub New(ByRef x As List(Of Double), ByRef y As List(Of Double), ByRef z As List(Of Double), ByRef Ho As Double, ByRef Width_B As Double, ByRef Width_U As Double, ByRef H As Double, ByRef Mat_Id As Integer, ByRef soil As MODsoils.Soil)
        WidthB = Width_B
        WidthU = Width_U
        Me.H = H
        matid = Mat_Id
        AddLocator(x, y, z, Ho)
        'Material
        Kx = soil.Kx * 3600 * 24
        Ky = soil.Kx * 3600 * 24
        Kz = soil.Kz * 3600 * 24
        rho = soil.rho
        Ko = soil.KoNC
        ' Negated product of soil.gt and the project conversion factor, kept for
        ' ApplySoilProperties.
        Wz = -soil.gt * Project3D.GeneralInfo.ConvG
    End Sub
    ''' <summary>
    ''' Needs at least two points; with fewer the loop never runs, Ni stays empty and AddMesh fails
    ''' on Ni(0). Interior points are shared by two segments, so their nodes appear twice in Ni.
    ''' </summary>
    Public Sub AddLocator(ByRef x As List(Of Double), ByRef y As List(Of Double), ByRef z As List(Of Double), ByRef Ho As Double)
        Dim makeZerosmmyUsedAnymore As Double = 1
        ' The factor scales only the offsets of N2, N3, N6 and N7. At 0 those nodes sit on the
        ' polyline, so the section is the half trapezoid on one side.
        If isSymmetric Then makeZerosmmyUsedAnymore = 0
        For j = 0 To x.Count - 2
            Dim L As Double = Math.Sqrt((x(j + 1) - x(j)) ^ 2 + (y(j + 1) - y(j)) ^ 2 + (z(j + 1) - z(j)) ^ 2)
            Dim lx As Double() = {(x(j + 1) - x(j)) / L, (y(j + 1) - y(j)) / L, (z(j + 1) - z(j)) / L}
            Dim xz As Double() = {0, 0, 1}
            Dim lz As Double() = LinearAlgebra3D.crossproduct3D(lx, xz)
            ' Example: a segment from (0,0,0) with Ho=0, WidthB=4, WidthU=2, H=0.5 and factor 0.
            ' N1 is the origin shifted by -2·lz, N4 is shifted by -1·lz and raised 0.5, N2 is
            ' (0,0,0) and N3 is (0,0,0.5).
            Dim N1 As Double() = {x(j) - lz(0) * WidthB / 2, y(j) - lz(1) * WidthB / 2, z(j) + Ho - lz(2) * WidthB / 2}
            Dim N2 As Double() = {x(j) + makeZerosmmyUsedAnymore * lz(0) * WidthB / 2, y(j) + makeZerosmmyUsedAnymore * lz(1) * WidthB / 2, z(j) + Ho + makeZerosmmyUsedAnymore * lz(2) * WidthB / 2}
            Dim N3 As Double() = {x(j) + makeZerosmmyUsedAnymore * lz(0) * WidthU / 2, y(j) + makeZerosmmyUsedAnymore * lz(1) * WidthU / 2, z(j) + Ho + H + makeZerosmmyUsedAnymore * lz(2) * WidthU / 2}
            Dim N4 As Double() = {x(j) - lz(0) * WidthU / 2, y(j) - lz(1) * WidthU / 2, z(j) + Ho + H - lz(2) * WidthU / 2}
            Ni.Add(New FEnode3D(0, N1(0), N1(1), N1(2), 0))
            Ni.Add(New FEnode3D(0, N2(0), N2(1), N2(2), 0))
            Ni.Add(New FEnode3D(0, N3(0), N3(1), N3(2), 0))
            Ni.Add(New FEnode3D(0, N4(0), N4(1), N4(2), 0))
            '###next cord 
            Dim N5 As Double() = {x(j + 1) - lz(0) * WidthB / 2, y(j + 1) - lz(1) * WidthB / 2, z(j + 1) + Ho - lz(2) * WidthB / 2}
            Dim N6 As Double() = {x(j + 1) + makeZerosmmyUsedAnymore * lz(0) * WidthB / 2, y(j + 1) + makeZerosmmyUsedAnymore * lz(1) * WidthB / 2, z(j + 1) + Ho + makeZerosmmyUsedAnymore * lz(2) * WidthB / 2}
            Dim N7 As Double() = {x(j + 1) + makeZerosmmyUsedAnymore * lz(0) * WidthU / 2, y(j + 1) + makeZerosmmyUsedAnymore * lz(1) * WidthU / 2, z(j + 1) + Ho + H + makeZerosmmyUsedAnymore * lz(2) * WidthU / 2}
            Dim N8 As Double() = {x(j + 1) - lz(0) * WidthU / 2, y(j + 1) - lz(1) * WidthU / 2, z(j + 1) + Ho + H - lz(2) * WidthU / 2}
            Ni.Add(New FEnode3D(0, N5(0), N5(1), N5(2), 0))
            Ni.Add(New FEnode3D(0, N6(0), N6(1), N6(2), 0))
            Ni.Add(New FEnode3D(0, N7(0), N7(1), N7(2), 0))
            Ni.Add(New FEnode3D(0, N8(0), N8(1), N8(2), 0))
            ' Cleared for each segment, so only the last segment's twelve triangles remain: 0-1
            ' start face, 2-3 end face, 4-5 inner side, 6-7 top, 8-9 outer side, 10-11 base.
            meshTriangles.Clear()
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, N1(0), N1(1), N1(2)), New surfacePoint(0, N2(0), N2(1), N2(2)), New surfacePoint(0, N3(0), N3(1), N3(2))))
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, N1(0), N1(1), N1(2)), New surfacePoint(0, N3(0), N3(1), N3(2)), New surfacePoint(0, N4(0), N4(1), N4(2))))
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, N5(0), N5(1), N5(2)), New surfacePoint(0, N6(0), N6(1), N6(2)), New surfacePoint(0, N7(0), N7(1), N7(2))))
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, N5(0), N5(1), N5(2)), New surfacePoint(0, N7(0), N7(1), N7(2)), New surfacePoint(0, N8(0), N8(1), N8(2))))
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, N2(0), N2(1), N2(2)), New surfacePoint(0, N6(0), N6(1), N6(2)), New surfacePoint(0, N7(0), N7(1), N7(2))))
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, N2(0), N2(1), N2(2)), New surfacePoint(0, N7(0), N7(1), N7(2)), New surfacePoint(0, N3(0), N3(1), N3(2))))
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, N3(0), N3(1), N3(2)), New surfacePoint(0, N7(0), N7(1), N7(2)), New surfacePoint(0, N8(0), N8(1), N8(2))))
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, N3(0), N3(1), N3(2)), New surfacePoint(0, N8(0), N8(1), N8(2)), New surfacePoint(0, N4(0), N4(1), N4(2))))
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, N1(0), N1(1), N1(2)), New surfacePoint(0, N5(0), N5(1), N5(2)), New surfacePoint(0, N8(0), N8(1), N8(2))))
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, N1(0), N1(1), N1(2)), New surfacePoint(0, N8(0), N8(1), N8(2)), New surfacePoint(0, N4(0), N4(1), N4(2))))
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, N1(0), N1(1), N1(2)), New surfacePoint(0, N2(0), N2(1), N2(2)), New surfacePoint(0, N6(0), N6(1), N6(2))))
            meshTriangles.Add(New surfaceTriangle(0, New surfacePoint(0, N1(0), N1(1), N1(2)), New surfacePoint(0, N6(0), N6(1), N6(2)), New surfacePoint(0, N5(0), N5(1), N5(2))))
        Next
        calculateMinMaxCord()
    End Sub
    ''' <summary>
    ''' Checks triangles 10 and 11, the base quad N1-N2-N6-N5 of the last segment; with fewer than
    ''' twelve triangles the indexing fails.
    ''' </summary>
    Public Function isInBase(ByRef xc As Double, ByRef yc As Double, ByRef zc As Double)
        If meshTriangles(10).withinTriangle(xc, yc, zc) Then Return True
        If meshTriangles(11).withinTriangle(xc, yc, zc) Then Return True
        Return False
    End Function
    Public Overrides Sub AddMesh(ByRef Mesh3D As Gmsh3D)
        ' Start cap, built from the first four nodes.
        Mesh3D.addplanarsurface(Ni(0).x, Ni(0).y, Ni(0).z, Ni(1).x, Ni(1).y, Ni(1).z, Ni(2).x, Ni(2).y, Ni(2).z, Ni(3).x, Ni(3).y, Ni(3).z)

        ' Ni.Count / 4 is floating division. Each pass joins group j to group j+1 with four quads:
        ' base, inner side, top and outer side. For one segment Ni holds 8 nodes, so j runs from 0
        ' to 0 and joins the start group to the end group.
        For j = 0 To Ni.Count / 4 - 2
            Mesh3D.addplanarsurface(Ni(4 * j + 0).x, Ni(4 * j + 0).y, Ni(4 * j + 0).z, Ni(4 * j + 1).x, Ni(4 * j + 1).y, Ni(4 * j + 1).z, Ni(4 * (j + 1) + 1).x, Ni(4 * (j + 1) + 1).y, Ni(4 * (j + 1) + 1).z, Ni(4 * (j + 1) + 0).x, Ni(4 * (j + 1) + 0).y, Ni(4 * (j + 1) + 0).z)
            Mesh3D.addplanarsurface(Ni(4 * j + 1).x, Ni(4 * j + 1).y, Ni(4 * j + 1).z, Ni(4 * j + 2).x, Ni(4 * j + 2).y, Ni(4 * j + 2).z, Ni(4 * (j + 1) + 2).x, Ni(4 * (j + 1) + 2).y, Ni(4 * (j + 1) + 2).z, Ni(4 * (j + 1) + 1).x, Ni(4 * (j + 1) + 1).y, Ni(4 * (j + 1) + 1).z)
            Mesh3D.addplanarsurface(Ni(4 * j + 2).x, Ni(4 * j + 2).y, Ni(4 * j + 2).z, Ni(4 * j + 3).x, Ni(4 * j + 3).y, Ni(4 * j + 3).z, Ni(4 * (j + 1) + 3).x, Ni(4 * (j + 1) + 3).y, Ni(4 * (j + 1) + 3).z, Ni(4 * (j + 1) + 2).x, Ni(4 * (j + 1) + 2).y, Ni(4 * (j + 1) + 2).z)
            Mesh3D.addplanarsurface(Ni(4 * j + 3).x, Ni(4 * j + 3).y, Ni(4 * j + 3).z, Ni(4 * j + 0).x, Ni(4 * j + 0).y, Ni(4 * j + 0).z, Ni(4 * (j + 1) + 0).x, Ni(4 * (j + 1) + 0).y, Ni(4 * (j + 1) + 0).z, Ni(4 * (j + 1) + 3).x, Ni(4 * (j + 1) + 3).y, Ni(4 * (j + 1) + 3).z)
        Next

        Dim kk As Integer = Ni.Count - 1
        ' End cap, built from the last four nodes.
        Mesh3D.addplanarsurface(Ni(kk - 3).x, Ni(kk - 3).y, Ni(kk - 3).z, Ni(kk - 2).x, Ni(kk - 2).y, Ni(kk - 2).z, Ni(kk - 1).x, Ni(kk - 1).y, Ni(kk - 1).z, Ni(kk).x, Ni(kk).y, Ni(kk).z)

        ' The edge-field sizes come from the top width, so WidthU=3 gives 1 and 2, passed with
        ' lsoil and 2*lsoil. Field ids continue one-based from the current field count.
        Dim elementW As Double = WidthU / 3
        For i = 0 To Ni.Count / 4 - 2
            Mesh3D.meshEdgeFields.Add(New MeshFieldedge3D(Mesh3D.meshEdgeFields.Count + 1, Ni(4 * i + 0).x, Ni(4 * i + 0).y, Ni(4 * i + 0).z, Ni(4 * (i + 1) + 0).x, Ni(4 * (i + 1) + 0).y, Ni(4 * (i + 1) + 0).z, elementW, Mesh3D.lsoil, elementW * 2, 2 * Mesh3D.lsoil))
            Mesh3D.meshEdgeFields.Add(New MeshFieldedge3D(Mesh3D.meshEdgeFields.Count + 1, Ni(4 * i + 1).x, Ni(4 * i + 1).y, Ni(4 * i + 1).z, Ni(4 * (i + 1) + 1).x, Ni(4 * (i + 1) + 1).y, Ni(4 * (i + 1) + 1).z, elementW, Mesh3D.lsoil, elementW * 2, 2 * Mesh3D.lsoil))
            Mesh3D.meshEdgeFields.Add(New MeshFieldedge3D(Mesh3D.meshEdgeFields.Count + 1, Ni(4 * i + 2).x, Ni(4 * i + 2).y, Ni(4 * i + 2).z, Ni(4 * (i + 1) + 2).x, Ni(4 * (i + 1) + 2).y, Ni(4 * (i + 1) + 2).z, elementW, Mesh3D.lsoil, elementW * 2, 2 * Mesh3D.lsoil))
            Mesh3D.meshEdgeFields.Add(New MeshFieldedge3D(Mesh3D.meshEdgeFields.Count + 1, Ni(4 * i + 3).x, Ni(4 * i + 3).y, Ni(4 * i + 3).z, Ni(4 * (i + 1) + 3).x, Ni(4 * (i + 1) + 3).y, Ni(4 * (i + 1) + 3).z, elementW, Mesh3D.lsoil, elementW * 2, 2 * Mesh3D.lsoil))
        Next
    End Sub
    ''' <summary>
    ''' Copies this layer's material, including the inherited matid and Ko, onto the element; the
    ''' constructor must have set these first.
    ''' </summary>
    Public Sub ApplySoilProperties(ByRef element As FEquadTetrahedral3D)
        element.Kx = Kx
        element.Ky = Ky
        element.Kz = Kz
        element.matId = matid
        element.rho = rho
        element.Ko = Ko
        element.wz = Wz
    End Sub
End Class
