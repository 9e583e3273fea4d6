''' <summary>
''' Concrete materials of the fibre (LORNETIA) sections, one per project concrete (Project3D.Concrete),
''' indexed as the concrete material lists of the forms.
''' </summary>
Public Module MOD_FiberMaterials
    Public ReadOnly ConcreteMaterials As New FiberConcreteList
    Public Class FiberConcrete
        Public FcMean, ec, E, rho As Double
    End Class
    Public Class FiberConcreteList
        ''' <summary>Fc as the mean strength, strain at peak ec2 (0.002 when unset), E, and mass density from the unit weight.</summary>
        Public ReadOnly Property concretes As List(Of FiberConcrete)
            Get
                Dim L As New List(Of FiberConcrete)
                If Project3D.Concrete IsNot Nothing Then
                    For Each M As StructuralMaterial In Project3D.Concrete
                        L.Add(New FiberConcrete With {.FcMean = M.Fc, .ec = If(M.ec2 > 0, M.ec2, 0.002), .E = M.E, .rho = M.g / 9.81})
                    Next
                End If
                Return L
            End Get
        End Property
    End Class
End Module
