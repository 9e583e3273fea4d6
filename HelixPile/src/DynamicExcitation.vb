''' <summary>
''' Holds one program-wide, initially empty list of timeHistoryMultiplier entries.
''' </summary>
Module DynamicExcitation
    ''' <summary>
    ''' Public and shared, so any code can change it.
    ''' </summary>
    Public TimeHistoryMultipliers As New List(Of timeHistoryMultiplier)
End Module
