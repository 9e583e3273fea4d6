''' <summary>
''' Holds minimum, maximum and current reinforcement areas with pass/fail flags for concrete
''' lagging, plus a routine that clears every field to zero or False.
''' </summary>
Module MOD_ConcreteLaggingMinReinforcement

    Public Structure ConcreteLagging_MinMaxReinforcement

        Public IsApplicable As Boolean
        Public AsMin As Double
        Public AsMax As Double
        Public AsCurrent As Double
        Public MeetsMinReinf As Boolean
        Public MeetsMaxReinf As Boolean
    End Structure

    ''' <summary>
    ''' ByRef is required here, because a structure passed by value would be cleared only in a copy
    ''' and the caller's values would stay unchanged.
    ''' </summary>
    Public Sub ResetConcLaggingMinMaxRchecks(ByRef C As ConcreteLagging_MinMaxReinforcement)
        C.IsApplicable = False
        C.AsMax = 0.0R
        C.AsMin = 0.0R
        C.AsCurrent = 0.0R
        C.MeetsMaxReinf = False
        C.MeetsMinReinf = False
    End Sub


End Module
