' Area loads of a footing passed to the cap slab of its p-y pile group.
Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Adds every area load of F active at stage iST to the cap slab of P with its design pressure (positive downward,
        ''' ReturnDesignPressure with the soil code's first case and direction POS_DIRZ): a full-area load over the whole
        ''' cap, otherwise over its perimeter in the footing's own coordinates (those of the cap and its piles).
        ''' </summary>
        Public Sub PassAreaLoadsToPileCapGroup(ByRef F As Footing, ByRef iST As Integer, ByRef P As Pilegroup, ByRef tempUserCode As General_SoilCode,
                                               ByRef DS As DesignSection, ByRef POS_DIRZ As Double)
            For Each AL In F.MyAreaLoads
                If Not AL.IsActive(iST) Then Continue For
                Dim q As Double = AL.ReturnDesignPressure(iST, tempUserCode, CInt(POS_DIRZ))
                If AL.IsFullAreaLoad OrElse AL.Perim.PT Is Nothing OrElse AL.Perim.PT.Length < 3 Then
                    P.slab.addSAreaLoad(q, True)
                Else
                    P.slab.addSAreaLoad(q, False, CType(AL.Perim.PT.Clone(), MODgraphs.Dpoint()))
                End If
            Next
        End Sub
    End Class
End Module
