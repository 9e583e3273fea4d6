' Describes a concentrated force and moment at one point of the structure, with a separate
' per-stage array for each of the six components. addMesh seeds a mesh point at the coordinates,
' FindNode binds the node with exactly those coordinates, and record writes one pointload line for
' the stage. updateGraphics builds a force arrow, a line behind it and a moment arc, all raised
' 0.1 above z, and renderGraphics draws them.
Imports DeepExLinkCsharp

Public Class FEpointload3D
    Public Px, Py, Pz As Double()
    Public Mx, My, Mz As Double()
    Public x, y, z As Double 'coordinates
    Public isActive As Boolean()
    Public LoadNode As FEnode3D
    Private graphicObjects3D As List(Of GraphicsObjectInt)
    'settings
    Sub New(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef px As Double(), ByRef py As Double(), ByRef pz As Double(), ByRef mx As Double(), ByRef My As Double(), ByRef Mz As Double(), ByRef isActive As Boolean())
        graphicObjects3D = New List(Of GraphicsObjectInt)
        Me.isActive = isActive
        Me.x = x
        Me.y = y
        Me.z = z
        Me.Px = px
        Me.Py = py
        Me.Pz = pz
        Me.Mx = mx
        Me.My = My
        Me.Mz = Mz
    End Sub
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)
        Dim ip As Integer = mesh3d.addgetPointInVolume(x, Y, z)
        mesh3d.points(ip).addInSurfaces = True
        mesh3d.points(ip).addInLines = True
    End Sub
    Public Sub FindNode(ByRef slabNodes As List(Of FEnode3D))
        For i = 0 To slabNodes.Count - 1
            ' Uses exact floating-point equality, and the first matching node is kept.
            If slabNodes(i).x = x AndAlso slabNodes(i).y = Y AndAlso slabNodes(i).z = z Then
                LoadNode = slabNodes(i)
                Exit For
            End If
        Next
    End Sub
    Public Sub record(ByRef outputfile As System.IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        ' stg must be a valid index into isActive and into all six load arrays.
        If disablestruct = True Or Not isActive(stg) Then Exit Sub
        outputfile.WriteLine("pointload " & LoadNode.id & " " & Px(stg) & " " & Py(stg) & " " & Pz(stg) & " " & Mx(stg) & " " & My(stg) & " " & Mz(stg))
    End Sub
    Public Sub updateGraphics(ByRef Arrow_t As Double, ByRef scale_Force As Double, ByRef scale_Moment As Double, ByRef stg As Integer, ByRef color As Color)

        If isActive(stg) = False Then color = Color.DarkSlateGray
        graphicObjects3D.Clear()
        Dim gr, gr2, gr3 As GraphicsObjectInt
        Dim corners() As Single
        Dim loadarrow() As Single

        gr = New GraphicsObjectInt
        ' These Single arrays are filled from Double values, so the coordinates are narrowed.
        corners = {x, y, 0.1 + z}
        loadarrow = {Px(stg), Py(stg), Pz(stg)}
        ' The arrow length is scale_Force times the force magnitude. For example, P = (3,0,4) with
        ' scale 0.1 gives 0.5.
        gr.createArrow(corners, loadarrow, Arrow_t, scale_Force *
                    Math.Sqrt(Math.Pow(Px(stg), 2) + Math.Pow(Py(stg), 2) + Math.Pow(Pz(stg), 2)), color)
        graphicObjects3D.Add(gr)

        gr2 = New GraphicsObjectInt
        Dim Lverts(1) As Double
        Dim Kverts(1) As Double
        Dim Hverts(1) As Double
        ' Builds a two-vertex line from the load point minus force times scale_Force back to the
        ' load point, at the same 0.1 lift as the arrow.
        Lverts = {x - Px(stg) * scale_Force, x}
        Kverts = {Y - Py(stg) * scale_Force, Y}
        Hverts = {z - Pz(stg) * scale_Force + 0.1, z + 0.1}
        gr2.createPerimeter(Lverts, Kverts, Hverts, color)
        graphicObjects3D.Add(gr2)

        gr3 = New GraphicsObjectInt
        corners = {x, y, 0.1 + z}
        loadarrow = {Mx(stg), My(stg), Mz(stg)}
        ' The moment arc is sized by scale_Moment, which is kept separate from the force scale.
        gr3.createArcMoment(corners, loadarrow, Arrow_t, scale_Moment * Math.Sqrt(Math.Pow(Mx(stg), 2) + Math.Pow(My(stg), 2) + Math.Pow(Mz(stg), 2)), color)
        graphicObjects3D.Add(gr3)
    End Sub
    Public Sub renderGraphics()
        For i = 0 To graphicObjects3D.Count - 1
            graphicObjects3D(i).drawWire()
            graphicObjects3D(i).drawGraphics()
        Next
    End Sub
    Public Function getMaxLoad() As Double
        Dim ql As Double = 0
        ' Forces and moments over every stage share one maximum. Both loops use UBound(Pz) as
        ' their bound.
        For i = 0 To UBound(Pz)
            ql = Math.Max(ql, Math.Sqrt(Math.Pow(Px(i), 2) + Math.Pow(Py(i), 2) + Math.Pow(Pz(i), 2)))
        Next
        For i = 0 To UBound(Pz)
            ql = Math.Max(ql, Math.Sqrt(Math.Pow(Mx(i), 2) + Math.Pow(My(i), 2) + Math.Pow(Mz(i), 2)))
        Next
        Return ql
    End Function
End Class
