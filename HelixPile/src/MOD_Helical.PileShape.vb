Partial Module MOD_Helical
    Partial Public Class Helical_Pile
        ''' <summary>
        ''' Shape code of the shaft (MOD_Pile.PILESHAPETYPE_*): H pile, pipe or HSS; -1 for any other
        ''' section (concrete, timber, solid square, stone column). Non-helical piles take it from the
        ''' steel profile of their first (top) section.
        ''' </summary>
        Public Function PileShape() As Integer
            Try
                If IsHelical() Then
                    Select Case MOD_3D_Project.HelicalAnchors(Index).SectionType
                        Case Helical_Anchor.SectionType_PIPE : Return MOD_Pile.PILESHAPETYPE_Pipe_Pile
                        Case Helical_Anchor.SectionType_HollowSquare : Return MOD_Pile.PILESHAPETYPE_HSS
                    End Select
                ElseIf Li.Count > 0 Then
                    Dim s As Object = MOD_3D_Project.NonHelicalSections(Li(0).NonHelicalIndex)
                    If TypeOf s Is SteelVarSec Then
                        Select Case CType(s, SteelVarSec).steelbeam.Type
                            Case SteelBeam_Type_Beam : Return MOD_Pile.PILESHAPETYPE_H_PILE
                            Case SteelBeam_Type_Pipe : Return MOD_Pile.PILESHAPETYPE_Pipe_Pile
                            Case SteelBeam_Type_HS : Return MOD_Pile.PILESHAPETYPE_HSS
                        End Select
                    End If
                End If
            Catch ex As Exception
            End Try
            Return -1
        End Function
    End Class
End Module
