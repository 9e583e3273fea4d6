''' <summary>
''' Holds a prescribed displacement for one degree of freedom at a point, with one value per stage
''' in U. addMesh seeds a mesh point at the coordinates, FindNode then binds the node with identical
''' coordinates, and record writes the node id, Ndof and the stage's value. updateGraphics builds
''' nothing, so renderGraphics has no objects to draw.
''' </summary>
Public Class FEpointImposedDisp3D
    Public U(), x, y, z As Double 'coordinates
    Public Ndof As Integer
    Public isActive As Boolean()
    Public LoadNode As FEnode3D
    Private graphicObjects3D As List(Of GraphicsObjectInt)
    'settings
    Sub New(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef isactive As Boolean(), ByRef U() As Double, ByRef ndof As Integer)
        graphicObjects3D = New List(Of GraphicsObjectInt)
        Me.isActive = isactive
        Me.x = x
        Me.y = y
        Me.z = z
        Me.U = U
        Me.Ndof = ndof
    End Sub
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)
        ' The point is flagged for surfaces and lines as well, so that a mesh node exists exactly
        ' there.
        Dim ip As Integer = mesh3d.addgetPointInVolume(x, Y, z)
        mesh3d.points(ip).addInSurfaces = True
        mesh3d.points(ip).addInLines = True
    End Sub
    Public Sub FindNode(ByRef Nodes As List(Of FEnode3D))
        For i = 0 To Nodes.Count - 1
            ' Coordinates are compared for exact equality and the first match wins. If none
            ' matches, LoadNode keeps its previous value.
            If Nodes(i).x = x AndAlso Nodes(i).y = Y AndAlso Nodes(i).z = z Then
                LoadNode = Nodes(i)
                Exit For
            End If
        Next
    End Sub
    Public Sub record(ByRef outputfile As System.IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        If disablestruct = True Or Not isActive(stg) Then Exit Sub
        ' Writes the node id, the degree-of-freedom number, and then the displacement for this
        ' stage.
        outputfile.WriteLine("ImposedDisplacement " & LoadNode.id & " " & Ndof & " " & U(stg))
    End Sub
    Public Sub updateGraphics(ByRef Arrow_t As Double, ByRef scale_Force As Double, ByRef scale_Moment As Double, ByRef stg As Integer, ByRef color As Color)

    End Sub
    Public Sub renderGraphics()
        For i = 0 To graphicObjects3D.Count - 1
            graphicObjects3D(i).drawWire()
            graphicObjects3D(i).drawGraphics()
        Next
    End Sub
End Class
