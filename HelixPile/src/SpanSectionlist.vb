''' <summary>
''' Holds a span's deck sections, seeded with one default box section; copyMe fills a fresh list
''' with copies of every section.
''' </summary>
Public Class SpanSectionlist
    Public sections As New List(Of DeckSection)
    Public Sub New()
        sections.Add(New boxgirderSection("DefaultBoxSpanSection"))
    End Sub
    Public Function copyMe()
        Dim b As New SpanSectionlist
        b.sections.Clear()
        For i = 0 To sections.Count - 1
            b.sections.Add(sections(i).copyme())
        Next
        Return b
    End Function
End Class
