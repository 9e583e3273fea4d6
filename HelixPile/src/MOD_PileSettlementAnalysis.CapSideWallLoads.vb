' Wave/flood line loads of a footing's side walls passed to the cap slab of its p-y pile group.
Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Adds the side-wall line loads of F (GeneratePerimeterWallLineLoadsFootings, with the wave uplift loads when
        ''' IncludeUplift) active at stage iST to the cap slab of P, each with its own force type and end intensities.
        ''' </summary>
        Public Sub PassSideWallLoadsToPileCapGroup(ByRef F As Footing, ByRef iST As Integer, ByRef DS As DesignSection, ByRef P As Pilegroup, ByVal IncludeUplift As Boolean)
            Dim Loads = DeepCalculatorSimple.GeneratePerimeterWallLineLoadsFootings(F, DS, False, IncludeUplift)
            If Loads Is Nothing Then Exit Sub
            For Each L In Loads
                Dim k As Integer = Math.Min(iST, L.Load.Count - 1)
                If k < 0 OrElse Not L.Load(k).IsActive Then Continue For
                P.slab.addSlabLoad(L.ForceType, L.Load(k).q1, L.Load(k).q2, L.x1, L.y1, L.x2, L.y2, False, 0)
            Next
        End Sub
    End Class
End Module
