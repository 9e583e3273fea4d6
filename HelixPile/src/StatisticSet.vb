''' <summary>Sample of a demand (strain, deformation) from the ground motions of one analysis set.</summary>
Public Class StatisticSet
    Public Data As New List(Of Double)

    Public Sub clear()
        Data.Clear()
    End Sub
End Class
