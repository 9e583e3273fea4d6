''' <summary>
''' Links two nodes as a type 0 segment, or three nodes with n3 as a type 1 segment; n3 stays
''' Nothing for type 0.
''' </summary>
Public Class MeshSegment3D
    Public n1 As MeshNode3D
    Public n2 As MeshNode3D
    Public Active As Boolean = True
    Public addInVolume As Boolean = False
    Public id As Integer
    Public type As Integer
    Public n3 As MeshNode3D

    Public Sub New(ByVal id As Integer, ByVal n1 As MeshNode3D, ByVal n2 As MeshNode3D)
        Me.id = id
        Me.n1 = n1
        Me.n2 = n2
        Me.type = 0
    End Sub

    ''' <summary>
    ''' The only constructor that sets n3 and marks type 1.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByVal n1 As MeshNode3D, ByVal n2 As MeshNode3D, ByVal n3 As MeshNode3D)
        Me.id = id
        Me.n1 = n1
        Me.n2 = n2
        Me.n3 = n3
        Me.type = 1
    End Sub

End Class
