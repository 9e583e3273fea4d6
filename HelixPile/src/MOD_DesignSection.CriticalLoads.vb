Partial Module MOD_DesignSection
    Partial Public Class DesignSection
        ''' <summary>
        ''' Finds each pile's governing stages (HelicalPileResults.DetermineCriticalLoadsAndStages)
        ''' and keeps for the section the loads and capacities of the pile with the highest
        ''' compression ratio and of the one with the highest tension ratio, the largest ratio of all
        ''' as STRmax, and CalculationState 2 when that ratio reaches 1, else 1.
        ''' </summary>
        Public Sub DetermineCriticalLoadsAndStages()
            FmaxComp = 0 : RmaxComp = 0 : FmaxTension = 0 : RmaxTension = 0
            RmaxComp_PY = -1 : YmaxComp_PY = 0 : STRmax = 0
            Dim ratC As Double = -1, ratT As Double = -1
            For Each p As MOD_PileClass.Pile In PileSupports
                If p Is Nothing OrElse p.MyRes Is Nothing OrElse p.MyRes.IsActive Is Nothing Then Continue For
                Dim R As HelicalPileResults = p.MyRes
                R.DetermineCriticalLoadsAndStages()
                If R.RATmaxCompression > ratC Then
                    ratC = R.RATmaxCompression
                    FmaxComp = R.FmaxComp : RmaxComp = R.RmaxComp : RmaxComp_PY = R.RmaxComp_PY : YmaxComp_PY = R.YmaxComp_PY
                End If
                If R.RATmaxTension > ratT Then
                    ratT = R.RATmaxTension
                    FmaxTension = R.FmaxTension : RmaxTension = R.RmaxTension
                End If
                STRmax = Math.Max(STRmax, R.STRmax)
            Next
            CalculationState = If(STRmax >= 1, 2, 1)
        End Sub
    End Class
End Module
