''' <summary>
''' Seat-type abutment at one end of the bridge deck (0 = start A, 1 = end B): a fixed seat node
''' carrying the bearings and a fixed backwall node, tied to the deck end through
''' AbutmentToDeckConnection (bearings and transverse / longitudinal gap elements).
''' </summary>
Public Class SeatTypeAbutment
    Public id As Integer
    Public position As New pointLornetia(0, 0, 0, 0)
    Public AbutmentToDeckConnection As New AbutmentDeckConnection
    Public BooleanDraw As Boolean = True
    ''' <summary>1 when the deck leaves the abutment in +L (A), -1 when it arrives (B).</summary>
    Public dir As Integer = 1
    Public SeatNode As NodeLORNETIA
    Public BackWallNode As NodeLORNETIA

    Public Sub New(ByVal id As Integer)
        Me.id = id
        If id = 1 Then dir = -1
    End Sub

    ''' <summary>Places the abutment at the deck point (x, y, z and plan angle rz).</summary>
    Public Sub modifyStartingPosition(ByVal p As pointLornetia)
        position = p
    End Sub

    Public Function copyMe() As SeatTypeAbutment
        Dim c As New SeatTypeAbutment(id) With {.BooleanDraw = BooleanDraw, .dir = dir}
        c.position = New pointLornetia(position.x, position.y, position.z, position.L)
        c.position.rx = position.rx : c.position.ry = position.ry : c.position.rz = position.rz
        c.AbutmentToDeckConnection = CType(AbutmentToDeckConnection.copyMe(), AbutmentDeckConnection)
        Return c
    End Function

    ''' <summary>
    ''' Writes (file number 1) the fixed seat and backwall nodes, the bearing nodes and elements and
    ''' the links / gaps to the deck end nodes; the tags advance past what was used.
    ''' </summary>
    Public Sub export(ByRef nodeTag As Integer, ByRef elementTag As Integer, ByRef materialTag As Integer, ByRef sectionTag As Integer, ByVal DeckNodesBW As Object, ByVal DeckNodesTable As Object)
        Dim zSeat As Double = position.z - CDbl(AbutmentToDeckConnection.ho())
        PrintLine(1, "#abutment " & If(id = 0, "A", "B") & " :")
        SeatNode = New NodeLORNETIA(nodeTag, position.x, position.y, zSeat, 0, 0, 0, 0) : nodeTag += 1
        BackWallNode = New NodeLORNETIA(nodeTag, position.x, position.y, position.z, 0, 0, 0, 0) : nodeTag += 1
        For Each n As NodeLORNETIA In {SeatNode, BackWallNode}
            n.record()
            PrintLine(1, "fix " & n.id & " 1 1 1 1 1 1")
        Next
        With AbutmentToDeckConnection
            .dir = dir
            .generateNodes(nodeTag, position.x, position.y, zSeat)
            .exportNodes()
            .exportElements()
            .InterfaceDeck(elementTag, DeckNodesBW, DeckNodesTable, New List(Of NodeLORNETIA) From {BackWallNode}, New List(Of NodeLORNETIA) From {SeatNode}, materialTag)
        End With
    End Sub

    Public Sub exportDisplacementRecorders(ByVal analysisID As Object)
        AbutmentToDeckConnection.exportDisplacementRecorders(analysisID, id)
    End Sub
    Public Sub exportPerformanceFileOpen(ByVal analysisID As Object)
        AbutmentToDeckConnection.exportPerformanceFileOpen(analysisID)
    End Sub
    Public Sub exportPerformanceRecorders(ByVal analysisID As Object)
        AbutmentToDeckConnection.exportPerformancerecorders(analysisID)
    End Sub
    Public Sub exportPerformanceFileclose(ByVal analysisID As Object)
        AbutmentToDeckConnection.exportPerformanceFileclose(analysisID)
    End Sub
    Public Sub ImportDisplacementRecorders(ByVal url As Object, ByVal analysisID As Object, ByVal timestep As Object)
        AbutmentToDeckConnection.importDisplacementRecorders(url, analysisID, timestep, id)
    End Sub

    ''' <summary>Draws the bearings under the deck soffit (deck depth sectionDepth), relative to the model centre (Xm, Ym, Zm).</summary>
    Public Sub Draw(ByVal sectionDepth As Double, ByVal camera As Object, ByVal Xm As Double, ByVal Ym As Double, ByVal Zm As Double)
        Dim ho As Double = CDbl(AbutmentToDeckConnection.ho())
        AbutmentToDeckConnection.draw(position.x - Xm, position.y - Ym, position.z - Zm - sectionDepth - ho, camera)
    End Sub

    ''' <summary>Draws the bearings moved by the recorded seat displacement times scale.</summary>
    Public Sub Drawdeformed(ByVal sectionDepth As Double, ByVal scale As Double, ByVal camera As Object)
        Dim d As Displacement = If(AbutmentToDeckConnection.BottomDisps.Count > 0, AbutmentToDeckConnection.BottomDisps(0), New Displacement)
        Dim ho As Double = CDbl(AbutmentToDeckConnection.ho())
        AbutmentToDeckConnection.draw(position.x + scale * d.ux, position.y + scale * d.uy, position.z - sectionDepth - ho + scale * d.uz, camera)
    End Sub
End Class
