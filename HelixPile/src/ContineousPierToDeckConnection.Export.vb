''' <summary>Model export and deformed drawing of a pier-to-deck bearing connection.</summary>
Partial Public Class ContineousPierToDeckConnection

    ''' <summary>
    ''' Writes the bottom and top node of every bearing at the pier top (xo, yo, zo) and links each
    ''' pair with a two-node link: elastic materials Kh (x, y) and Kv (z) of the bearing type.
    ''' nodeid, elementid and materialid advance; sectionid is left as it is (no sections).
    ''' </summary>
    Public Sub Export(ByRef xo As Double, ByRef yo As Double, ByRef zo As Double, ByRef nodeid As Integer, ByRef elementid As Integer, ByRef materialid As Integer, ByRef sectionid As Integer)
        generateNodes(nodeid, xo, yo, zo)
        exportNodes()
        elements.Clear()
        For i = 0 To bearings.Count - 1
            Dim b As BearingComponent = BearingComponents.bearings(bearings(i))
            PrintLine(1, "uniaxialMaterial Elastic " & materialid & " " & b.Kh)
            PrintLine(1, "uniaxialMaterial Elastic " & materialid + 1 & " " & b.Kh)
            PrintLine(1, "uniaxialMaterial Elastic " & materialid + 2 & " " & b.Kv)
            elements.Add(New LinkElement(elementid, BottomNodes(i).id, TopNodes(i).id, materialid, materialid + 1, materialid + 2))
            elementid += 1
            materialid += 3
        Next
        exportElements()
    End Sub

    ''' <summary>Draws every bearing between its displaced bottom and top nodes (displacements times scale).</summary>
    Public Sub drawDeformed(ByVal xp As Double, ByVal yp As Double, ByVal zp As Double, ByVal scale As Double, ByVal camera As Object)
        For i = 0 To bearings.Count - 1
            Dim h As Double = BearingComponents.bearings(bearings(i)).h
            Dim db As Displacement = If(i < BottomDisps.Count, BottomDisps(i), New Displacement)
            Dim dt As Displacement = If(i < TopDisps.Count, TopDisps(i), New Displacement)
            Dim x As Double = xp + bearLocation(i).x, y As Double = yp + bearLocation(i).y
            BearingComponents.bearings(bearings(i)).DrawBearing(x + scale * db.ux, y + scale * db.uy, zp + scale * db.uz,
                x + scale * dt.ux, y + scale * dt.uy, zp + h + scale * dt.uz,
                scale * db.rx, scale * db.ry, scale * db.rz, scale * dt.rx, scale * dt.ry, scale * dt.rz, camera)
        Next
    End Sub
End Class
