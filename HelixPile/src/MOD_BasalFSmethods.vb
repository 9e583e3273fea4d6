Public Module MOD_BasalFSmethods
    ''' <summary>
    ''' One basal heave check: the equation used (0 standard, 1 Prandtl CN, 2 circular, 3 Prandtl,
    ''' the codes of MOD_Warnings.AddBasalFSWarningFromRequirements) and the safety factor found.
    ''' </summary>
    Public Class BasalFSmethod
        Public BasalFS_equation As Integer
        Public FSbasal As Double
    End Class
End Module
