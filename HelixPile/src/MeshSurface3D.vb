''' <summary>
''' Groups segments under an id and a caller-chosen type; dir starts empty.
''' </summary>
Public Class MeshSurface3D
    Public segmentlist As New List(Of MeshSegment3D)
    Public id As Integer
    Public type As Integer
    Public dir As New List(Of Integer)

    Public Sub New(ByRef id As Integer, ByRef segmentlist As List(Of MeshSegment3D), type As Integer)
        Me.id = id
        Me.segmentlist = segmentlist
        Me.type = type
    End Sub
End Class
