' Shear reinforcement spacing checks of concrete walls (called on the class from Update_WallCapacity_V).
Friend Class ConcreteCalcsDeepEX
    ''' <summary>
    ''' Maximum spacing of the wall's shear bars by the concrete code (ConcreteCode.ExamineSlabShearSpacing) into
    ''' Wres.Shear_MaxSpaceV / Shear_MeetsSpacing; SpacingTooClose when the bars are closer than Shear_MinSpaceV.
    ''' </summary>
    Public Shared Sub ExamineWallShearSpacing(ByRef W As MOD_Walls.Wall, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef SpacingTooClose As Boolean,
                                              ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef Wres As WallBeamResults)
        Dim S As ConcreteSection = W.Diaphragm(0), Chk As New Concrete_Check
        CC.ExamineSlabShearSpacing(S, MyI, False, S.TreatAsSlab, Chk, CC)
        Wres.Shear_MaxSpaceV = Chk.Shear_MaxSpaceV
        Wres.Shear_MeetsSpacing = Chk.Shear_MeetsSpacing
        SpacingTooClose = S.Sv > 0 AndAlso Wres.Shear_MinSpaceV > 0 AndAlso S.Sv < Wres.Shear_MinSpaceV
    End Sub
End Class
