''' <summary>
''' Holds an id and a growing list of segments, appended in call order by addSegment.
''' </summary>
Public Class MeshLineloop3D
    Public id As Integer
    Public lines As New List(Of MeshSegment3D)

    Public Sub New(ByVal id)
        Me.id = id
    End Sub

    Sub addSegment(ByRef segment As MeshSegment3D)
        lines.Add(segment)
    End Sub

End Class
