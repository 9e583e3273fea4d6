' Holds a public list of integer soil indexes for a 3D borehole.
Imports DeepEx

Public Class BoreholeGEO3D
    Public SoilIndexes As New List(Of Integer)
    Friend Sub New(ByRef boring As MOD_BoringClass.Boring)
    End Sub

End Class
