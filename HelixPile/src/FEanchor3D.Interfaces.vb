Partial Public Class FEanchor3D
    ''' <summary>
    ''' Builds the anchor's cable element between its two ends. Each end is the node of the component
    ''' named by tag1 / tag2 at that point; ends without such a component take the model node there.
    ''' The element id is eleid + 1, and eleid is advanced, like the other interfaces.
    ''' </summary>
    Friend Sub ConstructInterfaces(ByRef System As systematicFEMmodel3D, ByRef eleid As Integer)
        N1 = EndNode(System, tag1, x1, y1, z1)
        N2 = EndNode(System, tag2, x2, y2, z2)
        If N1 Is Nothing Or N2 Is Nothing Then
            MsgBox("anchor end node not found: " & Tag)
            Return
        End If
        AnchorElement = New FEcable3D(eleid + 1, N1, N2, A, E)
        eleid += 1
    End Sub

    Private Function EndNode(ByRef System As systematicFEMmodel3D, ByVal ctag As String, ByVal x As Double, ByVal y As Double, ByVal z As Double) As FEnode3D
        If ctag <> "" Then
            Dim c As Object = System.getComponent(ctag)
            If TypeOf c Is FEgenericBeam3D OrElse TypeOf c Is FEslab3D OrElse TypeOf c Is FEtieback3D Then
                Dim n As Object = c.getNode(x, y, z)
                If TypeOf n Is FEnode3D Then Return n
            End If
        End If
        ' Nearest model node within 1e-4 per axis.
        For Each n As FEnode3D In System.Nodes
            If Math.Abs(n.x - x) <= 0.0001 AndAlso Math.Abs(n.y - y) <= 0.0001 AndAlso Math.Abs(n.z - z) <= 0.0001 Then Return n
        Next
        Return Nothing
    End Function
End Class
