Partial Module MOD_Helical
    Partial Public Class TorqueFactorProfile
        ''' <summary>Settings value meaning no torque profile (profiles are selected by index >= 0).</summary>
        Public Const NOT_DEFINED As Integer = -1
    End Class
End Module
