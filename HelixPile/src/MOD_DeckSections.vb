Public Module MOD_DeckSections
    ''' <summary>The bridge deck's section list; the span section form replaces it on OK, the project file reads and writes it.</summary>
    Public DeckSections As New SpanSectionlist
End Module
