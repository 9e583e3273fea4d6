''' <summary>
''' A brick holds one eight-node soil element: its node tags, material tag and volume, copies of its
''' corner nodes, and eight per-corner values for each stress and displacement component.
''' addNodeCords must run before UpdateStresses, because UpdateStresses reads the corner ids from
''' those node copies. record writes the element as an OpenSees stdBrick command to file number 1.
''' UpdateStresses adds the corner stresses into mesh-wide per-node arrays and counts how many
''' contributions each node receives.
''' </summary>
Public Class Brick
    Public eletag As Integer
    Public Node1 As Integer
    Public node2 As Integer
    Public node3 As Integer
    Public node4 As Integer
    Public node5 As Integer
    Public node6 As Integer
    Public node7 As Integer
    Public node8 As Integer
    Public matTag As Integer
    Public Volume As Double
    Public Bz As Double
    Public Node1n As NodeLORNETIA
    Public node2n As NodeLORNETIA
    Public node3n As NodeLORNETIA
    Public node4n As NodeLORNETIA
    Public Node5n As NodeLORNETIA
    Public node6n As NodeLORNETIA
    Public node7n As NodeLORNETIA
    Public node8n As NodeLORNETIA
    ''' <summary>
    ''' Each per-corner array has indices 0 to 7, and index k belongs to corner node k+1.
    ''' UpdateStresses relies on this order.
    ''' </summary>
    Public Sxx((8) - 1) As Double
    Public Syy((8) - 1) As Double
    Public Szz((8) - 1) As Double
    Public Sxy((8) - 1) As Double
    Public Syz((8) - 1) As Double
    Public Szx((8) - 1) As Double
    Public Dx((8) - 1) As Double
    Public Dy((8) - 1) As Double
    Public Dz((8) - 1) As Double
    Public Rec((8) - 1) As Double
    Public active As Boolean = True

    Sub New(ByVal eletag As Integer, ByVal node1 As Integer, ByVal node2 As Integer, ByVal node3 As Integer, ByVal node4 As Integer, ByVal node5 As Integer, ByVal node6 As Integer, ByVal node7 As Integer, ByVal node8 As Integer, ByVal mattag As Integer, ByVal volume As Double)
        Me.eletag = eletag
        Me.Node1 = node1
        Me.node2 = node2
        Me.node3 = node3
        Me.node4 = node4
        Me.node5 = node5
        Me.node6 = node6
        Me.node7 = node7
        Me.node8 = node8
        Me.matTag = mattag
        Me.Volume = volume
    End Sub

    ''' <summary>
    ''' Node tags are 1-based, so tag n is read from soilNodes(n - 1). The list must therefore be
    ''' ordered by tag with no gaps. New node objects take only the id and x, y, z, so later changes
    ''' to soilNodes do not reach this brick. A tag of 0 or one above the list count throws.
    ''' </summary>
    Sub addNodeCords(ByVal soilNodes As List(Of NodeLORNETIA))
        Node1n = New NodeLORNETIA(soilNodes(Node1 - 1).id, soilNodes(Node1 - 1).x, soilNodes(Node1 - 1).y, soilNodes(Node1 - 1).z)
        node2n = New NodeLORNETIA(soilNodes(node2 - 1).id, soilNodes(node2 - 1).x, soilNodes(node2 - 1).y, soilNodes(node2 - 1).z)
        node3n = New NodeLORNETIA(soilNodes(node3 - 1).id, soilNodes(node3 - 1).x, soilNodes(node3 - 1).y, soilNodes(node3 - 1).z)
        node4n = New NodeLORNETIA(soilNodes(node4 - 1).id, soilNodes(node4 - 1).x, soilNodes(node4 - 1).y, soilNodes(node4 - 1).z)
        Node5n = New NodeLORNETIA(soilNodes(node5 - 1).id, soilNodes(node5 - 1).x, soilNodes(node5 - 1).y, soilNodes(node5 - 1).z)
        node6n = New NodeLORNETIA(soilNodes(node6 - 1).id, soilNodes(node6 - 1).x, soilNodes(node6 - 1).y, soilNodes(node6 - 1).z)
        node7n = New NodeLORNETIA(soilNodes(node7 - 1).id, soilNodes(node7 - 1).x, soilNodes(node7 - 1).y, soilNodes(node7 - 1).z)
        node8n = New NodeLORNETIA(soilNodes(node8 - 1).id, soilNodes(node8 - 1).x, soilNodes(node8 - 1).y, soilNodes(node8 - 1).z)
    End Sub

    Sub record()
        ' Corners 5 to 8 are written before corners 1 to 4. The last three numbers are the
        ' stdBrick body-force components: zero in x and y, and Bz in z.
        PrintLine(1, "element" & " " & "stdBrick" & " " & eletag & " " & node5 & " " & node6 & " " & node7 & " " & node8 & " " & Node1 & " " & node2 & " " & node3 & " " & node4 & " " & matTag & " 0 0 " & Bz)
    End Sub
    ''' <summary>
    ''' For each corner, the six stress components are added into the global arrays at slot id - 1.
    ''' A node shared by several bricks therefore ends up holding the sum of their values. Node ids
    ''' must lie between 1 and the length of those arrays.
    ''' </summary>
    Friend Sub UpdateStresses(ByRef SoilmeshResults As MOD_PileCapResults.SoilmeshResults, ByRef index() As Integer)
        SoilmeshResults.sxx(Node1n.id - 1) += Sxx(0)
        SoilmeshResults.sxx(node2n.id - 1) += Sxx(1)
        SoilmeshResults.sxx(node3n.id - 1) += Sxx(2)
        SoilmeshResults.sxx(node4n.id - 1) += Sxx(3)
        SoilmeshResults.sxx(Node5n.id - 1) += Sxx(4)
        SoilmeshResults.sxx(node6n.id - 1) += Sxx(5)
        SoilmeshResults.sxx(node7n.id - 1) += Sxx(6)
        SoilmeshResults.sxx(node8n.id - 1) += Sxx(7)

        SoilmeshResults.syy(Node1n.id - 1) += Syy(0)
        SoilmeshResults.syy(node2n.id - 1) += Syy(1)
        SoilmeshResults.syy(node3n.id - 1) += Syy(2)
        SoilmeshResults.syy(node4n.id - 1) += Syy(3)
        SoilmeshResults.syy(Node5n.id - 1) += Syy(4)
        SoilmeshResults.syy(node6n.id - 1) += Syy(5)
        SoilmeshResults.syy(node7n.id - 1) += Syy(6)
        SoilmeshResults.syy(node8n.id - 1) += Syy(7)

        SoilmeshResults.szz(Node1n.id - 1) += Szz(0)
        SoilmeshResults.szz(node2n.id - 1) += Szz(1)
        SoilmeshResults.szz(node3n.id - 1) += Szz(2)
        SoilmeshResults.szz(node4n.id - 1) += Szz(3)
        SoilmeshResults.szz(Node5n.id - 1) += Szz(4)
        SoilmeshResults.szz(node6n.id - 1) += Szz(5)
        SoilmeshResults.szz(node7n.id - 1) += Szz(6)
        SoilmeshResults.szz(node8n.id - 1) += Szz(7)

        ' The shear names differ between the two sides: Sxy is added to txy, Szx to txz, and Syz
        ' to tyz.
        SoilmeshResults.txy(Node1n.id - 1) += Sxy(0)
        SoilmeshResults.txy(node2n.id - 1) += Sxy(1)
        SoilmeshResults.txy(node3n.id - 1) += Sxy(2)
        SoilmeshResults.txy(node4n.id - 1) += Sxy(3)
        SoilmeshResults.txy(Node5n.id - 1) += Sxy(4)
        SoilmeshResults.txy(node6n.id - 1) += Sxy(5)
        SoilmeshResults.txy(node7n.id - 1) += Sxy(6)
        SoilmeshResults.txy(node8n.id - 1) += Sxy(7)

        SoilmeshResults.txz(Node1n.id - 1) += Szx(0)
        SoilmeshResults.txz(node2n.id - 1) += Szx(1)
        SoilmeshResults.txz(node3n.id - 1) += Szx(2)
        SoilmeshResults.txz(node4n.id - 1) += Szx(3)
        SoilmeshResults.txz(Node5n.id - 1) += Szx(4)
        SoilmeshResults.txz(node6n.id - 1) += Szx(5)
        SoilmeshResults.txz(node7n.id - 1) += Szx(6)
        SoilmeshResults.txz(node8n.id - 1) += Szx(7)

        SoilmeshResults.tyz(Node1n.id - 1) += Syz(0)
        SoilmeshResults.tyz(node2n.id - 1) += Syz(1)
        SoilmeshResults.tyz(node3n.id - 1) += Syz(2)
        SoilmeshResults.tyz(node4n.id - 1) += Syz(3)
        SoilmeshResults.tyz(Node5n.id - 1) += Syz(4)
        SoilmeshResults.tyz(node6n.id - 1) += Syz(5)
        SoilmeshResults.tyz(node7n.id - 1) += Syz(6)
        SoilmeshResults.tyz(node8n.id - 1) += Syz(7)

        ' Each corner increments its node's counter once per call. A node shared by four bricks
        ' ends at 4, provided index starts at zero and each brick is called once.
        index(Node1n.id - 1) += 1
        index(node2n.id - 1) += 1
        index(node3n.id - 1) += 1
        index(node4n.id - 1) += 1
        index(Node5n.id - 1) += 1
        index(node6n.id - 1) += 1
        index(node7n.id - 1) += 1
        index(node8n.id - 1) += 1

    End Sub
End Class
