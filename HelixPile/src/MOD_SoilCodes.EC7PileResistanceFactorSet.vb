Partial Module MOD_SoilCodes
    Partial Public Class EC7_PileResistanceFactorSet


        ''' <summary>
        ''' Each case returns Clone() of the stored combination, not the field itself. Any code
        ''' outside 0 to 2, including negatives, falls through to OtherPiles.
        ''' </summary>
        Public Function ReturnCombBasedOnPileType(ByRef PILE_TYPE As Integer) As PileRComb

            Select Case PILE_TYPE
                Case 0 : Return FullDisplacementPiles.Clone() 'Full displacement pile
                Case 1 : Return PartialDisplacementPiles.Clone() 'Partial displacement pile
                Case 2 : Return ReplacementPiles.Clone() 'Replacement pile
                Case Else : Return OtherPiles.Clone() 'Other type of pile
            End Select

        End Function

    End Class

End Module
