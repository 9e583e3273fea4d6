' The governing pile loads of a section whose piles sit in footings (pile caps).
Partial Module MOD_DesignSection
    Partial Public Class DesignSection
        ''' <summary>
        ''' As DetermineCriticalLoadsAndStages, for the piles of every footing (F.Piles(i).MyPile.MyRes): the section keeps
        ''' the loads of the pile with the highest compression ratio and of the one with the highest tension ratio, the
        ''' largest ratio as STRmax (with OptIncludeCaps also the footings' cap ratios RAT_MAX_STR) and CalculationState 2
        ''' when it reaches 1, else 1.
        ''' </summary>
        Public Sub DetermineCriticalLoadsAndStagesFootings(ByVal OptIncludeCaps As Boolean)
            FmaxComp = 0 : RmaxComp = 0 : FmaxTension = 0 : RmaxTension = 0
            RmaxComp_PY = -1 : YmaxComp_PY = 0 : STRmax = 0
            Dim ratC As Double = -1, ratT As Double = -1
            For Each F In Footings
                If OptIncludeCaps Then STRmax = Math.Max(STRmax, F.RAT_MAX_STR)
                For Each fp In F.Piles
                    If fp Is Nothing OrElse fp.MyPile Is Nothing OrElse fp.MyPile.MyRes Is Nothing OrElse fp.MyPile.MyRes.IsActive Is Nothing Then Continue For
                    Dim R As HelicalPileResults = fp.MyPile.MyRes
                    R.DetermineCriticalLoadsAndStages()
                    If R.RATmaxCompression > ratC Then
                        ratC = R.RATmaxCompression
                        FmaxComp = R.FmaxComp : RmaxComp = R.RmaxComp : RmaxComp_PY = R.RmaxComp_PY : YmaxComp_PY = R.YmaxComp_PY
                    End If
                    If R.RATmaxTension > ratT Then ratT = R.RATmaxTension : FmaxTension = R.FmaxTension : RmaxTension = R.RmaxTension
                    STRmax = Math.Max(STRmax, R.STRmax)
                Next
            Next
            CalculationState = If(STRmax >= 1, 2, 1)
        End Sub
    End Class
End Module
