Partial Module MODsoils
    ''' <summary>Soil.SandCharacter values (grain size of a sand), as MOD_SoilsFromDescriptionDetailed sets them.</summary>
    Public Const SAND_FINE As Integer = 0, SAND_MEDIUM As Integer = 1, SAND_COARSE As Integer = 2
End Module
