''' <summary>
''' Pairs a component name with a list of strings copied from the constructor's array, from index
''' zero through its upper bound.
''' </summary>
Public Class PerformanceLocation


    Public component As String
    Public location As New List(Of String)
    Public Sub New(ByVal component, ByVal locations)
        Me.component = component
        Dim cc
        location.Clear()
        For cc = 0 To locations.getupperbound(0)
            Me.location.Add(locations(cc))
        Next cc

    End Sub


End Class
