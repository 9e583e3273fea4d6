''' <summary>
''' Builds a sleeper footprint as four nodes in the plane of lx and ly around the centre (xc, yc,
''' zc), W wide along lx and L long along ly. AddMesh passes that quadrilateral to a Gmsh3D as one
''' planar surface.
''' </summary>
Public Class FEsleeper3D
    Public xc As Double
    Public yc As Double
    Public zc As Double
    Public lx As Double()
    Public ly As Double()
    Public lz As Double()
    Private Ni As New List(Of FEnode3D)
    Private Sgauge As Double
    Private IsSymmetric As Boolean = True
    Public W As Double
    Public L As Double
    Public H As Double
    Public E As Double
    Public v As Double
    Public Sub New(ByRef xc As Double, ByRef yc As Double, ByRef zc As Double, ByRef lx As Double(), ByRef ly As Double(), ByRef lz As Double(), ByRef W As Double, ByRef L As Double, ByRef H As Double, ByRef Sgauge As Double, ByRef E As Double, ByRef v As Double)
        Me.xc = xc
        Me.yc = yc
        Me.zc = zc
        Me.lx = lx
        Me.ly = ly
        Me.lz = lz
        Me.W = W
        Me.H = H
        Me.L = L
        Me.E = E
        Me.v = v
        Me.Sgauge = Sgauge
        ' IsSymmetric is already True here from its initializer, so the 0 factors stop nodes 3 and
        ' 4 at the centre line and give half the length. Example: W=0.3, L=2.6, lx=(1,0,0),
        ' ly=(0,1,0) at the origin gives corners (±0.15,-1.3,0) and (±0.15,0,0).
        If IsSymmetric Then
            Ni.Add(New FEnode3D(0, xc - lx(0) * W / 2 - ly(0) * L / 2, yc - lx(1) * W / 2 - ly(1) * L / 2, zc - lx(2) * W / 2 - ly(2) * L / 2, 0))
            Ni.Add(New FEnode3D(0, xc + lx(0) * W / 2 - ly(0) * L / 2, yc + lx(1) * W / 2 - ly(1) * L / 2, zc + lx(2) * W / 2 - ly(2) * L / 2, 0))
            Ni.Add(New FEnode3D(0, xc + lx(0) * W / 2 + 0 * ly(0) * L / 2, yc + lx(1) * W / 2 + 0 * ly(1) * L / 2, zc + lx(2) * W / 2 + 0 * ly(2) * L / 2, 0))
            Ni.Add(New FEnode3D(0, xc - lx(0) * W / 2 + 0 * ly(0) * L / 2, yc - lx(1) * W / 2 + 0 * ly(1) * L / 2, zc - lx(2) * W / 2 + 0 * ly(2) * L / 2, 0))

        Else

            Ni.Add(New FEnode3D(0, xc - lx(0) * W / 2 - ly(0) * L / 2, yc - lx(1) * W / 2 - ly(1) * L / 2, zc - lx(2) * W / 2 - ly(2) * L / 2, 0))
            Ni.Add(New FEnode3D(0, xc + lx(0) * W / 2 - ly(0) * L / 2, yc + lx(1) * W / 2 - ly(1) * L / 2, zc + lx(2) * W / 2 - ly(2) * L / 2, 0))
            Ni.Add(New FEnode3D(0, xc + lx(0) * W / 2 + ly(0) * L / 2, yc + lx(1) * W / 2 + ly(1) * L / 2, zc + lx(2) * W / 2 + ly(2) * L / 2, 0))
            Ni.Add(New FEnode3D(0, xc - lx(0) * W / 2 + ly(0) * L / 2, yc - lx(1) * W / 2 + ly(1) * L / 2, zc - lx(2) * W / 2 + ly(2) * L / 2, 0))
        End If
    End Sub
    Public Sub AddMesh(ByRef Mesh3D As Gmsh3D)
        ' Nodes are passed in construction order, which traces the rectangle's perimeter in either
        ' branch.
        Mesh3D.addplanarsurface(Ni(0).x, Ni(0).y, Ni(0).z, Ni(1).x, Ni(1).y, Ni(1).z, Ni(2).x, Ni(2).y, Ni(2).z, Ni(3).x, Ni(3).y, Ni(3).z)
    End Sub
End Class
