Partial Module MOD_DeepCommandCenter
    ''' <summary>
    ''' Support-element type of a column drawn between two manholes or piles: it carries the axial
    ''' load between its ends as a strut does (SupportElement.Type_Strut).
    ''' </summary>
    Private Const ColumnElementType As Integer = SupportElement.Type_Strut
End Module
