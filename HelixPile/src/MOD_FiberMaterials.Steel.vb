''' <summary>
''' Reinforcement steels of the fibre (LORNETIA) sections, one per project rebar steel (Project3D.RebarSteel),
''' indexed as the rebar material lists of the forms (same pattern as ConcreteMaterials).
''' </summary>
Partial Module MOD_FiberMaterials
    Public ReadOnly SteelMaterials As New FiberSteelList
    Public Class FiberSteel
        Public FyMean, E As Double
    End Class
    Public Class FiberSteelList
        ''' <summary>Yield stress of the first thickness range (Ft(0)) as the mean yield strength, and E.</summary>
        Public ReadOnly Property steels As List(Of FiberSteel)
            Get
                Dim L As New List(Of FiberSteel)
                If Project3D.RebarSteel IsNot Nothing Then
                    For Each M As StructuralMaterial In Project3D.RebarSteel
                        L.Add(New FiberSteel With {.FyMean = If(M.Ft IsNot Nothing AndAlso M.Ft.Length > 0, M.Ft(0), 0), .E = M.E})
                    Next
                End If
                Return L
            End Get
        End Property
    End Class
End Module
