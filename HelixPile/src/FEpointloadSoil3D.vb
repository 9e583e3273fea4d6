' Describes a force-only point load on a soil node, with one value per stage for each of the three
' components. addMesh seeds a mesh point, FindSoilNodes binds the node with identical coordinates,
' and record writes the node id and the three forces for the stage, with no moments.
' updateGraphics builds an arrow and a line behind it, both raised 0.1 above z, for renderGraphics
' to draw.
Imports DeepExLinkCsharp

Public Class FEpointloadSoil3D
    Public Px, Py, Pz As Double()
    Public x, y, z As Double 'coordinates
    Public isActive As Boolean()
    Public LoadNode As FEnode3D
    Private graphicObjects3D As List(Of GraphicsObjectInt)
    'settings
    Sub New(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef px As Double(), ByRef py As Double(), ByRef pz As Double(), ByRef isActive As Boolean())
        graphicObjects3D = New List(Of GraphicsObjectInt)
        Me.isActive = isActive
        Me.x = x
        Me.y = y
        Me.z = z
        Me.Px = px
        Me.Py = py
        Me.Pz = pz
    End Sub
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)
        Dim ip As Integer = mesh3d.addgetPointInVolume(x, Y, z)
        mesh3d.points(ip).addInSurfaces = True
        mesh3d.points(ip).addInLines = True
    End Sub
    Public Sub FindSoilNodes(ByRef soilNodes As List(Of FEnode3D))

        For i = 0 To soilNodes.Count - 1
            ' Coordinates must match exactly, and the search stops at the first match.
            If soilNodes(i).x = x AndAlso soilNodes(i).y = Y AndAlso soilNodes(i).z = z Then
                LoadNode = soilNodes(i)
                Exit For
            End If
        Next

    End Sub
    Public Sub record(ByRef outputfile As System.IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        If disablestruct = True Or Not isActive(stg) Then Exit Sub
        ' Unlike the structural point load, this writes only three components after the node id.
        outputfile.WriteLine("pointload " & LoadNode.id & " " & Px(stg) & " " & Py(stg) & " " & Pz(stg))
    End Sub
    Public Sub updateGraphics(ByRef Arrow_t As Double, ByRef scale_Force As Double, ByRef stg As Integer, ByRef color As Color)
        If isActive(stg) = False Then color = Color.DarkSlateGray
        graphicObjects3D.Clear()
        Dim gr, gr2 As GraphicsObjectInt
        Dim corners() As Single
        Dim loadarrow() As Single

        gr = New GraphicsObjectInt
        ' Arrow length is scale_Force times the force magnitude. For example, (0,0,-2) with scale
        ' 0.5 gives 1.
        corners = {x, y, 0.1 + z}
        loadarrow = {Px(stg), Py(stg), Pz(stg)}
        gr.createArrow(corners, loadarrow, Arrow_t, scale_Force *
                   Math.Sqrt(Math.Pow(Px(stg), 2) + Math.Pow(Py(stg), 2) + Math.Pow(Pz(stg), 2)), color)
        graphicObjects3D.Add(gr)

        gr2 = New GraphicsObjectInt
        Dim Lverts(1) As Double
        Dim Kverts(1) As Double
        Dim Hverts(1) As Double
        ' Builds a line from the load point shifted against the force by scale_Force back to the
        ' load point.
        Lverts = {x - Px(stg) * scale_Force, x}
        Kverts = {Y - Py(stg) * scale_Force, Y}
        Hverts = {z - Pz(stg) * scale_Force + 0.1, z + 0.1}
        gr2.createPerimeter(Lverts, Kverts, Hverts, color)
        graphicObjects3D.Add(gr2)

    End Sub
    Public Sub renderGraphics()
        For i = 0 To graphicObjects3D.Count - 1
            graphicObjects3D(i).drawWire()
            graphicObjects3D(i).drawGraphics()
        Next
    End Sub
    Public Function getMaxLoad() As Double
        Dim ql As Double = 0
        ' Returns the largest force magnitude across all stages, with 0 as a floor.
        For i = 0 To UBound(Pz)
            ql = Math.Max(ql, Math.Sqrt(Math.Pow(Px(i), 2) + Math.Pow(Py(i), 2) + Math.Pow(Pz(i), 2)))
        Next
        Return ql
    End Function
End Class
