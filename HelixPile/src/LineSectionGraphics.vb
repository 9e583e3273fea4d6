''' <summary>
''' Samples a straight segment between two 3D points at N evenly spaced nodes, finds the tetrahedral
''' soil element holding each node, and interpolates nodal result values there. The constructor
''' places the nodes. createNodes must run before updateGraphics because it stores each node's
''' element id and four barycentric weights. updateGraphics then blends that element's four nodal
''' values into the list V for every node. It writes 0 for a node outside all elements or in an
''' element inactive at the stage.
''' </summary>
Public Class LineSectionGraphics
    'con estructura puntual
    Public x1 As Double
    Public y1 As Double
    Public z1 As Double
    Public x2 As Double
    Public y2 As Double
    Public z2 As Double
    Public N As Integer = 20
    Public nodes As New List(Of lineSectionNode)

    Public Sub New(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByRef N As Integer)
        Me.N = N
        Me.x1 = x1
        Me.y1 = y1
        Me.z1 = z1
        Me.x2 = x2
        Me.y2 = y2
        Me.z2 = z2

        ' i / (N - 1) runs from 0 to 1 inclusive, so both endpoints become nodes; e.g. N = 20 from
        ' x = 0 to x = 19 gives x = 0, 1, 2, ..., 19.
        For i = 0 To N - 1
            nodes.Add(New lineSectionNode(x1 + i / (N - 1) * (x2 - x1), y1 + i / (N - 1) * (y2 - y1), z1 + i / (N - 1) * (z2 - z1)))
        Next
    End Sub

    Friend Sub createNodes(ByRef soilElements As List(Of FEquadTetrahedral3D), ByRef project As MOD_3D_Project.Project3D_Deep)

        For i = 0 To nodes.Count - 1
            'ELIGE ELEMENTO Y COMPUTA COORDENADAS BARICENTRICAS
            For j = 0 To soilElements.Count - 1

                If soilElements(j).IsWithin(nodes(i).x, nodes(i).y, nodes(i).z) Then

                    nodes(i).eleid = soilElements(j).eleId

                    soilElements(j).ComputeBarycentricCoordinates(New FEnode3D(0, nodes(i).x, nodes(i).y, nodes(i).z, 0), nodes(i).w(0), nodes(i).w(1), nodes(i).w(2), nodes(i).w(3))

                    ' The first element that contains the point wins, so a node on a face shared
                    ' by two elements takes the one earlier in soilElements.
                    Exit For
                End If
            Next
        Next
    End Sub

    Public Sub updateGraphics(ByRef soilElements As List(Of FEquadTetrahedral3D), ByRef stg As Integer, ByRef Values As List(Of Double), ByRef vmin As Double, ByRef vmax As Double, ByRef reverse As Boolean)

        V.Clear()

        For i = 0 To nodes.Count - 1
            If nodes(i).eleid > -1 Then
                ' eleid and node ids are 1-based, hence the -1 when indexing soilElements and
                ' Values; the four weights multiply the values at N1..N4 in that order.
                If soilElements(nodes(i).eleid - 1).Active(stg) Then
                    Dim n1 As Integer = soilElements(nodes(i).eleid - 1).N1.id - 1
                    Dim n2 As Integer = soilElements(nodes(i).eleid - 1).N2.id - 1
                    Dim n3 As Integer = soilElements(nodes(i).eleid - 1).N3.id - 1
                    Dim n4 As Integer = soilElements(nodes(i).eleid - 1).N4.id - 1
                    V.Add(Values(n1) * nodes(i).w(0) + Values(n2) * nodes(i).w(1) + Values(n3) * nodes(i).w(2) + Values(n4) * nodes(i).w(3))
                Else
                    V.Add(0)
                End If
            Else
                V.Add(0)
            End If

        Next


    End Sub

    Private V As New List(Of Double)
End Class

Public Class lineSectionNode
    Public x As Double
    Public y As Double
    Public z As Double
    ''' <summary>
    ''' -1 marks a node not found in any element by createNodes; updateGraphics writes 0 for such a
    ''' node.
    ''' </summary>
    Public eleid As Integer = -1
    Public w(3) As Double
    Public Sub New(ByRef x As Double, ByRef y As Double, ByRef z As Double)
        Me.x = x
        Me.y = y
        Me.z = z
    End Sub
    Public Sub parseEleInfo(ByRef eleid As Integer, ByRef w() As Double)
        Me.eleid = eleid
        Me.w = w
    End Sub
End Class
