''' <summary>Steel beam type codes of a wall's beam (SteelBeam.Type), as the SteelBeam_Type_* constants.</summary>
Public Module MOD_BEAM
    Public Const TYPE_I As Integer = 0
    Public Const TYPE_PIPE As Integer = 1
    Public Const TYPE_HSS As Integer = 2
    Public Const TYPE_UPN As Integer = 3
End Module
