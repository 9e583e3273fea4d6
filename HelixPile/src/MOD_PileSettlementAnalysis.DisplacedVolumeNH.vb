' Soil volume displaced per unit length by a non-helical (driven / cast) pile at a stress point.
Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Displaced area (section area getA, the full outline when isPlugged) of the pile interval holding stress point i,
        ''' interpolated along a tapered interval as setPerimeterNH does, in length² (section units scaled by ConvDX²).
        ''' </summary>
        Public Function setSoilDisplacedVolumeVNH(ByRef SP As MOD_HelicalPileResults.StressPoint, ByRef i As Integer, ByVal isPlugged As Boolean,
                                                  ByRef ProjectInfo As MODprojectInfo.ProjectInformation, ByRef HP As MOD_Helical.Helical_Pile) As Double
            Dim Li As Double = MOD_PileSettlementAnalysis.StressPointDistanceFromStart(i, SP)
            Dim index As Integer
            For j = 1 To HP.Li.Count
                If HP.Li.Item(j - 1).isWithIn(Li) Then index = j - 1 : Exit For
            Next
            Dim iv = HP.Li.Item(index)
            If iv.IsTampered Then
                Dim percent As Single = (Li - iv.Li) / iv.dL
                Return MOD_3D_Project.NonHelicalSections(iv.NonHelicalIndex).getA(isPlugged, percent, iv.PreviousSection, True) * ProjectInfo.ConvDX ^ 2
            End If
            Return MOD_3D_Project.NonHelicalSections(iv.NonHelicalIndex).getA(isPlugged) * ProjectInfo.ConvDX ^ 2
        End Function
    End Class
End Module
