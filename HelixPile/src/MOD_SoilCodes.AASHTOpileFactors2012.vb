' AASHTO LRFD pile resistance factor lists of the 6th edition (2012) and of the 9th edition with the
' Caltrans 2019 amendments; same layout as SetUpAASHTO_PileResistanceFactors_9TH.
Partial Module MOD_SoilCodes
    ''' <summary>Driven piles, drilled shafts and micropiles with the 2012 (6th edition) tables.
    ''' The _2012 table setters leave PileType alone, so it is set here.</summary>
    Public Sub SetUpAASHTO_PileResistanceFactors_2012(ByRef L As List(Of Pile_ResistaceFactorsAASHTO))
        If L Is Nothing Then L = New List(Of Pile_ResistaceFactorsAASHTO)
        L.Clear()
        Dim D As New Pile_ResistaceFactorsAASHTO With {.name = "Driven piles", .PileType = Pile_ResistaceFactorsAASHTO.TYPE_DRIVEN}
        D.SetAASHTO_DrivenPile_2012()
        Dim S As New Pile_ResistaceFactorsAASHTO With {.name = "Drilled shafts", .PileType = Pile_ResistaceFactorsAASHTO.TYPE_DRILLED}
        S.SetAASHTO_DrilledPile_2012()
        Dim M As New Pile_ResistaceFactorsAASHTO With {.name = "Micropiles", .PileType = Pile_ResistaceFactorsAASHTO.TYPE_MICROPILE}
        M.SetAASHTO_Micropile_2012()
        L.AddRange({D, S, M})
    End Sub

    ''' <summary>9th edition lists; the Caltrans 2019 amendments change only the drilled shaft factors.</summary>
    Public Sub SetUpAASHTO_PileResistanceFactors_9TH_CALTRANS_2019_AMEDMENTS(ByRef L As List(Of Pile_ResistaceFactorsAASHTO))
        SetUpAASHTO_PileResistanceFactors_9TH(L)
        L(Pile_ResistaceFactorsAASHTO.TYPE_DRILLED).SetAASHTO_DrilledPile_CALTRANS_2019_AMENDMENTS()
    End Sub
End Module
