' Linear loads of a footing passed to the cap slab of its p-y pile group.
Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Adds every linear load of F active at stage iST (the last defined stage when iST is beyond
        ''' its list) to the cap slab of P with its design end values q1, q2 (ReturnDesignLoadQ1/Q2),
        ''' in the footing's own coordinates (those of the cap and its piles). The slab line load keeps
        ''' the load's force type; the sign direction is POS_DIRZ for normal loads and POS_DIRX/Y for
        ''' the tangential ones (as PassLineLoadsToPileCapGroupPY).
        ''' </summary>
        Public Sub PassLineLoadsToPileCapGroup(ByRef F As Footing, ByRef iST As Integer, ByRef P As Pilegroup, ByRef tempUserCode As General_SoilCode,
                                               ByVal POS_DIRX As Double, ByVal POS_DIRY As Double, ByVal POS_DIRZ As Double)
            If F.MyLinearLoads Is Nothing Then Exit Sub
            For Each LL In F.MyLinearLoads
                Dim k As Integer = Math.Min(iST, LL.Load.Count - 1)
                If k < 0 OrElse Not LL.IsActive(k) Then Continue For
                Dim DIR As Double
                Select Case LL.ForceType
                    Case APPLIED_LOAD_FORCE.Normal_q1, APPLIED_LOAD_FORCE.Normal_Torsion_Mx1 : DIR = POS_DIRZ
                    Case APPLIED_LOAD_FORCE.Normal_q2, APPLIED_LOAD_FORCE.Tangent_Torsion_Mz1 : DIR = POS_DIRY
                    Case Else : DIR = POS_DIRX
                End Select
                P.slab.addSlabLoad(LL.ForceType, LL.ReturnDesignLoadQ1(k, tempUserCode, DIR), LL.ReturnDesignLoadQ2(k, tempUserCode, DIR),
                                   LL.x1, LL.y1, LL.x2, LL.y2, False, 0)
            Next
        End Sub
    End Class
End Module
