' AASHTO LRFD 9th edition geotechnical resistance factors of piles, one entry per pile type.
Partial Module MOD_SoilCodes
    ''' <summary>
    ''' Fills L with the resistance factors of driven piles (index TYPE_DRIVEN), drilled shafts (TYPE_DRILLED) and
    ''' micropiles (TYPE_MICROPILE) as the current AASHTO tables of Pile_ResistaceFactorsAASHTO give them.
    ''' </summary>
    Public Sub SetUpAASHTO_PileResistanceFactors_9TH(ByRef L As List(Of Pile_ResistaceFactorsAASHTO))
        If L Is Nothing Then L = New List(Of Pile_ResistaceFactorsAASHTO)
        L.Clear()
        Dim D As New Pile_ResistaceFactorsAASHTO With {.name = "Driven piles"}
        D.SetAASHTO_DrivenPile()
        Dim S As New Pile_ResistaceFactorsAASHTO With {.name = "Drilled shafts"}
        S.SetAASHTO_DrilledPile()
        Dim M As New Pile_ResistaceFactorsAASHTO With {.name = "Micropiles"}
        M.SetAASHTO_Micropile()
        L.AddRange({D, S, M})
    End Sub
End Module
