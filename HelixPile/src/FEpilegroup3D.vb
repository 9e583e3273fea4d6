''' <summary>
''' Holds the beam members of a pile group together with a slab and a fixity flag, and applies one
''' mesh refinement setting to every pile in the group.
''' </summary>
Public Class FEpilegroup3D
    'pile group for 3D FEM model
    Friend piles As New List(Of FEgenericBeam3D)
    Public slab As FEslab3D
    Public pilesarefixed As Boolean

    Public Sub New(ByVal pilesarefixed As Boolean)
        Me.pilesarefixed = pilesarefixed
    End Sub

    ''' <summary>
    ''' UserMesh takes priority and passes meshUser to each pile unchanged. Otherwise levels 0 to 4
    ''' map to 6, 8, 15, 18 and 20; for example, level 2 ("Medium") gives 15. Any other level leaves
    ''' the piles untouched.
    ''' </summary>
    Friend Sub editMeshRefinement(ByRef MeshRefinement As Integer, ByVal UserMesh As Boolean, ByVal meshUser As Double)
        For i = 0 To piles.Count - 1
            If UserMesh Then
                piles(i).addMeshRefinement(meshUser)
            Else
                Select Case MeshRefinement
                    Case Is = 0 '"Very Coarse"
                        piles(i).addMeshRefinement(6)
                    Case Is = 1 '"Coarse"
                        piles(i).addMeshRefinement(8)
                    Case Is = 2 '"Medium"
                        piles(i).addMeshRefinement(15)
                    Case Is = 3 '"Fine"
                        piles(i).addMeshRefinement(18)
                    Case Is = 4 '"Very Fine"
                        piles(i).addMeshRefinement(20)
                End Select
            End If
        Next
    End Sub
End Class
