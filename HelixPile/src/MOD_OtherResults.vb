''' <summary>
''' Collects analysis results in two lists: per-footing arrays of helical pile results, found by
''' footing index, and holders of sliding-surface lists, found by their MyN number. AddFooting
''' creates a footing entry with its pile results already allocated, GetFootingResultIndex locates
''' it, and ReturnFromStageNumber locates a holder.
''' </summary>
Module MOD_OtherResults
    Public Class OtherDeepEXresults
        Public FootPileRes As List(Of FootingPileResults)
        Public MSE_LEM_Searches As List(Of MSE_LEM_MobResultsHolder) 'This will be the search for specific s
        Public Sub New()
            FootPileRes = New List(Of FootingPileResults)
            MSE_LEM_Searches = New List(Of MSE_LEM_MobResultsHolder)
        End Sub
        ''' <summary>
        ''' Only the footing results are cleared; MSE_LEM_Searches is kept.
        ''' </summary>
        Public Sub ClearFootings()
            FootPileRes.Clear()
        End Sub
        Public Sub AddFooting(ByRef nPiles As Int32, FTindex As Int32)
            Dim F = New FootingPileResults
            F.FootingIndex = FTindex
            ' ReDim takes an upper bound, so the array gets nPiles + 1 slots (0 to nPiles), each
            ' filled below; for example, nPiles 3 gives four entries.
            ReDim F.PileRes(nPiles)
            For I = 0 To nPiles
                F.PileRes(I) = New HelicalPileResults
            Next
            FootPileRes.Add(F)
        End Sub
        Public Function GetFootingResultIndex(ByRef FTindex As Int32) As Int32
            If FootPileRes.Count = 0 Then Return -1
            For I = 0 To FootPileRes.Count - 1
                ' This is a linear search that returns the first match, so with duplicate footing
                ' indices later entries are never found.
                If FootPileRes(I).FootingIndex = FTindex Then Return I
            Next
            Return -1
        End Function
    End Class
    Public Class FootingPileResults
        Public FootingIndex As Int32
        Public PileRes() As HelicalPileResults
    End Class
    Public Class MSE_LEM_MobResultsHolder 'Here we hold the top 5 of each search.//Sliding Surface has a .angle and a .FS[Slip] So we can just add them there
        Public MyN As Int32
        Public MSE_SlopeSearches As List(Of SlidingSurface)
        Public Sub New()
            MSE_SlopeSearches = New List(Of SlidingSurface)
        End Sub
        Public Shared Function ReturnFromStageNumber(ByRef L As List(Of MSE_LEM_MobResultsHolder), ByRef MyN As Int32) As MSE_LEM_MobResultsHolder
            If L Is Nothing Then Return Nothing
            For Each BB In L
                ' The first holder with a matching MyN wins; a null list or no match gives
                ' Nothing.
                If BB.MyN = MyN Then
                    Return BB
                End If
            Next
            Return Nothing
        End Function
    End Class
End Module
