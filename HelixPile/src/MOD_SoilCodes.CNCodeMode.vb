Imports HelixPile.MOD_BasalFSmethods
Partial Module MOD_SoilCodes
    ''' <summary>
    ''' The analysis methods a China GB 50007 / JGJ 120-2012 code mode implies (the same for
    ''' levels 1 to 3; the level-dependent minimum safety factors come from
    ''' SetCN_minFSrequirements and the FS fields SetDefault writes after its Select).
    ''' </summary>
    Public Sub SetCNCodeModeProp(ByRef GC As GeneralCodeMode)
        With GC
            ' JGJ 120 3.4.2: earth pressures with the pore pressure taken off on both sides of the
            ' wall (hydrostatic water in the net water force method).
            .HasPreferredNetWaterMethod = True
            .UseNetWaterMethod = True
            ' JGJ 120 4.2.3: overall stability by circular slip surfaces; the anchors' pull-out
            ' resistance enters the resisting side.
            .HasPreferredSlopeMethod = True
            .PreferredSlopeMethod = SlopeSearch.SlopeType.BishopCircular
            .PreferredSlope_IncudeTiebackShear = True
            ' JGJ 120 4.2.4 (heave, Prandtl bearing with Kb) and 4.2.5 (circular rotation about the
            ' lowest support, KR): equation codes 1 Prandtl CN and 2 circular; FS not yet found.
            .PreferredBasalStabMethods.Clear()
            .PreferredBasalStabMethods.Add(New BasalFSmethod With {.BasalFS_equation = 1, .FSbasal = -1})
            .PreferredBasalStabMethods.Add(New BasalFSmethod With {.BasalFS_equation = BasalFSmethod.EQ_CIRCULAR, .FSbasal = -1})
            ' JGJ 120 3.4.7: strip and area surcharges spread at 45 degrees with depth
            ' (surcharge option 1, distribution angle).
            .HasPreferredSurchargeMethod = True
            .PreferredSurchargeMethod = 1
            .PreferredSurchargeDist = 45
            ' JGJ 120 3.1.14: clays with (consolidated) undrained strengths, sands drained.
            .HasPreferredUndrainedState = True
            .PreferredUndrainedState = MODcalc.eUnDrainType.Both
            ' JGJ 120 4.1.9: anchor spring stiffness by the code's own equation.
            .HasPreferredCNMethodTBstiffness = True
        End With
    End Sub
End Module
