Partial Module MOD_ImportFHWAdatabase
    ' Soil.SoilType codes: 0 sand/granular, 1 clay.
    Private Const coarse As Integer = 0
    Private Const clays As Integer = 1
End Module
