''' <summary>
''' Models a wale as a straight beam along a line segment. It registers the segment in the Gmsh
''' model, and after meshing it adopts the mesh nodes lying on that segment as its own numbered
''' nodes. getNode maps coordinates back to those node ids. Graphics follow the strut pattern: the
''' section is drawn between the offset endpoints, with each update needed before its render.
''' </summary>
Public Class FEwaler3D
    Public tag As String 'strut tag
    Public xs, ys, zs As Double 'start cone point coordinates
    Public xf, yf, zf As Double 'final plate point  coordinates
    Public offsetX, offsetY, offsetZ As Double 'node offset distance
    Public isActive() As Boolean
    Public E, G, A, Iy, Iz, J As Double
    Public Line As FEline3D 'wall plate geometry
    Public waleNodes As New List(Of FEnode3D) 'nodes which constitute the wall plate
    Public waleElements As New List(Of FEbeamEuler3D) 'elements which constitute the wall plate
    Private GraphicsSection As Graphics3DbeamSection

    Private graphicObjects3D_pre, graphicObjects3D_post As GraphicsObjectInt 'preprocesor and postprocessor graphic objects

    Public Sub New(ByRef tag As String, ByRef xs As Double, ByRef ys As Double, ByRef zs As Double, ByRef xf As Double, ByRef yf As Double, ByRef zf As Double, ByRef wallindex As Integer, ByRef isactive() As Boolean, ByRef GraphicsSection As Graphics3DbeamSection)
        Me.tag = tag
        Me.xs = xs
        Me.ys = ys
        Me.zs = zs
        Me.xf = xf
        Me.yf = yf
        Me.zf = zf
        Me.Line = New FEline3D(xs, ys, zs, xf, yf, zf)
        Me.isActive = isactive
        Me.GraphicsSection = GraphicsSection
    End Sub


    Public Sub ModifyOffset(ByRef offsetX As Double, ByRef offsetY As Double, ByRef offsetZ As Double)
        Me.offsetX = offsetX
        Me.offsetY = offsetY
        Me.offsetZ = offsetZ
    End Sub
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)
        ' Adds the segment without offset, so the mesh places nodes on the real line.
        mesh3d.addLineInVolume(xs, ys, zs, xf, yf, zf)
    End Sub
    Public Sub ConstructModel(ByRef mesh3D As Gmsh3D, ByRef NodeId As Integer, ByRef EleId As Integer, ByRef geotol As Double)
        ' Holds one entry per mesh node, indexed the same way as mesh3D.nodes.
        Dim SlabMeshBinary(mesh3D.nodes.Count - 1) As Integer
        constructNodes(SlabMeshBinary, mesh3D, NodeId, geotol)

    End Sub
    Public Sub constructNodes(ByRef SlabMeshBinary() As Integer, ByRef mesh3D As Gmsh3D, ByRef NodeId As Integer, ByRef geotol As Double)
        For i = 0 To SlabMeshBinary.GetUpperBound(0)
            ' -100 marks mesh nodes that do not lie on the wale.
            SlabMeshBinary(i) = -100
        Next
        For i = 0 To mesh3D.nodes.Count - 1
            ' Scans every mesh node in mesh order, so wale nodes are listed in that order rather
            ' than along the line.
            If Me.Line.isInLineSegment(mesh3D.nodes(i).x, mesh3D.nodes(i).y, mesh3D.nodes(i).z) Then
                ' NodeId holds the last id used. The new node takes NodeId+1 and NodeId then
                ' advances to it, so an entry value of 10 gives id 11 and leaves NodeId at 11.
                Me.waleNodes.Add(New FEnode3D(NodeId + 1, mesh3D.nodes(i).x, mesh3D.nodes(i).y, mesh3D.nodes(i).z, 6))
                SlabMeshBinary(i) = NodeId
                NodeId += 1
            End If
        Next
    End Sub


    ''' <summary>
    ''' Compares x and y only, each rounded to 4 decimals (for example 1.23456 becomes 1.2346),
    ''' ignores z, and returns the first match. If nothing matches, it shows a message box and
    ''' returns -1.
    ''' </summary>
    Public Function getNode(ByRef x As Double, ByRef y As Double)
        For i = 0 To Me.waleNodes.Count - 1
            If Math.Round(Me.waleNodes(i).x, 4) = Math.Round(x, 4) And Math.Round(Me.waleNodes(i).y, 4) = Math.Round(y, 4) Then
                Return Me.waleNodes(i).id
            End If
        Next

        MsgBox("node not found (wall plate element)!!!")
        Return -1
    End Function

    ''' <summary>
    ''' Shares graphicObjects3D_pre with updateGraphics_Mesh, and whichever runs last sets what is
    ''' drawn.
    ''' </summary>
    Public Sub updateGraphics_Pre()
        Me.graphicObjects3D_pre = Me.GraphicsSection.createGraphics(xs + Me.offsetX, ys + Me.offsetY, zs + Me.offsetZ, xf + Me.offsetX, yf + Me.offsetY, zf + Me.offsetZ)
    End Sub
    Public Sub renderGraphics_Pre()
        Me.graphicObjects3D_pre.drawWire()
        Me.graphicObjects3D_pre.drawGraphicsLight()
    End Sub

    Public Sub updateGraphics_Mesh()
        Me.graphicObjects3D_pre = Me.GraphicsSection.createGraphics(xs + Me.offsetX, ys + Me.offsetY, zs + Me.offsetZ, xf + Me.offsetX, yf + Me.offsetY, zf + Me.offsetZ)
    End Sub

    Public Sub renderGraphics_Mesh()
        Me.graphicObjects3D_pre.drawWire()
        Me.graphicObjects3D_pre.drawGraphicsLight()
    End Sub

End Class
